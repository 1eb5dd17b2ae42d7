/*
 * Holds two types. CourierDBF takes its model numbers from scanning the file's own lines rather
 * than from a tagged header. CourierHeader parses tagged header lines into model, language,
 * version and RDF details. CourierDBF.ReadDetails builds a fresh CourierHeader, feeds the opened
 * file to ListDBFModelNumbers, falls back to a model number cut from the file name and copies the
 * result into ModelNumbers. The header keeps its S1 model list, RDF name list and RDF-to-model map
 * as readonly collections filled while parsing.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Text;
using System.Xml.Serialization;
using TORVATRA.Driver.Common;
using TORVATRA.Driver.Interface;
using TORVATRA.Driver.Properties;
using TORVATRA.Logger;

namespace TORVATRA.Driver.ModelFile.Courier
{
    [Serializable]
	[XmlInclude(typeof(CourierDBF))]
    public class CourierDBF:AbstractCourierModelFile
    {
        public CourierDBF()
        {
        }

        public CourierDBF(
            string fileSource,
            String rootPath,
            Int64 size)
        {
            Size = size;
            FileSource = fileSource;
            Language = "lang_ind";
            ReadDetails(rootPath);
        }

        public override void ReadDetails(String rootPath)
        {
            base.ReadDetails(rootPath);

            if (!String.IsNullOrEmpty(rootPath))
            {
                // The model number is the file name up to "NAV". If the name has no "NAV", the
                // whole file name is used.
                StringBuilder modelNumber = new StringBuilder(Path.GetFileName(FileSource));
                int navIndex = modelNumber.ToString().IndexOf("NAV");
                if (navIndex >= 0)
                    modelNumber = modelNumber.Remove(
                        navIndex,
                        modelNumber.Length - navIndex);
                // For FileSource dir/ABCNAV1.DBF, the name ABCNAV1.DBF gives ABC, padded with 12
                // question marks to 15 characters. Names of 15 or more characters are left as they
                // are.
                for (int i = modelNumber.Length; i < 15; i++)
                {
                    modelNumber.Append('?');
                }

                // A new header replaces the old one on each call, so repeated reads do not pile up
                // models. The file is opened with FileMode.Open, so a missing file throws out of
                // this method.
                Header = new CourierHeader();
                using (FileStream courierFile = new FileStream(Path.Combine(rootPath, FileSource), FileMode.Open, FileAccess.Read))
                using (StreamReader streamReader = new StreamReader(courierFile))
                {
                    Header.ListDBFModelNumbers(streamReader);
                }

                // The file-name model is used only when the scan found nothing, so the list always
                // holds at least one entry afterwards.
                if (Header.S1Models.Count == 0)
                    Header.S1Models.Add(modelNumber.ToString());

                if (Header.S1Models != null && Header.S1Models.Count > 0)
                {
                    // ModelNumbers is replaced by a new list filled from the header's models
                    // rather than appended to.
                    ModelNumbers = new NotRepeatingList<string>();
                    ModelNumbers.AddRange(Header.S1Models);
                }
            }
        }

        public override string FileType
        {
            get { return "DBF"; }
        }

        public override IModelFile Clone()
        {
            CourierDBF newInstance = new CourierDBF();
            newInstance.FileSource = FileSource;
            if (Header != null)
            {
                newInstance.Header = Header.Clone();
            }
            newInstance.Language = Language;
            newInstance.Parent = null;
            newInstance.Selected = Selected;
            newInstance.Size = Size;
            newInstance.Version = Version;
            newInstance.SupplierName = SupplierName;
            newInstance.ModificationDate = ModificationDate;
            newInstance.CannotInstallMessage = CannotInstallMessage;
            newInstance.IsNonReplaceable = IsNonReplaceable;
            newInstance.ModelNumbers = ModelNumbers;
            newInstance.MD5 = MD5;
            return newInstance;
        }
    }

    [Serializable]
    public class CourierHeader
    {
        private readonly List<string> mS1Models = new List<string>();
        private readonly List<string> mRDFFilenames = new List<string>();
        /// <summary>
        /// Maps each RDF file name seen in S1 model lines to the models that named it. Its keys are
        /// added together with the entries of mRDFFilenames.
        /// </summary>
        private readonly Dictionary<string, List<string>> mRdfFilesToS1Models = new Dictionary<string, List<String>>();
        private string mLanguage;
        private string mS1Language;
        private string mS1Format;
        private string mS1Version;
        private string mModel;
        private string mDate;
        private string mSoftwareIssue;
        private string mCreationProgram;

        /// <summary>
        /// Reads lines until the first empty line, end of stream or a line containing U+0001, so
        /// only the leading header block is consumed, including that ending line.
        /// </summary>
        public CourierHeader(StreamReader streamReader)
        {
            string line = string.Empty;

            while (!string.IsNullOrEmpty(line = streamReader.ReadLine()) && !line.Contains(Convert.ToString(char.ConvertFromUtf32(1))))
            {
                // NUL characters are stripped first. Tags are tested in a fixed order and the
                // first match wins, so a line holding two tags counts only for the earlier one.
                // Each value is the trimmed text after the first colon; a line without a colon
                // yields the whole trimmed line, because IndexOf returns -1.
                line = line.Replace(Convert.ToString(char.ConvertFromUtf32(0)), string.Empty);
                if (line.Contains(Settings.Default.CourierModelTag))
                    mModel = line.Substring(line.IndexOf(':') + 1).Trim();
                else if (line.Contains(Settings.Default.CourierS1FormatTag))
                    mS1Format = line.Substring(line.IndexOf(':') + 1).Trim();
                else if (line.Contains(Settings.Default.CourierS1VersionTag))
                    mS1Version = line.Substring(line.IndexOf(':') + 1).Trim();
                else if (line.Contains(Settings.Default.CourierS1LangTag))
                {
                    mS1Language = line.Substring(line.IndexOf(':') + 1).Trim();
                    if (!string.IsNullOrEmpty(mS1Language))
                        mS1Language = mS1Language[0].ToString() + mS1Language.Substring(1).ToLower();
                }
                else if (line.Contains(Settings.Default.CourierS1ModelTag))
                {
                    String tempModel = line.Substring(line.IndexOf(':') + 1).Trim();
                    if (!string.IsNullOrEmpty(tempModel))
                    {
                        // The model is the first comma field. For the value M1,x,F.RDF,y this
                        // gives M1, and below it the RDF name F.RDF from the third field. A value
                        // with fewer than three fields records no RDF file.
                        if (tempModel.Contains(","))
                            tempModel = tempModel.Substring(0, tempModel.IndexOf(','));

                        if (!mS1Models.Exists(Predicates.ListHasString(tempModel)))
                            mS1Models.Add(tempModel);
                        var rdfFile = line.Substring(line.IndexOf(':') + 1).Trim();
                        rdfFile = rdfFile.Substring(rdfFile.IndexOf(',') + 1);
                        if (rdfFile.Contains(","))
                        {
                            rdfFile = rdfFile.Substring(rdfFile.IndexOf(',') + 1);
                            if (rdfFile.Contains(","))
                                rdfFile = rdfFile.Substring(0, rdfFile.IndexOf(','));
                            if (!mRDFFilenames.Exists(Predicates.ListHasString(rdfFile)))
                            {
                                mRDFFilenames.Add(rdfFile);
                                mRdfFilesToS1Models.Add(rdfFile, new List<string> { tempModel });
                            }
                            else if (mRdfFilesToS1Models.ContainsKey(rdfFile) &&
                                     !mRdfFilesToS1Models[rdfFile].Exists(Predicates.ListHasString(tempModel)))
                            {
                                mRdfFilesToS1Models[rdfFile].Add(tempModel);
                            }
                        }
                    }
                }
                else if (line.Contains(Settings.Default.CourierLangTag))
                    mLanguage = line.Substring(line.IndexOf(':') + 1).Trim();
                else if (line.Contains(Settings.Default.CourierDateTag))
                    mDate = line.Substring(line.IndexOf(':') + 1).Trim();
                else if (line.Contains(Settings.Default.CourierSoftwareIssueTag))
                    mSoftwareIssue = line.Substring(line.IndexOf(':') + 1).Trim();
                else if (line.Contains(Settings.Default.CourierCreationProgramTag))
                    mCreationProgram = line.Substring(line.IndexOf(':') + 1).Trim();
            }

            // When no S1 model line was found, the general Model value fills S1Models instead of
            // leaving it empty.
            if (mS1Models.Count < 1 && !String.IsNullOrEmpty(mModel) &&
                !mS1Models.Exists(Predicates.ListHasString(mModel)))
                mS1Models.Add(mModel);
        }

        /// <summary>
        /// Unlike the constructor, the loop continues while the stream has data, so empty lines and
        /// U+0001 lines inside the file do not end the scan. Only a last line that is empty or
        /// holds U+0001 is skipped.
        /// </summary>
        public void ListDBFModelNumbers(StreamReader streamReader)
        {
            string line = string.Empty;            
            while ((!string.IsNullOrEmpty(line = streamReader.ReadLine()) && !line.Contains(Convert.ToString(char.ConvertFromUtf32(1)))) || !streamReader.EndOfStream)
            {
                line = line.Replace(Convert.ToString(char.ConvertFromUtf32(0)), string.Empty);                
                if (line.StartsWith(Settings.Default.DBFFileSupportedModelNumberStartFormat) && line.Contains(Settings.Default.DBFFileSupportedModelNumberEndFormat))
                {
                    StringBuilder modelNumber = new StringBuilder();
                    // Each marker setting is prefixed with a backslash so its first character is
                    // taken literally. The lazy group captures the shortest text up to the next
                    // end marker, and only the first match on a line is used.
                    System.Text.RegularExpressions.Regex r = new System.Text.RegularExpressions.Regex(string.Format("\\{0}(.+?)\\{1}", Settings.Default.DBFFileSupportedModelNumberStartFormat, Settings.Default.DBFFileSupportedModelNumberEndFormat));
                    System.Text.RegularExpressions.Match m = r.Match(line);
                    if (m.Success)
                    {
                        modelNumber.Append(m.Groups[1].Value);
                        // Pads the capture with question marks to 15 characters, as CourierDBF and
                        // CourierCEL do, e.g. a 10-character capture gains 5.
                        for (int i = m.Groups[1].Value.Length; i < 15; i++)
                        {
                            modelNumber.Append('?');
                        }
                        if (!mS1Models.Exists(Predicates.ListHasString(modelNumber.ToString())))
                        {
                            mS1Models.Add(modelNumber.ToString());
                        }
                    }
                }
            }
        }

        public CourierHeader()
        {
            mS1Models = new List<string>();
        }

        [XmlIgnore]
        public string Language
        {
            // The S1 language, when present, takes precedence over the general language tag.
            get {  return string.IsNullOrEmpty(mS1Language) ? mLanguage : mS1Language; }            
        }

        [XmlIgnore]
        public string S1Format
        {
            get { return mS1Format; }
            set { mS1Format = value; }
        }

        /// <summary>
        /// Of the settable properties, only S1Version, Date, SoftwareIssue and CreationProgram lack
        /// XmlIgnore, so XML serialization of a header carries just these four.
        /// </summary>
        public string S1Version
        {
            get { return mS1Version; }
            set { mS1Version = value; }
        }

        [XmlIgnore]
        public List<String> S1Models
        {
            get { return mS1Models; }
        }

        [XmlIgnore]
        public List<String> RDFFilenames
        {
            get { return mRDFFilenames; }
        }

        [XmlIgnore]
        public string Model
        {
            get { return mModel; }
            set { mModel = value; }
        }

        public string Date
        {
            get { return mDate; }
            set { mDate = value; }
        }

        public string SoftwareIssue
        {
            get { return mSoftwareIssue; }
            set { mSoftwareIssue = value; }
        }

        public string CreationProgram
        {
            get { return mCreationProgram; }
            set { mCreationProgram = value; }
        }

        [XmlIgnore]
        public Dictionary<string, List<string>> RdfFilesToS1Models
        {
            get { return mRdfFilesToS1Models; }
        }

        /// <summary>
        /// Copies the string fields and adds both lists into the new instance's own lists, so later
        /// list changes on one header do not reach the other. The copy's RdfFilesToS1Models starts
        /// empty.
        /// </summary>
        public CourierHeader Clone()
        {
            CourierHeader newInstance = new CourierHeader();
            newInstance.mCreationProgram = mCreationProgram;
            newInstance.mDate = mDate;
            newInstance.mLanguage = mLanguage;
            newInstance.mModel = mModel;
            newInstance.mS1Format = mS1Format;
            newInstance.mS1Language = mS1Language;
            newInstance.mS1Version = mS1Version;
            newInstance.mSoftwareIssue = mSoftwareIssue;
            if (mRDFFilenames != null)
            {
                newInstance.mRDFFilenames.AddRange(mRDFFilenames);
            }
            if (mS1Models != null)
            {
                newInstance.mS1Models.AddRange(mS1Models);
            }
            return newInstance;
        }
    }
}
