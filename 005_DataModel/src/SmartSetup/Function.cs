using System.Collections.Generic;
using System.Xml.Serialization;

namespace DataModel.SmartSetup
{
    /// <summary>
    /// One function of a smart-setup library: the products it is for and the values it sets.
    /// </summary>
    public class Function
    {
        [XmlAttribute("name")]
        public string Name;

        [XmlElement("Product")]
        public List<Product> Products = new List<Product>();

        [XmlElement("Values")]
        public List<ValuesSet> ValuesSets = new List<ValuesSet>();
    }
}
