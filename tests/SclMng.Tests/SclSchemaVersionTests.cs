using System.Linq;
using System.Xml.Linq;
using SclMng.Core;
using Xunit;

namespace SclMng.Tests
{
    public class SclSchemaVersionTests
    {
        [Fact]
        public void GreaterOrEqualAndLessOrEqualCompareTheVersionInTheirOwnDirection()
        {
            SclSchemaVersion ed1 = SclSchemaVersion.SclSchemeVersionEd1;
            SclSchemaVersion ed2 = SclSchemaVersion.Build("2007");

            Assert.True(ed2 >= ed1);
            Assert.False(ed1 >= ed2);
            Assert.True(ed1 <= ed2);
            Assert.False(ed2 <= ed1);
            Assert.True(ed1 >= SclSchemaVersion.Build("2003"));
        }
    }

    public class SclOperationTests
    {
        [Fact]
        public void SiblingsSharingApNameAreTellApartByIedName()
        {
            XElement subNetwork = XElement.Parse(@"<SubNetwork name=""NET1""><ConnectedAP iedName=""IED1"" apName=""AP1"" /><ConnectedAP iedName=""IED2"" apName=""AP1"" /></SubNetwork>");

            Assert.Equal("/SubNetwork/ConnectedAP[iedName=IED2&&apName=AP1]", subNetwork.Elements().Last().GetAbsoluteXPath());
        }
    }
}
