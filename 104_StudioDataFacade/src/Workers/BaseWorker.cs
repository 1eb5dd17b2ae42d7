using System.Windows.Forms;
using Studio.Data.Facade.Verification;
using Studio.Data.Library;
using Studio.Data.Model;
using Studio.Data.Security;
using Studio.Infrastructure;

namespace Studio.Data.Facade.Workers
{
    /// <summary>
    /// Zero is None, so an unset mode field defaults to no work mode rather than to a real
    /// operation.
    /// </summary>
    public enum DRWorkModeEnum
    {
        /// <summary>Nu a fost specificat modul deținere, NONE</summary>
        None = 0,

        /// <summary>Mod în gol, lista fișierelor</summary>
        LoadList = 1,

        /// <summary>Salvează modificările în arhiva curenta</summary>
        Save = 2,

        /// <summary>Mod extragere selectată</summary>
        Extract = 3,

        /// <summary>Extrage toate fișierele din arhiva curenta</summary>
        ExtractAll = 4,

        // Names the disturbance records dialog uses: loading the list, extracting a record,
        // saving (downloading) it without extraction
        DisturbancesListExtract = LoadList,
        UploadDisturbances = LoadList,
        DisturbanceExtract = Extract,
        ExtractDisturbances = Extract,
        DisturbanceSave = Save,
        DownloadEventFile = Save,
        // The explorer's extraction of all records of a folder, without the records dialog
        Silent = ExtractAll
    }

    /// <summary>
    /// The setters supply the context (protocol, folder type, device type and model) used when
    /// looking up language text.
    /// </summary>
    public interface ILanguageProvider : IStringProvider
    {
        int Protocol { set; }
        int FolderType { set; }
        string deviceType { set; }
        string deviceModel { set; }
    }
}
