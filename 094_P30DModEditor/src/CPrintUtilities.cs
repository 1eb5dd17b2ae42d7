/*
 * Writes tabular data either as a semicolon-separated text file or as an Excel workbook through
 * COM interop, with an optional progress form. The text path removes any old file with CheckFile,
 * joins each row's cells with ';', sorts the lines through SortLine and writes the header line
 * followed by them. The Excel path gets everything from caller callbacks: getRowItems supplies a
 * row's strings and getInfo answers keyed requests such as sheet count, names, titles, row count
 * and progress titles. It then builds the sheets, fills each through FillCSWorksheet, saves as
 * .xls and releases the COM objects. Progress output appears only after showProgressbar has been
 * called, and the start, set and close helpers share m_frmProgressBar and m_iProgressCounter.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using System.Drawing;
using System.IO;

// 
// extract from other projects
//
using P30DModEditor.Utils;

using Excel = Microsoft.Office.Interop.Excel;
using System.Runtime.InteropServices;
using System.Text.RegularExpressions;

namespace P30DModEditor
{
	public class CPrintUtilities
	{
		/// <summary>
		/// Owner form handed to every FORM_ProgressBar this class creates.
		/// </summary>
		private Form m_frmParent = null;

		/// <summary>
		/// Set only by showProgressbar and never cleared here, so it gates progress-bar calls for
		/// every later print.
		/// </summary>
		private bool										m_showProgressbar = false;
		// only for print excel
		private FORM_ProgressBar				m_frmProgressBar = null;
		/// <summary>
		/// Step value used by the parameterless setProgressBar; startProgressBar resets it to 0.
		/// </summary>
		private int											m_iProgressCounter = 0;
  
		public CPrintUtilities( Form _frmParent )
		{
			m_frmParent = _frmParent;
		}
		// print CSV file ////////////////////////////////////////////////////////////
		public struct TInformalResponse
		{
			/// <summary>
			/// Reply of a getInfo callback: label requests fill Text, count requests fill Number.
			/// </summary>
			public string	Text;
			public int		Number;
		}
		public delegate string[] getRowItems( int _rowIdx );
		/// <summary>
		/// Called with a request key and an index, which is the worksheet index for per-sheet keys
		/// and 0 otherwise.
		/// </summary>
		public delegate TInformalResponse getInfo( string _request, int _nr );
		public delegate string[] getHeaderItems( );
		public delegate string[] getDgvRowItems( DataGridViewRow _row );

		/// <summary>
		/// Returns 0 on success, or CheckFile's -2 (empty path) or -3 (old file could not be
		/// removed, message in error); the arrays inside differences are changed in place.
		/// </summary>
		public int PrintAsCsvFile( string file, List<string[]> differences, string title, int numberOfWorkSheets, string[] headerItems, out string error )
		{
			int result = -1;
			error = "";

			//
			Cursor.Current = Cursors.WaitCursor;

			// check wether file exists, if yes delete else create
			result = CheckFile( file, out error );
			if( result != 0 )
			{
				Cursor.Current = Cursors.Default;
				return result;
			}

			HandleProgessBar( title, numberOfWorkSheets );

			List<SortLine> _list = new List<SortLine>();

			foreach( string[] item in differences )
			{
				for( int i = 0 ; i < item.Length; i++ )
				{
					// A newline becomes a field separator, so {"x","a\nb"} is written as "x;a;b"
					// and spreads over three fields.
					if( item[i].Contains( "\n" ) )
					{
						item[i] = item[i].Replace( "\n", ";" );
					}
				}

				string strItem = string.Join( ";", item );
				
				_list.Add( new SortLine( strItem ) );
			}

			_list.Sort();

			string strHeaderItem = string.Join(";", headerItems );

			// The using block flushes and closes the file before the method returns.
			using( StreamWriter writer = new StreamWriter( file ) )
			{
				writer.WriteLine( strHeaderItem );

				foreach( var item in _list )
				{
					writer.WriteLine( item.ToString() );

				}
			}


			//
			Cursor.Current = Cursors.Default;

			return result = 0;
		}
		/// <summary>
		/// Returns 0 when the file is absent or was deleted, -2 for a null or empty path, -3 with
		/// the exception message when changing attributes or deleting throws.
		/// </summary>
		private int CheckFile( string file, out string error )
		{
			int result = -1;
			error = "";

			if( string.IsNullOrEmpty( file ) )
				return result = -2;

			// check file attribute and delete if it is there
			try
			{
				if( File.Exists( file ) )
				{
					// Replacing all attributes with Archive clears ReadOnly, which File.Delete
					// would otherwise refuse.
					File.SetAttributes( file, System.IO.FileAttributes.Archive );
					File.Delete( file );
				}

				return result = 0;
			}
			catch( Exception _ex )
			{
				error = _ex.Message;
				return result = -3;
			}
		}
		private void HandleProgessBar( string title ,int numberOfWorkSheets )
		{
			string strUsage;
			int iNrOf = 1;

			if( showProgressbarForPrint )
			{
				strUsage = title;
				iNrOf = numberOfWorkSheets;
				startProgressBar( iNrOf, m_frmParent, strUsage );
			}
		}

		// print excel file ////////////////////////////////////////////////////////////
		/// <returns>0 = no error</returns>
		public int PrintAsExcelFile(	string						_strPrintFileSpec,
																	getRowItems				_RowItems,
																	string[]					header,
																	out string				_Exception,
																	getInfo						_getInfo
																	)
		{
			// Returns 0 on success, -2 for an empty path, -3 when the old file cannot be deleted
			// or saving throws, with the message in _Exception.
			_Exception = "";

			if( string.IsNullOrEmpty( _strPrintFileSpec ) )
				 return -2;

			Cursor.Current = Cursors.WaitCursor;

			string strUsage;
			// Must be at least 1, because the first sheet is stored at index 0 of the array sized
			// by this value.
			int iNrOfWorksheets = _getInfo( "NrOfWorkSheets", 0 ).Number;

			if( showProgressbarForPrint )
			{
				// The progress bar title is only asked for when the progress bar is on.
				strUsage			= _getInfo( "ProgressbarTitleWorkSheet", 0 ).Text;
				iNrOfWorksheets	= _getInfo( "NrOfWorkSheets", 0 ).Number;
				startProgressBar( iNrOfWorksheets, m_frmParent, strUsage );
			}

			// check file attribute and delete if it is there
			try
			{
				if( File.Exists( _strPrintFileSpec ) )
				{
					File.SetAttributes( _strPrintFileSpec, System.IO.FileAttributes.Archive );
					File.Delete( _strPrintFileSpec );
				}
			}
			catch( Exception _ex )
			{
				_Exception = _ex.Message;
				return -3;
			}

			Excel.Sheets xlSheets = null;
			Excel.Worksheet[] xlWorksheets	= new Excel.Worksheet[iNrOfWorksheets];
			for( int i = 0; i < iNrOfWorksheets; i++ )
				xlWorksheets[0] = null;

			object misValue			= System.Reflection.Missing.Value;
			// Starts a separate Excel instance; Workbooks.Add with Missing creates a workbook with
			// Excel's default sheets.
			Excel.Application app	= new Excel.Application();
			Excel.Workbook workbook = app.Workbooks.Add( misValue );
			xlSheets						= workbook.Sheets;

			int istart = 1;
			// Deletes from the front until one sheet remains, whatever Excel's default sheet count
			// is.
			while( xlSheets.Count > 1 )
			{
				xlSheets[1].Delete();
				istart++;
			}
			xlSheets = workbook.Sheets;
			xlWorksheets[0]			= xlSheets[1];

			//
			// additional worksheets
			//
			if( showProgressbarForPrint )
			{
				setProgressBar();
			}
			for( int i = 1; i < iNrOfWorksheets; i++ )
			{
				// Each new sheet goes before the current first sheet, so the tab order is the
				// reverse of the array: with three sheets, adding S1 gives [S1,S0] and adding S2
				// gives [S2,S1,S0].
				xlWorksheets[i] = (Excel.Worksheet)xlSheets.Add( xlSheets[1],
																misValue,
																misValue,
																misValue );

				if( showProgressbarForPrint )
				{
					setProgressBar();
				}
			}
			if( showProgressbarForPrint )
			{
				closeProgressBar();
			}

			if( showProgressbarForPrint )
			{
				strUsage = _getInfo( "CreatingWorkSheets", 0 ).Text;
				// A second bar for the filling phase, advanced once per worksheet.
				startProgressBar( iNrOfWorksheets, m_frmParent, strUsage );
			}
			//
			// create worksheet for columns highlighting
			for( int itab = 0; itab < iNrOfWorksheets; itab++ )
			{
				// Per-sheet keys receive the worksheet index, so the callback can name and title
				// each tab differently.
				string strName = _getInfo( "WorkSheetName", itab ).Text;
				string strTableTitle = _getInfo( "WorkSheetTitle", itab ).Text;

				if( showProgressbarForPrint )
				{
					setProgressBar();
				}

				FillCSWorksheet(	xlWorksheets[itab],
										strName,
										strTableTitle,
										_RowItems,
										header,
										_getInfo
										);
			}

			try
			{
				app.Application.ActiveWindow.DisplayGridlines = false;
				workbook.Application.ActiveWindow.DisplayGridlines = false;
				// Prompts and compatibility checks are turned off only around SaveAs so saving in
				// the older .xls format does not stop on a dialog, and are restored afterwards.
				workbook.DoNotPromptForConvert = true;
				app.DisplayAlerts = false;
				workbook.CheckCompatibility = false;
				// Save it in this folder.
				workbook.SaveAs( _strPrintFileSpec,
																Excel.XlFileFormat.xlWorkbookNormal, // .xls
																misValue, misValue, misValue, misValue,
																Excel.XlSaveAsAccessMode.xlExclusive, // no shared mode
																misValue, misValue, misValue, misValue, misValue );
				app.DisplayAlerts = true;
				workbook.DoNotPromptForConvert = false;
				workbook.CheckCompatibility = true;
			}
			catch( Exception _ex )
			{
				// The error is kept instead of returning at once, so Excel is still closed and its
				// objects released; the return value then becomes -3.
				_Exception = _ex.Message;
			}

			//Close this instance of Excel
			workbook.Close( true, misValue, misValue );
			app.Quit();

			// release non-managed objects
			for( int itab = 0; itab < iNrOfWorksheets; itab++ )
			{
				// Release runs from worksheets to sheets, workbook and application, the reverse of
				// creation.
				releaseObject( xlWorksheets[itab] );
			}
			releaseObject( xlSheets );
			releaseObject( workbook );
			releaseObject( app );

			Cursor.Current = Cursors.Default;

			if( showProgressbarForPrint )
				closeProgressBar();

			int iresult = 0;
			if( string.IsNullOrEmpty( _Exception) )
				return iresult = 0;
			else
				return iresult = -3;
		}
		/// <summary>
		/// Drops the runtime wrapper's COM reference, shows a message box instead of throwing, and
		/// forces a garbage collection after every call.
		/// </summary>
		private void releaseObject( Object obj )
		{
			if( null == obj ) return;
			try
			{
				Marshal.ReleaseComObject( obj );
				obj = null;
			}
			catch( Exception ex )
			{
				obj = null;
				MessageBox.Show( "Exception Occured while releasing object " + ex.ToString() );
			}
			finally
			{
				GC.Collect();
			}
		}
		/// <summary>
		/// Names over 31 characters become the first 29 plus "..", 31 in all; each forbidden
		/// character is then replaced one-for-one by "-", so "A/B[1]" becomes "A-B-1-" and the
		/// length does not change.
		/// </summary>
		public static string SanitizeWorkSheetName( string strName )
		{
			/*
				The worksheet name cannot contain any of the following characters: / \ [ ] * : ?
				It must not be blank and cannot exceed 31 characters.
			 * [\/\\ \[\] \* \: \?]
			 * [\\~#%&*{}/:<>?|"]
			 * [][]                                 matches set of characters []
			*/
			if( strName.Length > 31 )
			{
				strName = strName.Remove( 29 );
				strName = strName + "..";
			}

			string cond	= @"[][]";
			Regex reg	= new Regex(cond);
			// replace value with "-"
			string strVal = "-";
			strName = reg.Replace( strName, strVal );

			cond = @"[\\~#%&*{}/:<>?|""]";
			reg	= new Regex( cond );
			// replace value with "-"
			strName = reg.Replace( strName, strVal );

			return strName;
		}
		/// <summary>
		/// Lays out a sheet with the title in row 1, the header in row 3 and data from row 4; row
		/// data and NrOfRows are requested without the sheet index, so per-sheet content can only
		/// come from state the callbacks keep themselves.
		/// </summary>
		private void FillCSWorksheet(	Excel.Worksheet	_Worksheet,
												string				_WorksheetName,
												string				_WorksheetTitle,
												getRowItems			_RowItems,
												string[]				HeaderItems,
												getInfo				_getInfo
												)
		{
			int iOffsetRow = 1;
			int iOffsetCol = 1;
			int iToggleRow = 1;

			//
			// give valid worksheet name
			_WorksheetName = SanitizeWorkSheetName( _WorksheetName );
			_Worksheet.Name = _WorksheetName;
			// first human readable line
			int iFirstRow = iOffsetRow;
			iOffsetRow += 2;
			string strAddress			= "";

			TInformalResponse iResponse	= _getInfo( "NrOfColumns", 0 );
			// Each array returned by _RowItems must have at least this many items.
			int		iNrOfColumns			= HeaderItems.Length;
			int		iNrOfRows				= _getInfo( "NrOfRows", 0 ).Number;
			string	strBuffEnd				= "";
			//
			// 1st header line
			//
			iToggleRow = 0;
			for( ; iToggleRow  <= iNrOfColumns -1; iToggleRow ++ )
			{
				_Worksheet.Cells[iOffsetRow, iToggleRow + 1] = HeaderItems[iToggleRow];
			}

			strAddress = RangeAddress( _Worksheet.Cells[iOffsetRow, 1] );
			// After the loop iToggleRow equals the column count, so four header items give the
			// range A3:D3.
			strBuffEnd = RangeAddress( _Worksheet.Cells[iOffsetRow , iToggleRow ] );
			Excel.Range head_range = _Worksheet.get_Range( strAddress, strBuffEnd );
			head_range.EntireRow.Font.Bold = true;
			head_range.Interior.Color = Color.LightGreen;
			head_range.Cells.Borders.LineStyle = Excel.XlLineStyle.xlContinuous;
			head_range.Cells.Borders.Weight = 2;

			//
			// data
			//
			int turn = iOffsetRow + 1;
			string[] rowItems;

			bool bStartProgressbar = false;
			#region
			if( showProgressbarForPrint )
			{
				string strUsage = _getInfo( "ProgressbarTitleTable", 0 ).Text;
				int iNrOfItems = _getInfo( "NrOfTableItemsToBeProcessed", 0 ).Number;
				// The table gets its own bar only for 90 or more items.
				if( iNrOfItems >= 90 )
				{
					startProgressBar( iNrOfItems, m_frmParent, strUsage );
					bStartProgressbar = true;
				}
			}
			#endregion
			iToggleRow = 0;
			for( ; iToggleRow <= iNrOfRows -1; iToggleRow++ )
			{
				#region
				if( showProgressbarForPrint && bStartProgressbar )
				{
					setProgressBar();
				}
				#endregion

				rowItems = _RowItems( iToggleRow );

				iOffsetCol = 0;
				for(; iOffsetCol <= iNrOfColumns -1; iOffsetCol++ )
				{
					// Data row i goes to worksheet row 4 + i.
					_Worksheet.Cells[turn + iToggleRow, iOffsetCol + 1] = rowItems[iOffsetCol];
				}
			}
			Excel.Range data_range;

			strAddress = RangeAddress( _Worksheet.Cells[turn, 1] );
			// For example, 10 rows and 4 columns give the bordered range A4:D13.
			strBuffEnd = RangeAddress( _Worksheet.Cells[iNrOfRows + turn -1, iNrOfColumns ] );

			data_range = _Worksheet.get_Range( strAddress, strBuffEnd );
			data_range.Cells.Borders.LineStyle = Excel.XlLineStyle.xlContinuous;
			data_range.Cells.Borders.Weight = 2;

			#region
			if( bStartProgressbar )
			{
				closeProgressBar();
			}
			#endregion

			//
			// adjust column width
			//
			iOffsetCol = 0;
			for(; iOffsetCol <= iNrOfColumns -1; iOffsetCol++ )
			{
				// Autofit runs before the title is written, so the title's length does not widen
				// column A.
				strAddress = RangeAddress( _Worksheet.Cells[iFirstRow + 3, iOffsetCol +1 ] );
				_Worksheet.get_Range( strAddress ,  Type.Missing).EntireColumn.AutoFit();
			}
			// title
			_Worksheet.Cells[iFirstRow, 1] = _WorksheetTitle;
			// no grid lines
			_Worksheet.PageSetup.Application.ActiveWindow.DisplayGridlines = false;
			_Worksheet.Application.ActiveWindow.DisplayGridlines = false;
		}
		/// <summary>
		/// http://stackoverflow.com/questions/341254/iterating-through-a-datagridview-powerpoint-api
		/// </summary>
		public string RangeAddress( Excel.Range rng )
		{
			// Returns a relative A1-style address with no $ signs, for example "C3".
			return rng.get_Address( false, false, Excel.XlReferenceStyle.xlA1, Type.Missing, Type.Missing );
		}

		// helper ////////////////////////////////////////////////////////////
		private bool showProgressbarForPrint
		{
			get{ return m_showProgressbar; }
			set{ m_showProgressbar = value; }
		}

		public void showProgressbar()
		{
			m_showProgressbar = true;
		}

		private void startProgressBar( int _iNrOfItems, Form _frmParent, string _strUsage )
		{
			// Only one bar exists at a time; an open one is closed before its replacement is made.
			if( m_frmProgressBar != null )
			{
				m_frmProgressBar.Close();
				m_frmProgressBar = null;
			}

			m_frmProgressBar = new FORM_ProgressBar( _iNrOfItems, _frmParent );
			m_frmProgressBar.setUsage( _strUsage );
			m_iProgressCounter = 0;
		}
		private void Add2ProgressbarMaximum( int _Max )
		{
			m_frmProgressBar.AddToMaximum( _Max );
		}
		/// <summary>
		/// Sets an absolute value and leaves m_iProgressCounter unchanged.
		/// </summary>
		private void setProgressBar( int _Value )
		{
			if( m_frmProgressBar == null )
				return;

			m_frmProgressBar.setProgress( _Value );

			return;
		}
		private void setProgressBar()
		{
			if( m_frmProgressBar == null )
				return;

			// Reports the counter before incrementing it, so the first step after a start shows 0.
			m_frmProgressBar.setProgress( m_iProgressCounter );
			m_iProgressCounter++;

			return;
		}
		private void closeProgressBar()
		{
			if( m_frmProgressBar == null )
				return;

			m_frmProgressBar.Close();
		}
	}
}
