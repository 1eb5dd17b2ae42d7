/*
 * Two extension helpers: one tells whether an XML element holds a marker Private section anywhere
 * beneath it, and the other turns an enum value into its DescriptionAttribute text.
 */
using System;
using System.Linq;
using System.Windows;
using System.Xml.Linq;
using System.Xml.Schema;
using System.ComponentModel;
using System.Reflection;
using FPNDataTypes;

using FPNLib;
using FPNLib.Properties;

namespace FPNLib.Extensions
{
    static class cFPNExtensionMethods
    {
        public static bool IsMapped(this XElement elem)
        {
            // Descendants searches every depth under elem, in elem's own namespace, so a Private
            // element nested inside a child also counts.
            var privateSection = elem.Descendants(elem.Name.Namespace + "Private");
            if(privateSection.Count() > 0)
            {
                return privateSection.Where(x => x.Attribute("type") != null && x.Attribute("type").Value == "JaldeMex-FennoZa-OriginalPN").Any();
            }
            return false;
        }
    }

    static class cFPNEnumExtension
    {
        public static string GetDescription(this Enum enumValue)
        {
            // get DescriptionAttribute for an enum value
            var fieldInfo = enumValue.GetType().GetMember(enumValue.ToString());
            if (fieldInfo != null && fieldInfo.Length > 0)
            {
                var attributes = fieldInfo[0].GetCustomAttributes(typeof(DescriptionAttribute), false);
                if (attributes != null && attributes.Length > 0)
                {
                    return (attributes[0] as DescriptionAttribute).Description;
                }
            }
            // Falls back to the member name when no DescriptionAttribute is found, e.g.
            // FPNNodeType.Unknown yields "Unknown" while FPNNodeType.LD yields "LDevice".
            return enumValue.ToString();
        }
    }
}
