/*
 * Loads a system and wraps it in a SelectableTLVModel for selection views. When built from a
 * StorageProxy, the already loaded structure is used and no file is read; otherwise the
 * LoadSystemWorker base opens or extracts the file first. The model is built with the level, node
 * helpers, selector and Filter, so Filter must be set before the worker runs.
 */
using System.ComponentModel;
using System.Reflection;
using Studio.Data.Facade;
using Studio.Data.Library;
using Studio.Data.Model;
using Studio.Data.Model.Configuration;
using Studio.View.Module.General.NodeHelper;
using Studio.View.Module.General.TLV;
using Studio.View.Module.Systems.TLV;

namespace Studio.View.Module.Systems.Workers
{
	internal class LoadSelectableSystemWorker : LoadSystemWorker
	{
		public SelectableTLVModel.SelectableTLVModelFilter Filter { get; set; }

		private readonly NodeHelperCollection nodeHelpers;
		private SelectableTLVModel model;
		public SelectableTLVModel Model => model;

		private readonly SystemStructureLevelEnum? levelSelection;
		private readonly INodeSelector nodeSelector;

		#region Constructors

		public LoadSelectableSystemWorker(string pathToStorageFile, string pathToDstFolder, SystemStructureLevelEnum? level, NodeHelperCollection helpers, DriverCollection drivers, INodeSelector selector) : base(pathToStorageFile, pathToDstFolder, drivers)
		{
			nodeHelpers = helpers;
			levelSelection = level;
			nodeSelector = selector;
		}

        /// <summary>
        /// Uses the protected parameterless base constructor, so no file path is set; if the proxy
        /// has no data, the base load returns at once and the run fails.
        /// </summary>
        public LoadSelectableSystemWorker(StorageProxy storage, SystemStructureLevelEnum? level, NodeHelperCollection helpers, INodeSelector selector)
        {
            if (storage != null && storage.Data != null)
            {
                StorageElement = storage.Data;
            }
            nodeHelpers = helpers;
            levelSelection = level;
            nodeSelector = selector;
        }
		#endregion Constructors
		protected override void OnDoWork(DoWorkEventArgs e)
		{		
			Succeeded = false;
			if (StorageElement == null)
			{
				base.OnDoWork(e);
				if (Canceled) return;

				Succeeded = false;
				if (StorageElement == null)
				{
					return;
				}
			}

			if (Canceled) return;

			model = new SelectableTLVModel(levelSelection, nodeHelpers, nodeSelector, Filter);
			model.Insert(StorageElement);

			if (Canceled) return;

			Succeeded = true;
		}
	}
}
