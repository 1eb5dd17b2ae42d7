using System;
using System.Linq;
using Studio.Data.Facade.FilesManagement;
using Studio.Data.Model;
using Studio.View.Module.IEC103.Documents;
using Xunit;

namespace SystemsModule.Tests
{
    /// <summary>
    /// The files manager's settings file (studio_files.xml, written when the preferences are
    /// saved and read at each start).
    /// </summary>
    public class FilesManagerTests
    {
        /// <summary>
        /// The modules' own editor and install its file type, as the IEC 103 module does.
        /// </summary>
        private static FilesManager StartWithIec103Module(out IFileEditor editor)
        {
            FilesManager manager = new FilesManager();
            editor = new FileInternalEditor<IEC103SettingsDocument>("Studio IEC103 S&R Editor");
            manager.Editors.Add(editor);
            manager.InstallFileType(".x3v", (int)ProtocolTypeEnum.IEC103, "IEC103 Settings File").RelatedEditors.Add(editor);
            return manager;
        }

        [Fact]
        public void SavedPreferences_ReadAtTheNextStart_KeepTheEditorsOfEachFileType()
        {
            string folder = TestEnvironment.NewTempFolder();
            IFileEditor editor;
            FilesManager first = StartWithIec103Module(out editor);
            first.Initialize(folder);
            IFileEditor viewer = first.Editors.Add(Guid.NewGuid().ToString(), "Viewer", "/bin/true", string.Empty);
            first.Types.GetFileType(".x3v", (int)ProtocolTypeEnum.IEC103).RelatedEditors.Add(viewer);
            first.Save();

            FilesManager next = StartWithIec103Module(out editor);
            next.Initialize(folder);

            FileType type = next.Types.GetFileType(".x3v", (int)ProtocolTypeEnum.IEC103);
            Assert.Equal(new[] { "Studio IEC103 S&R Editor", "Viewer" }, type.RelatedEditors.Select(e => e.Name));
            Assert.Same(editor, type.RelatedEditors[0]);
        }
    }
}
