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

        public static string All_LN_Classes_are_supported { get { return ResourceManager.GetString("All_LN_Classes_are_supported", Culture); } }
        public static string CIDFileDestinationPath { get { return ResourceManager.GetString("CIDFileDestinationPath", Culture); } }
        public static string CIDFileGenerationFailed { get { return ResourceManager.GetString("CIDFileGenerationFailed", Culture); } }
        public static string CIDIsNotGenerated { get { return ResourceManager.GetString("CIDIsNotGenerated", Culture); } }
        public static string CIDfileGenerationCompletedSuccessfully { get { return ResourceManager.GetString("CIDfileGenerationCompletedSuccessfully", Culture); } }
        public static string CannotSetVirtualIEDTo { get { return ResourceManager.GetString("CannotSetVirtualIEDTo", Culture); } }
        public static string DataTypeTemplatesForElementsNotFound { get { return ResourceManager.GetString("DataTypeTemplatesForElementsNotFound", Culture); } }
        public static string ERROR_COMPATIBILITY_REPORT_LOAD { get { return ResourceManager.GetString("ERROR_COMPATIBILITY_REPORT_LOAD", Culture); } }
        public static string ERROR_DIRECTORY_CREATION_FAILED { get { return ResourceManager.GetString("ERROR_DIRECTORY_CREATION_FAILED", Culture); } }
        public static string ERROR_FATAL_FORM_TITLES { get { return ResourceManager.GetString("ERROR_FATAL_FORM_TITLES", Culture); } }
        public static string ERROR_FATAL_OPEN_CONFIGURED_SCL { get { return ResourceManager.GetString("ERROR_FATAL_OPEN_CONFIGURED_SCL", Culture); } }
        public static string ERROR_INVALID_EDITION { get { return ResourceManager.GetString("ERROR_INVALID_EDITION", Culture); } }
        public static string ERROR_NEW_TEMPLATE_ALREADY_INSTALLED { get { return ResourceManager.GetString("ERROR_NEW_TEMPLATE_ALREADY_INSTALLED", Culture); } }
        public static string ERROR_OPERATION_TERMINATED { get { return ResourceManager.GetString("ERROR_OPERATION_TERMINATED", Culture); } }
        public static string ERROR_STRING { get { return ResourceManager.GetString("ERROR_STRING", Culture); } }
        public static string ERROR_UNSUPPORTED_FILE { get { return ResourceManager.GetString("ERROR_UNSUPPORTED_FILE", Culture); } }
        public static string ErrorAccessToPathDenied { get { return ResourceManager.GetString("ErrorAccessToPathDenied", Culture); } }
        public static string FILETYPE_ICD { get { return ResourceManager.GetString("FILETYPE_ICD", Culture); } }
        public static string FILETYPE_SCD { get { return ResourceManager.GetString("FILETYPE_SCD", Culture); } }
        public static string FILETYPE_SCD_AND_SSD { get { return ResourceManager.GetString("FILETYPE_SCD_AND_SSD", Culture); } }
        public static string FILETYPE_SSD { get { return ResourceManager.GetString("FILETYPE_SSD", Culture); } }
        public static string FPNProjectSaved { get { return ResourceManager.GetString("FPNProjectSaved", Culture); } }
        public static string FPNProjectSavedFailed { get { return ResourceManager.GetString("FPNProjectSavedFailed", Culture); } }
        public static string FPNProjectWillNotBeSaved { get { return ResourceManager.GetString("FPNProjectWillNotBeSaved", Culture); } }
        public static string GOOSE_QUICKPICK_FCDA_INFO_SUPPORTED { get { return ResourceManager.GetString("GOOSE_QUICKPICK_FCDA_INFO_SUPPORTED", Culture); } }
        public static string GOOSE_QUICKPICK_FCDA_INFO_UNSUPPORTED { get { return ResourceManager.GetString("GOOSE_QUICKPICK_FCDA_INFO_UNSUPPORTED", Culture); } }
        public static string GOOSE_QUICKPICK_GOCB_CONNECTED { get { return ResourceManager.GetString("GOOSE_QUICKPICK_GOCB_CONNECTED", Culture); } }
        public static string GOOSE_QUICKPICK_GOCB_UNCONNECTED { get { return ResourceManager.GetString("GOOSE_QUICKPICK_GOCB_UNCONNECTED", Culture); } }
        public static string GOOSE_QUICKPICK_IED_INFO { get { return ResourceManager.GetString("GOOSE_QUICKPICK_IED_INFO", Culture); } }
        public static string HelpFile { get { return ResourceManager.GetString("HelpFile", Culture); } }
        public static string INVALID_SCHEMA_MSG { get { return ResourceManager.GetString("INVALID_SCHEMA_MSG", Culture); } }
        public static string LNsWithLessInstancesThanRequired { get { return ResourceManager.GetString("LNsWithLessInstancesThanRequired", Culture); } }
        public static string LoadingComparisionInformation { get { return ResourceManager.GetString("LoadingComparisionInformation", Culture); } }
        public static string LoadingMappingView { get { return ResourceManager.GetString("LoadingMappingView", Culture); } }
        public static string NEW_MCL_INSTALL_ALWAYS { get { return ResourceManager.GetString("NEW_MCL_INSTALL_ALWAYS", Culture); } }
        public static string NEW_MCL_INSTALL_TEMPLATE { get { return ResourceManager.GetString("NEW_MCL_INSTALL_TEMPLATE", Culture); } }
        public static string NEW_MCL_MERGE_TEMPLATE { get { return ResourceManager.GetString("NEW_MCL_MERGE_TEMPLATE", Culture); } }
        public static string NEW_MCL_NO_TEMPLATE_SELECTED { get { return ResourceManager.GetString("NEW_MCL_NO_TEMPLATE_SELECTED", Culture); } }
        public static string NEW_MCL_UNINSTALL_TEMPLATE { get { return ResourceManager.GetString("NEW_MCL_UNINSTALL_TEMPLATE", Culture); } }
        public static string NewFPNProject { get { return ResourceManager.GetString("NewFPNProject", Culture); } }
        public static string OperationCompletedSuccessfully { get { return ResourceManager.GetString("OperationCompletedSuccessfully", Culture); } }
        public static string OperationCompletedWithWarnings { get { return ResourceManager.GetString("OperationCompletedWithWarnings", Culture); } }
        public static string OperationFailed { get { return ResourceManager.GetString("OperationFailed", Culture); } }
        public static string OperationStarted { get { return ResourceManager.GetString("OperationStarted", Culture); } }
        public static string PathOfFPNProjectUsedAsATemplate { get { return ResourceManager.GetString("PathOfFPNProjectUsedAsATemplate", Culture); } }
        public static string PhysicalIEDSelectedForApplyTemplateOperation { get { return ResourceManager.GetString("PhysicalIEDSelectedForApplyTemplateOperation", Culture); } }
        public static string PreparingFileToSclTransformationFailed { get { return ResourceManager.GetString("PreparingFileToSclTransformationFailed", Culture); } }
        public static string ProcessingVirtualIED { get { return ResourceManager.GetString("ProcessingVirtualIED", Culture); } }
        public static string Required_number_of_LN_instances_exist_for_all_LN_Casses { get { return ResourceManager.GetString("Required_number_of_LN_instances_exist_for_all_LN_Casses", Culture); } }
        public static string STATUS_READING_MODEL_TEMPLATES { get { return ResourceManager.GetString("STATUS_READING_MODEL_TEMPLATES", Culture); } }
        public static string STATUS_TEMPLATES_READ { get { return ResourceManager.GetString("STATUS_TEMPLATES_READ", Culture); } }
        public static string SavingCIDfile { get { return ResourceManager.GetString("SavingCIDfile", Culture); } }
        public static string SavingFPNProject { get { return ResourceManager.GetString("SavingFPNProject", Culture); } }
        public static string SclFileTransformationFailed { get { return ResourceManager.GetString("SclFileTransformationFailed", Culture); } }
        public static string SelectPhysicalIEDForFPNMapping { get { return ResourceManager.GetString("SelectPhysicalIEDForFPNMapping", Culture); } }
        public static string Status_Error { get { return ResourceManager.GetString("Status_Error", Culture); } }
        public static string Status_Warning { get { return ResourceManager.GetString("Status_Warning", Culture); } }
        public static string TITLE_BROWSE_ICD { get { return ResourceManager.GetString("TITLE_BROWSE_ICD", Culture); } }
        public static string TITLE_DATASET_PICKER { get { return ResourceManager.GetString("TITLE_DATASET_PICKER", Culture); } }
        public static string TITLE_GOOSE_QUICK_PICK { get { return ResourceManager.GetString("TITLE_GOOSE_QUICK_PICK", Culture); } }
        public static string TITLE_IMPORT_SCL { get { return ResourceManager.GetString("TITLE_IMPORT_SCL", Culture); } }
        public static string TITLE_MANAGE_SCHEMAS { get { return ResourceManager.GetString("TITLE_MANAGE_SCHEMAS", Culture); } }
        public static string TITLE_NEW_CONFIGURATION { get { return ResourceManager.GetString("TITLE_NEW_CONFIGURATION", Culture); } }
        public static string TITLE_VALIDATION_LOG { get { return ResourceManager.GetString("TITLE_VALIDATION_LOG", Culture); } }
        public static string TheValueEnteredIsAboveTheLimit { get { return ResourceManager.GetString("TheValueEnteredIsAboveTheLimit", Culture); } }
        public static string TheValueEnteredIsBelowTheLimit { get { return ResourceManager.GetString("TheValueEnteredIsBelowTheLimit", Culture); } }
        public static string UnableToFindSchemaFiles { get { return ResourceManager.GetString("UnableToFindSchemaFiles", Culture); } }
        public static string UnsupportedLogicalNodes { get { return ResourceManager.GetString("UnsupportedLogicalNodes", Culture); } }
        public static string VALUE_INVALID { get { return ResourceManager.GetString("VALUE_INVALID", Culture); } }
        public static string VALUE_SUBNETWORK { get { return ResourceManager.GetString("VALUE_SUBNETWORK", Culture); } }
        public static string VirtualIEDProcessingCompleted { get { return ResourceManager.GetString("VirtualIEDProcessingCompleted", Culture); } }
        public static string VirtualIEDsSelectedForApplyTemplateOperation { get { return ResourceManager.GetString("VirtualIEDsSelectedForApplyTemplateOperation", Culture); } }
    }
}
