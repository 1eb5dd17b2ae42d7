using System;

namespace Studio.Iec61850Bridge.Interface
{
    /// <summary>
    /// Edition 1 configuration files (MCL): templates, creation, conversion, export and the device
    /// transfers.
    /// </summary>
    public interface IMclWrapper : ICommons
    {
        int SendToDevice(string fileName, bool switchActiveBank, ref Action<int> reportProgress);

        int ExtractFromDevice(string fileName, bool fromActiveBank, ref Action<int> reportProgress);

        int SwitchActiveBank();

        string FindTemplateByModel(string devType, string devModelNumber, string devSoftwareVersion, string templatesPath);

        string FindTemplateByModel(string devType, string devModelNumber, string templatesPath);

        string[] GetIcdFiles(string devType, string devModelNumber, string templatesPath);

        string FindTemplateByUniqueId(string devType, string devModelNumber, string devSoftwareVersion, string templatesPath, string uniqueId);

        string FindTemplateOnlyByUniqueId(string templatesPath, string uniqueId);

        string GetUniqueIdFromMclFile(string mclFile);

        string GetUniqueIdFromIcdFile(string icdFile);

        bool CheckUniqueIdMatch(string mclFile, string icdFile);

        int ConvertMclFile(string oldMclFile, string newMclFile, string icdFile, ref string report);

        int CreateMclFile(string newMclFile, string icdFile);

        int ExportSclFile(string exporterPath, string mclFile, string icdFile, string sclFile, int protocolType);
    }
}
