using Studio.Data.Library;
using System.Windows.Forms;

namespace Studio.View.Module.General.TLV
{
    /// <summary>
    /// Selector for export: every check is allowed, and its fields are only stored for callers.
    /// </summary>
    public class ExportNodeSelector : INodeSelector
    {
        #region Fields

        private bool mModelLoaded;
        private int mSelectionDepth;
        private IElementProxy mDestinationElementType;
        private bool mClearSelectionFlag;

        #endregion

        #region Properties

        /// <summary>
        /// Stored only; nothing in this class reads it.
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
        /// Stored only; TLVElement increments it on each selection change.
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
        /// Export puts no limit on selection, so every state change is accepted.
        /// </summary>
        public bool CheckSelectCondition(TLVElement element, CheckState newState)
        {
            return true;
        }

        #endregion Methods
    }
}
