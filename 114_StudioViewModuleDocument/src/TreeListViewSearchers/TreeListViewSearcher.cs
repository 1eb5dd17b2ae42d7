using System.Collections.Generic;
using System.Windows.Forms;
using Melrovex.Globalization;
using Melrovex.TLV.Tree;
using Studio.MsgBox;

namespace Studio.View.Module.Document.TreeListViewSearchers
{
	/// <summary>
	/// This class is used for data searching in TreeListViewAdv structure.
	/// </summary>
	public class TreeListViewSearcher
	{
		#region Fields

		/// <summary>
		/// Index of the last selected hit; -1 means none yet, so the first step moves to index 0.
		/// </summary>
		private int mSearchStartPosition;
		private string mPhraseToFind;
		/// <summary>
		/// Results are cached until ResetSearch, so tree changes after a search are not seen until
		/// the search is set up again.
		/// </summary>
		private TreeNodeAdv[] mSearchResults;

		private TreeListView mListViewAdv;

		#endregion //Fields

		#region Constructors

		public TreeListViewSearcher(TreeListView treeListViewControl)
		{
			mListViewAdv = treeListViewControl;
		}

		#endregion //Constructors

		#region Methods

		/// <summary>
		/// Selects the next result after search.
		/// </summary>
		/// <param name="searchResults">Array with nodes which are suitable to search results</param>
		/// <param name="searchStartPosition">Search position.</param>
		private void SelectNextResult(TreeNodeAdv[] searchResults, ref int searchStartPosition)
		{
			if (searchResults == null || searchResults.Length == 0)
			{
				return;
			}
			//After each call to the that method the item which is suitable to the search requirement will be selected
			searchStartPosition = (searchStartPosition + 1) % searchResults.Length;
			TreeNodeAdv nodeFounded = searchResults[searchStartPosition];
			mListViewAdv.ClearSelection();
			try
			{
				mListViewAdv.SelectedNode = nodeFounded;
			}
			catch (System.ArgumentException)
			{
				//If the found node cannot be selected then StudioMessageBox should be shown.
				StudioMessageBox.Show(LanguageResources.GetString("NoMatchesFound"),
														LanguageResources.GetString("Information"),
														MessageBoxButtons.OK,
														MessageBoxIcon.Information);
			}
		}

		/// <summary>
		/// Searches the TreeListViewAdv structure.
		/// </summary>
		/// <param name="phraseToFind">Text of the phrase to find</param>
		/// <returns>Array with nodes which are suitable to search results</returns>
		private TreeNodeAdv[] SearchData(string phraseToFind)
		{
			// An empty or null phrase gives null, which SelectNextResult treats as no results.
			if (string.IsNullOrEmpty(phraseToFind)) return null;
			List<TreeNodeAdv> returnList = new List<TreeNodeAdv>();
			foreach (TreeNodeAdv node in mListViewAdv.AllNodes)
			{
				SettingsDocumentBaseItem item = node.Tag as SettingsDocumentBaseItem;
				if (item != null)
				{
					bool exists = false;
					// Lowercasing inside the loop is repeated work, but its result is the same on
					// every pass.
					phraseToFind = phraseToFind.ToLower();
					// Fields are tested in the order name, value, address, note, and the first
					// match adds the node once, so a node is never listed twice.
					if (item.Name.ToLower().Contains(phraseToFind))
					{
						exists = true;
					}
					else if (item.Value.ToLower().Contains(phraseToFind))
					{
						exists = true;
					}
					else if (item.Address.ToLower().Contains(phraseToFind))
					{
						exists = true;
					}
					else if (item.UserNote.ToLower().Contains(phraseToFind))
					{
						exists = true;
					}

					if (exists)
					{
						returnList.Add(node);
					}
				}
			}

			return returnList.ToArray();
		}

		/// <summary>
		/// Prepare all data for data searching.
		/// </summary>
		/// <param name="boxSearchText">Text of the phrase to find</param>
		public void SetupSearch(string boxSearchText)
		{
			ResetSearch();
			// Setting up a search clears the cached results, so the next DoSearch scans the tree
			// again with the new phrase.
			mPhraseToFind = boxSearchText != null ? boxSearchText.ToLower() : null;
		}

		/// <summary>
		/// Resets all data after data searching.
		/// </summary>
		public void ResetSearch()
		{
			mSearchStartPosition = -1;
			mSearchResults = null;
		}

		/// <summary>
		/// Tries to search next item
		/// </summary>
		/// <param name="e">Key event arguments</param>
		public void SearchNext(KeyEventArgs e)
		{
			// Only Enter moves to the next match; other keys are ignored.
			if (e.KeyCode == Keys.Enter)
			{
				DoSearch(mPhraseToFind);
			}
		}

		/// <summary>
		/// Searching the TreeListViewAdv structure.
		/// </summary>
		/// <param name="textToFind">Text of the phrase to find</param>
		public void DoSearch(string textToFind)
		{
			//At this part of code if search results are empty the search process will be started 
			//otherwise it means that the search has already been done
			if (mSearchResults == null)
			{
				//Here we are searching the tree structure of the data
				mSearchResults = SearchData(textToFind);
			}
			//and after that process the item which is suitable to the search requirements will be selected
			SelectNextResult(mSearchResults, ref mSearchStartPosition);
		}

		#endregion //Methods
	}
}
