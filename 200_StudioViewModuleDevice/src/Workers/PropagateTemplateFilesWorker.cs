using System.Collections.Generic;
using System.ComponentModel;
using Melrovex.Globalization;
using Studio.Data.Facade;
using Studio.Data.Facade.TemplatePropagatation;
using Studio.Data.Model.Configuration;

namespace Studio.View.Module.Device.Workers
{
	/// <summary>
	/// Merges the settings tagged as template in a template's default settings files into the
	/// default settings files of the devices bound to it, one pair after another. The merger tells
	/// its messages and asks before saving a modified file through this worker's progress dialog.
	/// </summary>
	public class PropagateTemplateFilesWorker : BackgroundOperation
	{
		private readonly ISettingsTemplateMerger mMerger;
		private readonly List<KeyValuePair<DataFile, DataFile>> mFiles;

		/// <param name="files">Pairs of template file (key) and bound device file (value).</param>
		public PropagateTemplateFilesWorker(ISettingsTemplateMerger merger, List<KeyValuePair<DataFile, DataFile>> files)
		{
			mMerger = merger;
			mFiles = files;
			mMerger.SetMessageDelegate(ChangeMessage);
			mMerger.SetUserChoiceDeleage(WaitForUserChoice);
		}

		protected override void OnDoWork(DoWorkEventArgs e)
		{
			string saveQuestion = LanguageResources.GetString("SaveChanges") + "?";
			int done = 0;
			foreach (KeyValuePair<DataFile, DataFile> pair in mFiles)
			{
				if (CancellationPending)
				{
					e.Cancel = true;
					break;
				}
				ChangeMessage(string.Format("{0} > {1}", pair.Key.Name, pair.Value.GetFirstParentByType<DataDevice>().Name));
				if (!(mMerger.OpenFile(pair.Key) && mMerger.OpenFile(pair.Value)
					&& mMerger.EnsureIsFileSaved(pair.Key, saveQuestion) && mMerger.EnsureIsFileSaved(pair.Value, saveQuestion)
					&& mMerger.Merge(pair.Key, pair.Value, true)))
				{
					Status = BackgroundOperationStatus.Error;
				}
				mMerger.CloseFile(pair.Value);
				ReportProgress(++done * 100 / mFiles.Count);
			}
			foreach (KeyValuePair<DataFile, DataFile> pair in mFiles)
			{
				mMerger.CloseFile(pair.Key);
			}
		}
	}
}
