/*
 * Hosts the main window. The constructor reads the templates from the template directory and
 * reports any read problem in a message box. It then builds a CurveDocument from that adapter and
 * shows a CurveGraphForm for the document inside the dock panel. The window title comes from the
 * language resources, both at startup and when the ChangeLanguage command arrives. Closing is tied
 * to the graph form, so the main window stays open while the graph form refuses to close.
 */
using System;
using System.ComponentModel;
using System.Diagnostics;
using System.Windows.Forms;
using Studio.Classes;
using Studio.Tools.CCT.Data;
using Studio.Tools.CCT.Interface;
using Studio.Tools.CCT.View.Commands;
using Studio.Tools.CCT.View.GraphView;
using UserCurveTool.Languages;

namespace Studio.Tools.CCT
{
    public partial class MainForm : Form, IView
    {
        private CurveDocument mDocument;
        private CurveGraphForm graphForm;
        private static MainForm instance;
        /// <summary>
        /// Creates the form on first access and returns that same object on every later call.
        /// </summary>
        public static MainForm Instance
        {
            get
            {
                if (null == instance)
                {
                    instance = new MainForm();
                }
                return instance;
            }
        }

        /// <summary>
        /// Constructor
        /// </summary>
        public MainForm()
        {
            InitializeComponent();
            // This title only lasts until the end of the constructor: outside design mode,
            // ChangeLanguage replaces it with the localized title.
            this.Text = ApplicationInfo.AssemblyProduct;

            #region Template Cache Validierung
            TemplateAdapter_MultiLang readAdapter = new TemplateAdapter_MultiLang();

            bool exception = false;
            TemplateAdapter_MultiLang.eErrors returnValue = readAdapter.ReadTemplatesFromTemplateDirectory();
            string msg;
            // A missing directory or no defined template is shown as information, while an XML
            // read failure or a general error is shown as an error. Any other result leaves msg
            // empty, so no box appears.
            switch (returnValue)
            {
                case TemplateAdapter_MultiLang.eErrors.errDirectoryNotExists:
                case TemplateAdapter_MultiLang.eErrors.errNoAnyTemplateIsDefined:
                    msg = readAdapter.ErrorMessage;
                    break;
                case TemplateAdapter_MultiLang.eErrors.errReadingFromXmlFailed:
                case TemplateAdapter_MultiLang.eErrors.errGeneral:
                    exception = true;
                    msg = readAdapter.ErrorMessage;
                    break;
                default:
                    msg = string.Empty;
                    break;
            }// End of Switch
            if (!string.IsNullOrEmpty(msg))
            {
                if (exception)
                {
                    CurveGraphForm.ShowMessageBoxAsError(this, msg);
                }
                else
                {
                    CurveGraphForm.ShowMessageBoxAsInfo(this, msg);
                }
            }// End of If
            #endregion

            // The document is built from the adapter even when reading failed, so the application
            // still starts after the message.
            mDocument = new CurveDocument(readAdapter);

            graphForm = new CurveGraphForm(mDocument);
            // The dock panel is created in InitializeComponent, so this call must come after it.
            graphForm.Show(mDockPanel);

            CommandManager.RegisterHandlers(this);

            if (!DesignMode)
            {
                ChangeLanguage(LanguageResources.Manager);
            }// End of if
        }// End of Constructor "MainForm"

        /// <summary>
        /// Überschreibt deie Methode <see cref="Form.OnClosing"/>
        /// </summary>
        /// <param name="e"></param>
        protected override void OnClosing(CancelEventArgs e)
        {
            if (null != graphForm)
            {
                // The graph form is asked to close first so that it can cancel. If it is still
                // visible afterwards, the main window cancels its own close as well.
                graphForm.Close();
                if (graphForm.Visible)
                {
                    e.Cancel = true;
                }// End of if
            }

            base.OnClosing(e);
        }// End of Method "OnClosing"

        /// <summary>
        /// Behandelt den Über das SubMenu gesetzten Kommandos
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="args"></param>
        [CommandHandler("ChangeLanguage")]
        public void OnChangeLanguage(object sender, EventArgs args)
        {
            ChangeLanguage(LanguageResources.Manager);
        }// End of Method "OnChangeLanguage"

        /// <summary>
        /// Setzt die Sprachen spezifischen Ressourcen
        /// </summary>
        public void ChangeLanguage(System.Resources.ResourceManager rm)
        {
            // Builds the title as the localized name, then V with the short version, then the
            // build configuration. For a name Tool, version 2.1 and configuration Release, the
            // result is Tool V2.1 Release.
            Text = (string.Format(System.Globalization.CultureInfo.InvariantCulture, "{0} V{1} {2}",
                    rm.GetString("FennoZaPx40UserProgrammableCurveTool"),
                    ApplicationInfo.AssemblyReleaseVersionShort,
                    ApplicationInfo.AssemblyConfiguration));
        }// End of Method "ChangeLanguage"

        /// <summary>
        /// Überschreibt die Methode "Dispose"
        /// </summary>
        /// <param name="disposing"></param>
        protected override void Dispose(bool disposing)
        {
            // Disposes the designer container only when called with disposing true.
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }// End of Method "Dispose"
     
    }//End of Class "MainForm"
}//End of NameSpace
