using System;
using System.Collections;
using System.Collections.Generic;
using Melrovex.Common;
using Melrovex.TLV.Tree;
using Studio.Data.Driver.Courier;
using Studio.View.Module.Document;
using Studio.View.Module.Document.EventsDocument;

namespace Studio.View.Module.Courier.Documents.Events
{
    /// <summary>
    /// Tree of the Courier events document: one node per event (time stamp and header text), its
    /// detail lines below it. Each event type becomes a filter of the view.
    /// </summary>
    internal class CourierEventTLVModel : TLVModel
    {
        private readonly List<BaseItem> mList = new List<BaseItem>();

        public CourierEventTLVModel(DocumentEventsPresenter presenter)
            : base(presenter)
        {
        }

        private IEnumerable GetEvents()
        {
            mList.Clear();

            foreach (ACourierEvent ev in Data.EventsCollection)
            {
                if (!string.IsNullOrEmpty(ev.Type) && Filters[ev.Type] == null)
                {
                    Filters.Add(new CourierEventsFilter(ev.Type));
                }

                if (IsApplicable(ev))
                {
                    CourierEventItem item = new CourierEventItem(ev);
                    AddDetails(ev, item);
                    mList.Add(item);
                }
            }

            return mList;
        }

        /// <summary>
        /// Each non-empty line of the details becomes a child: the text before the first ':' is
        /// the parameter, the rest the value.
        /// </summary>
        private static void AddDetails(ACourierEvent ev, CourierEventItem item)
        {
            if (string.IsNullOrEmpty(ev.Details))
            {
                return;
            }

            foreach (string line in ev.Details.Split(new[] { "\r\n", "\n" }, StringSplitOptions.RemoveEmptyEntries))
            {
                int pos = line.IndexOf(':');
                if (pos >= 0)
                {
                    item.Childrens.Add(new TextItem(line.Substring(0, pos).Trim(), line.Substring(pos + 1).Trim()));
                }
                else if (line.Trim().Length > 0)
                {
                    item.Childrens.Add(new TextItem(line.Trim(), string.Empty));
                }
            }
        }

        private bool IsApplicable(ACourierEvent ev)
        {
            if (Filters.Count <= 0)
            {
                return true;
            }

            foreach (IFilter filter in Filters)
            {
                if (filter.IsApplicable(ev))
                {
                    return true;
                }
            }

            return false;
        }

        protected override IEnumerable OnGetChildren(TreePath treePath)
        {
            if (treePath.FirstNode == null && Data != null)
            {
                return GetEvents();
            }

            BaseItem item = treePath.LastNode as BaseItem;
            return item != null ? item.Childrens : null;
        }

        protected override bool OnIsLeaf(TreePath treePath)
        {
            BaseItem item = treePath.LastNode as BaseItem;
            return item != null && item.Childrens.Count == 0;
        }
    }

    /// <summary>
    /// Shows the events of one type; whether it starts enabled is read from the stored filters.
    /// </summary>
    internal class CourierEventsFilter : ConfigurableFilter<ACourierEvent>
    {
        public CourierEventsFilter(string type)
        {
            Name = type;
            Enabled = Studio.Settings.Tools.ReadEventFilter(type);
        }

        public override bool IsApplicable(ACourierEvent element)
        {
            return Enabled && element != null && element.Type == Name;
        }
    }
}
