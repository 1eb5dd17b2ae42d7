using System;
using System.IO;
using System.Linq;
using System.Xml.Linq;
using CommonsLib.SclMngWrapper;
using Xunit;

namespace SclMng.Tests
{
    public class SclMngTransformerTests : IDisposable
    {
        private static readonly XNamespace Scl = "http://www.iec.ch/61850/2003/SCL";
        private readonly string folder = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName());

        public void Dispose()
        {
            if (Directory.Exists(folder)) Directory.Delete(folder, true);
        }

        private static string ToolParam(string file)
        {
            return XDocument.Load(file).Root.Element(Scl + "IED").Elements(Scl + "Private")
                .Where(p => (string)p.Attribute("type") == "ZallanexSclMngToolParam").Select(p => p.Value).SingleOrDefault();
        }

        [Fact]
        public void ConvertsAFileToPublicAndBackToInternal()
        {
            string input = SclFiles.Write(folder, "ied1.cid", SclFiles.Ied);

            string publicFile = null;
            Assert.True(SclMngTransformer.ToPublic(input, ref publicFile, "ConfigVersionUpdt:1.0:Value=B"));
            Assert.StartsWith(SclMngTransformer.GetSclMngConverterTempPath(), publicFile);
            Assert.Equal("2.1:1.0:Value=B", ToolParam(publicFile));
            Assert.Equal("1.0B", (string)XDocument.Load(publicFile).Root.Element(Scl + "IED").Attribute("configVersion"));

            string internalFile = null;
            Assert.True(SclMngTransformer.ToInternal(publicFile, ref internalFile));
            Assert.Null(ToolParam(internalFile));
        }

        [Fact]
        public void ToInternalWritesNothingForAFileWithoutRecordedTransformations()
        {
            string input = SclFiles.Write(folder, "ied1.cid", SclFiles.Ied);

            string internalFile = null;
            Assert.False(SclMngTransformer.ToInternal(input, ref internalFile));
            Assert.False(File.Exists(internalFile));
        }

        [Fact]
        public void ToPublicThrowsForAFileTheEngineRefuses()
        {
            string input = SclFiles.Write(folder, "broken.cid", SclFiles.Ied.Replace(@"<IED name=""IED1"" ", "<IED "));

            string publicFile = null;
            Assert.Throws<SclMngTransfromerException>(() => SclMngTransformer.ToPublic(input, ref publicFile, "ConfigVersionUpdt"));
        }
    }
}
