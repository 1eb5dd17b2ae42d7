/*
 * Offers static wrappers around the SclMng plugin library. They build the id-to-friendly-name map,
 * list the available transformations, and check whether a transformation string can be turned into
 * a transformation list. Each call asks SclMng.Instance for the given plugin folder.
 */
using SclMng;
using SclMng.Core;
using System.Collections.Generic;
using System.Linq;

namespace CommonsLib.SclMngWrapper.Transformations
{
    public class SclMngTransformationsHelper
    {

        public static Dictionary<string, string> GetTransformationsNamesDictionary(string pathToPlugins)
        {
            List<SclTransformationUpdatePluginId> transList = SclMng.SclMng
                .Instance(pathToPlugins, null)
                .GetTransformationPluginList();

            Dictionary<string, string> numberToFriendlyNameDict = new Dictionary<string, string>();

            if (transList != null)
            {
                // When two plugins share the same id part, the later one replaces the earlier entry.
                transList.ToList().ForEach(x => numberToFriendlyNameDict[x.FormatReference().Split(':')[0]] = x.FormatFriendlyName().Split(':')[0]);

            }

            return numberToFriendlyNameDict;
        }
        /// <summary>
        /// Returns the full friendly names, not just the part before the first ':' as in the map
        /// above. Unlike that method, it does not check transList for null.
        /// </summary>
        public static string[] GetAvailableTransformationsList(string pathToPlugins)
        {
            List<SclTransformationUpdatePluginId> transList = SclMng.SclMng
                .Instance(pathToPlugins, null)
                .GetTransformationPluginList();

            // Drops at most one plugin, the first whose reference contains "34.1"; when none
            // matches, Remove gets null and the list is left as it is.
            transList.Remove(transList.Where(
                t => t.FormatReference().Contains(
                    "34.1")).FirstOrDefault());


            return transList.Select(t => t.FormatFriendlyName()).ToArray();
        }

        /// <summary>
        /// Treats any non-null result from CreateTransformationList as valid, and a null result as
        /// invalid.
        /// </summary>
        public static bool Validate(string pathToPlugins, string transToValidate)
        {
            if (SclMng.SclMng.Instance(pathToPlugins, null).CreateTransformationList(transToValidate) == null)
            {
                return false;
            }
            return true;
        }
    }
}
