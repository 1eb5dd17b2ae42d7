/*
 * Describes one installable data-model file: its owning type, source and install paths, MD5,
 * supplier, language, version and dates. It also holds install flags and state, and the model
 * numbers it serves. It serializes to and from XML through IXmlSerializable, and Clone gives a
 * separate copy.
 */
using System;
using System.Xml;
using TORVATRA.Driver.Common.IndexOperation.Readers;
using TORVATRA.Driver.Common;
using TORVATRA.Driver.Abstract;

namespace TORVATRA.Driver.Interface
{
    public interface IModelFile : IElement, System.Xml.Serialization.IXmlSerializable
    {
        IType Parent { get; set; }

        string FileType { get; }
        string FileSource { get; set; }
        string InstallPath { get; set; }
        string MD5 { get; set; }

        string SupplierName { get; set; }
        string Language { get; }
       
        string Version { get; set; }
        DateTime LastModified { get; set; }
        void ChangeDate();

        bool Shared { get; set; }
        bool AllowInstall { get; set; }
        
        long Size { get; }

        bool IsInstall { get; set; }
        void Install();

        IModelFile Clone();

        /// <summary>
        /// The comparators match these numbers when choosing files for a device.
        /// </summary>
        NotRepeatingList<string> ModelNumbers{ get; }

        DateTime ModificationDate { get; set; }

        DataModelStateEnum DataModelState { get; set; }

        /// <summary>
        /// Holds the reason text for the CANNOT_INSTALL state of DataModelState.
        /// </summary>
        string CannotInstallMessage { get; set; }

        bool IsNonReplaceable { get; set; }

        void ReadDetails(string rootPath);
    }
}
