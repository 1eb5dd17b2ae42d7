using System.Windows.Forms;

namespace Studio.View.Panel.Options.Pages
{
    /// <summary>
    /// Base for option pages: every IOptionsPage member is a no-op default, so subclasses override
    /// only what they need.
    /// </summary>
    public class AbstractOptionsPage : UserControl, IOptionsPage
    {
        private IOptionsPagesManager mPagesManager;

        public IOptionsPagesManager PagesManager
        {
            get { return mPagesManager; }
        }

        /// <summary>
        /// Initializes a new instance of the AbstractOptionsPage class.
        /// </summary>
        protected AbstractOptionsPage()
            :this(null)
        {
        }

        /// <summary>
        /// Initializes a new instance of the AbstractOptionsPage class.
        /// </summary>
        protected AbstractOptionsPage(IOptionsPagesManager manager)
        {
            mPagesManager = manager;
            
            InitializeComponent();
        }

        #region IOptionsPage

        /// <summary>
        /// See <see cref="IOptionsPage"/>.
        /// </summary>
        public virtual string[] GetOptionsCategory()
        {
            // Returns null rather than an empty array, so callers must treat null as no category.
            return null;
        }

        /// <summary>
        /// See <see cref="IOptionsPage"/>.
        /// </summary>
        public virtual void OnPageShow()
        {

        }

        /// <summary>
        /// See <see cref="IOptionsPage"/>.
        /// </summary>
        public virtual void OnPageHide()
        {

        }

        /// <summary>
        /// See <see cref="IOptionsPage"/>.
        /// </summary>
        public virtual void UpdatePage()
        {

        }

        /// <summary>
        /// See <see cref="IOptionsPage"/>.
        /// </summary>
        public virtual void RestoreData()
        {

        }
        
        /// <summary>
        /// See <see cref="IOptionsPage"/>.
        /// </summary>
        public virtual bool ValidateConfiguration(ref string errorMsg)
        {
            // Reports valid by default and leaves errorMsg untouched; pages with checks override
            // this.
            return true;
        }

        #endregion

        #region InitializeComponent

        private void InitializeComponent()
        {
            this.SuspendLayout();
            // 
            // AbstractOptionsPanel
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.AutoScroll = true;
            this.BackColor = System.Drawing.Color.White;
            this.Font = new System.Drawing.Font("Tahoma", 8.25F);
            this.MinimumSize = new System.Drawing.Size(150, 150);
            this.Name = "AbstractOptionsPanel";
            this.ResumeLayout(false);
        }
        #endregion
    }
}
