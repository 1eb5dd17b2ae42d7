using System.Windows.Forms;
using Studio.Data.Library;

namespace Studio.View.Module.Document
{
    /// <summary>
    /// The logic (PSL) view shown beside a settings document; a protocol module derives its
    /// diagram editor from it. The settings document loads it on first show and has it save its
    /// logic with the file.
    /// </summary>
    public abstract class PSLDocument : UserControl
    {
        protected SettingsDocument mSettingsDocument;

        protected PSLDocument(SettingsDocument viewInstance)
        {
            mSettingsDocument = viewInstance;
            Dock = DockStyle.Fill;
        }

        /// <summary>
        /// True once LoadData has filled the view from the file.
        /// </summary>
        public bool IsLoaded { get; protected set; }

        public abstract void LoadData(IFileProxy proxy);

        public abstract void SavePSL();
    }
}
