/*
 * Models a Courier file of type PSL whose language and version come from its parsed header. The
 * four-argument constructor records Size, FileSource and lang_ind before ReadDetails reads the
 * header from the root path. The parameterless one only clears Selected and is what Clone fills
 * with copied properties and a cloned header.
 */
using System;
using System.Xml.Serialization;
using TORVATRA.Driver.Common;
using TORVATRA.Driver.Interface;

namespace TORVATRA.Driver.ModelFile.Courier
{
    [Serializable]
	[XmlInclude(typeof(CourierPSL))]
    public class CourierPSL : AbstractCourierModelFile
    {
        public CourierPSL(string fileSource, String rootPath, Int64 size)
        {
            Selected = false;
            Size = size;
            FileSource = fileSource;
            Language = "lang_ind";
            ReadDetails(rootPath);
        }

        public CourierPSL()
        {
            Selected = false;
        }

        public override void ReadDetails(String rootPath)
        {
            base.ReadDetails(rootPath);

            if (!String.IsNullOrEmpty(rootPath))
            {
                ReadHeader(rootPath);
                // Without a header language, Language keeps lang_ind. Version is derived from
                // every S1 model when the list is non-empty, else from Model, and is untouched
                // when both are missing.
                if (!String.IsNullOrEmpty(Header.Language))
                    Language = ISO6391LanguageCodes.GetCodeFromLanguage(Header.Language);
                if (Header.S1Models.Count > 0)
                    Version = Px40Service.GetVersionFromModels(Header.S1Models.ToArray());
                else if (!String.IsNullOrEmpty(Header.Model))
                    Version = Px40Service.GetVersionFromModel(Header.Model);
            }
        }

        public override string FileType
        {
            get { return "PSL"; }
        }

        public override IModelFile Clone()
        {
            CourierPSL newInstance = new CourierPSL();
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
