/*
 * Models a Courier file of type GSL whose language is read from its file name rather than from the
 * header. ReadDetails still calls ReadHeader when a root path is given. The parameterless
 * constructor skips all of this and gives Clone an empty instance to copy into, with a cloned
 * header and Parent set to null.
 */
using System;
using System.IO;
using System.Xml.Serialization;
using TORVATRA.Driver.Common;
using TORVATRA.Driver.Interface;

namespace TORVATRA.Driver.ModelFile.Courier
{
    [Serializable]
	[XmlInclude(typeof(CourierGSL))]
    public class CourierGSL : AbstractCourierModelFile
    {
        public CourierGSL()
        {
        }

        public CourierGSL(string fileSource, String rootPath, Int64 size)
        {
            Selected = false;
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
                ReadHeader(rootPath);

                if (!String.IsNullOrEmpty(FileSource))
                {
                    String fileName = Path.GetFileName(FileSource);
                    // The two letters after the fourth character give the language, skipping an
                    // underscore in that position: ABCD_FR.GSL and ABCDFR.GSL both give fr. Names
                    // of five characters or fewer keep lang_ind.
                    if (fileName.Length > 5)
                    {
                        if (fileName.Substring(4, 1).Equals("_"))
                            Language = fileName.Substring(5, 2).ToLower();
                        else
                            Language = fileName.Substring(4, 2).ToLower();
                        // A uk code found in the name is stored as en.
                        if (Language.Equals("uk", StringComparison.InvariantCultureIgnoreCase))
                            Language = "en";
                    }
                }
            }
        }

        public override string FileType
        {
            get { return "GSL"; }
        }

        public override IModelFile Clone()
        {
            CourierGSL newInstance = new CourierGSL();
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
}
