/*
 * Runs long FPN and SCL tasks as background operations. One worker applies an FPN project template
 * to each selected virtual IED, saving a project and optionally a CID file for each. Others read
 * identical virtual IED lists, transform SCL files, validate an SCL file against data type
 * templates and schema, and load a view's tree. Workers report through the base class's
 * ChangeMessage and ReportProgress and record the outcome in Status. Engine callbacks are wired to
 * handler methods that turn engine message types into status levels, and two workers add a closing
 * summary from Status when they complete.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics;
using System.IO;
using System.Windows.Forms;

using FPN_Editor.Properties;

using IEC61850_IED_Configurator;

using CommonsLib.BackgroundOperation;
using CommonsLib.SclMngWrapper;

using FPNLib;
using System.Threading;

namespace FPN_Editor
{
	#region FPN workers
	/// <summary>To execute apply template operation in seperate thread.</summary>
	public class FpnTemplateWorker : BackgroundOperation
	{
		/// <summary>
		/// Length of this array is the divisor that turns per-IED engine progress into overall
		/// progress.
		/// </summary>
		string[] mIedNames;
		string mOutputDirectory;
		bool mGenerateCid;

		string mIcdPath;
		string mScdPath;

		string mFPNProject;
		string mPathToSchema;

		/// <summary>
		/// Grows by 100 each time an IED reports completion, so it holds the finished IEDs' share
		/// of progress before dividing.
		/// </summary>
		int mLastReportedProgress;

		/// <summary>
		/// These flags are set just before a file write and cleared after it, so the catch blocks
		/// can tell whether the project or the CID save failed; mAttemptToSavePath holds the file
		/// being written.
		/// </summary>
		bool mAttemptToSaveFPNProject;
		bool mAttemptToSaveCIDFile;
		string mAttemptToSavePath = string.Empty;

		public FpnTemplateWorker(string scdPath,
		                         string[] iedNames,
								 string outputDirectory,
								 bool generateCID,
								 string icdPath,
								 string fpnProjectPath,
								 string pathToSchema) : base()
		{
			// The array is cloned so later changes to the caller's array do not alter the loop or
			// the progress divisor; a null array throws here.
			this.mIedNames = (string[])iedNames.Clone();
			this.mOutputDirectory = outputDirectory;
			this.mGenerateCid = generateCID;

			this.mIcdPath = icdPath;
			this.mScdPath = scdPath;
			this.mFPNProject = fpnProjectPath;
			this.mPathToSchema = pathToSchema;

		}

		// On do work.
		protected override void OnDoWork(DoWorkEventArgs e)
		{

			ChangeMessage( string.Format("{0}...", My.Resources.OperationStarted));


			// Set once an IED gets through its processing without an exception, even when no CID
			// was generated; if no IED gets there, Status becomes Error after the loop.
			bool atleastOneCIDGenerationSuccess = false;
			try
			{
				//Common
				string outputFPNDirectoryPath = mFPNProject;
				string outputFilesDirectoryPath = mOutputDirectory;

				string ICDPath = string.Empty;
				string SCDPath = string.Empty;
				string pathToScl = Path.Combine(this.mPathToSchema, "scl.xsd");


				// Engine over the template project; each IED's engine copies its node mapping from
				// it, and its output XML supplies the template version.
				cFPNEngine FPN = new cFPNEngine(outputFPNDirectoryPath, pathToScl);

				ICDPath = this.mIcdPath;
				SCDPath = this.mScdPath;

				string[] iedNames = mIedNames;

				ChangeMessage( string.Format("{0}: {1}", My.Resources.PathOfFPNProjectUsedAsATemplate, outputFPNDirectoryPath));


				ChangeMessage( string.Format("{0}: {1}", My.Resources.VirtualIEDsSelectedForApplyTemplateOperation, string.Join(", ", iedNames)));


				ChangeMessage( string.Format("{0}: {1}", My.Resources.PhysicalIEDSelectedForApplyTemplateOperation, Path.GetFileName(ICDPath)));

				foreach( string iedName in iedNames)
				{
					if( !Canceled)
					{
						try
						{

							ChangeMessage( string.Format("{0}...", string.Format(My.Resources.ProcessingVirtualIED, iedName)));

							// Setting the virtual IED templates.
							cFPNEngine FPN_Template = new cFPNEngine(ICDPath, SCDPath, pathToScl);
							// Each IED gets its own engine, so these handlers are subscribed per
							// iteration and route that engine's progress and messages into this
							// worker.
							FPN_Template.OnRaportProgressChange += OnFpnProgressChanged;
							FPN_Template.OnRaportMessageChange += OnFpnMessageChanged;

							string errorOut = string.Empty;
							// A failed virtual IED setup skips only this IED with a warning, and
							// reporting 100 still advances the overall bar by one IED's share.
							if( !FPN_Template.SetVirtIED( iedName, ref errorOut ) )
							{
								if( !string.IsNullOrEmpty(errorOut))
								{
									ChangeMessage( string.Format("{0}: {1}", My.Resources.Status_Error, errorOut));
								}

								ChangeMessage( string.Format("{0}: {1}.", My.Resources.Status_Error, string.Format( My.Resources.CannotSetVirtualIEDTo, iedName)));
								ChangeMessage( string.Format("{0}: {1}.", My.Resources.Status_Error, My.Resources.FPNProjectWillNotBeSaved));

								ChangeMessage( string.Format("{0}.", My.Resources.VirtualIEDProcessingCompleted));

								Status = BackgroundOperationStatus.SuccessWithWarning;

								OnFpnProgressChanged( 100);

								continue; // continue for loop
							}

							// Applies the template engine's node mapping to this IED's engine
							// before anything is saved.
							FPN_Template.MapNodesUsing( FPN);


							///<-- CANCEL operation
							if( Canceled)
								return;


							// Zero means the base name is free and no numeric suffix is added.
							int fileNameCounter = 0;
							string savingFileFullPath = string.Empty;
							if( mGenerateCid )
							{

								// One counter is shared by the project and the CID file, so both
								// get the same suffix and stay paired: if "A_x.fpn" or "A_x.cid"
								// exists, both become "A_x_1.*". The names here and the paths
								// built below both use the physical device file's name.
								fileNameCounter = GetFullFileNameCounter(  outputFilesDirectoryPath, iedName, Path.GetFileNameWithoutExtension(ICDPath));
								if( fileNameCounter == 0)
								{
									savingFileFullPath = Path.Combine(outputFilesDirectoryPath, iedName + "_" + Path.GetFileNameWithoutExtension(ICDPath) + "." + "fpn");
								}
								else
								{
									savingFileFullPath = Path.Combine(outputFilesDirectoryPath, iedName + "_" + Path.GetFileNameWithoutExtension(ICDPath) + "_" + fileNameCounter + "." + "fpn");
								}

							}
							else
							{
								// Without CID output, the name uses the template project's file
								// name and the suffix search checks only .fpn files, e.g. IED
								// "IED1" and template "Tmpl" give "IED1_Tmpl.fpn", or
								// "IED1_Tmpl_1.fpn" if that exists.
								savingFileFullPath = GetFullFileName(outputFilesDirectoryPath, iedName, Path.GetFileNameWithoutExtension(outputFPNDirectoryPath), "fpn");
							}


							ChangeMessage( string.Format("{0} '{1}'...", My.Resources.SavingFPNProject, savingFileFullPath));

							// Marks the project write so an access or other exception during
							// SaveProject is reported as a failed project save.
							mAttemptToSaveFPNProject = true;
							mAttemptToSavePath = savingFileFullPath;

                            // The version comes from the template's output; when it is empty the
                            // configured default is used, and the same value is passed to
                            // ExportToCID below.
                            string schemaVer = FPN.GetFPNTemplateVersionFromOutputXml();
                            if (string.IsNullOrEmpty(schemaVer))
							{
                                schemaVer = FPNSettingsProperty.Settings.DefaultMappedSCLVersion;
							}
                            FPN_Template.UpdateMappedSCLVersion(schemaVer);

                            FPN_Template.SaveProject(savingFileFullPath);

							mAttemptToSaveFPNProject = false;

							ChangeMessage( string.Format("{0}.", My.Resources.FPNProjectSaved));

							if( mGenerateCid)
							{
								// A CID is produced only when the required nodes are mapped;
								// otherwise a warning is logged without lowering an existing Error
								// status.
								if( FPN_Template.AreRequiredNodesMapped())
								{
									// Generate CID.
									string cidDestinationPath = string.Empty;
									if( fileNameCounter == 0)
									{
										cidDestinationPath = Path.Combine(outputFilesDirectoryPath, iedName + "_" + Path.GetFileNameWithoutExtension(ICDPath) + "." + "cid");
									}
									else
									{
										cidDestinationPath = Path.Combine(outputFilesDirectoryPath, iedName + "_" + Path.GetFileNameWithoutExtension(ICDPath) + "_" + fileNameCounter + "." + "cid");
									}

									ChangeMessage( string.Format("{0}...", My.Resources.SavingCIDfile));
									ChangeMessage( string.Format("{0}: {1}", My.Resources.CIDFileDestinationPath, cidDestinationPath));

									// A missing schema file ends the whole operation with Error by
									// returning from OnDoWork, so later IEDs are not processed;
									// this IED's project is already saved.
									if(!File.Exists(pathToScl))
									{
										Status = BackgroundOperationStatus.Error;

										ChangeMessage( string.Format("{0}.", My.Resources.UnableToFindSchemaFiles));

										ChangeMessage( string.Format("{0}.", My.Resources.CIDFileGenerationFailed));
										ChangeMessage( string.Format("{0}.", My.Resources.OperationFailed));

										return;
									}

									mAttemptToSaveCIDFile = true;
									mAttemptToSavePath = cidDestinationPath;

									FPN_Template.ExportToCID( cidDestinationPath, schemaVer, new GooseConfig(), FPN_Template.GetPhysicalDeviceType());

									mAttemptToSaveCIDFile = false;

									ChangeMessage( string.Format("{0}.", My.Resources.CIDfileGenerationCompletedSuccessfully));

								}
								else
								{
									ChangeMessage( string.Format("{0}: {1}.", My.Resources.Status_Warning, My.Resources.CIDIsNotGenerated));
									if( this.Status != BackgroundOperationStatus.Error)
										this.Status = BackgroundOperationStatus.SuccessWithWarning;
								}

							}

							ChangeMessage( string.Format("{0}.", My.Resources.VirtualIEDProcessingCompleted));

							// Reached only when nothing above threw, whether or not a CID was
							// written.
							atleastOneCIDGenerationSuccess = true;
						}
						catch(UnauthorizedAccessException ex)
						{
							// A failure inside one IED's processing sets a warning status and the
							// loop moves on to the next IED.
							this.Status = BackgroundOperationStatus.SuccessWithWarning;

							// The access-denied message names the directory of the file whose
							// write was in progress.
							if( mAttemptToSaveFPNProject)
							{
								ChangeMessage( string.Format("{0}: {1}.", My.Resources.Status_Error, string.Format( My.Resources.ErrorAccessToPathDenied, Path.GetDirectoryName(mAttemptToSavePath))));
								ChangeMessage( string.Format("{0}.", My.Resources.FPNProjectSavedFailed));
							}
							else if( mAttemptToSaveCIDFile)
							{
								ChangeMessage( string.Format("{0}: {1}.", My.Resources.Status_Error, string.Format( My.Resources.ErrorAccessToPathDenied, Path.GetDirectoryName(mAttemptToSavePath))));
								ChangeMessage( string.Format("{0}.", My.Resources.CIDFileGenerationFailed));
							}
							else
							{
								ChangeMessage( string.Format("{0}: {1}.", My.Resources.Status_Error, ex.ToString()));
							}

							// Counts the failed IED as finished so overall progress still reaches
							// its full share.
							OnFpnProgressChanged( 100);
						}
						catch(Exception ex)
						{
							this.Status = BackgroundOperationStatus.SuccessWithWarning;

							ChangeMessage( string.Format("{0}: {1}.", My.Resources.Status_Error, ex.ToString()));

							if( mAttemptToSaveFPNProject)
							{
								ChangeMessage( string.Format("{0}.", My.Resources.FPNProjectSavedFailed));
							}
							else if( mAttemptToSaveCIDFile)
							{
								ChangeMessage( string.Format("{0}.", My.Resources.CIDFileGenerationFailed));
							}

							OnFpnProgressChanged( 100);
						}
					}
					else
					{
						// Cancellation is checked before each IED, and a cancel returns without
						// processing the remaining ones.
						return;
					}

				}

				// No IED completed, so the run as a whole is an error.
				if( !atleastOneCIDGenerationSuccess)
				{
					Status = BackgroundOperationStatus.Error;
				}
			}
			catch(Exception ex)
			{
				// Catches failures outside the per-IED handling, such as building the template
				// engine.
				this.Status = BackgroundOperationStatus.Error;

				ChangeMessage( string.Format("{0}: {1}.", My.Resources.Status_Error, ex.ToString()));
				ChangeMessage( string.Format("{0}.", My.Resources.OperationFailed));
			}
		}

		/// <summary>
		/// Returns rootPath joined with "first_sec.ext", or with "first_sec_N.ext" for the smallest
		/// N from 1 whose file does not exist; e.g. if "A_B.fpn" and "A_B_1.fpn" exist, the result
		/// ends in "A_B_2.fpn".
		/// </summary>
		private string GetFullFileName(string rootPath, string firstPart, string secPart, string extension)
		{
			string fileName = string.Format("{0}_{1}.{2}", firstPart, secPart, extension);

			int helpPathCounter = 1;
			while( File.Exists( Path.Combine(rootPath, fileName)))
			{
				fileName = string.Format("{0}_{1}_{2}.{3}", firstPart, secPart, helpPathCounter, extension);
				helpPathCounter++;
			}

			return Path.Combine(rootPath, fileName);
		}

		// Returns 0 if no file name substitutions are needed, else returns 1 or 2 or ...
		private int GetFullFileNameCounter(string rootPath, string firstPart, string secPart)
		{
			// The counter rises until neither the .fpn nor the .cid name exists with that suffix,
			// e.g. if only "A_B.cid" exists and "A_B_1.*" do not, it returns 1.
			string fileNameFPN = string.Format("{0}_{1}.{2}", firstPart, secPart, "fpn");
			string fileNameCID = string.Format("{0}_{1}.{2}", firstPart, secPart, "cid");

			int helpPathCounter = 0;
			while( File.Exists( Path.Combine(rootPath, fileNameFPN)) ||
			       File.Exists( Path.Combine(rootPath, fileNameCID)) )
			{
				helpPathCounter++;
				fileNameFPN = string.Format("{0}_{1}_{2}.{3}", firstPart, secPart, helpPathCounter, "fpn"); 
				fileNameCID = string.Format("{0}_{1}_{2}.{3}", firstPart, secPart, helpPathCounter, "cid");
			}

			return helpPathCounter;
		}

		/// <summary>
		/// Overall progress is (current IED percent + 100 × finished IEDs) / IED count with integer
		/// division, e.g. 3 IEDs, one finished, current at 50 gives (50 + 100) / 3 = 50.
		/// </summary>
		public void OnFpnProgressChanged(int percentProgress)
		{
			this.ReportProgress( (int) ((percentProgress + mLastReportedProgress) / (this.mIedNames.Length)));

			if( percentProgress == 100)
			{
				mLastReportedProgress += percentProgress;
			}

		}

		/// <summary>
		/// Error messages set Error, and warnings set SuccessWithWarning only if Status is not
		/// already Error; other message types pass through unprefixed and leave Status unchanged.
		/// </summary>
		public void OnFpnMessageChanged(string progressMessage, cFPNEngine.ReportMessageType messageStatus)
		{
			string messageStatusText = string.Empty;
			if (messageStatus == cFPNEngine.ReportMessageType.Error)
			{
				Status = BackgroundOperationStatus.Error;
				messageStatusText = string.Format("{0}: ", My.Resources.Status_Error);
			}
			else if (messageStatus == cFPNEngine.ReportMessageType.Warning)
			{
				messageStatusText = string.Format("{0}: ", My.Resources.Status_Warning);
				if( this.Status != BackgroundOperationStatus.Error)
					this.Status = BackgroundOperationStatus.SuccessWithWarning;
			}

			ChangeMessage(messageStatusText + progressMessage);
		}

		/// <summary>
		/// A summary is added only when the run was not canceled and Status is Success or
		/// SuccessWithWarning; Error outcomes were already reported during the work.
		/// </summary>
		protected override void OnRunWorkerCompleted(RunWorkerCompletedEventArgs e)
		{

			// If operation is not cenceled (by user).
			if( !Canceled)
			{
				if( this.Status == BackgroundOperationStatus.Success)
				{
					ChangeMessage( string.Format("{0}.", My.Resources.OperationCompletedSuccessfully));
				}
				else if( this.Status == BackgroundOperationStatus.SuccessWithWarning)
				{
					ChangeMessage( string.Format("{0}.", My.Resources.OperationCompletedWithWarnings));
				}
			}

			base.OnRunWorkerCompleted(e);
		}

		protected override void OnRunWorkerCanceled()
		{
			base.OnRunWorkerCanceled();
		}

	}


	/// <summary>To execute read identical virtual IED names operation.</summary>
	public class ReadingIdenticalVirtIEDsWorker : BackgroundOperation
	{
		FPNLib.cFPNEngine mFpnEngine;
		string mScdPath;

		/// <summary>
		/// Filled by OnDoWork and stays unset until the operation has run.
		/// </summary>
		public List<FPNLib.cFPNEngine.cIEDData> IEDs { get; private set; }

		/// <summary>
		/// Subscribes this worker's handlers to the supplied engine at construction, so the
		/// engine's reports during the read reach this worker.
		/// </summary>
		public ReadingIdenticalVirtIEDsWorker(FPNLib.cFPNEngine fpnEngine, string scdPath = "")
		{
			mFpnEngine = fpnEngine;
			mScdPath = scdPath;

			mFpnEngine.OnRaportProgressChange += OnReadingProgressChanged;
			mFpnEngine.OnRaportMessageChange += OnMessageChanged;
		}

		protected override void OnDoWork(DoWorkEventArgs e)
		{
			ChangeMessage( string.Format("{0}...", My.Resources.OperationStarted));

			// An empty path reads the list from the engine's already loaded data; otherwise from
			// the given SCD file, with the worker passed to the engine in both cases.
			if( String.IsNullOrEmpty(mScdPath))
			{
				IEDs = mFpnEngine.GetIdenticalVirtIEDsList(this);
			}
			else
			{
				IEDs = mFpnEngine.GetIdenticalVirtIEDsList(mScdPath, this);
			}
		}

		/// <summary>
		/// The override is empty, so base.OnRunWorkerCompleted is not called for this worker.
		/// </summary>
		protected override void OnRunWorkerCompleted(RunWorkerCompletedEventArgs e)
		{

		}

		protected override void OnRunWorkerCanceled()
		{
			base.OnRunWorkerCanceled();
		}

		public void OnReadingProgressChanged(int percentProgress)
		{
			// Engine percentages are passed through unscaled, since there is only one read
			// operation.
			this.ReportProgress( percentProgress);
		}
		public void OnMessageChanged(string progressMessage, cFPNEngine.ReportMessageType messageStatus)
		{
			var messageStatusText = string.Empty;
			if( messageStatus == cFPNEngine.ReportMessageType.Error)
			{
				Status = BackgroundOperationStatus.Error; 
				messageStatusText = string.Format("{0}: ", My.Resources.Status_Error);
			}
			else if( messageStatus == cFPNEngine.ReportMessageType.Warning)
			{
				messageStatusText = string.Format("{0}: ", My.Resources.Status_Warning);

				if( this.Status != BackgroundOperationStatus.Error)
					this.Status = BackgroundOperationStatus.SuccessWithWarning;
			}
			ChangeMessage(messageStatusText + progressMessage);
		}
	}

	#endregion FPN workers

	#region SCL workers
	/// <summary>To execute transform SCL in seperate thread.</summary>
	public class TransformSCLWorker : BackgroundOperation
	{
		string[] mFilePaths;
		string mTransform;


		public TransformSCLWorker(string[] filePaths, string transform)
		{
			// The array is stored as given, not copied.
			this.mFilePaths = filePaths;
			this.mTransform = transform;
		}

		// On DoWork.
		protected override void OnDoWork(DoWorkEventArgs e)
		{
			ChangeMessage( string.Format("{0}...", My.Resources.OperationStarted));

			try
			{
				if( !Canceled)
				{
					// Inserts the suffix between file name and extension in the same directory,
					// e.g. "dir\a.scd" with "_S" becomes "dir\a_S.scd".
					Func<string, string, string> FnAddFnSuffix = (filepath, suf) =>
					{
						string fn = Path.GetFileNameWithoutExtension(filepath);
						string fd = Path.GetDirectoryName(filepath);
						string ext = Path.GetExtension(filepath);

						return Path.Combine(fd, fn + suf + ext);
					};


					// One timestamp suffix in yyyyMMdd_HHmmss form is computed once and shared by
					// every file in this run.
					string _sufix = string.Format("_{0:yyyyMMdd_HHmmss}", (DateTime.Now));
					int processCounter = 0;
					int filesToProcess = mFilePaths.Length;
					int successfulTransformations = 0;
					foreach( string selectedSclFilePath in mFilePaths)
					{
						processCounter++;


						bool fileTransformResult = false;
						string outputFilepath = FnAddFnSuffix(selectedSclFilePath, _sufix);

						ChangeMessage( string.Format("Processing file {0}...", Path.GetFileName(selectedSclFilePath)));
						string tmpOut = string.Empty;
						try
						{
							// ToPublic writes its result to a temporary path returned through
							// tmpOut, and it is then moved beside the source file.
							fileTransformResult = SclMngTransformer.ToPublic(selectedSclFilePath, ref tmpOut, mTransform);
						}
						catch(SclMngTransfromerException)
						{
							ChangeMessage( string.Format("{0}.", My.Resources.SclFileTransformationFailed));
							continue;
						}
						catch(Exception ex)
						{
							System.Diagnostics.Trace.WriteLine(string.Format("SclMngTransformer.ToInternal() failed. Exception occured: {0}", ex.ToString()));
							ChangeMessage( string.Format("{0}.", My.Resources.SclFileTransformationFailed));
							continue;
						}



						try
						{
							// A failed transform deletes the temporary output and counts the file
							// as processed without success.
							if( !fileTransformResult)
							{
								File.Delete(tmpOut);
								ChangeMessage( string.Format("{0}.", My.Resources.SclFileTransformationFailed));
								ReportProgress( processCounter * 100 / filesToProcess);
								continue;
							}
							else
							{
								// Any existing output file is replaced, then the temporary file's
								// whole directory is deleted recursively.
								File.Delete(outputFilepath);
								File.Copy(tmpOut, outputFilepath);
								Directory.Delete(Path.GetDirectoryName(tmpOut), true);
							}


							string status_text = string.Format("SCL transformations successfully executed, output file: {0}",
							                                   Path.GetFileName(outputFilepath));
							ChangeMessage(status_text);
							successfulTransformations++;
						}
						catch{}

						// Progress is the share of files handled so far, e.g. the second of four
						// files reports 2 * 100 / 4 = 50.
						ReportProgress( processCounter * 100 / filesToProcess);
					};


					// Any failed file makes a single-file run an Error, while a multi-file run
					// becomes SuccessWithWarning even if every file failed.
					if( processCounter != successfulTransformations)
					{
						if( mFilePaths.Length == 1)
						{
							Status = BackgroundOperationStatus.Error;
						}
						else
						{
							Status = BackgroundOperationStatus.SuccessWithWarning;
						}
					}

				}
			}
			catch(Exception ex)
			{
				this.Status = BackgroundOperationStatus.Error;

				ChangeMessage( string.Format("{0}: {1}.", My.Resources.Status_Error, ex.ToString()));
				ChangeMessage( string.Format("{0}.", My.Resources.OperationFailed));
			}
		}

		protected override void OnRunWorkerCompleted(RunWorkerCompletedEventArgs e)
		{
			// If operation is not cenceled (by user).
			if( !Canceled)
			{
				if( this.Status == BackgroundOperationStatus.Success)
				{
					ChangeMessage( string.Format("{0}.", My.Resources.OperationCompletedSuccessfully));
				}
				else if( this.Status == BackgroundOperationStatus.SuccessWithWarning)
				{
					ChangeMessage( string.Format("{0}.", My.Resources.OperationCompletedWithWarnings));
				}
			}

			base.OnRunWorkerCompleted(e);
		}

		protected override void OnRunWorkerCanceled()
		{
			base.OnRunWorkerCanceled();
		}
	}

	/// <summary>To execute validate against schema operation in seperate thread.</summary>
	public class ValidateSCLWorker : BackgroundOperation
	{

		public bool Result { get; private set; }
		public string SchemaError { get { return mSchemaError; } }
		public string SchemaVersion { get { return mSchemaVersion; } }

		string mSclFilePath;

		readonly string mSchemaError = string.Empty;
		readonly string mSchemaVersion = string.Empty;

		public ValidateSCLWorker(string sclFilePath)
		{

			this.mSclFilePath = sclFilePath;

		}

		// On do work.
		protected override void OnDoWork(DoWorkEventArgs e)
		{

			// Sets this background thread's culture before the validation work runs.
			InitThread();

			ChangeMessage( string.Format("{0}...", My.Resources.OperationStarted));

			ConvertSSD HelpConvert = new ConvertSSD();
			string mSchemaVersion = string.Empty;
			string mSchemaError = string.Empty;

			// A revision A file is converted first, and the converted file's path replaces the
			// original for both checks below.
			if (HelpConvert.HasRevisionA(mSclFilePath))
			{
				mSclFilePath = HelpConvert.Change2RevisionB(mSclFilePath);
			}

			frmFpnIedSel activeForm = new frmFpnIedSel();

			// Each check runs only when its setting is enabled; a disabled check counts as passed.
			var validateTemplates = FPNSettingsProperty.Settings.ValidateDTTinSCD ?
														activeForm.ValidateDataTypeTemplates(mSclFilePath) : true;

			var validateSchema = FPNSettingsProperty.Settings.ValidateSCDAgainstSchema ? 
														ValidateSCLFileAgainstSchema(mSclFilePath, out mSchemaVersion, out mSchemaError) : true;

			// Result from combined flags
			this.Result = validateTemplates & validateSchema;
		}


		/// <summary>
		/// Copies the current culture by name, forces "." as decimal and "," as group separator for
		/// numbers, percents and currency, and sets the UI culture to en-GB; only the calling
		/// thread is affected.
		/// </summary>
		private static void InitThread()
		{
			Thread T = Thread.CurrentThread;

			System.Globalization.CultureInfo ci = new System.Globalization.CultureInfo(T.CurrentCulture.Name);
			ci.NumberFormat.NumberDecimalSeparator = ".";
			ci.NumberFormat.NumberGroupSeparator = ",";
			ci.NumberFormat.PercentDecimalSeparator = ".";
			ci.NumberFormat.PercentGroupSeparator = ",";
			ci.NumberFormat.CurrencyDecimalSeparator = ".";
			ci.NumberFormat.CurrencyGroupSeparator = ",";
			T.CurrentUICulture = new System.Globalization.CultureInfo("en-GB");
			T.CurrentCulture = ci;
		}

		/// <summary>
		/// Returns whether the file passed schema validation and fills the version and invalidity
		/// reason; on failure a message box is shown from this worker's thread before returning
		/// false.
		/// </summary>
		private bool ValidateSCLFileAgainstSchema(string filePathToValidate, out string schemaVersion, out string schemaError)
		{
			schemaVersion = string.Empty;
			schemaError = string.Empty;

			bool localIsValid = false;

			// Set the localIsValid value by validating the file that we send as an attribute (using the class we made) with the XSD schema
			cValidate_schema currentValidationInstance = new cValidate_schema(filePathToValidate);
			currentValidationInstance.Execute();

			// Obtaining validation details
			localIsValid = currentValidationInstance.Is_valid_against_schema;
			schemaVersion = currentValidationInstance.Schema_version;
			schemaError = currentValidationInstance.Invalidity_reason;

			if (!localIsValid)
			{
				cApplicationMessageBox.Show(
					currentValidationInstance.Invalidity_reason + "\r\n" +
					My.Resources.INVALID_SCHEMA_MSG,
					MessageBoxButtons.OK,
					MessageBoxIcon.Stop);

				localIsValid = false;
			}

			return localIsValid;
		}
	}
	#endregion SCL workers
}

namespace FPN_Editor.Workers
{
	/// <summary>To execute create trees operation in seperate thread.</summary>
	public class LoadTreesWorker : BackgroundOperation
	{
		frmFpnView mFpnView;

		public LoadTreesWorker(frmFpnView fpnView)
		{

			// Set the views
			this.mFpnView = fpnView;
		}

		// On Do Work
		protected override void OnDoWork(DoWorkEventArgs e)
		{
			ChangeMessage( string.Format("{0}...", My.Resources.OperationStarted));

			try
			{
				// LoadTree runs on the form's UI thread through Invoke, which blocks this worker
				// until it finishes and carries its exceptions back into the catch below.
				if( this.mFpnView.InvokeRequired)
				{
					mFpnView.Invoke( new Action(this.mFpnView.LoadTree), null);
				}
				else
					mFpnView.LoadTree();

				this.Status = BackgroundOperationStatus.Success;
			}
			catch(Exception ex)
			{
				this.Status = BackgroundOperationStatus.Error;

				ChangeMessage( string.Format("{0}: {1}.", My.Resources.Status_Error, ex.ToString()));
				ChangeMessage( string.Format("{0}.", My.Resources.OperationFailed));
			}
		}
	}
}
