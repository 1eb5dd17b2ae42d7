using System.Collections.Generic;
using System.Linq;
using System.Xml.Serialization;

namespace DataModel.SmartSetup
{
    /// <summary>
    /// A device family a function is for, narrowed by model, order code and firmware version.
    /// </summary>
    public class Product
    {
        [XmlAttribute("device")]
        public string Device;

        [XmlElement("Validation")]
        public List<FunctionValidation> Validations = new List<FunctionValidation>();

        /// <summary>
        /// A product with no validation entries fits every device of its family.
        /// </summary>
        public bool IsValid(string deviceName, IEnumerable<string> orderCodes, IEnumerable<string> firmwareVersions)
        {
            return Validations.Count == 0 || Validations.Any(v =>
                ElementValidator.IsValid(v.Model, deviceName)
                && ElementValidator.IsValid(v.OrderCode, orderCodes)
                && ElementValidator.IsValid(v.Version, firmwareVersions));
        }
    }
}
