/*
 * Models an XML smart-setup library: a root element holding functions, translations, device images
 * and a library version, plus helpers that filter the functions for one device configuration. The
 * instance overload passes its own Functions list to the static overload. The static overload
 * keeps each function that has at least one product whose Device equals the family and whose own
 * IsValid check accepts the device name, order codes and firmware versions.
 */
using System.Collections.Generic;
using System.Linq;
using System.Xml.Serialization;

namespace DataModel.SmartSetup
{
    /// <summary>
    /// Наиболее общий класс, который имеет ТОЛЬКО публичные и, возможно, подертые свойства. 
    /// Внутреннего состояния быть не должно, чтобы можно было без проблем параллелить. 
    /// Важен порядок, чтобы не плодить сущности, а унифицировать и прокидывать одни и те же.
    /// Главный класс со всеми подклассами.
    /// </summary>
    [XmlRoot("STDLibrary")]
    public class RootFileSmartSetupDataModel
    {
        #region Fields

        /// <summary>
        /// This is a single shared instance, so every caller that receives it sees the same object.
        /// IsValid is false only here, because its setter is private and the XML serializer ignores
        /// it.
        /// </summary>
        public static readonly RootFileSmartSetupDataModel InvalidDataModel = new RootFileSmartSetupDataModel
        {
            IsValid = false
        };

        #endregion

        #region Constructors

        public RootFileSmartSetupDataModel() { }

        #endregion

        #region Properties

        [XmlElement("Function")]
        public List<Function> Functions = new List<Function>();

        [XmlElement("FileCultures")]
        public FunctionsTranslationsCollection TranslationsCollection = new FunctionsTranslationsCollection();

        [XmlElement("Images")]
        public DeviceImagesCollection ImagesCollection = new DeviceImagesCollection();

        public bool HasFunctions => Functions.Count > 0;
        public bool HasImages => ImagesCollection.Images.Count > 0;
        public bool HasTranslations => TranslationsCollection != null && TranslationsCollection.HasTranslations;

        [XmlAttribute("LibraryVersion")]
        public string LibraryVersion;
        [XmlIgnore]
        public bool IsValid { get; private set; } = true;

        #endregion

        #region Methods

        public List<Function> GetFunctionsForConfiguration(string deviceFamily, string deviceName, IEnumerable<string> orderCodes, IEnumerable<string> firmwareVersions)
        {
            return GetFunctionsForConfiguration(Functions, deviceFamily, deviceName, orderCodes, firmwareVersions);
        }

        public static List<Function> GetFunctionsForConfiguration(List<Function> functions, 
            string deviceFamily, string deviceName, IEnumerable<string> orderCodes, IEnumerable<string> firmwareVersions)
        {
            // The family comparison is ordinal and case-sensitive. The result is a new list that
            // keeps input order, so changing it leaves the source list untouched.
            return functions.Where(func => func.Products.Exists(product => 
                   product.Device == deviceFamily && product.IsValid(deviceName, orderCodes, firmwareVersions))).ToList();
        }

        #endregion
    }
}
