using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using TORVATRA.Driver.Interface;

namespace TORVATRA.Driver.Element
{
    /// <summary>
    /// One language of a device type with its model files.
    /// </summary>
    [Serializable]
    public class Language : ILanguage
    {
        private List<IModelFile> mModelFiles = new List<IModelFile>();

        public Language(string name)
            : this(name, 0L)
        {
        }

        public Language(string name, long size)
        {
            Name = name;
            Size = size;
        }

        public string Name { get; private set; }

        public bool Selected { get; set; }

        public long Size { get; set; }

        public List<IModelFile> ModelFiles
        {
            get { return mModelFiles; }
            set { mModelFiles = value ?? new List<IModelFile>(); }
        }

        public ReadOnlyCollection<IModelFile> ModelFilesAsReadOnly
        {
            get { return mModelFiles.AsReadOnly(); }
        }

        /// <summary>
        /// True once the language holds its model files (an index lists only names and sizes).
        /// </summary>
        public bool IsLoaded
        {
            get { return mModelFiles.Count != 0; }
        }

        /// <summary>
        /// Sets Size to the sum of the model files' sizes.
        /// </summary>
        public void RecalculateSize()
        {
            long size = 0;
            foreach (IModelFile modelFile in mModelFiles)
            {
                size += modelFile.Size;
            }
            Size = size;
        }

        public override string ToString()
        {
            return Name;
        }
    }
}
