/*
 * Builds one node of a two-sided comparison tree, pairing an element from the main configuration
 * with its counterpart from the compared configuration, where an EmptyElement stands in for a side
 * that has no counterpart. The constructor classifies the pair at once in UpdateStatus and pushes
 * NestedDiff up the Parent chain through the Status setter, so a parent entry must exist before
 * its children are created. The caller attaches children afterwards through AddChild or
 * AddChildren. The text and tooltip properties render each side for display, and the tooltip
 * builders use the stored status and CompareUtils to show which file or device details differ.
 */
using Melrovex.Globalization;
using Studio.Data.Facade.StorageManager;
using Studio.Data.Library.File;
using Studio.Data.Model;
using Studio.Data.Model.Configuration;
using System;
using System.Collections.Generic;
using static System.Environment;

namespace Studio.View.Module.Systems.Managers.Compare
{
    public class CompareEntry
    {
        /// <summary>
        /// Backing value for Status. UpdateStatus writes it directly, so the constructor's own
        /// classification is not subject to the setter's lock on Diff and missing states.
        /// </summary>
        private CompareStatus status;

        /// <summary>
        /// Either element may be an EmptyElement placeholder. A pair that differs updates the
        /// parent's status while this constructor runs.
        /// </summary>
        public CompareEntry(IElement mainElement, IElement comparedElement, CompareEntry parent)
        {
            MainElement = mainElement;
            ComparedElement = comparedElement;
            Parent = parent;
            // Starts empty. Children are appended later, after their own constructors have already
            // propagated into this entry's Status.
            Children = new List<CompareEntry>();
            UpdateStatus();
        }

        public CompareEntry Parent { get; private set; }

        public List<CompareEntry> Children { get; private set; }

        /// <summary>
        /// This method adds given list of entries to main entry's Children list
        /// </summary>
        /// <param name="children">Elements to be added to Children</param>
        public void AddChildren(IEnumerable<CompareEntry> children)
        {
            Children.AddRange(children);
        }

        /// <summary>
        /// This method adds given entry to main entry's Children list
        /// </summary>
        /// <param name="child">Element to be added to Children</param>
        public void AddChild(CompareEntry child)
        {
            Children.Add(child);
        }

        /// <summary>
        /// Shows the not-equal sign for Diff, NestedDiff and MainMissing. ComparedMissing and
        /// UpToDate give an empty string, so a missing element on the compared side is not flagged
        /// here.
        /// </summary>
        public string StatusText
        {
            get
            {
                return (status == CompareStatus.Diff || status == CompareStatus.NestedDiff || status == CompareStatus.MainMissing)
                    ? "≠" : string.Empty;
            }
        }

        public IElement MainElement { get; private set; }

        public string MainElementText
        {
            get
            {
                return (MainElement != null) ? GetElementText(MainElement) : string.Empty;
            }
        }

        public string MainElementToolTip
        {
            get
            {
                // The main side's tooltip is built against the compared element, and
                // ComparedElementToolTip swaps the two arguments. Each side's tooltip therefore
                // shows its own values, with the other side's values added where they differ.
                return (MainElement != null) ? GetToolTip(MainElement, ComparedElement) : string.Empty;
            }
        }

        public IElement ComparedElement { get; private set; }

        public string ComparedElementText
        {
            get
            {
                return (ComparedElement != null) ? GetElementText(ComparedElement) : string.Empty;
            }
        }

        public string ComparedElementToolTip
        {
            get
            {
                return (ComparedElement != null) ? GetToolTip(ComparedElement, MainElement) : string.Empty;
            }
        }


        // Status of the element should be changed according to relation of its children and its' parent entries.
        // If one of the children are different this info should be shown in its parent and try to propagate to the top, 
        // but if a parent element has a missing element in Main Configuration it should be prioritized.
        public CompareStatus Status
        {
            get
            {
                return status;
            }
            set
            {
                // NestedDiff is forwarded before the lock check below, so it climbs to the root
                // even through an ancestor whose own status stays Diff or missing. Example: root
                // is UpToDate, middle is Diff, and a new leaf is Diff. The leaf sets middle to
                // NestedDiff, middle forwards it to root, root becomes NestedDiff and middle keeps
                // Diff.
                if (value == CompareStatus.NestedDiff && Parent != null)
                {
                    Parent.Status = CompareStatus.NestedDiff;
                }

                // Only UpToDate and NestedDiff can be replaced, so a later assignment never hides
                // a concrete difference or a missing counterpart.
                if (status != CompareStatus.MainMissing && status != CompareStatus.ComparedMissing && status != CompareStatus.Diff) // Missing or different status should not be overwritten
                {
                    status = value;
                }
            }
        }

        /// <summary>
        /// Tests the pair in a fixed order, and the first matching branch wins. Two storages are
        /// always UpToDate. Next come a missing side, then the file, device and connection checks,
        /// and finally a generic rule for other elements sharing a TypeId. Pairs of different kinds
        /// that fit no branch stay UpToDate.
        /// </summary>
        private void UpdateStatus()
        {
            CompareStatus tmp = CompareStatus.UpToDate;

            if (MainElement is DataStorage && ComparedElement is DataStorage)
            {
                tmp = CompareStatus.UpToDate;
            }
            else if (!(MainElement is EmptyElement) && ComparedElement is EmptyElement)
            {
                // Only the compared side is missing. Unlike MainMissing below, this case does not
                // mark the parent.
                tmp = CompareStatus.ComparedMissing;
            }
            else if (MainElement is EmptyElement && !(ComparedElement is EmptyElement))
            {
                tmp = CompareStatus.MainMissing;
            }
            else if (MainElement is DataFile && ComparedElement is DataFile)
            {
                // Files differ when their size, last write time, MD5 checksum, related files or
                // case-sensitive name differ. All five values are gathered before the check, so
                // the related-file scan on disk runs even when an earlier value already differs.
                FileProxy leftFile = new FileProxy(MainElement as DataFile);
                FileProxy rightFile = new FileProxy(ComparedElement as DataFile);
                bool filesizeAreSame = leftFile.InfoFileSize.Equals(rightFile.InfoFileSize);
                bool fChangeDateAreSame = leftFile.InfoFileLastWriteTimeOnDisk.Equals(rightFile.InfoFileLastWriteTimeOnDisk);
                bool checksumAreSame = leftFile.InfoFileMD5Checksum.Equals(rightFile.InfoFileMD5Checksum);
                bool relatedFilesAreSame = CompareUtils.AreRelatedFilesSame(leftFile, rightFile);
                bool nameAreSame = leftFile.Name.Equals(rightFile.Name, StringComparison.InvariantCulture);

                if (!filesizeAreSame || !fChangeDateAreSame || !checksumAreSame || !relatedFilesAreSame || !nameAreSame)
                {
                    tmp = CompareStatus.Diff;
                }
            }
            else if (MainElement is DataDevice && ComparedElement is DataDevice)
            {
                DataDevice md = MainElement as DataDevice;
                DataDevice d = ComparedElement as DataDevice;

                // Device names are compared case-sensitively, while the minor software version
                // comparison ignores case.
                if (!md.Name.Equals(d.Name, StringComparison.InvariantCulture) ||
                    !md.DeviceMinorSoftwareVersion.Equals(d.DeviceMinorSoftwareVersion, StringComparison.InvariantCultureIgnoreCase))
                {
                    tmp = CompareStatus.Diff;
                }
            }
            else if (MainElement is DataConnection && ComparedElement is DataConnection)
            {
                // Connections differ when any public property marked with ComparableAttribute
                // holds unequal values, or when the two runtime types differ.
                var diffAdvancedRegisterCell = !CompareUtils.AreComparablePropertiesEqual(MainElement, ComparedElement);
                if (diffAdvancedRegisterCell)
                {
                    tmp = CompareStatus.Diff;
                }
            }
            else if (MainElement.TypeId.Equals(ComparedElement.TypeId, StringComparison.InvariantCultureIgnoreCase) &&
                     !MainElement.Name.Equals(ComparedElement.Name, StringComparison.InvariantCulture))
            {
                // Reached for other pairs with the same TypeId (ignoring case) whose names differ
                // in any way, case included. For example, folders named "Config" and "config"
                // count as Diff here, even though CompareUtils.IsMatch pairs them because it
                // ignores case.
                tmp = CompareStatus.Diff;
            }

            // A changed pair, or one with nothing on the main side, marks the parent NestedDiff
            // through the setter, which carries it further up. ComparedMissing is left out.
            if (tmp == CompareStatus.Diff || tmp == CompareStatus.MainMissing)
            {
                if (Parent != null)
                {
                    Parent.Status = CompareStatus.NestedDiff;
                }
            }

            // Assigned after propagation and written straight to the field, so this entry's own
            // result is never blocked by the setter's lock.
            this.status = tmp;
        }

        private string GetElementText(IElement element)
        {
            // Connection folders show the localized Connections caption instead of their own name.
            return (element is DataConnectionFolder) ? LanguageResources.GetString("Connections") : element.Name;
        }

        private string GetToolTip(IElement element1, IElement element2)
        {
            // Every tooltip starts with the element's location: its storage name followed by its
            // path within that storage. Each type-specific section added after it ends with a
            // newline.
            var tip =
                $"{LanguageResources.GetString("Location")}: {$"{element1.Storage.Name}{StorageUtils.GetElementStoragePath(element1)}"}{NewLine}";

            if (element1 is DataDevice)
            {
                tip += GetDeviceToolTip(element1 as DataDevice, element2);
            }

            if (element1 is DataFile)
            {
                tip += GetFileToolTip(element1 as DataFile, element2);
            }

            if (element1 is DataConnection)
            {
                tip += GetConnectionToolTip(element1 as DataConnection, element2);
            }

            if (element1 is DataStorage)
            {
                // Storages add nothing beyond the location line.
                tip += string.Empty;
            }
            return tip;
        }

        /// <summary>
        /// Extends the normal tooltip with the second element's location, one line per file
        /// attribute for file pairs, and one line per comparable parameter. Each line starts with
        /// "=" when the values are equal, or with "≠" and both values joined by "||" when they are
        /// not. Parameter values are compared ignoring case, and titles present on only one side
        /// are left out.
        /// </summary>
        private string GetAdvancedToolTip(IElement element1, IElement element2)
        {
            string tip = GetToolTip(element1, element2);
            tip += NewLine;
            tip +=
                $"{LanguageResources.GetString("Location")}_2: {$"{element2.Storage.Name}{StorageUtils.GetElementStoragePath(element2)}"}{NewLine}";
            if (element1 is DataFile && element2 is DataFile)
            {
                FileProxy leftFile = new FileProxy(element1 as DataFile);
                FileProxy rightFile = new FileProxy(element2 as DataFile);

                bool filesizeAreSame = leftFile.InfoFileSize.Equals(rightFile.InfoFileSize);
                bool fChangeDateAreSame = leftFile.InfoFileLastWriteTimeOnDisk.Equals(rightFile.InfoFileLastWriteTimeOnDisk);
                bool checksumAreSame = leftFile.InfoFileMD5Checksum.Equals(rightFile.InfoFileMD5Checksum);

                tip += filesizeAreSame
                    ? $"= {LanguageResources.GetString("Size")}: {leftFile.InfoFileSize}"
                    : $"≠ {LanguageResources.GetString("Size")}: {leftFile.InfoFileSize} || {rightFile.InfoFileSize}";
                tip += NewLine;

                tip += fChangeDateAreSame
                    ? $"= {LanguageResources.GetString("LastWriteDate")}: {leftFile.InfoFileLastWriteTimeOnDisk}"
                    : $"≠ {LanguageResources.GetString("LastWriteDate")}: {leftFile.InfoFileLastWriteTimeOnDisk} || {rightFile.InfoFileLastWriteTimeOnDisk}";
                tip += NewLine;

                tip += checksumAreSame
                    ? $"= {LanguageResources.GetString("Checksum")}: {leftFile.InfoFileMD5Checksum}"
                    : $"≠ {LanguageResources.GetString("Checksum")}: {leftFile.InfoFileMD5Checksum} || {rightFile.InfoFileMD5Checksum}";
                tip += NewLine;


            }

            Dictionary<string, string> firstComparedParamList = CompareUtils.GetCompareParams(element1);
            Dictionary<string, string> secondComparedParamList = CompareUtils.GetCompareParams(element2);

            // For each title on the first side, scans the second side for the same title using
            // ordinal comparison and stops at the first hit. The output order therefore follows
            // the first element's properties.
            foreach (var firstParam in firstComparedParamList)
            {
                foreach (var secondParam in secondComparedParamList)
                {
                    if (firstParam.Key.Equals(secondParam.Key))
                    {
                        tip += firstParam.Value.Equals(secondParam.Value, StringComparison.InvariantCultureIgnoreCase)
                            ? $"= {firstParam.Key}: {firstParam.Value}"
                            : $"≠ {firstParam.Key}: {firstParam.Value} || {secondParam.Value}";
                        tip += NewLine;
                        break;
                    }
                }
            }

            return tip;
        }

        private string GetDeviceToolTip(DataDevice device, IElement comparedElement)
        {
            var tip = string.Empty;
            // Only when the counterpart is missing, this searches the compared side's storage for
            // a uniquely matching device. It shows either that device's location or the localized
            // no-match text.
            if (comparedElement is EmptyElement)
            {
                var matchedDevice = StorageUtils.FindMatchingUniqueDevice(device, comparedElement.Storage);
                tip +=
                    $"{LanguageResources.GetString("MatchedIEDLocation")}: {(matchedDevice == null ? $@"{LanguageResources.GetString("NoMatchingIEDFound")}" : $@"{matchedDevice.Storage.Name}{StorageUtils.GetElementStoragePath(matchedDevice)}")}{NewLine}";
            }
            tip += $"{LanguageResources.GetString("ModelNumber")}: {device.PresentedModel}{NewLine}";
            // Courier devices show their serial and software version under the serial-number and
            // software-reference labels. IEC103 devices other than S30 show the same two fields
            // under the FNumber and IEC 61850 version labels. Other protocols get only the model
            // line.
            if (device.ProtocolType == (int)ProtocolTypeEnum.Courier)
            {
                tip += $"{LanguageResources.GetString("SerialNumber")}: {device.Serial}{NewLine}";
                tip +=
                    $"{LanguageResources.GetString("SoftwareReference")}: {device.DeviceMinorSoftwareVersion}{NewLine}";
            }
            else if (device.ProtocolType == (int)ProtocolTypeEnum.IEC103 && device.DeviceType != (int)DeviceTypeEnum.S30)
            {
                tip += $"{LanguageResources.GetString("FNumber")}: {device.Serial}{NewLine}";
                tip +=
                    $"{LanguageResources.GetString("DeviceIec61850Version")}: {device.DeviceMinorSoftwareVersion}{NewLine}";
            }

            return tip;
        }

        private string GetFileToolTip(DataFile element, IElement comparedElement)
        {
            var tip = string.Empty;
            FileProxy fileProxy = new FileProxy(element);
            string creationDate = fileProxy.InfoFileLastWriteTimeOnDisk;
            string fileSize = fileProxy.InfoFileSize;
            string checkSum = fileProxy.InfoFileMD5Checksum;

            string tmpCreationDate = $"{LanguageResources.GetString("LastWriteDate")}: {creationDate}";
            string tmpFileSize = $"{LanguageResources.GetString("Size")}: {fileSize}";
            string tmpCheckSum = $"{LanguageResources.GetString("Checksum")}: {checkSum}";

            // With a file counterpart, each line whose value differs gets "≠" and the other file's
            // value appended. A comparison result line taken from this entry's shared status is
            // placed before those lines.
            if (!(comparedElement is EmptyElement) && comparedElement is DataFile)
            {
                FileProxy file2Proxy = new FileProxy(comparedElement as DataFile);

                if (!creationDate.Equals(file2Proxy.InfoFileLastWriteTimeOnDisk))
                {
                    tmpCreationDate += $@" {"≠"} {file2Proxy.InfoFileLastWriteTimeOnDisk}";
                }

                if (!fileSize.Equals(file2Proxy.InfoFileSize))
                {
                    tmpFileSize += $@" {"≠"} {file2Proxy.InfoFileSize}";
                }

                if (!checkSum.Equals(file2Proxy.InfoFileMD5Checksum))
                {
                    tmpCheckSum += $@" {"≠"} {file2Proxy.InfoFileMD5Checksum}";
                }

                var tmpCompareStatus = $"{LanguageResources.GetString("ComparisonResult")}: {GetStatusDescription()}";

                tip += tmpCompareStatus + NewLine;
            }


            tip += tmpCreationDate + NewLine;
            tip += tmpFileSize + NewLine;
            tip += tmpCheckSum + NewLine;

            // Uses MainElement and ComparedElement rather than the arguments, so both sides'
            // tooltips carry the same related-files note.
            if (MainElement is DataFile && ComparedElement is DataFile)
            {
                FileProxy leftFile = new FileProxy(MainElement as DataFile);
                FileProxy rightFile = new FileProxy(ComparedElement as DataFile);
                if (!CompareUtils.AreRelatedFilesSame(leftFile, rightFile))
                {
                    tip += $"{LanguageResources.GetString("RelatedFilesAreDifferent")}{NewLine}";
                }
            }
            return tip;
        }

        private string GetConnectionToolTip(DataConnection element, IElement comapredElement)
        {
            var tip = string.Empty;
            // Connection tooltips carry only the comparison result, and only when the counterpart
            // is a connection.
            if (!(comapredElement is EmptyElement) && comapredElement is DataConnection)
            {
                var tmpCompareStatus = $"{LanguageResources.GetString("ComparisonResult")}: {GetStatusDescription()}";
                tip += tmpCompareStatus + NewLine;
            }

            return tip;
        }

        private string GetStatusDescription()
        {
            // NestedDiff has no case here, so it falls through to the localized Unknown text.
            switch (status)
            {
                case CompareStatus.MainMissing:
                case CompareStatus.ComparedMissing:
                    return LanguageResources.GetString("NoMatchingElementFound");
                case CompareStatus.Diff:
                    return LanguageResources.GetString("ElementsAreDifferent");
                case CompareStatus.UpToDate:
                    return LanguageResources.GetString("ElementsAreIdentical");
            }

            return LanguageResources.GetString("Unknown");
        }
    }
}
