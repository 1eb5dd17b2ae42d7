/*
 * Models a Courier file of type RDF that reads nothing from the file. Its constructor only records
 * FileSource, Size and an empty CourierHeader, and ReadDetails just delegates to the base. Its
 * model numbers arrive from callers through AddModelNumbers, and it installs under a fixed Courier
 * folder.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Xml.Serialization;
using TORVATRA.Driver.Common;
using TORVATRA.Driver.Interface;
using TORVATRA.Driver.Properties;
using TORVATRA.Logger;

namespace TORVATRA.Driver.ModelFile.Courier
{
    [Serializable]
    [DebuggerDisplay("File Type = {FileType}")]
    public class CourierRDF : AbstractCourierModelFile
    {
        public CourierRDF()
        {
            Selected = false;
        }

        /// <summary>
        /// No ReadDetails call here, so creating this object never opens the file.
        /// </summary>
        public CourierRDF(string fileSource, long size)
        {
            Selected = false;
            Size = size;
            FileSource = fileSource;
            Language = "lang_ind";
            Header = new CourierHeader();
        }

        public override void ReadDetails(String rootPath)
		{
			base.ReadDetails(rootPath);
		}

        public override string FileType
        {
            get { return "RDF"; }
        }

        public override IModelFile Clone()
        {
            CourierRDF newInstance = new CourierRDF();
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

        protected override string GetInstallFolder(AbstractCourierModelFile modelFile, string destinationPath)
        {
            // With destination D and specific folder S, an InstallPath ending in F.RDF gives
            // D/Courier/S/F.RDF.
            return Path.Combine(Path.Combine(Path.Combine(destinationPath, "Courier"), GetSpecificFolder(modelFile)), Path.GetFileName(modelFile.InstallPath));
        }
		
        public void AddModelNumbers(List<String> modelNumbersList)
        {
            // The list is created on first use, so models from several calls are added to the same
            // list.
            if (ModelNumbers == null)
            {
                ModelNumbers = new NotRepeatingList<string>();
            }
            ModelNumbers.AddRange(modelNumbersList);
        }
    }
}
