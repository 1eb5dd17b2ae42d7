using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using Studio.Data.Driver.IEC103DllWrapper;
using Studio.Data.Driver.IEC103DllWrapper.File;

namespace Studio.Data.Driver.File.Iec103
{
    // The rest of AIec103File: the export of the settings to an IEC 61850 ICD file and the import of
    // an MCL file, through the bridge.
    public partial class AIec103File
    {
        /// <summary>
        /// The ICD templates of the file's model as the bridge lists them (Iec103ICDExportTemplateList).
        /// </summary>
        private unsafe struct ICDExportTemplateList
        {
            public uint count;
            public sbyte** templates;
        }

        /// <summary>
        /// The ICD templates the bridge offers for the file's model; empty when there are none or the
        /// bridge fails.
        /// </summary>
        public virtual List<string> GetICDModelsList()
        {
            return GetICDModelsList(FileId);
        }

        protected unsafe List<string> GetICDModelsList(int fileId)
        {
            List<string> models = new List<string>();
            ICDExportTemplateList list = new ICDExportTemplateList();
            try
            {
                if (AIec103FileDll.Iec103ICDExportGetModelTemplateList(fileId, (Iec103ICDExportTemplateList*)&list) == 0)
                {
                    for (uint i = 0; i < list.count; i++)
                    {
                        models.Add(new string(list.templates[i]));
                    }
                    AIec103FileDll.Iec103ICDExportDestroyTemplateList((Iec103ICDExportTemplateList*)&list);
                }
            }
            catch (Exception ex)
            {
                Debug.WriteLine("Studio::Data::Driver::File::Iec103::AIec103File::GetICDModelsList(): " + ex.Message);
            }
            return models;
        }

        /// <summary>
        /// Writes the settings as an ICD file of the given template beside the settings file (its
        /// name with the extension .icd); configured asks for the configured ICD.
        /// </summary>
        public virtual Error ExportToICDFile(string modelFile, bool configured)
        {
            return ExportToICDFile(FileId, modelFile, configured);
        }

        protected unsafe Error ExportToICDFile(int fileId, string modelFile, bool configured)
        {
            if (!IsOpened())
            {
                return Error.FileNotOpened;
            }
            if (string.IsNullOrEmpty(modelFile))
            {
                return Error.InvalidParameters;
            }
            sbyte* pcModel = Module1.ToAnsiString(modelFile);
            sbyte* pcIcdFile = Module1.ToAnsiString(Path.ChangeExtension(Path.Combine(FilePath, FileName), ".icd"));
            int iResult = -1;
            try
            {
                fixed (int* pProgress = &m_iProgress)
                {
                    iResult = AIec103FileDll.Iec103ICDExportFile(fileId, pcModel, pcIcdFile, pProgress, configured);
                }
            }
            catch (Exception ex)
            {
                Debug.WriteLine("Studio::Data::Driver::File::Iec103::AIec103File::ExportToICDFile(): " + ex.Message);
            }
            finally
            {
                Module1.FreeAnsiString(pcModel);
                Module1.FreeAnsiString(pcIcdFile);
            }
            return iResult == 0 ? Error.OK : Error.OperationFailed;
        }

        /// <summary>
        /// Takes the settings of the MCL file into the open file (it is written with Write).
        /// </summary>
        public virtual unsafe Error ImportFromMCLFile(string mclFile)
        {
            if (!IsOpened())
            {
                return Error.FileNotOpened;
            }
            if (string.IsNullOrEmpty(mclFile))
            {
                return Error.InvalidParameters;
            }
            sbyte* pcFile = Module1.ToAnsiString(mclFile);
            int iResult = -1;
            try
            {
                fixed (int* pProgress = &m_iProgress)
                {
                    iResult = AIec103FileDll.Iec103MCLImportFile(FileId, pcFile, pProgress);
                }
            }
            catch (Exception ex)
            {
                Debug.WriteLine("Studio::Data::Driver::File::Iec103::AIec103File::ImportFromMCLFile(): " + ex.Message);
            }
            finally
            {
                Module1.FreeAnsiString(pcFile);
            }
            return iResult == 0 ? Error.OK : Error.OperationFailed;
        }
    }
}
