// Stand-in for System.Data.OleDb.OleDbEnumerator and the OLE DB root enumerator (ProgID MSDAENUM): the
// providers it lists are those this stand-in is, the Jet provider alone.
using System;
using System.Data;
using System.Runtime.InteropServices;

namespace Jet.OleDb
{
    public sealed class OleDbEnumerator
    {
        /// <summary>The rows of the given enumerator's sources rowset.</summary>
        public static OleDbDataReader GetEnumerator(Type type)
        {
            RootEnumerator enumerator = (RootEnumerator)Activator.CreateInstance(type);
            return new OleDbDataReader(enumerator.GetSourcesRowset().CreateDataReader(), null);
        }
    }

    [ProgId("MSDAENUM")]
    public sealed class RootEnumerator
    {
        internal DataTable GetSourcesRowset()
        {
            DataTable sources = new DataTable("Sources");
            sources.Columns.Add("SOURCES_NAME", typeof(string));
            sources.Columns.Add("SOURCES_DESCRIPTION", typeof(string));
            sources.Columns.Add("SOURCES_TYPE", typeof(int));
            sources.Columns.Add("SOURCES_ISPARENT", typeof(bool));
            // DBSOURCETYPE_DATASOURCE_TDP (1): a provider of tabular data.
            sources.Rows.Add(OleDbConnection.JetProvider, "Jet 4.0 OLE DB Provider (SQLite stand-in)", 1, false);
            return sources;
        }
    }
}
