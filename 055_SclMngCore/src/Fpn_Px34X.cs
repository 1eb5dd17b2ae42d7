/*
 * Builds the Private XML fragment that records a logical node's original name and path, filling
 * the fixed template with the private type and the given values.
 */
namespace SclMng.Core
{
    public class Fpn_Px34X
    {
        private static string PrivateType = "JaldeMex-FennoZa-OriginalPN";

        private static string OriginalPNFormat = "\r\n        \t\t<Private type=\"{0}\" >\r\n                            <FennoZa:OriginalPN xmlns:FennoZa=\"http://www.zallanex-electric.com/FennoZa/XMLSchema\" oriName=\"{1}\" oriPath=\"{2}\"/>\r\n\t\t\t\t</Private>";

        public static string FormatFpn(string LNprefix, string LNlnClass, int LNinst, string oriPath)
        {
            // There is no separator between the parts: "Gos", "GGIO", 1 gives "GosGGIO1".
            var oriName = string.Format("{0}{1}{2}", LNprefix, LNlnClass, LNinst);
            return string.Format(OriginalPNFormat, PrivateType, oriName, oriPath);
        }


    }
}
