/*
 * A composite symbol of type IOSYMBOLID_MN, set up as an OR gate, whose inputs are stored as
 * indexes into its setting's possible logic items. UpdateSettingValue and RemoveInputFromValue
 * rebuild that index list from the setting's current value and write it back through the
 * IEC103PSLDocument held in the diagram's Tag. RemoveInputFromValue then runs
 * CheckCompleteComposite. UpdateLayout stacks the input symbols to the left of the gate.
 */
using System;
using System.Drawing;
using System.IO;
using System.Windows.Forms;
using System.Collections.Generic;

using MindFusion.Drawing;
using MindFusion.Diagramming;

using IEC103DotNetDriver.File.Iec103;

using Studio.View.Module.Document;
using Studio.View.Module.IEC103.Documents;

namespace PSLLib.Symbols
{
    public class CPSLComposite_MN : CPSLComposite
    {
        public CPSLComposite_MN(Diagram diag)
            : base(diag)
        {
            m_index = -1;
            m_GatterType = GATE_TYPE.OR;
            m_status = SYMSTATUS.SYMSTATUS_ACTIVE
                | SYMSTATUS.SYMSTATUS_UNINITIALIZED;
            m_type = IOSYMBOL.IOSYMBOLID_MN;
            Tag = this;
        }
        #region Overriden virtual functions
        public override void UpdateLayout()
        {
            base.UpdateLayout();

            mDiag.SuspendLinkRouter();
            PointF ptCenter = GetCenter();

            int iNumInputs = GetNumInputPorts();
            // The column of inputs is centered on the gate center, with each input
            // GATTER_MIN_HEIGHT tall and GATTER_GAP_Y between them. With height 20, gap 10 and
            // three inputs, the first top is cy - 10 - 30 = cy - 40 and the step is 30. The tops
            // are then cy - 40, cy - 10 and cy + 20, so the middle input is centered on cy.
            float fInputPosY = ptCenter.Y - Common.GATTER_MIN_HEIGHT / 2 - (iNumInputs - 1) * ((Common.GATTER_GAP_Y + Common.GATTER_MIN_HEIGHT) / 2);
            float fInputPosYStep = Common.GATTER_MIN_HEIGHT + Common.GATTER_GAP_Y;

            for (int i = 0; i < iNumInputs; i++)
            {
                CPSLSymbolComponent pSymbol = GetInputComponent(i);
                // A missing input component is skipped but keeps its slot, because fY uses i.
                if (pSymbol != null)
                {
                    float fX = Bounds.X - Common.GATTER_GAP_X - pSymbol.Bounds.Width;
                    float fY = fInputPosY + i * fInputPosYStep;

                    pSymbol.Move(fX, fY);
                }
            }
            // Routing stays suspended while the inputs move, and links are refreshed afterwards
            // against the final positions.
            mDiag.ResumeLinkRouter(false);
            RefreshLinks();
        }
        public override void CreateRelatedComponents(SettingsDocumentItem setting, ref CODComponentSet pExtSet, bool editMode = true)
        {
            RefreshLayout(setting, ref pExtSet);
            m_created = true;
        }
        [CLSCompliant(false)]
        public override void UpdateSettingValue(AIec103Setting setting, CPSLSymbol input, LogicItem newValue)
        {
            var doc = (mDiag.Tag as IEC103PSLDocument);
            List<int> v = new List<int>(setting.ValueByIndex);
            // ValueByIndex holds indexes into the possible logic items, so the input is turned
            // into such an index by matching its cell address. A result of -1 means the input is
            // not among them.
            int indexOld = setting.IndexStrings_AsPossibleLogicItems().FindIndex(x => x.CellAddress == input.GetAddress());
            // If the old input is one of the possible logic items and its position is in the value
            // list, its entry is replaced in place so the input order is kept. Otherwise the new
            // item is appended as an additional input.
            int posOld = indexOld >= 0 ? v.FindIndex(x => x == indexOld) : -1;
            if (posOld >= 0)
                v[posOld] = newValue.Idx;
            else
                v.Add(newValue.Idx);
            doc.SetSettingValueByIndex(setting, v);
        }
        public override void RemoveInputFromValue(string inputAddress)
        {
            var doc = mDiag.Tag as IEC103PSLDocument;

            SettingsDocumentItem settingDocItem;
            // If there is no setting at this composite's column and row, nothing changes and
            // CheckCompleteComposite is not run.
            if (!doc.GetItem(Column, Row, out settingDocItem))
                return;
            var idx = settingDocItem.Tag as AIec103Setting;

            List<int> v = new List<int>(idx.ValueByIndex);
            int indexOld = idx.IndexStrings_AsPossibleLogicItems().FindIndex(x => x.CellAddress == inputAddress);
            if (indexOld >= 0)
            {
                // Only the first occurrence is removed. If the input is not found, the unchanged
                // list is still written back and the check still runs.
                var index = v.FindIndex(x => x == indexOld);
                if (index >= 0)
                    v.RemoveAt(index);
            }
            doc.SetSettingValueByIndex(idx, v);
            CheckCompleteComposite();
        }
        #endregion
        #region Persistence
        protected override void SaveTo(BinaryWriter writer, PersistContext context)
        {
            base.SaveTo(writer, context);
        }
        protected override void LoadFrom(BinaryReader reader, PersistContext context)
        {
            base.LoadFrom(reader, context);
        }
        #endregion
    }
}
