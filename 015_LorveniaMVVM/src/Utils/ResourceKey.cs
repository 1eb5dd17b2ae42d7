/*
 * Gathers string constants that are key names, so callers share one spelling instead of repeating
 * literals. Most values equal their constant's name, but some differ and two share one value.
 * Because each is const, its value is copied into every calling assembly at compile time, so
 * changing a value needs every user rebuilt. String and string are the same type, so the mixed
 * spelling has no effect.
 */
using System;

namespace Lorvenia.MVVM.Utils
{
    /// <summary>
    /// The class is static and holds no state, so members are read as ResourceKey.Name.
    /// </summary>
    public static class ResourceKey
    {
        /// <summary>
        /// String equality with == is ordinal and case-sensitive, so a value that differs from
        /// another only in casing is a different key.
        /// </summary>
        public const String ErrorOpenProjectTitle = "ErrorOpenProjectTitle";
        public const String ProjectFileNotFound = "ProjectFileNotFound";
        public const String ErrorOpenProjectMessage = "ErrorOpenProjectMessage";
        public const String LabelAskSaveChanges = "LabelAskSaveChanges";
        /// <summary>
        /// LabelQuestion and QuestionKey below hold the same value, so they compare equal. Editing
        /// one of them alone would make them differ.
        /// </summary>
        public const String LabelQuestion = "LabelQuestion";
        public const String ApplicationStarted = "ApplicationStarted";
        public const String ConversionTemplateVersion = "ConversionTemplateVersion";
        /// <summary>
        /// The constant name has a Key suffix that its value RUSure lacks.
        /// </summary>
        public const String RUSureKey = "RUSure";
        /// <summary>
        /// It has the same value as LabelQuestion above.
        /// </summary>
        public const String QuestionKey = "LabelQuestion";
        public const String VerifyThatTheCorrectInputFileWasGiven = "VerifyThatTheCorrectInputFileWasGiven";
        public const String VerifyThatTheCorrectP5FileWasGiven = "VerifyThatTheCorrectP5FileWasGiven";
        public const String VerifyThatTheCorrectConversionTemplateFileWasGiven = "VerifyThatTheCorrectConversionTemplateFileWasGiven";
        public const String ThereWasAProblemReadingTheFile = "ThereWasAProblemReadingTheFile";
        public const String NotCompatibleTemplateFilePattern = "NotCompatibleTemplateFilePattern";
        public const String ConversionTemplateCannotBeParsed = "ConversionTemplateCannotBeParsed";
        public const String CannotStartConvert = "CannotStartConvert";
        public const string RequiredFieldsAreEmpty = "RequiredFieldsAreEmpty";
        public const String CustomLabel = "CustomLabel";
        public const String ProjectNameHeaderLimit = "ProjectNameHeaderLimit";
        public const String DefaultConversionTemplatesFolderPath = "DefaultConversionTemplatesFolderPath";
        public const String LabelNewProject = "LabelNewProject";
        /// <summary>
        /// The value is LabelStartPage, not the constant's name, so search by value when tracing
        /// its uses.
        /// </summary>
        public const String StartPageLabelKey = "LabelStartPage";
        /// <summary>
        /// Inside ResourceKey, the simple name SettingKey binds to this constant rather than the
        /// separate SettingKey class in this namespace. Code in this class must qualify the class
        /// name to reach it.
        /// </summary>
        public const String SettingKey = "RecentProjects";
        /// <summary>
        /// It holds only the key text, not a limit value.
        /// </summary>
        public const String RecentLimitKey = "RecentLimit";
        public const String P5DefaultFilePattern = "P5DefaultFilePattern";
        public const String LanguagePattern = "LanguagePattern";
        public const string ConversionStarted = "ConversionStarted";
        public const string ConversionFinished = "ConversionFinished";
        public const string ConversionFailed = "ConversionFailed";
        public const string LabelInformation = "LabelInformation";
        public const string RuleEditorTabHeader = "RuleEditorTabHeader";
        public const string LabelEditor = "LabelEditor";
        public const string LabelConditionEditor = "LabelConditionEditor";
        public const string LabelValueEditor = "LabelValueEditor";
        public const string LabelFormulaPreview = "LabelFormulaPreview";
        public const string LabelFormula = "LabelFormula";
        public const string SignSuccess = "SignSuccess";
        public const string PatternReportFileMessage = "PatternReportFileMessage";
        public const string ErrorShowReportTitle = "ErrorShowReportTitle";
        public const string PatternReportFileErrorMessage = "PatternReportFileErrorMessage";

        /// <summary>
        /// The remaining keys fall into loose blocks separated by blank lines, and the grouping
        /// means nothing to the compiler.
        /// </summary>
        public const String LabelSelectedConversionTemplateExist = "LabelSelectedConversionTemplateExist";
        public const String LabelAlreadySigned = "LabelAlreadySigned";
        public const String FilePathIsEmpty = "FilePathIsEmpty";

        public const String ResetMappingQuestion = "ResetMappingQuestion";
        public const String ValidationAgainstSchemaFailed = "ValidationAgainstSchemaFailed";
        public const String LabelPickSetting = "LabelPickSetting";
        public const String LabelCreateCondition = "LabelCreateCondition";
        public const String LabelPickMatrix = "LabelPickMatrix";
        public const String LabelSetMatrixConnectionType = "LabelSetMatrixConnectionType";
        public const String LabelError = "LabelError";
        public const String NoMatrixInputOutput = "NoMatrixInputOutput";
        public const String LabelFileExtensionIsNotValid = "LabelFileExtensionIsNotValid";
        public const String LabelDirectoryNotProper = "LabelDirectoryNotProper";
        public const String LabelWarning = "LabelWarning";
        public const String LabelInvalidPathCharactersPattern = "LabelInvalidPathCharactersPattern";
        public const String LabelAFileNameCannotBeOneOfTheFollowingReservedNames = "LabelAFileNameCannotBeOneOfTheFollowingReservedNames";
        public const String LabelNoWritePermissions = "LabelNoWritePermissions";
        public const String LabelPathCannotBeLongerThan = "LabelPathCannotBeLongerThan";
        public const String LabelCompatibleConversionTemplateNotFoundManually = "LabelCompatibleConversionTemplateNotFoundManually";
        public const String InputNotCompatible = "InputNotCompatible";
        public const String DeviceModelCantRead = "DeviceModelCantRead";
        /// <summary>
        /// Its short value makes text searches for its uses noisy, so search for the constant
        /// instead.
        /// </summary>
        public const String All = "All";
        public const String QuestionDisableFilter = "QuestionDisableFilter";
        /// <summary>
        /// The lowercase s in Rulesubset is part of the value and matters for case-sensitive
        /// equality.
        /// </summary>
        public const String DefaultRulesubsetPattern = "DefaultRulesubsetPattern";
        public const String EditSetting = "EditSetting";
        public const String EditCondition = "EditCondition";
        public const String RuleMustHaveAtLeastCondition = "RuleMustHaveAtLeastCondition";

        /// <summary>
        /// The three File...Pattern keys below differ only in their middle word, so picking the
        /// wrong one still compiles.
        /// </summary>
        public const String SeeLogsForDetails = "SeeLogsForDetails";
        public const String FilesChangedReload = "FilesChangedReload";
        public const String FileDeletedPattern = "FileDeletedPattern";
        public const String FileRenamedPattern = "FileRenamedPattern";
        public const String FileChangedPattern = "FileChangedPattern";

        public const String LabelSignFiles = "LabelSignFiles";

        public const String MappingEditor = "MappingEditor";
        /// <summary>
        /// Like All, its short value is best found by searching for the constant.
        /// </summary>
        public const String New = "New";
        public const String FileNotMappingProjectFile = "FileNotMappingProjectFile";
        public const String ProjectExtensionNotValidPattern = "ProjectExtensionNotValidPattern";
        public const string MappingProjectFileIsDamaged = "MappingProjectFileIsDamaged";
        public const string ProjectContentNotValid = "ProjectContentNotValid";
        /// <summary>
        /// Its value is one fixed key, not built from RUSureKey at run time.
        /// </summary>
        public const string WarningOverrideMappingQuestionRUSure = "WarningOverrideMappingQuestionRUSure";

        public const string ErrorOnlyOpenInAdminMode = "ErrorOnlyOpenInAdminMode";

        public const String LabelShowReport = "LabelShowReport";
        public const String LabelExporter = "LabelExporter";
        public const String LabelConverter = "LabelConverter";
        
        /// <summary>
        /// From here on the keys sit in small groups, some headed by a comment naming their use.
        /// </summary>
        public const String NewVariablePattern = "NewVariablePattern";
        public const String VariableNameAlreadyExists = "VariableNameAlreadyExists";

        //Start page validation
        public const string RecentProjectNotExistsInPathPattern = "RecentProjectNotExistsInPathPattern";

        //Validation result windows
        public const String LabelValidation = "LabelValidation";

        // Remove references when deleting variable
        public const String PleaseRemoveReferences = "PleaseRemoveReferences";

        //Report after saving project zip/folder
        public const String TheFollowingFilesHaveBeenCreatedInTheDirectory = "TheFollowingFilesHaveBeenCreatedInTheDirectory";
    }
}
