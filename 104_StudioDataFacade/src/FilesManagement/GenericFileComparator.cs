using Studio.Data.Library;
using WinFormsUI.Docking;

namespace Studio.Data.Facade.FilesManagement
{
	/// <summary>
	/// Editor and comparator for file (non original but converted to interface-based files).
	/// </summary>
	public class GenericFileComparator<ComparatorDocument> : IFilesComparator where ComparatorDocument : IFileComparatorDocument, new()
	{
		#region Public constructors ---------------------------------------------

		/// <summary>
		/// Constructor.
		/// </summary>
		/// <param name="matchingExtensionRegex">Extensions regex matching string.</param>
		/// <param name="protocolType">Protocol Type.</param>
		public GenericFileComparator(string matchingExtensionRegex, int protocolType)
		{
			// The pattern is stored as given and is applied with a case-insensitive Regex.Match by
			// FileComparatorsCollection.
			MatchingExtensionRegex = matchingExtensionRegex;
			ProtocolType = protocolType;
		}

		#endregion

		#region IFilesComparator Members ----------------------------------------

		/// <summary>
		/// Opens files in editor.
		/// </summary>
		/// <param name="panel">The dock panel where the file editor's form is to be shown.</param>
		/// <param name="proxyA">The first file from the compared pair.</param>
		/// <param name="proxyB">The second file from with which is the first file proxyA compared.</param>
		/// <returns>True, if operation succeed. False, if operation failed.</returns>
		public bool CompareFiles(DockPanel panel, IFileProxy proxyA, IFileProxy proxyB)
		{
			// A new document is created for every comparison, so repeated calls open separate
			// views. The view is shown before the data is loaded into it.
			ComparatorDocument doc = new ComparatorDocument();
			doc.Show(panel);
			doc.LoadData(proxyA, proxyB);
			// This always reports success. Failures inside Show or LoadData surface only as
			// exceptions.
			return true;
		}

		/// <summary>
		/// Protocol Type used to open files.
		/// </summary>
		public int ProtocolType
		{
			get;
			private set;
		}

		/// <summary>
		/// Extension string matching regex, when this editor can be used.
		/// </summary>
		public string MatchingExtensionRegex
		{
			get;
			private set;
		}

		#endregion
	} //-- GenericFileComparator
} //-- Studio.Data.Facade.FilesManagement
