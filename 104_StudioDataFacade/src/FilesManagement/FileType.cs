using System;
using System.Collections.Generic;
using Studio.Data.Model;
using Studio.Data.Library;

namespace Studio.Data.Facade.FilesManagement
{
	/// <summary>
	/// Description of file type.
	/// 
	/// New idea of describing file types.
	/// </summary>
    public class FileType : IProtocolType
    {
        #region private attributes
        private string mExtension;
        //Use another class to store the list.
        private readonly List<RelatedFileType> mRelatedTypes = new List<RelatedFileType>();
        /// <summary>
        /// Both lists are created once and exposed by reference, so callers change them directly.
        /// </summary>
        private readonly List<IFileEditor> mRelatedEditors = new List<IFileEditor>();

        #endregion

        #region properties

        /// <summary>
        /// Related file types.
        /// </summary>
        public List<RelatedFileType> RelatedTypes
        {
            get
            {
                return mRelatedTypes;
            }
        }

        /// <summary>
        /// Related file types editors.
        /// </summary>
        public List<IFileEditor> RelatedEditors
        {
            get
            {
                return mRelatedEditors;
            }
        }

        /// <summary>
        /// Protocol type.
        /// </summary>
        public int ProtocolType { get; set; }

        /// <summary>
        /// File type name.
        /// </summary>
        public string Name { get; set; }

        /// <summary>
        /// File type extension.
        /// </summary>
        public string Extension
        {
            get
            {
                return mExtension;
            }
            set
            {
                //add for assert
                if (!FileTypeUtils.IsValidExtension(value))
                {
                    // Invalid extensions throw, so a FileType can never hold one. A null value
                    // throws NullReferenceException earlier, inside the validator.
                    throw new System.Exception("FileType has not valid extension!");
                }

                // Only the leading-dot-free "<...>" test in IsValidExtension guarantees the
                // pattern form. Here a value such as ".<x>" still compiles, so pattern extensions
                // keep their case.
                if (FileTypeUtils.IsValidMiCOMS1Regex(value))
                {
                    mExtension = value;
                    IsRegexExtension = true;
                }
                else
                {
                    // Plain extensions are stored in lower case, for example ".MST" becomes
                    // ".mst". This keeps keys case-insensitive.
                    mExtension = value.ToLowerInvariant();
                    IsRegexExtension = false;
                }
            }
        }

        /// <summary>
        /// Is Extension start with &lt; and end with &gt;.
        /// </summary>
        /// <see cref="Studio.Data.Facade.FilesManagement.FileTypeUtils.IsValidMiCOMS1Regex"/>
        public bool IsRegexExtension
        {
            get;
            private set;
        }

        /// <summary>
        /// Extension without the "." to start.(".MST" to "MST") ;
        /// use the DB's extension column to detail 4 Y file who Extension is "MST".
        /// </summary>
        public string NoDotExtension
        {
            get
            {
                // Only a single leading dot is removed. For example "..x" gives ".x".
                if (Extension.IndexOf('.') == 0)
                {
                    return Extension.Substring(1);
                }
                return Extension;
            }
            private set
            {
                if (value.IndexOf('.') != 0)
                {
                    Extension = string.Format(".{0}", value);
                }
                else
                {
                    Extension = value;
                }
            }
        }

        #endregion

        #region Public Method

        /// <summary>
        /// Retrieve related file type (corresponding to specified extension).
        /// Retrieve means that getters and setters of object are called.
        /// 
        /// </summary>
        /// <param name="ft">File type to search</param>
        /// <returns>null if there is no corresponding RelatedFileType in RelatedTypes list</returns>
        public RelatedFileType GetRelatedFileType(FileType ft)
        {
            RelatedFileType returnType = null;
            if (ft == null)
            {
                return returnType;
            }
            foreach (RelatedFileType relatedType in mRelatedTypes)
            {
                // Reference equality is used, so an equal but separate FileType instance is not
                // found.
                if (ft == relatedType.RelatedType)
                {
                    returnType = relatedType;
                    break;
                }
            }
            return returnType;
        }

        /// <summary>
        /// Is file type in related types.
        /// </summary>
        /// <param name="ft">The <c>FileType</c> to find.</param>
        /// <returns>True, if specified <c>FileType</c> is in <c>RelatedTypes</c>.</returns>
        public bool ContainsRelatedType(FileType ft)
        {
            return (GetRelatedFileType(ft) == null) ? false : true;
        }

        #endregion

        #region Constructor

        /// <summary>
        /// Constructor.
        /// </summary>
        public FileType(int protocolType, string name,string extension)
        {
            // Extension is set first, so an invalid extension throws before any other field is
            // set.
            Extension = extension;
            Name = name;
            ProtocolType = protocolType;
        }
        #endregion
    }
}
