/*
 * Rewrites a type name using per-protocol rules loaded once from map.xml in the executable's
 * folder. ConvertName picks the rule list for the protocol and hands it to Convert. Convert walks
 * the rules in file order and applies at most one regex-gated removal, one regex-gated insertion
 * and one exact-match rename. Whenever the map, the list or the result is missing or empty, the
 * original name is returned.
 */
using System;
using System.Collections.Generic;
using System.IO;
using Melrovex.Globalization;
using TORVATRA.Logger;


namespace TORVATRA.TreeMap
{
    using System.Text.RegularExpressions;

    internal static class TreeConverter
    {
        private const string MAP_FILE = "map.xml";

        private static MapReader mMapReader;
        private static object mLockObject = new object();

        /// <summary>
        /// Double-checked lazy load shared by all callers; if construction throws, the field stays
        /// null and the next access tries again.
        /// </summary>
        private static MapReader Map
        {
            get
            {
                if (mMapReader == null)
                {
                    lock (mLockObject)
                    {
                        if (mMapReader == null)
                        {
                            try
                            {
                            mMapReader = new MapReader(Path.Combine(
                                                       Path.GetDirectoryName(
                                                       System.Windows.Forms.Application.ExecutablePath), MAP_FILE));
                            }
                            catch
                            {
                                mMapReader = null;
                            }
                        }
                    }
                }

                return mMapReader;
            }
        }

        /// <summary>
        /// An unknown protocol, a map that failed to load, or a list set to null by a read error
        /// all fall back to typeName.
        /// </summary>
        public static string ConvertName (string typeName, string typeProtocol)
        {
            if (Map == null)
            {
                return typeName;
            }

            var list = GetNodes(typeProtocol);

            if (list == null || list.Count == 0)
            {
                return typeName;
            }

            var converted = Convert(list, typeName);

            return string.IsNullOrEmpty(converted) ? typeName : converted;
        }

        /// <summary>
        /// Each of remove, add and rename can succeed at most once; its flag is then cleared and
        /// later rules skip it. Remove and Add both work on the original typeName, so a later
        /// successful step replaces an earlier result instead of building on it. Rules with an
        /// empty Name are ignored.
        /// </summary>
        private static string Convert (List<Node> list, string typeName)
        {
            var addEnabled = true;
            var removeEnabled = true;
            var renameEnabled = true;

            string convertedName = string.Empty;

            foreach (var node in list)
            {
                if (!node.NameIsEmpty)
                {
                    if (removeEnabled && !node.RemoveIsEmpty)
                    {
                      var removed = Remove(node, typeName);

                      if (string.IsNullOrEmpty(removed))
                      {
                          if (string.IsNullOrEmpty(convertedName))
                          {
                              convertedName = typeName;
                          }
                      }
                      else
                      {
                          convertedName = removed;
                          removeEnabled = false;
                      }
                    }

                    if (addEnabled && !node.AddIsEmpty)
                    {
                      var added = Add(node, typeName);

                      if (string.IsNullOrEmpty(added))
                      {
                          if (string.IsNullOrEmpty(convertedName))
                          {
                              convertedName = typeName;
                          }
                      }
                      else
                      {
                          convertedName = added;
                          addEnabled = false;
                      }
                    }

                    // Rename needs an exact, case-sensitive match with Name, unlike the regex used
                    // by Remove and Add; a rule that only renames ends the walk at once.
                    if (renameEnabled && !node.NewNameIsEmpty && node.Name.Equals(typeName))
                    {
                      convertedName = node.NewName;
                      renameEnabled = false;

                      if (node.RemoveIsEmpty && node.AddIsEmpty)
                      {
                        break;
                      }
                    }
                }
            }

            // No step succeeded, so the name is kept unchanged; this also covers a list whose
            // rules all had empty names.
            if (addEnabled && removeEnabled && renameEnabled)
            {
               convertedName = typeName;
            }

            return convertedName;
        }

        /// <summary>
        /// Once typeName matches the Name pattern case-insensitively, every literal, case-sensitive
        /// occurrence of node.Remove is deleted. For example, Name "^P14", Remove "-" and typeName
        /// "P14-A" give "P14A". No match, or an invalid pattern (which is logged), yields an empty
        /// string.
        /// </summary>
        private static string Remove(Node node, string typeName)
        {
            string converted;

            try
            {
                var re = new Regex(node.Name, RegexOptions.IgnoreCase | RegexOptions.Compiled);

                if (re.IsMatch(typeName))
                {
                    converted = typeName.Replace(node.Remove, string.Empty);
                }
                else
                {
                    converted = string.Empty;
                }
            }
            catch
            {
                TORVATRALog.Error(string.Format("{0}: {1} {2}.", LanguageResources.GetString("RegularExpression"), node.Name, LanguageResources.GetString("IsWrong")));
                converted = string.Empty;
            }

            return converted;
        }

        /// <summary>
        /// Add holds text and position as "text|index"; for typeName "ABCDE" and Add "X|3" the
        /// result is "ABCXDE". Anything other than exactly two non-empty parts with an integer
        /// index yields an empty string.
        /// </summary>
        static private string Add(Node node, string typeName)
        {
            string converted;

            try
            {
                var re = new Regex(node.Name, RegexOptions.IgnoreCase | RegexOptions.Compiled);

                if (re.IsMatch(typeName))
                {
                    var split = node.Add.Split(new[] { "|" }, StringSplitOptions.RemoveEmptyEntries);

                    int index;

                    if (split.Length == 2 && int.TryParse(split[1], out index))
                    {
                        converted = typeName.Insert(index, split[0]);
                    }
                    else
                    {
                        converted = string.Empty;
                    }
                }
                else
                {
                    converted = string.Empty;
                }
            }
            catch
            {
                // Every exception lands here and is logged with the same invalid-expression
                // message, including an index outside typeName thrown by Insert.
                TORVATRALog.Error(string.Format("{0}: {1} {2}.", LanguageResources.GetString("RegularExpression"), node.Name, LanguageResources.GetString("IsWrong")));
                converted = string.Empty;
            }

            return converted;
        }

        /// <summary>
        /// Protocol names are compared exactly and case-sensitively against the section names
        /// MapReader reads; anything else returns null.
        /// </summary>
        private static List<Node> GetNodes(string protocol)
        {
            if (protocol.Equals("Modbus"))
            {
                return Map.ModbusMap;
            }

            if (protocol.Equals("Courier"))
            {
                return Map.CourierMap;
            }

            if (protocol.Equals("IEC870-5-103"))
            {
                return Map.IECMap;
            }

            return null;
        }
    }
}
