/*
 * Runs a disturbance-record dialog. It starts a background worker and passes the worker's
 * messages, progress and completion on to the view. StartWork sets the worker's mode and inputs
 * and launches it, and it refuses to start while a run is still busy. When a run completes, the
 * handler branches on the work mode. Upload refreshes the disturbance list. Extract and download
 * store the resulting database elements in the worker's file folder, and extract also refreshes
 * the list. Each branch then shows a localized outcome message. A canceled run only ends the
 * view's operation state.
 */
using System;
using System.Collections.Generic;
using Melrovex.Common;
using Melrovex.Globalization;
using Studio.Data.Driver;
using Studio.Data.Facade;
using Studio.Data.Facade.Workers;
using Studio.Data.Library;
using Studio.Data.Model;
using Studio.Data.Model.Configuration;
using Studio.View.Library;


namespace Studio.View.Module.Document.Disturbances
{
    internal class DialogDisturbancesPresenter : Studio.View.Library.GenericPresenter<IDialogDisturbancesView>
    {
        /// <summary>
        /// Read only to decide whether the four SOF status columns are added to each list row.
        /// </summary>
        private DataDevice mDevice = null;

        // Specific
        private ExtractDRWorker mWorker = null;
        internal ExtractDRWorker Worker
        {
            get { return this.mWorker; }
        }


        /// <summary>
        /// The worker may be null, in which case no events are hooked and StartWork only reports an
        /// operation in progress.
        /// </summary>
        internal DialogDisturbancesPresenter(IDialogDisturbancesView view, DataDevice device, ExtractDRWorker worker)
            : base(view)
        {
            this.mDevice = device;

            // Hooking the message, progress and completion events here lets the view follow every
            // run started by StartWork.
            this.ChangeWorker(worker);
        }


        // Specific
        private void ChangeWorker(ExtractDRWorker worker)
        {
            this.mWorker = worker;

            if (this.mWorker != null)
            {
                this.mWorker.OnWorked += new System.ComponentModel.RunWorkerCompletedEventHandler(OnRunWorkerCompleted);
                this.mWorker.OnProgressChanged += new System.ComponentModel.ProgressChangedEventHandler(OnWorkerProgressChanged);
                this.mWorker.MessageChanged += new EventHandler<BackgroundMessageEventArgs>(OnWorkerMessageChanged);
            }
        }

        private void OnWorkerMessageChanged(System.Object sender, BackgroundMessageEventArgs e)
        {
            this.ViewInstance.ShowMessage(e.Content, false, true);
        }

        private void OnWorkerProgressChanged(System.Object sender, System.ComponentModel.ProgressChangedEventArgs e)
        {
            this.ViewInstance.ReportProgress(e.ProgressPercentage);
        }
        

        private void OnRunWorkerCompleted(System.Object sender, System.ComponentModel.RunWorkerCompletedEventArgs e)
        {
            // The operation ends before any other check, so the view leaves its busy state whether
            // the run was canceled, failed or succeeded.
            this.ViewInstance.EndOperation();

            // A canceled run shows no message and leaves the list as it is.
            if (this.mWorker.Canceled == true)
            {
                return;
            }

            bool success = this.mWorker.Succeeded;
            // Only these three modes produce a message; any other mode just ends the operation.
            switch (this.mWorker.WorkMode)
            {
                case DRWorkModeEnum.UploadDisturbances:
                    {
                        if (success == true)
                        {
                            this.OnUpdateView();
                            this.ViewInstance.ShowMessage(LanguageResources.GetString("OperationSuccess"), false, true);
                        }
                        else
                        {
                            this.ViewInstance.ShowMessage(LanguageResources.GetString("CannotUploadDataFromDevice"), true, true);
                        }

                        break;
                    }
                case DRWorkModeEnum.ExtractDisturbances:
                    {
                        if (success == true)
                        {
                            // Store the extracted elements in the file folder.
                            if ((this.mWorker.Succeeded == true) && (this.mWorker.ResultElements != null))
                            {
                                foreach (IElement elem in this.mWorker.ResultElements)
                                {
                                    IDatabaseElement data_elem = elem as IDatabaseElement;
                                    if (data_elem != null)
                                    {
                                        this.DataFacade.MainContainer.Insert(data_elem, this.mWorker.FileFolderProxy.Data);
                                    }
                                }
                            }

                            this.OnUpdateView();
                            // Extracted separates a record that was both saved and extracted from
                            // one that was saved only; the second case is shown as a warning.
                            if (this.mWorker.Extracted == true)
                            {
                                this.ViewInstance.ShowMessage(LanguageResources.GetString("DisturbanceRecordFileExtractedAndWritten"), false, true);
                            }
                            else
                            {
                                this.ViewInstance.ShowMessage(LanguageResources.GetString("DisturbanceRecordFileSaveButNotExtracted"), true, true);
                            }
                        }
                        else
                        {
                            this.ViewInstance.ShowMessage(LanguageResources.GetString("DisturbanceRecordCouldNotBeWritten"), true, true);
                        }

                        break;
                    }
                case DRWorkModeEnum.DownloadEventFile:
                    {
                        if (success == true)
                        {
                            // Store the downloaded elements in the file folder.
                            if ((this.mWorker.Succeeded == true) && (this.mWorker.ResultElements != null))
                            {
                                foreach (IElement elem in this.mWorker.ResultElements)
                                {
                                    IDatabaseElement data_elem = elem as IDatabaseElement;
                                    if (data_elem != null)
                                    {
                                        this.DataFacade.MainContainer.Insert(data_elem, this.mWorker.FileFolderProxy.Data);
                                    }
                                }
                            }

                            this.ViewInstance.ShowMessage(LanguageResources.GetString("DisturbanceRecordFileDownloadedAndWritten"), false, true);
                        }
                        else
                        {
                            this.ViewInstance.ShowMessage(LanguageResources.GetString("DisturbanceRecordCouldNotBeWritten"), true, true);
                        }

                        break;
                    }
            }
        }


        /// <summary>
        /// Builds one row per disturbance in the worker's DRCollection: ID, title, then the SOF
        /// columns on Sepam devices. Tag keeps the disturbance so the view can map a row back to
        /// it.
        /// </summary>
        private void OnUpdateView()
        {
            List<System.Windows.Forms.ListViewItem> lvi_collection = new List<System.Windows.Forms.ListViewItem>();
            foreach (IDisturbance dr in this.mWorker.DRCollection)
            {
                System.Windows.Forms.ListViewItem listViewItem = new System.Windows.Forms.ListViewItem(dr.ID.ToString());
                // Cuts the title just before "GMT" and writes it back to the disturbance itself,
                // e.g. "Trip 10:02 GMT+1" becomes "Trip 10:02 " with its trailing space kept.
                dr.Title = (dr.Title.Contains("GMT") == false) ? dr.Title : (dr.Title = dr.Title.Substring(0, dr.Title.IndexOf("GMT")));
                listViewItem.SubItems.Add(dr.Title);
                this.FillSubItemsWithSOF(listViewItem, dr);
                listViewItem.Tag = dr;

                lvi_collection.Add(listViewItem);

                // Status is logged in binary, left-padded to four digits, e.g. Status 5 is written
                // as 0b0101.
                System.Diagnostics.Trace.WriteLine(String.Format("DR id: '{0}', title: '{1}', SOF: '0b{2}'.", dr.ID.ToString(), dr.Title, Convert.ToString(dr.Status, 2).PadLeft(4, '0')));
            }

            this.ViewInstance.UpdateView(lvi_collection);
        }

        private void FillSubItemsWithSOF(System.Windows.Forms.ListViewItem lvi, IDisturbance dr)
        {
            // Rows for other device types keep only the ID and title columns.
            if (this.mDevice.DeviceType != (int)DeviceTypeEnum.Sepam)
            {
                return;
            }

            // After the ID and title the row has two subitems, so index is 2 and the four new
            // columns sit at 2 to 5.
            int index = lvi.SubItems.Count;
            lvi.SubItems.Add("");
            lvi.SubItems.Add("");
            lvi.SubItems.Add("");
            lvi.SubItems.Add("");
            // Each of the four columns is driven by one Status bit (1, 2, 4, 8). For example,
            // Status 5 sets bits 1 and 4, so the first and third columns get "X".
            if ((dr.Status & 1) == 1)
            {
                lvi.SubItems[index].Text = "X";
            }

            if ((dr.Status & 2) == 2)
            {
                lvi.SubItems[index + 1].Text = "X";
            }

            if ((dr.Status & 4) == 4)
            {
                lvi.SubItems[index + 2].Text = "X";
            }

            if ((dr.Status & 8) != 8)
            {
                lvi.SubItems[index + 3].Text = "X";
            }
        }


        internal void StartWork(DRWorkModeEnum mode)
        {
            // Modes that need no context run with a null context and empty format text.
            this.StartWork(mode, null, String.Empty);
        }

        internal void StartWork(DRWorkModeEnum mode, System.Object context, string formatAsText)
        {
            // A missing worker is reported the same way as a busy one, so only one run at a time
            // can be started from this presenter.
            if ((this.mWorker == null) || (this.mWorker.IsBusy == true))
            {
                this.ViewInstance.ShowMessage(LanguageResources.GetString("OperationInProgress") + "...", false);
                return;
            }

            this.ViewInstance.StartOperation();

            // Call the worker
            this.mWorker.FormatAsText = formatAsText;
            this.mWorker.WorkMode = mode;
            this.mWorker.ContextObject = context;
            // Runs started from this dialog always have the predefined-comment prompt turned off.
            this.mWorker.AskForPredefinedComment = false;
            this.mWorker.RunWorkerAsync();
        }

        internal void CancelWork()
        {
            // With no worker, or an idle one, this does nothing.
            if ((this.mWorker != null) && (this.mWorker.IsBusy == true))
            {
                this.mWorker.Cancel();
            }
        }
    }
}
