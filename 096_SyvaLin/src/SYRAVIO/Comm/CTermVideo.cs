/*
 * Keeps an in-memory character grid for a text terminal screen and a cursor, and turns terminal
 * control events into edits of that grid. Writes, line and character inserts and deletes,
 * scrolling and clears change the grid under one shared lock, then call the abstract RefresScreen
 * or RefresCursor, which a subclass implements to show the result. OnTerminal picks the VT52 or
 * ANSI handler by TermType. Each handler casts the event code to its own action enum, works on a
 * local copy of the event's screen position and stores that copy back into the event. The VT52 and
 * ANSI get and goto actions convert between 1-based event positions and the 0-based grid.
 */
using System;
using System.Text;

namespace SYRAVIO.Comm
{
    public abstract class CTermVideo
    {
        /// <summary>
        /// Screen bounds are inclusive indexes into m_scr. The defaults give 80 columns (0..79) by
        /// 25 rows (0..24).
        /// </summary>
        private int		m_ScreenLeft	= 0;
        private int		m_ScreenTop		= 0;
        private int		m_ScreenRight	= 79;
        private int		m_ScreenBottom	= 24;
        /// <summary>
        /// When false, DoWriteStr stops once text runs past the bottom-right cell instead of
        /// scrolling.
        /// </summary>
        private bool	bScroll;
        /// <summary>
        /// Indexed as [row, column], so every access passes the line before the column.
        /// </summary>
        private char[,] m_scr;
        private int     m_Line;
        private int		m_Col;
        private bool	m_LocalEcho = true;
        /// <summary>
        /// Shared by every grid and cursor change. C# locks are re-entrant on the same thread, so
        /// DoWriteStr can call DoScroll, and the VT52 and ANSI helpers can call the public methods,
        /// while the lock is already held.
        /// </summary>
        private object  m_Lock = new object();
        private string	m_VideoNewLine	= "\r\n";
        private char	m_VideoFillChar	= ' ';
        private int		chgLineFrom;
        private int		chgLineTo;
        /// <summary>
        /// Until this is changed, OnTerminal routes every event to the VT52 handler.
        /// </summary>
        private SuperCom.TTERMTYPE  m_TermType = SuperCom.TTERMTYPE.TT_VT52;

        public CTermVideo()
        {
            init();
        }

        /// <summary>
        /// Lines and Columns are counts, stored as inclusive bounds: 25 and 80 give rows 0..24 and
        /// columns 0..79. The bounds must be set before init, because init sizes the grid from
        /// them.
        /// </summary>
        public CTermVideo( int Lines, int Columns )
        {
            m_ScreenRight = Columns - 1;
            m_ScreenBottom = Lines - 1;
            init();
        }

        private void init()
        {
            chgLineFrom = m_ScreenTop;
            chgLineTo = m_ScreenBottom;
            // Each dimension is one larger than its inclusive bound because left and top are 0.
            m_scr = new char[ m_ScreenBottom + 1, m_ScreenRight + 1 ];
            FillScreenWithChar( m_VideoFillChar );
        }

        /// <summary>
        /// Used as the row separator in ScreenString and as part of each row's length in WherePos,
        /// so changing it shifts the offsets WherePos reports.
        /// </summary>
        public string VideoNewLine
        {
            get
            {
                return m_VideoNewLine;
            }
            set
            {
                m_VideoNewLine = value;
            }
        }

        public char VideoFillChar
        {
            get
            {
                return m_VideoFillChar;
            }
            set
            {
                m_VideoFillChar = value;
            }
        }

        /// <summary>
        /// Neither locks nor refreshes; FillScreen and init supply those.
        /// </summary>
        private void FillScreenWithChar( char cch )
        {
            int r;
            int c;

            for ( r = m_ScreenTop; r <= m_ScreenBottom; r ++ )
            {
                for ( c = m_ScreenLeft; c <= m_ScreenRight; c ++ )
                {
                    m_scr[ r, c ] = cch;
                }
            }
        }
        
        /// <summary>
        /// Most editing methods call this while holding m_Lock. Because the lock is re-entrant, an
        /// implementation can read ScreenString, but it would block if it waited on another thread
        /// that needs the lock.
        /// </summary>
        public abstract void RefresScreen();

        public abstract void RefresCursor();

		public void FillScreen( char cch )
        {
            lock ( m_Lock )
            {
                FillScreenWithChar( cch );
                RefresScreen();
            }
        }

        /// <summary>
        /// Rows are joined by VideoNewLine, with no separator after the last row. For 80x25 and
        /// "\r\n" the result is 25*80 + 24*2 = 2048 characters.
        /// </summary>
        public string ScreenString
        {
            get
            {
                StringBuilder sb = new StringBuilder();

                lock ( m_Lock )
                {
                    for ( int r = m_ScreenTop; r <= m_ScreenBottom; r ++ )
                    {
                        for ( int c = m_ScreenLeft; c <= m_ScreenRight; c ++ )
                        {
                            sb.Append( m_scr[ r, c ] );
                        }
                        if ( r < m_ScreenBottom )
                            sb.Append( m_VideoNewLine );
                    }
                }
                return sb.ToString();
            }
        }

        /// <summary>
        /// Gives the cursor's character offset within ScreenString. Each full row above the cursor
        /// adds the row width plus the separator length. Example: 80 columns, "\r\n", cursor at row
        /// 2, column 5 gives 2*(80+2) + 5 = 169.
        /// </summary>
        public int WherePos
        {
            get
            {
                int pos = 0;

                lock ( m_Lock )
                {
                    for ( int r = m_ScreenTop; r < m_Line; r ++ )
                    {
                        pos = pos + m_ScreenRight + 1 + m_VideoNewLine.Length;
                    }
                    pos = pos + m_Col;
                }
                return pos;
            }
        }


        /// <summary>
        /// x is the column and y the row, both 0-based. Each axis is checked on its own, so an
        /// out-of-range value leaves only that axis unchanged while the other still moves.
        /// RefresCursor is called either way.
        /// </summary>
        public void GotoXY( int x, int y )
        {
            lock ( m_Lock )
            {
                if ( x >= m_ScreenLeft && x <= m_ScreenRight )
                    m_Col = x;
                if ( y >= m_ScreenTop && y <= m_ScreenBottom )
                    m_Line = y;
                RefresCursor();
            }
        }

        /// <summary>
        /// Read without taking m_Lock.
        /// </summary>
        public int WhereX
        {
            get
            {
                return m_Col;
            }
        }

        public int WhereY
        {
            get
            {
                return m_Line;
            }
        }

        public SuperCom.TTERMTYPE TermType
        {
            get
            {
                return m_TermType;
            }
            set
            {
                m_TermType = value;
            }
        }

        public bool LocalEcho
        {
            get
            {
                return m_LocalEcho;
            }
            set
            {
                m_LocalEcho = value;
            }
        }

        public int ScreenLeft
        {
            get
            {
                return m_ScreenLeft;
            }
        }

        public int ScreenRight
        {
            get
            {
                return m_ScreenRight;
            }
        }

        public int ScreenTop
        {
            get
            {
                return m_ScreenTop;
            }
        }

        public int ScreenBottom
        {
            get
            {
                return m_ScreenBottom;
            }
        }

        /// <summary>
        /// Writes text at the cursor, wraps to the next row at the right edge, and returns how many
        /// characters were placed. It does not refresh; WriteStr and WriteLnStr do that. Example on
        /// 80 columns with the cursor at (78, 24) and "abc": 'a' lands at column 78 and 'b' at 79.
        /// The wrap then moves past the bottom row, so the write position resets to (0, 24). With
        /// Scroll off the loop stops and returns 2. With Scroll on the grid scrolls up and 'c'
        /// lands at (0, 24).
        /// </summary>
        private int DoWriteStr( string sText )
        {
            char ch;
            int i = 0;
            int p = sText.Length;
            // The starting row and column are taken before the lock is entered.
            int r = chgLineFrom = m_Line;
            int c = m_Col;
                
            lock ( m_Lock )
            {
                while ( i < p )
                {
                    ch = sText[ i ++ ];
                    m_scr[ r, c ] = ch;
                    c ++;
                    if ( c > m_ScreenRight )
                    {
                        c = m_ScreenLeft;
                        r ++;
                    }
                    if ( r > m_ScreenBottom )
                    {
                        r = m_ScreenBottom;
                        c = m_ScreenLeft;
                        if ( bScroll == false )
                            break;
                        // DoScroll shifts rows up and blanks the bottom row, so the
                        // following characters fill it from column left.
                        DoScroll();
                    }
                }
                // Leaves the cursor just after the last character written, without calling
                // RefresCursor.
                chgLineTo = m_Line = r;
                m_Col = c;
            }
            return i;
        }

        /// <summary>
        /// On the bottom row the GotoXY row is out of range and is ignored. The cursor then moves
        /// only to column left of that same row, and nothing scrolls.
        /// </summary>
        public int WriteLnStr( string sText )
        {
            int char_count;
            char_count = DoWriteStr( sText );
            GotoXY( m_ScreenLeft, m_Line + 1 );
            RefresScreen();
            return char_count;
        }

        public int WriteStr( string sText )
        {
            int char_count;
            char_count = DoWriteStr( sText );
            RefresScreen();
            return char_count;
        }

        /// <summary>
        /// Goes through the string path, so wrapping and Scroll apply to a single character too.
        /// </summary>
        public int WriteChar( char cch )
        {
            return WriteStr( System.Convert.ToString( cch ) );
        }

        public int WriteLnChar( char cch )
        {
            return WriteLnStr( System.Convert.ToString( cch ) );
        }

        /// <summary>
        /// Rows from the cursor line down shift up one, and the bottom row is filled with
        /// VideoFillChar. The cursor line's content is lost, rows above it are untouched, and the
        /// cursor does not move.
        /// </summary>
        public void LineDelete()
        {
            int r;
            int c;
            lock ( m_Lock )
            {
                for ( r = m_Line; r < m_ScreenBottom; r ++ )
                {
                    for ( c = m_ScreenLeft; c <= m_ScreenRight; c ++ )
                    {
                        m_scr[ r, c ] = m_scr[ r + 1, c ];
                    }
                }
                for ( c = 0; c <= m_ScreenRight; c ++ )
                {
                    m_scr[ m_ScreenBottom, c ] = m_VideoFillChar;
                }
                RefresScreen();
            }
        }

        /// <summary>
        /// Rows from the cursor line down shift down one, the bottom row's content is lost, and the
        /// cursor line becomes blank. The cursor does not move.
        /// </summary>
        public void LineInsert()
        {
            int r, c;
            lock ( m_Lock )
            {
                // Copying runs from the bottom upward so each row is moved before it is
                // overwritten.
                for ( r = m_ScreenBottom - 1; r >= m_Line; r -- )
                {
                    for ( c = m_ScreenLeft; c <= m_ScreenRight; c ++ )
                    {
                        m_scr[ r + 1, c ] = m_scr[ r, c ];
                    }
                }
                for ( c = 0; c <= m_ScreenRight; c ++ )
                {
                    m_scr[ m_Line, c ] = m_VideoFillChar;
                }
                RefresScreen();
            }
        }

        /// <summary>
        /// Shifts the whole screen up one row, discarding the top row and blanking the bottom one.
        /// The cursor stays where it is.
        /// </summary>
        public void ScrollUp()
        {
            int r, c;
            lock ( m_Lock )
            {
                for ( r = m_ScreenTop; r < m_ScreenBottom; r ++ )
                {
                    for ( c = m_ScreenLeft; c <= m_ScreenRight; c ++ )
                    {
                        m_scr[ r, c ] = m_scr[ r + 1, c ];
                    }
                }
                for ( c = 0; c <= m_ScreenRight; c ++ )
                {
                    m_scr[ m_ScreenBottom, c ] = m_VideoFillChar;
                }
                RefresScreen();
            }
        }

        /// <summary>
        /// Shifts the whole screen down one row, discarding the bottom row and blanking the top
        /// one. Copying runs bottom-up for the same reason as in LineInsert.
        /// </summary>
        public void ScrollDown()
        {
            int r, c;
            lock ( m_Lock )
            {
                for ( r = m_ScreenBottom - 1; r >= m_ScreenTop; r -- )
                {
                    for ( c = m_ScreenLeft; c <= m_ScreenRight; c ++ )
                    {
                        m_scr[ r + 1, c ] = m_scr[ r, c ];
                    }
                }
                for ( c = 0; c <= m_ScreenRight; c ++ )
                {
                    m_scr[ m_ScreenTop, c ] = m_VideoFillChar;
                }
                RefresScreen();
            }
        }

        /// <summary>
        /// Characters from the cursor column rightward shift right one, the rightmost character is
        /// lost, and the cursor cell is blanked. The loop runs right to left so nothing is
        /// overwritten before it moves.
        /// </summary>
        public void CharInsert()
        {
            int c;
            lock ( m_Lock )
            {
                for ( c = m_ScreenRight - 1; c >= m_Col; c -- )
                {
                    m_scr[ m_Line, c + 1 ] = m_scr[ m_Line, c ];
                }
                m_scr[ m_Line, m_Col ] = m_VideoFillChar;
                RefresScreen();
            }
        }

        /// <summary>
        /// Characters right of the cursor shift left one onto the cursor cell, and the rightmost
        /// cell is blanked.
        /// </summary>
        public void CharDelete()
        {
            int c;
            lock ( m_Lock )
            {
                for ( c = m_Col; c < m_ScreenRight; c ++ )
                {
                    m_scr[ m_Line, c ] = m_scr[ m_Line, c + 1 ];
                }
                m_scr[ m_Line, m_ScreenRight ] = m_VideoFillChar;
                RefresScreen();
            }
        }

        /// <summary>
        /// Blanks every cell but leaves the cursor position unchanged.
        /// </summary>
        public void ClrScr()
        {
            FillScreen( m_VideoFillChar );
        }

        /// <summary>
        /// Blanks from the cursor column, inclusive, to the right edge of the cursor row only.
        /// </summary>
        public void ClrEol()
        {
            int r;
            int c;
            lock ( m_Lock )
            {
                r = m_Line;
                for ( c = m_Col; c <= m_ScreenRight; c ++ )
                {
                    m_scr[ r, c ] = m_VideoFillChar;
                }
                RefresScreen();
            }
        }

        /// <summary>
        /// Read by DoWriteStr when text runs past the bottom-right cell.
        /// </summary>
        public bool Scroll
        {
            get
            {
                return bScroll;
            }
            set
            {
                bScroll = value;
            }
        }

        /// <summary>
        /// Called from DoWriteStr while m_Lock is already held, which works because the lock is
        /// re-entrant. It refreshes after every scroll, so a long write can refresh several times.
        /// </summary>
        private void DoScroll()
        {
            int r, c;
            lock ( m_Lock )
            {
                // Like ScrollUp, this blanks the bottom row for the caller to write into.
                for ( r = m_ScreenTop; r < m_ScreenBottom; r ++ )
                {
                    for ( c = m_ScreenLeft; c <= m_ScreenRight; c ++ )
                    {
                        m_scr[ r, c ] = m_scr[ r + 1, c ];
                    }
                }
                for ( c = m_ScreenLeft; c <= m_ScreenRight; c ++ )
                {
                    m_scr[ m_ScreenBottom, c ] = m_VideoFillChar;
                }
                RefresScreen();
            }
        }

        /////////////////////////////////////////////////////////////////////////////////////
        #region VT52 Terminal
        /////////////////////////////////////////////////////////////////////////////////////
        private void VT52_Clear( bool bClearAll )
        {
            if ( bClearAll == true )
            {
                int xx, yy;
                // The cursor position is saved because clearing the rows below moves it. Only the
                // cursor line from the cursor onward and the rows below it are cleared.
                yy = this.WhereY;
                xx = this.WhereX;
                this.ClrEol();
                // Each row goes through GotoXY and ClrEol, so every cleared row triggers its own
                // RefresCursor and RefresScreen.
                for ( int r = yy + 1; r <= m_ScreenBottom; r ++ )
                {
                    this.GotoXY( m_ScreenLeft, r );
                    this.ClrEol();
                }
                this.GotoXY( xx, yy );
            }
            else
                this.ClrEol();
        }

        /// <summary>
        /// Clamps to 1..80 columns and 1..25 rows, fixed values that do not follow the grid's size.
        /// For example X = 0 becomes 1 and Y = 30 becomes 25.
        /// </summary>
        private void VT52_CheckXY( ref SuperCom.TSCRPOS ScrPos )
        {
            if ( ScrPos.Y > 25 )
            {
                ScrPos.Y = 25;
            }
            if ( ScrPos.X > 80 )
            {
                ScrPos.X = 80;
            }
            if ( ScrPos.Y < 1 )
            {
                ScrPos.Y = 1;
            }
            if ( ScrPos.X < 1 )
            {
                ScrPos.X = 1;
            }
        }

        /// <summary>
        /// Converts the 1-based event position to the 0-based grid. Values outside the grid are
        /// ignored per axis by GotoXY.
        /// </summary>
        private void VT52_GotoXY( ref SuperCom.TSCRPOS ScrPos )
        {
            GotoXY( ScrPos.X - 1, ScrPos.Y - 1 );
        }

        private void VT52_GetXY( ref SuperCom.TSCRPOS ScrPos )
        {
            ScrPos.X = (short)( this.WhereX + 1 );
            ScrPos.Y = (short)( this.WhereY + 1 );
        }

        /// <summary>
        /// The first message byte selects the function, so an empty array throws
        /// IndexOutOfRangeException. Only 'Z' acts: it writes the bytes ESC, '/' and 'Z' back to
        /// port Com. The other listed cases and any other byte do nothing.
        /// </summary>
        private void VT52_UserFunction( int Com, byte [] VT52Msg )
        {
            char	s;

            s = System.Convert.ToChar( VT52Msg[ 0 ] );
            switch( s )
            {
                case '<':
                    break;
                case 'P': //1BH 50H + P1 + P2: PROGRAM USER KEY
                    break;
                        case 'Q': //1BH 51H + P1 + P2: PROGRAM USER KEY
                    break;
                case 'R': //1BH 52H + P1 + P2: PROGRAM USER KEY
                    break;
                case 'S': //1BH 53H + P1 + P2: PROGRAM USER KEY
                    break;
                case 'Z': //1BH 5AH: IDENTIFY
                    SuperCom.ComWrite( Com, 0x1B );
                    SuperCom.ComWrite( Com, 0x2F );
                    SuperCom.ComWrite( Com, 0x5A );
                    break;
            }
        }
        
        /// <summary>
        /// The action comes from casting EventCode. Codes with no case leave the position
        /// unchanged. The result is always 0, which OnTerminal copies into RetCode. The position is
        /// copied out and stored back, so CHECKXY and GETXY results reach the caller through the
        /// event.
        /// </summary>
        public int HandleTerminalVT52( OnTerminalEventArgs e )
        {
            int result = 0;

            SuperCom.TVT52ACTION VT52Action = (SuperCom.TVT52ACTION)e.EventCode;
            SuperCom.TSCRPOS ScrPos = e.ScrPos;
            
            switch ( VT52Action )
            {
                case SuperCom.TVT52ACTION.cfVT52GETXY:
                    VT52_GetXY( ref ScrPos );
                    break;
                case SuperCom.TVT52ACTION.cfVT52GOTOXY:
                    VT52_GotoXY( ref ScrPos );
                    break;
                case SuperCom.TVT52ACTION.cfVT52CHECKXY:
                    VT52_CheckXY( ref ScrPos );
                    break;
                case SuperCom.TVT52ACTION.cfVT52CLEAREOS:
                    VT52_Clear( true );
                    break;
                case SuperCom.TVT52ACTION.cfVT52CLEAREOL:
                    VT52_Clear( false );
                    break;
                case SuperCom.TVT52ACTION.cfVT52USER:
                    VT52_UserFunction( e.ComId, e.Msg );
                    break;
            }
        
            e.ScrPos = ScrPos;
            return result;
        }
        #endregion VT52 Terminal
        
        /////////////////////////////////////////////////////////////////////////////////////
        #region ANSI Terminal
        /////////////////////////////////////////////////////////////////////////////////////
        private void ANSI_ClearScr( ref SuperCom.TSCRPOS ScrPos, short nClearCode )
        {
            int yy;

            switch ( nClearCode )
            {
                case 0:
                    ClrEol();
                    for ( yy = ScrPos.Y + 1; yy <= 25; yy ++ )
                    {
                        GotoXY( ScreenLeft, yy );
                        ClrEol();
                    }
                    this.GotoXY( ScrPos.X + 1, ScrPos.Y + 1 );
                    break;
                case 1:
                    for ( yy = 1; yy < ScrPos.Y; yy ++ )
                    {
                        GotoXY( ScreenLeft, yy );
                        ClrEol();
                    }
                    GotoXY( ScreenLeft, ScrPos.Y + 1 );
                    // WriteChar advances the cursor, so the GotoXY that follows puts it back.
                    for ( yy = 1; yy <= ScrPos.X; yy ++ )
                    {
                        WriteChar( ' ' );
                    }
                    this.GotoXY( ScrPos.X + 1, ScrPos.Y + 1 );
                    break;
                case 2:
                    ClrScr();
                    ScrPos.X = 1;
                    ScrPos.Y = 1;
                    break;
            }
        }

        /// <summary>
        /// Code 0 clears from the cursor to the row end. Code 1 writes ScrPos.X spaces from the row
        /// start, and code 2 writes 80, both on row ScrPos.Y+1. The blanking uses WriteChar, so
        /// wrapping and Scroll apply to it.
        /// </summary>
        private void ANSI_ClearEol( ref SuperCom.TSCRPOS ScrPos, short nClearCode )
        {
            switch ( nClearCode )
            {
                case 0:
                    ClrEol();
                    break;
                case 1:
                case 2:
                    int x;
                    int cls;
                    if ( nClearCode == 1 )
                        cls = ScrPos.X;
                    else
                        cls = 80;
                    GotoXY( ScreenLeft, ScrPos.Y + 1 );
                    for ( x = 1;  x <= cls; x ++ )
                    {
                        WriteChar( ' ' );
                    }
                    this.GotoXY( ScrPos.X + 1, ScrPos.Y + 1 );
                    break;
            }

        }

        /// <summary>
        /// Positions the cursor first, then repeats CharDelete nCount times. A count of zero or
        /// less changes nothing beyond the cursor move.
        /// </summary>
        private void ANSI_DeleteChar( ref SuperCom.TSCRPOS ScrPos, short nCount )
        {
            GotoXY( ScrPos.X + 1, ScrPos.Y + 1 );
            for ( int x = 0;  x < nCount; x ++ )
            {
                CharDelete();
            }
        }

        /// <summary>
        /// Like ANSI_DeleteChar, but each pass removes the cursor line through LineDelete.
        /// </summary>
        private void ANSI_DeleteLine( ref SuperCom.TSCRPOS ScrPos, short nCount )
        {
            GotoXY( ScrPos.X + 1, ScrPos.Y + 1 );
            for ( int x = 0;  x < nCount; x ++ )
            {
                LineDelete();
            }
        }

        /// <summary>
        /// Each CharInsert pushes one more character off the right edge.
        /// </summary>
        private void ANSI_InsertChar( ref SuperCom.TSCRPOS ScrPos, short nCount )
        {
            GotoXY( ScrPos.X + 1, ScrPos.Y + 1 );
            for ( int x = 0;  x < nCount; x ++ )
            {
                CharInsert();
            }
        }

        /// <summary>
        /// Each LineInsert pushes one more row off the bottom.
        /// </summary>
        private void ANSI_InsertLine( ref SuperCom.TSCRPOS ScrPos, short nCount )
        {
            GotoXY( ScrPos.X + 1, ScrPos.Y + 1 );
            for ( int x = 0;  x < nCount; x ++ )
            {
                LineInsert();
            }
        }

        /// <summary>
        /// Ignores ScrPos and scrolls the whole screen nCount times.
        /// </summary>
        private void ANSI_ScrollUp( ref SuperCom.TSCRPOS ScrPos, short nCount )
        {
            for ( int x = 0; x < nCount; x ++ )
            {
                ScrollUp();
            }
        }

        private void ANSI_ScrollDown( ref SuperCom.TSCRPOS ScrPos, short nCount )
        {
            for ( int x = 0; x < nCount; x ++ )
            {
                ScrollDown();
            }
        }

        private void ANSI_SetVideo( short VideoAction )
        {
            switch ( VideoAction )
            {
                case 0:
                    break;
                case 30:
                    break;
            }
        }

        /// <summary>
        /// Same fixed 1..80 and 1..25 clamp as VT52_CheckXY.
        /// </summary>
        private void ANSI_CheckXY( ref SuperCom.TSCRPOS ScrPos )
        {
            if ( ScrPos.Y > 25 )
            {
                ScrPos.Y = 25;
            }
            if ( ScrPos.X > 80 )
            {
                ScrPos.X = 80;
            }
            if ( ScrPos.Y < 1 )
            {
                ScrPos.Y = 1;
            }
            if ( ScrPos.X < 1 )
            {
                ScrPos.X = 1;
            }
        }

        private void ANSI_GotoXY( ref SuperCom.TSCRPOS ScrPos )
        {
            GotoXY( ScrPos.X - 1, ScrPos.Y - 1 );
        }

        private void ANSI_GetXY( ref SuperCom.TSCRPOS ScrPos )
        {
            ScrPos.X = (short)( WhereX + 1 );
            ScrPos.Y = (short)( WhereY + 1 );
        }

        private void ANSI_UserFunction( int Com, byte [] ANSIMsg )
        {
        }

        /// <summary>
        /// wParam is passed on as the clear code for the clear actions and as the repeat count for
        /// the delete, insert and scroll actions. Unlisted actions change nothing, and the result
        /// is always 0.
        /// </summary>
        public int HandleTerminalANSI( OnTerminalEventArgs e )
        {
            int result = 0;

            SuperCom.TANSIACTION ANSIAction = (SuperCom.TANSIACTION)e.EventCode;
            SuperCom.TSCRPOS ScrPos = e.ScrPos;

            switch ( ANSIAction )
            {
                case SuperCom.TANSIACTION.cfANSIGETXY:
                    ANSI_GetXY( ref ScrPos );
                    break;
                case SuperCom.TANSIACTION.cfANSIGOTOXY:
                    ANSI_GotoXY( ref ScrPos );
                    break;
                case SuperCom.TANSIACTION.cfANSICHECKXY:
                    ANSI_CheckXY( ref ScrPos );
                    break;
                case SuperCom.TANSIACTION.cfANSICLEARSCR:
                    ANSI_ClearScr( ref ScrPos, e.wParam );
                    break;
                case SuperCom.TANSIACTION.cfANSICLEAREOL:
                    ANSI_ClearEol( ref ScrPos, e.wParam );
                    break;
                case SuperCom.TANSIACTION.cfANSIDELCHAR:
                    ANSI_DeleteChar( ref ScrPos, e.wParam );
                    break;
                case SuperCom.TANSIACTION.cfANSIDELLINE:
                    ANSI_DeleteLine( ref ScrPos, e.wParam );
                    break;
                case SuperCom.TANSIACTION.cfANSIINSCHAR:
                    ANSI_InsertChar( ref ScrPos, e.wParam );
                    break;
                case SuperCom.TANSIACTION.cfANSIINSLINE:
                    ANSI_InsertLine( ref ScrPos, e.wParam );
                    break;
                case SuperCom.TANSIACTION.cfSCROLLDOWN:
                    ANSI_ScrollDown( ref ScrPos, e.wParam );
                    break;
                case SuperCom.TANSIACTION.cfSCROLLUP:
                    ANSI_ScrollUp( ref ScrPos, e.wParam );
                    break;
                case SuperCom.TANSIACTION.cfANSIUSER:
                    ANSI_UserFunction( e.ComId, e.Msg );
                    break;
            }
        
            e.ScrPos = ScrPos;
            return result;
        }
        #endregion ANSI Terminal
        
        /// <summary>
        /// RetCode stays -1 when TermType is neither VT52 nor ANSI; otherwise it gets the handler's
        /// result.
        /// </summary>
        public void OnTerminal( OnTerminalEventArgs e )
        {
            e.RetCode = -1;
            if ( TermType == SuperCom.TTERMTYPE.TT_VT52 )
            {
                e.RetCode = HandleTerminalVT52( e );
            }
            else
            if ( TermType == SuperCom.TTERMTYPE.TT_ANSI )
            {
                e.RetCode = HandleTerminalANSI( e );
            }
        }
        /////////////////////////////////////////////////////////////////////////////////////
    }
}
