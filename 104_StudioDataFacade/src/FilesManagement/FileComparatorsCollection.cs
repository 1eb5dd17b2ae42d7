using System.Collections.Generic;
using System.IO;
using System.Text.RegularExpressions;
using Studio.Data.Library;
using Studio.Data.Model;

namespace Studio.Data.Facade.FilesManagement
{
	/// <summary>
	/// Collection of file type comparators; also with methods for find appropriate file comparator for speciffic file.
	/// 
	/// Usage:
	/// <c>
	/// FileComparatorsCollection comparators = new FileComparatorsCollection();
	/// editors.Add(...);
	/// 
	/// IFileProxy srcFileProxy = ...;	
	/// IFileProxy dstFileProxy = ...;	
	/// IFilesComparator comparator = comparators.GetComparatorFor(srcFileProxy);
    /// [...]
    /// DockPanel dockPanel = (MdiParent as AreActionsForm).DockPanel;
    /// comparator.CompareFiles(dockPanel, srcFileProxy, dstFileProxy);
    /// </c>
	/// </summary>
    public class FileComparatorsCollection : List<IFilesComparator>
	{
		#region Public methods -------------------------------------------------

		/// <summary>
		/// Finds instance of file editor, which can edit file defined with given file proxy.
		/// </summary>
		/// <param name="fileProxy">The file proxy.</param>
		/// <returns>True, if instance of file editor has been found. False, if not.</returns>
		public bool ContainsComparatorFor(IFileProxy fileProxy)
		{
			// This does the same full search as GetComparatorFor, so calling both costs two scans.
			return GetComparatorFor(fileProxy) != null;
		}

		/// <summary>
		/// Finds instance of file suitable comparator for given file proxy.
		/// </summary>
		/// <param name="fileProxy">The file proxy.</param>
		/// <returns>The file editor, or null, if comparator has not been found.</returns>
		public IFilesComparator GetComparatorFor(IFileProxy fileProxy)
		{
			if (fileProxy == null)
			{
				return null;
			}

            // The extension keeps its dot, for example ".xml", so comparator patterns must allow
            // for the leading dot or leave the match unanchored.
            string ext = Path.GetExtension(fileProxy.Path);

			foreach (IFilesComparator fc in this)
			{
                // The proxy is cast to IProtocolType without a check, so a proxy that does not
                // implement it throws InvalidCastException. The protocol must match before the
                // pattern is tried.
                if (fc.ProtocolType == ((IProtocolType)fileProxy).ProtocolType && Regex.Match(ext, fc.MatchingExtensionRegex, RegexOptions.IgnoreCase).Success)
				{
					// The first match in list order wins, so insertion order decides between
					// overlapping comparators.
					return fc;
				}
			}

			return null;
		}

		#endregion
	} //-- FileComparatorsCollection
} //-- Studio.Data.Facade.FilesManagement
