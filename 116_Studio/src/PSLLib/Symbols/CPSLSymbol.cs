/*
 * Models one signal endpoint in the logic-diagram editor: a fixed 129x28 tag-shaped node. Output
 * symbols point their tip left; input symbols are rotated 180° so the tip points right. The node
 * shows a status-colored text area, a blank band and a small color tab. Status flags are built by
 * RefreshStatus or UpdateStatus from the linked composite or gate and from the symbol's own index
 * or address. SetStatusFlags then turns those flags into the status color and repaints.
 * ShowProperties drives editing: it fetches the setting item for the linked signal-assignment cell
 * or composite and may let the user pick a logic item. UpdateSymbol then rewrites the index,
 * address, text and DEFINED flag, and UpdateConnectedComponents pushes the change to the
 * composites behind linked gates while document events and link routing are paused. Create must
 * run once to set bounds, add the input port and set orientation; SaveTo and LoadFrom persist the
 * text and input flag.
 */
using System;
using System.Collections.Generic;
using Studio.View.Module.Document;
using Studio.Data.Driver;
using IEC103DotNetDriver.File.Iec103;
using MindFusion.Diagramming;
using MindFusion.Drawing;
using System.Drawing;
using Brush = System.Drawing.Brush;
using SolidBrush = System.Drawing.SolidBrush;
using Melrovex.Globalization;
using System.Windows.Forms;
using System.IO;
using System.Linq;
using Studio.View.Module.IEC103.Documents.Dialogs;
using Studio.View.Module.IEC103.Documents;

namespace PSLLib.Symbols
{
	/// <summary>
	/// Class CPSLSymbol
	/// </summary>
	public class CPSLSymbol : CPSLSymbolComponent
    {
        #region Members
        /// <summary>
        /// The 129-pixel width splits into a text band (95), a blank band (18) and a color tab (6),
        /// which adds up to 119 and leaves 10 pixels for the pointed end drawn in Draw.
        /// </summary>
        public static readonly int NodeWidth = 129;
        public static readonly int NodeHeight = 28;
        private static readonly int TextRectWidth = 95;
        private static readonly int BlankRectWidth = 18;
        private static readonly int ColorRectWidth = 6;
        /// <summary>
        /// The input layout runs left to right: color tab 0..6, blank band 6..24, text 24..119. The
        /// free 10 pixels on the right hold the tip of the flipped shape.
        /// </summary>
        private static readonly int InputTextRectX = ColorRectWidth + BlankRectWidth;
        private static readonly int InputBlankRectX = ColorRectWidth;
        private static readonly int InputColorRectX = 0;
        /// <summary>
        /// The output layout mirrors the input one: 129-95-18-6 gives text at 10..105, blank at
        /// 105..123 and color tab at 123..129, so the tip sits in 0..10.
        /// </summary>
        private static readonly int OutputTextRectX = NodeWidth - TextRectWidth - BlankRectWidth - ColorRectWidth;
        private static readonly int OutputBlankRectX = OutputTextRectX + TextRectWidth;
        private static readonly int OutputColorRectX = OutputBlankRectX + BlankRectWidth;

        /// <summary>
        /// These rectangles are relative to the node origin. Draw copies one and offsets it by the
        /// current bounds; Rectangle is a struct, so the static template itself never moves.
        /// </summary>
        private static readonly Rectangle NodeRectangle = new Rectangle(0, 0, NodeWidth, NodeHeight);
        /// <summary>
        /// The status rectangles start at y 1 with height 26, so the fill stays one pixel inside
        /// the top and bottom border lines.
        /// </summary>
        private static readonly Rectangle InputStatusRectangle = new Rectangle(InputTextRectX, 1, TextRectWidth, NodeHeight - 2);
        private static readonly Rectangle InputBlankRectangle = new Rectangle(InputBlankRectX, 0, BlankRectWidth, NodeHeight);
        private static readonly Rectangle InputColorRectangle = new Rectangle(InputColorRectX, 0, ColorRectWidth, NodeHeight);
        private static readonly Rectangle InputTextRectangle = new Rectangle(InputTextRectX, 0, TextRectWidth, NodeHeight);
        private static readonly Rectangle OutputStatusRectangle = new Rectangle(OutputTextRectX, 1, TextRectWidth, NodeHeight - 2);
        private static readonly Rectangle OutputBlankRectangle = new Rectangle(OutputBlankRectX, 0, BlankRectWidth, NodeHeight);
        private static readonly Rectangle OutputColorRectangle = new Rectangle(OutputColorRectX, 0, ColorRectWidth, NodeHeight);
        private static readonly Rectangle OutputTextRectangle = new Rectangle(OutputTextRectX, 0, TextRectWidth, NodeHeight);

        /// <summary>
        /// Fill color behind the text. It is changed only by SetStatusFlags and starts transparent
        /// until the first status change.
        /// </summary>
        protected Color m_statusColor = Common.TransparentColor;
        /// <summary>
        /// Diagram the symbol belongs to. Ports are created on it, and the connected-component
        /// methods read the IEC103 document from its Tag and suspend its link router.
        /// </summary>
        protected Diagram mDiagram;
        /// <summary>
        /// Two-line label of the form "address  group\nname", drawn centered by Draw and persisted
        /// by SaveTo.
        /// </summary>
        protected string m_text;
        /// <summary>
        /// Set only by the two-argument constructor or by LoadFrom. It decides the rotation in
        /// Create, the tab brush, which status-color rules apply and whether an output port may be
        /// added.
        /// </summary>
        private bool mIsInput;
        #endregion

        #region Readonly & Constant Fields
        public bool ReadOnly
        {
            get;
            set;
        }

        // Symbol is input if only if source for the port is output of logic
        // meaning that the symbol's directly connected to a composite and the composite's output port is located on Logic side
        public bool CanBeLogicInput
        {
            get
            {
                int log_col, log_row;
                // True only for a non-input symbol whose column and row map to a logic address;
                // the computed address itself is discarded. AddOutputPort uses this as its gate
                // unless forced.
                return !mIsInput && Common.GetLogicAddressBasedOnOutput(Column, Row, out log_col, out log_row);
            }
        }

        /// <summary>
        /// For input symbols, true when any directly linked node is a 1-N composite sitting on a
        /// signal-assignment output cell. Output symbols always get false.
        /// </summary>
        public bool IsSignalAssignmentInput
        {
            get
            {
                bool isSigInput = false;
                if (IsInputSymbol())
                {
                    isSigInput = GetDirectlyConnectedComponents().Where(x => (x is CPSLComposite_1N && Common.IsSignalAssignmentOutput((x as CPSLComposite_1N).Column, (x as CPSLComposite_1N).Row))).Cast<CPSLComposite_1N>().ToList().Count > 0;
                }
                return isSigInput;
            }
        }

        /// <summary>
        /// True for an input symbol that has any flip-flop among its directly linked nodes.
        /// ShowProperties uses this, through IsFlipFlopSymbol, to ignore edits on such inputs.
        /// </summary>
        public bool IsFlipFlopInput
        {
            get
            {
                bool isFlipFlopInput = false;
                if (IsInputSymbol())
                {
                    isFlipFlopInput = GetDirectlyConnectedComponents().Any(x => (x is CPSLFlipFlop));
                }
                return isFlipFlopInput;
            }
        }

        /// <summary>
        /// Output-side counterpart of IsFlipFlopInput: a non-input symbol directly linked to any
        /// flip-flop.
        /// </summary>
        public bool IsFlipFlopOutput
        {
            get
            {
                bool isFlipFlopOutput = false;
                if (!IsInputSymbol())
                {
                    isFlipFlopOutput = GetDirectlyConnectedComponents().Any(x => (x is CPSLFlipFlop));
                }
                return isFlipFlopOutput;
            }
        }

        public bool IsFlipFlopSymbol
        {
            get
            {
                return (IsFlipFlopInput || IsFlipFlopOutput);
            }
        }

        #endregion

        #region Constructors
        /// <summary>
        /// Initializes a new instance of the <see cref="CPSLSymbol"/> class.
        /// </summary>
        /// <param name="diag">The diag.</param>
        public CPSLSymbol(Diagram diag)
			: base(diag)
		{
			// Index -1 means no logic item is assigned, which UpdateSymbol and RefreshStatus treat
			// as undefined. Setting Tag to the symbol itself lets diagram-level code get back from
			// the node to this object.
			m_index = -1;
			m_status = SYMSTATUS.SYMSTATUS_ACTIVE | SYMSTATUS.SYMSTATUS_UNINITIALIZED;
			mDiagram = diag;
			Tag = this;
		}

		/// <summary>
		/// Same initialization as the other constructor, with the input flag fixed here instead of
		/// defaulting to output.
		/// </summary>
		public CPSLSymbol(Diagram diag, bool input)
			: base(diag)
		{
			mIsInput = input;
            m_index = -1;
            m_status = SYMSTATUS.SYMSTATUS_ACTIVE | SYMSTATUS.SYMSTATUS_UNINITIALIZED;
            mDiagram = diag;
            Tag = this;
		}

		#endregion

        #region Public Methods

        /// <summary>
        /// The m_created guard makes repeat calls return true without adding a second input port. A
        /// new node gets the 129x28 bounds at the origin, only a move handle, one input port and,
        /// for inputs, the 180° rotation. The method always returns true.
        /// </summary>
        public bool Create()
		{
			if (m_created)
				return true;

			Bounds = NodeRectangle;
			EnabledHandles = AdjustmentHandles.Move;

			AddInputPort();
			if (IsInputSymbol())
				RotationAngle = 180;		// Input symbols are horisontaly flipped to point left ala EPMG

			m_created = true;
			return true;
		}

        /// <summary>
        /// The orientation is chosen from RotationAngle rather than the input flag, so it follows
        /// whatever rotation Create or later code applied. The band rectangles switch between the
        /// input and output layouts on the same test.
        /// </summary>
        public override void Draw(IGraphics graphics, RenderOptions options)
        {
            base.Draw(graphics, options);

            Rectangle bound = GetBoundsToDraw();

            // Draw border
            Point[] points;
            // The flipped outline mirrors x. With bounds at x 100, the tip lands at 228/229, the
            // shoulders at 220 and the square end at 100.
            if (RotationAngle == 180)
            {
                // Flip graphically
                points = new Point[]
                {
                        new Point(bound.X + NodeRectangle.Width, bound.Y + NodeRectangle.Height / 2),
                        new Point(bound.X + NodeRectangle.Width - 1, bound.Y + NodeRectangle.Height / 2),
                        new Point(bound.X + NodeRectangle.Width - 9, bound.Y),
                        new Point(bound.X, bound.Y),
                        new Point(bound.X, bound.Y + NodeRectangle.Height),
                        new Point(bound.X + NodeRectangle.Width - 9, bound.Y + NodeRectangle.Height),
                        new Point(bound.X + NodeRectangle.Width - 1, bound.Y + NodeRectangle.Height / 2)
                };
            }
            else
            {
                // Unflipped outline: the tip sits at the left middle (x+1, y+14), the shoulders at
                // x+9 on the top and bottom edges, and the square end at x+129.
                points = new Point[]
                {
                        new Point(bound.X, bound.Y + NodeRectangle.Height / 2),
                        new Point(bound.X + 1, bound.Y + NodeRectangle.Height / 2),
                        new Point(bound.X + 9, bound.Y),
                        new Point(bound.X + NodeRectangle.Width, bound.Y),
                        new Point(bound.X + NodeRectangle.Width, bound.Y + NodeRectangle.Height),
                        new Point(bound.X + 9, bound.Y + NodeRectangle.Height),
                        new Point(bound.X + 1, bound.Y + NodeRectangle.Height / 2)
                };
            }
            // The fill goes first so the outline stays visible. Repeating the second point at the
            // end makes DrawLines close the shape back at the tip.
            graphics.FillPolygon(Common.BackgroundBrush, points);
            graphics.DrawLines(Common.ForegroundPen, points);

            // Drawing order matters: status fill, then blank band outline, then tab fill and
            // outline, and finally the text on top so nothing covers it.
            SolidBrush statusBrush = new SolidBrush(m_statusColor);
            Rectangle statusRectangle = RotationAngle == 180 ? InputStatusRectangle : OutputStatusRectangle;
            statusRectangle.X += bound.X;
            statusRectangle.Y += bound.Y;
            graphics.FillRectangle(statusBrush, statusRectangle);

            Rectangle blankRectangle = RotationAngle == 180 ? InputBlankRectangle : OutputBlankRectangle;
            blankRectangle.X += bound.X;
            blankRectangle.Y += bound.Y;
            graphics.DrawRectangle(Common.ForegroundPen, blankRectangle);

            // Virtual, so subclasses can change the tab color while the layout stays the same.
            Brush colorBrush = GetColorRectangleBrush();
            Rectangle colorRectangle = RotationAngle == 180 ? InputColorRectangle : OutputColorRectangle;
            colorRectangle.X += bound.X;
            colorRectangle.Y += bound.Y;
            graphics.FillRectangle(colorBrush, colorRectangle);
            graphics.DrawRectangle(Common.ForegroundPen, colorRectangle);

            Rectangle textRectangle = RotationAngle == 180 ? InputTextRectangle : OutputTextRectangle;
            textRectangle.X += bound.X;
            textRectangle.Y += bound.Y;
            // Centering on both axes places the two label lines in the middle of the text band.
            StringFormat textFormat = new StringFormat()
            {
                LineAlignment = StringAlignment.Center,
                Alignment = StringAlignment.Center
            };
            graphics.DrawString(m_text, Common.DefaultSymbolFont, Common.ForegroundBrush, textRectangle, textFormat);
        }

        /// <summary>
        /// Static, so callers can size or place a symbol before any instance exists; always 129x28.
        /// </summary>
        public static Size GetBoundSize()
        {
            return NodeRectangle.Size;
        }

        public string GetText()
        {
            return m_text;
        }

        public void SetText(string text)
        {
            m_text = text;
        }

        /// <summary>
        /// Handles three cases in order. A symbol linked to an output symbol that sits on a
        /// signal-assignment cell edits that cell and returns. A read-only composite gives a
        /// warning. An input symbol otherwise picks a new logic item for its composite.
        /// </summary>
        public void ShowProperties(PSLDocument doc, PSLEquationType equationType = PSLEquationType.None)
        {
            IEC103PSLDocument doc_IEC103 = doc as IEC103PSLDocument;
            // Handle connected logic output
            CPSLSymbol logicOutput = GetConnectedLogicOutput();
            int column2;
            int row2;
            // The mapped signal-assignment cell (column2, row2) is the one opened for editing, not
            // the output symbol's own cell.
            if (logicOutput != null && Common.GetSigAssignAddressBasedOnOutput(logicOutput.Column, logicOutput.Row, out column2, out row2))
            {
                SettingsDocumentItem item2;
                AIec103Setting settingSA;
                if (doc_IEC103.EditItem(column2, row2, out item2, true))
                {
                    settingSA = item2.Tag as AIec103Setting;
                    // update value for this input
                    if (settingSA.ValueByIndex.Count > 0)
                    {
                        UpdateSymbol(settingSA.ValueByIndex[0], item2);
                    }
                }
                // Returning here means the composite handling below never runs for symbols on this
                // path.
                return;
            }

            // Handle connected composite
            CPSLComposite comp = FindConnectedComposite();
            if (comp != null && comp.GetStatus(SYMSTATUS.SYMSTATUS_READONLY))
            {
                MessageBox.Show(LanguageResources.GetString("PSL_EDITOR_ThisSymbolIsReadOnly"), LanguageResources.GetString("PSL_EDITOR_Caption"), MessageBoxButtons.OK, MessageBoxIcon.Warning);

                return;
            }
            // Only input symbols are checked here. Flip-flop inputs are ignored silently, unlinked
            // inputs get an information box and read-only inputs get a warning. Output symbols
            // fall through, but the action block below does nothing for them.
            if (IsInputSymbol())
            {
                if (IsFlipFlopSymbol)
                {
                    return;
                }
                if (comp == null)
                {
                    MessageBox.Show(LanguageResources.GetString("PSL_EDITOR_ThisSymbolIsNotConnected"), LanguageResources.GetString("PSL_EDITOR_Caption"), MessageBoxButtons.OK, MessageBoxIcon.Information);

                    return;
                }
                if (GetStatus(SYMSTATUS.SYMSTATUS_READONLY))
                {
                    MessageBox.Show(LanguageResources.GetString("PSL_EDITOR_ThisSymbolIsReadOnly"), LanguageResources.GetString("PSL_EDITOR_Caption"), MessageBoxButtons.OK, MessageBoxIcon.Warning);

                    return;
                }
            }

            if (comp != null)
            {
                SettingsDocumentItem item = null;
                // get fresh item from disk to avoid case
                // when item is deleted and there is a memory error
                if (!doc.GetItem(comp.Column, comp.Row, out item))
                    return;

                AIec103Setting setting = item.Tag as AIec103Setting;
                if (IsInputSymbol())
                {
                    // 1-N composites open their own properties. Every other composite kind lets
                    // the user choose a logic item from the composite's setting.
                    if (comp is CPSLComposite_1N)
                    {
                        comp.ShowProperties();
                    }
                    else
                    {
                        LogicItem selectedItem = doc_IEC103.SelectLogicItem(setting);
                        // A null selection leaves the symbol and all composites as they were.
                        if (selectedItem != null)
                        {
                            // The order is deliberate. Composites behind linked gates get the new
                            // item first, then this symbol takes the item's index, then the
                            // composite checks completeness. Logic composites then refresh
                            // flip-flops, merge duplicate inputs, reconnect outputs and redraw
                            // links.
                            UpdateConnectedComponents(setting, selectedItem);
                            UpdateSymbol(selectedItem.Idx, item);
                            comp.CheckCompleteComposite();

                            // Match any inputs equal to the new link, even if they don't point to this symbol
                            // Find the connected outputs and merge
                            if (comp is CPSLComposite_Logic)
                            {
                                (comp as CPSLComposite_Logic).UpdateFlipFlops(-1);
                                (comp as CPSLComposite_Logic).UpdateCompositeInputFlipFlop();
                                (comp as CPSLComposite_Logic).FindAndMergeMatchingInputs(this);
                                (comp as CPSLComposite_Logic).FindAndConnectLogicOutput(this);
                                (comp as CPSLComposite_Logic).RefreshLinks();
                            }
                        }
                    }
                }
            }
        }

        public bool IsInputSymbol()
        {
            return mIsInput;
        }

        /// <summary>
        /// Normalizes the incoming index before storing it: -1 and any value of 65535 or more
        /// become -1. For example 70000 gives -1 and 12 stays 12. The stored m_index then drives
        /// the label and the DEFINED flag.
        /// </summary>
        public void UpdateSymbol(int index, SettingsDocumentItem setting)
        {
            int idx = -1;
            AIec103Setting iSetting = setting.Tag as AIec103Setting;

            // Logic address 65535 means empty for all inputs in all Settings
            // Logic address -1 means empty for composite input in all Settings
            if (index == -1)
            {
                idx = -1;
            }
            else
            {
                idx = (index >= 65535) ? -1 : index;
            }


            string addr = "";
            string name = "";
            string group = "";

            m_index = idx;

            // Write the index of logic bit
            int i = -1;
            if (m_index != -1)
            {
                if (IsInputSymbol())
                {
                    // Remove logic type from the logic address
                    int index_noType = IsInputSymbol() ? m_index & 0xFFFF : m_index;
                    // The lookup uses only the low 16 bits of the stored index. When no item in
                    // the value list matches, the raw m_index is used as the position.
                    LogicItem item = iSetting.ValueByLogicItemList.Find(x => x.Idx == index_noType);
                    if (item != null)
                    {
                        i = item.Idx;
                    }
                    else
                    {
                        i = m_index;
                    }
                }
                else
                {
                    i = m_index;
                }
            }

            if (i >= 0)
            {
                // i is a position in the setting's possible-item list, and that item supplies the
                // label text and the address.
                LogicItem item = iSetting.IndexStrings_AsPossibleLogicItems()[i];
                addr = item.CellAddress;
                name = item.Name;
                group = item.Group;
                SetAddress(item.CellAddress);

            }
            // With no item (i stays -1) the label becomes just the separators, and SetAddress is
            // not called, so any earlier address stays.
            SetText(addr + "  " + group + "\n" + name);

            // The flag is toggled only when it disagrees with m_index != -1. For example, m_index
            // 12 with DEFINED clear sets it; m_index -1 with DEFINED set clears it.
            bool status = GetStatus(SYMSTATUS.SYMSTATUS_DEFINED);
            if (status != (m_index != -1))
            {
                SetStatus(SYMSTATUS.SYMSTATUS_DEFINED, !status);
            }
        }

        /// <summary>
        /// Labels the symbol from a setting item itself rather than from a logic item: the
        /// setting's own column, row, name and parent group. It returns quietly when the item, its
        /// Tag or the ISetting cast is null, and marks the symbol defined without any further
        /// check.
        /// </summary>
        public virtual void UpdateSymbol(SettingsDocumentItem settingItem)
        {
            if (settingItem == null || settingItem.Tag == null)
            {
                return;
            }

            ISetting setting = settingItem.Tag as ISetting;
            if (setting == null)
            {
                return;
            }

            AIec103Setting iSetting = setting as AIec103Setting;

            string addr = Common.FormatAddress(iSetting.Column, iSetting.Row);
            string name = iSetting.Name;
            string group = iSetting.Parent.Name;
            SetText(addr + "  " + group + "\n" + name);
            SetAddress(addr);
            // Change status if this is an existing setting item belonging to logic group
            SetStatus(SYMSTATUS.SYMSTATUS_DEFINED, true);
        }

        /// <summary>
        /// Sets the address and label from the item but leaves m_index unchanged. DEFINED is set
        /// when the item has an index of 0 or more, or a non-empty cell address.
        /// </summary>
        [CLSCompliant(false)]
        public void UpdateSymbol(LogicItem item)
        {
            SetAddress(item.CellAddress);

            string addr = item.CellAddress;
            string name = item.Name;
            string group = item.Group;
            SetText(addr + "  " + group + "\n" + name);

            // Change status if this is an existing setting item belonging to logic group
            bool stat = (item.Idx >= 0 || !String.IsNullOrEmpty(item.CellAddress));
            SetStatus(SYMSTATUS.SYMSTATUS_DEFINED, stat);
        }

        /// <summary>
        /// Sets the extended status flags.
        /// </summary>
        /// <param name="flags">The flags.</param>
        public override void SetStatusFlags(SYMSTATUS flags)
		{
			// Exclude active subscribe bit
			flags &= ~SYMSTATUS.SYMSTATUS_ACTIVE_SUBSCRIBE;

			// The subscribe bit is cleared before comparing, so a change in that bit alone neither
			// updates the flags nor repaints. Any other unchanged state also skips the repaint.
			if (m_status == flags)
				return;

			m_status = flags;

			Color brush = Common.TransparentColor;

			// Color priority for inputs: not defined gives red; in a cluster but not valid gives
			// red; not in a cluster gives yellow; bad input gives red; not active gives green;
			// otherwise transparent. For example, DEFINED|INCLUSTER|VALID|ACTIVE is transparent,
			// and dropping ACTIVE turns it green.
			if (IsInputSymbol())
			{
				if (!GetStatus(SYMSTATUS.SYMSTATUS_DEFINED))
				{
					brush = Common.RedColor;
				}
				else if (GetStatus(SYMSTATUS.SYMSTATUS_INCLUSTER) && !GetStatus(SYMSTATUS.SYMSTATUS_VALID))
				{
					brush = Common.RedColor;
				}
				else if (!GetStatus(SYMSTATUS.SYMSTATUS_INCLUSTER))
				{
					brush = Common.YellowColor;
				}
				else if (GetStatus(SYMSTATUS.SYMSTATUS_BADINPUT))
				{
					brush = Common.RedColor;
				}
				else if (!GetStatus(SYMSTATUS.SYMSTATUS_ACTIVE))
				{
					brush = Common.GreenColor;
				}
			}
			else
			{
				// Outputs use the same order without the in-cluster-but-not-valid check, so an
				// output in a cluster lacking VALID and BADINPUT still shows transparent or green.
				if (!GetStatus(SYMSTATUS.SYMSTATUS_DEFINED))
				{
					brush = Common.RedColor;
				}
				else if (!GetStatus(SYMSTATUS.SYMSTATUS_INCLUSTER))
				{
					brush = Common.YellowColor;
				}
				else if (GetStatus(SYMSTATUS.SYMSTATUS_BADINPUT))
				{
					brush = Common.RedColor;
				}
				else if (!GetStatus(SYMSTATUS.SYMSTATUS_ACTIVE))
				{
					brush = Common.GreenColor;
				}
			}

			m_statusColor = brush;

			Repaint();
		}

		#endregion

		#region Public Methods

		/// <summary>
		/// Rebuilds the flags from scratch, so bits such as UNINITIALIZED are dropped. Exactly one
		/// of VALID or BADINPUT is set, depending on isIncluded. For example, an active composite,
		/// index 5 and isIncluded false give INCLUSTER|DEFINED|BADINPUT|ACTIVE, which paints an
		/// input red.
		/// </summary>
		public void RefreshStatus(CPSLComposite pComp, bool isIncluded)
		{
			SYMSTATUS eStatus = (SYMSTATUS)0;

			if (pComp != null)
			{
				eStatus |= SYMSTATUS.SYMSTATUS_INCLUSTER;
			}

			// Either a logic index or a non-empty address counts as defined.
			if (GetIndex() != -1 || !String.IsNullOrEmpty(GetAddress()))
			{
				eStatus |= SYMSTATUS.SYMSTATUS_DEFINED;
			}

			if (isIncluded)
			{
				eStatus |= SYMSTATUS.SYMSTATUS_VALID;
			}
			else
			{
				eStatus |= SYMSTATUS.SYMSTATUS_BADINPUT;
			}

			if (pComp != null)
			{
				if (pComp.GetStatus(SYMSTATUS.SYMSTATUS_ACTIVE))
				{
					eStatus |= SYMSTATUS.SYMSTATUS_ACTIVE;
				}
			}

			SetStatusFlags(eStatus);
		}
		#endregion

		#region Protected and Private Methods
		/// <summary>
		/// Gets the brush to fill the additional rectangle (at the end of the symbol).
		/// </summary>
		/// <returns></returns>
		protected virtual Brush GetColorRectangleBrush()
        {
            // Output symbols use the output brush for the tab; input symbols use the input brush.
            if(!mIsInput)
            {
                return Common.OutputBrush;
            }
            return Common.InputBrush;
		}

		/// <summary>
		/// Recomputes flags for output symbols only; input symbols return with their status
		/// untouched. When pSym is null, it falls back to the component reached through link 0. If
		/// that lookup fails, the symbol is treated as unlinked and gets no cluster bits.
		/// </summary>
		public void UpdateStatus(CPSLSymbolComponent pSym)
		{
			if (mIsInput)
				return;

			CPSLGatter pGat = null;
			CPSLComposite pComp = null;
			CPSLLinkComponent pLink = null;

			if (pSym == null)
			{
				if (!GetConnectedSymbolComponent(0, out pLink, out pSym))
				{
					pSym = null;
				}
			}

			if (pSym is CPSLGatter)
			{
				pGat = (CPSLGatter)pSym;
			}
			if (pSym is CPSLComposite)
			{
				pComp = (CPSLComposite)pSym;
			}

			SYMSTATUS m_eStatus = (SYMSTATUS)0;

			// A composite passes on its VALID, ACTIVE and BADINPUT bits, while a gate adds only
			// INCLUSTER.
			if (pComp != null)
			{
				m_eStatus |= SYMSTATUS.SYMSTATUS_INCLUSTER;

				if (pComp.GetStatus(SYMSTATUS.SYMSTATUS_VALID))
				{
					m_eStatus |= SYMSTATUS.SYMSTATUS_VALID;
				}
				if (pComp.GetStatus(SYMSTATUS.SYMSTATUS_ACTIVE))
				{
					m_eStatus |= SYMSTATUS.SYMSTATUS_ACTIVE;
				}
				if (pComp.GetStatus(SYMSTATUS.SYMSTATUS_BADINPUT))
				{
					m_eStatus |= SYMSTATUS.SYMSTATUS_BADINPUT;
					
				}
			}
			else if (pGat != null)
			{
				m_eStatus |= SYMSTATUS.SYMSTATUS_INCLUSTER;
			}

			// This test uses m_index >= 0, whereas RefreshStatus tests != -1. Here any negative
			// index counts as undefined unless an address is set.
			if (m_index >= 0 || !String.IsNullOrEmpty(m_address))
			{
				m_eStatus |= SYMSTATUS.SYMSTATUS_DEFINED;
			}

			SetStatusFlags(m_eStatus);
		}

		/// <summary>
		/// Accepts the link.
		/// </summary>
		/// <param name="source">The source.</param>
		/// <returns></returns>
		public override bool AcceptLink(CPSLSymbolComponent source)
		{
			// Symbols never accept a link through this check, whatever the source.
			return false;
		}

		public override bool CanBeLinkStartPoint()
		{
			// A symbol that already has any link refuses to start or end another.
			return GetAllLinks().Count == 0;
		}

		public override bool CanBeLinkEndPoint()
		{
			return GetAllLinks().Count == 0;
		}

		/// <summary>
		/// Adds the input port.
		/// </summary>
		public void AddInputPort()
		{
			// Each call adds another input port, registered both as a port and as an anchor point.
			// Create's guard keeps this to a single call through Create.
			CPSLPort pPort = new CPSLPort(mDiagram, false);
			pPort.X = 0;
			pPort.Y = 50;
			InsertPort(-1, pPort);
			AnchorPattern.Points.Add(pPort);
		}

		/// <summary>
		/// Gets the input port idx.
		/// </summary>
		/// <returns></returns>
		public int GetInputPortIdx()
		{
			// The result is a position within AnchorPattern.Points. It is the first anchor that is
			// a port and not an output port.
			CPSLPort port = AnchorPattern.Points.Where(x => x as CPSLPort != null && (x as CPSLPort).IsOutputPort == false).Cast<CPSLPort>().FirstOrDefault();
			return AnchorPattern.Points.IndexOf(port);
		}

		/// <summary>
		/// Adds the output port.
		/// </summary>
		public bool AddOutputPort(bool force = false)
		{
            // Without force, input symbols and outputs with no logic address are refused; force
            // bypasses only this check. It returns true only when a port was actually inserted.
            if (mIsInput || !CanBeLogicInput)
            {
                if (!force)
                {
                    return false;
                }
            }
			CPSLPort pPort = new CPSLPort(mDiagram, true);
			pPort.X = 100;
			pPort.Y = 50;

			//No duplicate output ports
			if (!AnchorPattern.Points.Any(x => x as CPSLPort != null && (x as CPSLPort).IsOutputPort))
			{
				InsertPort(-1, pPort);
				return true;
			}
			return false;
		}

		/// <summary>
		/// Gets the <see cref="CPSLGatter" /> connected to this symbol
		/// </summary>
		/// <returns></returns>
		public CPSLGatter GetConnectedGate()
		{
			// Searches every dependent node for a gate whose direct inputs or outputs include this
			// symbol. The first match is returned, or null when there is none.
			CPSLGatter rval = null;
			var components = new CODComponentSet();
			GetAllDependents(components);
			if(components.Count > 0)
			{
				var inputs = new CODComponentSet();
				var outputs = new CODComponentSet();
				foreach(DiagramNode component in components)
				{
					CPSLGatter gate = component as CPSLGatter;
					if(gate != null)
					{
						gate.GetDirectlyConnectedSymbols(out inputs, out outputs);
						if(inputs.Contains(this) || outputs.Contains(this))
						{
							rval = component as CPSLGatter;
							break;
						}
					}
				}
			}

			return rval;
		}


		private CPSLSymbol GetConnectedLogicOutput()
		{
			DiagramLinkCollection links = GetAllLinks();
			CPSLSymbol connectedSymbol = null;
			foreach (CPSLLinkComponent pLink in links)
			{
                if(pLink.Origin is CPSLSymbol && !(pLink.Origin as CPSLSymbol).IsInputSymbol())
                {
                    connectedSymbol = pLink.Origin as CPSLSymbol;
                }
                else if(pLink.Destination is CPSLSymbol && !(pLink.Destination as CPSLSymbol).IsInputSymbol())
                {
                    connectedSymbol = pLink.Destination as CPSLSymbol;
                }
			}

			return connectedSymbol;
		}

		public CPSLSymbol GetConnectedSigAssignInput()
		{
			// Stops at the first link that yields a component. For an origin composite it takes
			// the composite's first input; for a destination composite it takes the composite
			// itself. The result is that component cast to a symbol, which is null when it is not
			// one.
			DiagramLinkCollection links = GetAllLinks();
			CPSLSymbolComponent logicInputComponent = null;
			CPSLSymbol logicInput = null;
			foreach (CPSLLinkComponent pLink in links)
			{
                if(pLink.Origin is CPSLComposite_1N && Common.IsSignalAssignmentOutput((pLink.Origin as CPSLComposite_1N).Column, (pLink.Origin as CPSLComposite_1N).Row))
                {
                    logicInputComponent = (pLink.Origin as CPSLComposite_1N).GetInputComponent(0);
                }
                else if(pLink.Destination is CPSLComposite_1N && Common.IsSignalAssignmentOutput((pLink.Destination as CPSLComposite_1N).Column, (pLink.Destination as CPSLComposite_1N).Row))
                {
                    logicInputComponent = (pLink.Destination as CPSLComposite_1N);
                }
                if (logicInputComponent != null)
                {
                    logicInput = logicInputComponent as CPSLSymbol;
                    break;
                }
			}

			return logicInput;
		}

        /// <summary>
        /// Collects the far end of each link. A node linked twice appears twice, and a link with
        /// this symbol at both ends adds nothing.
        /// </summary>
        public List<DiagramNode> GetDirectlyConnectedComponents()
        {
            DiagramLinkCollection links = GetAllLinks();
            var components = new List<DiagramNode>();
            foreach (DiagramLink link in links)
            {
                if (link.Origin != this)
                {
                    components.Add(link.Origin);
                }
                if (link.Destination != this)
                {
                    components.Add(link.Destination);
                }
            }
            return components;
        }
        
        /// <summary>
        /// Document link and node events and the link router stay paused during the whole removal
        /// and are restored at the end. This keeps the removals from triggering the document's
        /// handlers or re-routing links mid-change.
        /// </summary>
        public void RemoveConnectedComponents()
        {
            IEC103PSLDocument doc = mDiagram.Tag as IEC103PSLDocument;

            List<DiagramNode> components = GetDirectlyConnectedComponents();

            doc.mIgnoreLinkEvents = true;
            doc.mIgnoreNodeEvents = true;
            mDiagram.SuspendLinkRouter();

            List<DiagramNode> compsToRemove = new List<DiagramNode>();

            for (int i = 0; i < components.Count; i++)
            {
                if (components[i] is CPSLGatter)
                {
                    // For each linked gate, this symbol's address is first removed from the value
                    // of the gate's composite.
                    CPSLComposite compositeSymbol = (components[i] as CPSLGatter).FindConnectedComposite();
                    // Mark all referenced symbols for deletion
                    compositeSymbol.RemoveInputFromValue(GetAddress());
                    // A 1-N composite's inputs and its outputs outside the logic group are queued
                    // for removal; the list check prevents duplicates. The composite itself is
                    // removed right away unless it is already queued.
                    if (compositeSymbol is CPSLComposite_1N)
                    {
                        CODComponentSet inputs = new CODComponentSet();
                        CODComponentSet outputs = new CODComponentSet();
                        compositeSymbol.GetDirectlyConnectedSymbols(out inputs, out outputs);


                        foreach (CPSLSymbolComponent item in inputs)
                        {
                            if (!compsToRemove.Contains(item))
                            {
                                compsToRemove.Add(item);
                            }
                        }

                        foreach (CPSLSymbolComponent item in outputs)
                        {
                            if (!compsToRemove.Contains(item) && !doc.BelongsToLogicGroup(item.Column, item.Row))
                            {
                                compsToRemove.Add(item);
                            }
                        }

                        if (!compsToRemove.Contains(compositeSymbol))
                        {
                            // Delete composite manually
                            mDiagram.Items.Remove(compositeSymbol);
                        }
                    }

                }
            }

            // Queued nodes are removed only after the scan, so each node is removed once even when
            // reached through several gates.
            for (int i = 0; i < compsToRemove.Count; i++)
            {
                mDiagram.Items.Remove(compsToRemove[i]);
            }

            doc.mIgnoreLinkEvents = false;
            doc.mIgnoreNodeEvents = false;
            mDiagram.ResumeLinkRouter(false);
        }

        /// <summary>
        /// Events and routing are paused the same way as in RemoveConnectedComponents. Composites
        /// behind linked gates receive the new logic item, or, when newValue is null, the item
        /// matching the setting's first stored value.
        /// </summary>
        [CLSCompliant(false)]
        public void UpdateConnectedComponents(AIec103Setting setting, LogicItem newValue = null)
        {
            IEC103PSLDocument doc = mDiagram.Tag as IEC103PSLDocument;

            List<DiagramNode> components = GetDirectlyConnectedComponents();

            doc.mIgnoreLinkEvents = true;
            doc.mIgnoreNodeEvents = true;
            mDiagram.SuspendLinkRouter();

            for (int i = 0; i < components.Count; i++)
            {
                if (components[i] is CPSLGatter)
                {
                    CPSLComposite compositeSymbol = (components[i] as CPSLGatter).FindConnectedComposite();


                    SettingsDocumentItem item3 = null;
                    // get fresh item from disk to avoid case
                    // when item is deleted and there is a memory error
                    if (!doc.GetItem(compositeSymbol.Column, compositeSymbol.Row, out item3))
                        continue;

                    AIec103Setting aIecSetting2 = item3.Tag as AIec103Setting;

                    LogicItem logicVal;
                    if(newValue != null)
                    {
                        logicVal = newValue;
                    }
                    else
                    {
                        logicVal = setting.IndexStrings_AsPossibleLogicItems().Where(x => x.Idx == setting.ValueByIndex[0]).FirstOrDefault();
                    }
                    if (logicVal != null)
                    {
                        // Items are matched by cell address within the composite's own item list,
                        // not by index, because the two settings may number their items
                        // differently.
                        LogicItem itemLogic = aIecSetting2.IndexStrings_AsPossibleLogicItems().Where(x => x.CellAddress == logicVal.CellAddress).FirstOrDefault();
                        if (itemLogic != null)
                        {
                            compositeSymbol.UpdateSettingValue(aIecSetting2, this, itemLogic);
                        }
                        else
                        {
                            compositeSymbol.RemoveInputFromValue(GetAddress());
                            if (compositeSymbol is CPSLComposite_1N && Common.IsSignalAssignmentOutput((compositeSymbol as CPSLComposite_1N).Column, (compositeSymbol as CPSLComposite_1N).Row))
                            {
                                // Delete composite manually
                                mDiagram.Items.Remove(compositeSymbol as CPSLComposite_1N);
                            }
                        }
                        // The layout is refreshed whenever a value was found, whether the
                        // composite was updated or an input removed. When no value is found the
                        // composite is left untouched.
                        compositeSymbol.UpdateLayout();
                    }
                }
            }

            doc.mIgnoreLinkEvents = false;
            doc.mIgnoreNodeEvents = false;
            mDiagram.ResumeLinkRouter(false);
        }
        #endregion

        #region Overriden Methods

        protected override void SaveTo(BinaryWriter writer, PersistContext context)
		{
			base.SaveTo(writer, context);
			// Written after the base data, so LoadFrom must read the text and then the flag in
			// this same order. m_text must not be null here, because BinaryWriter.Write(string)
			// throws on null.
			writer.Write(m_text);
			writer.Write(mIsInput);
		}

		protected override void LoadFrom(BinaryReader reader, PersistContext context)
		{
			base.LoadFrom(reader, context);
			// Reads back exactly what SaveTo wrote after the base data: the text first, then the
			// input flag.
			m_text = reader.ReadString();
			mIsInput = reader.ReadBoolean();
		}


		#endregion
	}
}
