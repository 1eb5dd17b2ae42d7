using SclMng.Core;
using System;

namespace SclMng.Plugin.Tr
{
    /// <summary>
    /// update the IED configVersion attribute with a postfix, also used as filename postfix.
    /// </summary>
    public class ConfigVersionUpdt : SclMngTBase
    {
        //logger definition
        static NLog.Logger Logger = NLog.LogManager.GetCurrentClassLogger();

        /// <summary>
        /// ConfigVersion parameter name
        /// </summary>
        string ParamConfigVersion = "Value";

        /// <summary>
        /// special chars not supported by windows filename filesystem
        /// </summary>
        static string ReservedChars = @"|\?*<"":>+[]/'";


        // global datas
        private SclRoot SclRoot;
        private string NoSclStream;

        /// <summary>
        /// Build a ConfigVersionUpdt
        /// </summary>
        public ConfigVersionUpdt() : base()
        {
            SclMng.Core.SclTransformationPluginReference PlugReference = SclTransformationPluginReference.Build(2, 1);
            SclMng.Core.SclTransformationPluginVersion PlugVersion = SclTransformationPluginVersion.Build(1, 0);
            SclMng.Core.SclTransformationPluginKey PlugKey = SclTransformationPluginKey.Build(PlugReference, PlugVersion);
            SclTransformationPluginId_ = SclTransformationUpdatePluginId.Build(PlugKey,
                SclTransformationDefinition.SCL_TRANSFORMATION_UPDATE_ORIGIN.SCL_TRANSFORMATION_UPDATE_ORIGIN_OEM,
                "ConfigVersionUpdt",
                "update IED.configVersion attribute");
        }

        #region SclTransformationPluginInterface
        /// <summary>
        /// Initailize or reset the plugin before applying changes.
        /// Use only private globals
        /// </summary>
        /// <param name="sclRoot">The unchanged scd configuration. No scl update is needed; read only access to all elements</param>
        /// <param name="transformationCat">transformation update category</param>
        /// <returns>true if success</returns>
        public override bool TransformationStart(SclRoot sclRoot, SclTransformationDefinition.SCL_TRANSFORMATION_CAT transformationCat, SclTransformationDefinition.SCL_TRANSFORMATION_UPDATE_ORIGIN updateOrigin, SclTransformationParameterS param = null)
        {
            SclRoot = sclRoot;
            // Create the one unique output stream
            NoSclStream = SclTransformationPluginId_.FriendlyName;
            return true;
        }
        public override bool TransformationEnd()
        {
            return true;
        }

        /// <summary>
        /// update or create a new configVersion, with an optional postfix. The result ist also used to build/postfix filename name
        /// </summary>
        private bool GoConfigVersionUpdt(SclMng.Core.IED ied, string configVersion)
        {
            bool bres = true;
            if (!string.IsNullOrEmpty(configVersion))
            {
                SclMng.Core.Private configVersionOrg;
                // The first configVersion is saved in a Private once, so repeated runs always
                // append to that first value instead of stacking suffixes, e.g. original "1.0"
                // with suffix "240101" gives "1.0240101" on every run.
                string orginalConfigVersion = ((SclElement)ied).GetPrivate(SclMng.Core.SclDef.SCL_V_IED_type_ZallanexSclMngToolOrginalConfigVersion, out configVersionOrg);
                if (string.IsNullOrEmpty(orginalConfigVersion))
                {//get first configversion
                    ((SclElement)ied).AddOrUpdatePrivate(SclMng.Core.SclDef.SCL_V_IED_type_ZallanexSclMngToolOrginalConfigVersion, ied.SclAconfigVersion);
                    ied.SclAconfigVersion = ied.SclAconfigVersion + configVersion;
                }
                else
                {
                    // A saved original exists from an earlier run, so the suffix replaces the
                    // earlier one.
                    ied.SclAconfigVersion = orginalConfigVersion + configVersion;
                }
                ((SclElement)ied).SCL.Root.SclFilenamePostfix = configVersion;
            }
            return bres;
        }

        /// <summary>
        /// get configVersion
        /// </summary>
        /// <param name="ied"></param>
        /// <param name="update"></param>
        /// <param name="useReverseTransformation"></param>
        /// <param name="param">Given paramters can be replace existing ones</param>
        public override bool TransformationUpdate(SclMng.Core.IED ied, SclTransformationDefinition.SCL_TRANSFORMATION_UPDATE_ORIGIN update, out bool useReverseTransformation, SclTransformationParameterS param = null)
        {
            useReverseTransformation = false;
            // The default suffix is the local time to the second, e.g. "240315143005"; it is
            // overridden by a non-empty "Value" parameter. The suffix is not checked against
            // ReservedChars here before it is used in the file name.
            string configVersionPostfix = DateTime.Now.ToString("yyMMddHHmmss");
            if ((param != null) && (!string.IsNullOrEmpty(param.GetValue(ParamConfigVersion))))
            {
                configVersionPostfix = param.GetValue(ParamConfigVersion);
            }
            return GoConfigVersionUpdt(ied, configVersionPostfix);
        }
        public override bool CanApplyTransformationUpdate(SclMng.Core.IED ied, SclTransformationDefinition.SCL_TRANSFORMATION_CAT transformationCat)
        {
            bool bres = false;
            bres = Plugin.PluginUtility.CheckSclSchemaVersion(ied, SclSchemaVersion.SclSchemeVersionEd1);
            if (bres)
            {
                if (transformationCat != SclTransformationDefinition.SCL_TRANSFORMATION_CAT.SCL_TRANSFORMATION_CAT_UTILITY)
                    bres = false;
                else
                    bres = true;
            }
            return bres;
        }
        #endregion
    }
}
