using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Printing;
using System.Windows.Forms;
using MindFusion.Diagramming;
using MindFusion.Diagramming.WinForms;
using Studio.Data.Driver;
using Studio.Data.Library;
using Studio.View.Module.Document.PSLDocumentToolbars;

namespace Studio.View.Module.Document
{
    /// <summary>
    /// The logic (PSL) view shown beside a settings document; a protocol module derives its
    /// diagram editor from it. The settings document loads it on first show and has it save its
    /// logic with the file. It holds the PSL toolbar above a diagram view: a checked insert button
    /// inserts its component where the diagram is next clicked, the zoom and print buttons act at once.
    /// </summary>
    public abstract class PSLDocument : UserControl
    {
        protected SettingsDocument mSettingsDocument;

        protected Diagram mDiagram;

        protected DiagramView mView;

        protected PSLDocumentToolbar mToolbar;

        /// <summary>
        /// Set while the symbols change the diagram themselves, so the handlers leave their node and
        /// link changes alone.
        /// </summary>
        public bool mIgnoreNodeEvents;

        public bool mIgnoreLinkEvents;

        /// <summary>
        /// The checked insert button's action, or null when none is checked.
        /// </summary>
        private PSLDocumentToolbar.ToolbarActions? mInsertAction;

        protected PSLDocument(SettingsDocument viewInstance)
        {
            mSettingsDocument = viewInstance;
            Dock = DockStyle.Fill;

            mDiagram = new Diagram();
            mView = new DiagramView { Dock = DockStyle.Fill, Diagram = mDiagram };
            mToolbar = new PSLDocumentToolbar { Dock = DockStyle.Top };
            mToolbar.ButtonChecked = OnToolbarButtonChecked;
            mView.MouseClick += OnViewMouseClick;

            mDiagram.LinkCreating += (s, e) => mDiagram_LinkCreating(s, e);
            mDiagram.LinkCreated += (s, e) => mDiagram_LinkCreated(s, e);
            mDiagram.LinkDeleting += (s, e) => mDiagram_LinkDeleting(s, e);
            mDiagram.LinkDeleted += (s, e) => mDiagram_LinkDeleted(s, e);
            mDiagram.LinkDoubleClicked += (s, e) => mDiagram_LinkDoubleClicked(s, e);

            Controls.Add(mView);
            Controls.Add(mToolbar);
        }

        /// <summary>
        /// True once LoadData has filled the view from the file.
        /// </summary>
        public bool IsLoaded { get; protected set; }

        public abstract void LoadData(IFileProxy proxy);

        public abstract void SavePSL();

        /// <summary>
        /// Loads the diagram stored with the settings file.
        /// </summary>
        public abstract void LoadPSL();

        /// <summary>
        /// Opens the setting at the cell for editing; false when there is none or the edit is cancelled.
        /// </summary>
        public abstract bool EditItem(int column, int row, out SettingsDocumentItem settingItem, bool allowEmptyValue = true);

        public abstract bool GetItem(int column, int row, out SettingsDocumentItem settingItem);

        public abstract bool SetValueByIndex(int column, int row, int idx);

        public abstract bool SetValueByString(int column, int row, string v);

        /// <summary>
        /// Brings the diagram in line with a changed setting.
        /// </summary>
        public abstract void UpdateItem(SettingsDocumentItem settingItem, bool parameterTreeChange = false);

        /// <summary>
        /// Creates the component of a toolbar action at a diagram point; true when one was added.
        /// </summary>
        protected abstract bool InsertComponent(PSLDocumentToolbar.ToolbarActions toolbarAction, Point location);

        protected abstract List<ISetting> GetListOfPossibleSettings(ISetting.tagDataType dataType, bool onlyEditable = true);

        protected virtual void mDiagram_LinkCreating(object sender, LinkValidationEventArgs e)
        {
        }

        protected virtual void mDiagram_LinkCreated(object sender, LinkEventArgs e)
        {
        }

        protected virtual void mDiagram_LinkDeleting(object sender, LinkValidationEventArgs e)
        {
        }

        protected virtual void mDiagram_LinkDeleted(object sender, LinkEventArgs e)
        {
        }

        protected virtual void mDiagram_LinkDoubleClicked(object sender, LinkEventArgs e)
        {
        }

        private void OnToolbarButtonChecked(ToolStripButton button)
        {
            mInsertAction = null;
            if (button == null || !(button.Tag is PSLDocumentToolbar.ToolbarActions))
            {
                return;
            }

            var action = (PSLDocumentToolbar.ToolbarActions)button.Tag;
            switch (action)
            {
                case PSLDocumentToolbar.ToolbarActions.ZoomIn:
                    mView.ZoomFactor *= 1.25f;
                    break;
                case PSLDocumentToolbar.ToolbarActions.ZoomOut:
                    mView.ZoomFactor /= 1.25f;
                    break;
                case PSLDocumentToolbar.ToolbarActions.ZoomToFit:
                    mView.ZoomToFit();
                    break;
                case PSLDocumentToolbar.ToolbarActions.Print:
                    using (var dialog = new PrintDialog { Document = CreatePrintDocument() })
                    {
                        if (dialog.ShowDialog(this) == DialogResult.OK)
                        {
                            dialog.Document.Print();
                        }
                    }
                    break;
                case PSLDocumentToolbar.ToolbarActions.PrintPreview:
                    using (var dialog = new PrintPreviewDialog { Document = CreatePrintDocument() })
                    {
                        dialog.ShowDialog(this);
                    }
                    break;
                default:
                    mInsertAction = action;
                    break;
            }
        }

        /// <summary>
        /// One page holding the whole diagram, scaled down to the margins when it is larger.
        /// </summary>
        private PrintDocument CreatePrintDocument()
        {
            var document = new PrintDocument { DocumentName = Text };
            document.PrintPage += (s, e) =>
            {
                var bounds = mDiagram.Bounds;
                var scale = System.Math.Min(1f, System.Math.Min(e.MarginBounds.Width / bounds.Right, e.MarginBounds.Height / bounds.Bottom));
                e.Graphics.TranslateTransform(e.MarginBounds.Left, e.MarginBounds.Top);
                e.Graphics.ScaleTransform(scale, scale);
                mDiagram.Draw(e.Graphics, new RectangleF(0, 0, bounds.Right, bounds.Bottom));
            };
            return document;
        }

        private void OnViewMouseClick(object sender, MouseEventArgs e)
        {
            if (mInsertAction == null || e.Button != MouseButtons.Left)
            {
                return;
            }

            var point = mView.ClientToDoc(e.Location);
            if (InsertComponent(mInsertAction.Value, Point.Round(point)))
            {
                mInsertAction = null;
                mToolbar.UncheckAllButtons();
                mDiagram.Invalidate();
            }
        }
    }
}
