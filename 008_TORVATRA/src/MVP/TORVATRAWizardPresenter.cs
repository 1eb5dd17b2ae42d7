/*
 * Acts as the presenter between the TORVATRA model and the wizard form. It subscribes to the
 * model's operation and progress events and to the wizard's page events. When pages are entered or
 * left it collects the user's choices and starts long model operations such as listing, indexing,
 * installing, uninstalling and reading or creating CDM/DMA files. mActualOperation records which
 * operation is running, so the single OperationEnd handler can route each completion to the
 * matching OnEnd method. Cancel flags, a pending follow-up operation (mNextOperation) and shared
 * element and model-file collections carry state between these event callbacks.
 */
using Melrovex.Common;
using Melrovex.Globalization;
using TORVATRA.Configuration;
using TORVATRA.Dialog.Authorization;
using TORVATRA.Dialog.Options;
using TORVATRA.Driver;
using TORVATRA.Driver.Abstract;
using TORVATRA.Driver.Common;
using TORVATRA.Driver.DriverControl;
using TORVATRA.Driver.Exceptions;
using TORVATRA.Driver.Interface;
using TORVATRA.Driver.ServiceClasses;
using TORVATRA.Driver.ServiceSharedClasses;
using TORVATRA.Helpers;
using TORVATRA.Logger;
using TORVATRA.Properties;
using TORVATRA.TLV.ExtendedControls;
using TORVATRA.TLVModels;
using TORVATRA.Wizard;
using TORVATRA.Wizard.Base.Interface;
using TORVATRA.Wizard.Pages;
using TORVATRA.Wizard.Pages.AddRemove;
using TORVATRA.Wizard.Pages.ImportExport;
using TORVATRA.Wizard.Pages.Others;
using Framework;
using Framework.MsgBox;
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Drawing;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Reflection;
using System.Text;
using System.Windows.Forms;
using System.Xml;
using Application = System.Windows.Forms.Application;
using MessageBox = Framework.MessageBox;

namespace TORVATRA.MVP
{
	/// <summary>
	/// The constructor wires all events. After that, every piece of work runs from event callbacks
	/// on the wizard's UI thread, and StartView runs the message loop.
	/// </summary>
	internal class TORVATRAWizardPresenter
	{
		#region Constants

		private const string IECNode = "Px30/Px30C/Cx30/PG88/PG89";

		private const string CourierNode = "Px40/K/L/Px20(Courier)";

		private const string ModbusNode = "Px10/V11x/Tortenor P1/Px20/Px20C/M/Modulex";

		#endregion Constants

		/// <summary>
		/// None means idle, and IsWorking is derived from it. CheckAccess and SetCredentials both
		/// end in OnEndCheckAccess, which then starts the operation stored in mNextOperation.
		/// CreateTemplate has no branch in OnEndOperationEvent; its completion goes to a separate
		/// one-shot handler.
		/// </summary>
		public enum TORVATRAOperation
		{
			None,
			List,
			Install,
			Uninstall,
			Index,
			CreateCDM,
			ReadCDM,
			CreateTemplate,
			CheckAccess,
			SetCredentials
		}

		//used in language selection on firts list 
		private string[] mLanguagePriorities = { "en", "de", "fr", "es" };

		/// <summary>
		/// Sets the maximum number of credential re-prompts in OnEndCheckAccess. The counter is
		/// compared before it is incremented, so the dialog can appear at most three times in a
		/// row.
		/// </summary>
		private const int MaxLoginTryCount = 3;

		/// <summary>
		/// Counts credential dialogs that were accepted. It is reset to 0 only in
		/// CancelAccessOperation, and only when ExceptionService did not handle the error.
		/// </summary>
		private int mLoginTryCount;

		/// <summary>
		/// Holds the language codes that are preferred when pre-ticking language lists in
		/// GetAvailableLanguages. They are loaded from the space-separated setting, replaced
		/// whenever a language page is left, and saved back joined by spaces when the wizard
		/// finishes.
		/// </summary>
		private string[] mLanguageSelection;

		/// <summary>
		/// Holds the elements chosen for the current install, uninstall, template or export step.
		/// It is cleared at the start of each gathering step, so it only ever reflects the latest
		/// step.
		/// </summary>
		private readonly List<IElement> mSelectedElements = new List<IElement>();

		/// <summary>
		/// Filled only by the remove path, with every user element that was not selected. Their
		/// unselected model files are passed to the uninstall next to the selected ones. The export
		/// path clears this list without refilling it.
		/// </summary>
		private readonly List<IElement> mNonSelectedElements = new List<IElement>();

		/// <summary>
		/// Used only on the export path, as the union of the non-selected and selected lists. Its
		/// model files become the export's file set.
		/// </summary>
		private readonly List<IElement> mAllElements = new List<IElement>();

		/// <summary>
		/// Collects the model files handed to the model's start calls. OnEndCheckAccess reuses it
		/// for a deferred CreateCDM, so it must still hold the export selection when access is
		/// confirmed.
		/// </summary>
		private readonly ModelFilesSmartCollection mSelectedModelFiles = new ModelFilesSmartCollection();

		/// <summary>
		/// Files of the elements that stay installed, passed as the second argument of the
		/// uninstall.
		/// </summary>
		private readonly ModelFilesSmartCollection mNonSelectedModelFiles = new ModelFilesSmartCollection();

		/// <summary>
		/// True whenever an operation is recorded. OnWizardCancelEvent uses it to decide whether to
		/// ask for confirmation before cancelling.
		/// </summary>
		public bool IsWorking => mActualOperation != TORVATRAOperation.None;

		/// <summary>
		/// Set only when the user accepts closing while a ClearTemporaryStorage operation runs; the
		/// form is then closed without calling the model's Cancel.
		/// </summary>
		public bool ClosingWithoutCancel { get; private set; }

		private TORVATRAModel mModel;

		private TORVATRAWizard mView;

		private ProgressPage mProgressPage;

		/// <summary>
		/// Records the operation started last, so OnEndOperationEvent knows which completion
		/// handler to call. Many model start calls overwrite it through out parameters with the
		/// operation they actually launched.
		/// </summary>
		private TORVATRAOperation mActualOperation;

		/// <summary>
		/// The operation to run once a CheckAccess or SetCredentials step succeeds. The model fills
		/// it through out parameters, and OnEndCheckAccess consumes it and resets it to None.
		/// </summary>
		private TORVATRAOperation mNextOperation;

		private TORVATRAPageBase mActualPage;

		/// <summary>
		/// Display name given by the user for a new template. It is written to the templates file
		/// next to the physical name when creation succeeds.
		/// </summary>
		private string templateName = string.Empty;

		/// <summary>
		/// True while the automatic re-indexing started by ExceptionService on
		/// IndexNotFoundException is running. Cancel is refused and OnEndList does not advance
		/// until OnEndIndex clears it.
		/// </summary>
		private bool mIndexNeeded;

		/// <summary>
		/// Path of the CDM/DMA file being imported or exported. It is emptied when a folder, CD or
		/// server source is chosen and after successful installs, uninstalls and exports, so
		/// installs from other sources pass an empty path.
		/// </summary>
		private string mCDMFilePath;

		/// <summary>
		/// Export option read from the export start page when it is left, and passed to every CDM
		/// creation call.
		/// </summary>
		private bool compatibleWithV32;

		/// <summary>
		/// Set when cancelling from a form-closing event; the next OnEndOperationEvent moves to
		/// Welcome and closes the form.
		/// </summary>
		private bool mCloseAfterCancel;

		/// <summary>
		/// Set when a running operation was cancelled without closing; the next OnEndOperationEvent
		/// returns the wizard to Welcome.
		/// </summary>
		private bool mReturnAfterCancel;

		/// <summary>
		/// Only a local handoff inside OnWizardCancelEvent that decides between deferring
		/// navigation and moving to Welcome at once.
		/// </summary>
		private bool mOperationCanceled;

		/// <summary>
		/// While true, the leave and enter handlers skip their work, so page moves caused by
		/// cancellation do not start new operations. OnEndOperationEvent clears it.
		/// </summary>
		private bool mIsCanceling;

		/// <summary>
		/// Set when parsing a server source fails on leave. The next pre-change step for the source
		/// page then records None instead of starting a listing.
		/// </summary>
		private bool mListCanceling;

		private bool mAreStudioDirectoriesValid;

		private bool mIsTorvatraComAvailable;

		/// <summary>
		/// Marks that the current install came from a template. OnEndList and OnEndCheckAccess
		/// treat template installs differently from folder installs.
		/// </summary>
		private bool mInstalationFromTemplate;

		/// <summary>
		/// Physical template name used to start, or restart after access checks, an install from a
		/// template.
		/// </summary>
		private string mTemplateName;

		/// <summary>
		/// Language codes ticked on the last language page. They are passed to the tree models and
		/// to related-file selection for Modbus models.
		/// </summary>
		private readonly List<string> mSelectedLanguages = new List<string>();

		/// <summary>
		/// The "show only selected" option from the last language page, forwarded to every tree
		/// model that is built.
		/// </summary>
		private bool mHideLanguages;

		/// <summary>
		/// Constructor of TORVATRAWizardPresenter.
		/// </summary>
		/// <param name="model">The TORVATRA core logic of TORVATRA.</param>
		/// <param name="view">The GUI of TORVATRA.</param>
		public TORVATRAWizardPresenter(TORVATRAModel model, TORVATRAWizard view)
		{
			// Store the TORVATRAModel.
			mModel = model;

			// Register model's OperationEnd event.
			mModel.OperationEnd += OnEndOperationEvent;
			// Progress events feed the progress page, while OperationEnd was subscribed first.
			// That order matters because CreateDMsTemplate later adds a second OperationEnd
			// handler, which then runs after this presenter's dispatcher.
			mModel.ProgressChanged += OnProgressChangedEvent;
			mModel.ProgressMaxChanged += OnProgressMaxLengthChangedEvent;

			// Store the Wizard.
			mView = view;

			// Register page events.
			mView.EnterPageEvent += OnEnterPageEvent;
			// Leave runs before enter on a page change. The enter handler first acts on the page
			// being left (pre-change) and then on the page being entered (post-change).
			mView.LeavePageEvent += OnLeavePageEvent;
			mView.WizardCancelEvent += OnWizardCancelEvent;
			mView.WizardFinishEvent += OnWizardFinishEvent;
			mView.PageChangedEvent += OnPageChangedEvent;

			// Set references.
			mView.Presenter = this;

			// Starts idle, so IsWorking is false until a page step or the first listing records an
			// operation.
			mActualOperation = TORVATRAOperation.None;

			// Must run before any page is set up, because GetAvailableLanguages reads
			// mLanguageSelection and would fail on a null array.
			InitializeApplicationSettings();

			// Both checks only touch settings and folders. They run before the page set is chosen
			// because the later listing and downloads depend on them.
			CheckTemporaryReportsData();
			CheckDownloadFolder();

			// Check installation directories for existency and permissions for accessing it.
			mAreStudioDirectoriesValid = CheckInstallationFolders();
			// If any installation folder check fails or the COM service is missing, only the error
			// page is registered. The normal wizard pages and operations are never set up in that
			// case.
			mIsTorvatraComAvailable = TORVATRAServiceProxy.Instance.IsComServiceAvailable;

			if (!mAreStudioDirectoriesValid || !mIsTorvatraComAvailable)
			{
				SetupErrorView(mAreStudioDirectoriesValid, mIsTorvatraComAvailable);
			}
			else
			{
				SetupView();
			}
		}

		/// <summary>
		/// Keeps DriverSettings.DownloadTempPath usable. An empty, relative or slash-led path is
		/// replaced by the default. A missing folder is created, and a folder that cannot be
		/// created or fully accessed is also replaced. For example "temp" or "\\host\share" are
		/// reset, while "D:\Cache" is kept and created if needed. Settings are saved at the end
		/// even when nothing changed.
		/// </summary>
		private void CheckDownloadFolder()
		{
			//check folder existency, path, and accessability
			if (string.IsNullOrEmpty(DriverSettings.DownloadTempPath))
			{
				// An empty path is reset right away; the reset saves the settings itself, so
				// returning early skips nothing needed.
				ResetDownloadTempFolderToDefault();
				return;
			}

			//try if path is valid
			try
			{
				// A path must be rooted and must not start with a slash or backslash, which
				// excludes UNC and root-relative paths. IsPathRooted can throw ArgumentException
				// for illegal characters, and the catch below treats that as invalid too.
				if ((!Path.IsPathRooted(DriverSettings.DownloadTempPath)) ||
					DriverSettings.DownloadTempPath[0].Equals('/') ||
					DriverSettings.DownloadTempPath[0].Equals('\\'))
				{
					ResetDownloadTempFolderToDefault();
					return;
				}
			}
			catch (ArgumentException e) //invalid download folder path in registry
			{
				ResetDownloadTempFolderToDefault();
				return;
			}

			//test if directory exists
			try
			{
				// After a failed create, the accessibility check below reads the setting again and
				// so tests the default path that was just stored.
				if (!Directory.Exists(DriverSettings.DownloadTempPath))
				{
					try
					{
						Directory.CreateDirectory(DriverSettings.DownloadTempPath);
					}
					catch (NotSupportedException e)
					{
						ResetDownloadTempFolderToDefault();
					}
					catch (PathTooLongException e)
					{
						ResetDownloadTempFolderToDefault();
					}
					catch (ArgumentException e)
					{
						ResetDownloadTempFolderToDefault();
					}
					catch (IOException e)
					{
						ResetDownloadTempFolderToDefault();
					}
				}

				// Even an existing folder is replaced by the default when this process cannot
				// fully access it.
				if (!IOServices.IsFullyAccessibleDirectory(DriverSettings.DownloadTempPath))
				{
					ResetDownloadTempFolderToDefault();
				}
			}
			catch (UnauthorizedAccessException e)
			{
				ResetDownloadTempFolderToDefault();
			}
			catch (IOException e)
			{
				ResetDownloadTempFolderToDefault();
			}


			// Saves whichever path survived the checks.
			DriverSettings.Save();
		}

		/// <summary>
		/// Stores the default cache path and saves at once, so the fallback persists even if a
		/// later step throws.
		/// </summary>
		private static void ResetDownloadTempFolderToDefault()
		{
			DriverSettings.DownloadTempPath = DriverSettings.DefaultRemoteIndexCachePath;
			DriverSettings.Save();
		}

		/// <summary>
		/// Only ever raises DriverSettings.TempDataExists, when the reports folder exists and has
		/// at least one file or subfolder; it never lowers the flag. Any failure is written to the
		/// debug log and ignored, so startup continues.
		/// </summary>
		private void CheckTemporaryReportsData()
		{
			string tempReportsPath = DriverSettings.TempReportsDataPath;
			try
			{
				if (Directory.Exists(tempReportsPath))
				{
					DirectoryInfo reportsPath = new DirectoryInfo(tempReportsPath);
					FileSystemInfo[] objSubFolder = reportsPath.GetFileSystemInfos();
					if (objSubFolder != null && objSubFolder.Length > 0)
					{
						DriverSettings.TempDataExists = true;
					}
				}
			}
			catch (Exception ex)
			{
				TORVATRALog.Debug(ex.ToString());
			}
		}

		/// <summary>
		/// Checks the IEC 103, Modbus and Courier installation paths in that order and returns
		/// false at the first that fails the check.
		/// </summary>
		private bool CheckInstallationFolders()
		{
			if (!IOServices.CheckPath(RegistryServices.IEC103InstallationPath))
			{
				return false;
			}

			if (!IOServices.CheckPath(RegistryServices.ModbusInstallationPath))
			{
				return false;
			}

			if (!IOServices.CheckPath(RegistryServices.CourierInstallationPath))
			{
				return false;
			}
			return true;
		}

		/// <summary>
		/// Loads mandatory settings from the application settings.
		/// </summary>
		private void InitializeApplicationSettings()
		{
			// Reload picks up stored user settings before reading SelectedLanguages. Any failure,
			// including a missing value, falls back to English only.
			try
			{
				// Loads user properties.
				Settings.Default.Reload();
				// Splitting on single spaces can yield empty entries for double spaces. Those
				// never match a language key, so they have no effect.
				mLanguageSelection = Settings.Default.SelectedLanguages.Split(' ');

			}
			catch (Exception e)
			{
				// Use the vanilla settings without user properties.
				TORVATRALog.Debug("Loading properties exception occured: " + e.Message);
				TORVATRALog.Debug(e.StackTrace);

				mLanguageSelection = new string[] { "en" };
			}
		}

		/// <summary>
		/// Setups the startup view.
		/// </summary>
		private void SetupView()
		{
			// Pages are registered once. The view then navigates by page names such as "Welcome",
			// "AddSelectSource" and "ImportSelectMode", which the handlers below compare against.
			IWizardPage page;

			// Register welcome page.
			page = new WelcomePage();
			mView.RegisterPage(page);

			// Register index models page.
			page = new IndexModelsPage();
			mView.RegisterPage(page);

			//
			// Add Operation
			//
			// Register source selection page.
			page = new AddSelectSourcePage();
			mView.RegisterPage(page);

			// Register language selection page.
			page = new AddSelectLanguagePage();
			mView.RegisterPage(page);

			// Register CDM selection page.
			page = new ImportSelectFilePage();
			mView.RegisterPage(page);

			// Register import info page.
			page = new ImportOptionsPage();
			mView.RegisterPage(page);

			// Register import start page.
			page = new ImportStartAddPage();
			mView.RegisterPage(page);

			// Register model selection page.
			page = new AddSelectModelsPage();
			mView.RegisterPage(page);

			//
			// Remove Operation
			//

			// Register remove selection page.
			page = new RemoveSelectModelsPage();
			mView.RegisterPage(page);

			//
			// Create Operation
			//

			// Register export file selection page.
			page = new ExportSelectFilePage();
			mView.RegisterPage(page);

			// Register export start page.
			page = new ExportStartCreatePage();
			mView.RegisterPage(page);

			// Register export language selection page.
			page = new ExportSelectLanguagePage();
			mView.RegisterPage(page);

			// Register progress page.
			mProgressPage = new ProgressPage();
			mView.RegisterPage(mProgressPage);

			// The first enter arrives while mActualPage is still null, so the pre-change step
			// takes the no-page branch and starts listing the user driver. The progress page is
			// therefore the first thing shown.
			mView.MoveTo("OperationProgress");

			// Subscribed only after the pages exist, because the handler navigates to the progress
			// page.
			mView.LanguageChanged += OnViewLanguageChanged;
		}

		/// <summary>
		/// Registers the error page as the only page and shows it. It reports which of the two
		/// startup checks failed.
		/// </summary>
		private void SetupErrorView(bool areStudioDirectoriesValid, bool isTorvatraComAvailable)
		{
			IWizardPage page = new ErrorPage(areStudioDirectoriesValid, isTorvatraComAvailable);
			mView.RegisterPage(page);
			mView.MoveTo("Error");

			mView.LanguageChanged += OnViewLanguageChanged;
		}

		/// <summary>
		/// Records List so the completion that follows is routed to OnEndList. Nothing happens when
		/// the startup checks failed and only the error page exists.
		/// </summary>
		private void OnViewLanguageChanged(object sender, EventArgs e)
		{
			if (mAreStudioDirectoriesValid && mIsTorvatraComAvailable)
			{
				// Start serching user folder driver.
				mActualOperation = TORVATRAOperation.List;
				mView.MoveTo("OperationProgress");
			}
		}

		/// <summary>
		/// Runs the Wizard.
		/// </summary>
		public void StartView()
		{
			// Application.Run blocks until the wizard form closes. A form that was already
			// disposed, for example one closed during setup, is not run.
			if (!mView.IsDisposed)
			{
				Application.Run(mView);

			}
		}

		/// <summary>
		/// Builds a map from language code to "pre-ticked" from the languages of all given
		/// elements, skipping "lang_ind". Ticks every remembered language that is present. If none
		/// is present, it ticks the first available one from en, de, fr, es. If still none, it
		/// ticks the first key the dictionary enumerates. Example: available en, de, it with
		/// remembered {it} gives {en:false, de:false, it:true}; remembered {pl} gives en ticked. No
		/// languages at all returns null.
		/// </summary>
		private Dictionary<string, bool> GetAvailableLanguages(List<IElement> list)
		{
			Dictionary<string, bool> availableLanguages = new Dictionary<string, bool>();
			// Each element is cast to IType by the foreach, so the lists passed in must hold IType
			// implementations.
			foreach (IType type in list)
			{
				foreach (string lang in type.AvalibleLanguagesAsReadOnlyStrings)
				{
					if (!lang.Equals("lang_ind") && !availableLanguages.ContainsKey(lang))
					{
						availableLanguages.Add(lang, false);
					}
				}
			}

			bool atLeastSelected = false;

			// More than one remembered language can be ticked here; the fallbacks below tick
			// exactly one.
			foreach (string selectedLanguage in mLanguageSelection)
			{
				if (availableLanguages.ContainsKey(selectedLanguage))
				{
					atLeastSelected = true;
					availableLanguages[selectedLanguage] = true;
				}
			}

			string firstLanguage = null;
			if (!atLeastSelected)
			{
				foreach (string language in mLanguagePriorities)
				{
					if (availableLanguages.ContainsKey(language))
					{
						atLeastSelected = true;
						availableLanguages[language] = true;
						break;
					}
				}
				if (!atLeastSelected)
				{
					firstLanguage = null;
					foreach (string key in availableLanguages.Keys)
					{
						firstLanguage = key;
						break;
					}
					// Reached only when the map is empty, because any key would already have been
					// returned by the loop.
					if (string.IsNullOrEmpty(firstLanguage))
					{
						return null;
					}
					else
					{
						availableLanguages[firstLanguage] = true;
					}
				}
			}
			return availableLanguages;
		}

		/// <summary>
		/// Normalises a comma-separated supplier list. Entries are trimmed, empties dropped and the
		/// rest sorted, every entry containing "Legacy" is replaced by one "Legacy" at the end, and
		/// the result is joined with ", ". Example: "Beta, Legacy A,Alpha,,Legacy B" gives "Alpha,
		/// Beta, Legacy". An empty input gives an empty string.
		/// </summary>
		private string SortSuppliers(string unsortedSupplier)
		{
			// RemoveEmptyEntries drops only zero-length pieces; whitespace-only pieces become
			// empty after trimming and are dropped by the loop below.
			string[] suppliers = unsortedSupplier.Split(new string[] { "," }, StringSplitOptions.RemoveEmptyEntries);

			for (int i = 0; i < suppliers.Length; i++)
			{
				suppliers[i] = suppliers[i].Trim();
			}
			List<string> supplierList = new List<string>();
			foreach (string str in suppliers)
			{
				if (!string.IsNullOrEmpty(str))
				{
					supplierList.Add(str);
				}
			}

			suppliers = supplierList.ToArray();
			Array.Sort(suppliers);

			bool legacyIsPresent = false;

			StringBuilder sb = new StringBuilder();

			// Sorting runs before the Legacy entries are removed, so the Legacy marker always
			// lands last whatever its original position.
			foreach (string legacySupplier in suppliers)
			{
				if (legacySupplier.Contains("Legacy"))
				{
					legacyIsPresent = true;
					continue;
				}

				sb.Append(legacySupplier.Trim() + ", ");
			}

			if (legacyIsPresent)
				sb.Append("Legacy, ");

			// Removes the trailing ", " that every appended entry carries. A non-empty builder is
			// always at least 3 characters, so the length check only rules out the empty case.
			if (sb.Length > 1)
				return sb.Remove(sb.Length - 2, 2).ToString();
			else
				return sb.ToString();

		}

		/// <summary>
		/// Estimates a column width from a character count and font size. The font size is rounded
		/// to an integer (banker's rounding), the length is multiplied by it, and then 28% is
		/// removed for lengths up to 400 or 30% above that. Example: 40 chars at 8.25 gives 40*8 =
		/// 320, minus 90 (rounded from 89.6) = 230; 50 at 9 gives 450 - 135 = 315.
		/// </summary>
		private int GetTreeListViewColumnWidth(int descLenght, float fontSize)
		{
			int length = descLenght * Convert.ToInt32(fontSize);
			double lengthModifier = (length <= 400) ? 0.28 : 0.30;

			return length - Convert.ToInt32(length * lengthModifier);
		}

		/// <summary>
		/// Rebuilds mSelectedElements from the checked tree nodes of the add page. For templates it
		/// marks types SelectedForTemplate and leaves Selected alone; otherwise it sets Selected.
		/// Types that are not IElement are skipped.
		/// </summary>
		private void FillInSelectedElements(AddSelectModelsPage addSelectPage, bool isTemplate)
		{
			mSelectedElements.Clear();
			foreach (TreeElement node in ((DMAbstractModel)addSelectPage.TreeListView.Model).SelectedNodes)
			{
				List<IType> types = node.Types;

				if (types != null && types.Count > 0)
				{
					foreach (IType type in types)
					{
						if (type is IElement element)
						{
							// Keeping template and install selections in separate flags lets a
							// template be built without marking the models for installation.
							if (isTemplate)
							{
								type.SelectedForTemplate = true;
							}
							else
							{
								element.Selected = true;
							}
							mSelectedElements.Add(element);
						}
					}
				}
			}
			// If any chosen element is a related one, all required elements are added as well. The
			// language selection picks their related model files first. The imported list is
			// searched first, and the source list only when the import list has no required
			// element.
			if (mSelectedElements.Exists(e => (e as IType).IsRelated()))
			{
				//load required
				List<IElement> required = mModel.ImportList.FindAll(e => (e as IType).IsRequired());

				required.ForEach(e => ModbusProtocolServices.SelectRelatedModelFiles(e, mSelectedLanguages));
				if (required.Count == 0)
				{
					//load required
					required = mModel.SourceList.FindAll(e => (e as IType).IsRequired());
					required.ForEach(e => ModbusProtocolServices.SelectRelatedModelFiles(e, mSelectedLanguages));
				}
				mSelectedElements.AddRange(required);
			}
		}

		/// <summary>
		/// Creates a DMs template from the selected models.
		/// </summary>
		/// <param name="templateName">Template name.</param>
		public void CreateDMsTemplate(string templateName)
		{
			// Stored in a field because the name is only needed later, in the completion handler.
			this.templateName = templateName;
			// Fill in selected elements.
			FillInSelectedElements(mActualPage as AddSelectModelsPage, true);

			if (mSelectedElements.Count > 0)
			{
				// Clear collections.
				mSelectedModelFiles.Clear();

				// Gathering selected model files.
				foreach (IType type in mSelectedElements)
				{
					mSelectedModelFiles.AddRange(type.ModelFiles);
				}

				// Start create template operation.
				// Store the operation.
				mActualOperation = TORVATRAOperation.CreateTemplate;

				// Log operation.
				TORVATRALog.Info(LanguageResources.GetString("CreatingDMsTemplate"));
				// Each template build gets a fresh GUID as its source id. It also carries the
				// current driver path, source type and the shared auth object.
				SourceData templateSource = new SourceData(Guid.NewGuid().ToString(), mModel.FolderDriverPath, TORVATRAAuth.AuthObject, mModel.Source);
				// Start create template.
				mModel.StartCreateDMsTemplateUserDriver(mSelectedModelFiles.GetModelFiles(), templateSource);
				// This handler is attached after the start call. It runs after
				// OnEndOperationEvent, whose switch has no CreateTemplate case, so template
				// completion is handled only here.
				mModel.OperationEnd += mCreateDMsTemplateOperationEnd;
			}
		}

		/// <summary>
		/// Save a created tempalte to the templates.xml and list them on the selection page.
		/// </summary>
		/// <param name="sender">The sender of the event.</param>
		/// <param name="e">Event arguments.</param>
		private void mCreateDMsTemplateOperationEnd(object sender, OperationCompletedEventArgs e)
		{
			// Detaches itself first, so the next operation's end is not treated as a template
			// result.
			mModel.OperationEnd -= mCreateDMsTemplateOperationEnd;

			// On failure the operation is only reset to None; no message is shown here.
			if (!e.Result)
			{
				mActualOperation = TORVATRAOperation.None;
				return;
			}

			// The model supplies the file name it created. The templates file maps the user's
			// display name to it, so the source page can offer it later as a template source.
			string phisicalName = mModel.GetDMsTemplatePhisicalName();
			DMsTemplatesFile dmTemplatesFile = new DMsTemplatesFile();
			dmTemplatesFile.UpdateTemplatesXmlFile(templateName, phisicalName, true);
			mActualOperation = TORVATRAOperation.None;
			MessageBox.Show(LanguageResources.GetString("CreateDMsTemplateFinishedSuccessfully"), LanguageResources.GetString("Information"), MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
		}

		/// <summary>
		/// Page changed event handler.
		/// Actually if application setting changes on selection pages
		/// change the tree list view type accordingly.
		/// </summary>
		/// <param name="sender">The sender of the event.</param>
		/// <param name="e">Event arguments.</param>
		private void OnPageChangedEvent(object sender, EventArg<IWizardPage> e)
		{
			// Rebuilds a tree model only for pages whose ViewChanged flag is set. Post-change
			// handlers set that flag or force this event, so the tree is built after the page is
			// shown and whenever the user switches between model and category view.
			AddSelectModelsPage addSelectModelsPage = null;
			RemoveSelectModelsPage removeSelectModelsPage = null;
			ExportStartCreatePage pc = e.Data as ExportStartCreatePage;

			// The chosen view type is saved in settings, so the remove and add pages open with the
			// same layout next time. InstallSize is zeroed before the new model is built.
			if ((addSelectModelsPage = e.Data as AddSelectModelsPage) != null && addSelectModelsPage.ViewChanged)
			{
				Settings.Default.ViewType = (ushort)addSelectModelsPage.SelectedView;
				addSelectModelsPage.InstallSize = 0;
				TLVModels.DMAbstractModel selectedModel;

				// Looks at the page two steps back: if it is the import mode page, the tree is
				// built from the imported list, otherwise from the source listing.
				if (!mView.GetPage(addSelectModelsPage.Previous).Previous.Equals("ImportSelectMode"))
				{
					if (addSelectModelsPage.SelectedView == TreeListViewType.Model)
					{
						selectedModel = new ModelViewModel(mModel.SourceList, true, mSelectedLanguages, mHideLanguages, false, true);
					}
					else
					{
						selectedModel = new CategoryViewModel(mModel.SourceList, true, mSelectedLanguages, mHideLanguages, false, true);
					}
				}
				else
				{
					if (addSelectModelsPage.SelectedView == TreeListViewType.Model)
					{
						selectedModel = new ModelViewModel(mModel.ImportList, true, mSelectedLanguages, mHideLanguages, false, true);
					}
					else
					{
						selectedModel = new CategoryViewModel(mModel.ImportList, true, mSelectedLanguages, mHideLanguages, false, true);
					}
				}
				addSelectModelsPage.TreeListView.Model = selectedModel;
			}
			else if ((removeSelectModelsPage = e.Data as RemoveSelectModelsPage) != null && removeSelectModelsPage.ViewChanged)
			{
				// Mirrors the add page branch but for installed models, so the tree is always
				// built from the user list.
				Settings.Default.ViewType = (ushort)removeSelectModelsPage.SelectedView;
				removeSelectModelsPage.InstallSize = 0;
				// Adds every available language key, ticked or not, to mSelectedLanguages. The
				// remove tree therefore gets all languages of the installed models.
				Dictionary<string, bool> availableLanguages = GetAvailableLanguages(mModel.UserList);
				if (availableLanguages != null)
					foreach (string key in availableLanguages.Keys) mSelectedLanguages.Add(key);

				TLVModels.DMAbstractModel selectedModel;
				if (removeSelectModelsPage.SelectedView == TreeListViewType.Model)
				{
					selectedModel = new ModelViewModel(mModel.UserList, false, mSelectedLanguages, mHideLanguages, true);
				}
				else
				{
					selectedModel = new CategoryViewModel(mModel.UserList, false, mSelectedLanguages, mHideLanguages, true);
				}
				removeSelectModelsPage.TreeListView.Model = selectedModel;
			}
			else if (pc != null && pc.ViewChanged)
			{
				// The export page always shows the installed models in model view, with the
				// languages chosen on the export language page.
				TLVModels.DMAbstractModel selectedModel = new ModelViewModel(mModel.UserList, true, mSelectedLanguages, mHideLanguages, false);
				pc.SelectedModels.Model = selectedModel;
			}
		}

		/// <summary>
		/// Presents closing expectations to the user.
		/// </summary>
		/// <param name="sender">The sender of the event.</param>
		/// <param name="e">Event arguments.</param>
		private void OnWizardFinishEvent(object sender, EventArgs e)
		{
			try
			{
				// Saves the remembered languages as one space-separated string, the same format
				// InitializeApplicationSettings splits.
				Settings.Default.SelectedLanguages = string.Join(" ", mLanguageSelection).Trim();
				Settings.Default.Save();
			}
			catch
			{
				// A failed save is reported, but the model is still disposed below.
				TORVATRAWizard.ShowErrorBox(
					LanguageResources.GetString("SaveSettingsError"),
					LanguageResources.GetString("SaveSettingsErrorOccured"),
					LanguageResources.GetString("SaveSettingsErrorMessage"));
			}

			// Disposal happens on finish. Cancel paths instead rely on the model's Cancel and the
			// form closing.
			mModel.Dispose();
		}

		/// <summary>
		/// Performs cleaning while user clicked cancel.
		/// </summary>
		/// <param name="sender">The sender of the event.</param>
		/// <param name="e">Event arguments.</param>
		private void OnWizardCancelEvent(object sender, EventArgs e)
		{
			// While an operation runs, the user must confirm before anything is cancelled.
			// Answering No leaves the operation running.
			if (IsWorking)
			{
				// On the first page, which has no previous page, a ClearTemporaryStorage run
				// cannot be aborted. The user may only close the application or return.
				if (string.IsNullOrEmpty(mView.ActualPage.Previous))
				{
					OperationType? operationType = mModel.GetRunningOperationType();
					if (operationType == OperationType.ClearTemporaryStorage)
					{
						DialogResult result1 = MessageBox.Show(
							Application.OpenForms[0],
							LanguageResources.GetString("CannotAbortCurrentOperationDoYouWantToCloseApplication"),
							LanguageResources.GetString("ApplicationClosing"),
							MessageBoxButtons.OKCancel,
							MessageBoxIcon.Asterisk);

						if (result1 == DialogResult.Cancel)
						{
							return;
						}
						else
						{
							// Closing here skips mModel.Cancel and all cancel bookkeeping below.
							ClosingWithoutCancel = true;
							mView.Close();
							return;
						}
					}
				}

				// Application.OpenForms[0] is used as owner, which needs at least one open form.
				DialogResult result2 = MessageBox.Show(
					Application.OpenForms[0],
					LanguageResources.GetString("DoYouWantToAbortOperation"),
					LanguageResources.GetString("Warning"),
					MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation);

				if (result2 == DialogResult.No)
				{
					return;
				}
			}

			// The automatic re-index cannot be interrupted. Cancel is refused, even after
			// confirmation, until OnEndIndex clears mIndexNeeded.
			if (mIndexNeeded)
			{
				// Show message.
				ShowMessage(LanguageResources.GetString("MustWaitReindexingFinished"));
				return;
			}

			// Cancel current operation.
			mIsCanceling = true;
			// The flag is raised before Cancel, so page moves caused by the cancel do not start
			// new work in the leave and enter handlers.
			mModel.Cancel();

			// If an install or uninstall has not finished yet, the method stops here. mIsCanceling
			// stays set and mActualOperation keeps Install or Uninstall until OnEndOperationEvent
			// sees the completion, routes it to the matching OnEnd handler and clears the flag.
			if (CheckWorkers())
				return;

			// Store the running operation to indicate error message later if needed.
			mOperationCanceled = mActualOperation != TORVATRAOperation.None;

			// Clear the operation.
			mActualOperation = TORVATRAOperation.None;

			// A close request defers closing until OnEndOperationEvent. A button cancel of a
			// running operation defers the return to Welcome the same way. With nothing running,
			// it moves to Welcome at once unless a return is already pending.
			if (e is FormClosingEventArgs)
			{
				// We are closing.
				mCloseAfterCancel = true;
			}
			else
			{
				// The handoff flag is cleared at once. Only mReturnAfterCancel carries the
				// decision on to the completion handler.
				if (mOperationCanceled)
				{
					//Cancel real operation.
					mOperationCanceled = false;
					mReturnAfterCancel = true;
				}
				else if (!mReturnAfterCancel)
				{
					// Return to the selection state.
					mView.MoveTo("Welcome");
				}
			}

			// Reset the canceling flag.
			mIsCanceling = false;
		}

		/// <summary>
		/// Returns true while a cancelled install or uninstall is still running, and logs a wait
		/// message. Other operations always return false.
		/// </summary>
		private bool CheckWorkers()
		{
			if (mActualOperation == TORVATRAOperation.Install)
			{
				// Check whether installation is finished.
				if (!mModel.InstallationFinished)
				{
					// Log message.
					TORVATRALog.Info($"{LanguageResources.GetString("OperationCanceled")} {LanguageResources.GetString("PleaseWait")}..");

					return true;
				}
			}
			else if (mActualOperation == TORVATRAOperation.Uninstall)
			{
				// Check whether uninstallation is finished.
				if (!mModel.UninstallationFinished)
				{
					// Log message.
					TORVATRALog.Info($"{LanguageResources.GetString("OperationCanceled")} {LanguageResources.GetString("PleaseWait")}..");

					return true;
				}
			}

			return false;
		}

		/// <summary>
		/// Wizard leave page event handler.
		/// Handles pages which requires data.
		/// </summary>
		/// <param name="sender">The sender of the event.</param>
		/// <param name="e">Event arguments.</param>
		private void OnLeavePageEvent(object sender, EventArg<IWizardPage> e)
		{
			// Copies the choices from the page being left into the model and the presenter's
			// fields. The enter handler that follows starts operations using these values.
			IndexModelsPage progressPage = null;
			AddSelectSourcePage addSelectPage = null;
			ImportSelectFilePage importSelectFilePage = null;
			AddSelectLanguagePage addSelectLanguage = null;
			ImportOptionsPage importOptionsPage = null;
			ExportStartCreatePage exportCreatePage;
			ExportSelectLanguagePage exportSelectLanguagePage;

			// During cancellation, page moves must not overwrite the source, language or path
			// settings.
			if (mIsCanceling)
				return;

			if ((addSelectPage = e.Data as AddSelectSourcePage) != null)
			{
				// Cleared for every source, so only a server source sets a description below.
				mModel.ServerDescription = string.Empty;
				//if serch on local folder
				if (addSelectPage.Source == AddSelectSourcePage.SourceTypeEnum.LocalFolder)
				{
					// An empty path changes nothing, so the previous index and driver settings
					// stay in effect.
					if (!string.IsNullOrEmpty(addSelectPage.LocalFolderPath))
					{
						mCDMFilePath = string.Empty;
						// The local path names the index file itself. For
						// D:\Models\Index\index.xml the index folder becomes "Index", the file
						// "index.xml", and the driver root, two levels up, "D:\Models".
						Commons.IndexPath = Directory.GetParent(addSelectPage.LocalFolderPath).Name;
						Commons.IndexFileName = Path.GetFileName(addSelectPage.LocalFolderPath);
						mModel.FolderDriverPath = Path.GetDirectoryName(Path.GetDirectoryName(addSelectPage.LocalFolderPath));
						mModel.Source = SourceTypeEnum.Folder;
					}
				}
				//if search on CD
				else if (addSelectPage.Source == AddSelectSourcePage.SourceTypeEnum.Cd)
				{
					// A CD uses the default index folder and file name relative to the CD path. A
					// missing directory is only logged, and the source settings keep their earlier
					// values.
					if (!string.IsNullOrEmpty(addSelectPage.CdPath))
					{
						mCDMFilePath = string.Empty;
						if (Directory.Exists(addSelectPage.CdPath))
						{
							Commons.IndexPath = Commons.DefaultIndexPath;
							Commons.IndexFileName = Commons.DefaultIndexFileName;
							mModel.FolderDriverPath = addSelectPage.CdPath;
							mModel.Source = SourceTypeEnum.Folder;
						}
						else
						{
							TORVATRALog.Error($"{LanguageResources.GetString("Directory")}: {addSelectPage.CdPath} {LanguageResources.GetString("DontExist")}.");
							TORVATRALog.Info($"{LanguageResources.GetString("ClickAbortAndSelectOtherDataModelSoure")} ...");
						}
					}
				}
				// else if search on server
				else if (addSelectPage.Source == AddSelectSourcePage.SourceTypeEnum.Server)
				{
					// Turns the server text into a URI. First it is parsed directly. If that
					// throws, it is split on backslash, slash and colon: with at least four parts,
					// the third is the port when it is numeric and the path starts after it.
					// Example: parts [http, host, 8080, dir, Index, index.xml] give port 8080 and
					// path dir\Index\index.xml; without a numeric third part the path starts at
					// the third part and the default port (-1) is used.
					if (!string.IsNullOrEmpty(addSelectPage.ServerPath))
					{
						try
						{
							UriBuilder serverUriBuilder = null;
							try
							{
								serverUriBuilder = new UriBuilder(addSelectPage.ServerPath);
							}
							catch
							{
								string[] pathParts = addSelectPage.ServerPath.Split(new string[] { "\\", "/", ":" }, StringSplitOptions.RemoveEmptyEntries);
								if (pathParts != null && pathParts.Length >= 4)
								{
									int pos;

									try
									{
										Convert.ToInt32(pathParts[2]);
										pos = 3;
									}
									catch
									{
										pos = 2;
									}
									string path = pathParts[pos];
									for (int i = pos + 1; i < pathParts.Length; i++)
									{
										path = Path.Combine(path, pathParts[i]);
									}
									if (pos == 3)
									{
										serverUriBuilder = new UriBuilder(pathParts[0], pathParts[1], Convert.ToInt32(pathParts[2]),path);

									}
									else
									{
										serverUriBuilder = new UriBuilder(pathParts[0], pathParts[1], -1, path);
									}
								}
								else
								{
									// With fewer than four parts, the whole text becomes the path
									// under its own root, and that path is then parsed again as a
									// URI.
									serverUriBuilder = new UriBuilder(Path.GetPathRoot(addSelectPage.ServerPath), string.Empty, -1, (addSelectPage.ServerPath));
									serverUriBuilder = new UriBuilder(serverUriBuilder.Path);
								}

							}

							// As for local folders, the URI path ends with the index folder and
							// file. Their names are stored, and then two segments are cut off so
							// FolderDriverPath points at the data root. A path with no parent
							// gives an empty index folder name.
							DirectoryInfo serverDirectoryInfo = Directory.GetParent(serverUriBuilder.Path);
							if (serverDirectoryInfo != null)
							{
								Commons.IndexPath = serverDirectoryInfo.Name;
							}
							else
							{
								Commons.IndexPath = string.Empty;
							}

							Commons.IndexFileName = System.IO.Path.GetFileName(serverUriBuilder.Path);
							serverUriBuilder.Path = Path.GetDirectoryName(Path.GetDirectoryName(serverUriBuilder.Path));
							mCDMFilePath = string.Empty;
							mModel.ServerDescription = addSelectPage.ServerDescription;

							mModel.FolderDriverPath = serverUriBuilder.ToString();

							CompareInfo textInfo = CultureInfo.InvariantCulture.CompareInfo;

							SourceTypeEnum source;
							if (textInfo.IsPrefix(mModel.FolderDriverPath, "https://"))
							{
								source = SourceTypeEnum.Https;
							}
							else if (textInfo.IsPrefix(mModel.FolderDriverPath, "ftp://"))
							{
								source = SourceTypeEnum.Ftp;
							}
							else if (textInfo.IsPrefix(mModel.FolderDriverPath, "http://"))
							{
								source = SourceTypeEnum.Http;
							}
							else
							{
								source = SourceTypeEnum.Folder;
							}
							mModel.Source = source;
						}
						catch (Exception ex)
						{
							// A parsing failure clears the operation and sets mListCanceling, so
							// the following pre-change step for the source page does not start a
							// listing. Known errors are handled by ExceptionService; anything else
							// is shown and rethrown.
							mActualOperation = TORVATRAOperation.None;
							mListCanceling = true;
							if (!ExceptionService(ex))
							{
								TORVATRAWizard.ShowErrorBox(
									LanguageResources.GetString("Error"),
									LanguageResources.GetString("ErrorOccuredWhilePerformingOperation"),
									LanguageResources.GetString("GettingDetails") + " " + addSelectPage.ServerPath);

								throw;
							}
							return;
						}
					}
				}
			}
			else if ((addSelectLanguage = e.Data as AddSelectLanguagePage) != null)
			{
				// Copies the ticked languages into both mSelectedLanguages and the shared
				// SelectLanguages list, avoiding duplicates in the latter.
				mHideLanguages = addSelectLanguage.ShowOnlySelected;
				mSelectedLanguages.Clear();
				SelectLanguages.Languages = null;
				foreach (string key in addSelectLanguage.Languages.Keys)
				{
					if (addSelectLanguage.Languages[key])
					{
						mSelectedLanguages.Add(key);

						if (!SelectLanguages.Languages.Contains(key))
						{
							SelectLanguages.Languages.Add(key);
						}
					}
				}
				// The ticked set also becomes the remembered preference, so the next language page
				// and the saved settings reflect it.
				mLanguageSelection = mSelectedLanguages.ToArray();
			}
			else if ((importSelectFilePage = e.Data as ImportSelectFilePage) != null)
			{
				// The folder of the chosen DMA file becomes the driver path for the read that
				// starts on the next enter event.
				mCDMFilePath = importSelectFilePage.DMAFilePath;
				mModel.FolderDriverPath = System.IO.Path.GetDirectoryName(importSelectFilePage.DMAFilePath);


			}
			else if ((importOptionsPage = e.Data as ImportOptionsPage) != null)
			{
				// Leaving the import options towards the start page clears the shared language
				// list, so the import uses no language filter from earlier pages. The compare
				// ignores case.
				if (importOptionsPage.Next.Equals("ImportStartInfo", StringComparison.InvariantCultureIgnoreCase))
				{
					SelectLanguages.Languages.Clear();
				}
			}
			else if ((progressPage = e.Data as IndexModelsPage) != null)
			{
				// The folder chosen for indexing is stored before
				// EnterPagePreChangeImportModelsPage starts the scan from it.
				mModel.FileIndexerPath = progressPage.IndexPath;
			}
			else if ((exportCreatePage = e.Data as ExportStartCreatePage) != null)
			{
				compatibleWithV32 = exportCreatePage.ExportCompatibleWithV32;
			}
			else if ((exportSelectLanguagePage = e.Data as ExportSelectLanguagePage) != null)
			{
				mHideLanguages = exportSelectLanguagePage.ShowOnlySelected;
				mSelectedLanguages.Clear();
				SelectLanguages.Languages = null;
				foreach (string key in exportSelectLanguagePage.Languages.Keys)
				{
					if (exportSelectLanguagePage.Languages[key])
					{
						mSelectedLanguages.Add(key);

						if (!SelectLanguages.Languages.Contains(key))
						{
							SelectLanguages.Languages.Add(key);
						}
					}
				}
				mLanguageSelection = mSelectedLanguages.ToArray();
			}
		}

		/// <summary>
		/// Wizard EnterPage event handler. Handles page change events.
		/// Handles pages which requires data or some operation.
		/// </summary>
		/// <param name="sender">The sender of the event.</param>
		/// <param name="e">Event arguments.</param>
		private void OnEnterPageEvent(object sender, EventArg<IWizardPage> e)
		{
			try
			{
				// The order matters: the pre-change step dispatches on mActualPage, which still
				// holds the page being left, and starts the operation that page asked for. Only
				// then is mActualPage updated and the new page prepared.
				if (e.Data != null && !mIsCanceling)
				{
					EnterPagePreChange();

					mActualPage = e.Data as TORVATRAPageBase;

					EnterPagePostChange();
				}
				else
				{
					// During cancel, or without page data, no work is started; the field is only
					// synced to the page the view now shows.
					mActualPage = mView.ActualPage as TORVATRAPageBase;
				}
			}
			catch (Exception ex)
			{
				// Exceptions that ExceptionService does not handle are shown and the wizard steps
				// back. Buttons are refreshed in every case.
				if (!ExceptionService(ex))
				{
					TORVATRALog.Error(LanguageResources.GetString("SomeExceptionWithTORVATRA"));
					TORVATRAWizard.ShowErrorBox(
						LanguageResources.GetString("Warning"),
						LanguageResources.GetString("SomeExceptionWithTORVATRA"),
						LanguageResources.GetString("EnterPageEventSomeExceptionInformation"));

					mView.MovePrevious();
				}
			}
			finally
			{
				mView.UpdateButtons();
			}
		}

		/// <summary>
		/// Also called with values set directly elsewhere; the page receives whatever maximum the
		/// model reports.
		/// </summary>
		private void OnProgressMaxLengthChangedEvent(object sender, EventArg<int> e)
		{
			if (e != null)
			{
				mProgressPage.ProgressMax = e.Data;
			}
		}

		/// <summary>
		/// Only ServiceMessage payloads are acted on. Info, Alert and Error open modal boxes with
		/// matching icons, using the product name when the title is empty. Message updates the
		/// progress page text with the event's percentage, and Debug only writes to the log.
		/// </summary>
		private void OnProgressChangedEvent(object sender, ProgressChangedEventArgs e)
		{
			if (e == null)
			{
				return;
			}
			if (e.UserState is ServiceMessage progressMessage)
			{
				switch (progressMessage.MessageType)
				{
					case ServiceMessageImportance.Info:
						MessageBox.Show(Application.OpenForms[0], $"{progressMessage.Subtitle} {progressMessage.Message}", progressMessage.Title == string.Empty ? Application.ProductName : progressMessage.Title, MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
						break;
					case ServiceMessageImportance.Alert:
						MessageBox.Show(Application.OpenForms[0], $"{progressMessage.Subtitle} {progressMessage.Message}", progressMessage.Title == string.Empty ? Application.ProductName : progressMessage.Title, MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
						break;
					case ServiceMessageImportance.Message:
						mProgressPage.ProgressAndStatusEventArgs = new ProgressChangedEventArgs(e.ProgressPercentage, progressMessage.Message);
						break;
					case ServiceMessageImportance.Debug:
						TORVATRALog.Info(progressMessage.Message);
						break;
					case ServiceMessageImportance.Error:
						MessageBox.Show(Application.OpenForms[0], $"{progressMessage.Subtitle} {progressMessage.Message}", progressMessage.Title == string.Empty ? Application.ProductName : progressMessage.Title, MessageBoxButtons.OK, MessageBoxIcon.Hand);
						break;
					default:
						break;
				}
			}
		}

		/// <summary>
		/// Each branch reacts to leaving that page. For example, leaving the add-models page starts
		/// the install and leaving the remove page starts the uninstall. A null page means the
		/// first enter after setup.
		/// </summary>
		private void EnterPagePreChange()
		{
			if (mActualPage == null)
			{
				EnterPagePreChangeNoPage();
				return;
			}
			else if (mActualPage is AddSelectSourcePage)
			{
				EnterPagePreChangeAddSourcePage();
			}
			else if (mActualPage is RemoveSelectModelsPage removeSelectPage)
			{
				EnterPagePreChangeRemoveSelectPage(removeSelectPage);
			}
			else if (mActualPage is AddSelectModelsPage addSelectPage)
			{
				EnterPagePreChangeAddSelectPage(addSelectPage);
			}
			else if (mActualPage is ImportSelectFilePage)
			{
				EnterPagePreChangeImportSelectPage();
			}
			else if (mActualPage is ExportSelectFilePage exportSelectFilePage)
			{
				EnterPagePreChangeExportFilePage(exportSelectFilePage);
			}
			else if (mActualPage is ExportStartCreatePage exportStartCreatePage)
			{
				EnterPagePreChangeExportCreate(exportStartCreatePage);
			}
			else if (mActualPage is ImportStartAddPage)
			{
				EnterPagePreChangeImportAddPage();
			}
			else if (mActualPage is IndexModelsPage)
			{
				EnterPagePreChangeImportModelsPage();
			}
			else if (mActualPage is WelcomePage)
			{
				EnterPagePreChangeWelcomePage();
			}
		}

		/// <summary>
		/// Starts a user-driver listing only if List was recorded, as OnViewLanguageChanged does.
		/// Leaving Welcome otherwise starts nothing.
		/// </summary>
		private void EnterPagePreChangeWelcomePage()
		{
			if (mActualOperation == TORVATRAOperation.List)
			{
				mModel.StartListUserDriver();
			}
		}

		/// <summary>
		/// Leaving the source page starts either an install from the chosen template or a listing
		/// of the chosen source. In both cases the model's out arguments replace mActualOperation
		/// and mNextOperation with the operation it actually started and the one to follow, such as
		/// an access check followed by the real work.
		/// </summary>
		private void EnterPagePreChangeAddSourcePage()
		{
			AddSelectSourcePage addSelectSource = (AddSelectSourcePage)mActualPage;

			// In the template branch a pending mListCanceling is cleared, but the template install
			// is still started below.
			if (addSelectSource.Source == AddSelectSourcePage.SourceTypeEnum.Template)
			{
				if (!mListCanceling)
				{
					mActualOperation = TORVATRAOperation.Install;
				}
				else
				{
					mListCanceling = false;
					mActualOperation = TORVATRAOperation.None;
				}
				mInstalationFromTemplate = true;
				mTemplateName = addSelectSource.SelectedTemplatePhisicalName;
				mModel.StartInstallDataModelsFromTemplate(addSelectSource.SelectedTemplatePhisicalName, out mActualOperation, out mNextOperation);
			}
			else
			{
				// A listing after a failed server parse is skipped: the flag is consumed and the
				// method returns with no operation, so entering the progress page returns to
				// Welcome.
				if (!mListCanceling)
				{
					mActualOperation = TORVATRAOperation.List;
				}
				else
				{
					mListCanceling = false;
					mActualOperation = TORVATRAOperation.None;
					return;
				}
				mInstalationFromTemplate = false;
				// Start list it for users selection. (Prompt log in form if needed)
				mModel.StartListFolderDriver(true, out mActualOperation, out mNextOperation);
			}
		}

		/// <summary>
		/// First enter after setup: only with valid folders and a running service, it forgets any
		/// CDM path and lists the installed models.
		/// </summary>
		private void EnterPagePreChangeNoPage()
		{
			if (mAreStudioDirectoriesValid && mIsTorvatraComAvailable)
			{
				mCDMFilePath = string.Empty;
				// Start serching user folder driver.
				mActualOperation = TORVATRAOperation.List;
				mModel.StartListUserDriver();
			}
		}

		/// <summary>
		/// Builds the uninstall set from the checked nodes of the remove tree. Only types that are
		/// not null and marked Selected count. Every other installed element goes into the
		/// non-selected list.
		/// </summary>
		private void EnterPagePreChangeRemoveSelectPage(RemoveSelectModelsPage removeSelectPage)
		{
			// Clear collections.
			mSelectedElements.Clear();
			mNonSelectedElements.Clear();
			mAllElements.Clear();

			// Gathering selected elements.
			foreach (TreeElement node in ((DMAbstractModel)removeSelectPage.TreeListView.Model).SelectedNodes)
			{
				List<IType> types = node.Types;

				if (types != null && types.Count > 0)
				{
					foreach (IType type in types)
					{
						if (type != null && type.Selected)
						{
							mSelectedElements.Add(type);
						}
					}
				}
			}

			// Gathering not selected elements.
			foreach (IElement element in mModel.UserList)
			{
				if (element is IType type && !mSelectedElements.Contains(type))
				{
					mNonSelectedElements.Add(type);
				}
			}
			// If no installed element that is related, not required and still unselected remains,
			// no related model stays behind. All required elements are then selected and removed
			// too. Example: with related elements A and B both checked, required element R is
			// added to the uninstall.
			if (!mModel.UserList.Exists(e => !(e as IType).IsRequired() && !e.Selected && (e as IType).IsRelated()))
			{
				List<IElement> required = mModel.UserList.FindAll(e => (e as IType).IsRequired());
				required.ForEach(e => e.Selected = true);
				mSelectedElements.AddRange(required);
			}

			if (mSelectedElements.Count > 0)
			{
				// Repeats that rule against the gathered set: when a related element is being
				// removed and no other related, non-required element would remain installed, the
				// required elements are added.
				bool selectedIsAutoSelected = mSelectedElements.Exists(e => (e as IType).IsRelated());

				bool exists = mModel.UserList.Exists(e => (e as IType).IsRelated() && !(e as IType).IsRequired() && !mSelectedElements.Contains(e));
				if (selectedIsAutoSelected && !exists)
				{
					//load required
					List<IElement> required = mModel.UserList.FindAll(e => (e as IType).IsRequired());
					required.ForEach(e => e.Selected = true);
					mSelectedElements.AddRange(required);
				}

				mSelectedModelFiles.Clear();
				mNonSelectedModelFiles.Clear();

				// Selected elements give their selected files and remaining elements their
				// unselected files. The model receives both lists, so it knows what is removed and
				// what stays.
				foreach (IType type in mSelectedElements)
				{
					mSelectedModelFiles.AddRange(type.SelectedModelFilesAsReadOnly);
				}

				// If nothing ended up selected, no uninstall starts and mActualOperation keeps its
				// previous value.
				foreach (IType type in mNonSelectedElements)
				{
					mNonSelectedModelFiles.AddRange(type.NotSelectedModelFilesAsReadOnly);
				}

				mActualOperation = TORVATRAOperation.Uninstall;
				TORVATRALog.Info(LanguageResources.GetString("UninstallDataModels"));
				TORVATRALog.Info($"{LanguageResources.GetString("Uninstalling")} {mSelectedModelFiles.Count} {LanguageResources.GetString("ModelFiles")}...");

				// Start uninstall operation.
				mModel.StartUninstallUserDriver(mSelectedModelFiles.GetModelFiles(), mNonSelectedModelFiles.GetModelFiles());
			}
		}

		/// <summary>
		/// Leaving the add-models page with a non-empty selection starts the install. It uses only
		/// the files that pass the selected-models install predicate, plus mCDMFilePath, which is
		/// empty unless the models came from a DMA file.
		/// </summary>
		private void EnterPagePreChangeAddSelectPage(AddSelectModelsPage addSelectPage)
		{
			// Fill in selected elements.
			FillInSelectedElements(addSelectPage, false);

			if (mSelectedElements.Count > 0)
			{
				// Clear collections.
				mSelectedModelFiles.Clear();

				// Gathering selected model files.
				foreach (IType type in mSelectedElements)
				{
					mSelectedModelFiles.AddRange(type.ModelFiles.FindAll(TORVATRA.Driver.Common.Predicates.AllowToInstallSelectedModels()));
				}

				// Start install operation.
				// Store the operation.
				mActualOperation = TORVATRAOperation.Install;

				// Start install.
				mModel.StartInstallFolderDriver(mSelectedModelFiles.GetModelFiles(), mCDMFilePath);
			}
		}

		/// <summary>
		/// Reading only starts when a file was chosen on leave. The progress maximum is set to -1
		/// before the model starts, and the out arguments may record an access check with ReadCDM
		/// as the follow-up.
		/// </summary>
		private void EnterPagePreChangeImportSelectPage()
		{
			if (!string.IsNullOrEmpty(mCDMFilePath))
			{
				mProgressPage.ProgressMax = -1;
				mModel.StartReadCDMFolderDriver(mCDMFilePath, true, out mActualOperation, out mNextOperation);
			}
		}

		/// <summary>
		/// Writes the user's comment into the comment file inside the user driver's default index
		/// folder. FileMode.Create replaces an older comment, and Users group permissions are then
		/// added. Any failure is logged and shown, and the export continues without a comment.
		/// </summary>
		private void EnterPagePreChangeExportFilePage(ExportSelectFilePage exportFilePage)
		{
			try
			{
				Commons.IndexPath = Commons.DefaultIndexPath;
				Commons.IndexFileName = Commons.DefaultIndexFileName;
				string commentFile = Path.Combine(mModel.DefaultIndexFolder, Settings.Default.CommentFileName);
				commentFile = Path.Combine(mModel.UserDriverPath, commentFile);

				// The index location is reset to the defaults first, because an earlier folder or
				// server source may have changed the shared Commons values.
				using (FileStream fileStream = new FileStream(commentFile, FileMode.Create, FileAccess.Write))
				{
					using (StreamWriter streamWriter = new StreamWriter(fileStream))
					{
						streamWriter.Write(exportFilePage.CDMFileUserComment);
					}
				}
				DirectoryPermissionTool.AddUsersGroupPermissions(commentFile, false);
			}
			catch (Exception ex)
			{
				TORVATRALog.Debug("Exception occured during creating of commnet file: " + ex.ToString());
				TORVATRAWizard.ShowErrorBox(
					LanguageResources.GetString("UserCommentError"),
					LanguageResources.GetString("UnableAddUserComment"),
					LanguageResources.GetString("CompressedDatamodelFileCreatedWitoutComment"));
			}

			// Stored even when writing the comment failed, so the export start page and the
			// creation step get the chosen target.
			mCDMFilePath = exportFilePage.CDMFilePath;
		}

		/// <summary>
		/// Gathers the export set from the nodes checked on the export tree and marks each type
		/// Selected. If any of them is related, the required installed elements are added. The
		/// selected model files of all these elements form the export.
		/// </summary>
		private void EnterPagePreChangeExportCreate(ExportStartCreatePage exportCreatePage)
		{
			// Clear collections.
			mSelectedElements.Clear();
			mNonSelectedElements.Clear();
			mAllElements.Clear();

			// Gathering selected elements.
			foreach (TreeElement node in ((DMAbstractModel)exportCreatePage.SelectedModels.Model).SelectedNodes)
			{
				List<IType> types = node.Types;

				if (types != null && types.Count > 0)
				{
					foreach (IType type in types)
					{
						if (type != null)
						{
							type.Selected = true;
							mSelectedElements.Add(type);
						}
					}
				}
			}
			if (mSelectedElements.Exists(e => (e.Selected = true) && (e as IType).IsRelated()))
			{
				//load required
				List<IElement> required = mModel.UserList.FindAll(e => (e as IType).IsRequired());
				required.ForEach(e => e.Selected = true);
				mSelectedElements.AddRange(required);
			}

			// mNonSelectedElements was just cleared, so mAllElements ends up holding exactly the
			// selected elements.
			mAllElements.AddRange(mNonSelectedElements);
			mAllElements.AddRange(mSelectedElements);

			// Gathering selected model files.
			mSelectedModelFiles.Clear();
			mNonSelectedModelFiles.Clear();

			foreach (IType type in mAllElements)
			{
				mSelectedModelFiles.AddRange(type.SelectedModelFilesAsReadOnly);
			}

			// The maximum is reset before the start call, which may record an access check first
			// with CreateCDM as the follow-up.
			mProgressPage.ProgressMax = -1;

			// Start createCDM operation.
			mModel.StartCreateCDMUserDriver(mSelectedModelFiles.GetModelFiles(), mCDMFilePath, compatibleWithV32, true, out mActualOperation, out mNextOperation);
		}

		/// <summary>
		/// A DMA import installs every imported model: all are marked Selected and every file
		/// passing the general install predicate is included.
		/// </summary>
		private void EnterPagePreChangeImportAddPage()
		{
			// Gathering selected model files.
			mSelectedModelFiles.Clear();
			foreach (IType type in mModel.ImportList)
			{
				type.Selected = true;

				mSelectedModelFiles.AddRange(type.ModelFiles.FindAll(TORVATRA.Driver.Common.Predicates.AllowToInstall()));
			}

			mActualOperation = TORVATRAOperation.Install;
			mModel.StartInstallFolderDriver(mSelectedModelFiles.GetModelFiles(), mCDMFilePath);
		}

		/// <summary>
		/// The recorded Index value is replaced through the out arguments by whatever the model
		/// starts, which can be an access check with Index as the follow-up.
		/// </summary>
		private void EnterPagePreChangeImportModelsPage()
		{
			mActualOperation = TORVATRAOperation.Index;

			TORVATRALog.Info(LanguageResources.GetString("ScanningSelectedFolder"));
			TORVATRALog.Info($"{LanguageResources.GetString("SelectedFolder")} {mModel.FileIndexerPath}");

			mModel.StartIndexRemoteDataModels(true, out mActualOperation, out mNextOperation);
		}

		/// <summary>
		/// Prepares the page now entered with data from the model, after any operation for the
		/// previous page has started.
		/// </summary>
		private void EnterPagePostChange()
		{
			ImportOptionsPage importOptionsPage = mActualPage as ImportOptionsPage;
			ImportStartAddPage importStartAddPage = mActualPage as ImportStartAddPage;
			AddSelectLanguagePage selectLanguagesPage = mActualPage as AddSelectLanguagePage;
			ExportStartCreatePage exportStartCreate = mActualPage as ExportStartCreatePage;
			ExportSelectFilePage exportSelectFile = mActualPage as ExportSelectFilePage;
			RemoveSelectModelsPage removeSelectModelsPage = mActualPage as RemoveSelectModelsPage;
			AddSelectModelsPage addSelectModelsPage = mActualPage as AddSelectModelsPage;
			ExportSelectLanguagePage exportSelectLanguagePage = mActualPage as ExportSelectLanguagePage;

			if (selectLanguagesPage != null)
			{
				EnterPagePostChangeAddSelectLanguagePage(selectLanguagesPage);
			}
			else if (removeSelectModelsPage != null)
			{
				EnterPagePostChangeRemoveSelectModelsPage(removeSelectModelsPage);
			}
			else if (addSelectModelsPage != null)
			{
				EnterPagePostChangeAddSelectModelsPage(addSelectModelsPage);
			}
			else if (importOptionsPage != null)
			{
				EnterPagePostChangeImportOptionsPage(importOptionsPage);
			}
			else if (exportSelectFile != null)
			{
				EnterPagePostChangeExportSelectFilePage(exportSelectFile);
			}
			else if (exportStartCreate != null)
			{
				EnterPagePostChangeExportStartCreatePage(exportStartCreate);
			}
			else if (importStartAddPage != null)
			{
				EnterPagePostChangeImportStartAddPage(importStartAddPage);
			}
			else if (exportSelectLanguagePage != null)
			{
				EnterPagePostChangeExportSelectLanguagePage(exportSelectLanguagePage);
			}

			// Entering the progress page with nothing running means the previous step started no
			// operation, for example an empty selection. The wizard then returns to Welcome
			// instead of waiting on an idle progress page.
			if (mActualPage is ProgressPage && mActualOperation == TORVATRAOperation.None)
			{
				// Go back Welcome view.	
				mView.MoveTo("Welcome");
			}
		}

		private void EnterPagePostChangeExportSelectLanguagePage(ExportSelectLanguagePage exportSelectLanguagePage)
		{
			exportSelectLanguagePage.Languages = GetAvailableLanguages(mModel.UserList);
		}
		/// <summary>
		/// Offers the imported models' languages when this page follows the import mode page, and
		/// the source listing's languages otherwise.
		/// </summary>
		private void EnterPagePostChangeAddSelectLanguagePage(AddSelectLanguagePage selectLanguagesPage)
		{
			if (!mActualPage.Previous.Equals("ImportSelectMode"))
			{
				selectLanguagesPage.Languages = GetAvailableLanguages(mModel.SourceList);
			}
			else
			{
				selectLanguagesPage.Languages = GetAvailableLanguages(mModel.ImportList);
			}
		}

		/// <summary>
		/// Applies the saved view type. If it differs, the page's view is switched. If it already
		/// matches, ViewChanged is set and a page-changed event is forced, so OnPageChangedEvent
		/// still builds the tree.
		/// </summary>
		private void EnterPagePostChangeRemoveSelectModelsPage(RemoveSelectModelsPage removeSelectModelsPage)
		{
			TreeListViewType newType = (TreeListViewType)Settings.Default.ViewType;

			if (removeSelectModelsPage.SelectedView != newType)
			{
				// Change page.
				removeSelectModelsPage.SelectedView = newType;
			}
			else
			{
				removeSelectModelsPage.ViewChanged = true;
				mView.ForcePageChangedEvent();
			}
		}

		/// <summary>
		/// Same pattern as the remove page. The forced event builds the tree only when the page's
		/// own ViewChanged flag is set, since this branch does not set it.
		/// </summary>
		private void EnterPagePostChangeAddSelectModelsPage(AddSelectModelsPage addSelectModelsPage)
		{
			TreeListViewType newType = (TreeListViewType)Settings.Default.ViewType;

			if (addSelectModelsPage.SelectedView != newType)
			{
				// Change page.
				addSelectModelsPage.SelectedView = newType;
			}
			else
			{
				mView.ForcePageChangedEvent();
			}
		}

		/// <summary>
		/// Shows the header of the read DMA file. The index version appears in red when Commons
		/// reports it is not compatible with this program.
		/// </summary>
		private void EnterPagePostChangeImportOptionsPage(ImportOptionsPage importOptionsPage)
		{
			importOptionsPage.IndexVersion = mModel.FolderDriverIndexVersion;

			if (!Commons.IsIndexVersionCompatible(mModel.FolderDriverIndexVersion))
			{
				importOptionsPage.IndexColor = Color.Red;
			}
			else
			{
				importOptionsPage.IndexColor = SystemColors.ControlText;
			}

			importOptionsPage.UserComment = mModel.FolderDriverUserComment;
			importOptionsPage.DescriptionVersion = mModel.FolderDriverDescriptionVersion;
			importOptionsPage.DMAFileName = mCDMFilePath;
		}

		/// <summary>
		/// An export needs at least one installed model; otherwise the user is told and Next stays
		/// disabled.
		/// </summary>
		private void EnterPagePostChangeExportSelectFilePage(ExportSelectFilePage exportSelectFile)
		{
			if (mModel.UserList.Count > 0)
			{
				exportSelectFile.NextEnabled = true;
			}
			else
			{
				// Show error.
				TORVATRAWizard.ShowErrorBox(
					LanguageResources.GetString("UnableToExportDataModels"),
					LanguageResources.GetString("NoDataModelsInstalling"),
					LanguageResources.GetString("InstallDataModelsToExport"));

				exportSelectFile.NextEnabled = false;
			}
		}

		/// <summary>
		/// Forcing the page-changed event with ViewChanged set makes OnPageChangedEvent fill the
		/// selection tree from the installed models.
		/// </summary>
		private void EnterPagePostChangeExportStartCreatePage(ExportStartCreatePage exportStartCreate)
		{
			exportStartCreate.ExportFilePath = mCDMFilePath;

			exportStartCreate.ViewChanged = true;
			mView.ForcePageChangedEvent();
		}

		/// <summary>
		/// Lists every imported model with its sorted languages (without lang_ind) and the
		/// description of its first group as the supplier. Rows of models with a file in the
		/// CannotInstall state are coloured and get that first file's message as tooltip.
		/// </summary>
		private void EnterPagePostChangeImportStartAddPage(ImportStartAddPage importStartAddPage)
		{
			// Shortcut.
			ListView listView = importStartAddPage.ModelsListView;

			importStartAddPage.InstallSize = 0;

			listView.Items.Clear();
			// Despite its name, this stays true only while every model has a blocked file.
			// Example: one blocked and one clean model set it to false, so Next is enabled. All
			// blocked, or an empty import list, keeps Next disabled.
			bool allInstallable = true;
			foreach (IType type in mModel.ImportList)
			{
				List<string> availableLanguages = new List<string>();
				foreach (string lang in type.AvalibleLanguagesAsReadOnlyStrings)
				{
					if (lang != "lang_ind")
					{
						availableLanguages.Add(lang.Trim());
					}
				}

				// The languages are sorted and joined with spaces before display, so the column
				// order does not depend on the model's list order.
				availableLanguages.Sort();
				string languages = string.Empty;
				foreach (string language in availableLanguages)
				{
					languages += language + " ";
				}

				string supplier = string.Empty;
				ReadOnlyCollection<IGroupDescription> supplierGroups = type.GroupListAsReadOnly;
				if (supplierGroups != null && supplierGroups.Count > 0)
				{
					supplier = type.GroupListAsReadOnly[0].Description;
				}

				ListViewItem item = new ListViewItem(
				new string[]
				{
					type.Name,
					languages.Trim(),
					supplier
				});

				List<IModelFile> cannotInstallFiles = type.ModelFiles.FindAll(TORVATRA.Driver.Common.Predicates.ModelFileWithState(DataModelStateEnum.CannotInstall));

				if (cannotInstallFiles.Count > 0)
				{
					item.ForeColor = (ControlHelper.GetTextBrushFromDataModelState(DataModelStateEnum.CannotInstall) as SolidBrush).Color;
					item.ToolTipText = Commons.TryGetMessagesFromLanguageKey(cannotInstallFiles[0].CannotInstallMessage);
				}
				else
				{
					allInstallable = false;
				}

				listView.Items.Add(item);

				// Count the Model size.
				if (!type.Counted)
				{
					type.Counted = true;
					importStartAddPage.InstallSize += type.Size;
				}

				if (type.Parent != null && !type.Parent.Counted)
				{
					type.Parent.Counted = true;
					importStartAddPage.InstallSize += type.Parent.NotVersionedFileSize;
				}
			}
			importStartAddPage.NextEnabled = !allInstallable;
		}

		/// <summary>
		/// User operation end event handler.
		/// </summary>
		/// <param name="sender">The sender of the event.</param>
		/// <param name="e">Event arguments.</param>
		private void OnEndOperationEvent(object sender, OperationCompletedEventArgs e)
		{
			// Runs for every model completion. Deferred cancel actions run first: a pending close
			// moves to Welcome and closes the form, and a pending return moves to Welcome. After
			// such a cancel mActualOperation is usually None, so the switch below routes nothing.
			if (mCloseAfterCancel)
			{
				mCloseAfterCancel = false;
				mView.MoveTo("Welcome");
				mView.Close();
			}
			if (mReturnAfterCancel)
			{
				mReturnAfterCancel = false;
				mView.MoveTo("Welcome");
			}
			// Dispatches on the operation recorded when it was started. A completion for an
			// operation recorded under another value would reach the wrong handler, so every start
			// must set mActualOperation.
			switch (mActualOperation)
			{
				case TORVATRAOperation.List:
					OnEndList(e.Result, e.Data);
					break;
				case TORVATRAOperation.Index:
					OnEndIndex(e.Result, e.Data);
					break;
				case TORVATRAOperation.Uninstall:
					OnEndUninstall(e.Result, e.Data);
					break;
				case TORVATRAOperation.Install:
					OnEndInstall(e.Result, e.Data);
					break;
				case TORVATRAOperation.CreateCDM:
					OnEndCreateCDM(e.Result, e.Data);
					break;
				case TORVATRAOperation.ReadCDM:
					OnEndReadCDM(e.Result, e.Data);
					break;
				case TORVATRAOperation.CheckAccess:
					OnEndCheckAccess(e.Result, e.Data);
					break;
				// A credentials update is followed by the same access evaluation as a plain access
				// check.
				case TORVATRAOperation.SetCredentials:
					OnEndCheckAccess(e.Result, e.Data);
					break;
				default:
					break;
			}
			// Any completion ends a cancel phase and refreshes the buttons, including after an
			// install or uninstall that CheckWorkers made the cancel wait for.
			mIsCanceling = false;
			mView.UpdateButtons();
		}

		/// <summary>
		/// Continues the chain after an access check or credentials update. With access granted it
		/// starts the deferred mNextOperation. With access denied it prompts for credentials and
		/// retries through SetCredentials. After refusal or too many prompts it gives up through
		/// CancelAccessOperation.
		/// </summary>
		private void OnEndCheckAccess(bool result, ServiceMessageErrorType? errorData)
		{
			mActualOperation = TORVATRAOperation.None;
			if (result)
			{
				mProgressPage.ProgressMax = 100;
				// Asks the model for the stored result of the check. A granted result starts the
				// real operation with a fresh progress range of 100.
				bool? accessResult = mModel.GetAccessResultByOperationId();
				if (accessResult.Value)
				{
					//if everything is OK move to selected or next operation
					switch (mNextOperation)
					{
						//start reading cdm operation
						case TORVATRAOperation.ReadCDM:
							mActualOperation = TORVATRAOperation.ReadCDM;
							// Log message.
							TORVATRALog.Info(LanguageResources.GetString("ReadingDMAFile"));
							// The import path is set to the DMA file's folder before the read
							// starts.
							mModel.ImportPath = Path.GetDirectoryName(mCDMFilePath);
							// Start ReadCDM operation.
							mModel.StartReadCDMFolderDriver(mCDMFilePath);
							break;

						case TORVATRAOperation.CreateCDM:
							mActualOperation = TORVATRAOperation.CreateCDM;
							// Log message.
							TORVATRALog.Info(LanguageResources.GetString("CreateDMAFile"));
							TORVATRALog.Info(LanguageResources.GetString("DMAFile") + $" {mCDMFilePath}");
							// Start createCDM operation.
							mModel.StartCreateCDMUserDriver(mSelectedModelFiles.GetModelFiles(), mCDMFilePath, compatibleWithV32);
							break;
						case TORVATRAOperation.List:
							mActualOperation = TORVATRAOperation.List;
							mModel.StartListFolderDriver();
							break;
						case TORVATRAOperation.Index:
							mActualOperation = TORVATRAOperation.Index;
							mModel.StartIndexRemoteDataModels();
							break;
						// A deferred install is only resumed for template installs; any other
						// Install follow-up starts nothing here.
						case TORVATRAOperation.Install:
							if (mInstalationFromTemplate)
							{
								mActualOperation = TORVATRAOperation.Install;
								mModel.StartInstallDataModelsFromTemplate(mTemplateName);
							}
							break;
						default:
							break;
					}
					// Reached only when access was granted. The denied branch keeps mNextOperation
					// so a retry continues the same operation.
					mNextOperation = TORVATRAOperation.None;
				}
				else
				{
					//try to connect again if number of tryes is lower than MaxLoginTryCount
					if (mLoginTryCount < MaxLoginTryCount)
					{
						// Prompts while fewer than three accepted prompts were counted. Example:
						// counts 0, 1 and 2 each allow a dialog, and after the third OK the count
						// is 3, so the next denial goes to CancelAccessOperation.
						using (AuthorizationDialog form = new AuthorizationDialog(true))
						{
							if (form.ShowDialog() == DialogResult.OK)
							{
								//if user set credentials start connecting with new credintails
								RemoteCredential newCredentials = new RemoteCredential()
								{
									AuthObject = new StdAuthData(form.UserName, form.Password)
								};
								// The new credentials go to the model together with the file or
								// template the follow-up needs. The completion comes back as
								// SetCredentials, which returns to this method.
								mLoginTryCount++;
								mProgressPage.ProgressMax = -1;
								switch (mNextOperation)
								{
									//start reading cdm operation
									case TORVATRAOperation.ReadCDM:
										mActualOperation = TORVATRAOperation.SetCredentials;
										mModel.StartSetServiceCredentials(newCredentials, mCDMFilePath);
										break;

									case TORVATRAOperation.CreateCDM:
										mActualOperation = TORVATRAOperation.SetCredentials;
										mModel.StartSetServiceCredentials(newCredentials, mCDMFilePath);
										break;
									case TORVATRAOperation.List:
										mActualOperation = TORVATRAOperation.SetCredentials;
										mModel.StartSetServiceCredentialsForListing(newCredentials);
										break;
									case TORVATRAOperation.Index:
										mActualOperation = TORVATRAOperation.SetCredentials;
										mModel.StartSetServiceCredentialsForIndexing(newCredentials);
										break;
									case TORVATRAOperation.Install:
										if (mInstalationFromTemplate)
										{
											mActualOperation = TORVATRAOperation.SetCredentials;
											mModel.StartSetServiceCredentials(newCredentials, mTemplateName);
										}
										break;
									default:
										break;
								}

								return;
							}
						}
					}
					//if number of tryes rised or user dissmiss attampt then show error and emtpy operation
					CancelAccessOperation(errorData);
				}
			}
			else
			{
				//if theres was reason of cancel show error and emtpy operation
				CancelAccessOperation(errorData);
			}
		}

		/// <summary>
		/// Ends a failed access chain. Errors that ExceptionService handles take over navigation
		/// completely. Otherwise the retry count is reset, a login error is shown, and the wizard
		/// goes back to the file selection for an export, or one page back for anything else.
		/// </summary>
		private void CancelAccessOperation(ServiceMessageErrorType? errorData)
		{
			if (ExceptionService(errorData))
				return;

			mLoginTryCount = 0;
			MessageBox.Show(LanguageResources.GetString("ProblemWithAccessingServerResource") + System.Environment.NewLine + LanguageResources.GetString("CannotLogIntoTheServer"),
				LanguageResources.GetString("Error"), MessageBoxButtons.OK, MessageBoxIcon.Hand);
			if (mNextOperation == TORVATRAOperation.CreateCDM)
			{
				mView.MoveTo("ExportSelectFile");
			}
			else
			{
				mView.MovePrevious();
			}
		}

		/// <summary>
		/// On success it loads the DMA's comment and description version for the options page and
		/// jumps to the import mode page. Failures not handled by ExceptionService are shown and
		/// the wizard steps back.
		/// </summary>
		private void OnEndReadCDM(bool result, ServiceMessageErrorType? errorData)
		{
			if (result)
			{
				// Get comment file: compressCommentFile.txt
				mModel.GetCurrentFolderDriverUserComment();

				// Get content version description file: contentVersion.crc
				mModel.GetCurrentFolderDriverDescriptionVersion();

				// Log message.
				TORVATRALog.Info(LanguageResources.GetString("ImportFinished"));

				// Clear the operation.
				mActualOperation = TORVATRAOperation.None;

				// Go to import selection page.
				mView.MoveTo("ImportSelectMode");
			}
			else
			{
				if (!ExceptionService(errorData))
				{
					TORVATRAWizard.ShowErrorBox(
						LanguageResources.GetString("Error"),
						LanguageResources.GetString("ErrorOccuredWhilePerformingOperation"),
						LanguageResources.GetString("ReadingDMAFile"));
					mActualOperation = TORVATRAOperation.None;
					mView.MovePrevious();
				}
			}
		}

		/// <summary>
		/// On success the progress page shows Ready at 100% with an OK button, and the export path
		/// is forgotten. On failure it only returns to Welcome, with no message, and only when the
		/// progress page exists.
		/// </summary>
		private void OnEndCreateCDM(bool result, ServiceMessageErrorType? errorData)
		{
			if (result)
			{
				// Log message.
				TORVATRALog.Info(LanguageResources.GetString("ExportFinished"));

				// Clear the operation.
				mActualOperation = TORVATRAOperation.None;

				mProgressPage.Status = LanguageResources.GetString("Ready");
				mProgressPage.ProgressMax = 100;
				mProgressPage.ProgressPercentage = 100;
				mCDMFilePath = string.Empty;
				mProgressPage.CancelText = LanguageResources.GetString("OK");

				mView.UpdateButtons();
			}
			else if (mProgressPage != null)
			{
				// Clear the operation.
				mActualOperation = TORVATRAOperation.None;

				// Go back Welcome view.	
				mView.MoveTo("Welcome");
			}
		}

		/// <summary>
		/// Handles the end of every listing. After install, uninstall, an import or a template
		/// install, the listing is the final refresh, so the progress page shows Ready with an OK
		/// button. On startup it may pick up a DMA or CDM file from the command line. After a
		/// source listing it advances to the language or models page.
		/// </summary>
		private void OnEndList(bool result, ServiceMessageErrorType? errorData)
		{
			mActualOperation = TORVATRAOperation.None;

			if (result)
			{
				// The page before the progress page tells which flow just finished. OnEndInstall
				// and OnEndUninstall start this listing after their work.
				if (mActualPage.Previous.Equals("RemoveSelectModels") || mActualPage.Previous.Equals("AddSelectModels") || mActualPage.Previous.Equals("ImportStartInfo") || (mActualPage.Previous.Equals("AddSelectSource") && mInstalationFromTemplate))
				{
					mProgressPage.Status = LanguageResources.GetString("Ready");
					mProgressPage.ProgressMax = 100;
					mProgressPage.ProgressPercentage = 100;
					mProgressPage.PreviousEnabled = true;
					mProgressPage.PreviousVisible = true;
					mProgressPage.CancelText = LanguageResources.GetString("OK");
					mView.UpdateButtons();
				}
				else
				{
					// Only on the first listing, with no previous page and no driver path set yet,
					// are command-line arguments checked. The first argument ending in .dma or
					// .cdm (any case) decides the action, and the method returns.
					if (string.IsNullOrEmpty(mActualPage.Previous) && string.IsNullOrEmpty(mModel.FolderDriverPath))
					{
						mActualOperation = TORVATRAOperation.None;
						string[] commandLineArgs = System.Environment.GetCommandLineArgs();
						foreach (string arg in commandLineArgs)
						{
							if (arg.EndsWith(".dma", StringComparison.InvariantCultureIgnoreCase))
							{
								mCDMFilePath = arg;
								// An existing DMA file is read at once. A missing one pre-fills
								// the import file page and shows it, so the user can correct the
								// path.
								if (File.Exists(mCDMFilePath))
								{
									mActualOperation = TORVATRAOperation.ReadCDM;

									// Log message.
									TORVATRALog.Info(LanguageResources.GetString("ReadingDMAFile"));
									mModel.ImportPath = Path.GetDirectoryName(mCDMFilePath);
									mModel.StartReadCDMFolderDriver(mCDMFilePath);
								}
								else
								{
									((ImportSelectFilePage)mView.GetPage("ImportSelectFile")).DMAFilePath = mCDMFilePath;
									mView.MoveTo("ImportSelectFile");
								}
								return;
							}
							if (arg.EndsWith(".cdm", StringComparison.InvariantCultureIgnoreCase))
							{
								AddSelectSourcePage addSelectPage = (AddSelectSourcePage)mView.GetPage("AddSelectSource");
								Commons.IndexPath = Commons.DefaultIndexPath;
								Commons.IndexFileName = Commons.DefaultIndexFileName;
								// For a CDM argument the index is expected under the argument's
								// own folder at the default index location. The driver root is
								// then taken two levels above that index file, as for a manually
								// chosen local folder.
								addSelectPage.LocalFolderPath = Path.Combine(Path.Combine(Path.GetDirectoryName(arg), Commons.IndexPath), Commons.IndexFileName);
								addSelectPage.Source = AddSelectSourcePage.SourceTypeEnum.LocalFolder;
								// The folder listing starts only when the index file exists and
								// the page confirms the data models folder. Otherwise the user
								// lands on the source page with the path pre-filled.
								if (File.Exists(addSelectPage.LocalFolderPath) && addSelectPage.DataModelsFolderExist(addSelectPage.LocalFolderPath))
								{
									mCDMFilePath = string.Empty;
									mModel.FolderDriverPath = Path.GetDirectoryName(Path.GetDirectoryName(addSelectPage.LocalFolderPath));
									Commons.IndexPath = Directory.GetParent(addSelectPage.LocalFolderPath).Name;
									Commons.IndexFileName = Path.GetFileName(addSelectPage.LocalFolderPath);
									if (!string.IsNullOrEmpty(mModel.FolderDriverPath))
									{
										mActualOperation = TORVATRAOperation.List;
										mModel.StartListFolderDriver();
									}
									else
									{
										mView.MoveTo("AddSelectSource");
									}
								}
								else
								{
									mView.MoveTo("AddSelectSource");
								}
								return;
							}
						}
					}

					if (mActualPage.Next.Equals("AddSelectLanguage"))
					{
						// When the source offers no languages, the language page is skipped and
						// Previous is hidden on the models page. Otherwise Previous is shown and
						// the wizard advances to the language page.
						if (GetAvailableLanguages(mModel.SourceList) == null || GetAvailableLanguages(mModel.SourceList).Count == 0)
						{
							// Revert PreviousVisible.
							((TORVATRA.Wizard.Base.WizardPageBase)mView.GetPage("AddSelectModels")).PreviousVisible = false;

							// Go directly to the next page.
							mView.MoveTo("AddSelectModels");
						}
						else
						{
							// Revert PreviousVisible.
							((TORVATRA.Wizard.Base.WizardPageBase)mView.GetPage("AddSelectModels")).PreviousVisible = true;
							mView.MoveNext();
						}
						mActualOperation = TORVATRAOperation.None;
					}
					else
					{
						// Other listings advance to the next page, except while the automatic
						// re-index runs; its completion handles the progress page instead.
						if (!mIndexNeeded)
						{
							mView.MoveNext();
						}
					}
				}
			}
			else
			{
				// An invalid path first steps back, or moves to Welcome from the first page.
				// ExceptionService below also handles this value and moves to Welcome, so the
				// wizard ends on Welcome either way.
				if (errorData == ServiceMessageErrorType.InvalidPathException)
				{
					mActualOperation = TORVATRAOperation.None;
					if (!string.IsNullOrEmpty(mView.ActualPage.Previous))
					{
						mView.MovePrevious();
					}
					else
					{
						mView.MoveTo("Welcome");
					}
				}
				// Errors that ExceptionService does not know are shown, and ShowError also cancels
				// the model and returns to Welcome.
				if (!ExceptionService(errorData))
				{
					ShowError(
					LanguageResources.GetString("Error"),
					LanguageResources.GetString("ErrorOccuredWhilePerformingOperation"),
					LanguageResources.GetString("ListDataModels"));
				}
			}
		}

		/// <summary>
		/// The re-index flag is cleared on success and on failure, which allows cancel and page
		/// advancing again.
		/// </summary>
		private void OnEndIndex(bool result, ServiceMessageErrorType? errorData)
		{
			mIndexNeeded = false;
			if (result)
			{
				// Clear the operation.
				mActualOperation = TORVATRAOperation.None;

				mProgressPage.Status = LanguageResources.GetString("Ready");
				mProgressPage.ProgressMax = 100;
				mProgressPage.ProgressPercentage = 100;
				mProgressPage.CancelText = LanguageResources.GetString("OK");
				mView.UpdateButtons();
			}
			else
			{
				if (!ExceptionService(errorData))
				{
					ShowError(
						LanguageResources.GetString("Error"),
						LanguageResources.GetString("ErrorOccuredWhilePerformingOperation"),
						LanguageResources.GetString("IndexingDataModels"));
				}
			}
		}

		/// <summary>
		/// A successful uninstall is followed by a fresh listing of installed models. OnEndList
		/// then sees the remove page before the progress page and shows the Ready state.
		/// </summary>
		private void OnEndUninstall(bool result, ServiceMessageErrorType? errorData)
		{
			if (result)
			{
				// Forget CDM file.
				mCDMFilePath = string.Empty;

				// Start search user driver.
				mActualOperation = TORVATRAOperation.List;
				mModel.StartListUserDriver();
			}
			else
			{
				// Present problem.
				if (!ExceptionService(errorData))
				{
					ShowError(
						LanguageResources.GetString("Error"),
						LanguageResources.GetString("ErrorOccuredWhilePerformingOperation"),
						LanguageResources.GetString("UninstallDataModels"));
				}
			}
		}

		/// <summary>
		/// Like uninstall, a successful install ends with a user-driver listing that shows the
		/// Ready state. Failures that ExceptionService does not handle step back one page.
		/// </summary>
		private void OnEndInstall(bool result, ServiceMessageErrorType? errorData)
		{
			if (result)
			{
				// Forget CDM file.
				mCDMFilePath = string.Empty;

				// Start search user driver.
				mActualOperation = TORVATRAOperation.List;
				mModel.StartListUserDriver();
			}
			else
			{
				if (!ExceptionService(errorData.Value))
				{
					mView.MovePrevious();
					mActualOperation = TORVATRAOperation.None;
				}
			}
		}

		/// <summary>
		/// Shows an information box owned by the first open form, titled with the product name.
		/// </summary>
		private static void ShowMessage(string message)
		{
			// Show message.
			MessageBox.Show(Application.OpenForms[0], message, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
		}

		/// <summary>
		/// Handles error codes reported by the model. A true result means it already showed what
		/// was needed and navigated, so the caller must not show its own error. Most codes clear
		/// the operation and go back one page or to Welcome. A null code, or one it does not know,
		/// returns false.
		/// </summary>
		private bool ExceptionService(ServiceMessageErrorType? errorData)
		{
			if (!errorData.HasValue)
				return false;
			TORVATRALog.Debug("ExceptionService: " + errorData.Value.ToString());
			// When the service is busy, the running operation's type and progress are shown if it
			// has an id. The wizard steps back, or closes when on the first page.
			if (errorData.Value == ServiceMessageErrorType.ServiceIsBusyWithOtherOperation)
			{
				string operationId = string.Empty;
				string operationType = string.Empty;
				int operationProgress = 0;
				operationId = mModel.GetRunningOperationId();
				if (!string.IsNullOrEmpty(operationId))
				{
					operationProgress = mModel.GetRunningOperationProgress(operationId);
					operationType = mModel.GetRunningOperationTypeMessage(operationId);
				}

				mActualOperation = TORVATRAOperation.None;
				TORVATRAWizard.ShowErrorBox(
					LanguageResources.GetString("Error"),
					LanguageResources.GetString("ServiceIsBusy"),
					$"{LanguageResources.GetString("OperationType")}: {operationType} ({LanguageResources.GetString("Progress")}: {operationProgress})");
				if (!string.IsNullOrEmpty(mView.ActualPage.Previous))
				{
					mView.MovePrevious();
				}
				else
				{
					mView.Close();
				}
				return true;
			}
			// This case keeps mActualOperation unchanged and only navigates.
			if (errorData.Value == ServiceMessageErrorType.WindowsServiceCannotBeStarted)
			{
				TORVATRAWizard.ShowErrorBox(
					LanguageResources.GetString("Error"),
					LanguageResources.GetString("WindowsServiceCannotBeStarted"), "");

				if (!string.IsNullOrEmpty(mView.ActualPage.Previous))
				{
					mView.MovePrevious();
				}
				else
				{
					mView.MoveTo("Welcome");
				}
				return true;
			}
			// CRC and deserialization failures go to Welcome, while refused or cancelled
			// operations and failed logins go back one page.
			if (errorData.Value == ServiceMessageErrorType.CrcCheckException)
			{
				// Clear the operation.
				mActualOperation = TORVATRAOperation.None;

				// Go back Welcome view.
				mView.MoveTo("Welcome");

				return true;
			}
			if (errorData.Value == ServiceMessageErrorType.InvalidPathException)
			{
				// Clear the operation.
				mActualOperation = TORVATRAOperation.None;

				// Go back Welcome view.
				mView.MoveTo("Welcome");
				return true;
			}
			if (errorData.Value == ServiceMessageErrorType.OverWriteRefusedException)
			{
				// Clear the operation.
				mActualOperation = TORVATRAOperation.None;

				// Go back previous page.
				mView.MovePrevious();
				return true;
			}
			if (errorData.Value == ServiceMessageErrorType.OperationCanceledException)
			{
				// Clear the operation.
				mActualOperation = TORVATRAOperation.None;

				// Go back previous page.
				mView.MovePrevious();
				return true;
			}
			if (errorData.Value == ServiceMessageErrorType.OperationRefusedException)
			{
				// Clear the operation.
				mActualOperation = TORVATRAOperation.None;
				// Go back previous page.
				mView.MovePrevious();
				return true;
			}
			if (errorData.Value == ServiceMessageErrorType.DeserializationException)
			{
				// Clear the operation.
				mActualOperation = TORVATRAOperation.None;

				// Go back Welcome view.
				mView.MoveTo("Welcome");
				return true;
			}
			// Lack of space is only handled during installs, where it also ends any cancel phase.
			// For other operations the code falls through to false.
			if (errorData.Value == ServiceMessageErrorType.NoEnoughSpaceException && mActualOperation == TORVATRAOperation.Install)
			{
				// Clear the operation.
				mActualOperation = TORVATRAOperation.None;

				// Go back previous page.
				mView.MovePrevious();
				mIsCanceling = false;

				return true;
			}
			if (errorData.Value == ServiceMessageErrorType.UserCannotLogInException)
			{
				// Clear the operation.
				mActualOperation = TORVATRAOperation.None;

				// Go back previous page.
				mView.MovePrevious();
				return true;
			}
			// Access denial also cancels the model before returning to Welcome.
			if (errorData.Value == ServiceMessageErrorType.UnauthorizedAccessException)
			{
				// Clear the operation.
				mActualOperation = TORVATRAOperation.None;
				mModel.Cancel();

				// Go back Welcome view.
				mView.MoveTo("Welcome");
				return true;
			}
			return false;
		}

		/// <summary>
		/// Handles exception objects, either passed as completion data or caught from the leave and
		/// enter handlers. The return value means the same as in the error-code overload: true when
		/// it showed the error and navigated, false when the caller must report it.
		/// </summary>
		private bool ExceptionService(object dataException)
		{
			TORVATRALog.Debug("ExceptionService: " + dataException.ToString());
			// Reports the inner cause of a deserialization failure. For file errors it shows the
			// file name when the exception carries one, for XML errors the source URI, and
			// otherwise a generic message. It then returns to Welcome.
			if (dataException is DeserializationException)
			{
				Exception e = dataException as Exception;
				TORVATRALog.Debug(LanguageResources.GetString(e.Message));
				IOException ioExc = e.InnerException as IOException;
				XmlException xmlExc = e.InnerException as XmlException;
				if (ioExc != null)
				{
					string file = ioExc.Message;
					TORVATRALog.Debug(LanguageResources.GetString(ioExc.Message));
					if (ioExc is FileLoadException)
					{
						file = ((FileLoadException)ioExc).FileName;
					}
					if (ioExc is FileNotFoundException)
					{
						file = ((FileNotFoundException)ioExc).FileName;
					}
					TORVATRAWizard.ShowErrorBox(
						LanguageResources.GetString("Error"),
						LanguageResources.GetString("FileOpeningError"),
						file);
				}
				else if (xmlExc != null)
				{
					TORVATRALog.Debug(LanguageResources.GetString(xmlExc.Message));
					TORVATRAWizard.ShowErrorBox(
						LanguageResources.GetString("Error"),
						LanguageResources.GetString("ReadingXMLError"),
						xmlExc.SourceUri);
				}
				else
				{
					TORVATRAWizard.ShowErrorBox(
						LanguageResources.GetString("Error"),
						LanguageResources.GetString("CannotFindTypeData"), "");
				}

				// Clear the operation.
				mActualOperation = TORVATRAOperation.None;

				// Return to Welcome view.
				mView.MoveTo("Welcome");

				return true;
			}
			// A missing index starts an automatic index of the user driver's DataModels folder and
			// sets mIndexNeeded. It returns false without indexing when the user driver path is
			// empty.
			if (dataException is IndexNotFoundException)
			{
				// Log message.
				TORVATRALog.Error(LanguageResources.GetString("IndexFileNotFound"));
				if (string.IsNullOrEmpty(mModel.UserDriverPath))
				{
					return false;
				}
				mModel.FileIndexerPath = System.IO.Path.Combine(mModel.UserDriverPath, "DataModels");
				// Start index operation with default path.
				mActualOperation = TORVATRAOperation.Index;

				// Log message.
				TORVATRALog.Info(LanguageResources.GetString("IndexingDataModels"));
				mIndexNeeded = true;
				mModel.StartIndexingLocalDataModels();

				return true;
			}
			if (dataException is IndexVersionException)
			{
				IndexVersionException indexException = dataException as IndexVersionException;

				// Log messages.
				TORVATRALog.Info(LanguageResources.GetString("WrongIndexVersion"));

				StringBuilder sb = new StringBuilder();
				// Builds one line with the expected and found versions. That line goes to the
				// error log and to the dialog.
				sb.AppendFormat(
					"{0} {1}, {2} {3}",
					LanguageResources.GetString("ExpectedVersion"),
					indexException.ExpectedVersion,
					LanguageResources.GetString("Found"),
					indexException.FoundVersion);

				TORVATRALog.Error(sb.ToString());
				TORVATRAWizard.ShowErrorBox(
					LanguageResources.GetString("Error"),
					LanguageResources.GetString("WrongIndexVersion"),
					sb.ToString());

				// Clear the operation.
				mActualOperation = TORVATRAOperation.None;

				// Return to Welcome view.
				mView.MoveTo("Welcome");

				return true;
			}
			// Network failures go to the shared web exception handling, and then the wizard steps
			// back.
			if (dataException is WebException)
			{
				WebExceptionService.Service(dataException as WebException);

				// Clear the operation.
				mActualOperation = TORVATRAOperation.None;

				// Go back previous view.
				mView.MovePrevious();

				return true;
			}
			if (dataException is SocketException)
			{
				// Log error.
				TORVATRALog.Error(LanguageResources.GetString("ServerDontAnswer"));

				TORVATRAWizard.ShowErrorBox(
					LanguageResources.GetString("Error"),
					LanguageResources.GetString("ServerDontAnswer"),
					string.Empty);

				// Clear the operation.
				mActualOperation = TORVATRAOperation.None;

				// Go back previous view.
				mView.MovePrevious();

				return true;
			}
			// Memory exhaustion is shown with advice to free space, and the wizard steps back.
			if (dataException is OutOfMemoryException outOfMemEx)
			{
				// Log message.
				TORVATRALog.Error(outOfMemEx.Message.Trim());

				TORVATRAWizard.ShowErrorBox(
					LanguageResources.GetString("Error"),
					LanguageResources.GetString("PleaseDeleteSomeFileandTryAgain"),
					outOfMemEx.Message.Trim());

				// Clear the operation.
				mActualOperation = TORVATRAOperation.None;

				// Go back previous view.
				mView.MovePrevious();

				return true;
			}

			// The message adds the drive id for CD and fixed drives. Other drive types get only
			// the generic cancel text.
			if (dataException is CDRomNotFoundException cdNotFoundEx)
			{
				string message = LanguageResources.GetString("OperationCanceled");
				if (cdNotFoundEx.DriveType == DriveType.CDRom)
				{
					message += $" {LanguageResources.GetString("CD_ROM")}: {cdNotFoundEx.DriverID} {LanguageResources.GetString("DontAvailable")}.";
				}
				else if (cdNotFoundEx.DriveType == DriveType.Fixed)
				{
					message += $" {LanguageResources.GetString("LocalFolder")}: {cdNotFoundEx.DriverID} {LanguageResources.GetString("DontAvailable")}. {LanguageResources.GetString("ProbablyDiskHaveDismantled")}.";
				}

				// Log error.
				TORVATRALog.Error(message);

				// Show message box.				
				MessageBox.Show(
					message,
					LanguageResources.GetString("Error"),
					MessageBoxButtons.OK,
					MessageBoxIcon.Hand,
					MessageBoxDefaultButton.Button1);

				// Clear the operation.
				mActualOperation = TORVATRAOperation.None;

				// Go back Welcome view.
				mView.MoveTo("Welcome");

				return true;
			}
			// As in the error-code overload, lack of space is only handled during an install and
			// also ends any cancel phase.
			if (dataException is NotEnoughSpaceException && mActualOperation == TORVATRAOperation.Install)
			{
				// Show error.
				TORVATRAWizard.ShowErrorBox(
					LanguageResources.GetString("Error"),
					LanguageResources.GetString("ProblemWithInstallDataModels"),
					LanguageResources.GetString("NotEnoughSpaceWhileInstalling"));

				// Clear the operation.
				mActualOperation = TORVATRAOperation.None;

				// Go back previous page.
				mView.MovePrevious();
				mIsCanceling = false;

				return true;
			}

			if (dataException is UserCannotLogInException)
			{
				// Show error.
				TORVATRAWizard.ShowErrorBox(
					LanguageResources.GetString("Error"),
					LanguageResources.GetString("ProblemWithAccessingServerResource"),
					LanguageResources.GetString("CannotLogIntoTheServer"));

				// Clear the operation.
				mActualOperation = TORVATRAOperation.None;

				// Go back page.
				mView.MovePrevious();

				return true;
			}
			// A missing data models path in the registry also cancels the model before returning
			// to Welcome.
			if (dataException is DataModelPathRegistryNotFound)
			{
				// Show error.
				TORVATRAWizard.ShowErrorBox(
					LanguageResources.GetString("Error"),
					LanguageResources.GetString("RegistryEntryWithDataModelsPathIsMissing"),
					LanguageResources.GetString("MakeSureStudioIsInstalled"));

				// Clear the operation.
				mActualOperation = TORVATRAOperation.None;
				mModel.Cancel();

				// Return to Welcome view.
				mView.MoveTo("Welcome");

				return true;
			}

			// A remoting failure wrapped in a TargetInvocationException closes the active form
			// when the service no longer runs. This case still returns false, so the caller may
			// report it too.
			if (dataException is TargetInvocationException tiex && tiex.InnerException is System.Runtime.Remoting.RemotingException)
			{
				string message = string.Empty;

				if (!TORVATRAServiceProxy.Instance.IsTorvatraServiceRunning())
				{
					TORVATRAWizard.ShowErrorBox(
						LanguageResources.GetString("Error"),
						string.Empty, message);
					Form.ActiveForm.Close();
				}
			}

			return false;
		}

		/// <summary>
		/// Fallback for unhandled failures: it shows the error, clears the operation, cancels the
		/// model and returns to Welcome.
		/// </summary>
		private void ShowError(string title, string subTitle, string message)
		{
			// Show error.
			TORVATRAWizard.ShowErrorBox(title, subTitle, message);

			// Clear the operation.
			mActualOperation = TORVATRAOperation.None;
			mModel.Cancel();

			// Go back Welcome view.
			mView.MoveTo("Welcome");
		}
	}
}
