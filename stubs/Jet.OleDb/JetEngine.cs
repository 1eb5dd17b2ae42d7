// Stand-in for JRO.JetEngine (Jet and Replication Objects), the COM class 044 compacts a database with.
using System.Runtime.InteropServices;
using Jet.OleDb;

namespace JRO
{
    [ProgId("JRO.JetEngine")]
    public class JetEngine
    {
        /// <summary>
        /// Writes the source database, compacted, into the new file the destination connection
        /// string names (which must not exist yet).
        /// </summary>
        public void CompactDatabase(string SourceConnection, string Destconnection)
        {
            using (OleDbConnection source = new OleDbConnection(SourceConnection))
            {
                source.Open();
                source.CompactInto(Destconnection);
            }
        }
    }
}
