using DataModel.G5.ArcAEM;

namespace DataModel.ISaGRAF.Models
{
    internal interface IISaGRAFStructure
    {
        /// <summary>
        /// Callers check this before using the result of RebuildConfig.
        /// </summary>
        bool IsValid { get; }
        /// <summary>
        /// RebuildConfig is used to get JSON file of ISaGRAF and convert it as ConfigStruct.
        /// </summary>
        bool RebuildConfig();

        /// <summary>
        /// Read UploadUserFile got from Mimo and extract UploadUserFile.zip and get Config.txt
        /// Then use ConfigFromTxt class to read Config.txt and create RebuildConfig
        /// These files are structural and not HTML
        /// </summary>
        bool ReadIsaxml(string[] directoryFiles);

        /// <summary>
        /// Returns a string describing what was extracted into the destination folder.
        /// </summary>
        string ExtractAndCombine(string destinationFolder);
    }
}
