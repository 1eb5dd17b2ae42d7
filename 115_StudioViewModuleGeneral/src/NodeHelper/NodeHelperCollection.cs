/*
 * Stores node helpers keyed by their CompatibleType string, and initializes each helper as it is
 * added or replaced.
 */
using System.Windows.Forms;
using Studio.Logger;
using Studio.Data.Library;
using Studio.MsgBox;
using Studio.Data.Model;
using System.Collections.ObjectModel;

namespace Studio.View.Module.General.NodeHelper
{
    public class NodeHelperCollection : KeyedCollection<string, INodeHelper>
    {
        /// <summary>
        /// The key is taken when the helper is stored, so changing CompatibleType later leaves the
        /// lookup stale.
        /// </summary>
        protected override string GetKeyForItem(INodeHelper item)
        {
            return item.CompatibleType;
        }

        protected override void InsertItem(int index, INodeHelper item)
        {
            // If another helper already has this CompatibleType, the base insert throws and
            // Initialize is skipped.
            base.InsertItem(index, item);
            item.Initialize();
        }

        protected override void SetItem(int index, INodeHelper item)
        {
            base.SetItem(index, item);
            item.Initialize();
        }

        public NodeHelperCollection()
        {
        }
    }
}
