using System;
using System.ComponentModel;
using System.IO;
using System.Windows.Forms;
using Melrovex.Globalization;
using Studio.Infrastructure;
using Studio.Data.Library;            
using Studio.Settings.Properties;     

namespace Studio.View.Module.Document
{
    /// <summary>
    /// Classe permettant de créer une partie document à l'IHM
    /// </summary>
    public partial class AbstractFileDocument : AbstractDocument
    {
        #region Attributes private
        private           string    mTitle;
        private           Object    mParameters;   
        #endregion

        #region Attributes protected
        /// <summary>
        /// Set whenever Parameters receives a different reference; nothing in this class clears it.
        /// </summary>
        protected bool RefreshRequired = false;
        #endregion

        #region Accessors
        /// <summary>
        /// Permet de manipuler les paramtres du fichier
        /// lors de l'ouverture du document du fichier.
        /// </summary>
        public Object Parameters 
        {
            get { return mParameters; }  
            set 
            { 
                // Compares references, so assigning an equal but distinct object still sets
                // RefreshRequired.
                if  (mParameters != value) 
                    RefreshRequired = true;

                mParameters = value;
            }
        }

        //!<summary>
        //! Determines whether or not the document has been modified.
        //!</summary>
        public bool Modified { get; private set; }
        #endregion 

        #region Constructor
        public AbstractFileDocument()
            : base()
        {
            InitializeComponent (); 
        }  
        #endregion

        #region Methods public
        public virtual void RefreshIfRequired ()
        {
        }        
        #endregion

        #region Methods protected
        protected override void OnLoad(EventArgs e)
        {
            try
            {
                // Subscribed on load and removed in OnClosed, so settings changes reach only
                // documents that have loaded and not yet closed.
                Studio.Settings.Properties.Settings.Default.PropertyChanged += new PropertyChangedEventHandler(OnPropertyChanged); 
            }
            finally
            {
                // Invokes the base class implementation of the method in order
                //  to guarantee that the delegates registered as event handlers
                //  are invoked appropriately.
                base.OnLoad(e);
            }
        }

        protected override void OnClosed(EventArgs e)
        {
            try
            {
                // Removal works with a new delegate because delegates to the same method on the
                // same instance compare equal.
                Studio.Settings.Properties.Settings.Default.PropertyChanged -= new PropertyChangedEventHandler(OnPropertyChanged);
            }
            finally
            {
                // Invokes the base class implementation of the method in order
                //  to guarantee that the delegates registered as event handlers
                //  are invoked appropriately.
                base.OnClosed(e);
            }
        }

        protected virtual void OnSetFileProxy(IFileProxy proxy)
        {
            SetupDocumentTitle(proxy);

            // A newly bound file starts unmodified; this also strips any asterisk left from the
            // previous title.
            MarkAsModified(false);
        }

        public void OnPropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            if (e.PropertyName == "ExplorerDisplayFilesExtensions")
            {
                // Rebuilding the title drops the asterisk, so the stored Modified flag is replayed
                // to put it back.
                ProcessTitle(mTitle);

                // Passing false here is harmless: the tab no longer ends in '*', so
                // OnCleanModifyFlag is not called.
                MarkAsModified(Modified);
            }
        }

        protected void SetupDocumentTitle(IFileProxy proxy)
        {
            if (proxy == null)
            {
                // Without a file, the localized "Document" label is used as title, tab text and
                // tooltip, bypassing the extension setting.
                Text = TabText = mTitle = LanguageResources.GetString("Document");
                ToolTipText = TabText;
            }
            else
            {
                // mTitle keeps the full name so the extension can be shown or hidden again when
                // the setting changes.
                mTitle = FileUtilities.GetLongNameForFile(proxy);

                ProcessTitle(mTitle); 
    
                ToolTipText = proxy.Path;
            }
        }

        public override void MarkAsModified(bool mark)
        {
            // Base runs first because it reads the old asterisk state from TabText; Modified only
            // mirrors the request afterwards.
            base.MarkAsModified(mark);            

            Modified = mark;
        }

        private void ProcessTitle(string title)
        {
            if (Studio.Settings.Properties.Settings.Default.ExplorerDisplayFilesExtensions)
            {
                // For example "C:\cfg\plant.xml" gives "plant.xml" here and "plant" in the other
                // branch.
                Text = TabText = Path.GetFileName(title);
            }
            else
            {
                Text = TabText = Path.GetFileNameWithoutExtension(title);
            }

        }

        protected void EnableHourglass(bool enable)
        {
            if (enable)
                Cursor = Cursors.WaitCursor;
            else
            {
                Cursor = Cursors.Default;
                // Resetting only this control can leave the wait cursor on the active form, so
                // that form is reset too; a null controller or form throws.
                IApplicationController controller = ServicesManager.Get<IApplicationController>();
                Form form = controller.GetActiveForm();
                form.Cursor = Cursors.Default;
            }
        }
        #endregion

        #region Destructor
        /// <summary>
        ///		Clean up any resources being used.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            try
            {
                if ((disposing) && (components != null))
                {
                    components.Dispose();
                }
            }
            catch (Exception) // Exceptions already logged in Application.ThreadException
            { }
            finally
            {
                try
                {
                    base.Dispose(disposing);
                }
                catch (Exception) // Exceptions already logged in Application.ThreadException
                { }
            }
        }
        #endregion
    }
}
