namespace Studio.Iec61850Bridge.Interface
{
    /// <summary>
    /// SCL files opened by id: validation, header and edition, their IEDs, and the MCL or CID made
    /// for one of them.
    /// </summary>
    public interface ISclWrapper
    {
        bool ValidateSclFile(string sclApplicationPath, string sclFilePath, ref string report);

        bool LoadSclFile(string sclFilePath, ref int sclFileId);

        void CloseSclFile(int sclFileId);

        string GetSclFileHeaderId(int sclFileId);

        int GetSclIecEdition(int sclFileId);

        int GetIedCount(int sclFileId);

        ISclIed GetIed(int sclFileId, int iedId);

        bool CreateMclFileForIed(int sclFileId, ISclIed sclIed, string mclFilePath);

        bool CreateCidFileForIed(int sclFileId, ISclIed sclIed, string cidFilePath, string icdTemplatePath);

        string FindTemplateEd2ByUniqueID(int sclFileId, ISclIed sclIed);
    }
}
