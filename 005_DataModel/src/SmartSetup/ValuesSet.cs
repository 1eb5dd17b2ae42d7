/*
 * Binds from XML a set of values for a target, optionally counted and limited to a model and an
 * order code. IsValid passes only when ElementValidator accepts both the model and the supplied
 * order codes, which can be given one by one or as an array.
 */
using System.Collections.Generic;
using System.Xml.Serialization;

namespace DataModel.SmartSetup
{
    /// <summary>
    /// Каждая функция обладает совокупностью значений, которые необходимо задать, 
    /// а затем записать в устройство для достижения конечного результата.
    /// </summary>
    public class ValuesSet
    {
        #region Properties

        [XmlAttribute("target")]
        public string Target;
        [XmlAttribute("count")]
        public string Count;
        [XmlAttribute("model")]
        public string Model;
        [XmlAttribute("ordercode")]
        public string OrderCode;

        [XmlElement("Val")]
        public List<SingleValue> Values = new List<SingleValue>();

        [XmlIgnore]
        public bool IsCounted => !string.IsNullOrWhiteSpace(Count);

        #endregion

        #region Methods

        public bool IsValid(string model, params string[] orderCodes)
        {
            return ElementValidator.IsValid(Model, model) && ElementValidator.IsValid(OrderCode, orderCodes);
        }

        #endregion
    }
}
