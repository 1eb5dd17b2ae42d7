/*
 * Models a Courier file of type ICD, an XML document from which model numbers are collected.
 * ReadDetails loads the document, walks the IED elements and, within each, the private elements
 * whose configured attribute matches the configured content. Each such element's text becomes a
 * 15-character model number. GetInstallFolder is overridden so that the install path keeps the
 * name of the folder that held the source.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Text.RegularExpressions;
using System.Xml;
using TORVATRA.Driver.Common;
using TORVATRA.Driver.Interface;
using TORVATRA.Driver.Properties;
using TORVATRA.Logger;

namespace TORVATRA.Driver.ModelFile.Courier
{
    [Serializable]    
    public class CourierICD : AbstractCourierModelFile
    {
        /// <summary>
        /// Chaining with empty strings makes ReadDetails skip parsing, which leaves a blank
        /// instance for Clone.
        /// </summary>
        public CourierICD() : this(String.Empty, String.Empty, 0)
        {
        }

        public CourierICD(string fileSource, String rootPath, Int64 fileSize)
        {
            Selected = false;
            Size = fileSize;
            FileSource = fileSource;
            Language = "lang_ind";
            ReadDetails(rootPath);
        }

        public override string FileType
        {
            get { return "ICD"; }
        }

        public override void ReadDetails(String rootPath)
        {
            base.ReadDetails(rootPath);

            if (!String.IsNullOrEmpty(FileSource) && !String.IsNullOrEmpty(rootPath))
            {
                try
                {
                    // ModelNumbers is reset before loading, so a file that fails to load leaves it
                    // empty. Any exception is only logged at debug level, and models gathered
                    // before it are kept.
                    ModelNumbers = new NotRepeatingList<string>();
                    XmlDocument xmlDocument = new XmlDocument();
                    xmlDocument.Load(Path.Combine(rootPath, FileSource));
                    XmlNodeList xmlNodeList = xmlDocument.GetElementsByTagName(Settings.Default.ICDFileIEDElementName);

                    foreach (object node in xmlNodeList)
                    {
                        // GetElementsByTagName searches all descendants, so private elements count
                        // at any depth below an IED element.
                        XmlNodeList xmlPrivateList =
                            ((XmlElement)node).GetElementsByTagName(Settings.Default.ICDFilePrivateElementName);

                        foreach (
                            XmlElement privateElement in xmlPrivateList.Cast<XmlElement>().Where(
                                privateElement =>
                                    privateElement.HasAttribute(Settings.Default.ICDFileElementAttributeName) &&
                                    privateElement.GetAttribute(Settings.Default.ICDFileElementAttributeName).
                                        Equals(Settings.Default.ICDFileElementAttributeContent,
                                            StringComparison.InvariantCultureIgnoreCase))
                            )
                        {
                            string model = privateElement.InnerText.Trim();
                            // The lazy group takes the text before the first run of whitespace,
                            // e.g. ABC123 (rev) gives ABC123. Trimmed text with no whitespace does
                            // not match and is kept whole.
                            var r = new Regex(@"(.*?)\s+(\(.*?\))?\s?");
                            Match m = r.Match(model);
                            if (m.Success)
                            {
                                model = m.Groups[1].Value;
                            }
                                
                            // Cuts or pads to exactly 15 characters: 17 characters lose the last
                            // two, and 12 gain three question marks.
                            if (model.Length > 15)
                                model = model.Substring(0, 15);
                            else if (model.Length < 15)
                            {
                                for (int i = model.Length; i < 15; i++)
                                {
                                    model = model + "?";
                                }
                            }
                            if (!ModelNumbers.Exists(Predicates.ListHasString(model)))
                            {
                                ModelNumbers.Add(model);
                            }
                        }
                    }
                }
                catch(Exception ex)
                {
                    TORVATRALog.Debug(ex.Message);
                }
            }
        }

        protected override string GetInstallFolder(
            AbstractCourierModelFile modelFile, string destinationPath)
        {

            // With InstallPath a/b/c/X.icd, destination D and specific folder S, the result is
            // D/S/c/X.icd.
            var installFolder = Path.GetFileName(Path.GetDirectoryName(modelFile.InstallPath));
            var specificFolder = GetSpecificFolder(modelFile);

            return Path.Combine(Path.Combine(Path.Combine(destinationPath, specificFolder), installFolder), Path.GetFileName(modelFile.InstallPath));
        }

        public override IModelFile Clone()
        {
            // Header and Language are not copied, so the copy has no header copy and Language
            // lang_ind from the chained constructor.
            CourierICD newInstance = new CourierICD();
            newInstance.FileSource = FileSource;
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
}
