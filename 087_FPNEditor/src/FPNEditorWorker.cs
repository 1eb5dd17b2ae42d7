/*
 * Reloads an FPN engine as a background operation. A new cFPNEngine is built from an ICD path, an
 * SCD path and the scl.xsd schema file, then set to an IED by name, and its nodes are mapped using
 * an existing engine. The engine's progress and message events are passed on to ReportProgress and
 * ChangeMessage, and message severity raises Status to a warning or error state. After a run that
 * was not canceled, a closing message is chosen from the final Status. The two derived workers
 * differ in which inputs they take from the base engine, and the caller reads ResultFPNEngine
 * afterwards.
 */
using System;
using System.IO;

using FPNLib;
using CommonsLib;
using CommonsLib.BackgroundOperation;
using System.ComponentModel;

namespace FPN_Editor
{
	internal static class FPNSettingsProperty
	{
		/// <summary>
		/// Each read copies the default settings into SettingsPropertyProxy before returning them,
		/// so the proxy holds them once any code has read this property.
		/// </summary>
		internal static FPN_Editor.Settings Settings
		{
			get
			{
				IEC61850_IED_Configurator.SettingsPropertyProxy.Settings = global::FPN_Editor.Settings.Default;
				return global::FPN_Editor.Settings.Default;
			}
		}
	}
	
	public class FpnChangeIEDWorker : BackgroundOperation
	{

		protected string mPathToScd;
		protected string mIedName;
		protected string mPathToICD;
		/// <summary>
		/// Engine whose nodes are mapped into the new one; the derived constructors also take file
		/// paths or the IED name from it.
		/// </summary>
		protected cFPNEngine mBaseFpnEngine;
		protected string mPathToSchema;

        /// <summary>
        /// Null until OnDoWork constructs the engine. It is assigned before SetVirtIED and mapping
        /// run, so if a later step throws, this still holds the engine built so far.
        /// </summary>
        public cFPNEngine ResultFPNEngine { get; protected set; }

        public FpnChangeIEDWorker(string pathToScd, string iedName, string pathToICD, cFPNEngine baseFpnEngine, string pathToSchema)
		{
			mPathToScd = pathToScd;
			mIedName = iedName;
			mPathToICD = pathToICD;
			mPathToSchema = pathToSchema;
			mBaseFpnEngine = baseFpnEngine;
		}

		protected override void OnDoWork(DoWorkEventArgs e)
		{
			ChangeMessage(string.Format("{0}...", IEC61850_IED_Configurator.My.Resources.OperationStarted));
			try
			{
				// For example, a schema folder "C:\schemas" gives "C:\schemas\scl.xsd".
				string xsdFilePath = System.IO.Path.Combine(mPathToSchema, "scl.xsd");
				if (!Canceled)
				{
					try
					{
						//Call Reload Engine
						ResultFPNEngine = new cFPNEngine(mPathToICD, mPathToScd, xsdFilePath);
						// Subscribing before SetVirtIED lets progress and messages from that call
						// and from the mapping reach the operation.
						ResultFPNEngine.OnRaportProgressChange += OnFpnProgressChanged;
                        ResultFPNEngine.OnRaportMessageChange += OnFpnMessageChanged;
                        string errMsg = string.Empty;
                        // On false, the engine's error text is shown if it has any, followed by a
                        // cannot-set message. Status becomes SuccessWithWarning and progress jumps
                        // to 100, but execution still goes on to MapNodesUsing.
                        if (!ResultFPNEngine.SetVirtIED(mIedName, ref errMsg))
						{
                            if (!string.IsNullOrEmpty(errMsg))
                            {
                                ChangeMessage(string.Format("{0}: {1}", IEC61850_IED_Configurator.My.Resources.Status_Error, errMsg));
                            }
							ChangeMessage(string.Format("{0}: {1}.", IEC61850_IED_Configurator.My.Resources.Status_Error, string.Format(IEC61850_IED_Configurator.My.Resources.CannotSetVirtualIEDTo, mIedName)));
							ChangeMessage(string.Format("{0}.", IEC61850_IED_Configurator.My.Resources.VirtualIEDProcessingCompleted));
							Status = BackgroundOperationStatus.SuccessWithWarning;
                            OnFpnProgressChanged(100);
                        }
						ResultFPNEngine.MapNodesUsing(mBaseFpnEngine);
						// Cancellation is checked only after mapping has finished; returning here
						// skips the completion message.
						if (Canceled)
						{
							return;
						}
                        ChangeMessage(string.Format("{0}.", IEC61850_IED_Configurator.My.Resources.VirtualIEDProcessingCompleted));
					}
					catch (Exception ex)
					{
						// Failures from construction, SetVirtIED or mapping end up here, and
						// progress is forced to 100.
						Status = BackgroundOperationStatus.Error;
						ChangeMessage(string.Format("{0}: {1}.", IEC61850_IED_Configurator.My.Resources.Status_Error, ex.ToString()));
                        OnFpnProgressChanged(100);
                    }
				}
			}
			catch (Exception ex)
			{
				// Catches what the inner block does not cover, such as a failing Path.Combine, and
				// adds an operation-failed line.
				Status = BackgroundOperationStatus.Error;
				ChangeMessage(string.Format("{0}: {1}.", IEC61850_IED_Configurator.My.Resources.Status_Error, ex.ToString()));
				ChangeMessage(string.Format("{0}.", IEC61850_IED_Configurator.My.Resources.OperationFailed));
			}
		}

		public void OnFpnProgressChanged(int percentProgress)
		{
			ReportProgress(percentProgress);
		}

        /// <summary>
        /// An Error message always sets Status to Error. A Warning message moves Status to
        /// SuccessWithWarning unless it is already Error, so an error is never downgraded. Any
        /// other type passes the text on with no prefix.
        /// </summary>
        public void OnFpnMessageChanged(string progressMessage, cFPNEngine.ReportMessageType messageStatus)
        {
            string messageStatusStr = string.Empty;
            if (messageStatus == cFPNEngine.ReportMessageType.Error)
            {
                Status = BackgroundOperationStatus.Error;
                messageStatusStr = $"{IEC61850_IED_Configurator.My.Resources.Status_Error}: ";
            }
            else if (messageStatus == cFPNEngine.ReportMessageType.Warning)
            {
                messageStatusStr = $"{IEC61850_IED_Configurator.My.Resources.Status_Warning}: ";
                if (Status != BackgroundOperationStatus.Error)
                {
                    Status = BackgroundOperationStatus.SuccessWithWarning;
                }
            }

            ChangeMessage(messageStatusStr + progressMessage);
        }

        protected override void OnRunWorkerCompleted(RunWorkerCompletedEventArgs e)
		{
			// Canceled runs, and runs whose Status is Error, get no closing message here; an error
			// run has already written its messages.
			if (!Canceled)
			{
				if (Status == BackgroundOperationStatus.Success)
				{
					ChangeMessage(string.Format("{0}.", IEC61850_IED_Configurator.My.Resources.OperationCompletedSuccessfully));
				}
				else if (Status == BackgroundOperationStatus.SuccessWithWarning)
				{
					ChangeMessage(string.Format("{0}.", IEC61850_IED_Configurator.My.Resources.OperationCompletedWithWarnings));
				}
			}
			base.OnRunWorkerCompleted(e);
		}

		protected override void OnRunWorkerCanceled()
		{
			// Adds nothing to the base cancel handling.
			base.OnRunWorkerCanceled();
		}
	}

	class FpnChangePhysIEDWorker : FpnChangeIEDWorker
	{
		/// <summary>
		/// Keeps the SCD path and IED name from the base engine and takes a new ICD file.
		/// </summary>
		public FpnChangePhysIEDWorker(string pathToICD, cFPNEngine baseFpnEngine, string pathToSchema)
			: base(baseFpnEngine.GetScdFilePath(), baseFpnEngine.GetVirtIEDName(), pathToICD, baseFpnEngine, pathToSchema)
		{ }
	}

	public class FpnChangeVirtIEDWorker : FpnChangeIEDWorker
	{
		/// <summary>
		/// Keeps the ICD path from the base engine and takes a new SCD file and IED name.
		/// </summary>
		public FpnChangeVirtIEDWorker(string pathToScd, string iedName, cFPNEngine baseFpnEngine, string pathToSchema) 
			: base(pathToScd, iedName, baseFpnEngine.GetIcdFilePath(), baseFpnEngine, pathToSchema)
        { }

		/// <summary>
		/// Runs the same steps, messages and status rules as the base OnDoWork.
		/// </summary>
		protected override void OnDoWork(DoWorkEventArgs e)
		{
			ChangeMessage(string.Format("{0}...", IEC61850_IED_Configurator.My.Resources.OperationStarted));
			try
			{
				string xsdFilePath = System.IO.Path.Combine(mPathToSchema, "scl.xsd");
				if (!Canceled)
				{
					try
					{
						//Call Reload Engine
						ResultFPNEngine = new cFPNEngine(mPathToICD, mPathToScd, xsdFilePath);
						ResultFPNEngine.OnRaportProgressChange += OnFpnProgressChanged;
                        ResultFPNEngine.OnRaportMessageChange += OnFpnMessageChanged;
                        string errMsg = string.Empty;
                        if (!ResultFPNEngine.SetVirtIED(mIedName, ref errMsg))
                        {
                            if (!string.IsNullOrEmpty(errMsg))
                            {
                                ChangeMessage(string.Format("{0}: {1}", IEC61850_IED_Configurator.My.Resources.Status_Error, errMsg));
                            }
                            ChangeMessage(string.Format("{0}: {1}.", IEC61850_IED_Configurator.My.Resources.Status_Error, string.Format(IEC61850_IED_Configurator.My.Resources.CannotSetVirtualIEDTo, mIedName)));
							ChangeMessage(string.Format("{0}.", IEC61850_IED_Configurator.My.Resources.VirtualIEDProcessingCompleted));
							Status = BackgroundOperationStatus.SuccessWithWarning;
                            OnFpnProgressChanged(100);
                        }
						ResultFPNEngine.MapNodesUsing(mBaseFpnEngine);
						if (Canceled)
						{
							return;
						}
                        ChangeMessage(string.Format("{0}.", IEC61850_IED_Configurator.My.Resources.VirtualIEDProcessingCompleted));
					}
					catch (Exception ex)
					{
						Status = BackgroundOperationStatus.Error;
						ChangeMessage(string.Format("{0}: {1}.", IEC61850_IED_Configurator.My.Resources.Status_Error, ex.ToString()));
                        OnFpnProgressChanged(100);
                    }
				}
			}
			catch (Exception ex)
			{
				Status = BackgroundOperationStatus.Error;
				ChangeMessage(string.Format("{0}: {1}.", IEC61850_IED_Configurator.My.Resources.Status_Error, ex.ToString()));
				ChangeMessage(string.Format("{0}.", IEC61850_IED_Configurator.My.Resources.OperationFailed));
			}
		}
	}
}
