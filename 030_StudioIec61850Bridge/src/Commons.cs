/*
 * Matches a device's type, model number and software version against the model numbers listed in
 * ICD template files. It also runs a settings bank switch over a CS103 link and turns the outcome
 * into a bridge result code. The template search walks each top-level subdirectory of a templates
 * folder and loads every ICD file with cSCL. IsModelSupportedByScl then sends each listed model
 * number through MatchModelAndMinorSoftwareVersion, which picks the Px30 or Px40 matcher by the
 * third character of the four-character device type; both return a non-empty issue string on a
 * match. SwitchActiveBank starts the switch and then blocks on an instance semaphore, which
 * Vdew_operation_response releases after recording the result.
 */
using CommonsLib;
using CommonsLib.Common;
using CommonsLib.SclMngWrapper;
using CommonsLib.SclMngWrapper.Transformations;
using CommunicationsLib;
using SCLLib;
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO.Ports;
using System.Text.RegularExpressions;
using System.Threading; 
using System.Timers; 


namespace Studio.Iec61850Bridge
{
    /// <summary>
    /// Implements the bridge's ICommons interface. The template-matching helpers are static and
    /// need no instance. The bank switch uses per-instance result fields and a semaphore, and
    /// connection settings live in static fields shared by every instance.
    /// </summary>
    public class Commons : Studio.Iec61850Bridge.Interface.ICommons
    {
        /// <summary>
        /// Creates a timeout
        /// </summary>
        /** IMPORTANT: Because this operation can take a few minutes, the timeout is 180000 - 3 minutes
         * */
        protected static readonly int TIMEOUT = 180000;
        #region Internal members
        /// <summary>
        /// Static, so a value stored through SetConnectionParameters on one instance replaces the
        /// value seen by every other instance.
        /// </summary>
        protected static Studio.Data.Model.IConnectionParameters mConnectionParameters;
        #endregion

        /// <summary>
        /// Negative codes for transformation failures. They are kept apart from -1, which
        /// SwitchActiveBank returns for null connection parameters.
        /// </summary>
        public const int ERROR_SCL_TRANSFORMATION_PREPARATION_FAILED = -2;
        public const int ERROR_SCL_TRANSFORMATION_FAILED = -3;
        public const int ERROR_SCL_TRANSFORMATION_NOT_SUPPORTED = -4;

        /// <summary>
        /// Matches every subdirectory name. Each search below looks only one level under the
        /// templates folder and never deeper.
        /// </summary>
        private const string icdDirSearchPattern = "*";
        /// <summary>
        /// Only files directly inside each visited subdirectory are loaded as templates. With the
        /// Windows file search, a three-letter extension pattern like this also matches longer
        /// extensions that begin with .icd.
        /// </summary>
        private const string icdFileSearchPattern = "*.icd";
        /// <summary>
        /// Passed to cSCL.GetUniqueID. IsModelSupportedByScl considers a template only when that
        /// call returns a non-empty ID under this tag.
        /// </summary>
        private const string sclUniqueIdTag = "TEMPLATE";

        /// <summary>
        /// Filled by SetLoginUserDelegate and SetLoginAcceptedDelegate. SwitchActiveBank takes
        /// parameters with the same names, which hide these fields inside that method, so it uses
        /// the handlers it is given rather than these.
        /// </summary>
        protected Studio.Iec61850Bridge.Interface.LoginUserDelegate loginUserHandler;
        protected Studio.Iec61850Bridge.Interface.LoginAcceptedDelegate loginAcceptedHandler;

        #region Constructors and destructor
        
        public Commons()
        {
        }

        /// <summary>
        /// Exposes the same search patterns the template lookups use, so callers can list the
        /// templates folder the same way.
        /// </summary>
        public static string IcdDirSearchPattern
        {
            get
            {
                return icdDirSearchPattern;
            }
        }


        public static string IcdFileSearchPattern
        {
            get
            {
                return icdFileSearchPattern;
            }
        }

        public static string SclUniqueIdTag
        {
            get
            {
                return sclUniqueIdTag;
            }
        }
        #endregion


        #region Protected methods

        /// <summary>
        /// Static like mConnectionParameters, so one stored tunnel handle is shared by all
        /// instances. GetCS103 treats IntPtr.Zero as meaning no tunnel.
        /// </summary>
        protected static nint mTunnelHandle = IntPtr.Zero;
        /// <summary>
        /// Written by Vdew_operation_response, or set to Failure_timeout when the wait in
        /// SwitchActiveBank runs out. It is read after the wait to build the return code, and it
        /// keeps its value between calls.
        /// </summary>
        protected CommunicationsLib.cCS103.eResult mVdewResult;
        /// <summary>
        /// Details result passed with mVdewResult to GetVdewOperationResult. Only the UPLOAD
        /// mapping reads it.
        /// </summary>
        protected CommunicationsLib.cCS103.eResult mVdewDetailsResult;
        /// <summary>
        /// Starts with no free slot and a maximum of one, so WaitOne blocks until the callback
        /// calls Release once. A Release while the slot is already free exceeds the maximum and
        /// throws, and the callback catches and drops that exception.
        /// </summary>
        protected Semaphore mSemaphore = new Semaphore(0, 1);
        
        /// <summary>
        /// Returns the first ICD file whose template lists a model matching this device type, model
        /// number and software version. Returns an empty string when the folder does not exist or
        /// nothing matches. ICD files lying directly in templatesPath are not searched, only those
        /// one directory level down.
        /// </summary>
        public static string FindTemplatePathByModel(string devType, string devModelNumber, string devSoftwareVersion, string templatesPath)
        {
            string path = string.Empty;
            bool isFound = false;
            if (System.IO.Directory.Exists(templatesPath))
            {
                // Directory and file names come back in the order the file system lists them, and
                // that order decides which match counts as first.
                string[] dirNames = System.IO.Directory.GetDirectories(templatesPath, icdDirSearchPattern, System.IO.SearchOption.TopDirectoryOnly);
                foreach (var dirName in dirNames)
                {
                    var filePaths = System.IO.Directory.GetFiles(dirName, icdFileSearchPattern, System.IO.SearchOption.TopDirectoryOnly);
                    foreach (var icdFile in filePaths)
                    {
                        SCLLib.cSCL scl = new cSCL(icdFile);
                        // A non-empty result is the matched software issue. Here it only serves as
                        // a found flag; the issue text itself is discarded.
                        string modelNumber = Commons.IsModelSupportedByScl(devType, devModelNumber, devSoftwareVersion, scl);
                        if (!string.IsNullOrEmpty(modelNumber))
                        {
                            path = icdFile;
                            isFound = true;
                        }
                        // Leaves the file loop and then the directory loop, so no further template
                        // is opened after the first match.
                        if (isFound)
                        {
                            break;
                        }
                    }
                    if (isFound)
                    {
                        break;
                    }
                }
            }
            return path;
        }

        /// <summary>
        /// Lists every ICD file, across all top-level subdirectories, that supports the device type
        /// and model number whatever its software issue. Returns an empty array when the folder is
        /// missing or nothing matches. A file appears once per directory visit, so each file is
        /// listed at most once.
        /// </summary>
        public static string[] EnumerateIcdFiles(string devType, string devModelNumber, string templatesPath)
        {
            List<string> files = new List<string>();
            string modelNumberFound = string.Empty;
            if (System.IO.Directory.Exists(templatesPath))
            {
                string[] dirNames = System.IO.Directory.GetDirectories(templatesPath, icdDirSearchPattern, System.IO.SearchOption.TopDirectoryOnly);
                foreach (var dirName in dirNames)
                {
                    string pxTemplateModelPath = string.Empty;
                    var filePaths = System.IO.Directory.GetFiles(dirName, icdFileSearchPattern, System.IO.SearchOption.TopDirectoryOnly);
                    foreach (var icdFile in filePaths)
                    {
                        SCLLib.cSCL scl = new SCLLib.cSCL(icdFile);
                        // An empty version makes the Px30 matcher accept any ICD issue. The Px40
                        // matcher then still requires a parsable issue range but skips the range
                        // comparison, so only type and model decide.
                        var version = string.Empty;
                        string modelNumber = Commons.IsModelSupportedByScl(devType, devModelNumber, version, scl);
                        if (!string.IsNullOrEmpty(modelNumber))
                        {
                            files.Add(icdFile);
                        }
                    }
                }
            }
            return files.ToArray();
        }
        
        /// <summary>
        /// Like the four-argument overload, but ignores software version. Instead of stopping at
        /// the first hit, it scans every template and keeps the one whose returned issue string
        /// sorts lowest. Returns an empty string when the folder is missing or nothing matches.
        /// </summary>
        public static string FindTemplatePathByModel(string devType, string devModelNumber, string templatesPath)
        {
            string path = string.Empty;
            string modelNumberFound = string.Empty;
            if (System.IO.Directory.Exists(templatesPath))
            {
                string[] dirNames = System.IO.Directory.GetDirectories(templatesPath, icdDirSearchPattern, System.IO.SearchOption.TopDirectoryOnly);
                foreach (var dirName in dirNames)
                {
                    var filePaths = System.IO.Directory.GetFiles(dirName, icdFileSearchPattern, System.IO.SearchOption.TopDirectoryOnly);
                    foreach (var icdFile in filePaths)
                    {
                        SCLLib.cSCL scl = new SCLLib.cSCL(icdFile);
                        var version = string.Empty;
                        string modelNumber = Commons.IsModelSupportedByScl(devType, devModelNumber, version, scl);
                        if (!string.IsNullOrEmpty(modelNumber))
                        {
                            // The first match is taken as is, so later matches have something to
                            // compare against.
                            if (string.IsNullOrEmpty(path))
                            {
                                path = icdFile;
                                modelNumberFound = modelNumber;
                            }
                            else if (string.Compare(modelNumberFound, modelNumber) > 0)
                            {
                                // Replaces the kept file only when the new issue sorts before the
                                // kept one by culture-sensitive text comparison. For example, kept
                                // 612 and new 605 compare as positive, so the 605 template wins.
                                // An equal issue keeps the earlier file. Because the comparison is
                                // textual, a Px40 issue of 10 sorts before 9.
                                path = icdFile;
                                modelNumberFound = modelNumber;
                            }
                        }
                    }
                }
            }
            return path;
        }

        /// <summary>
        /// Evaluates if ICD is supported by scl file
        /// </summary>
        /// <param name="devType"></param>
        /// <param name="devModelNumber"></param>
        /// <param name="devSoftwareVersion"></param>
        /// <param name="scl"></param>
        /// <returns></returns>
        public static string IsModelSupportedByScl(string devType, string devModelNumber, string devSoftwareVersion, SCLLib.cSCL scl)
        {
            string modelNumber = string.Empty;
            // A template with no unique ID under the TEMPLATE tag yields an empty string at once,
            // without its IED summary being generated.
            string sclUniqueID = scl.GetUniqueID(sclUniqueIdTag);
            if (!string.IsNullOrEmpty(sclUniqueID))
            {
                cIEDIdentification[] iedIdents = scl.GenerateIEDSummary();
                // Only the first IED in the summary is checked. Its model numbers are tried in
                // order, and the first non-empty match is returned; if none match, the value from
                // the last attempt, which is empty, is returned.
                foreach (var item in iedIdents[0].ModelNumbers)
                {
                    modelNumber = MatchModelAndMinorSoftwareVersion(devType, devModelNumber, devSoftwareVersion, item);
                    if (!string.IsNullOrEmpty(modelNumber))
                    {
                        break;
                    }
                }
            }
            return modelNumber;
        }

        /// <summary>
        /// Evaluates if ICD is supported by scl file
        /// </summary>
        /// <param name="devType"></param>
        /// <param name="devModelNumber"></param>
        /// <param name="devSoftwareVersion"></param>
        /// <param name="scl"></param>
        /// <returns></returns>
        public static string IsModelSupportedByCid(string devType, string devModelNumber, string devSoftwareVersion, SCLLib.cSCL scl)
        {
            string modelNumber = string.Empty;
            // Same matching as IsModelSupportedByScl but without the unique-ID check, so any
            // loaded SCL whose summary lists a matching model number qualifies.
            cIEDIdentification[] iedIdents = scl.GenerateIEDSummary();
            foreach (var item in iedIdents[0].ModelNumbers)
            {
                modelNumber = MatchModelAndMinorSoftwareVersion(devType, devModelNumber, devSoftwareVersion, item);
                if (!string.IsNullOrEmpty(modelNumber))
                {
                    break;
                }
            }   
            return modelNumber;
        }
        
        
        /// <summary>
        /// Evaluates if ICD is supported by model number depending on protection type
        /// </summary>
        /// <param name="devType"></param>
        /// <param name="devModelNumber"></param>
        /// <param name="devSoftwareVersion"></param>
        /// <param name="icdModelNumber"></param>
        /// <returns>empty string when ss not supported, several chars when is supported</returns>
        private static string MatchModelAndMinorSoftwareVersion(string devType, string devModelNumber, string devSoftwareVersion, string icdModelNumber)
        {
            // Dispatch uses the third character of a four-character device type: '3' selects the
            // Px30 rules and '4' the Px40 rules. Any other length or character gives an empty
            // string, which callers read as not supported.
            string model = string.Empty;

            if (devType.Length == 4)
            {
                switch (devType[2])
                {
                    case '3':
                        model = MatchModelAndMinorSoftwareVersionForPx30(devType, devModelNumber, devSoftwareVersion, icdModelNumber);
                        break;
                    case '4':
                        model = MatchModelAndMinorSoftwareVersionForPx40(devType, devModelNumber, devSoftwareVersion, icdModelNumber);
                        break;
                    default:
                        break;
                }
            }
            return model;
        }

        /// <summary>
        /// Builds a type-model-issue string from the device values and parses both it and the ICD
        /// model number with Px30ModelWithIssue. The three groups are the type, a three-digit model
        /// and a three-digit issue.
        /// </summary>
        public static string MatchModelAndMinorSoftwareVersionForPx30(string devType, string devModelNumber, string devSoftwareVersion, string icdModelNumber)
        {
            string model = string.Empty;
            // An empty device software version becomes 000 here so the device string still parses.
            // The issue group is then ignored further down.
            string modelNumberFromDevice = Patterns.BuildPx30ModelNumber(devType, devModelNumber, devSoftwareVersion);
            Regex p = new Regex(Patterns.Px30ModelWithIssue, RegexOptions.IgnoreCase);
            // The pattern is anchored only at the start, so any text after the issue digits is
            // ignored in both strings.
            Match m = p.Match(modelNumberFromDevice);
            if (!m.Success || m.Groups.Count == 1)
            {
                return string.Empty;
            }
            Regex pIcd = new Regex(Patterns.Px30ModelWithIssue, RegexOptions.IgnoreCase);
            Match mIcd = pIcd.Match(icdModelNumber);
            if(!mIcd.Success || mIcd.Groups.Count == 1)
            {
                return string.Empty;
            }
            // These comparisons are exact and case-sensitive on the captured text, even though the
            // regular expressions themselves ignore case.
            bool modelMatch = string.Equals(m.Groups[1].Value, mIcd.Groups[1].Value);
            bool modelVariantMatch = string.Equals(m.Groups[2].Value, mIcd.Groups[2].Value);
            bool softwareVersionMatch = string.Equals(m.Groups[3].Value, mIcd.Groups[3].Value);
            // Example: device type A031, model 101, version 611 against ICD A031-101-611 returns
            // 611, while against A031-101-612 it returns empty. With no device version, the ICD's
            // own 612 is returned.
            if (modelMatch && modelVariantMatch)
            {
                if (!string.IsNullOrEmpty(devSoftwareVersion))
                {
                    if (softwareVersionMatch)
                    {
                        model = devSoftwareVersion;
                    }
                }
                else
                {
                    model = mIcd.Groups[3].Value; // any soft version is ok
                }
            }
            return model;
        }
        
        /// <summary>
        /// Extracts a wildcard model pattern and an issue range from the ICD model number, tests
        /// the device model against the pattern, then checks the software version against the
        /// range. The branded branch is taken when the range carries an _A or _S suffix.
        /// </summary>
        public static string MatchModelAndMinorSoftwareVersionForPx40(string devType, string devModelNumber, string devSoftwareVersion, string icdModelNumber)
        {
            string modelPattern = string.Empty;
            string icdIssueRange = string.Empty;
            bool brandIncluded = false;

            // ICD model numbers in neither the plain form nor the branded form are rejected here.
            if (!GetModelPatternFromIcdModelNumberPx40(icdModelNumber, ref modelPattern, ref icdIssueRange, ref brandIncluded))
            {
                return string.Empty;
            }

            // After wildcard replacement, A04??1* becomes A04[A-Z0-9\?][A-Z0-9\?]1.*. The pattern
            // carries no anchors, so IsMatch accepts it anywhere inside devModelNumber, ignoring
            // case.
            modelPattern = Patterns.ReplaceWildcardsInPx40ModelNumber(modelPattern);
            Regex p = new Regex(modelPattern, RegexOptions.IgnoreCase);
            if (!p.IsMatch(devModelNumber))
            {
                return string.Empty;
            }

            if (brandIncluded)
            {
                return GetMinorSoftwareVersionPx40Branded(devSoftwareVersion, icdIssueRange);
            }
            return GetMinorSoftwareVersionPx40(devSoftwareVersion, icdIssueRange);
        }

        /// <summary>
        /// Gets model pattern and icd issue range from Icd Model Number
        /// </summary>
        /// <param name="icdModelNumber"></param>
        /// <param name="modelPattern"></param>
        /// <param name="icdIssueRange"></param>
        /// <returns></returns>
        private static bool GetModelPatternFromIcdModelNumberPx40(string icdModelNumber, ref string modelPattern, ref string icdIssueRange, ref bool modelNumberIncludesBrand)
        {
            // The plain form is tried first, and the branded form only if that fails. For example,
            // A04??1* (B-D) yields pattern A04??1* and range B-D, with spaces allowed before the
            // parenthesis. On failure the ref values keep whatever the caller passed in.
            Regex p = new Regex(Patterns.Px40ModelWithIssue, RegexOptions.IgnoreCase);
            Match m = p.Match(icdModelNumber);
            if (m.Success && m.Groups.Count == 3)
            {
                modelNumberIncludesBrand = false;
                modelPattern = m.Groups[1].Value;
                icdIssueRange = m.Groups[2].Value;
                return true;
            }
            else
            {
                p = new Regex(Patterns.Px40ModelWithIssueBranded, RegexOptions.IgnoreCase);
                m = p.Match(icdModelNumber);
                if (m.Success && m.Groups.Count == 3)
                {
                    modelNumberIncludesBrand = true;
                    modelPattern = m.Groups[1].Value;
                    icdIssueRange = m.Groups[2].Value;
                    return true;
                }
            }
            return false;
        }

        /// <summary>
        /// Gets minor software version from soft
        /// </summary>
        /// <param name="devSoftwareVersion"></param>
        /// <param name="icdIssueRange"></param>
        /// <returns></returns>
        private static string GetMinorSoftwareVersionPx40(string devSoftwareVersion, string icdIssueRange)
        {
            string model = string.Empty;
            string minivSoftwareVersion = string.Empty;
            string maxivSoftwareVersion = string.Empty;
            string extractedSoftwareVersion = string.Empty;
            bool letterDetected = false;
            // The range is tried as letters first, then as numbers. Group 1 holds a single issue
            // and groups 2 and 3 the two ends of a range, so a single issue becomes a range of
            // one. A range mixing letters and digits matches neither and is rejected.
            Regex p = new Regex(Patterns.Px40IssueRangeWithLettersOnly, RegexOptions.IgnoreCase);
            Match m = p.Match(icdIssueRange);
            if (m.Success && m.Groups.Count == 4)
            {
                letterDetected = true;
                if (!string.IsNullOrEmpty(m.Groups[1].Value))
                {
                    minivSoftwareVersion = m.Groups[1].Value;
                    maxivSoftwareVersion = minivSoftwareVersion;
                }
                else
                {
                    minivSoftwareVersion = m.Groups[2].Value;
                    maxivSoftwareVersion = m.Groups[3].Value;
                }
            }
            else
            {
                p = new Regex(Patterns.Px40IssueRangeWithNumbersOnly, RegexOptions.IgnoreCase);
                m = p.Match(icdIssueRange);
                if (m.Success && m.Groups.Count == 4)
                {
                    letterDetected = false;
                    if (!string.IsNullOrEmpty(m.Groups[1].Value))
                    {
                        minivSoftwareVersion = m.Groups[1].Value;
                        maxivSoftwareVersion = minivSoftwareVersion;
                    }
                    else
                    {
                        minivSoftwareVersion = m.Groups[2].Value;
                        maxivSoftwareVersion = m.Groups[3].Value;
                    }
                }
                else
                {
                    return string.Empty;
                }
            }
            if (!string.IsNullOrEmpty(devSoftwareVersion))
            {
                // A letter issue is taken as the last one or two letters of the device version. A
                // number issue is the one or two digits after a dot at the very end, for example
                // 07 from 1.07. A version in the wrong form for the range type gives an empty
                // result.
                string pattern = letterDetected ? Patterns.Px40IssueWithLetter : Patterns.Px40IssueWithNumber;
                p = new Regex(pattern, RegexOptions.IgnoreCase);
                m = p.Match(devSoftwareVersion);
                if (!m.Success || m.Groups.Count != 2)
                {
                    return string.Empty;
                }
                extractedSoftwareVersion = m.Groups[1].Value;
                // Letter issues are compared as case-insensitive text, number issues as integers.
                if (letterDetected)
                {
                    // Case-insensitive text order, so with range B-D a device issue of c passes
                    // while E fails.
                    if (string.Compare(extractedSoftwareVersion, minivSoftwareVersion, true) < 0 || string.Compare(maxivSoftwareVersion, extractedSoftwareVersion, true) < 0)
                    {
                        return string.Empty;
                    }
                }
                else
                {
                    int ivModelVersion, ivMinVersion, ivMaxVersion;
                    if (!(int.TryParse(extractedSoftwareVersion, out ivModelVersion) && int.TryParse(minivSoftwareVersion, out ivMinVersion) && int.TryParse(maxivSoftwareVersion, out ivMaxVersion)))
                    {
                        return string.Empty;
                    }
                    // Example: extracted 07 with range 5-9 parses to 7, which lies within 5 to 9,
                    // so it is accepted.
                    if (ivModelVersion < ivMinVersion || ivMaxVersion < ivModelVersion)
                    {
                        return string.Empty;
                    }
                }
                // Returns the device's issue as extracted, so a match gives back 07 rather than 7.
                model = extractedSoftwareVersion;
            }
            else
            {
                // Without a device version the lower bound is returned, for example 5 for range
                // 5-9 or B for B-D.
                model = minivSoftwareVersion;
            }
            return model;
        }

        /// <summary>
        /// Gets minor software version from software version and icd issue range for branded model numbers (_A or _S suffix).
        /// </summary>
        /// <param name="devSoftwareVersion"></param>
        /// <param name="icdIssueRange"></param>
        /// <returns></returns>
        private static string GetMinorSoftwareVersionPx40Branded(string devSoftwareVersion, string icdIssueRange)
        {
            string model = string.Empty;
            string minivSoftwareVersion = string.Empty;
            string maxivSoftwareVersion = string.Empty;
            string extractedSoftwareVersion = string.Empty;
            // The branded range patterns have six groups: group 1 is a single issue and groups 2-3
            // a range with _A, and groups 4-6 are the same with _S. The chain below takes
            // whichever filled first, so B-D_S gives minimum B and maximum D.
            Regex p = new Regex(Patterns.Px40IssueRangeWithLettersOnlyBranded, RegexOptions.IgnoreCase);
            Match m = p.Match(icdIssueRange);
            bool letterDetected = false;
            if (m.Success && m.Groups.Count == 7)
            {
                letterDetected = true;
            }
            else
            {
                p = new Regex(Patterns.Px40IssueRangeWithNumbersOnlyBranded, RegexOptions.IgnoreCase);
                m = p.Match(icdIssueRange);
                if (m.Success && m.Groups.Count == 7)
                {
                    letterDetected = false;
                }
                else
                {
                    return string.Empty;
                }
            }

            if (!string.IsNullOrEmpty(m.Groups[1].Value))
            {
                minivSoftwareVersion = m.Groups[1].Value;
                maxivSoftwareVersion = minivSoftwareVersion;
            }
            else if (!string.IsNullOrEmpty(m.Groups[2].Value) && !string.IsNullOrEmpty(m.Groups[3].Value))
            {
                minivSoftwareVersion = m.Groups[2].Value;
                maxivSoftwareVersion = m.Groups[3].Value;
            }
            else if (!string.IsNullOrEmpty(m.Groups[4].Value))
            {
                minivSoftwareVersion = m.Groups[4].Value;
                maxivSoftwareVersion = minivSoftwareVersion;
            }
            else if (!string.IsNullOrEmpty(m.Groups[5].Value) && !string.IsNullOrEmpty(m.Groups[6].Value))
            {
                minivSoftwareVersion = m.Groups[5].Value;
                maxivSoftwareVersion = m.Groups[6].Value;
            }
            
            if (!string.IsNullOrEmpty(devSoftwareVersion))
            {
                // The device version must end in _A or _S as well. Either suffix is accepted here,
                // whatever suffix the ICD range carries.
                string pattern = letterDetected ? Patterns.Px40IssueWithLetterBranded : Patterns.Px40IssueWithNumberBranded;
                p = new Regex(pattern, RegexOptions.IgnoreCase);
                m = p.Match(devSoftwareVersion);
                if (!m.Success || m.Groups.Count != 3)
                {
                    return string.Empty;
                }
                // model keeps the suffix, for example B_A for a letter version or 12_A for a
                // version ending in .12_A. This is the value returned on success.
                if (!string.IsNullOrEmpty(m.Groups[1].Value))
                {
                    model = m.Groups[1].Value;
                }
                else
                {
                    model = m.Groups[2].Value;
                }
                // The plain issue pattern has no groups and no anchors, so group 0 is the first
                // run of letters or digits in model, for example B from B_A or 12 from 12_A.
                pattern = letterDetected ? Patterns.Px40IssueLetter : Patterns.Px40IssueNumber;
                p = new Regex(pattern, RegexOptions.IgnoreCase);
                m = p.Match(model);
                if (!m.Success || m.Groups.Count != 1)
                {
                    return string.Empty;
                }
                extractedSoftwareVersion = m.Groups[0].Value;
                if (letterDetected)
                {
                    // Example: extracted C with range B-D_A passes, and C_A is returned.
                    if (string.Compare(extractedSoftwareVersion, minivSoftwareVersion, true) < 0 || string.Compare(maxivSoftwareVersion, extractedSoftwareVersion, true) < 0)
                    {
                        return string.Empty;
                    }
                }
                else
                {
                    // Number issues are compared as integers, so "9-10" works here.
                    int ivModelVersion, ivMinVersion, ivMaxVersion;
                    if (!(int.TryParse(extractedSoftwareVersion, out ivModelVersion) && int.TryParse(minivSoftwareVersion, out ivMinVersion) && int.TryParse(maxivSoftwareVersion, out ivMaxVersion)))
                    {
                        return string.Empty;
                    }
                    if(ivModelVersion < ivMinVersion || ivMaxVersion < ivModelVersion)
                    {
                        return string.Empty;
                    }
                }
            }
            else
            {
                // Without a device version, the result is the character count of the lower bound
                // followed by the last two characters of the range text. For example, range B-D_A
                // gives minimum B and so 1_A, and range 10-12_S gives 2_S.
                model = $"{minivSoftwareVersion.Length}{icdIssueRange.Substring(icdIssueRange.Length-2)}";
            }
            return model;
        }

        #endregion

        #region Auxiliar methods
        #region Vdew Operation Result
        /// <summary>
        /// Maps the result of a VDEW operation to the bridge operation result
        /// </summary>
        /// <param name="result"></param>
        /// <param name="detailsResult"></param>
        /// <param name="operation"></param>
        /// <returns></returns>
        public static Studio.Iec61850Bridge.Interface.VdewOperationResultEnum GetVdewOperationResult(CommunicationsLib.cCS103.eResult result, CommunicationsLib.cCS103.eResult detailsResult, Studio.Iec61850Bridge.Interface.VdewOperationTypeEnum operation)
        {
            // TIMEOUT survives only when operation is none of UPLOAD, DOWNLOAD or SWITCH.
            Studio.Iec61850Bridge.Interface.VdewOperationResultEnum me = Studio.Iec61850Bridge.Interface.VdewOperationResultEnum.TIMEOUT;
            switch (operation)
            {
                case Studio.Iec61850Bridge.Interface.VdewOperationTypeEnum.UPLOAD:
                    switch (result)
                    {
                        case CommunicationsLib.cCS103.eResult.Success:
                            {
                                // For uploads, a main success still defers to detailsResult, so a
                                // failed details step turns an overall success into that step's
                                // error code.
                                me = GetUploadDetailsError(detailsResult);
                            }
                            break;
                        case CommunicationsLib.cCS103.eResult.Failure_initialisation:
                            me = Studio.Iec61850Bridge.Interface.VdewOperationResultEnum.NOT_CONNECTED;
                            break;
                        case CommunicationsLib.cCS103.eResult.Failure_Device_not_ready:
                            me = Studio.Iec61850Bridge.Interface.VdewOperationResultEnum.NOT_CONFIGURED;
                            break;
                        case CommunicationsLib.cCS103.eResult.Failure_general:
                            me = Studio.Iec61850Bridge.Interface.VdewOperationResultEnum.NOT_RESPONDING;
                            break;
                        case CommunicationsLib.cCS103.eResult.Failure_login:
                            me = Studio.Iec61850Bridge.Interface.VdewOperationResultEnum.NOT_ALLOWED;
                            break;
                        case CommunicationsLib.cCS103.eResult.Failure_timeout:
                            {
                                // A main timeout reports the details error if there is one, and
                                // TIMEOUT when the details report success. For example,
                                // Failure_timeout with details Failure_login gives NOT_ALLOWED.
                                me = GetUploadDetailsError(detailsResult);
                                if (me == Studio.Iec61850Bridge.Interface.VdewOperationResultEnum.OK)
                                    me = Studio.Iec61850Bridge.Interface.VdewOperationResultEnum.TIMEOUT;
                            }
                            break;
                        default:
                            me = Studio.Iec61850Bridge.Interface.VdewOperationResultEnum.FAIL;
                            break;
                    }
                    break;
                case Studio.Iec61850Bridge.Interface.VdewOperationTypeEnum.DOWNLOAD:
                    switch (result)
                    {
                        case CommunicationsLib.cCS103.eResult.Success:
                            me = Studio.Iec61850Bridge.Interface.VdewOperationResultEnum.OK;
                            break;
                        case CommunicationsLib.cCS103.eResult.Failure_initialisation:
                            me = Studio.Iec61850Bridge.Interface.VdewOperationResultEnum.NOT_CONNECTED;
                            break;
                        case CommunicationsLib.cCS103.eResult.Failure_Device_not_ready:
                            me = Studio.Iec61850Bridge.Interface.VdewOperationResultEnum.NOT_CONFIGURED;
                            break;
                        case CommunicationsLib.cCS103.eResult.Failure_general:
                            me = Studio.Iec61850Bridge.Interface.VdewOperationResultEnum.NOT_RESPONDING;
                            break;
                        case CommunicationsLib.cCS103.eResult.Failure_login:
                            me = Studio.Iec61850Bridge.Interface.VdewOperationResultEnum.NOT_ALLOWED;
                            break;
                        // Any other download result, Failure_timeout included, becomes
                        // LDEVICE_RESET_FAIL.
                        default:
                            me = Studio.Iec61850Bridge.Interface.VdewOperationResultEnum.LDEVICE_RESET_FAIL;
                            break;
                    }
                    break;
                case Studio.Iec61850Bridge.Interface.VdewOperationTypeEnum.SWITCH:
                    switch (result)
                    {
                        case CommunicationsLib.cCS103.eResult.Success:
                            me = Studio.Iec61850Bridge.Interface.VdewOperationResultEnum.OK;
                            break;
                        case CommunicationsLib.cCS103.eResult.Failure_initialisation:
                            me = Studio.Iec61850Bridge.Interface.VdewOperationResultEnum.NOT_CONNECTED;
                            break;
                        case CommunicationsLib.cCS103.eResult.Failure_Device_not_ready:
                            me = Studio.Iec61850Bridge.Interface.VdewOperationResultEnum.NOT_CONFIGURED;
                            break;
                        case CommunicationsLib.cCS103.eResult.Failure_general:
                            me = Studio.Iec61850Bridge.Interface.VdewOperationResultEnum.NOT_RESPONDING;
                            break;
                        case CommunicationsLib.cCS103.eResult.Failure_login:
                            me = Studio.Iec61850Bridge.Interface.VdewOperationResultEnum.NOT_ALLOWED;
                            break;
                        // Likewise for switches. A wait that runs out in SwitchActiveBank sets
                        // Failure_timeout, which ends up here as LDEVICE_SWITCH_FAIL rather than
                        // TIMEOUT.
                        default:
                            me = Studio.Iec61850Bridge.Interface.VdewOperationResultEnum.LDEVICE_SWITCH_FAIL;
                            break;
                    }
                    break;
            }
            return me;
        }

        /// <summary>
        /// Maps the details result of an upload to the bridge operation result
        /// </summary>
        /// <param name="detailsResult"></param>
        /// <returns></returns>
        private static Studio.Iec61850Bridge.Interface.VdewOperationResultEnum GetUploadDetailsError(CommunicationsLib.cCS103.eResult detailsResult)
        {
            Studio.Iec61850Bridge.Interface.VdewOperationResultEnum me;
            // Same mapping as the switch cases, plus Failure_timeout to TIMEOUT. Anything unlisted
            // becomes FAIL.
            switch (detailsResult)
            {
                case CommunicationsLib.cCS103.eResult.Success:
                    me = Studio.Iec61850Bridge.Interface.VdewOperationResultEnum.OK;
                    break;
                case CommunicationsLib.cCS103.eResult.Failure_timeout:
                    me = Studio.Iec61850Bridge.Interface.VdewOperationResultEnum.TIMEOUT;
                    break;
                case CommunicationsLib.cCS103.eResult.Failure_initialisation:
                    me = Studio.Iec61850Bridge.Interface.VdewOperationResultEnum.NOT_CONNECTED;
                    break;
                case CommunicationsLib.cCS103.eResult.Failure_Device_not_ready:
                    me = Studio.Iec61850Bridge.Interface.VdewOperationResultEnum.NOT_CONFIGURED;
                    break;
                case CommunicationsLib.cCS103.eResult.Failure_general:
                    me = Studio.Iec61850Bridge.Interface.VdewOperationResultEnum.NOT_RESPONDING;
                    break;
                case CommunicationsLib.cCS103.eResult.Failure_login:
                    me = Studio.Iec61850Bridge.Interface.VdewOperationResultEnum.NOT_ALLOWED;
                    break;
                default:
                    me = Studio.Iec61850Bridge.Interface.VdewOperationResultEnum.FAIL;
                    break;
            }
            return me;
        }
        #endregion

        #region Extension methods
        /// <summary>
        /// Creates the CS103 communication object for the given connection parameters
        /// </summary>
        /// <param name="connectionParameters"></param>
        /// <param name="tunnelHandle"></param>
        /// <returns></returns>
        public static CommunicationsLib.cCS103 GetCS103(Studio.Data.Model.IConnectionParameters connectionParameters, nint tunnelHandle)
        {
            // Runs before the port type is checked, so it also runs on calls that end in the
            // exception below.
            CommunicationsLib.cCS103.InitOperation();

            // PortType 4 opens a serial link from port, baud rate, mapped parity and response
            // time. Stop bits are not passed.
            if (connectionParameters.PortType == 4) // serial
            {
                return new CommunicationsLib.cCS103(
                    connectionParameters.ComPort,
                    connectionParameters.BaudRate,
                    IntToParity(connectionParameters.Parity),
                    connectionParameters.ResponseTime);
            }
            if (connectionParameters.PortType == 8) // ethernet
            {
                // A non-zero tunnel handle takes precedence over the IP address. Otherwise the bay
                // address is sent only when the device is attached to a bay, and 0 is sent in its
                // place.
                if (tunnelHandle != IntPtr.Zero)
                {
                    return new CommunicationsLib.cCS103(
                        tunnelHandle
                        , connectionParameters.ResponseTime);
                }
                else
                {
                    return new CommunicationsLib.cCS103(
                        connectionParameters.IPAddress,
                        connectionParameters.DeviceAttachedToBay ? connectionParameters.BayAddres : 0,
                        connectionParameters.ResponseTime,
                        connectionParameters.FixedIncomingPort);
                }
            }

            // Any other PortType value ends the call with NotSupportedException. SwitchActiveBank
            // lets this propagate after its finally block.
            throw new NotSupportedException("Connections different than Ethernet or Serial connection for Px30 are not supported!");
        }

        public static System.IO.Ports.Parity IntToParity(int parity)
        {
            // Any value other than 0, 1 or 2 falls back to Even, the initial value.
            System.IO.Ports.Parity me = System.IO.Ports.Parity.Even;
            switch (parity)
            {
                case 0:
                    me = System.IO.Ports.Parity.None;
                    break;
                case 1:
                    me = System.IO.Ports.Parity.Odd;
                    break;
                case 2:
                    me = System.IO.Ports.Parity.Even;
                    break;
            }
            return me;
        }

        public static System.IO.Ports.StopBits IntToStopBits(int sBits)
        {
            // Any value other than 1 or 2, including 0, yields StopBits.None.
            System.IO.Ports.StopBits me = System.IO.Ports.StopBits.None;
            switch(sBits)
            {
                case 1:
                    me = System.IO.Ports.StopBits.One;
                    break;
                case 2:
                    me = System.IO.Ports.StopBits.Two;
                    break;
            }
            return me;
        }
        #endregion
        #endregion

        #region Public methods

        /// <summary>
        /// Switches the active settings bank of the device
        /// </summary>
        /// <param name="connectionParameters"></param>
        /// <returns></returns>
        public int SwitchActiveBank(Studio.Data.Model.IConnectionParameters connectionParameters, nint tunnelHandle, Studio.Iec61850Bridge.Interface.LoginUserDelegate loginUserHandler, Studio.Iec61850Bridge.Interface.LoginAcceptedDelegate loginAcceptedHandler)
        {
            if (connectionParameters == null)
            {
                // Reports missing parameters before any connection object is created.
                return -1;
            }

            int result = 0;
            CommunicationsLib.cCS103 cs103 = null;
            Studio.Iec61850Bridge.Interface.VdewOperationTypeEnum vdewOperationType = Studio.Iec61850Bridge.Interface.VdewOperationTypeEnum.SWITCH;
            try
            {
                cs103 = GetCS103(connectionParameters, tunnelHandle);
                // The callback stores the result and releases mSemaphore. That release is what
                // lets the wait below end before TIMEOUT runs out.
                CommunicationsLib.cCS103.dSwitch_delegate cback = new CommunicationsLib.cCS103.dSwitch_delegate(Vdew_operation_response);
                // Each login handler is wrapped only when one is given, so a null handler leaves
                // cs103 without that hook.
                if (loginUserHandler != null)
                {
                    cs103.SetLoginRequiredHandler(new CommunicationsLib.cCS103.dLoginRequiredCS_delegate(loginUserHandler.Invoke));
                }
                if (loginAcceptedHandler != null)
                {
                    cs103.SetLoginAcceptedHandler(new CommunicationsLib.cCS103.dLoginAcceptedCS_delegate(loginAcceptedHandler.Invoke));
                }
                // The outcome is read from the callback's stored result, not from this call.
                cs103.SwitchBanks(connectionParameters.DeviceAddress, ref cback);
                // wait till the conection is terminated
                if (!mSemaphore.WaitOne(TIMEOUT, false))
                {
                    // If no callback arrives within TIMEOUT, 180000 ms, the stored result is
                    // forced to Failure_timeout, overwriting whatever an earlier call left there.
                    mVdewResult = CommunicationsLib.cCS103.eResult.Failure_timeout;
                }
            }
            finally
            {
                if (cs103 != null)
                {
                    // Disposal comes before mapping, and the mapping reads only the stored fields.
                    // If SwitchBanks throws, the object is still disposed and the value computed,
                    // but the exception propagates, so nothing is returned.
                    cs103.Dispose();
                    result = (int)GetVdewOperationResult(mVdewResult, mVdewDetailsResult, vdewOperationType);
                }
            } 
            return result;
        }

        public void CancelCurrentOperation()
        {
            // Static call on cCS103, not tied to any particular cs103 object or to this instance.
            CommunicationsLib.cCS103.CancelCurrentOperation();
        }

        public void SetLoginUserDelegate(Studio.Iec61850Bridge.Interface.LoginUserDelegate handler)
        {
            // Only stored here. SwitchActiveBank receives its handlers as parameters instead of
            // reading this field.
            loginUserHandler = handler;
        }

        public void SetLoginAcceptedDelegate(Studio.Iec61850Bridge.Interface.LoginAcceptedDelegate handler)
        {
            loginAcceptedHandler = handler;
        }

        public int SetConnectionParameters(Studio.Data.Model.IConnectionParameters connParameters, nint tunnelHandle)
        {
            // Both values go into static fields, replacing those set through any other instance.
            // The return is always Success converted to int.
            mConnectionParameters = connParameters;
            mTunnelHandle = tunnelHandle;
            return (int)CommunicationsLib.cCS103.eResult.Success;
        }

        #endregion

        #region Internal methods

        /// <summary>
        /// Vdew_operation_response CB
        /// </summary>
        /// <param name="result"></param>
        protected void Vdew_operation_response(CommunicationsLib.cCS103.eResult result)
        {
            // The result is written before Release, so the thread blocked in WaitOne sees it once
            // the wait ends. Any exception here, including one from Release on a full semaphore,
            // is caught and dropped.
            try
            {
                mVdewResult = result;
                if (mSemaphore != null)
                {
                    mSemaphore.Release();
                }
            }
            catch (Exception) 
            { 
            }
        }

        protected void SetNumberFormat()
        {
            // Copies the current culture by name, then sets dot decimals and comma grouping for
            // numbers, percentages and currency. Formatting and parsing on this thread then use
            // the 1,234.5 style whatever the regional settings; other threads keep their culture.
            CultureInfo culture = new CultureInfo(System.Threading.Thread.CurrentThread.CurrentCulture.Name);
            culture.NumberFormat.NumberDecimalSeparator = ".";
            culture.NumberFormat.NumberGroupSeparator = ",";
            culture.NumberFormat.PercentDecimalSeparator = ".";
            culture.NumberFormat.PercentGroupSeparator = ",";
            culture.NumberFormat.CurrencyDecimalSeparator = ".";
            culture.NumberFormat.CurrencyGroupSeparator = ",";
            System.Threading.Thread.CurrentThread.CurrentCulture = culture;
        }

        protected bool IsTransformationConfigIsActualAndValid()
        {
            // With no user transformations configured, the configuration counts as valid.
            if (!string.IsNullOrEmpty(SclMngTransformationsConfig.GetUserTransformations()))
            {
                var userTransformationsVersion = new Version(SclMngTransformationsConfig.GetUserTransformationsVersion());
                // An empty machine version falls back to the running file's version. The Version
                // constructor throws on an empty or malformed string, so the user version has to
                // be set whenever user transformations are.
                var machineTransformationsVersion = new Version(string.IsNullOrEmpty(SclMngTransformationsConfig.GetMachineTransformationsVersion()) ? VersionHelper.GetCurrentFileVersion() : SclMngTransformationsConfig.GetMachineTransformationsVersion());
                var userTransformations = SclMngTransformationsConfig.GetUserTransformations();
                var machineTransformations = SclMngTransformationsConfig.GetMachineTransformations();
                var userSclEngineeringTransformations = new SclMngTransformations(userTransformations);
                // False requires all three: the user and machine texts differ, the user copy is
                // older, and it fails validation. Validate runs only when the first two hold, so
                // an older but valid user copy still gives true.
                if (!userTransformations.Equals(machineTransformations) &&
                    userTransformationsVersion < machineTransformationsVersion &&
                    !userSclEngineeringTransformations.Validate())
                {
                    return false;
                }
            }
            return true;
        }

        protected DeviceType GetDeviceTypeBasedOnProtocol(int protocol)
        {
            // Any protocol other than 1, 3 or 6, including 0, keeps the initial AddonRib.
            var deviceType = DeviceType.AddonRib;
            switch (protocol)
            {
                case 1:
                    deviceType = DeviceType.Rissx1;
                    break;
                case 3:
                    deviceType = DeviceType.Addon;
                    break;
                case 6:
                    deviceType = DeviceType.Bayncc;
                    break;
                default:
                    break;
            }
            return deviceType;
        }
        #endregion
    }
}
