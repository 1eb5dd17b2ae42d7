/*
 * Strips data-flow configuration from one IED for each update call: GSE control blocks with their
 * GSE communication entries, report control blocks, data sets, and finally ExtRef inputs.
 * TransformationUpdate calls GoDataFlowDel, which runs the four removal steps in that order and
 * stops at the first one that returns false; each step shown returns true. Every step copies its
 * matches into a list before removing anything, so the tree is never changed while it is being
 * enumerated. The root's change-set number is bumped once per removed control block, report or
 * data set, but not for ExtRef or Inputs removals. The plugin takes no parameters and only
 * requires an edition 1 schema.
 */
using System.Linq;

using NLog;

using SclMng.Core;
using SclMng.Plugin;

namespace  SclMng.Plugin.Tr //[Frontend]SCL transformation sample{ Remove datflow
{
    public class DataFlowDel : SclMngTBase
    {
        public DataFlowDel()
        {
            SclTransformationPluginReference plgRef = SclTransformationPluginReference.Build(1, 203);
            SclTransformationPluginVersion plgVers = SclTransformationPluginVersion.Build(1, 0);
            SclTransformationPluginKey plgKey = SclTransformationPluginKey.Build(plgRef, plgVers);
            SclTransformationPluginId_ = SclTransformationUpdatePluginId.Build(plgKey,
                (SclTransformationDefinition.SCL_TRANSFORMATION_UPDATE_ORIGIN)(1),
                "DataFlowDel",
                "Remove DataFlow : GSE, GSEControl, Report, DataSet");
        }

        /// <summary>
        /// No parameter is ever read, so every parameter set is accepted, including null.
        /// </summary>
        public override bool ValidateParameterS(SclTransformationParameterS parameters)
        {
            return true;
        }

        public override bool TransformationUpdate(IED ied, 
            SclTransformationDefinition.SCL_TRANSFORMATION_UPDATE_ORIGIN origin, out bool useReverseTransformation, SclTransformationParameterS param = null)
        {
            useReverseTransformation = false; /* No need reverse trnasformation */
            return GoDataFlowDel(ied);
        }
        bool GoDataFlowGseDel(IED ied)
        {
            // Elements are cast to GSEControl and then collected as SclElement; the foreach casts
            // them back to GSEControl.
            foreach (GSEControl gcb in ((SclElement)ied).GetSclElemDescendants(SclDef.SCL_E_GSEControl).Select(el => (GSEControl)el).ToList<SclElement>())
            {
                // The GSE is looked up before its control block is removed. A control block
                // without a GSE skips straight to its own removal.
                GSE gse = gcb.GetGSE();
                if (gse != null)
                    gse.GetConnectedAP().RemoveGSE(gse);

                gcb.GetLN0().RemoveGSEControl(gcb);
                // One increment covers both the GSE and the GSEControl removal.
                ied.GetRoot().IncSclChangeSetNo();
            }

            return true;

        }
        bool GoDataFlowReportDel(IED ied)
        {
            foreach (ReportControl rcb in ((SclElement)ied).GetSclElemDescendants(SclDef.SCL_E_ReportControl).Select(el => (ReportControl)el).ToList<SclElement>())
            {
                // Report controls may sit under LN0 or LN. A parent of any other type is skipped,
                // with no removal and no counter increment.
                SclElement sclLn = rcb.GetParent();
                if (sclLn is LN0)
                {
                    ((LN0)(sclLn)).RemoveReportControl(rcb);
                    ied.GetRoot().IncSclChangeSetNo();
                }
                else if (sclLn is LN)
                {
                    ((LN)(sclLn)).RemoveReportControl(rcb);
                    ied.GetRoot().IncSclChangeSetNo();
                }
            }
            return true;
        }
        bool GoDataFlowDataSetDel(IED ied)
        {
            foreach (DataSet dataSet in ((SclElement)ied).GetSclElemDescendants(SclDef.SCL_E_DataSet).Select(el => (DataSet)el).ToList<SclElement>())
            {
                // Same dispatch as for reports: only LN0 and LN parents are handled.
                SclElement sclLn = dataSet.GetParent();
                if (sclLn is LN0)
                {
                    ((LN0)(sclLn)).RemoveDataSet(dataSet);
                    ied.GetRoot().IncSclChangeSetNo();
                }
                else if (sclLn is LN)
                {
                    ((LN)(sclLn)).RemoveDataSet(dataSet);
                    ied.GetRoot().IncSclChangeSetNo();
                }
            }
            return true;
        }
        bool GoDataFlowExtRefDel(IED ied)
        {
            foreach (ExtRef extRef in ((SclElement)ied).GetSclElemDescendants(SclDef.SCL_E_ExtRef).Select(el => (ExtRef)el).ToList<SclElement>())
            {
                Inputs sclInps = extRef.GetInputs();
                sclInps.RemoveExtRef(extRef);
                // When its last ExtRef is gone, the Inputs element itself is detached from its LN0
                // or LN parent. For example, an Inputs with two ExtRefs survives the first removal
                // and is dropped after the second.
                if (sclInps.GetExtRefs().Count == 0)
                {
                    SclElement sclLn = sclInps.GetParent();
                    if (sclLn is LN0)
                    {
                        ((LN0)(sclLn)).RemoveInputs(sclInps);
                    }
                    else if (sclLn is LN)
                    {
                        ((LN)(sclLn)).RemoveInputs(sclInps);
                    }
                }
            }
            return true;
        }

        bool GoDataFlowDel(IED ied)
        {
            // Each later step runs only if the one before it returned true.
            bool ret = true;
            ret = GoDataFlowGseDel(ied);
            if (ret == true)
            {
                ret = GoDataFlowReportDel(ied);
                if (ret == true)
                {
                    ret = GoDataFlowDataSetDel(ied);
                    if(ret == true)
                    {
                        ret = GoDataFlowExtRefDel(ied);
                    }
                }
            }
            return ret;
        }

        /// <summary>
        /// transformationCat is not consulted; the result is just the schema check, since the if
        /// block sets ret to true only when it is already true.
        /// </summary>
        public override bool CanApplyTransformationUpdate(IED ied, SclTransformationDefinition.SCL_TRANSFORMATION_CAT transformationCat)
        {
            bool ret = false;
            ret = PluginUtility.CheckSclSchemaVersion(ied, SclSchemaVersion.SclSchemeVersionEd1);
            if (ret != false)
            {
                ret = true;
            }
            return ret;
        }

        static Logger logger = LogManager.GetCurrentClassLogger();
    }
}
