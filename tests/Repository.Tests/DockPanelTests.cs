using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using WinFormsUI.Docking;
using Xunit;

namespace Repository.Tests
{
    /// <summary>
    /// The docking panel as the Studio main form drives it: panels docked left (one beside the other),
    /// a document in the document area, the layout saved with SaveAsXml and restored into an empty panel
    /// with LoadFromXml through the DeserializeDockContent delegate.
    /// </summary>
    public class DockPanelTests
    {
        private class ExplorerPanel : DockContent { }

        private class PropertiesPanel : DockContent { }

        private class SettingsDocument : DockContent
        {
            public SettingsDocument()
            {
                DockAreas = DockAreas.Document;
                ShowHint = DockState.Document;
            }
        }

        [Fact]
        public void DocksContentsShowsADocumentAndRestoresTheSavedLayout()
        {
            string layoutFile = Path.Combine(Path.GetTempPath(), "RepositoryTests-" + Guid.NewGuid().ToString("N") + ".xml");
            using (var form = new Form { Size = new Size(800, 600) })
            {
                var dockPanel = new DockPanel { Dock = DockStyle.Fill, DockLeftPortion = 200D, DocumentStyle = DocumentStyle.DockingWindow };
                form.Controls.Add(dockPanel);
                form.Show();

                var explorer = new ExplorerPanel { HideOnClose = true };
                var properties = new PropertiesPanel();
                var document = new SettingsDocument { Text = "relay.set" };
                explorer.Show(dockPanel, DockState.DockLeft);
                properties.Show(explorer.Pane, DockAlignment.Bottom, 0.5);
                document.Show(dockPanel);
                Application.DoEvents();

                Assert.Equal(DockState.Document, document.DockState);
                Assert.Same(document, dockPanel.ActiveDocumentPane.ActiveContent);
                Assert.Same(document, dockPanel.ActiveContent);
                Assert.True(document.Visible);
                Assert.Same(form, document.ParentForm);
                Assert.Equal(200, explorer.Pane.Parent.Width);
                Assert.NotSame(explorer.Pane, properties.Pane);
                Assert.Same(explorer.Pane.Parent, properties.Pane.Parent);

                explorer.Close();
                Assert.True(explorer.DockHandler.IsHidden);
                Assert.Equal(3, dockPanel.Contents.Count);
                dockPanel.SaveAsXml(layoutFile);
            }

            using (var form = new Form { Size = new Size(800, 600) })
            {
                var dockPanel = new DockPanel { Dock = DockStyle.Fill };
                form.Controls.Add(dockPanel);
                form.Show();
                var contents = new Dictionary<string, IDockContent>
                {
                    { typeof(ExplorerPanel).ToString(), new ExplorerPanel() },
                    { typeof(PropertiesPanel).ToString(), new PropertiesPanel() },
                    { typeof(SettingsDocument).ToString(), new SettingsDocument() }
                };

                dockPanel.LoadFromXml(layoutFile, persistString => contents[persistString]);

                var explorer = (DockContent)contents[typeof(ExplorerPanel).ToString()];
                var properties = (DockContent)contents[typeof(PropertiesPanel).ToString()];
                var document = (DockContent)contents[typeof(SettingsDocument).ToString()];
                Assert.Equal(DockState.Hidden, explorer.DockState);
                Assert.Equal(DockState.DockLeft, explorer.VisibleState);
                Assert.Equal(DockState.DockLeft, properties.DockState);
                Assert.Same(explorer.Pane.Parent, properties.Pane.Parent);
                Assert.Equal(DockState.Document, document.DockState);
                Assert.Same(document, dockPanel.ActiveContent);
                Assert.Equal(200D, dockPanel.DockLeftPortion);

                explorer.Show(dockPanel);
                Assert.False(explorer.DockHandler.IsHidden);
                Assert.True(explorer.IsActivated);

                document.Close();
                Assert.DoesNotContain(document, dockPanel.Contents);
                Assert.Null(dockPanel.ActiveDocumentPane);
            }
            File.Delete(layoutFile);
        }
    }
}
