using System.Collections.Generic;
using System.Xml.Serialization;

namespace SesuContracts
{
    /// <summary>
    /// The update server's answer to an update query, and the layout of its update data.
    /// </summary>
    [XmlRoot("Updates")]
    public class UpdateDescriptionList
    {
        [XmlElement("Update")]
        public List<UpdateDescription> Updates = new List<UpdateDescription>();
    }
}
