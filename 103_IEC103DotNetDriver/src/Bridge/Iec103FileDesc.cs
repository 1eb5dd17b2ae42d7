/*
 * Keeps a settings document (doc) and a native shadow file (shadowFileId) side by side, and moves
 * selections and setting values between them. An open method loads the shadow file, then
 * initialises doc from the same path, and releases the handle if that second step fails.
 * fillGroupList then walks doc's data model to build groupList, a parent/child group tree, and
 * mSettings, which maps record numbers to setting ids. Before each native online write, online
 * read or dump, SyncShadowSelection copies doc's selection into the shadow file. Writes push
 * cached values into the shadow file first; reads copy shadow values back, invisibility masters
 * before the other settings.
 */
using IEC103DotNetDriver.Module;
using IEC103DotNetDriver.SR;
using Studio.Data.Driver.IEC103DllWrapper;
using Studio.Data.Driver.IEC103DllWrapper.File;
using System;
using System.Collections.Generic;
using System.Linq;

namespace IEC103DotNetDriver.Bridge
{
    public class Iec103FileDesc
    {
        public Iec103FileDesc()
        {
        }

        /// <summary>
        /// Only this constructor creates doc; with the parameterless one doc stays null until
        /// assigned, and the open, selection and transfer methods all dereference it.
        /// </summary>
        public Iec103FileDesc(SR.CP6App app)
        {
            doc = new CP6SettingsDoc(app);
        }

        /// <summary>
        /// Runs ReleaseResources at finalisation, so a shadow handle still held at that point is
        /// released too.
        /// </summary>
        ~Iec103FileDesc()
        {
            ReleaseResources();
        }

        /// <summary>
        /// Clears the setting lookup and the group tree, and releases the shadow file only when a
        /// handle is held. Resetting shadowFileId to -1 makes a second call skip the native
        /// release, for example the finalizer's call after an explicit one.
        /// </summary>
        public void ReleaseResources()
        {
            mSettings.Clear();
            deleteGroupListContents();

            if (shadowFileId != -1)
            {
                AIec103FileDll.Iec103ReleaseData(shadowFileId);
                shadowFileId = -1;
            }

        }

        /// <summary>
        /// Document whose data model, selection lists and value cache the shadow operations read
        /// from and write back to.
        /// </summary>
        public CP6SettingsDoc doc;
        /// <summary>
        /// Flat list of every group made by addGroup, in creation order; the tree itself is held in
        /// each group's children list.
        /// </summary>
        public Iec103GroupDescListByDotNet groupList = new Iec103GroupDescListByDotNet();

        // internal:
        private Dictionary<uint, uint> idToIdxMap = new Dictionary<uint, uint>();
        /// <summary>
        /// Maps a data-model record number to its setting id. Only fillGroupList fills it, so
        /// getSettingId returns null for any record the menu walk did not reach.
        /// </summary>
        private Dictionary<uint, Iec103SettingIdByDotNet> mSettings = new Dictionary<uint, Iec103SettingIdByDotNet>();

        /// <summary>
        /// Starts at -1 and is passed unchanged to the model's text lookups in fillGroupList.
        /// </summary>
        internal int language = -1;
        /// <summary>
        /// Handle of the native shadow file; -1 means none is held, and LoadPSL and SavePSL treat
        /// any value of zero or below as no file.
        /// </summary>
        internal int shadowFileId = -1;

        /// <summary>
        /// Empties groupList from the end and clears idToIdxMap with it, because the map stores
        /// positions in that list and would otherwise point at wrong or missing groups.
        /// </summary>
        private void deleteGroupListContents()
        {
            while (groupList.Count > 0)
            {
                groupList[groupList.Count - 1] = null;
                groupList.RemoveAt(groupList.Count - 1);
            }

            idToIdxMap.Clear();
        }

        /// <summary>
        /// Loads the shadow file first, then opens the document from the same path, and returns
        /// true only when both succeed; a handle of zero or below counts as a failed load.
        /// </summary>
        internal bool OpenDocument(string filePath)
        {
            shadowFileId = AIec103FileDll.Iec103LoadFileWrap(filePath);

            if (shadowFileId <= 0)
            {
                return false;
            }

            //Document initialization
            if (!doc.OnOpenDocument(filePath))
            {
                // Releases the shadow handle, so a failed document open leaves no shadow file
                // loaded and shadowFileId back at -1.
                AIec103FileDll.Iec103ReleaseData(shadowFileId);
                shadowFileId = -1;
                return false;
            }

            return true;
        }

        /// <summary>
        /// Same two-step open as OpenDocument, except that the shadow load and the document open
        /// are both given the explicit data-model path.
        /// </summary>
        internal bool OnOpenDocumentForceDM(string filePath, string datamodelPath)
        {
            shadowFileId = AIec103FileDll.Iec103LoadFileWrap(filePath, datamodelPath);

            if (shadowFileId <= 0)
            {
                return false;
            }

            //Document initialization
            if (!doc.OnOpenDocumentForceDM(filePath, datamodelPath))
            {
                AIec103FileDll.Iec103ReleaseData(shadowFileId);
                shadowFileId = -1;
                return false;
            }

            return true;
        }

        /// <summary>
        /// Same two-step open, with the country code passed to both the shadow load and the
        /// document open.
        /// </summary>
        internal bool OnOpenDocumentForceLang(string filePath, int countryCode)
        {
            shadowFileId = AIec103FileDll.Iec103LoadFileWrap(filePath, countryCode);

            if (shadowFileId <= 0)
            {
                return false;
            }

            //Document initialization
            if (!doc.OnOpenDocumentForceLang(filePath, countryCode))
            {
                AIec103FileDll.Iec103ReleaseData(shadowFileId);
                shadowFileId = -1;
                return false;
            }

            return true;
        }

        /// <summary>
        /// Rebuilds groupList and mSettings from scratch by walking every menu entry of the data
        /// model. Inside an entry's record range, a new group with id 100000 + record starts
        /// whenever the function-group text changes, and every record becomes a setting id. For
        /// example, records 5, 6 and 7 with texts A, A, B give group 100005 with settingCount 2 and
        /// group 100007 with settingCount 1, both under the entry's parent.
        /// </summary>
        internal void fillGroupList()
        {
            deleteGroupListContents();
            mSettings.Clear();

            P6DMOD model = doc.GetDataModel();
            uint ix = 0;
            string lastString;
            Iec103GroupDescByDotNet grp = null;

            //Traverse Menu to build the left panel.
            ix = 0;
            while (ix < model.getAnzMenuTab())
            {
                // A menu text that begins with a space makes no group of its own, but its record
                // range is still walked below.
                if (model.getMenuText(ix)[0] != ' ')
                {
                    grp = addGroup(ix, model.getMenuText(ix, this.language), model.getMenuItemParent(ix));
                }

                uint parent = model.getMenuItemParent(ix);
                uint firstMp = model.getMenuFirstMP(ix);
                uint lastMp = model.getMenuLastMP(ix);
                // Reset for each menu entry, so a function-group text repeated in the next entry
                // still starts a new group there.
                lastString = string.Empty;

                // A bound equal to 65535 skips the record loop for this entry entirely.
                if (firstMp != 65535u && lastMp != 65535u)
                {
                    for (uint cmp = firstMp; cmp <= lastMp; cmp++)
                    {
                        String fpName = model.getFktGrpText(cmp, this.language);
                        if (fpName != lastString)
                        {
                            // The 100000 offset keeps these ids apart from menu-entry ids, which
                            // are the menu indices, as long as the menu has fewer than 100000
                            // entries; a repeated id makes idToIdxMap.Add in addGroup throw.
                            grp = addGroup(100000 + cmp, model.getFktGrpText(cmp, this.language).ToCharArray(), parent);
                            // Avoid empty groups
                            grp.settingCount = 1;
                            lastString = fpName;
                        }
                        else
                        {
                            // Consecutive records that share the same text are counted in the
                            // current group rather than starting a new one.
                            grp.settingCount++;
                        }

                        // add setting
                        Iec103SettingIdByDotNet settingId = new Iec103SettingIdByDotNet();
                        settingId.fileDesc = this;
                        settingId.recNum = cmp;
                        settingId.model = model;

                        // Dictionary.Add throws if the same record number falls inside the ranges
                        // of two menu entries.
                        mSettings.Add(cmp, settingId);
                    }
                }

                ix++;
            } // end MENUTAB
        }

        /// <summary>
        /// Appends a group, records its list position under id, and links it into its parent's
        /// children only if the parent was added earlier. A parent id not yet in the map leaves the
        /// group as a root. Throws if id is already registered.
        /// </summary>
        private Iec103GroupDescByDotNet addGroup(uint id, char[] name, uint parentId)
        {
            idToIdxMap.Add(id, (uint)groupList.Count);

            Iec103GroupDescByDotNet grp = new Iec103GroupDescByDotNet();
            NativeMethods.strcpy(grp.name, name);
            grp.id = id;
            grp.parentId = parentId;
            grp.settingCount = 0;

            groupList.Add(grp);

            Iec103GroupDescByDotNet groupParent = getGroup(parentId);
            if (groupParent != null)
            {
                groupParent.children.Add(grp);
            }

            return grp;
        }

        /// <summary>
        /// Returns the group registered under id, or null when the id is unknown.
        /// </summary>
        internal Iec103GroupDescByDotNet getGroup(uint id)
        {
            Iec103GroupDescByDotNet grp = null;

            try
            {
                if (idToIdxMap.ContainsKey(id))
                {
                    return groupList[(int)idToIdxMap[id]];
                }
            }
            catch (Exception e)
            {
                // record was not found
            }
            return grp;
        }

        /// <summary>
        /// Returns the setting id for a record number, or null when fillGroupList did not register
        /// that record.
        /// </summary>
        internal Iec103SettingIdByDotNet getSettingId(uint mp)
        {
            Iec103SettingIdByDotNet settingId = null;

            try
            {
                if (mSettings.ContainsKey(mp))
                {
                    return mSettings[mp];
                }
            }
            catch (Exception e)
            {
                // nothing to do
            }
            return settingId;
        }

        /// <summary>
        /// Clears both selection lists in the document only; the shadow file picks this up at the
        /// next SyncShadowSelection. Always returns 0.
        /// </summary>
        internal int ClearSelection()
        {
            doc.ClearSelectedMPs();
            doc.ClearSelectedGroups();

            return 0;
        }

        /// <summary>
        /// Clears the shadow selection, then selects each of doc's selected groups without their
        /// children, then each selected record. It stops at the first negative native result and
        /// returns it; otherwise it returns the last result, which is the clear call's result when
        /// both lists are empty.
        /// </summary>
        private int SyncShadowSelection() // Makes the shadow selection the same as in the CP6App file
        {
            int iResult = 0;

            iResult = AIec103FileDll.Iec103ClearSettingsSelection(this.shadowFileId);

            if (iResult < 0)
            {
                return iResult;
            }

            foreach (uint itGroups in doc.SelectedGroups)
            {
                iResult = AIec103FileDll.Iec103SetSelectedSettingGroup(this.shadowFileId, itGroups, false); // We don't want to select the children so we pass false as 3° parameter

                if (iResult < 0)
                {
                    return iResult;
                }
            }

            foreach (int itMPs in doc.SelectedMPs)
            {
                iResult = AIec103FileDll.Iec103SetSelectedSettingWrap(this.shadowFileId, itMPs);

                if (iResult < 0)
                {
                    return iResult;
                }
            }

            return iResult;
        }

        /// <summary>
        /// Lazily yields setting ids for a group and, recursively, all its descendants. In send
        /// mode a record qualifies if the model marks it for sending, or if isMPEinschalt holds
        /// while isGrpAktiv does not. Otherwise it qualifies when isMPToReceive accepts it, with
        /// ignoreVisibilityCheck passed through. A record missing from mSettings yields null.
        /// </summary>
        private IEnumerable<Iec103SettingIdByDotNet> GetSettingIdsBelow(Iec103GroupDescByDotNet groupDesc, bool send, bool ignoreVisibilityCheck = false)
        {
            P6DMOD model = doc.GetDataModel();
            uint settingIx = 0;
            while (settingIx < groupDesc.settingCount)
            {
                int mp = AIec103DotNetFileDll.getMp(groupDesc, settingIx);
                if (send)
                {
                    //only the sendables or a boolean setting that forces a mandatory link to another group 
                    // Iec is now sending the options in selected group even if outside the visibility range (t6m 696)
                    if (model.isMPToSend(mp) || (model.isMPEinschalt(mp) && !model.isGrpAktiv(mp)))
                    {
                        yield return getSettingId((uint)mp);
                    }
                }
                else if (model.isMPToReceive(mp, true, ignoreVisibilityCheck))
                {
                    yield return getSettingId((uint)mp);
                }

                settingIx++;
            }

            // Child groups are visited after the group's own settings, depth first.
            foreach (Iec103GroupDescByDotNet childGroupDesc in groupDesc.children)
            {
                foreach (Iec103SettingIdByDotNet settingId in GetSettingIdsBelow(childGroupDesc, send, ignoreVisibilityCheck))
                {
                    yield return settingId;
                }
            }
        }

        /// <summary>
        /// Yields the settings under each selected group first, then each individually selected
        /// record. A record selected both ways is yielded twice, and individual records skip the
        /// send/receive filter.
        /// </summary>
        private IEnumerable<Iec103SettingIdByDotNet> GetAllSelectedSettingIds(bool send, bool ignoreVisibilityCheck = false)
        {
            foreach (uint gp in doc.SelectedGroups)
            {
                Iec103GroupDescByDotNet groupDesc = getGroup(gp);

                foreach (Iec103SettingIdByDotNet settingId in GetSettingIdsBelow(groupDesc, send, ignoreVisibilityCheck))
                {
                    yield return settingId;
                }
            }

            foreach (int mp in doc.SelectedMPs)
            {
                yield return getSettingId((uint)mp);
            }
        }

        /// <summary>
        /// For each setting, follows the chain of invisibility masters reported by the data model
        /// and yields every master found. The chain ends when the model returns 65535 or a master
        /// has no setting id. If A's master is B and B's master is C, A yields B then C; a master
        /// shared by several settings is yielded once per setting.
        /// </summary>
        private IEnumerable<Iec103SettingIdByDotNet> GetInvisibilityMasters(IEnumerable<Iec103SettingIdByDotNet> settingsIds)
        {
            foreach (Iec103SettingIdByDotNet settingId in settingsIds)
            {
                ushort masterInvIndex = this.doc.GetDataModel().getMasterInvIndex((int)settingId.recNum);
                while (masterInvIndex != 65535)
                {
                    //this setting has an invisibility attribute so we add to the list the master that turns this setting invisible
                    Iec103SettingIdByDotNet masterInvSettingId = getSettingId((uint)masterInvIndex);

                    if (masterInvSettingId != null)
                    {
                        // keep only the setting's gropups
                        yield return masterInvSettingId;

                        // this master setting might have an invisibility attribute as well
                        masterInvIndex = this.doc.GetDataModel().getMasterInvIndex((int)masterInvSettingId.recNum);
                    }
                    else
                    {
                        // Stops the chain here because the master record has no registered setting
                        // id.
                        masterInvIndex = 65535;
                    }
                }
            }
        }

        /// <summary>
        /// Syncs the selection, copies each selected sendable value from the cache into the shadow
        /// file, then has the native library write the selection online while it updates the
        /// progress value. On success, values of data-point type 8 are copied back from the shadow
        /// file into the cache. Returns the first negative result, -100 when a shadow value can't
        /// be read back, or else the native write result.
        /// </summary>
        internal unsafe int WriteOnlineSelectedSettings(ProgressPtr progress, int* cancel)
        {
            int iResult = 0;

            iResult = SyncShadowSelection();

            if (iResult < 0)
            {
                return iResult;
            }

            // We don't want to send unseen settings (so we pass false as the second argument)
            // Iec is now sending the options in selected group even if outside the visibility range (t6m 696)
            foreach (Iec103SettingIdByDotNet settingId in GetAllSelectedSettingIds(send: true))
            {
                Iec103SettingValueStruct mpsValueStructByDotNet = null;
                iResult = AIec103DotNetFileDll.Iec103GetSettingValueStruct(settingId, ref mpsValueStructByDotNet);

                if (iResult < 0)
                {
                    return iResult;
                }
                bool forceSet = false;
                iResult = AIec103FileDll.Iec103SetSettingValueStructWrap(this.shadowFileId, (int)settingId.recNum, mpsValueStructByDotNet, forceSet);

                if (iResult < 0)
                {
                    return iResult;
                }
            }
            unsafe
            {
                // fixed pins m_iProgress only inside this block, so the pointer handed to the
                // native write is valid only for the duration of the call.
                fixed (Int32* pProgress = &progress.m_iProgress)
                {
                    iResult = AIec103FileDll.Iec103WriteOnlineSelectedSettingsWrap(this.shadowFileId, pProgress, cancel);
                }
            }

            if (iResult >= 0)
            {
                // Enumerates the selection again, rebuilt from doc by the iterator, to find the
                // records whose values must be read back.
                foreach (var settingId in GetAllSelectedSettingIds(send: true))
                {
                    //if this is DPDNP3_DATA write its values back to the UI
                    if (settingId.model.getDPTyp((int)settingId.recNum) == 8)
                    {
                        Iec103SettingValueStruct valueFromShadow = AIec103FileDll.Iec103GetSettingValueStructWrap // the wrapper
                            (
                             this.shadowFileId,
                             (int)settingId.recNum
                        );
                        // A missing shadow value aborts the copy-back with -100, and records
                        // handled before it keep their updated values.
                        if (null == valueFromShadow)
                        {
                            return -100;
                        }

                        AIec103DotNetFileDll.Iec103SetSettingValueStruct
                            (
                                settingId,
                                valueFromShadow,
                                null, // No need to keep some parts of the bridge value.
                                true // newValue depends on the mp type.
                            );
                    }
                }
            }

            return iResult;
        }

        /// <summary>
        /// Syncs the selection and lets the native library read it online into the shadow file,
        /// sharing the pinned progress and cancel values during the call. It then copies shadow
        /// values into the cache in two passes: first the invisibility masters of the selection,
        /// then the selected settings themselves.
        /// </summary>
        internal unsafe int ReadOnlineSelectedSettings(ProgressPtr progress, CancelPtr cancel)
        {
            int iResult = 0;

            iResult = SyncShadowSelection();

            if (iResult < 0)
            {
                return iResult;
            }

            unsafe
            {
                fixed (Int32* pProgress = &progress.m_iProgress, pCancel = &cancel.m_iCancel)
                {
                    iResult = AIec103FileDll.Iec103ReadOnlineSelectedSettingsWrap(this.shadowFileId, pProgress, pCancel);
                }
            }

            if (iResult < 0)
            {
                return iResult;
            }

            // Skips isMPToReceive's visibility check, so settings it would reject as hidden still
            // contribute their invisibility masters.
            List<Iec103SettingIdByDotNet> selectedSettingsExceptInvisibilityMasters = new List<Iec103SettingIdByDotNet>(GetAllSelectedSettingIds(send: false, ignoreVisibilityCheck: true));
            List<Iec103SettingIdByDotNet> invisibilityMasters = new List<Iec103SettingIdByDotNet>(GetInvisibilityMasters(selectedSettingsExceptInvisibilityMasters));

            // We need to update the values of the invisibility masters first, as the values for bulk options depends on the invisibility masters.
            iResult = UpdateSettingsValues(invisibilityMasters);

            if (iResult < 0)
            {
                return iResult;
            }

            // Now that we know the correct values for the invisibility masters, we can update
            // the values of the rest of the selected settings.
            // We also need to update the invisibility masters again, in case they are not in the selection.
            List<Iec103SettingIdByDotNet> selectedSettings = new List<Iec103SettingIdByDotNet>(GetAllSelectedSettingIds(send: false, ignoreVisibilityCheck: false));
            iResult = UpdateSettingsValues(selectedSettings);

            return iResult;
        }

        /// <summary>
        /// Update the values of the settings in the C# cache with the ones in the shadow file.
        /// </summary>
        /// <param name="settingsToUpdate">The settings to update.</param>
        /// <returns>Negative value in case of failure.</returns>
        private int UpdateSettingsValues(List<Iec103SettingIdByDotNet> settingsToUpdate)
        {
            int iResult = 0;

            foreach (Iec103SettingIdByDotNet settingId in settingsToUpdate)
            {
                // Forcing t6m 710 because it has alwaysEnabled and an invisibility master
                Iec103SettingValueStruct mpsValueStructFromDesc = null;
                // Reads the cached struct first, because it is handed to
                // Iec103SetSettingValueStruct together with the shadow value.
                iResult = AIec103DotNetFileDll.Iec103GetSettingValueStruct(settingId, ref mpsValueStructFromDesc);

                if (iResult < 0)
                {
                    return iResult;
                }

                Iec103SettingValueStruct valueFromShadow = AIec103FileDll.Iec103GetSettingValueStructWrap // the wrapper
                    (
                     this.shadowFileId,
                     (int)settingId.recNum
                );

                // -100 marks a record for which the shadow file returned no value; settings
                // processed before it keep their new values.
                if (null == valueFromShadow)
                {
                    return -100;
                }

                AIec103DotNetFileDll.Iec103SetSettingValueStruct(settingId, valueFromShadow, mpsValueStructFromDesc);
            }

            // Returns the last get result, or 0 for an empty list.
            return iResult;
        }

        /// <summary>
        /// This setter and the four after it are identical forwarders to the shadow-file setter;
        /// only their names differ.
        /// </summary>
        internal int SetSettingValueStruct_DPSelectionTab_InShadow(int recNum, Iec103SettingValueStruct value, bool forceSet)
        {
            return AIec103FileDll.Iec103SetSettingValueStructWrap(this.shadowFileId, recNum, value, forceSet);
        }

        internal int SetSettingValueStruct_DPConfigTab_InShadow(int recNum, Iec103SettingValueStruct value, bool forceSet)
        {
            return AIec103FileDll.Iec103SetSettingValueStructWrap(this.shadowFileId, recNum, value, forceSet);
        }

        internal int SetSettingValueStruct_DPLogic_InShadow(int recNum, Iec103SettingValueStruct value, bool forceSet)
        {        
            return AIec103FileDll.Iec103SetSettingValueStructWrap(this.shadowFileId, recNum, value, forceSet);
        }

        internal int SetSettingValueStruct_DPLogicOred_InShadow(int recNum, Iec103SettingValueStruct value, bool forceSet)
        {
            return AIec103FileDll.Iec103SetSettingValueStructWrap(this.shadowFileId, recNum, value, forceSet);
        }

        internal int SetSettingValueStruct_DPLogicDNP_InShadow(int recNum, Iec103SettingValueStruct value, bool forceSet)
        {            
            return AIec103FileDll.Iec103SetSettingValueStructWrap(this.shadowFileId, recNum, value, forceSet);
        }

        /// <summary>
        /// Asks the native library whether a log was generated for the current shadow file, and
        /// writes the answer through the pointer.
        /// </summary>
        internal unsafe int WasKommprotLogGenerated(bool* wasKommprotLogGenerated)
        {
            return AIec103FileDll.Iec103WasKommprotLogGenerated(shadowFileId, wasKommprotLogGenerated);
        }

        /// <summary>
        /// Syncs the selection, then asks the native library to dump the shadow file to pFileName
        /// with userNotes. A failed sync returns its negative code without dumping.
        /// </summary>
        internal int DumpSettings(int lFileId, string pFileName, string userNotes) // lFileId == shadowFileId
        {
            int iResult = 0;

            iResult = SyncShadowSelection();
            if (iResult < 0)
            {
                return iResult;
            }

            iResult = AIec103FileDll.Iec103DumpWrap(this.shadowFileId, pFileName, userNotes);

            return iResult;
        }

        /// <summary>
        /// Loads the PSL from the shadow file.
        /// </summary>
        /// <returns>A byte array containing the PSL.</returns>
        internal byte[] LoadPSL()
        {
            // Returns null without calling native code when no shadow file is open.
            if (this.shadowFileId <= 0)
            {
                return null;
            }

            return AIec103DotNetFileDll.Iec103LoadPSL(this.shadowFileId);
        }

        /// <summary>
        /// Saves the PSL to the shadow file.
        /// </summary>
        /// <returns>The save operation result.</returns>
        internal bool SavePSL(byte[] arr)
        {
            // Returns false without calling native code when no shadow file is open.
            if (this.shadowFileId <= 0)
            {
                return false;
            }

            return AIec103DotNetFileDll.Iec103SavePSL(this.shadowFileId, arr);
        }
    }
}
