using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Globalization;
using System.Text.RegularExpressions;

namespace Studio.Data.Facade.FilesManagement
{
	/// <summary>
	/// Class for a list of file types checking 
	/// 
	/// Usage:
	/// <c>
	/// FileTypesCollection types = new FileTypesCollection();
	/// types.Add(...);
	/// 
	/// </c>
	/// </summary>
	public class FileTypesCollection : KeyedCollection<string, FileType>
	{
		
		#region public methods --------------------------------------------------

		/// <summary>
		/// Adds new file type to the collection.
		/// </summary>
        /// <param name="protocolType">protocol type.</param>
		/// <param name="name">File type name.</param>
		/// <param name="extension">File type extension.</param>
		/// <returns>Returns created file type.</returns>
		public FileType Add(int protocolType, string name, string extension)
		{
			FileType type = new FileType(protocolType, name, extension);
			// The key combines the extension and the protocol, so the same extension under a
			// different protocol is allowed. An exact duplicate throws ArgumentException.
			Add(type);
			return type;
		}

        /// <summary>
        /// Returns a read-only wrapper for the current collection.
        /// </summary>
        /// <returns></returns>
        public ReadOnlyCollection<FileType> AsReadOnly()
        {
            return new ReadOnlyCollection<FileType>(this);
        }

		#endregion

		#region private and protected methods -----------------------------------

        /// <summary>
        /// Get Key For Item
        /// </summary>
        /// <param name="item">FileType object</param>
		protected override string GetKeyForItem( FileType item)
		{
            return CreateKey(item.Extension, item.IsRegexExtension, item.ProtocolType);
		}

        /// <summary>
        /// Create a key from extension, is regular expression, protocol
        /// </summary>
        /// <param name="extension">file's extension </param>
        /// <param name="isRegularExpression">is extension a regular expression</param>
        /// <param name="protocolType">file's protocol.</param>
        /// <returns></returns>
        private string CreateKey(string extension, bool isRegularExpression, int protocolType)
        {
            string ext = string.Empty;
            if (isRegularExpression)
            {
                ext = extension;
            }
            else
            {
                ext = extension.ToLowerInvariant();
            }
            // Example: ".xml" with protocol 3 gives the key ".xml,3". Pattern extensions keep
            // their case in the key.
            return string.Format(CultureInfo.InvariantCulture,"{0},{1}",(string.IsNullOrEmpty(extension)? string.Empty : ext), protocolType);
        }

        /// <summary>
        /// Create a key from extension and protocol
        /// </summary>
        /// <param name="extension">extension</param>
        /// <param name="protocolType">file's protocol type</param>
        /// <returns></returns>
        private string CreateKeyToFind(string extension, int protocolType)
        {
            string s = extension;
            while (s.StartsWith("."))
            {
                s = s.Substring(1);
            }
            
            string ext;

            // The regex test uses the text with its dots stripped, but the key uses the original
            // extension. This must match how GetKeyForItem stores it, or the lookup misses.
            if (FileTypeUtils.IsValidMiCOMS1Regex(s)) 
            {
                ext = extension;
            }
            else
            {
                ext = extension.ToLowerInvariant();
            }

            return string.Format(CultureInfo.InvariantCulture, "{0},{1}", (string.IsNullOrEmpty(extension) ? string.Empty : ext), protocolType);
        }
		#endregion

        /// <summary>
        /// Get file type with specfied extension and protocol type.
        /// </summary>
        /// <param name="extension">extension</param>
        /// <param name="protocolType">file's protocol type</param>
        /// <returns></returns>
		public FileType GetFileType(string extension, int protocolType)
		{
            string key = CreateKeyToFind(extension, protocolType);

		    // An exact key lookup is tried first. Pattern types are scanned only when it misses.
		    if (Contains(key))
            {
                return this[key];
            }

		    foreach (FileType fileType in this)
		    {
                if (fileType.ProtocolType == protocolType)
                {
                    // This assumes every stored extension starts with one character to drop,
                    // normally the dot. An empty extension would throw here.
                    string ft = fileType.Extension.Remove(0, 1); // remove .
                    if (ft.Contains("<") && ft.Contains(">"))
                    {
                        // Only the first "<" and first ">" are removed, the same way as in
                        // IsValidMiCOMS1Regex. For example ".<m.?t>" becomes the pattern "m.?t".
                        ft = ft.Remove(ft.IndexOf("<", StringComparison.Ordinal), 1);
                        ft = ft.Remove(ft.IndexOf(">", StringComparison.Ordinal), 1);

                        // The query also loses its first character. The match is unanchored and
                        // case-sensitive, so a pattern can match part of the extension. The first
                        // pattern in collection order wins.
                        if(extension.Length > 0 && Regex.IsMatch(extension.Remove(0,1),ft))
                        {
                            return fileType;
                        }
                    } 
                }

		    }
            
            return null;
		}

        /// <summary>
        /// This returns every matching type for the protocol, both exact and pattern, in collection
        /// order. It returns an empty list when nothing matches.
        /// </summary>
        public List<FileType> GetFilesType(string extension, int protocolType)
        {
            List<FileType> ft = new List<FileType>();

            foreach (FileType fileType in this)
            {
                if (fileType.ProtocolType == protocolType)
                {
                    // Plain types compare with ordinal Equals. Stored plain extensions are lower
                    // case, so the query must be lower case to match.
                    if (fileType.Extension.Equals(extension))
                    {
                        ft.Add(fileType);
                    }
                    else
                    {
                        string t = fileType.Extension.Remove(0, 1); // remove .
                        if (t.Contains("<") && t.Contains(">"))
                        {
                            t = t.Remove(t.IndexOf("<", StringComparison.Ordinal), 1);
                            t = t.Remove(t.IndexOf(">", StringComparison.Ordinal), 1);

                            if (extension.Length > 0 && Regex.IsMatch(extension.Remove(0, 1), t))
                            {
                                ft.Add(fileType);
                            }
                        } 
                    }
                }

            }

            return ft;
        }

        /// <summary>
        /// Does this collection contain specified extension
        /// </summary>
        /// <param name="extension">extension</param>
        /// <param name="protocolType">file's protocol type</param>
        /// <returns></returns>
        public bool Contains(string extension, int protocolType)
        {

            // This follows the same two steps as GetFileType, exact key then pattern scan, and
            // must stay in step with it.
            string key = CreateKeyToFind(extension, protocolType);

            // look up key in reg expression
            if (Contains(key))
            {
                return true;
            }

            foreach (FileType fileType in this)
            {
                if (fileType.ProtocolType == protocolType)
                {
                    string ft = fileType.Extension.Remove(0, 1); // remove .
                    if (ft.Contains("<") && ft.Contains(">"))
                    {
                        ft = ft.Remove(ft.IndexOf("<", StringComparison.Ordinal), 1);
                        ft = ft.Remove(ft.IndexOf(">", StringComparison.Ordinal), 1);

                        if(extension.Length > 0 && Regex.IsMatch(extension.Remove(0,1),ft))
                        {
                            return true;
                        }
                    } 
                }

            }

            return false;
        }
	}
}
