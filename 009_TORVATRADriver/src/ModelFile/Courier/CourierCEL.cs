/*
 * Models a Courier file of type CEL. When given a root path, it reads the header through the base
 * class, normalizes the first S1 model string and derives Version from all S1 models. The
 * parameterless constructor passes empty strings, so ReadDetails then skips every file read and
 * Clone gets a blank instance to fill. Clone copies each property by hand, clones the header and
 * leaves Parent null.
 */
using System;
using System.Text;
using System.Xml.Serialization;
using TORVATRA.Driver.Common;
using TORVATRA.Driver.Interface;

namespace TORVATRA.Driver.ModelFile.Courier
{
    [Serializable]
	[XmlInclude(typeof(CourierCEL))]
    public class CourierCEL : AbstractCourierModelFile
    {
        public CourierCEL(string fileSource, String rootPath, Int64 size)
        {
            Size = size;
            FileSource = fileSource;
            Language = "lang_ind";
            ReadDetails(rootPath);
        }

        public CourierCEL():this(String.Empty, String.Empty, 0)
        {
        }

        public override void ReadDetails(String rootPath)
        {
            base.ReadDetails(rootPath);

            if (!String.IsNullOrEmpty(rootPath))
            {
                ReadHeader(rootPath);
                // Header is dereferenced right after ReadHeader, so this branch relies on that
                // call having set it. With no S1 models, Version keeps its previous value.
                if (Header.S1Models != null && Header.S1Models.Count > 0)
                {
                    // Only entry 0 is rewritten: everything from its first asterisk on is dropped
                    // and the rest is padded to 15 characters. For example, AB12*X becomes AB12
                    // followed by 11 question marks. Then all entries go to GetVersionFromModels.
                    StringBuilder strModel = new StringBuilder(Header.S1Models[0]);
                    if (strModel.ToString().Contains("*"))
                    {
                        strModel.Remove(strModel.ToString().IndexOf("*"), strModel.Length - strModel.ToString().IndexOf("*"));
                    }

                    for (int i = strModel.Length; i < 15; i++)
                    {
                        strModel.Append('?');
                    }

                    Header.S1Models[0] = strModel.ToString();
                    Version = Px40Service.GetVersionFromModels(Header.S1Models.ToArray());
                }
            }
        }

        public override string FileType
        {
            get { return "CEL"; }
        }

        public override IModelFile Clone()
        {
            CourierCEL newInstance = new CourierCEL();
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
