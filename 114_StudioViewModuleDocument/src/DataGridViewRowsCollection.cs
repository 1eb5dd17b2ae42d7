/*
 * Keeps grid rows keyed by their Tag: a setting maps to a zero-padded column.row key, any other
 * object to its ToString text, and a missing Tag to the empty string.
 */
using System.Collections.ObjectModel;
using System.Windows.Forms;
using Studio.Data.Driver;

namespace Studio.View.Module.Document
{
    internal class DataGridViewRowsCollection : KeyedCollection<string, DataGridViewRow>
    {
        public static string GenerateKey(object item)
        {
            if (item == null)
                return string.Empty;

            ISetting setting = item as ISetting;
            if (setting != null)
                return string.Format("{0:d3}.{1:d3}", setting.Column, setting.Row);

            return item.ToString();
        }

        #region KeyedCollection Override
        protected override string GetKeyForItem(DataGridViewRow item)
        {
            if (item.Tag != null)
                return GenerateKey(item.Tag);
            else
                return string.Empty;
        }
        #endregion
    }
}
