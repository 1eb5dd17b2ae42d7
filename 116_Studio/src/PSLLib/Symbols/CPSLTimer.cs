/*
 * Timer symbol with one input port and one output port, drawn with its mode name and two time
 * values. Its settings live in the diagram's document rather than in the node: the mode sits at
 * the timer's own column and row, T1 one row below and T2 two rows below. Update reads those three
 * cells into the mode index and OutputT1/OutputT2 and then repaints. ShowProperties writes dialog
 * results back to the same cells, calls Update, and refreshes a logic composite that includes the
 * timer's address.
 */
using System;
using System.Drawing;
using System.Collections.Generic;
using System.Linq;
using MindFusion.Diagramming;
using PSLLib;
using Studio.Data.Driver;
using Studio.View.Module.IEC103.Documents;
using Studio.View.Module.IEC103.Dialogs;
using Studio.View.Module.Document;
using System.Windows.Forms;

using Melrovex.Globalization;

namespace PSLLib.Symbols
{
    public class CPSLTimer : CPSLSymbolComponent
    {
        /// <summary>
        /// These are display names indexed by the mode index read from the document. Draw indexes
        /// the list directly, so that index has to lie between 0 and 5.
        /// </summary>
        public static readonly List<String> TimerModes = new List<string>
        {
            "Without timer stage",
            "Operate / Reset",
            "Operate / Pulse",
            "Op / ResRetrig",
            "Op / PulsRetrig",
            "Minimum"
        };

        private static readonly Rectangle NodeRectangle = new Rectangle(0, 0, Common.TIMER_WIDTH, Common.TIMER_HEIGHT);

        //! Current timer mode index into TimerModes.
        int mCurrentTimerModeIdx = 0;
        /// <summary>
        /// Read-only to other code; only Update changes it, from the document's mode cell, and it
        /// starts at 0.
        /// </summary>
        public int CurrentTimerModeIdx
        {
            get { return mCurrentTimerModeIdx; }
        }

        //! Current T1 output representation.
        public TimeParameter OutputT1;

        //! Current T2 output representation.
        public TimeParameter OutputT2;

        /// <summary>
        /// Kept to reach the owning document through its Tag and to repaint after Update.
        /// </summary>
        private Diagram mDiagram;

        //! ctor.
        public CPSLTimer(Diagram diag)
            : base(diag)
        {
            m_index = -1;
            // A new timer has no array index (-1) and starts as ACTIVE and UNINITIALIZED, whereas
            // the base constructor sets only UNINITIALIZED.
            m_status = SYMSTATUS.SYMSTATUS_ACTIVE | SYMSTATUS.SYMSTATUS_UNINITIALIZED;
            mDiagram = diag;
            Tag = this;
            m_type = IOSYMBOL.IOSYMBOLID_TIMER;
        }
        //! ctor.
        public CPSLTimer(Diagram diag, Int32 column, Int32 row)
            : base(diag)
        {
            m_index = -1;
            m_status = SYMSTATUS.SYMSTATUS_ACTIVE | SYMSTATUS.SYMSTATUS_UNINITIALIZED;

            Column = column;
            Row = row;
            mDiagram = diag;
            Tag = this;
            // The address is built from the grid position; LoadFrom derives the position back from
            // it.
            m_address = Common.FormatAddress(column, row);
            m_type = IOSYMBOL.IOSYMBOLID_TIMER;
        }
        //! Create.
        public bool Create()
        {
            // A timer that was already created or loaded keeps its ports, so they are never
            // appended twice.
            if (m_created) return true;

            // properties.
            Bounds = NodeRectangle;
            // Only moving is allowed, so the fixed rectangle cannot be resized with handles.
            EnabledHandles = AdjustmentHandles.Move;

            // input port
            CPSLPort portInput = new CPSLPort(mDiagram, true) { X = 100, Y = 50 };
            // Appending with -1 makes the input port index 0 and the output port index 1. Anchor
            // coordinates are percentages of the node bounds, so the input sits mid-right and the
            // output mid-left.
            InsertPort(-1, portInput);

            // output port
            CPSLPort portOutput = new CPSLPort(mDiagram, false) { X = 0, Y = 50 };
            InsertPort(-1, portOutput);

            m_created = true;
            return true;
        }
        //! Draw.
        public override void Draw(MindFusion.Drawing.IGraphics graphics, RenderOptions options)
        {
            base.Draw(graphics, options);
            System.Drawing.Rectangle bounds = Rectangle.Round(Bounds);
            graphics.FillRectangle(Common.BackgroundBrush, bounds);
            graphics.DrawRectangle(Common.ForegroundPen, bounds);

            // A horizontal bar 25 units below the top, with end ticks from 20 to 30 units at 10
            // units in from each side, forms the timer glyph.
            graphics.DrawLine(Common.ForegroundPen, bounds.Left + 10, bounds.Top + 25, bounds.Right - 10, bounds.Top + 25);

            graphics.DrawLine(Common.ForegroundPen, bounds.Left + 10, bounds.Top + 20, bounds.Left + 10, bounds.Top + 30);
            graphics.DrawLine(Common.ForegroundPen, bounds.Right - 10, bounds.Top + 20, bounds.Right - 10, bounds.Top + 30);

            string ts = TimerModes[this.CurrentTimerModeIdx];
            Size textSz = System.Windows.Forms.TextRenderer.MeasureText(ts, Common.DefaultSymbolFont);
            // Centres the mode name horizontally, 5 units below the top. Example: width 100 and
            // text width 40 give x = Left + 30.
            int x = bounds.Left + (bounds.Width - textSz.Width) / 2;
            int y = bounds.Top + 5;
            graphics.DrawString(ts, Common.DefaultSymbolFont, Common.ForegroundBrush, x + 1, y + 1);

            // Value stays null until Update fills both parameters, so before that only the mode
            // name is drawn.
            if (OutputT1.Value != null && OutputT2.Value != null)
            {
                string timerT1 = OutputT1.Value.Trim();
                x = bounds.Left + 3;
                y = bounds.Top + 30 + 3;
                graphics.DrawString(timerT1, Common.DefaultSymbolFont, Common.ForegroundBrush, x, y);

                string timerT2 = OutputT2.Value.Trim();
                textSz = System.Windows.Forms.TextRenderer.MeasureText(timerT2, Common.DefaultSymbolFont);
                // T1 is left-aligned and T2 right-aligned, each 3 units in from the edge, just
                // below the bar.
                x = bounds.Right - textSz.Width - 3;
                y = bounds.Top + 30 + 3;
                graphics.DrawString(timerT2, Common.DefaultSymbolFont, Common.ForegroundBrush, x, y);
            }
        }

        /// <summary>
        /// Pull information from document - mode, timers, ...
        /// </summary>
        internal void Update()
        {
            // All three document cells must exist; if any one is missing, the timer keeps its
            // previous mode and times.
            var document = mDiagram.Tag as IEC103PSLDocument;
            SettingsDocumentItem item0;
            if (!document.GetItem(Column, Row, out item0))
                return;

            SettingsDocumentItem item1;
            if (!document.GetItem(Column, Row + 1, out item1))
                return;

            SettingsDocumentItem item2;
            if (!document.GetItem(Column, Row + 2, out item2))
                return;


            var item0setting = item0.Tag as ISetting;
            // The mode cell's value is parsed as an integer index into TimerModes.
            var modeIdx = int.Parse(item0setting.Value);
            mCurrentTimerModeIdx = modeIdx;

            this.OutputT1 = new TimeParameter(item1);
            this.OutputT2 = new TimeParameter(item2);

            // Invalidates the whole diagram so the new mode and times get painted.
            mDiagram.Invalidate();
        }

        /// <summary>
        /// Copies one setting cell at the moment Update runs; later edits in the document are not
        /// seen until Update is called again.
        /// </summary>
        public struct TimeParameter
        {
            public String Address;
            public int Row;
            public int Col;
            public String Value;
            public String StepSize;
            public String MinValue;
            public String MaxValue;
            public String Unit;

            public TimeParameter(SettingsDocumentItem item)
            {
                var setting = item.Tag as ISetting;
                Address = item.Address;
                Row = setting.Row;
                Col = setting.Column;
                Value = setting.Value;
                StepSize = setting.StepSize;
                MinValue = setting.MinValue;
                MaxValue = setting.MaxValue;
                Unit = setting.Unit;
            }
        }
        public void ShowProperties()
        {
            var document = (PSLDocument)mDiagram.Tag;

            //Don't allow to modify the timer if the setting is read-only
            if (this.GetStatus(SYMSTATUS.SYMSTATUS_READONLY))
            {
                // A read-only timer only gets a warning, and nothing is written to the document.
                MessageBox.Show(
                   LanguageResources.GetString("PSL_EDITOR_ThisSymbolIsReadOnly"),
                   LanguageResources.GetString("PSL_EDITOR_Caption"),
                   MessageBoxButtons.OK,
                   MessageBoxIcon.Warning);

                return;
            }

            var dialog = new DialogTimerSettings(this);

            // Cancelling leaves the document untouched.
            if (dialog.ShowDialog() != DialogResult.OK)
                return;

            // T1 and T2 go to the two rows below the timer and the mode goes to its own row; these
            // are the cells Update reads right after.
            document.SetValueByString(Column, Row + 1, dialog.TimeT1Output());
            document.SetValueByString(Column, Row + 2, dialog.TimeT2Output());
            document.SetValueByIndex(Column, Row, dialog.TimerModeIdx());

            Update();

            // Only the first logic composite that includes this timer's address is refreshed.
            var composite = mDiagram.Nodes
                                .Where(x => x as CPSLComposite_Logic != null &&
                                            (x as CPSLComposite_Logic).SymbolIncluded(this.GetAddress()))
                                .Cast<CPSLComposite_Logic>().FirstOrDefault();
            if (composite != null)
                composite.Update(GetAddress());
        }
        //! Set flags...
        public override void SetStatusFlags(SYMSTATUS flags)
        {
            // SELECTED is always stripped, so selecting a timer never changes its stored status.
            flags &= ~SYMSTATUS.SYMSTATUS_SELECTED;
            if (m_status == flags) return;
            m_status = flags;
        }
        //! Accept any link.
        public override bool AcceptLink(CPSLSymbolComponent source)
        {
            return true;
        }
        //! See if a component can be a start point.
        public override bool CanBeLinkStartPoint()
        {
            // Once any link is attached, the timer can no longer start a new link.
            return GetAllLinks().Count == 0;
        }
        //! See if a component can be a end point.
        public override bool CanBeLinkEndPoint()
        {
            // The same rule applies to link ends: a timer that already has a link cannot end a new
            // one.
            return GetAllLinks().Count == 0;
        }
        //! Check if this symbol and it's parameters are included
        internal bool SymbolIncluded(string address)
        {
            // Matches the timer's own cell or either time parameter's cell, which are the cells
            // ShowProperties edits. Before Update runs, both parameter addresses are null.
            return m_address == address || OutputT1.Address == address || OutputT2.Address == address;
        }
        //! Save.
        protected override void SaveTo(System.IO.BinaryWriter writer, PersistContext context)
        {
            // Adds nothing to the base record, because the mode and times are re-read from the
            // document by Update.
            base.SaveTo(writer, context);
        }
        //! Load.
        protected override void LoadFrom(System.IO.BinaryReader reader, PersistContext context)
        {
            base.LoadFrom(reader, context);
        }
    }
}
