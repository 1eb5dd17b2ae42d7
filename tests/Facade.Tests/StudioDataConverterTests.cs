using System.Data;
using Studio.Data.Converter;
using Xunit;

namespace Facade.Tests
{
    public class StudioDataConverterTests
    {
        [Fact]
        public void CopyRuleReplacesAValueByItsNumberedCondition()
        {
            // as a rule file's <field ... condition1="old" newvalue1="new"/> reads
            DBCopyRule rule = new DBCopyRule("tblSrc", "tblDest");
            rule.AddDBFiled(new DBField("Name", "Name", null, DBTypeEnum.text, new[] { "1_old" }, new[] { "1_new" }));
            DataTable table = new DataTable("tblSrc");
            table.Columns.Add("Name");
            DataRow row = table.Rows.Add("old");

            Assert.Equal("INSERT INTO tblDest ([Name]) VALUES (\"new\")", rule.GetQuery(row));
        }
    }
}
