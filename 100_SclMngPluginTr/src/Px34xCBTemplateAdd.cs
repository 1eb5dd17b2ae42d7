/*
 * Reconfigures each IED as a template: it sets a default IED name, removes a supported service,
 * and creates a parameterized number of report and GSE control blocks. The user's parameters are
 * decoded by DecodeParameter twice: once in ValidateParameterS and again in each
 * TransformationUpdate. Each decode starts from the defaults in Param's constructor and overrides
 * only the keys that are supplied. TransformationStart makes no change to the document but stores
 * the root. TransformationUpdate needs that stored root, because GoPx4xAddCBTemplate increments
 * its change-set number. For that reason TransformationStart has to run before any update. All
 * edits to the IED go through the IED_Px34x wrapper.
 */
using System;

using NLog;

using SclMng.Core;
using SclMng.Plugin;
namespace SclMng.Plugin.Tr 
{
    public class Px34xCBTemplateAdd : SclMngTBase
    {
        /// <summary>
        /// These are the keys looked up in SclTransformationParameterS. A key that is missing keeps
        /// the default from Param.
        /// </summary>
        private static readonly string ParamNameNbGcb = "NbGcb";
        private static readonly string ParamNameNbURcb = "NbURcb";
        private static readonly string ParamNameNbBRcb = "NbBRcb";
        private static readonly string ParamNameBufTime = "bufTime";
        private static readonly string ParamNameTrgOps = "TrgOps";
        private static readonly string ParamNameOptFields = "OptFields";

        SclRoot SclRoot_ = null;
        string NoSclStream = null;

        public Px34xCBTemplateAdd()
        {
            SclTransformationPluginReference plgRef = SclTransformationPluginReference.Build(1, 205);
            SclTransformationPluginVersion plgVers = SclTransformationPluginVersion.Build(1, 0);
            SclTransformationPluginKey plgKey = SclTransformationPluginKey.Build(plgRef, plgVers);
            SclTransformationPluginId_ = SclTransformationUpdatePluginId.Build(plgKey,
                (SclTransformationDefinition.SCL_TRANSFORMATION_UPDATE_ORIGIN)(1),
                "Px34xCBTemplateAdd",
                "Add GseControl / Gse / reportControl and move to TEMPLATE"
                );
        }


        private bool GoPx4xAddCBTemplate(IED ied, uint nbGcb, uint nbURcb, uint nbBRcb, uint bufTime, ReportControl_Px34X.TrgOps trgOps, ReportControl_Px34X.OptFields optFields)
        {
            // Each edit below goes through this wrapper rather than directly on the IED.
            IED_Px34x ied_Px34x = new IED_Px34x(ied);

            /* Set tex default IEDname */
            ied_Px34x.SetName(SclDef.SCL_V_ICD_IEDNAME, true);

            /* Pb supper, Used for IED_Px34x Remove pbgops service */
            ied_Px34x.RemovePbSupport();

            /* Set report control*/
            ied_Px34x.SetReportControl(nbURcb, nbBRcb, bufTime, trgOps, optFields);

            /* Set Gse Control */
            ied_Px34x.SetGSEControl(nbGcb);

            // A single increment on the root stored by TransformationStart covers all the edits
            // made to this IED.
            SclRoot_.IncSclChangeSetNo();
            return true;
        }

        /// <summary>
        /// Holds the decoded values. The defaults are 16 GSE controls, 16 URcb, 8 BRcb and a
        /// bufTime of 0. IsValid starts true, and any value that fails to parse sets it to false;
        /// it is never set back to true.
        /// </summary>
        internal class Param
        {
            public Param()
            {
                IsValid = true;
                NbGcb = 16;
                NbURcb = 16;
                NbBRcb = 8;
                BufTime = 0;
                TrgOps = ReportControl_Px34X.TrgOps.Build(false, false, false, false, true);
                OptFields = ReportControl_Px34X.OptFields.Build(false, false, false, false, false, false, false,false);
            }

            public bool IsValid { get; set; } = true;

            public UInt32 NbGcb;
            public UInt32 NbURcb;
            public UInt32 NbBRcb;
            public UInt32 BufTime;
            public ReportControl_Px34X.TrgOps TrgOps;
            public ReportControl_Px34X.OptFields OptFields;

            /// <summary>
            /// TryParse writes straight into the TrgOps field, even when parsing fails. Callers
            /// then see IsValid false and do not use the result.
            /// </summary>
            internal bool SetTrgOps(string sTrgOps)
            {
                return ReportControl_Px34X.TrgOps.TryParse(sTrgOps, out TrgOps);
            }
            internal bool SetOptFields(string sOptFields)
            {
                return ReportControl_Px34X.OptFields.TryParse(sOptFields, out OptFields);
            }
        }
        /// <summary>
        /// Each key is decoded on its own, so one bad value does not stop the others from being
        /// read. Example: NbGcb "4", NbBRcb "x" and no other keys gives NbGcb 4, NbURcb 16 and
        /// IsValid false. A null param returns the defaults with IsValid true.
        /// </summary>
        private Param DecodeParameter(SclTransformationParameterS param)
        {
            Param zaldevan_param = new Param();
            if (param != null)
            {
                string sval = param.GetValue(ParamNameNbGcb);
                if (!String.IsNullOrEmpty(sval))
                {
                    // On failure UInt32.TryParse also sets the field to 0. Negative text such as
                    // "-1" fails, because the type is unsigned.
                    if (!UInt32.TryParse(sval, out zaldevan_param.NbGcb))
                    {
                        zaldevan_param.IsValid = false;
                    }
                }
                sval = param.GetValue(ParamNameNbURcb);
                if (!String.IsNullOrEmpty(sval))
                {
                    if (!UInt32.TryParse(sval, out zaldevan_param.NbURcb))
                    {
                        zaldevan_param.IsValid = false;
                    }
                }
                sval = param.GetValue(ParamNameNbBRcb);
                if (!String.IsNullOrEmpty(sval))
                {
                    if (!UInt32.TryParse(sval, out zaldevan_param.NbBRcb))
                    {
                        zaldevan_param.IsValid = false;
                    }
                }

                string sVal = param.GetValue(ParamNameTrgOps);
                // Unlike the numeric keys, only null is skipped here. An empty string is passed on
                // to TryParse.
                if (sVal != null)
                {
                    if (!zaldevan_param.SetTrgOps(sVal))
                    {
                        zaldevan_param.IsValid = false;
                    }
                }

                sVal = param.GetValue(ParamNameOptFields);
                if (sVal != null)
                {
                    if (!zaldevan_param.SetOptFields(sVal))
                    {
                        zaldevan_param.IsValid = false;
                    }
                }

                sval = param.GetValue(ParamNameBufTime);
                if (!String.IsNullOrEmpty(sval))
                {
                    if (!UInt32.TryParse(sval, out zaldevan_param.BufTime))
                    {
                        zaldevan_param.IsValid = false;
                    }
                }
            }
            return zaldevan_param;
        }
        public override bool ValidateParameterS(SclTransformationParameterS parameters)
        {
            Param zaldevan_param = DecodeParameter(parameters);
            // Returns true only when every supplied value parsed.
            if (zaldevan_param != null && zaldevan_param.IsValid)
                return true;
            return false;
        }

        public override bool TransformationStart(SclRoot sclRoot, SclTransformationDefinition.SCL_TRANSFORMATION_CAT transformationCat, SclTransformationDefinition.SCL_TRANSFORMATION_UPDATE_ORIGIN updateOrigin, SclTransformationParameterS param = null)
        {
            SclRoot_ = sclRoot;
            NoSclStream = SclTransformationPluginId_.FriendlyName;
            bool ret = (PluginUtility.CheckSclSchemaVersion(sclRoot, SclSchemaVersion.SclSchemeVersionEd1) != true) ? false : true;
            if (ret != false)
            {
                // An edition 1 schema with any other category returns false, and SclRoot_ is still
                // stored.
                if (transformationCat != SclTransformationDefinition.SCL_TRANSFORMATION_CAT.SCL_TRANS_CAT_ADD_DATA)
                    ret = false;
            }
            return ret;
        }

        public override bool TransformationUpdate(IED ied, 
            SclTransformationDefinition.SCL_TRANSFORMATION_UPDATE_ORIGIN origin, out bool useReverseTransformation, SclTransformationParameterS param = null)
        {
            bool ret = false;
            useReverseTransformation = false; /* No need reverse trnasformation */
            // Parameters are decoded again for each IED. If the set is invalid, the method returns
            // false and leaves the IED untouched.
            Param zaldevan_param = DecodeParameter(param);
            if (zaldevan_param != null && zaldevan_param.IsValid)
            {
                ret = GoPx4xAddCBTemplate(ied, zaldevan_param.NbGcb, zaldevan_param.NbURcb, zaldevan_param.NbBRcb, zaldevan_param.BufTime, zaldevan_param.TrgOps, zaldevan_param.OptFields);
            }
            return ret;
        }


        public override bool CanApplyTransformationUpdate(IED ied, SclTransformationDefinition.SCL_TRANSFORMATION_CAT transformationCat)
        {
            bool ret = false;
            // transformationCat is ignored, and the result is only the schema check.
            ret = PluginUtility.CheckSclSchemaVersion(ied, SclSchemaVersion.SclSchemeVersionEd1, null);
            if (ret != false)
            {
                ret = true;
            }
            return ret;
        }

        static Logger logger = LogManager.GetCurrentClassLogger();

    }
}
