using System;
using Studio.Data.Library;
using System.Windows.Forms;
using Melrovex.Globalization;

namespace Studio.View.Module.General.TLV
{
    using Studio.Infrastructure;
    using Studio.Logger;
    using Studio.MsgBox;

    /// <summary>
    /// Selector for import: only one user data folder may be checked at a time.
    /// </summary>
    public class ImportNodeSelector : INodeSelector
    {
        #region Fields

        private bool mModelLoaded;
        private int mSelectionDepth;
        private IElementProxy mDestinationElementType;
        private bool mClearSelectionFlag;

        #endregion Fields

        #region Properties

        /// <summary>
        /// Equals to true if the two lists have been loaded
        /// </summary>
        public bool ModelLoaded
        {
            get
            {
                return mModelLoaded;
            }
            set
            {
                mModelLoaded = value;
            }
        }

        /// <summary>
        /// Indicates the depth of the node that is currently being selected
        /// </summary>
        public int SelectionDepth
        {
            get
            {
                return mSelectionDepth;
            }
            set
            {
                mSelectionDepth = value;
            }
        }

        /// <summary>
        /// The node which has already been selected.
        /// </summary>
        public TLVElement SelectedItem { get; set; }

        /// <summary>
        /// Sets or clears clear folder selection context.
        /// Clear selection: One User Data folder has been selected;
        /// Set selection: A selection alteration occurred;
        /// </summary>
        public bool ClearSelectionFlags
        {
            get
            {
                return mClearSelectionFlag;
            }
            set
            {
                mClearSelectionFlag = value;
            }
        }

        /// <summary>
        /// Gets or sets the type of the destination element.
        /// </summary>
        /// <value>The type of the destination element.</value>
        public IElementProxy DestinationElementType
        {
            get
            {
                return mDestinationElementType;
            }
            set
            {
                mDestinationElementType = value;
            }
        }

        #endregion Properties

        #region Methods

        /// <summary>
        /// Checks whether the specified element to be checked can be selected.
        /// </summary>
        /// <param name="element">The specified element to be checked.</param>
        /// <param name="newState"> new state of this element. </param>
        /// <returns>A boolean indicating whether the specified element can be selected.</returns>
        public bool CheckSelectCondition(TLVElement element, CheckState newState)
        {
            try
            {
                bool AllowSelection = false;
                if (DestinationElementType != null)
                {
                    // Compares proxy types, so any element whose parent proxy has the same runtime
                    // type as the destination qualifies.
                    AllowSelection = element.Parent.Data.GetType().Equals(DestinationElementType.GetType());
                }
                else
                {
                    AllowSelection = element.Parent.Data is StorageProxy;
                }

                // Elements whose parent does not qualify are never restricted.
                if (AllowSelection)
                {
                    // not selected
                    if (CheckState.Unchecked == element.IsSelected)
                    {
                        if (SelectedItem != null)
                        {
                            // if model are loaded and the selection step is the first one => inform the user of the operation and ask him to confirm it
                            if (ModelLoaded && 1 == SelectionDepth)
                            {
                                string message = String.Format(
                                    "{0}. {1}. {2}.",
                                    LanguageResources.GetString("OnlyOneUserDataFolderCanBeSelectedForImport"),
                                    String.Format(LanguageResources.GetString("FollowingUserDataFolderIsCurrentlySelected"), SelectedItem.FullPathText),
                                    LanguageResources.GetString("ApplicationWillDeselectIt"));

                                DialogResult result = StudioMessageBox.Show(ServicesManager.Get<IApplicationController>().GetActiveForm(), message, LanguageResources.GetString("Warning"), MessageBoxButtons.OKCancel, MessageBoxIcon.Warning);

                                // If the user agrees to deselect the currently selected folder
                                // => we uncheck it since once a user folder is selected it is no possible to uncheck it in the Import Wizard anymore, even if the opposite is possible in the Single Export Wizard
                                if (DialogResult.OK == result)
                                {
                                    // ModelLoaded is cleared while the old folder is unchecked so
                                    // its own callback does not reset the flag and SelectedItem.
                                    mModelLoaded = false;
                                    SelectedItem.IsSelected = CheckState.Unchecked;
                                    mModelLoaded = true;
                                    SelectedItem = element;
                                    return true;
                                }
                            }

                            // Another folder is already selected and the swap was declined or is
                            // not allowed at this depth.
                            return false;
                        }
                        else
                        {
                            // Clear and don't select new one => Clear selection flag
                            // SelectedItem is null, no node has been selected yet
                            if ((false == ClearSelectionFlags) && (CheckState.Unchecked != newState))
                            {
                                SelectedItem = element;
                                return true;
                            }
                        }

                        return false;
                    }
                    else
                    {
                        // The current node has been unchecked by the user
                        // 1. Clear selection flag
                        // 2. SelectedItem is null
                        if (ModelLoaded)
                        {
                            ClearSelectionFlags = true;
                            SelectedItem = null;
                        }

                        return false;
                    }
                }

                return true;
            }
            catch (Exception exception)
            {
                EventLogger.Instance.WriteException(exception);
            }

            return true;
        }

        #endregion
    }
}
