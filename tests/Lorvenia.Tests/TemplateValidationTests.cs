using System.IO;
using System.Linq;
using Lorvenia.SettingConverter.SettingFiles;
using Xunit;

namespace Lorvenia.Tests
{
    /// <summary>
    /// A conversion template checked against the schema of its version.
    /// </summary>
    public class TemplateValidationTests
    {
        private static bool Validate(string text, out SettingFileManager manager)
        {
            string path = Path.GetTempFileName();
            try
            {
                File.WriteAllText(path, text);
                manager = new SettingFileManager();
                return manager.ValidateConversionTemplate(path);
            }
            finally
            {
                File.Delete(path);
            }
        }

        [Fact]
        public void ValidTemplateMatchesItsSchema()
        {
            Assert.True(Validate(ConverterTests.Template("S20", "P3U30*", "input/A/B/@Value", "1"), out var manager),
                string.Join("\n", manager.Errors.Select(x => x.Message)));
        }

        [Fact]
        public void TemplateBreakingTheSchemaIsRejected()
        {
            string text = ConverterTests.Template("S20", "P3U30*", "input/A/B/@Value", "1").Replace("<type>strict</type>", "<type>sometimes</type>");

            Assert.False(Validate(text, out var manager));
            Assert.NotEmpty(manager.Errors);
        }

        [Fact]
        public void TemplateOfUnknownSchemaVersionIsRejected()
        {
            string text = ConverterTests.Template("S20", "P3U30*", "input/A/B/@Value", "1").Replace("schemaVersion=\"1.5\"", "schemaVersion=\"0.9\"");

            Assert.False(Validate(text, out _));
        }
    }
}
