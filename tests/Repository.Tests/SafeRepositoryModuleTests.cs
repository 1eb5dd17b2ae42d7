using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Threading.Tasks;
using System.Windows.Forms;
using Framework.SR.Services.WebAPI.SafeRepositoryConfiguration;
using GeneralModule.Tests;
using Melrovex.Globalization;
using RestSharp;
using SafeRepository.Server;
using SR.Client.Contracts.Utils;
using SR.ClientAPI.Services;
using Studio.Data.Facade.FilesManagement;
using Studio.Data.Facade.SafeRepository;
using Studio.Data.Library;
using Studio.Data.Model;
using Studio.Data.Model.Configuration;
using Studio.Infrastructure;
using Studio.View.Controls.Dialog;
using Studio.View.Module.SafeRepository;
using Xunit;

namespace Repository.Tests
{
    /// <summary>
    /// The safe repository commands as the program runs them, against the repository stand-in on
    /// 127.0.0.1:52818 (App.config): log in, send a device's files, browse them and add one back.
    /// </summary>
    public class SafeRepositoryModuleTests
    {
        private const int Port = 52818;

        private static readonly SafeRepositoryModule Module = new SafeRepositoryModule();

        static SafeRepositoryModuleTests()
        {
            TestEnvironment.Init();
            ServicesManager.RegisterService(typeof(IFilesManager), new FilesManager());
            Assert.True(Module.Install());
        }

        [Fact]
        public void Login_RefusesAWrongPasswordWithTheProgramsMessage_ThenLogsIn()
        {
            List<string> messages = new List<string>();
            bool wrongGiven = false;
            using (new RepositoryServer(Port, "jdoe", "secret"))
            {
                Run("SafeRepositoryLogin", form =>
                {
                    SafeRepositoryInputDialog login = form as SafeRepositoryInputDialog;
                    if (login != null)
                    {
                        login.Controls.Find("mFirstBox", true)[0].Text = "jdoe";
                        login.Controls.Find("mSecondBox", true)[0].Text = wrongGiven ? "secret" : "wrong";
                        wrongGiven = true;
                        ((Button)login.AcceptButton).PerformClick();
                    }
                    else
                    {
                        messages.Add(Texts(form));
                        form.Close();
                    }
                });

                Assert.Equal(2, messages.Count);
                Assert.Contains(LanguageResources.GetString("ThePasswordOrUsernameYouHaveEnteredIsNotValid"), messages[0]);
                Assert.Contains("jdoe", messages[1]);
                Assert.True(SafeRepositoryManager.Instance.CheckLogin());
                Assert.Equal("jdoe", SafeRepositoryManager.Instance.UserLogin);
            }
        }

        [Fact]
        public void Send_PutsTheCheckedFilesOfTheDeviceIntoItsRepositoryTaggedByFolder()
        {
            Relay relay = new Relay();
            using (new RepositoryServer(Port, "jdoe", "secret"))
            {
                Run("SafeRepositorySend", relay.Answer);

                Assert.Contains(LanguageResources.GetString("OperationSuccess"), relay.Messages.Single());
                Assert.Equal("P145", relay.Device.SafeRepositoryReference);
                Assert.Equal(new[] { "north.evt", "north.set" }, relay.Listed);
                var sent = SafeRepositoryManager.Instance.GetSafeRepositoryFilesList("P145", "S0001").OrderBy(f => f.Name).ToList();
                Assert.Equal(new[] { "north.evt", "north.set" }, sent.Select(f => f.Name));
                Assert.Equal(new[] { "ES_EVE" }, sent[0].Tags);
                Assert.Equal(new[] { "ES_SET" }, sent[1].Tags);
            }
        }

        [Fact]
        public void Browse_ListsTheFilesWithTheirTags_AndAddsTheCheckedOneToTheFolderOfItsTag()
        {
            Relay relay = new Relay { Check = "south.set" };
            using (new RepositoryServer(Port, "jdoe", "secret"))
            {
                relay.Upload("south.set", "ES_SET");
                relay.Upload("south.evt", "ES_EVE");
                Run("SafeRepositoryBrowse", relay.Answer);

                Assert.Empty(relay.Messages);
                Assert.Equal(new[] { "south.evt ES_EVE", "south.set ES_SET" }, relay.ListedWithTags);
                Assert.Equal("south.set content", File.ReadAllText(Path.Combine(FileUtilities.GetFullPath(relay.Settings), "south.set")));
                Assert.False(File.Exists(Path.Combine(FileUtilities.GetFullPath(relay.Events), "south.evt")));
                Assert.Contains(TestEnvironment.Container.Inserted, pair => pair.Key.Name == "south.set" && pair.Value == relay.Settings);
            }
        }

        [Fact]
        public void Add_ListsTheFilesOfTheSelectedFolderType_AndAddsTheCheckedOne()
        {
            Relay relay = new Relay { Check = "west.evt" };
            using (new RepositoryServer(Port, "jdoe", "secret"))
            {
                relay.Upload("west.set", "ES_SET");
                relay.Upload("west.evt", "ES_EVE");
                TestEnvironment.Facade.SelectedElement = TestEnvironment.Facade.Proxies[relay.Events];
                Run("SafeRepositoryAdd", relay.Answer);

                Assert.Empty(relay.Messages);
                Assert.Equal(new[] { "west.evt" }, relay.Listed);
                Assert.Equal("west.evt content", File.ReadAllText(Path.Combine(FileUtilities.GetFullPath(relay.Events), "west.evt")));
            }
        }

        [Fact]
        public void CommunityCreate_SendsTheWholeNameOfTheCommunity()
        {
            // The client is made as the program makes it, on the address the configuration names.
            string url = SafeRepositoryConfiguration.Configuration.SafeRepositoryWebApiUrl;
            string received = null;
            using (HttpListener listener = new HttpListener())
            {
                listener.Prefixes.Add("http://127.0.0.1:" + Port + "/");
                listener.Start();
                Task answered = listener.GetContextAsync().ContinueWith(t =>
                {
                    received = t.Result.Request.QueryString["name"];
                    t.Result.Response.Close();
                });
                new CommunityClient(new SafeRepositoryRestClient(url, () => new Parameter[0], null)).Create("R&D #2 + tests");
                Assert.True(answered.Wait(5000));
            }

            Assert.Equal("R&D #2 + tests", received);
        }

        /// <summary>
        /// A device with a settings and an events folder holding one file each, selected; it answers
        /// the dialogs of the commands: the login, its repository reference, the file list.
        /// </summary>
        private class Relay
        {
            public readonly DataDevice Device;
            public readonly DataFileFolder Settings, Events;
            public string Check;
            public string[] Listed, ListedWithTags;
            public readonly List<string> Messages = new List<string>();

            public Relay()
            {
                string root = Path.Combine(Path.GetTempPath(), "RepositoryTests-" + Guid.NewGuid().ToString("N"));
                DataStorage storage = new DataStorage("System", string.Empty, Path.Combine(root, "System.s1s"), null);
                DataSubStation substation = Add(storage, new DataSubStation(-1, "S1", string.Empty, storage));
                DataVoltageLevel level = Add(substation, new DataVoltageLevel(-1, "V1", string.Empty, substation));
                DataBay bay = Add(level, new DataBay(-1, "B1", string.Empty, level));
                Device = Add(bay, new DataDevice(bay) { Name = "North", ModelId = "P145" });
                DataDevicePort port = Add(Device, new DataDevicePort(-1, 3, true, Device));
                Settings = AddFolder(port, FileFolderEnum.Settings, "north.set");
                Events = AddFolder(port, FileFolderEnum.Events, "north.evt");
                TestEnvironment.Facade.Proxies.Clear();
                TestEnvironment.Facade.Proxies.Add(new SettingsFolderProxy(Settings));
                TestEnvironment.Facade.Proxies.Add(new EventsFolderProxy(Events));
                TestEnvironment.Facade.SelectedElement = new GenericElementProxy<DataDevice>(Device);
            }

            public void Upload(string name, string tag)
            {
                string path = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"), name);
                Directory.CreateDirectory(Path.GetDirectoryName(path));
                File.WriteAllText(path, name + " content");
                Device.SafeRepositoryReference = "P145";
                Device.SafeRepositorySerialNumber = "S0001";
                if (!SafeRepositoryManager.Instance.CheckLogin())
                    SafeRepositoryManager.Instance.Login("jdoe", "secret");
                SafeRepositoryManager.Instance.SendFileToSafeRepository("P145", "S0001", new SafeRepositoryUploadFile(null, name, path, new[] { tag }, null, false));
            }

            public void Answer(Form form)
            {
                if (form is SafeRepositoryInputDialog input)
                {
                    bool login = input.Text == LanguageResources.GetString("SafeRepositoryLogin");
                    input.Controls.Find("mFirstBox", true)[0].Text = login ? "jdoe" : "P145";
                    input.Controls.Find("mSecondBox", true)[0].Text = login ? "secret" : "S0001";
                    ((Button)input.AcceptButton).PerformClick();
                }
                else if (form is SafeRepositoryFilesDialog files)
                {
                    List<ListViewItem> rows = ((ListView)files.Controls.Find("mFilesList", true)[0]).Items.Cast<ListViewItem>().OrderBy(r => r.Text).ToList();
                    Listed = rows.Select(r => r.Text).ToArray();
                    ListedWithTags = rows.Select(r => r.Text + " " + r.SubItems[1].Text).ToArray();
                    rows.ForEach(r => r.Checked = Check == null || r.Text == Check);
                    ((Button)files.AcceptButton).PerformClick();
                }
                else if (!(form is ProgressDialog))
                {
                    Messages.Add(Texts(form));
                    form.Close();
                }
            }

            private static T Add<T>(IElement parent, T child) where T : IElement
            {
                parent.Elements.Add(child);
                return child;
            }

            private static DataFileFolder AddFolder(DataDevicePort port, FileFolderEnum type, string fileName)
            {
                DataFileFolder folder = Add(port, new DataFileFolder(-1, (int)type, type.ToString(), type.ToString(), string.Empty, "*" + Path.GetExtension(fileName), port));
                Add(folder, new DataFile(fileName, folder));
                Directory.CreateDirectory(FileUtilities.GetFullPath(folder));
                File.WriteAllText(Path.Combine(FileUtilities.GetFullPath(folder), fileName), fileName + " content");
                return folder;
            }
        }

        /// <summary>
        /// Runs the command while a timer on this (UI) thread hands each modal dialog it shows to
        /// answer, once per showing; a dialog left open five seconds is closed.
        /// </summary>
        private static void Run(string command, Action<Form> answer)
        {
            Form answered = null;
            int ticks = 0;
            using (Timer timer = new Timer { Interval = 100 })
            {
                timer.Tick += (s, e) =>
                {
                    Form form = Application.OpenForms.Cast<Form>().LastOrDefault(f => f.Modal && f.Visible);
                    if (form == null || form != answered)
                    {
                        ticks = 0;
                        answered = form;
                        if (form != null)
                            form.BeginInvoke((Action)(() => answer(form)));
                    }
                    else if (++ticks == 50)
                        form.Close();
                };
                timer.Start();
                CommandManager.GetCommand(command).Execute();
            }
        }

        private static string Texts(Control control)
        {
            return string.Join(" ", control.Controls.Cast<Control>().Select(c => (c is Label ? c.Text + " " : string.Empty) + Texts(c)));
        }
    }
}
