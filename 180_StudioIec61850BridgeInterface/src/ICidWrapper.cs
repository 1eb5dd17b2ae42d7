using System;

namespace Studio.Iec61850Bridge.Interface
{
    /// <summary>
    /// Edition 2 configuration files (CID); the driver reaches the device through ICommons.
    /// </summary>
    public interface ICidWrapper : ICommons
    {
        int SendToDevice(string binaryFilePath, bool makeActiveConfiguration, ref Action<int> reportProgress);

        int ExtractFromDevice(string binaryFilePath, bool fromActiveBank, ref Action<int> reportProgress);

        string FindTemplateByModel(string devType, string devModelNumber, string devSoftwareVersion, string templatesPath);

        string FindTemplateByModel(string devType, string devModelNumber, string templatesPath);

        string[] GetIcdFiles(string devType, string devModelNumber, string templatesPath);

        int CreateCidFile(string newCidFile, string icdFile, string iedName);

        bool IsVerified(string devType, string devModelNumber, string devSoftwareVersion, string pathToCID);

        bool ConvertBinaryToCID(string binaryFilePath, string cidFilePath);

        bool ConvertCIDToBinary(string cidFilePath, string binaryFilePath);

        int ExportSclFile(string cidFile, string sclFile, int protocolType);
    }
}
