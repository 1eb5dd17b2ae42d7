/*
 * Loads a P6DMOD data model from a file so its regional (German-slot) texts can be listed and
 * edited by their English reference text, then saved again. Read calls readDMod, marks the file
 * opened and builds six lookup tables. Each table maps a reference text to the model indices, or
 * abbreviation groups, that carry it. ReleaseDescriptor clears those tables and marks the file
 * closed. The Get…TextList methods read the regional text at the stored indices, and the Set…
 * methods fit the new text to a fixed width and write it to every index for that reference. Write
 * and WriteAs save the model with the country code derived from LanguageCode, and Create copies a
 * template model file to the configured path.
 */
using System;
using System.Collections.Generic;
using System.IO;
using IEC103DotNetDriver.Bridge;
using IEC103DotNetDriver.Module;
using IEC103DotNetDriver.SR;
using Studio.Data.Driver.File;
using Studio.Data.Model.Configuration;
using Studio.Logger;

namespace IEC103DotNetDriver.File.Iec103
{
    public class Iec103MTEFile : AFileTyped
    {
        /// <summary>
        /// Native model that every getter and setter goes through; it is created once in the
        /// constructor and reused by every later Read.
        /// </summary>
        private P6DMOD dataModel;
        /// <summary>
        /// True only after readDMod returned 0; every public getter and setter, Write and WriteAs
        /// check it first.
        /// </summary>
        private bool isOpened;
        /// <summary>
        /// Maps each address text to the first model index that has it; later indices with the same
        /// text are not recorded.
        /// </summary>
        private Dictionary<string, int> addressTextData;
        /// <summary>
        /// Maps trimmed English unit text to every index using it, so one SetUnitText call updates
        /// all of them; each list holds at least one index because it is created with one.
        /// </summary>
        private Dictionary<string, List<int>> unitsTextData;
        private Dictionary<string, List<int>> functionGroupsTextData;
        private Dictionary<string, List<int>> menuTreeTextData;
        /// <summary>
        /// Maps an English abbreviation item to pairs of (item position inside its group, regional
        /// group for the same menu entry); one group object can appear under several references.
        /// </summary>
        private Dictionary<string, List<KeyValuePair<int, MenuTreeAbbrevGroup>>> menuTreeAbbrevTextData;
        private Dictionary<string, List<int>> selectionTablesTextData;

        /// <summary>
        /// Result codes returned as int; None is 0, the same value the native calls return on
        /// success, so a successful Read or Write returns 0 either way.
        /// </summary>
        private enum Error
        {
            None = 0,
            ExceptionThrown = 1,
            OperationFailed = 2,
            OperationNotSupported = 3,
            InvalidParameters = 4,
            FileIsNotOpened = 5,
            CannotFindDataModel = 6,
            FileNotExist = 7,
        }

        #region --- properties ---

        public Iec103MTELanguageCode LanguageCode { get; set; }

        #endregion

        #region --- ctor ---

        public Iec103MTEFile()
        {
            dataModel = new P6DMOD();
            isOpened = false;
            // German is also the fallback ExtractLanguageCode uses when the model's country code
            // cannot be parsed or mapped.
            LanguageCode = Iec103MTELanguageCode.German;
            addressTextData = new Dictionary<string, int>();
            unitsTextData = new Dictionary<string, List<int>>();
            functionGroupsTextData = new Dictionary<string, List<int>>();
            menuTreeTextData = new Dictionary<string, List<int>>();
            menuTreeAbbrevTextData = new Dictionary<string, List<KeyValuePair<int, MenuTreeAbbrevGroup>>>();
            selectionTablesTextData = new Dictionary<string, List<int>>();
        }

        /// <summary>
        /// Returns -1 while closed and 255 when the parameter is missing from the model. The setter
        /// does nothing when closed or the parameter is missing, and ignores values outside 0..255,
        /// e.g. 300 is dropped rather than clamped.
        /// </summary>
        public int TextVersion
        {
            get
            {
                if (!this.IsOpened())
                    return -1;

                // The parameter's index is looked up by the high and low byte of 633; -1 means the
                // model has no such entry.
                int mpIdx = dataModel.getMPIndex(NativeMethods.HIBYTE(633), NativeMethods.LOBYTE(633));
                if (mpIdx != -1)
                    return dataModel.getDefaultValue(mpIdx);

                return 255;
            }

            set
            {
                if(!this.IsOpened())
                    return;

                if (value < 0 || value > 255)
                    return ;

                int mpIdx = dataModel.getMPIndex(NativeMethods.HIBYTE(633), NativeMethods.LOBYTE(633));
                if (mpIdx != -1)
                    dataModel.setDefaultValue(mpIdx, value);
            }
        }

        #endregion

        #region --- AFileTyped

        /// <summary>
        /// Transfer to or from a device is not handled by this class; both directions report
        /// OperationNotSupported.
        /// </summary>
        public override int Download()
        {
            return (int)Error.OperationNotSupported;
        }

        public override bool IsOpened()
        {
            return isOpened;
        }

        /// <summary>
        /// Returns 0 on success or an Error code. The old tables are cleared first, so a failed
        /// read leaves the object closed with no stale references from an earlier file.
        /// </summary>
        public override int Read()
        {
            if (!IsFilePathDefined)
            {
                return (int) Error.InvalidParameters;
            }

            var fullFileName = Path.Combine(base.FilePath, base.FileName);
            if (string.IsNullOrEmpty(fullFileName)) return (int) Error.InvalidParameters;

            this.ReleaseDescriptor();

            int returnValue = 0;

            try
            {
                // A thrown exception is logged and reported as ExceptionThrown, and a nonzero
                // native result becomes OperationFailed; in both cases isOpened stays false.
                returnValue = dataModel.readDMod(fullFileName, Parameters.DMTEXT_DEUTSCH,
                    false);
            }
            catch (Exception e)
            {
                EventLogger.Instance.WriteException(e);
                return (int)Error.ExceptionThrown;
            }

            if (returnValue != 0)
            {
                return (int) Error.OperationFailed;
            }

            // The language code and all six tables are rebuilt from the freshly read model; the
            // public getters and setters rely on these tables.
            isOpened = true;
            ExtractLanguageCode();
            ExtractAddressTextData();
            ExtractUnitsTextData();
            ExtractFunctionGroupsTextData();
            ExtractMenuTreeTextData();
            ExtractMenuTreeAbbrevTextData();
            ExtractSelectionTablesTextData();

            return returnValue;
        }

        /// <summary>
        /// Clears the tables only if the file was open, but always marks it closed; the native
        /// model object itself is kept.
        /// </summary>
        public override void ReleaseDescriptor()
        {
            if (this.IsOpened())
            {
                ClearExtractedTextData();
            }
            isOpened = false;
        }

        public override int Upload()
        {
            return (int)Error.OperationNotSupported;
        }

        /// <summary>
        /// Checks run in a fixed order: path, then country code, then open state. A closed file
        /// with an unmappable LanguageCode therefore reports InvalidParameters, not
        /// FileIsNotOpened.
        /// </summary>
        public override int Write()
        {
            if (!IsFilePathDefined)
            {
                return (int) Error.InvalidParameters;
            }

            var fullFileName = System.IO.Path.Combine(base.FilePath, base.FileName);
            if(string.IsNullOrEmpty(fullFileName)) return ((int)Error.InvalidParameters);

            int countryCode = P6DMOD.getCountryCode((int) LanguageCode);
            if (countryCode == -1)
            {
                return (int) Error.InvalidParameters;
            }

            if (!this.IsOpened())
                return (int) Error.FileIsNotOpened;

            int returnValue = 0;
            try
            {
                // The country code is passed to the native writer as its decimal string.
                returnValue = AIec103DotNetFileDll.Iec103WriteDataModel(fullFileName, dataModel, countryCode.ToString());
            }
            catch (Exception e)
            {
                EventLogger.Instance.WriteException(e);
                return (int)Error.ExceptionThrown;
            }

            if (returnValue != 0)
            {
                returnValue = (int) Error.OperationFailed;
            }

            return returnValue;
        }

        /// <summary>
        /// Matches only if the model's device type passes CompareDeviceType against device.Type and
        /// device.Model compares equal to the model's version string. A closed file or any
        /// exception gives false.
        /// </summary>
        public override bool CheckModelMatch(DataDevice device)
        {
            if (!this.IsOpened())
                return false;

            try
            {
                string dllVersion = NativeMethods.TrimEndNullChar(dataModel.getDModVersion());
                string deviceType = NativeMethods.TrimEndNullChar(dataModel.getGeraeteTyp());
                if (!CompareDeviceType(deviceType, device.Type))
                    return false;

                if (device.Model.CompareTo(dllVersion) != 0)
                    return false;
            }
            catch (Exception e)
            {
                EventLogger.Instance.WriteException(e);
                return false;
            }

            return true;
        }
        /// <summary>
        /// Strings of equal length must be exactly equal, so wildcards are not applied there:
        /// "7SJ6X" vs "7SJ61" is false. For different lengths, spaces and 'X' in either string are
        /// skipped. For "7SJ6X1" vs "7SJ61", "7SJ6" matches, the 'X' is skipped, then '1' matches
        /// '1' and both strings end, giving true.
        /// </summary>
        private bool CompareDeviceType(string type1, string type2)
        {
            if (type1 == null || type2 == null)
                return false;

            if (type1.Length == type2.Length)
                return type1.Equals(type2);

            int index1 = 0;
            int index2 = 0;
            while (index1 < type1.Length && index2 < type2.Length)
            {
                // A wildcard in type1 is skipped before type2 is examined; type2's wildcards are
                // skipped only when type1's current character is not one.
                if (type1[index1] == ' ' || type1[index1] == 'X')
                    index1++;
                else if (type2[index2] == ' ' || type2[index2] == 'X')
                    index2++;
                else
                {
                    if (type1[index1] != type2[index2])
                        return false;

                    index1++;
                    index2++;
                }
            }

            // Wildcards left over in one string are skipped; then both strings must be fully
            // consumed, so a trailing unmatched non-wildcard character fails the match.
            while (index1 < type1.Length && (type1[index1] == ' ' || type1[index1] == 'X'))
                index1++;
            while (index2 < type2.Length && (type2[index2] == ' ' || type2[index2] == 'X'))
                index2++;
            return (index1 == type1.Length && index2 == type2.Length);
        }

        /// <summary>
        /// Copies the current file to newFullFilePath, then writes the in-memory model into that
        /// copy, leaving the source file unchanged. File.Copy without overwrite throws if the
        /// target exists, which returns ExceptionThrown.
        /// </summary>
        public int WriteAs(string newFullFilePath)
        {
            if (!IsFilePathDefined)
            {
                return (int) Error.InvalidParameters;
            }

            var fullFileName = System.IO.Path.Combine(base.FilePath, base.FileName);
            if (string.IsNullOrEmpty(fullFileName)) return ((int) Error.InvalidParameters);

            int countryCode = P6DMOD.getCountryCode((int) LanguageCode);
            if (countryCode == -1)
            {
                return (int) Error.InvalidParameters;
            }

            if (!this.IsOpened())
                return (int) Error.FileIsNotOpened;

            if (string.IsNullOrEmpty(newFullFilePath))
                return (int) Error.InvalidParameters;

            try
            {
                System.IO.File.Copy(fullFileName, newFullFilePath);
            }
            catch (Exception e)
            {
                EventLogger.Instance.WriteException(e);
                return (int) Error.ExceptionThrown;
            }

            int retVal = 0;
            try
            {
                retVal = AIec103DotNetFileDll.Iec103WriteDataModel(newFullFilePath, dataModel,
                    countryCode.ToString());
            }
            catch (Exception e)
            {
                EventLogger.Instance.WriteException(e);
                // The partly written copy is removed so a failed save leaves no half-updated file;
                // an error during deletion is swallowed so the original exception code is still
                // returned.
                try
                {
                    if (System.IO.File.Exists(newFullFilePath)) 
                        System.IO.File.Delete(newFullFilePath);
                }
                catch (Exception)
                {
                    // Ignored
                }

                return (int) Error.ExceptionThrown;
            }

            // A nonzero native result is reported as OperationFailed and the copy is deleted, just
            // as on an exception.
            if (retVal != 0)
            {
                retVal = (int) Error.OperationFailed;
                try
                {
                    if (System.IO.File.Exists(newFullFilePath)) 
                        System.IO.File.Delete(newFullFilePath);
                }
                catch (Exception)
                {
                    // Ignored
                }
            }

            return retVal;
        }

        /// <summary>
        /// Copies the template model chosen by Type, Model and Language from the data model
        /// directory to FilePath/FileName. ReleaseDescriptor runs before and, via finally, after
        /// the copy, so the object is always closed afterwards and Read must be called to load the
        /// new file.
        /// </summary>
        public int Create()
        {
            this.ReleaseDescriptor();

            if (!IsDeviceInfoDefined)
            {
                return (int) Error.InvalidParameters;
            }

            if (!IsFilePathDefined)
            {
                return (int) Error.InvalidParameters;
            }

            try
            {
                var modelDir = AIec103DotNetFileDll.Iec103GetDataModelDir();
                var modelFileName = AIec103DotNetFileDll.Iec103GetModelFileName(Type, Model, Language);
                if (string.IsNullOrEmpty(modelDir) || string.IsNullOrEmpty(modelFileName))
                {
                    return (int) Error.CannotFindDataModel;
                }

                var sourceFile = Path.Combine(modelDir, modelFileName);
                if (!System.IO.File.Exists(sourceFile))
                {
                    return (int) Error.FileNotExist;
                }

                var fullFileName = Path.Combine(base.FilePath, base.FileName);

                // Throws if the target already exists; the exception is logged and returned as
                // ExceptionThrown.
                System.IO.File.Copy(sourceFile, fullFileName);

                // The copy gets the current time as its write time rather than the template's.
                System.IO.File.SetLastWriteTime(fullFileName, DateTime.Now);

                return (int) Error.None;
            }
            catch (Exception e)
            {
                EventLogger.Instance.WriteException(e);
                return (int) Error.ExceptionThrown;
            }
            finally
            {
                this.ReleaseDescriptor();
            }
        }

        private bool IsDeviceInfoDefined
        {
            get { return !string.IsNullOrEmpty(Type) && !string.IsNullOrEmpty(Model) && !string.IsNullOrEmpty(Language); }
        }

        private bool IsFilePathDefined
        {
            get { return !string.IsNullOrEmpty(FileName) && !string.IsNullOrEmpty(FilePath); }
        }
        #endregion

        private void ClearExtractedTextData()
        {
            addressTextData.Clear();
            unitsTextData.Clear();
            functionGroupsTextData.Clear();
            menuTreeTextData.Clear();
            menuTreeAbbrevTextData.Clear();
            selectionTablesTextData.Clear();
        }

        /// <summary>
        /// The model's country code string has trailing nulls removed and is parsed as an int, then
        /// mapped through P6DMOD.getLanguageCode. The result is kept only if it names a defined
        /// Iec103MTELanguageCode; otherwise LanguageCode stays German.
        /// </summary>
        private void ExtractLanguageCode()
        {
            int countryCode;
            bool result = int.TryParse(NativeMethods.TrimEndNullChar(dataModel.getCountryCode()), out countryCode);
            LanguageCode = Iec103MTELanguageCode.German;

            if (result)
            {
                int newValue = P6DMOD.getLanguageCode(countryCode);
                if (Enum.IsDefined(typeof(Iec103MTELanguageCode), newValue))
                {
                    LanguageCode = (Iec103MTELanguageCode) newValue;
                }
            }
        }

        #region --- Address text management ---

        public int MaxAddressItemLength => Parameters.ADRTEXTLEN;

        /// <summary>
        /// Builds reference → (English, trimmed regional) for every index with a non-empty address
        /// text; when texts repeat, the first index wins. Returns an empty dictionary while closed.
        /// </summary>
        public Dictionary<string, KeyValuePair<string, string>> GetAddressesTextList()
        {
            Dictionary<string, KeyValuePair<string, string>> addresses = new Dictionary<string, KeyValuePair<string, string>>();
            if (!this.IsOpened())
                return addresses;

            int numberAddresses = dataModel.getAnzMP();

            for (int idx = 0; idx < numberAddresses; idx++)
            {
                string reference = dataModel.getMPAText(idx);
                if (string.IsNullOrEmpty(reference) || addresses.ContainsKey(reference))
                    continue;

                string english = dataModel.getDescrText(idx, (int)Parameters.DMTEXT_ENGLISCH);
                var regionalText = dataModel.getDescrText(idx, (int)Parameters.DMTEXT_DEUTSCH);
                string regional = regionalText.TrimEnd();
                addresses.Add(reference, new KeyValuePair<string, string>(english, regional));
            }

            return addresses;
        }

        /// <summary>
        /// Builds the index lookup used by SetAddressText; unlike GetAddressesTextList it does not
        /// skip empty texts.
        /// </summary>
        private void ExtractAddressTextData()
        {
            int numberAddresses = dataModel.getAnzMP();

            for (int idx = 0; idx < numberAddresses; idx++)
            {
                string reference = dataModel.getMPAText(idx);
                if (!addressTextData.ContainsKey(reference))
                {
                    addressTextData.Add(reference, idx);
                }
            }
        }

        /// <summary>
        /// Unknown addresses and calls while closed are ignored silently. The text is cut to or
        /// right-padded with spaces up to exactly ADRTEXTLEN; with a width of 10, "Trip" is written
        /// as "Trip" followed by six spaces. Only the single stored index is written.
        /// </summary>
        public void SetAddressText(string address, string regional)
        {
            if (!this.IsOpened())
                return ;

            if (!addressTextData.ContainsKey(address))
                return ;

            if (regional.Length > MaxAddressItemLength)
            {
                regional = regional.Substring(0, MaxAddressItemLength);
            }
            else
            {
                regional = regional.PadRight(MaxAddressItemLength, ' ');
            }

            dataModel.setDescrText(addressTextData[address], regional, Parameters.DMTEXT_DEUTSCH);
        }
        #endregion

        #region --- Units text management ---

        public int MaxUnitItemLength => Parameters.EINHEITTEXTLEN;

        /// <summary>
        /// Reads the regional text of the first index listed for each reference; the setter writes
        /// the same text to all of them.
        /// </summary>
        public List<KeyValuePair<string, string>> GetUnitsTextList()
        {
            List<KeyValuePair<string, string>> unitsTextList = new List<KeyValuePair<string, string>>();
            if (!this.IsOpened())
                return unitsTextList;

            foreach (string reference in unitsTextData.Keys)
            {
                int idx = unitsTextData[reference][0];
                string regional = dataModel.getEinheit(idx, (int)Parameters.DMTEXT_DEUTSCH).TrimEnd();
                unitsTextList.Add(new KeyValuePair<string, string>(reference, regional));
            }

            return unitsTextList;
        }

        private void ExtractUnitsTextData()
        {
            int numberUnits = dataModel.getAnzMP();

            for (int idx = 0; idx < numberUnits; idx++)
            {
                // English unit text is trimmed before use as a key, and empty units are skipped.
                string reference = dataModel.getEinheit(idx, (int)Parameters.DMTEXT_ENGLISCH).TrimEnd();
                if (!string.IsNullOrEmpty(reference))
                {
                    if (unitsTextData.ContainsKey(reference))
                    {
                        unitsTextData[reference].Add(idx);
                    }
                    else
                    {
                        unitsTextData.Add(reference, new List<int>() { idx });
                    }
                }
            }
        }

        /// <summary>
        /// Cuts or pads the text to EINHEITTEXTLEN, then writes it to every index sharing the
        /// reference; unknown references or a closed file do nothing.
        /// </summary>
        public void SetUnitText(string reference, string regional)
        {
            if (!this.IsOpened())
                return;

            if (!unitsTextData.ContainsKey(reference))
                return;

            if (regional.Length > MaxUnitItemLength)
            {
                regional = regional.Substring(0, MaxUnitItemLength);
            }
            else
            {
                regional = regional.PadRight(MaxUnitItemLength, ' ');
            }

            foreach (int idx in unitsTextData[reference])
            {
                dataModel.setEinheit(idx, regional, Parameters.DMTEXT_DEUTSCH);
            }
        }
        #endregion

        #region --- Function group text management ---

        public int MaxFunctionGroupTextLength => Parameters.FKTGRPTEXTLEN;

        /// <summary>
        /// Like the units list, reads only the first index per reference and trims trailing spaces
        /// from the regional text.
        /// </summary>
        public List<KeyValuePair<string, string>> GetFunctionGroupsTextList()
        {
            List<KeyValuePair<string, string>> fcntGroupsTextList = new List<KeyValuePair<string, string>>();
            if (!this.IsOpened())
                return fcntGroupsTextList;

            foreach (string reference in functionGroupsTextData.Keys)
            {
                int idx = functionGroupsTextData[reference][0];
                string regional = dataModel.getFktGrpText(idx, (int)Parameters.DMTEXT_DEUTSCH).TrimEnd();
                fcntGroupsTextList.Add(new KeyValuePair<string, string>(reference, regional));
            }

            return fcntGroupsTextList;
        }

        /// <summary>
        /// The English text is used untrimmed and empty texts are kept as a key. Each call appends
        /// indices, so calling it again without clearing lists every index twice.
        /// </summary>
        public void ExtractFunctionGroupsTextData()
        {
            int numberFunctionGroups = dataModel.getAnzMP();

            for (int idx = 0; idx < numberFunctionGroups; idx++)
            {
                string reference = dataModel.getFktGrpText(idx, (int)Parameters.DMTEXT_ENGLISCH);
                if (functionGroupsTextData.ContainsKey(reference))
                {
                    functionGroupsTextData[reference].Add(idx);
                }
                else
                {
                    functionGroupsTextData.Add(reference, new List<int>() { idx });
                }
            }
        }

        /// <summary>
        /// Cuts or pads to FKTGRPTEXTLEN and writes the text to every index of the reference;
        /// unknown references or a closed file are ignored.
        /// </summary>
        public void SetFunctionGroupText(string reference, string regional)
        {
            if (!this.IsOpened())
                return;

            if (!functionGroupsTextData.ContainsKey(reference))
                return;

            if (regional.Length > MaxFunctionGroupTextLength)
            {
                regional = regional.Substring(0, MaxFunctionGroupTextLength);
            }
            else
            {
                regional = regional.PadRight(MaxFunctionGroupTextLength, ' ');
            }

            foreach (int idx in functionGroupsTextData[reference])
            {
                dataModel.setFktGrpText(idx, regional, Parameters.DMTEXT_DEUTSCH);
            }
        }
        #endregion

        #region --- Menu tree text managment ---

        public int MaxMenuTreeTextLength => Parameters.MENUETEXTLEN;

        /// <summary>
        /// For each reference, reads the regional menu text at its first index, removes trailing
        /// null characters, then trims trailing spaces.
        /// </summary>
        public List<KeyValuePair<string, string>> GetMenuTreeTextList()
        {
            List<KeyValuePair<string, string>> menuTreesTextList = new List<KeyValuePair<string, string>>();
            if (!this.IsOpened())
                return menuTreesTextList;

            foreach (string reference in menuTreeTextData.Keys)
            {
                int idx = menuTreeTextData[reference][0];
                string regional = NativeMethods.TrimEndNullChar(dataModel.getMenuText((uint)idx, (int)Parameters.DMTEXT_DEUTSCH));
                regional = regional.TrimEnd();
                menuTreesTextList.Add(new KeyValuePair<string, string>(reference, regional));
            }

            return menuTreesTextList;
        }

        /// <summary>
        /// Starts at menu index 1, so entry 0 is never listed. References lose trailing nulls and
        /// leading spaces only, and texts of one character or less are skipped.
        /// </summary>
        private void ExtractMenuTreeTextData()
        {
            int numberMenuTrees = dataModel.getAnzMenuTab();

            for (int idx = 1; idx < numberMenuTrees; idx++)
            {
                string reference = NativeMethods.TrimEndNullChar(dataModel.getMenuText((uint)idx, (int)Parameters.DMTEXT_ENGLISCH));
                reference = reference.TrimStart();
                if (reference.Length > 1)
                {
                    if (menuTreeTextData.ContainsKey(reference))
                    {
                        menuTreeTextData[reference].Add(idx);
                    }
                    else
                    {
                        menuTreeTextData.Add(reference, new List<int>() { idx });
                    }
                }
            }
        }

        /// <summary>
        /// Cuts or pads to MENUETEXTLEN and writes to every menu index holding the reference; the
        /// key must match the stored text exactly, including any trailing spaces.
        /// </summary>
        public void SetMenuTreeTextData(string reference, string regional)
        {
            if (!this.IsOpened())
                return ;

            if (!menuTreeTextData.ContainsKey(reference))
                return ;

            if (regional.Length > MaxMenuTreeTextLength)
            {
                regional = regional.Substring(0, MaxMenuTreeTextLength);
            }
            else
            {
                regional = regional.PadRight(MaxMenuTreeTextLength, ' ');
            }

            foreach (int idx in menuTreeTextData[reference])
            {
                dataModel.setMenuText(idx, regional, Parameters.DMTEXT_DEUTSCH);
            }
        }
        #endregion

        #region --- Selection tables text management ---

        public int MaxSelectionTableTextLength => Parameters.TABTEXTLEN;

        /// <summary>
        /// For each reference, reads the regional selection-table text at its first index with
        /// trailing nulls and spaces removed.
        /// </summary>
        public List<KeyValuePair<string, string>> GetSelectionTablesTextList()
        {
            List<KeyValuePair<string, string>> selectionTablesTextList = new List<KeyValuePair<string, string>>();
            if (!this.IsOpened())
                return selectionTablesTextList;

            foreach (string reference in selectionTablesTextData.Keys)
            {
                int idx = selectionTablesTextData[reference][0];
                string regional = NativeMethods.TrimEndNullChar(dataModel.getAuswahlTabText(idx, (int)Parameters.DMTEXT_DEUTSCH));
                regional = regional.TrimEnd();
                selectionTablesTextList.Add(new KeyValuePair<string, string>(reference, regional));
            }

            return selectionTablesTextList;
        }

        /// <summary>
        /// Every selection-table index from 0 is recorded; the English text loses only trailing
        /// null characters, and empty texts are kept as keys.
        /// </summary>
        private void ExtractSelectionTablesTextData()
        {
            int numberSelectionTable = dataModel.getAnzAuswahlTab();

            for (int idx = 0; idx < numberSelectionTable; idx++)
            {
                string reference = NativeMethods.TrimEndNullChar(dataModel.getAuswahlTabText(idx, (int)Parameters.DMTEXT_ENGLISCH));
                if (selectionTablesTextData.ContainsKey(reference))
                {
                    selectionTablesTextData[reference].Add(idx);
                }
                else
                {
                    selectionTablesTextData.Add(reference, new List<int>() { idx });
                }
            }
        }

        /// <summary>
        /// Cuts or pads to TABTEXTLEN and writes to all indices with this reference; unknown
        /// references or a closed file do nothing.
        /// </summary>
        public void SetSelectionTableText(string reference, string regional)
        {
            if (!this.IsOpened())
                return;

            if (!selectionTablesTextData.ContainsKey(reference))
                return;

            if (regional.Length > MaxSelectionTableTextLength)
            {
                regional = regional.Substring(0, MaxSelectionTableTextLength);
            }
            else
            {
                regional = regional.PadRight(MaxSelectionTableTextLength, ' ');
            }

            foreach (int idx in selectionTablesTextData[reference])
            {
                dataModel.setAuswahlTabText(idx, regional, Parameters.DMTEXT_DEUTSCH);
            }
        }
        #endregion

        #region --- Menu tree abbrev text managment ---

        /// <summary>
        /// Returns the smallest non-negative maximum item length over all groups holding the
        /// reference, so the text fits every group; e.g. groups allowing 4 and 2 give 2. Returns 0
        /// for an unknown reference and -1 if no group reports a non-negative length. It does not
        /// check the open state.
        /// </summary>
        public int GetMaxMenuTreeAbbrevTextLength(string reference)
        {
            if (!menuTreeAbbrevTextData.ContainsKey(reference))
                return 0;

            int minLen = -1;
            int itemLen;
            foreach (KeyValuePair<int, MenuTreeAbbrevGroup> treeGroupIdx in menuTreeAbbrevTextData[reference])
            {
                itemLen = treeGroupIdx.Value.GetMaxItemLength(treeGroupIdx.Key);
                if (itemLen >= 0)
                {
                    if (itemLen < minLen || minLen == -1)
                    {
                        minLen = itemLen;
                    }
                }
            }

            return minLen;
        }

        public char MenuTreeAbbrevGroupSeparator => MenuTreeAbbrevGroup.GroupSeparator;

        public List<KeyValuePair<string, string>> GetMenuTreeAbbrevTextList()
        {
            List<KeyValuePair<string, string>> menuTreeAbbrevsTextList = new List<KeyValuePair<string, string>>();
            if (!this.IsOpened())
                return menuTreeAbbrevsTextList;

            foreach (string reference in menuTreeAbbrevTextData.Keys)
            {
                string regional = GetShortestRegionalAbbrev(reference);
                menuTreeAbbrevsTextList.Add(new KeyValuePair<string, string>(reference, regional));
            }

            return menuTreeAbbrevsTextList;
        }

        /// <summary>
        /// Picks the shortest non-empty regional item among the groups holding the reference,
        /// keeping the first on ties; e.g. "Abc" and "Ab" give "Ab". Returns empty if none is
        /// found.
        /// </summary>
        private string GetShortestRegionalAbbrev(string reference)
        {
            if (!menuTreeAbbrevTextData.ContainsKey(reference))
                return string.Empty;

            string shortestString = string.Empty;
            string regional;
            foreach (KeyValuePair<int, MenuTreeAbbrevGroup> groupIdx in menuTreeAbbrevTextData[reference])
            {
                regional = groupIdx.Value.GetItem(groupIdx.Key);
                if (!string.IsNullOrEmpty(regional))
                {
                    if ((regional.Length < shortestString.Length) || string.IsNullOrEmpty(shortestString))
                    {
                        shortestString = regional;
                    }
                }
            }

            return shortestString;
        }

        /// <summary>
        /// Starts at index 0, unlike ExtractMenuTreeTextData. For each menu entry, the trimmed
        /// English and regional abbreviation strings are parsed into groups. Each English item at
        /// position i is keyed to (i, regional group), so every reference from one entry shares the
        /// same regional group object.
        /// </summary>
        private void ExtractMenuTreeAbbrevTextData()
        {
            int numberMenuTrees = dataModel.getAnzMenuTab();
            string reference;
            string regional;

            for (int keyIdx = 0; keyIdx < numberMenuTrees; keyIdx++)
            {
                reference = NativeMethods.TrimEndNullChar(dataModel.getMenuTextK((uint)keyIdx, Parameters.DMTEXT_ENGLISCH));
                reference = reference.Trim();
                MenuTreeAbbrevGroup menuTreeAbbrevRef = new MenuTreeAbbrevGroup(keyIdx, reference);

                regional = NativeMethods.TrimEndNullChar(dataModel.getMenuTextK((uint)keyIdx, Parameters.DMTEXT_DEUTSCH));
                regional = regional.Trim();
                MenuTreeAbbrevGroup menuTreeAbbrev = new MenuTreeAbbrevGroup(keyIdx, regional);

                for (int itemIdx = 0; itemIdx < menuTreeAbbrevRef.ItemsNumber; itemIdx++)
                {
                    reference = menuTreeAbbrevRef.GetItem(itemIdx);
                    KeyValuePair<int, MenuTreeAbbrevGroup> keyValuePair = new KeyValuePair<int, MenuTreeAbbrevGroup>(itemIdx, menuTreeAbbrev);
                    if (menuTreeAbbrevTextData.ContainsKey(reference))
                    {
                        menuTreeAbbrevTextData[reference].Add(keyValuePair);
                    }
                    else
                    {
                        List<KeyValuePair<int, MenuTreeAbbrevGroup>> keyValuePairs = new List<KeyValuePair<int, MenuTreeAbbrevGroup>>();
                        keyValuePairs.Add(keyValuePair);
                        menuTreeAbbrevTextData.Add(reference, keyValuePairs);
                    }
                }
            }
        }

        /// <summary>
        /// No width fitting happens here; SetItem decides whether the text is accepted. On
        /// acceptance, the whole regional group is serialized with ToString and written back under
        /// its GroupId, so other items in that group are rewritten too.
        /// </summary>
        public void SetMenuTreeAbbrevText(string reference, string regional)
        {
            if (!this.IsOpened())
                return ;

            if (!menuTreeAbbrevTextData.ContainsKey(reference))
                return ;

            List<KeyValuePair<int, MenuTreeAbbrevGroup>> keyValuePair = menuTreeAbbrevTextData[reference];
            for (int idx = 0; idx < keyValuePair.Count; idx++)
            {
                int itemIdx = keyValuePair[idx].Key;
                MenuTreeAbbrevGroup group = keyValuePair[idx].Value;
                if (group.SetItem(itemIdx, regional))
                {
                    dataModel.setMenuTextK(group.GroupId, group.ToString(), Parameters.DMTEXT_DEUTSCH);
                    keyValuePair[idx] = new KeyValuePair<int, MenuTreeAbbrevGroup>(itemIdx, group);
                }
            }
        }
        #endregion
    }
}
