/*
 * Base node for a tree of items whose Parameter, Value and Icon properties each call a protected
 * virtual hook, so subclasses change what is shown by overriding only the hooks; the defaults give
 * empty strings and a note image.
 */
using System.Collections.Generic;
using System.Drawing;
using Studio.View.Module.Document.Properties;

namespace Studio.View.Module.Document.EventsDocument
{
    public class BaseItem
    {
        /// <summary>
        /// The list is never replaced, so callers add children through the list that Childrens
        /// returns.
        /// </summary>
        readonly List<BaseItem> mChildrens = new List<BaseItem>();

        public List<BaseItem> Childrens
        {
            get { return mChildrens; }
        }

        public string Parameter
        {
            get { return GetParameter(); }
        }

        public string Value
        {
            get { return GetValue(); }
        }

        protected virtual string GetValue()
        {
            return string.Empty;
        }

        protected virtual string GetParameter()
        {
            return string.Empty;
        }

        public Image Icon
        {
            get { return OnGetIcon(); }
        }

        protected virtual Image OnGetIcon()
        {
            return Resources.NoteHS;
        }
    }
}
