using System.ComponentModel;
using Melrovex.Globalization;
using Studio.Data.Facade;
using Studio.Data.Facade.StorageManager;
using Studio.Data.Model;
using Studio.Data.Model.Configuration;
using Studio.View.Module.General.NodeHelper;
using Studio.View.Module.Systems.Managers.Compare;
using Studio.View.Module.Systems.TLV;

namespace Studio.View.Module.Systems.Workers
{
    /// <summary>
    /// Reads the main system and pairs its elements with those of the compared system, giving the
    /// three trees of the synchronization dialog: main system, status and compared system.
    /// </summary>
    public class CompareSystemsWorker : BackgroundOperation
    {
        private readonly StorageManager mMainSystem;
        private readonly IElement mComparedSystem;
        private readonly NodeHelperCollection mHelpers;

        public CompareSystemsWorker(StorageManager mainSystem, IElement comparedSystem, NodeHelperCollection helpers)
        {
            mMainSystem = mainSystem;
            mComparedSystem = comparedSystem;
            mHelpers = helpers;
        }

        public TLVSyncModel MainSystemModel { get; private set; }

        public TLVSyncModel StatusModel { get; private set; }

        public TLVSyncModel ComparedSystemModel { get; private set; }

        protected override void OnDoWork(DoWorkEventArgs e)
        {
            base.OnDoWork(e);
            Succeeded = false;

            ChangeMessage(string.Format("{0}...", LanguageResources.GetString("ComparingSystems")));
            IElement mainSystem = mMainSystem.GetSystemStructure();
            CompareEntry root = new CompareEntry(mainSystem, mComparedSystem, null);
            AddChildren(root);
            if (Canceled) return;

            MainSystemModel = new TLVSyncModel(mHelpers);
            MainSystemModel.Insert(root, SyncTree.MainSystem);
            StatusModel = new TLVSyncModel(mHelpers);
            StatusModel.Insert(root, SyncTree.StatusTree);
            ComparedSystemModel = new TLVSyncModel(mHelpers);
            ComparedSystemModel.Insert(root, SyncTree.ComparedSystem);

            Succeeded = true;
        }

        /// <summary>
        /// Pairs each child of the main element with its match in the compared element (or an
        /// empty element), then adds the compared children that have no match in the main system.
        /// </summary>
        private void AddChildren(CompareEntry entry)
        {
            IElement main = entry.MainElement;
            IElement compared = entry.ComparedElement;

            if (!(main is EmptyElement))
            {
                foreach (IElement child in main.Elements)
                {
                    IElement match = compared is EmptyElement ? new EmptyElement(compared) : CompareUtils.FindMatching(child, compared.Elements);
                    entry.AddChild(new CompareEntry(child, match, entry));
                }
            }

            if (!(compared is EmptyElement))
            {
                foreach (IElement child in compared.Elements)
                {
                    if (main is EmptyElement || !CompareUtils.ContainsMatchingElement(child, main.Elements))
                    {
                        entry.AddChild(new CompareEntry(new EmptyElement(main), child, entry));
                    }
                }
            }

            foreach (CompareEntry child in entry.Children)
            {
                if (Canceled) return;
                AddChildren(child);
            }
        }
    }
}
