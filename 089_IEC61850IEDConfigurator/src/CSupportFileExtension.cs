using System;
using System.IO;

namespace IEC61850_IED_Configurator
{
    /// <summary>
    /// Tells whether a file's kind (its extension) is one the requested operation takes in the chosen
    /// IEC 61850 edition ("1" or "2").
    /// </summary>
    public class CSupportFileExtension
    {
        public enum OPERATION
        {
            Open,
            Import,
            ImportSCD,
            Drop,
            NEW_CONFIG,
            SCL_FILE_DETETION
        }

        private readonly string m_Filename;
        private readonly OPERATION m_Operation;
        private readonly string m_Edition;

        public CSupportFileExtension(string Filename, OPERATION Operation, string Edition)
        {
            m_Filename = Filename;
            m_Operation = Operation;
            m_Edition = Edition;
        }

        public bool IsSupported { get; private set; }

        public void Execute()
        {
            string extension = (Path.GetExtension(m_Filename ?? string.Empty) ?? string.Empty).TrimStart('.').ToLowerInvariant();
            IsSupported = Array.IndexOf(SupportedExtensions(m_Operation), extension) >= 0;
        }

        private string[] SupportedExtensions(OPERATION operation)
        {
            bool edition1 = m_Edition == "1";
            switch (operation)
            {
                case OPERATION.Open:
                    // Edition 1 opens the binary configuration; edition 2 the configured IED files.
                    return edition1 ? new[] { "mcl" } : new[] { "cid", "ccid" };
                case OPERATION.Import:
                    return new[] { "scd", "cid", "iid" };
                case OPERATION.ImportSCD:
                    return new[] { "scd" };
                case OPERATION.Drop:
                    return edition1 ? new[] { "mcl", "scd", "cid", "iid" } : new[] { "cid", "ccid", "scd", "iid" };
                case OPERATION.NEW_CONFIG:
                    return new[] { "icd" };
                case OPERATION.SCL_FILE_DETETION:
                    return new[] { "scd", "ssd" };
            }
            return new string[0];
        }
    }
}
