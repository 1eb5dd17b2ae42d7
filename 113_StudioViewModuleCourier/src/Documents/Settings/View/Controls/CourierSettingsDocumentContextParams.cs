using System.Collections;
using Studio.View.Module.Document.SettingsDocumentMenus.Params;

namespace Studio.View.Module.Courier.Documents.Settings.View.Controls
{

    /// <summary>
    /// Class used for passing parameters for context menu courier settings document.
    /// </summary>
    internal class CourierSettingsDocumentContextParams : SettingsDocumentContextParams
    {
        /// <summary>
        /// Enumeration type of associated context menu events for courier settings document.
        /// </summary>
        public enum CourierContextCommand
        {
            cccPrepareGroupsSubMenu = 0,                //create courier sub items
        }

        #region Private Fields

        private CourierContextCommand mContextCommand;

        #endregion

        #region Public Properties

        /// <summary>
        /// Associated context menu command for courier settings.
        /// </summary>
        public CourierContextCommand ContextCommand
        {
            get
            {
                return mContextCommand;
            }
        }

        #region Constructors and Destructor
        /// <summary>
        /// Default constructor
        /// </summary>
        /// <param name="contextCommand">Context menu command type.</param>
        /// <param name="contextParamsCollection">Context parameters collection.</param>
        public CourierSettingsDocumentContextParams(CourierContextCommand contextCommand, ArrayList contextParamsCollection)
            : base(contextParamsCollection)
        {
            // The command is fixed at construction and exposed read-only.
            mContextCommand = contextCommand;
        }

        #endregion

        #endregion

    }


}
