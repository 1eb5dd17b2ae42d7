using System;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using Studio.Data.Library;
using Studio.Data.Model;
using Studio.Data.Model.Configuration;
using Studio.Infrastructure;
using Studio.View.Controls.Dialog;
using Studio.View.Module.General.Dialogs;
using Xunit;

namespace StudioModules.Tests
{
    /// <summary>
    /// 115/200/108/201: the system tree's jobs through their command handlers, on a system the
    /// container creates (its database through the Jet stand-in).
    /// </summary>
    public class SystemTreeTests : IDisposable
    {
        private readonly SystemFixture mSystem = new SystemFixture();

        public void Dispose()
        {
            mSystem.Dispose();
        }

        /// <summary>Answers the element dialog with each name in turn; returns whether OK took each one.</summary>
        private static bool[] Names(string command, params string[] names)
        {
            bool[] accepted = new bool[names.Length];
            ModalDialogs.WithModalAnswer(form =>
            {
                ElementMaintainDialog dialog = form as ElementMaintainDialog;
                if (dialog == null)
                    return;
                for (int i = 0; i < names.Length; i++)
                {
                    dialog.ElementName = names[i];
                    accepted[i] = ((Button)dialog.AcceptButton).Enabled;
                }
                ((Button)dialog.AcceptButton).PerformClick();
            }, () => CommandManager.GetCommand(command).Execute());
            return accepted;
        }

        [Fact]
        public void AddSubstationVoltageLevelBayAndUserDataFolder_RefusingAnEmptyOrUsedName()
        {
            mSystem.Select(mSystem.Storage);
            Assert.Equal(new[] { false, true }, Names("NodeAddSubstation", "", "S1"));
            // the explorer selects each new element
            mSystem.Select(mSystem.Storage);
            Assert.Equal(new[] { false, true }, Names("NodeAddSubstation", "s1", "S2"));
            DataSubStation s1 = mSystem.Storage.Elements.OfType<DataSubStation>().Single(s => s.Name == "S1");

            mSystem.Select(s1);
            Names("NodeAddVoltageLevel", "110 kV");
            DataVoltageLevel level = s1.Elements.OfType<DataVoltageLevel>().Single();
            mSystem.Select(level);
            Names("NodeAddBay", "Bay 1");
            DataBay bay = level.Elements.OfType<DataBay>().Single();
            mSystem.Select(bay);
            Names("NodeAddUserDataFolder", "Notes");

            Assert.Equal("Notes", bay.Elements.OfType<DataFileFolder>().Single(f => f.FolderTypeId == (int)FileFolderEnum.UserDataFolder).Name);
            Assert.True(Directory.Exists(mSystem.Container.GetFullPath(bay.Elements.OfType<DataFileFolder>().Single())));
            mSystem.Reopen();
            Assert.Equal(new[] { "S1", "S2" }, mSystem.Storage.Elements.OfType<DataSubStation>().Select(s => s.Name).OrderBy(n => n));
            Assert.Equal("Notes", mSystem.Find("S1/110 kV/Bay 1/Notes").Name);
        }

        [Fact]
        public void AddDevice_TheWizardOffersTheDataModelsAndTheDeviceGetsItsPort()
        {
            DataSubStation s1 = mSystem.AddSubstation("S1");
            mSystem.Select(s1);
            Exception failure = null;
            ModalDialogs.WithModalAnswer(form =>
            {
                if (!(form is Studio.View.Module.Device.DeviceWizard.DeviceWizard))
                    return;
                try
                {
                ComboBox protocol = TestEnvironment.Find<ComboBox>(form, "mComboBoxProtocol");
                Assert.True(protocol.Items.Count > 1, string.Join(",", protocol.Items.Cast<object>()) + " " + System.Environment.CurrentDirectory);
                protocol.SelectedItem = protocol.Items.Cast<object>().Single(p => p.ToString() == "IEC870-5-103");
                ComboBox type = TestEnvironment.Find<ComboBox>(form, "mComboBoxType");
                Assert.Contains("P132", type.Items.Cast<string>());
                type.Text = "P132";
                ComboBox model = TestEnvironment.Find<ComboBox>(form, "mComboBoxModel");
                Assert.Equal(new[] { "601" }, model.Items.Cast<string>());
                model.Text = "601";
                Assert.Single(TestEnvironment.Find<ComboBox>(form, "mComboBoxLanguage").Items);
                TestEnvironment.Find<TextBox>(form, "mTextBoxName").Text = "Relay 1";
                ((Button)form.AcceptButton).PerformClick();
                }
                catch (Exception ex)
                {
                    failure = failure ?? ex;
                }
            }, () => CommandManager.GetCommand("NodeAddDevice").Execute());
            Assert.Null(failure);

            DataDevice device = s1.Elements.OfType<DataDevice>().Single();
            Assert.Equal(new[] { "Relay 1", "P132", "601" }, new[] { device.Name, device.Type, device.Model });
            Assert.Equal((int)ProtocolTypeEnum.IEC103, device.ProtocolType);
            DataDevicePort port = device.Elements.OfType<DataDevicePort>().Single();
            Assert.True(port.IsDefault);
            // the connection folder and the folders the IEC 103 driver prepares for a port
            Assert.Single(port.Elements.OfType<DataConnectionFolder>());
            Assert.Contains(port.Elements.OfType<DataFileFolder>(), f => f.FolderTypeId == (int)FileFolderEnum.Setting);
            mSystem.Reopen();
            Assert.Equal("601", ((DataDevice)mSystem.Find("S1/Relay 1")).Model);
            Assert.Equal("Settings", mSystem.Find("S1/Relay 1/" + port.Name + "/Settings").Name);
        }

        [Fact]
        public void RenameAndEditProperties_AreSavedInTheSystem()
        {
            DataSubStation s1 = mSystem.AddSubstation("S1");
            mSystem.AddSubstation("S2");
            mSystem.Select(s1);
            Assert.Equal(new[] { false, true }, Names("NodeModify", "S2", "North"));
            Assert.Equal("North", s1.Name);

            // the properties panel edits the selected element's proxy through its grid
            var properties = new Studio.View.Panel.Properties.PanelModule();
            properties.Initialize();
            properties.Install();
            try
            {
                properties.Panel.Show();
                mSystem.Select(s1);
                PropertyGrid grid = properties.TypedPanel.PropertyGrid;
                GridItem root = grid.SelectedGridItem;
                while (root.Parent != null)
                    root = root.Parent;
                GridItem description = root.GridItems.Cast<GridItem>().SelectMany(c => c.GridItems.Cast<GridItem>())
                    .Single(g => g.PropertyDescriptor != null && g.PropertyDescriptor.Name == "Description");
                // as the grid's text box does when the user enters a value
                object[] args = { "Northern substation", null };
                Assert.True((bool)description.GetType().GetMethod("SetValue", new[] { typeof(object), typeof(string).MakeByRefType() }).Invoke(description, args));
                // the panel saves the edit once the grid's event has ended, from the message loop
                Application.DoEvents();
                Assert.Equal("Northern substation", s1.Description);
            }
            finally
            {
                properties.Uninstall();
            }

            mSystem.Reopen();
            Assert.Equal("Northern substation", mSystem.Find("North").Description);
        }

        [Fact]
        public void CopyPasteAndCutPaste_PutTheElementUnderTheTarget()
        {
            DataSubStation s1 = mSystem.AddSubstation("S1");
            DataSubStation s2 = mSystem.AddSubstation("S2");
            DataSubStation s3 = mSystem.AddSubstation("S3");
            mSystem.Container.Insert(new DataVoltageLevel(-1, "V1", string.Empty, s1), s1);

            mSystem.Select(s1.Elements.OfType<DataVoltageLevel>().Single());
            CommandManager.GetCommand("CopyElement").Execute();
            mSystem.Select(s2);
            ModalDialogs.WithModalAnswer(form => { }, () => CommandManager.GetCommand("PasteElement").Execute());
            Assert.Single(s2.Elements.OfType<DataVoltageLevel>());

            mSystem.Select(s1.Elements.OfType<DataVoltageLevel>().Single());
            CommandManager.GetCommand("CutElement").Execute();
            mSystem.Select(s3);
            ModalDialogs.WithModalAnswer(form => { }, () => CommandManager.GetCommand("PasteElement").Execute());
            Assert.Empty(s1.Elements.OfType<DataVoltageLevel>());

            mSystem.Reopen();
            Assert.Empty(mSystem.Find("S1").Elements);
            Assert.Equal("V1", mSystem.Find("S2/V1").Name);
            Assert.Equal("V1", mSystem.Find("S3/V1").Name);
        }

        [Fact]
        public void Delete_AsksFirst_AndRemovesTheElementWithItsFolder()
        {
            DataSubStation s1 = mSystem.AddSubstation("S1");
            string folder = mSystem.Container.GetFullPath(s1);
            mSystem.Select(s1);

            string question = null;
            ModalDialogs.WithModalAnswer(form =>
            {
                Button yes = form is ProgressDialog ? TestEnvironment.Find<Button>(form, "mButtonYes") : null;
                if (yes == null || !yes.Visible || question != null)
                    return;
                question = TestEnvironment.Find<Label>(form, "mLabel").Text + " " + string.Join(" ", TestEnvironment.Find<DataGridView>(form, "mHistoryDataGridView")
                    .Rows.Cast<DataGridViewRow>().Select(r => Convert.ToString(r.Cells[1].Value)));
                yes.PerformClick();
            }, () => CommandManager.GetCommand("NodeDelete").Execute());

            Assert.Contains(Melrovex.Globalization.LanguageResources.GetString("AreYouSureYouWantToDelete"), question);
            Assert.Empty(mSystem.Storage.Elements.OfType<DataSubStation>());
            Assert.False(Directory.Exists(folder));
            mSystem.Reopen();
            Assert.Empty(mSystem.Storage.Elements.OfType<DataSubStation>());
        }
    }
}
