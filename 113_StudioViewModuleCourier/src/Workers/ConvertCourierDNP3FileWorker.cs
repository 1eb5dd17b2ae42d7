/*
 * Converts Courier DNP3 settings from a reference file into a newly created target file. OnDoWork
 * runs fixed stages, returning early on failure or cancellation: it creates the target from a
 * dummy destination device, reads both files, walks the reference settings tree copying each
 * visible cell into the matching target cell, force-writes the target and reports counts. The copy
 * helpers share the four counters and the warning flag. OnRunWorkerCompleted reads those, with
 * Succeeded, to pick Error, SuccessWithWarning or Success, after disposing both file wrappers.
 */
using Melrovex.Globalization;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using Studio.Data.Driver;
using Studio.Data.Driver.Courier;
using Studio.Data.Driver.File;
using Studio.Data.Facade;
using Studio.Data.Model.Configuration;

namespace Studio.View.Module.Courier.Workers
{
    internal class ConvertCourierDNP3FileWorker : BackgroundOperation
    {
        /// <summary>
        /// Reference file. Its settings tree is the source of every copied value, and it is only
        /// read, never written.
        /// </summary>
        private readonly AFileSetting mInputFileWrapper;
        /// <summary>
        /// Target file. It is created on disk first, then read back so its settings tree can be
        /// searched and filled, and finally force-written.
        /// </summary>
        private readonly AFileSetting mOutputFileWrapper;
        private readonly IDriverManager mDriverManager;
        /// <summary>
        /// Only passed to CreateFile, where it determines the layout of the new target file whose
        /// cells are later filled from the reference.
        /// </summary>
        private readonly DataDevice mDummyDstDevice;

        /// <summary>
        /// Set by any per-cell or per-point problem. It only turns Success into SuccessWithWarning
        /// and never causes Error by itself.
        /// </summary>
        private bool mWarning;
        /// <summary>
        /// Each visible reference setting adds one to exactly one of this counter,
        /// mFailedToConvertCount or mTargetCellNotExistCount. A final value of zero makes the run
        /// an Error.
        /// </summary>
        private int mConvertedCount;
        private int mFailedToConvertCount;
        private int mTargetCellNotExistCount;
        /// <summary>
        /// Counted once per DNP3 point setting that lost at least one point. Such a setting is also
        /// counted in mConvertedCount, so the two overlap.
        /// </summary>
        private int mNotFullyConvertedCount;

        internal ConvertCourierDNP3FileWorker(string inputFile, string outputFile, DataDevice dummyDstDevice, IDriverManager driverManager)
        {
            this.mInputFileWrapper = this.GetFileWrapper(inputFile);
            this.mOutputFileWrapper = this.GetFileWrapper(outputFile);
            this.mDriverManager = driverManager;
            this.mDummyDstDevice = dummyDstDevice;
        }

        /// <summary>
        /// Splits the path into directory and file name on a new DNP file object. For example,
        /// "C:\cfg\a.dnp" gives FilePath "C:\cfg" and FileName "a.dnp". A bare file name gives an
        /// empty directory.
        /// </summary>
        AFileSetting GetFileWrapper(string filePath)
        {
            AFileSetting fileWrapper = new ACourierDNPFile();
            fileWrapper.FilePath = Path.GetDirectoryName(filePath);
            fileWrapper.FileName = Path.GetFileName(filePath);
            return fileWrapper;
        }

        protected override void OnDoWork(DoWorkEventArgs e)
        {
            base.OnDoWork(e);

            // Cleared up front so that every early return, whether failure or cancellation, leaves
            // it false and completion reports Error.
            base.Succeeded = false;

            base.ChangeMessage(LanguageResources.GetString("CreatingNewTargetFile") + "...");

            // The target must exist on disk before it can be read back below, so creation comes
            // first. A failure here stops the run before anything is read.
            if (!this.CreateDNPFile(this.mOutputFileWrapper.FullFileName, this.mDummyDstDevice))
            {
                return;
            }

            // Cancellation is checked only between stages and per element inside CopySettings. A
            // stage that has already started runs to the end.
            if (base.Canceled)
            {
                return;
            }

            base.ChangeMessage(LanguageResources.GetString("ReadingReferenceFile") + ": " + this.mInputFileWrapper.FileName + "...");

            if (!this.LoadDNPData(this.mInputFileWrapper))
            {
                return;
            }

            if (base.Canceled)
            {
                return;
            }
                
            base.ChangeMessage(LanguageResources.GetString("ReadingTargetFile") + ": " + this.mOutputFileWrapper.FileName + "...");

            // The freshly created target is read so that its settings collection holds the dummy
            // device's cells. FindMatchingSetting searches this collection.
            if (!this.LoadDNPData(this.mOutputFileWrapper))
            {
                return;
            }

            if (base.Canceled)
            {
                return;
            }

            base.ChangeMessage(LanguageResources.GetString("ReferenceFileModelNumber") + ": " + this.mInputFileWrapper.Model + ".");
            base.ChangeMessage(LanguageResources.GetString("TargetFileModelNumber") + ": " + this.mOutputFileWrapper.Model + ".");
            base.ChangeMessage(LanguageResources.GetString("ConvertingFile") + "...");
            
            // Only the reference tree is walked. Target cells without a reference counterpart keep
            // the values the new file was created with.
            this.CopySettings(this.mInputFileWrapper.SettingsCollection);

            if (base.Canceled)
            {
                return;
            }
            
            base.ChangeMessage(LanguageResources.GetString("WritingTargetFile") + ": " + this.mOutputFileWrapper.FileName + "...");
            // Hidden-value checks are skipped by the forced write. A failed save still leaves the
            // counters set, but completion reports the run as failed.
            if (!this.SaveDNPFile(this.mOutputFileWrapper))
            {
                return;
            }

            base.ChangeMessage(LanguageResources.GetString("ConversionFinished") + ".");
            // The reported counts are only meaningful after a complete run. Early returns skip
            // this summary, although the counters may already be partly filled.
            base.ChangeMessage(string.Format("{0}: {1}.", LanguageResources.GetString("NumberOfCellsNotFoundInTarget"), this.mTargetCellNotExistCount));
            base.ChangeMessage(string.Format("{0}: {1}.", LanguageResources.GetString("NumberOfCellsConverted"), this.mConvertedCount));
            base.ChangeMessage(string.Format("{0}: {1}.", LanguageResources.GetString("NumberOfCellsFailedToConvert"), this.mFailedToConvertCount));
            base.ChangeMessage(string.Format("{0}: {1}.", LanguageResources.GetString("NumberOfCellsPartiallyConverted"), this.mNotFullyConvertedCount));

            base.Succeeded = true;
        }

        /// <summary>
        /// Success is judged by the file existing afterwards, not by CreateFile throwing nothing.
        /// An exception, or a call that leaves no file, ends with the same "could not create"
        /// message, the exception text preceding it.
        /// </summary>
        private bool CreateDNPFile(string path, DataDevice device)
        {
            try
            {
                this.mDriverManager.CreateFile(path, device, FileFolderEnum.CourierDNP);
                return File.Exists(path);
            }
            catch (Exception ex)
            {
                base.ChangeMessage(ex.ToString());
            }

            base.ChangeMessage(LanguageResources.GetString("CouldNotCreateFile") + ".");
            return false;
        }

        /// <summary>
        /// Read is taken to succeed only when it returns 0. Any other code is shown in the message,
        /// and an exception is logged with its text before the generic message.
        /// </summary>
        private bool LoadDNPData(AFileSetting file)
        {
            try
            {
                int result = file.Read();
                if (result == 0)
                {
                    return true;
                }
                
                base.ChangeMessage(string.Format("{0} ({1}: {2}).", LanguageResources.GetString("CouldNotReadFile"), LanguageResources.GetString("Error"), result));
            }
            catch (Exception ex)
            {
                base.ChangeMessage(ex.ToString());
                base.ChangeMessage(LanguageResources.GetString("CouldNotReadFile") + ".");
            }
            
            return false;
        }

        /// <summary>
        /// Same contract as LoadDNPData, using ForceWrite: 0 means saved, any other code or an
        /// exception means failure.
        /// </summary>
        private bool SaveDNPFile(AFileSetting file)
        {
            try
            {
                int result = file.ForceWrite();
                if (result == 0)
                {
                    return true;
                }

                base.ChangeMessage(string.Format("{0} ({1}: {2}).", LanguageResources.GetString("CouldNotSaveFile"), LanguageResources.GetString("Error"), result));
            }
            catch (Exception ex)
            {
                base.ChangeMessage(ex.ToString());
                base.ChangeMessage(LanguageResources.GetString("CouldNotSaveFile") + ".");
            }
            return false;
        }

        /// <summary>
        /// Recurses depth-first through the reference tree. DNP settings are copied, groups are
        /// descended into, and any other element type is ignored. Hidden settings and hidden groups
        /// are skipped together with everything beneath them. A null collection reports incorrect
        /// input and copies nothing.
        /// </summary>
        private void CopySettings(ISettingsCollection collection)
        {
            if (collection == null)
            {
                base.ChangeMessage(LanguageResources.GetString("IncorrectInput") + ".");
                return;
            }

            for (int i = 0; i < collection.Count; i++)
            {
                // Checked per element and at each recursion level, so a cancel stops the walk at
                // the next element. Counters then hold partial totals, but Succeeded stays false.
                if (base.Canceled)
                {
                    return;
                }

                ISettingElement element = collection.GetChild(i);
                ACourierDNPSetting setting = element as ACourierDNPSetting;
                if (setting != null)
                {
                    if (setting.Visible == false)
                    {
                        //Hidden settings should be skipped (since such changes will not be reflected further on anyway).
                        continue;
                    }

                    // The match is searched across the whole target tree rather than within the
                    // corresponding group. A source cell can therefore land in a differently
                    // nested target group.
                    ACourierDNPSetting dstSetting = this.FindMatchingSetting(setting, this.mOutputFileWrapper.SettingsCollection);
                    if (dstSetting == null)
                    {
                        base.ChangeMessage("'" + setting.Name.Trim() + "' " + LanguageResources.GetString("CellDoesNotExistInTargetFile") + ".", MessageBoxIcon.Exclamation);
                        this.mWarning = true;
                        this.mTargetCellNotExistCount++;
                    }
                    else if (this.CopySettingValue(setting, dstSetting))
                    {
                        this.mConvertedCount++;
                    }
                    else
                    {
                        base.ChangeMessage("'" + setting.Name.Trim() + "' " + LanguageResources.GetString("CellCouldNotBeConverted") + ".", MessageBoxIcon.Exclamation);
                        this.mWarning = true;
                        this.mFailedToConvertCount++;
                    }
                }
                else
                {
                    ACourierDNPSettingsGroup settingGroup = element as ACourierDNPSettingsGroup;
                    if (settingGroup != null)
                    {
                        if (settingGroup.Visible == false)
                        {
                            //Hidden settings (groups) should be skipped (since such changes will not be reflected further on anyway).
                            continue;
                        }

                        this.CopySettings(settingGroup);
                    }
                }
            }
        }

        /// <summary>
        /// Depth-first search returning the first element in child order whose GenericId and Type
        /// both equal the source's. Each element is tested as a setting before being tested as a
        /// nested collection. Returns null for a null collection or when nothing matches, which the
        /// caller counts as a missing target cell.
        /// </summary>
        private ACourierDNPSetting FindMatchingSetting(ACourierDNPSetting setting, ISettingsCollection collection)
        {
            if (collection == null)
            {
                return null;
            }

            for (int i = 0; i < collection.Count; i++)
            {
                ISettingElement element = collection.GetChild(i);
                ACourierDNPSetting dnpSetting = element as ACourierDNPSetting;
                if (dnpSetting != null && dnpSetting.GenericId == setting.GenericId && dnpSetting.Type == setting.Type)
                {
                    return dnpSetting;
                }

                ISettingsCollection childCollection = element as ISettingsCollection;
                if (childCollection != null)
                {
                    ACourierDNPSetting matchingSetting = this.FindMatchingSetting(setting, childCollection);
                    if (matchingSetting != null)
                    {
                        return matchingSetting;
                    }    
                }
            }

            return null;
        }

        /// <summary>
        /// Dispatches on the source type. Binary, counter and analog cells copy DNP3 point lists.
        /// Bitmap and numeric cells copy the raw value, with clamping only for numeric. Both
        /// combobox kinds map text to a target index, and help cells copy display text. Any other
        /// type is logged and returns false, which the caller counts as failed to convert.
        /// </summary>
        private bool CopySettingValue(ISetting srcSetting, ISetting dstSetting)
        {
            if (srcSetting == null || 
                dstSetting == null)
            {
                base.ChangeMessage(LanguageResources.GetString("IncorrectInput") + ".");
                return false;
            }

            try
            {
                switch (srcSetting.Type)
                {
                    case ISetting.tagDataType.TYPE_BINARY_INPUT:
                    case ISetting.tagDataType.TYPE_BINARY_OUTPUT:
                    case ISetting.tagDataType.TYPE_COUNTER:
                    case ISetting.tagDataType.TYPE_ANALOG_INPUT:
                        return this.CopyDNP3Points(srcSetting, dstSetting, srcSetting.Type);
                    case ISetting.tagDataType.TYPE_BITMAP:
                        return this.CopyValue(srcSetting, dstSetting);
                    case ISetting.tagDataType.TYPE_COMBOBOX:
                        return this.CopyIndexValue(srcSetting, dstSetting);
                    case ISetting.tagDataType.TYPE_HELP:
                        return this.CopyPresentationValue(srcSetting, dstSetting);
                    case ISetting.tagDataType.TYPE_NUMERIC:
                        return this.CopyValue(srcSetting, dstSetting);
                    case ISetting.tagDataType.TYPE_VIEW_COMBOBOX:
                        return this.CopyIndexValue(srcSetting, dstSetting);
                    default:
                        base.ChangeMessage(string.Format("'{0}' {1}: '{2}'.", srcSetting.Name.Trim(), LanguageResources.GetString("TypeNotSupported"), srcSetting.Type));
                        break;
                }
            }
            catch (Exception ex)
            {
                base.ChangeMessage(ex.ToString());
            }

            return false;
        }

        /// <summary>
        /// Builds the target's point list from the source's points of the given kind. Each point is
        /// matched to the target master point with the same Mpi and recreated from that master. All
        /// points are applied in a single SetPoints call. Dropped points still return true. For
        /// example, source points with Mpi 1, 2 and 5 against target masters 1 and 2 set two
        /// points, log point 5, count the setting as converted and add one to
        /// mNotFullyConvertedCount.
        /// </summary>
        private bool CopyDNP3Points(ISetting srcSetting, ISetting dstSetting, ISetting.tagDataType type)
        {
            try
            {
                ACourierDNPSetting srcDnpSetting = srcSetting as ACourierDNPSetting;
                if (srcDnpSetting == null)
                {
                    return false;
                }

                List<Dnp3Point> points = null;
                switch (type)
                {
                    case ISetting.tagDataType.TYPE_BINARY_INPUT:
                        // Each typed list is cast to the common Dnp3Point base so the matching
                        // loop below handles all four kinds the same way.
                        points = srcDnpSetting.GetBinaryInputPointsList().Cast<Dnp3Point>().ToList();
                        break;
                    case ISetting.tagDataType.TYPE_BINARY_OUTPUT:
                        points = srcDnpSetting.GetBinaryOutputPointsList().Cast<Dnp3Point>().ToList();
                        break;
                    case ISetting.tagDataType.TYPE_COUNTER:
                        points = srcDnpSetting.GetCounterPointsList().Cast<Dnp3Point>().ToList();
                        break;
                    case ISetting.tagDataType.TYPE_ANALOG_INPUT:
                        points = srcDnpSetting.GetAnalogInputPointsList().Cast<Dnp3Point>().ToList();
                        break;
                }

                if (points == null)
                {
                    return false;
                }

                ACourierDNPSetting dstDnpSetting = dstSetting as ACourierDNPSetting;
                if (dstDnpSetting == null)
                {
                    return false;
                }

                // The target's existing points are cleared before matching. The result therefore
                // holds only points carried over from the source, never a merge with what the new
                // file had.
                dstDnpSetting.RemoveAllPoints();
                List<Dnp3Point> masterPoints = dstDnpSetting.GetMasterPointsList();
                List<Dnp3PointConfigured> pointsToAdd = new List<Dnp3PointConfigured>();
                bool notAllMastersCopied = false;
                foreach (Dnp3Point pointToCopy in points)
                {
                    Dnp3Point masterPoint = masterPoints.FirstOrDefault(x => x.Mpi == pointToCopy.Mpi);
                    if (masterPoint == null)
                    {
                        base.ChangeMessage("'" + srcSetting.Name.Trim() + "' '" + pointToCopy.Desc.Trim() + "' " +
                            LanguageResources.GetString("CellValueCouldNotBeSetTargetNotExist") + ".");
                        notAllMastersCopied = true;
                        continue;
                    }

                    // A point whose creation fails only raises the warning flag. Unlike a missing
                    // master, it does not count the setting as partially converted.
                    Dnp3PointConfigured dnp3PointConfigured = dstDnpSetting.CreatePoint(masterPoint, -1);
                    if (dnp3PointConfigured == null)
                    {
                        base.ChangeMessage("'" + srcSetting.Name.Trim() + "' '" + pointToCopy.Desc.Trim() + "' " +
                            LanguageResources.GetString("ValuePointCouldNotBeCreatedForTarget") + ".");
                        this.mWarning = true;
                        continue;
                    }

                    pointsToAdd.Add(dnp3PointConfigured);
                }

                if (notAllMastersCopied)
                {
                    this.mWarning = true;
                    this.mNotFullyConvertedCount++;
                }

                dstDnpSetting.SetPoints(pointsToAdd);
                return true;
            }
            catch (Exception ex)
            {
                base.ChangeMessage(ex.ToString());
            }

            return false;
        }

        /// <summary>
        /// Copies the raw value string. A numeric source whose value and the target's MaxValue both
        /// parse as int, and exceeds it, is clamped. For example, source "150" against MaxValue
        /// "100" sets "100" and warns. If either string fails to parse, the source value is copied
        /// unchecked. Bitmap values always take the plain copy.
        /// </summary>
        private bool CopyValue(ISetting srcSetting, ISetting dstSetting)
        {
            try
            {
                int maxDstValue;
                int srcValue;
                if (srcSetting.Type == ISetting.tagDataType.TYPE_NUMERIC && 
                    int.TryParse(dstSetting.MaxValue, out maxDstValue) && 
                    int.TryParse(srcSetting.Value, out srcValue) &&
                    srcValue > maxDstValue)
                {
                    //Requested value larger than provided Max value in destination setting, set to largest valid value.
                    string newValue = dstSetting.MaxValue;
                    // The value is written and a warning raised only when clamping actually
                    // changes the target. A target already at the maximum returns true silently.
                    if (!dstSetting.Value.Equals(newValue))
                    {
                        dstSetting.Value = newValue;
                        base.ChangeMessage("'" + srcSetting.Name.Trim() + "' " + LanguageResources.GetString("ValueReducedTo") + " '" + newValue + "'.", MessageBoxIcon.Exclamation);
                        this.mWarning = true;
                    }
                    return true;
                }

                // Assignment is skipped when the values are already equal, so an unchanged target
                // cell is not written again.
                if (dstSetting.Value.Equals(srcSetting.Value) == false)
                {
                    dstSetting.Value = srcSetting.Value;
                }
                return true;
            }
            catch (Exception ex)
            {
                base.ChangeMessage(ex.ToString());
            }
            
            return false;
        }

        /// <summary>
        /// Writes the source's presentation text, not its stored value, as the target's value.
        /// </summary>
        private bool CopyPresentationValue(ISetting srcSetting, ISetting dstSetting)
        {
            try
            {
                dstSetting.Value = srcSetting.ValuePresentation;
                return true;
            }
            catch (Exception ex)
            {
                base.ChangeMessage(ex.ToString());
            }

            return false;
        }

        /// <summary>
        /// Looks up the source value's text among the target's index strings, comparing both sides
        /// trimmed, and stores the position of that string as the target value. For example, source
        /// "On" with target strings ["Off", " On"] matches " On" at index 1, so the target value
        /// becomes "1". No match, or a match that is an empty string, fails the cell.
        /// </summary>
        private bool CopyIndexValue(ISetting srcSetting, ISetting dstSetting)
        {
            try
            {
                string presentationValue = dstSetting.IndexStrings.FirstOrDefault(x => x.Trim().Equals(srcSetting.Value.Trim()));
                if (string.IsNullOrEmpty(presentationValue))
                {
                    //Source value was out of range of destination settings index range, cannot convert..
                    base.ChangeMessage("'" + srcSetting.Name.Trim() + "' '" + srcSetting.Value.Trim() + "' " +
                        LanguageResources.GetString("ValueOutOfTargetCellRange") + ".");
                    return false;
                }
                
                // IndexOf finds the first equal string in the list, so with duplicate index
                // strings the earliest position is used.
                dstSetting.Value = dstSetting.IndexStrings.IndexOf(presentationValue).ToString();
                return true;
            }
            catch (Exception ex)
            {
                base.ChangeMessage(ex.ToString());
            }
            
            return false;
        }

        /// <summary>
        /// The wrappers are released before the status is set. The status depends on Succeeded and
        /// the counters, so a run with no converted cells fails even if it was saved.
        /// </summary>
        protected override void OnRunWorkerCompleted(RunWorkerCompletedEventArgs e)
        {
            base.OnRunWorkerCompleted(e);

            this.DisposeWrapper(this.mInputFileWrapper);
            this.DisposeWrapper(this.mOutputFileWrapper);

            // Checks run in priority order: failure or zero converted cells gives Error before the
            // warning flag is considered. For example, a saved run with 3 converted cells and one
            // clamped value gives SuccessWithWarning.
            if (!base.Succeeded || this.mConvertedCount == 0)
            {
                base.Status = BackgroundOperationStatus.Error;
                return;
            }

            if (this.mWarning)
            {
                base.Status = BackgroundOperationStatus.SuccessWithWarning;
                return;
            }

            base.Status = BackgroundOperationStatus.Success;
        }

        /// <summary>
        /// Any exception from Dispose is swallowed, so a failure on the input wrapper still lets
        /// the output wrapper be disposed and the status be set.
        /// </summary>
        private void DisposeWrapper(AFileSetting wrapper)
        {
            try
            {
                wrapper.Dispose();
            }
            catch (Exception)
            { }
        }
    }
}
