/*
 * Maps a read error code from the settings file worker to a localized message, using the base
 * worker's constructor unchanged. Text comes from LanguageResources by key, and some cases add
 * punctuation or a second line.
 */
using Melrovex.Globalization;
using Studio.Data.Driver.File;
using Studio.View.Module.Document.SettingsDocumentWorkers.Enums;
using System;

namespace Studio.Data.Facade.Workers
{
	public class SettingsDocumentFileWorkerWithMessages : SettingsDocumentFileWorker
	{
		public SettingsDocumentFileWorkerWithMessages(AFileSetting fileSetting, SetProgress setProgressMethod) : base(fileSetting, setProgressMethod)
		{
		}

		/// <summary>
		/// Returns an empty string for None and for any value not listed, so an empty result means
		/// there is no message to show.
		/// </summary>
		protected string StatusToMessage(WorkerReadError readError)
		{
			string text = "";

            switch (readError)
            {
                case WorkerReadError.FileNotExists:
					// Only this case and the data-model case add a trailing period; the other keys
					// are returned exactly as stored.
					text = string.Format("{0}.", LanguageResources.GetString("FileDoesNotExist"));
                    break;
				case WorkerReadError.UnableToFindMatchingDataModel:
					// Joins two sentences with Environment.NewLine, giving
					// "<ErrorInLoadingSettingsFile>." on one line and
					// "<UnableToFindMatchingDataModel>." on the next.
					text = string.Format("{0}.{1}{2}.", LanguageResources.GetString("ErrorInLoadingSettingsFile"), Environment.NewLine, LanguageResources.GetString("UnableToFindMatchingDataModel"));
					break;
                case WorkerReadError.OperationFail:
					text = LanguageResources.GetString("CannotReadFile");
                    break;
                case WorkerReadError.OutOfMemory:
					text = LanguageResources.GetString("OutOfMemory");
                    break;
                case WorkerReadError.OperationAborted:
					text = LanguageResources.GetString("OperationAborted");
                    break;
                case WorkerReadError.None:
					break;
				default:
					break;
            }
			return text;
		}
	}
}
