using System;
using System.Windows.Forms;
using Melrovex.Globalization;            

namespace Studio.View.Module.Document
{
    /// <summary>
    /// Classe permettant de créer une partie document à l'IHM
    /// </summary>
    public partial class AbstractDocument : Studio.View.Controls.StudioDockContent
    {                          
        public AbstractDocument()
        {
            InitializeComponent();
        }   
     
        #region Methods protected
        /// <summary>
        ///	Permet le nettoyage ddu flag du document
        ///	lorsque l'on ferme si on cancel nous sommes
        ///	toujours en modifications en cas de refresh
        ///	par contre, il faut bien nettoyer le flag si le close est oui
        /// </summary>
        protected virtual void OnCleanModifyFlag () { }
		#endregion

        #region Methods
		public virtual void MarkAsModified (bool mark)
		{ 
			// The asterisk is the only record of modified state at this level, so a title that
			// itself ends in '*' reads as already modified.
			bool modified = TabText.EndsWith ("*");

			if (mark == true)
			{
				if (modified == false)
					TabText += "*";
			}
			else
			{
				if (modified == true)
				{
					// TrimEnd removes every trailing asterisk, not just the marker one.
					TabText = TabText.TrimEnd ('*');
					// Runs only when a marker was actually removed; clearing an unmarked tab does
					// not call it.
					this.OnCleanModifyFlag ();
				}
			}	
		}
        #endregion

        #region Window Procedure
		protected override void WndProc (ref Message m)
		{
			try
			{
				base.WndProc (ref m);
			}
			catch (Exception)	// Passed on so that Application.ThreadException logs it
			{
				throw;
			}
			finally
			{
                try
                {
                    // On WM_WINDOWPOSCHANGED a visible document raises Activated, even when the
                    // base handling threw.
                    if (Visible && m.Msg == 0x46)	// WM_WINDOWPOSCHANGED
                        OnActivated (EventArgs.Empty);
                }
                catch (Exception)	// Exceptions already logged in Application.ThreadException
                {}
			}
		}	
        #endregion

        #region Destructor
        /// <summary>
        ///		Clean up any resources being used.
        /// </summary>
        protected override void Dispose (bool disposing)
        {
            // Each step is guarded on its own, so a failure here never stops base.Dispose from
            // running.
            try
            {              
                if ((disposing) && (components != null))
                {
                    components.Dispose ();
                }
            }
            catch (Exception) // Exceptions already logged in Application.ThreadException
            {}
            finally
            {
                try
                {
                    base.Dispose (disposing);
                }
                catch (Exception) // Exceptions already logged in Application.ThreadException
                {}                
            }
        }
        #endregion
    }
}
