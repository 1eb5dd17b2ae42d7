using System;
using System.Collections.Generic;
using TORVATRA.Driver.Interface;

namespace TORVATRA.Driver.DriverControl
{
    /// <summary>
    /// Model files gathered from several types for one operation, each file (by its source path) once.
    /// </summary>
    public class ModelFilesSmartCollection
    {
        private readonly List<IModelFile> mModelFiles = new List<IModelFile>();
        private readonly HashSet<string> mFileSources = new HashSet<string>(StringComparer.InvariantCultureIgnoreCase);

        public int Count
        {
            get { return mModelFiles.Count; }
        }

        public void AddRange(IEnumerable<IModelFile> modelFiles)
        {
            foreach (IModelFile modelFile in modelFiles)
            {
                if (mFileSources.Add(modelFile.FileSource ?? string.Empty))
                {
                    mModelFiles.Add(modelFile);
                }
            }
        }

        public void Clear()
        {
            mModelFiles.Clear();
            mFileSources.Clear();
        }

        public List<IModelFile> GetModelFiles()
        {
            return new List<IModelFile>(mModelFiles);
        }
    }
}
