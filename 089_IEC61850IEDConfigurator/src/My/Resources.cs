using System.Globalization;
using System.Resources;

namespace IEC61850_IED_Configurator.My
{
    /// <summary>
    /// The configurator's strings (My/Resources.resx), shared by its VB and C# halves.
    /// </summary>
    public static class Resources
    {
        private static ResourceManager resourceMan;

        public static ResourceManager ResourceManager
        {
            get
            {
                if (resourceMan == null)
                    resourceMan = new ResourceManager("IEC61850_IED_Configurator.My.Resources", typeof(Resources).Assembly);
                return resourceMan;
            }
        }

        public static CultureInfo Culture { get; set; }

        public static string ERROR_FATAL_FORM_TITLES { get { return ResourceManager.GetString("ERROR_FATAL_FORM_TITLES", Culture); } }
        public static string ERROR_NEW_TEMPLATE_ALREADY_INSTALLED { get { return ResourceManager.GetString("ERROR_NEW_TEMPLATE_ALREADY_INSTALLED", Culture); } }
        public static string ERROR_OPERATION_TERMINATED { get { return ResourceManager.GetString("ERROR_OPERATION_TERMINATED", Culture); } }
        public static string ERROR_UNSUPPORTED_FILE { get { return ResourceManager.GetString("ERROR_UNSUPPORTED_FILE", Culture); } }
        public static string FILETYPE_ICD { get { return ResourceManager.GetString("FILETYPE_ICD", Culture); } }
        public static string GOOSE_QUICKPICK_FCDA_INFO_SUPPORTED { get { return ResourceManager.GetString("GOOSE_QUICKPICK_FCDA_INFO_SUPPORTED", Culture); } }
        public static string GOOSE_QUICKPICK_FCDA_INFO_UNSUPPORTED { get { return ResourceManager.GetString("GOOSE_QUICKPICK_FCDA_INFO_UNSUPPORTED", Culture); } }
        public static string GOOSE_QUICKPICK_GOCB_CONNECTED { get { return ResourceManager.GetString("GOOSE_QUICKPICK_GOCB_CONNECTED", Culture); } }
        public static string GOOSE_QUICKPICK_GOCB_UNCONNECTED { get { return ResourceManager.GetString("GOOSE_QUICKPICK_GOCB_UNCONNECTED", Culture); } }
        public static string GOOSE_QUICKPICK_IED_INFO { get { return ResourceManager.GetString("GOOSE_QUICKPICK_IED_INFO", Culture); } }
        public static string HelpFile { get { return ResourceManager.GetString("HelpFile", Culture); } }
        public static string NEW_MCL_INSTALL_ALWAYS { get { return ResourceManager.GetString("NEW_MCL_INSTALL_ALWAYS", Culture); } }
        public static string NEW_MCL_INSTALL_TEMPLATE { get { return ResourceManager.GetString("NEW_MCL_INSTALL_TEMPLATE", Culture); } }
        public static string NEW_MCL_MERGE_TEMPLATE { get { return ResourceManager.GetString("NEW_MCL_MERGE_TEMPLATE", Culture); } }
        public static string NEW_MCL_NO_TEMPLATE_SELECTED { get { return ResourceManager.GetString("NEW_MCL_NO_TEMPLATE_SELECTED", Culture); } }
        public static string NEW_MCL_UNINSTALL_TEMPLATE { get { return ResourceManager.GetString("NEW_MCL_UNINSTALL_TEMPLATE", Culture); } }
        public static string PreparingFileToSclTransformationFailed { get { return ResourceManager.GetString("PreparingFileToSclTransformationFailed", Culture); } }
        public static string SclFileTransformationFailed { get { return ResourceManager.GetString("SclFileTransformationFailed", Culture); } }
        public static string TITLE_BROWSE_ICD { get { return ResourceManager.GetString("TITLE_BROWSE_ICD", Culture); } }
        public static string TITLE_DATASET_PICKER { get { return ResourceManager.GetString("TITLE_DATASET_PICKER", Culture); } }
        public static string TITLE_GOOSE_QUICK_PICK { get { return ResourceManager.GetString("TITLE_GOOSE_QUICK_PICK", Culture); } }
        public static string TITLE_MANAGE_SCHEMAS { get { return ResourceManager.GetString("TITLE_MANAGE_SCHEMAS", Culture); } }
        public static string TITLE_NEW_CONFIGURATION { get { return ResourceManager.GetString("TITLE_NEW_CONFIGURATION", Culture); } }
        public static string TITLE_VALIDATION_LOG { get { return ResourceManager.GetString("TITLE_VALIDATION_LOG", Culture); } }
        public static string TheValueEnteredIsAboveTheLimit { get { return ResourceManager.GetString("TheValueEnteredIsAboveTheLimit", Culture); } }
        public static string TheValueEnteredIsBelowTheLimit { get { return ResourceManager.GetString("TheValueEnteredIsBelowTheLimit", Culture); } }
        public static string VALUE_INVALID { get { return ResourceManager.GetString("VALUE_INVALID", Culture); } }
        public static string VALUE_SUBNETWORK { get { return ResourceManager.GetString("VALUE_SUBNETWORK", Culture); } }
    }
}
