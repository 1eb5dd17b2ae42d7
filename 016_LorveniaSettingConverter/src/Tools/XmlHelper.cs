using System.Xml.Linq;

namespace Lorvenia.SettingConverter.Tools
{
    public static class XmlHelper
    {
        /// <summary>
        /// xml:space="preserve", for an element whose text is only white space.
        /// </summary>
        public static XAttribute SpacePreserveAttribute => new XAttribute(XNamespace.Xml + "space", "preserve");
    }
}
