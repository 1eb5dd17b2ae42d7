/*
 * Connects IEC 103 settings files and their setting groups to two back ends: the native
 * AIec103FileDll and the .NET bridge AIec103DotNetFileDll. AIec103SettingsGroup sends per-group
 * read, write and select requests to the native library using the file id and group id. It also
 * keeps a cancel flag and a progress event. AIec103FileByDotNet sends file work to the .NET
 * bridge, except while IsOnline is set, when its overrides fall back to the base class. DV
 * operations go to the native library on the shadow file id, and the changed values are then
 * copied from the shadow file back to the .NET file. CreateStructureByBridge builds the group and
 * setting tree from the bridge, using AIec103SettingsGroupByDotNet nodes, which select through the
 * bridge and strip trailing NUL characters from their names.
 */
using System;
using System.Collections.Generic;
using System.Runtime.CompilerServices;
using System.Runtime.ExceptionServices;
using System.Runtime.InteropServices;
using System.Runtime.Versioning;
using Studio.Data.Driver.IEC103DllWrapper;
using Studio.Data.Driver.IEC103DllWrapper.File;

namespace Studio.Data.Driver.File.Iec103
{
	[Serializable]
	public partial class AIec103SettingsGroup : ASettingsGroup
	{
		/// <summary>
		/// Set to 1 by ActionCancel and to 0 by ResetCancel, both through the Cancel property.
		/// </summary>
		protected int m_iCancel;

		protected int m_iProgress;

		/// <summary>
		/// Backing delegate for ProgressChanged; handlers are combined and removed only inside the
		/// synchronized event accessors.
		/// </summary>
		private EventHandler<AProgressMonitorEventArgs> progressChangedHandlers;

		public AIec103SettingsGroup(string name, int fileId, int groupId, int columnId)
			: base(name, fileId, groupId, columnId)
		{
		}

		public AIec103SettingsGroup(int fileId, int groupId, int columnId)
			: base(fileId, groupId, columnId)
		{
		}

		/// <summary>
		/// Only this constructor zeroes the two counters explicitly; the other constructors leave
		/// them at the int default, which is also zero.
		/// </summary>
		public AIec103SettingsGroup()
		{
			m_iCancel = 0;
			m_iProgress = 0;
		}

		private void ReleaseManagedResources()
		{
		}

		/// <summary>
		/// Reads this group from the device into the native file. Returns 0 on success and -1
		/// otherwise; if the native call throws, num stays -1, so the exception is reported as an
		/// ordinary failure. The unchecked cast keeps the bit pattern, so a GroupId of -1 is passed
		/// as 4294967295.
		/// </summary>
		public unsafe int Download()
		{
			int num = -1;
			try
			{
				num = AIec103FileDll.Iec103ReadOnlineGroup(m_lFileId, unchecked((uint)base.GroupId), null);
			}
			catch (Exception ex)
			{
				System.Diagnostics.Debug.WriteLine("Studio::Data::Driver::File::Iec103::AIec103SettingsGroup::Download(): " + ex.Message);
			}
			if (0 == num)
			{
				return 0;
			}
			System.Diagnostics.Debug.WriteLine("Studio::Data::Driver::File::Iec103::AIec103SettingsGroup::Download(): AIec103FileDll::Iec103ReadOnlineGroup() failed.");
			return -1;
		}

		/// <summary>
		/// Same as Download but writes the group to the device through Iec103WriteOnlineGroup; 0
		/// means success and -1 means failure or an exception.
		/// </summary>
		public unsafe int Upload()
		{
			int num = -1;
			try
			{
				num = AIec103FileDll.Iec103WriteOnlineGroup(m_lFileId, unchecked((uint)base.GroupId), null);
			}
			catch (Exception ex)
			{
				System.Diagnostics.Debug.WriteLine("Studio::Data::Driver::File::Iec103::AIec103SettingsGroup::Upload(): " + ex.Message);
			}
			if (0 == num)
			{
				return 0;
			}
			System.Diagnostics.Debug.WriteLine("Studio::Data::Driver::File::Iec103::AIec103SettingsGroup::Upload(): AIec103FileDll::Iec103WriteOnlineGroup() failed.");
			return -1;
		}

		protected int Cancel
		{
			get
			{
				return m_iCancel;
			}
			set
			{
				m_iCancel = value;
			}
		}

		/// <summary>
		/// Marks this group as the selected setting group in the native file, passing false as the
		/// third argument. Returns true only when the call returns 0; a thrown exception leaves num
		/// at -1 and gives false.
		/// </summary>
		[return: MarshalAs(UnmanagedType.U1)]
		public virtual bool Select()
		{
			int num = -1;
			try
			{
				num = AIec103FileDll.Iec103SetSelectedSettingGroup(m_lFileId, unchecked((uint)base.GroupId), false);
			}
			catch (Exception ex)
			{
				System.Diagnostics.Debug.WriteLine("Studio::Data::Driver::File::Iec103::AIec103SettingsGroup::Select(): " + ex.Message);
			}
			if (0 != num)
			{
				System.Diagnostics.Debug.WriteLine("Studio::Data::Driver::File::Iec103::AIec103SettingsGroup::Select(): AIec103FileDll::Iec103SetSelectedSettingGroup() failed.");
				return false;
			}

			return true;
		}

		public void ActionCancel()
		{
			Cancel = 1;
		}

		public void ResetCancel()
		{
			Cancel = 0;
		}

		/// <summary>
		/// The sender argument is ignored and this object is raised as the sender. Exceptions from
		/// handlers are written to debug output instead of reaching the caller, but a throwing
		/// handler still stops later handlers in the chain from running.
		/// </summary>
		protected void RaiseProgressChanged(object sender, AProgressMonitorEventArgs e)
		{
			try
			{
				raise_ProgressChanged(this, e);
			}
			catch (Exception ex)
			{
				System.Diagnostics.Debug.WriteLine(ex.ToString());
			}
		}

		public event EventHandler<AProgressMonitorEventArgs> ProgressChanged
		{
			// MethodImplOptions.Synchronized on an instance accessor locks the instance, so
			// concurrent subscribe and unsubscribe calls cannot lose each other's updates.
			[MethodImpl(MethodImplOptions.Synchronized)]
			add
			{
				progressChangedHandlers = (EventHandler<AProgressMonitorEventArgs>)Delegate.Combine((Delegate)progressChangedHandlers, (Delegate)value);
			}
			[MethodImpl(MethodImplOptions.Synchronized)]
			remove
			{
				progressChangedHandlers = (EventHandler<AProgressMonitorEventArgs>)Delegate.Remove((Delegate)progressChangedHandlers, (Delegate)value);
			}
		}

		[SpecialName]
		protected void raise_ProgressChanged(object value0, AProgressMonitorEventArgs value1)
		{
			// Copying to a local first means a remove that empties the list after the null check
			// cannot cause a null delegate call.
			EventHandler<AProgressMonitorEventArgs> eventHandler = progressChangedHandlers;
			if (eventHandler != null)
			{
				eventHandler(value0, value1);
			}
		}

		/// <summary>
		/// On disposing, the managed release runs first and the base Dispose(true) sits in finally,
		/// so the base always runs even if the release throws.
		/// </summary>
		[HandleProcessCorruptedStateExceptions]
		protected override void Dispose([MarshalAs(UnmanagedType.U1)] bool disposing)
		{
			if (disposing)
			{
				try
				{
					ReleaseManagedResources();
				}
				finally
				{
					base.Dispose(disposing: true);
				}
				return;
			}
			base.Dispose(disposing: false);
		}
	}
}

namespace Studio.Data.Driver.File.Iec103
{
	public class AIec103FileByDotNet : AIec103File
	{
		/// <summary>
		/// Progress object handed to bridge imports and reads; created lazily by ImportFromMCLFile
		/// or ReadOnlineSelectedSettings and reused afterwards.
		/// </summary>
		protected IEC103DotNetDriver.Bridge.ProgressPtr progressPtr;


		/// <summary>
		/// Cancel object handed to bridge reads; created lazily by ReadOnlineSelectedSettings, and
		/// ActionCanceled copies the cancel flag into it once it exists.
		/// </summary>
		protected IEC103DotNetDriver.Bridge.CancelPtr cancelPtr;

		/// <summary>
		/// Unmanaged ANSI buffer holding the last comment returned by GetUserComment; this object
		/// owns it and frees it on the next call or on Dispose.
		/// </summary>
		private unsafe sbyte* userComment;

		public unsafe AIec103FileByDotNet()
		{
			bool flag = false;
			try
			{
				userComment = null;
				flag = true;
			}
			finally
			{
				if (!flag)
				{
					base.Dispose(true);
				}
			}
		}

		private unsafe void ReleaseUserComment()
		{
			global::Module1.delete((void*)userComment, 1u);
		}

		/// <summary>
		/// Returns false when the file is not open (negative FileId), when the bridge call fails or
		/// throws, or when CompareDeviceType rejects the third returned string against device.Type.
		/// Otherwise the result depends only on whether the first returned string equals
		/// device.Model.
		/// </summary>
		[return: MarshalAs(UnmanagedType.U1)]
		public override bool CheckModelMatch(Studio.Data.Model.Configuration.DataDevice device)
		{
			int num = -1;
			string type = null;
			string text = null;
			string text2 = null;
			string e = null;
			type = null;
			e = null;
			text2 = null;
			if (FileId < 0)
			{
				return false;
			}
			text = "";
			text2 = null;
			type = null;
			e = null;
			num = -1;
			try
			{
				num = IEC103DotNetDriver.Bridge.AIec103DotNetFileDll.Iec103GetFileDeviceInformation(FileId, ref text, ref text2, ref type, ref e);
			}
			catch (Exception ex)
			{
				System.Diagnostics.Debug.WriteLine("Studio::Data::Driver::File::Iec103::AIec103FileByDotNet::CheckModelMatch(): " + ex.Message);
			}
			if (0 != num)
			{
				return false;
			}
			if (!CompareDeviceType(type, device.Type))
			{
				return false;
			}
			// CompareTo returns 0 only for equal strings, so b is 1 on a match and 0 otherwise.
			byte b = ((device.Model.CompareTo(text) == 0) ? ((byte)1) : ((byte)0));
			return b != 0;
		}

		/// <summary>
		/// While base.Upload and ReleaseDescriptor run, IsOnline is true, so every override here
		/// that checks IsOnline defers to the base class. The finally block resets the flag even if
		/// an exception escapes.
		/// </summary>
		public override int Upload()
		{
			int result = -1;
			IsOnline = true;
			try
			{
				result = base.Upload();
				ReleaseDescriptor();
			}
			finally
			{
				IsOnline = false;
			}
			return result;
		}

		/// <summary>
		/// DV data is handled by the native library on the shadow file that GetShadowFileId maps
		/// from this .NET file id.
		/// </summary>
		public override void LoadDVInformation()
		{
			AIec103FileDll.Iec103LoadDVInformation(IEC103DotNetDriver.Bridge.AIec103DotNetFileDll.GetShadowFileId(base.FileId));
		}

		/// <summary>
		/// After the base class changes the shadow file, the matching entry is copied into the .NET
		/// file so both files hold the same value.
		/// </summary>
		public override void SetDVDefEntryChecked(int iIndex, [MarshalAs(UnmanagedType.U1)] bool bNewValue)
		{
			base.SetDVDefEntryChecked(iIndex, bNewValue);
			CopyDVDefEntryValueFromShadowToDotNet(iIndex);
		}

		public override void SetDVAnalogEntryBlocked(int iIndex)
		{
			base.SetDVAnalogEntryBlocked(iIndex);
			CopyDVEntryValueShadowToDotNet(iIndex);
		}

		public override void SetDVAnalogEntryValue(int iIndex, double dNewValue)
		{
			base.SetDVAnalogEntryValue(iIndex, dNewValue);
			CopyDVEntryValueShadowToDotNet(iIndex);
		}

		public override void SetDVListEntryValue(int iIndex, double lNewValue)
		{
			base.SetDVListEntryValue(iIndex, lNewValue);
			CopyDVEntryValueShadowToDotNet(iIndex);
		}

		/// <summary>
		/// The base refresh updates the shadow file; every DV measuring-point entry is then copied
		/// into the .NET file.
		/// </summary>
		public override int UpdateOnlineDVInformation()
		{
			int result = base.UpdateOnlineDVInformation();
			CopyDVInformationFromShadowToDotNet();
			return result;
		}

		public override int LogOnlineDVInformation(string strOutputPath, string strStudioVersion)
		{
			int result = base.LogOnlineDVInformation(strOutputPath, strStudioVersion);
			CopyDVInformationFromShadowToDotNet();
			return result;
		}

		/// <summary>
		/// Answers from the .NET file; IsValueDefInShadow asks the same question of the native
		/// shadow file.
		/// </summary>
		[return: MarshalAs(UnmanagedType.U1)]
		public override bool IsValueDef(int recNum)
		{
			return IEC103DotNetDriver.Bridge.AIec103DotNetFileDll.Iec103IsValueDef(base.FileId, recNum);
		}

		[return: MarshalAs(UnmanagedType.U1)]
		public override bool IsDVSupported()
		{
			return AIec103FileDll.Iec103IsDVSupported(IEC103DotNetDriver.Bridge.AIec103DotNetFileDll.GetShadowFileId(base.FileId));
		}

		[return: MarshalAs(UnmanagedType.U1)]
		public bool IsValueDefInShadow(int recNum)
		{
			return AIec103FileDll.Iec103IsValueDef(IEC103DotNetDriver.Bridge.AIec103DotNetFileDll.GetShadowFileId(base.FileId), recNum);
		}

		/// <summary>
		/// Return codes are 4 when the file is not open, any nonzero code from ClearSelection or
		/// Select passed through unchanged, 3 when the dump fails or throws, and 0 on success. The
		/// selection is cleared and rebuilt from elements before Iec103Dump runs.
		/// </summary>
		public override int SaveInPrintFile(ASettingElement[] elements, string strTxtFileName, string userNotes)
		{
			if (!this.IsOpened())
			{
				System.Diagnostics.Debug.WriteLine("Studio::Data::Driver::File::Iec103::AIec103FileByDotNet::SaveInPrintFile(): File is not opened.");
				return 4;
			}
			int num = ClearSelection();
			if (num != 0)
			{
				return num;
			}
			num = Select(elements);
			if (num != 0)
			{
				return num;
			}
			// -1 is the starting value, so a dump that throws is reported as failure like a nonzero result.
			num = -1;
			try
			{
				num = IEC103DotNetDriver.Bridge.AIec103DotNetFileDll.Iec103Dump(base.FileId, strTxtFileName, userNotes);
			}
			catch (Exception ex)
			{
				System.Diagnostics.Debug.WriteLine("Studio::Data::Driver::File::Iec103::AIec103FileByDotNet::SaveInPrintFile(): " + ex.Message);
			}
			if (0 != num)
			{
				System.Diagnostics.Debug.WriteLine("Studio::Data::Driver::File::Iec103::AIec103FileByDotNet::SaveInPrintFile(): Iec103SaveInPrintFile() failed.");
				return 3;
			}
			return 0;
		}

		/// <summary>
		/// True only when the bridge returns 0; an exception is logged and gives false.
		/// </summary>
		[return: MarshalAs(UnmanagedType.U1)]
		public bool CopySubset(int sourceSubSet, int targetSubSet)
		{
			try
			{
				return IEC103DotNetDriver.Bridge.AIec103DotNetFileDll.Iec103SubSetCopy(base.FileId, sourceSubSet, targetSubSet) == 0;
			}
			catch (Exception ex)
			{
				System.Diagnostics.Debug.WriteLine("Studio::Data::Driver::File::Iec103::AIec103FileByDotNet::CopySubset(): " + ex.Message);
			}
			return false;
		}

		/// <summary>
		/// The numbers of the parameter subsets the file's data model holds, in ascending order; null
		/// when the bridge cannot count them.
		/// </summary>
		public unsafe int[] GetSubsetsList()
		{
			int count = 0;
			// A nonzero status yields null; a count of 0 yields an empty array.
			if (IEC103DotNetDriver.Bridge.AIec103DotNetFileDll.Iec103GetSubSetsNum(base.FileId, &count) != 0)
			{
				return null;
			}
			int[] subsets = new int[count];
			for (int i = 0; i < count; i++)
			{
				int subset = -1;
				// The element is fetched by index alone, and its status is not checked, so a slot
				// the bridge does not fill keeps the value -1.
				IEC103DotNetDriver.Bridge.AIec103DotNetFileDll.Iec103GetSubSet(i, &subset);
				subsets[i] = subset;
			}
			return subsets;
		}

		// The ICD export is the native bridge's, on the shadow file of the .NET file; the MCL import
		// is the .NET bridge's.
		public override List<string> GetICDModelsList()
		{
			return GetICDModelsList(IEC103DotNetDriver.Bridge.AIec103DotNetFileDll.GetShadowFileId(base.FileId));
		}

		public override Error ExportToICDFile(string modelFile, bool configured)
		{
			return ExportToICDFile(IEC103DotNetDriver.Bridge.AIec103DotNetFileDll.GetShadowFileId(base.FileId), modelFile, configured);
		}

		/// <summary>
		/// Returns FileNotOpened or InvalidParameters before touching the bridge, and
		/// OperationFailed for any nonzero bridge result. No cancel object is passed, and
		/// exceptions from the bridge are not caught here.
		/// </summary>
		public override Error ImportFromMCLFile(string mclFile)
		{
			if (!IsOpened())
			{
				return Error.FileNotOpened;
			}
			if (string.IsNullOrEmpty(mclFile))
			{
				return Error.InvalidParameters;
			}
			if (progressPtr == null)
			{
				progressPtr = new IEC103DotNetDriver.Bridge.ProgressPtr();
			}
			int result = IEC103DotNetDriver.Bridge.AIec103DotNetFileDll.Iec103MCLImportFile(base.FileId, mclFile, progressPtr);
			return result == 0 ? Error.OK : Error.OperationFailed;
		}

		/// <summary>
		/// When online, the native descriptor is released by the base class. When offline and open,
		/// the bridge data is released, and FileId is set to -1 even if the release fails or
		/// throws, so CheckModelMatch afterwards treats the file as not open.
		/// </summary>
		public override void ReleaseDescriptor()
		{
			if (IsOnline)
			{
				base.ReleaseDescriptor();
			}
			else
			{
				int result = -1;
				if (IsOpened())
				{
					try
					{
						result = IEC103DotNetDriver.Bridge.AIec103DotNetFileDll.Iec103ReleaseData(base.FileId);
					}
					catch (Exception ex)
					{
						System.Diagnostics.Debug.WriteLine("Studio::Data::Driver::File::Iec103::AIec103FileByDotNet::ReleaseDescriptor(): " + ex.Message);
					}
					if (0 != result)
					{
						System.Diagnostics.Debug.WriteLine("Studio::Data::Driver::File::Iec103::AIec103FileByDotNet::ReleaseDescriptor(): Iec103ReleaseData() failed. Can't release file descriptor.");
					}

					base.FileId = -1;
				}
			}
		}

		/// <summary>
		/// The flag is forwarded only if a bridge read has already created cancelPtr; before that,
		/// only the base class handling takes effect.
		/// </summary>
		public override void ActionCanceled(object sender, EventArgs e)
		{
			base.ActionCanceled(sender, e);
			if (cancelPtr != null)
			{
				cancelPtr.m_iCancel = m_iCancel;
			}
		}

		/// <summary>
		/// This method and the four below pass straight to the bridge with the .NET file id and
		/// their arguments unchanged.
		/// </summary>
		[return: MarshalAs(UnmanagedType.U1)]
		public bool BelongsToLogicGroup(int col, int row)
		{
			return IEC103DotNetDriver.Bridge.AIec103DotNetFileDll.Iec103BelongsToLogicGroup(base.FileId, col, row);
		}

		public byte[] LoadPSL()
		{
			return IEC103DotNetDriver.Bridge.AIec103DotNetFileDll.Iec103LoadPSL(base.FileId);
		}

		[return: MarshalAs(UnmanagedType.U1)]
		public bool SavePSL(byte[] bArray)
		{
			return IEC103DotNetDriver.Bridge.AIec103DotNetFileDll.Iec103SavePSL(base.FileId, bArray);
		}

		public string GetGroupNameInReferenceLanguage(int col, int row)
		{
			return IEC103DotNetDriver.Bridge.AIec103DotNetFileDll.Iec103GetGroupNameInReferenceLanguage(base.FileId, col, row);
		}

		public string GetSettingNameInReferenceLanguage(int col, int row)
		{
			return IEC103DotNetDriver.Bridge.AIec103DotNetFileDll.Iec103GetSettingNameInReferenceLanguage(base.FileId, col, row);
		}

		/// <summary>
		/// Always uses the .NET bridge, regardless of IsOnline; the path is read as a
		/// null-terminated 8-bit string.
		/// </summary>
		protected override unsafe int SaveFileByBridge(int fileId, sbyte* filePath, IEC103DotNetDriver.Bridge.ProgressPtr progress, IEC103DotNetDriver.Bridge.CancelPtr cancel)
		{
			return IEC103DotNetDriver.Bridge.AIec103DotNetFileDll.Iec103SaveFileC(fileId, new string(filePath), progress, cancel);
		}

		/// <summary>
		/// While online, the native load in the base class is used; otherwise the .NET bridge loads
		/// the file.
		/// </summary>
		protected override unsafe int LoadFileByBridge(sbyte* pFileName, IEC103DotNetDriver.Bridge.ProgressPtr progress, IEC103DotNetDriver.Bridge.CancelPtr cancel)
		{
			if (IsOnline)
			{
				return base.LoadFileByBridge(pFileName, progress, cancel);
			}
			return IEC103DotNetDriver.Bridge.AIec103DotNetFileDll.Iec103LoadFileC(new string(pFileName), progress, cancel);
		}

		/// <summary>
		/// Same online or offline choice as LoadFileByBridge, with the data model path converted as
		/// well.
		/// </summary>
		protected override unsafe int LoadFileCByBridgeForceDM(sbyte* pFileName, IEC103DotNetDriver.Bridge.ProgressPtr progress, IEC103DotNetDriver.Bridge.CancelPtr cancel, sbyte* pDataModelPath)
		{
			if (IsOnline)
			{
				return base.LoadFileCByBridgeForceDM(pFileName, progress, cancel, pDataModelPath);
			}
			string fileName = new string(pFileName);
			string dataModelPath = new string(pDataModelPath);
			return IEC103DotNetDriver.Bridge.AIec103DotNetFileDll.Iec103LoadFileCForceDM(fileName, progress, cancel, dataModelPath);
		}

		protected override unsafe int LoadFileCByBridgeForceLang(sbyte* pFileName, IEC103DotNetDriver.Bridge.ProgressPtr progress, IEC103DotNetDriver.Bridge.CancelPtr cancel, int countryCode)
		{
			if (IsOnline)
			{
				return base.LoadFileCByBridgeForceLang(pFileName, progress, cancel, countryCode);
			}
			return IEC103DotNetDriver.Bridge.AIec103DotNetFileDll.Iec103LoadFileCForceLang(new string(pFileName), progress, cancel, countryCode);
		}

		/// <summary>
		/// The base class sets the language first, then the .NET bridge is set too, so both back
		/// ends use the same language.
		/// </summary>
		protected override void Iec103SetLanguageByBridge(int language)
		{
			base.Iec103SetLanguageByBridge(language);
			IEC103DotNetDriver.Bridge.AIec103DotNetFileDll.Iec103SetLanguage(language);
		}

		/// <summary>
		/// Offline, builds the tree from bridge group descriptors; a failed group query returns -1
		/// and leaves the tree unbuilt. Each group becomes an AIec103SettingsGroupByDotNet with
		/// column 0, and its settings come from the typed settings factory. Setting lookups that
		/// fail are logged and skipped, so a group can end up with fewer children than
		/// settingCount.
		/// </summary>
		protected override int CreateStructureByBridge()
		{
			IEC103DotNetDriver.Bridge.Iec103GroupDescByDotNet current = null;
			AIec103SettingsGroup aIec103SettingsGroup = null;
			int num = 0;
			uint num2 = default(uint);
			AIec103GroupsLined aIec103GroupsLined = null;
			AIec103SettingsGroup aIec103SettingsGroup2 = default(AIec103SettingsGroup);
			IEC103DotNetDriver.File.Iec103.AIec103Setting aIec103Setting = default(IEC103DotNetDriver.File.Iec103.AIec103Setting);
			IEC103DotNetDriver.Bridge.Iec103SettingIdByDotNet iec103SettingIdByDotNet = null;
			IEC103DotNetDriver.Bridge.Iec103GroupDescListByDotNet iec103GroupDescByDotNetVecPtr = null;
			iec103SettingIdByDotNet = null;
			if (IsOnline)
			{
				return base.CreateStructureByBridge();
			}
			iec103GroupDescByDotNetVecPtr = null;
			aIec103GroupsLined = new AIec103GroupsLined();
			num = IEC103DotNetDriver.Bridge.AIec103DotNetFileDll.Iec103GetGroups(base.FileId, out iec103GroupDescByDotNetVecPtr);
			if (0 != num)
			{
				int num3 = num;
				System.Diagnostics.Debug.WriteLine("Studio::Data::Driver::File::Iec103::AIec103FileByDotNet::CreateStructureByBridge(): Iec103GetGroups() failed. Error: " + num3);
				return -1;
			}
			IEC103DotNetDriver.File.Iec103.TypedSettings.Utils.Iec103SettingsFactory iec103SettingsFactory = new IEC103DotNetDriver.File.Iec103.TypedSettings.Utils.Iec103SettingsFactory();
			foreach (IEC103DotNetDriver.Bridge.Iec103GroupDescByDotNet item in (List<IEC103DotNetDriver.Bridge.Iec103GroupDescByDotNet>)iec103GroupDescByDotNetVecPtr)
			{
				current = item;
				// The name buffer is padded with NUL characters, so "Trip\0\0" becomes "Trip".
				aIec103SettingsGroup = new AIec103SettingsGroupByDotNet(new string(current.name).TrimEnd((char)0), base.FileId, (int)current.id, 0);
				num2 = 0u;
				// The guard means a group with settingCount 0 makes no Iec103GetSettingId call.
				if (0u < current.settingCount)
				{
					do
					{
						iec103SettingIdByDotNet = null;
						num = IEC103DotNetDriver.Bridge.AIec103DotNetFileDll.Iec103GetSettingId(base.FileId, current.id, num2, out iec103SettingIdByDotNet);
						if (0 == num)
						{
							aIec103Setting = iec103SettingsFactory.CreateSingleSetting(iec103SettingIdByDotNet);
							((ASettingElement)aIec103Setting).Parent = (ISettingElement)aIec103SettingsGroup;
							aIec103SettingsGroup.AddChild((ISettingElement)aIec103Setting);
						}
						else
						{
							System.Diagnostics.Debug.WriteLine("Studio::Data::Driver::File::Iec103::AIec103FileByDotNet::CreateStructureByBridge(): " + (object)"Iec103GetSettingId() failed: " + (object)num);
						}
						num2++;
					}
					while (num2 < current.settingCount);
				}
				int num4 = (int)current.parentId;
				// A group whose parentId equals its own id is the root and becomes m_pSettings.
				// Any other group is attached to the entry found in aIec103GroupsLined under its
				// parentId. Groups are added only after they are processed, so the bridge list has
				// to give each parent before its children.
				if ((int)current.id == num4)
				{
					m_pSettings = aIec103SettingsGroup;
				}
				else
				{
					aIec103SettingsGroup2 = aIec103GroupsLined[num4] as AIec103SettingsGroup;
					((ASettingElement)aIec103SettingsGroup).Parent = (ISettingElement)aIec103SettingsGroup2;
					aIec103SettingsGroup2.AddChild((ISettingElement)aIec103SettingsGroup);
				}
				aIec103GroupsLined.Add((ASettingsGroup)aIec103SettingsGroup);
			}
			// Only the lookup list is cleared; the groups stay linked under m_pSettings. Ids are
			// then numbered from 0 down the tree before the header and setting descriptions are
			// loaded.
			aIec103GroupsLined.Clear();
			int GeneratedId = 0;
			GenerateIdForStructure(m_pSettings, ref GeneratedId);
			FileHeaderDescriptionLoad();
			base.SettingsDescriptionsParse();
			return 0;
		}

		protected override unsafe int SetUserComment(int lFileId, sbyte* strComment)
		{
			string comment = new string(strComment);
			return IEC103DotNetDriver.Bridge.AIec103DotNetFileDll.Iec103SetUserComment(lFileId, comment);
		}

		/// <summary>
		/// Fetches the comment into a managed string and frees the previous buffer. It then stores
		/// a new ANSI copy and hands it out through strComment, where it stays valid until the next
		/// call or Dispose. The bridge status is returned even when nonzero, in which case the
		/// initial empty string is what gets copied.
		/// </summary>
		protected override unsafe int GetUserComment(int lFileId, sbyte** strComment)
		{
			sbyte* ptr = null;
			sbyte* ptr2 = null;
			string comment = "";
			int num = IEC103DotNetDriver.Bridge.AIec103DotNetFileDll.Iec103GetUserComment(lFileId, ref comment);
			ptr2 = userComment;
			if (ptr2 != null)
			{
				global::Module1.delete((void*)ptr2, 1u);
			}

			string text = comment;
			if ((object)text == null)
			{
				ptr = null;
			}
			else
			{
				ptr = (sbyte*)global::Module1.ToAnsiString(text);
			}
			userComment = ptr;
			*strComment = userComment;
			return num;
		}

		protected override int ClearSelectionByBridge()
		{
			return IEC103DotNetDriver.Bridge.AIec103DotNetFileDll.Iec103ClearSelection(FileId);
		}

		/// <summary>
		/// A null array selects nothing and returns 0. Settings and groups have their own Select
		/// called; the virtual call reaches the bridge-based override for
		/// AIec103SettingsGroupByDotNet. Other element types are ignored, and individual Select
		/// results do not change the return value of 0.
		/// </summary>
		protected override int SelectByBridge(ASettingElement[] elements)
		{
			if (elements == null)
			{
				return 0;
			}
			AIec103SettingsGroup aIec103SettingsGroup = null;
			IEC103DotNetDriver.File.Iec103.AIec103Setting aIec103Setting = null;
			for (int i = 0; i < elements.Length; i++)
			{
				ASettingElement aSettingElement = elements[i];
				aIec103Setting = aSettingElement as IEC103DotNetDriver.File.Iec103.AIec103Setting;
				if (aIec103Setting != null)
				{
					aIec103Setting.Select();
					continue;
				}
				aIec103SettingsGroup = aSettingElement as AIec103SettingsGroup;
				if (aIec103SettingsGroup != null)
				{
					aIec103SettingsGroup.Select();
				}
			}
			return 0;
		}

		/// <summary>
		/// The progress and cancel objects are created once and kept, so a later ActionCanceled can
		/// write into the same cancel object the bridge was given.
		/// </summary>
		protected override int ReadOnlineSelectedSettings()
		{
			if (progressPtr == null)
			{
				progressPtr = new IEC103DotNetDriver.Bridge.ProgressPtr();
			}
			if (cancelPtr == null)
			{
				cancelPtr = new IEC103DotNetDriver.Bridge.CancelPtr();
			}
			return IEC103DotNetDriver.Bridge.AIec103DotNetFileDll.Iec103ReadOnlineSelectedSettings(base.FileId, progressPtr, cancelPtr);
		}

		/// <summary>
		/// DV definition entries translate their index through Iec103GetDVDefEntryRecNum, while
		/// other DV entries use Iec103ConvertDVEntryIndexToRecNum.
		/// </summary>
		private void CopyDVDefEntryValueFromShadowToDotNet(int iIndex)
		{
			int recNum = AIec103FileDll.Iec103GetDVDefEntryRecNum(iIndex);
			int shadowFileId = IEC103DotNetDriver.Bridge.AIec103DotNetFileDll.GetShadowFileId(base.FileId);
			IEC103DotNetDriver.Bridge.AIec103DotNetFileDll.CopySettingValueStructFromShadowToDotNet(recNum, shadowFileId, base.FileId);
		}

		private void CopyDVEntryValueShadowToDotNet(int iIndex)
		{
			int recNum = AIec103FileDll.Iec103ConvertDVEntryIndexToRecNum(iIndex);
			int shadowFileId = IEC103DotNetDriver.Bridge.AIec103DotNetFileDll.GetShadowFileId(base.FileId);
			IEC103DotNetDriver.Bridge.AIec103DotNetFileDll.CopySettingValueStructFromShadowToDotNet(recNum, shadowFileId, base.FileId);
		}

		/// <summary>
		/// Copies each entry from index 0 to count-1; a count of 0 or less copies nothing.
		/// </summary>
		private void CopyDVInformationFromShadowToDotNet()
		{
			int num;
			int num3;
			int shadowFileId = IEC103DotNetDriver.Bridge.AIec103DotNetFileDll.GetShadowFileId(base.FileId);
			num3 = AIec103FileDll.Iec103GetDVMPIndexVecEntriesCount();
			num = 0;
			if (0 < num3)
			{
				do
				{
					IEC103DotNetDriver.Bridge.AIec103DotNetFileDll.CopySettingValueStructFromShadowToDotNet(AIec103FileDll.Iec103GetDVMPIndexVecEntry(num), shadowFileId, base.FileId);
					num++;
				}
				while (num < num3);
			}
		}

		/// <summary>
		/// Frees the user comment buffer first; the base Dispose(true) runs in finally even if that
		/// throws.
		/// </summary>
		[HandleProcessCorruptedStateExceptions]
		protected override void Dispose([MarshalAs(UnmanagedType.U1)] bool disposing)
		{
			if (disposing)
			{
				try
				{
					ReleaseUserComment();
				}
				finally
				{
					base.Dispose(disposing: true);
				}
				return;
			}
			base.Dispose(disposing: false);
		}
	}
}
namespace Studio.Data.Driver.File.Iec103
{
	[Serializable]
	public class AIec103SettingsGroupByDotNet : AIec103SettingsGroup
	{
		/// <summary>
		/// The three-argument base constructor is used and Name is assigned afterwards, so the
		/// NUL-trimming setter below is applied to the name.
		/// </summary>
		public AIec103SettingsGroupByDotNet(string name, int fileId, int groupId, int columnId)
			: base(fileId, groupId, columnId)
		{
			bool flag = false;
			try
			{
				base.Name = name;
				flag = true;
			}
			finally
			{
				if (!flag)
				{
					base.Dispose(true);
				}
			}
		}

		/// <summary>
		/// Selects the group through the .NET bridge instead of the native library. Unlike the base
		/// Select, an exception from the bridge is not caught here.
		/// </summary>
		[return: MarshalAs(UnmanagedType.U1)]
		public override bool Select()
		{
			if (0 != IEC103DotNetDriver.Bridge.AIec103DotNetFileDll.Iec103SelectSettingGroup(m_lFileId, (uint)base.GroupId))
			{
				System.Diagnostics.Debug.WriteLine("Studio::Data::Driver::File::Iec103::AIec103SettingsGroupByDotNet::Select(): AIec103FileDll::Iec103SetSelectedSettingGroup() failed.");
				return false;
			}
			return true;
		}

		/// <summary>
		/// Null or empty names are stored as string.Empty; otherwise only trailing NUL characters
		/// are removed, so "Trip\0\0" is stored as "Trip".
		/// </summary>
		public override string Name
		{
			set
			{
				if (string.IsNullOrEmpty(value))
				{
					m_strName = string.Empty;
					return;
				}
				m_strName = value.TrimEnd('\0');
			}
		}
	}
}
