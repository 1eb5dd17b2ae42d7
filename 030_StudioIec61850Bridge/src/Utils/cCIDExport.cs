using System;

using CIDLib.SCL_DATA_MODEL;

namespace Studio.Iec61850Bridge.Utils
{
    /// <summary>
    /// Writes a CID file out as an SCL file of the given schema version: "V03.1" for schema 3.1, a
    /// version carrying the draft tag "V03.1-2011.02.22" for the draft schema (the same choice as
    /// cSCLMCLWrapper.EncodeMCLIntoSCL). Any other version, or a CID that does not read, gives false.
    /// </summary>
    public static class cCIDExport
    {
        public static bool ExportToOtherSCL(String cidFile, String sclFile, String schemaVersion)
        {
            if (schemaVersion == "V03.1")
            {
                return Export<CIDLib.SCL_DATA_MODEL.SCL_Processor3_1.SCL>(cidFile, sclFile);
            }
            if (schemaVersion.Contains("V03.1-2011.02.22"))
            {
                return Export<CIDLib.SCL_DATA_MODEL.SCL_Processor3_1_DraftVersion.SCL>(cidFile, sclFile);
            }
            return false;
        }

        private static bool Export<T>(String cidFile, String sclFile) where T : class
        {
            Reader<T> reader = new Reader<T>(cidFile);
            T data = reader.SCL_Data;
            if (data == null)
            {
                return false;
            }
            return new Writer<T>(sclFile, ref data).Save();
        }
    }
}
