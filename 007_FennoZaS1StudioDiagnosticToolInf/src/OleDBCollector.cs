/*
 * Enumerates the OLE DB providers known to the system and queues one item per row. Each item is
 * titled with its zero-based row number and lists every column as name=value pairs.
 */
using System.Data.OleDb;

namespace FennoZa.S1.Studio.DiagnosticTool.Information
{
    /// <summary>
    /// Collects the OLE DB providers registered on the system.
    /// </summary>
    public class OleDBCollector : AbstractCollector
    {
        public OleDBCollector() : base("OLE DB Providers")
        {
        }

        protected override void OnCollect()
        {
            System.Type type = Jet.OleDb.ComActivation.GetTypeFromProgID("MSDAENUM");
            OleDbDataReader dataReader = OleDbEnumerator.GetEnumerator(type);
            int fieldCount = dataReader.FieldCount;
            int subItemNumber = 0;

            while (dataReader.Read())
            {
                string concatenatedSubItem = "";
                for (int j = 0; j < fieldCount; j++)
                {
                    // With columns A and B a row reads "A=1; B=2; ", with a separator after the
                    // last pair too.
                    concatenatedSubItem = concatenatedSubItem + dataReader.GetName(j) + "=" + dataReader.GetValue(j) + "; ";
                }

                Report(subItemNumber.ToString(), concatenatedSubItem);
                subItemNumber++;
            }
        }
    }
}
