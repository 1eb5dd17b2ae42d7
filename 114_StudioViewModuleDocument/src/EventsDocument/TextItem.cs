/*
 * Tree item holding fixed text: the parameter and value given to the constructor are returned as
 * they are, and no icon is shown.
 */
using System.Drawing;
using Studio.View.Module.Document.Properties;

namespace Studio.View.Module.Document.EventsDocument
{
    public class TextItem : BaseItem
    {
        private string mProperty;
        private string mValue;

        public TextItem(string property, string value)
        {
            mProperty = property;
            mValue = value;
        }

        protected override string GetParameter()
        {
            return mProperty;
        }

        protected override string  GetValue()
        {
            return mValue;
        }

        protected override Image   OnGetIcon()
        {
            // Returns null instead of the base note image, so text rows are drawn without an icon.
            return null;
        }
    }
}
