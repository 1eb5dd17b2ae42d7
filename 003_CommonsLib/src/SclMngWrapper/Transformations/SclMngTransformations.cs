/*
 * Splits a comma-separated transformation list into three pieces: custom entries before the first
 * recognised transformation, the recognised ones, and everything after. The recognised ones are
 * held as objects in Transformations. The id-to-friendly-name map is read once from the "plugins"
 * folder next to the executing assembly. ToString and ToFriendlyString rebuild the list in the
 * order prefix, recognised, postfix. The prefix and postfix are kept as raw text and can be
 * converted to and from friendly names. Validate hands the rebuilt string to the plugin library.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;

namespace CommonsLib.SclMngWrapper.Transformations
{
    public class SclMngTransformations
    {
        /// <summary>
        /// Maps each plugin id to its friendly name; the friendly-name getters and setters both
        /// depend on it being filled by the constructor.
        /// </summary>
        private Dictionary<string , string> transformationNames;
        /// <summary>
        /// Holds a single instance, so the Single call in the constructor cannot find two matches,
        /// and ToString always has at least one entry to emit.
        /// </summary>
        public SclMngTransfromation[] Transformations { get; private set; } = new SclMngTransfromation[]
                {
                        new SclMngPx34xApTransformation()
                };


        /// <summary>
        /// Raw, comma-joined entries found after the first recognised transformation; the value is
        /// null when there are none.
        /// </summary>
        private string CustomPostfixTransformations
        {
            get; set;
        }

        private string CustomPrefixTransformations
        {
            get; set;
        }

        /// <summary>
        /// Tracing "A:1:,34.1:2:SbusAp=Red,B:3:" gives prefix "A:1:", Init on the 34.1 instance,
        /// and postfix "B:3:". An unrecognised entry between two recognised ones also lands in the
        /// postfix.
        /// </summary>
        public SclMngTransformations(string transformationList)
        {
            string[] transSplitString = transformationList.Split(',');

            // Uses Path.DirectorySeparatorChar, so the folder is resolved per platform relative to
            // this assembly.
            string path = Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location) + Path.DirectorySeparatorChar + "plugins";

            transformationNames= SclMngTransformationsHelper.GetTransformationsNamesDictionary(path);

            // Flips on the first recognised entry and never back, which decides prefix versus
            // postfix for each later entry.
            bool isBeforeActiveTransformation = true;
            foreach (string transString in transSplitString)
            {
                if (Transformations.Any(x => x.IsSupported(transString)))
                {
                    Transformations.Single(x => x.IsSupported(transString)).Init(transString, transformationNames);
                    isBeforeActiveTransformation = false;
                }
                else
                {
                    if (isBeforeActiveTransformation)
                    {
                        // A comma is added only between entries, so the stored text has no leading
                        // separator.
                        CustomPrefixTransformations += $"{(string.IsNullOrEmpty(CustomPrefixTransformations) ? string.Empty : SclMngTransfromation.TRANSFORMATION_SERPARATOR.ToString())}{transString}";
                    }
                    else
                    {
                        CustomPostfixTransformations += $"{(string.IsNullOrEmpty(CustomPostfixTransformations) ? string.Empty : SclMngTransfromation.TRANSFORMATION_SERPARATOR.ToString())}{transString}";
                    }

                }


            }

        }

        /// <summary>
        /// With prefix "A:1:", the 34.1 entry and no postfix, this builds
        /// "A:1:,34.1:2:SbusAp=Red,", and the last comma is then removed.
        /// </summary>
        public override string ToString()
        {

            String customPrefixTrans = GetCustomPrefixTransformations();
            string transformationString = string.Empty;
            if (!string.IsNullOrEmpty(customPrefixTrans))
            {
                transformationString = $"{customPrefixTrans}{SclMngTransfromation.TRANSFORMATION_SERPARATOR}";
            }

            foreach (var trans in Transformations)
            {
                transformationString += $"{trans.ToString()}{SclMngTransfromation.TRANSFORMATION_SERPARATOR}";
            }

            // The trailing comma stays only when a postfix is appended, where it acts as the
            // separator.
            if (String.IsNullOrEmpty(GetCustomPostfixTransformations()))
            {
                return transformationString.Remove(transformationString.Length - 1);
            }
            else
            {
                return transformationString + GetCustomPostfixTransformations();
            }

        }

        /// <summary>
        /// Has the same layout as ToString, but uses friendly names for the prefix, the recognised
        /// transformations and the postfix.
        /// </summary>
        public virtual string ToFriendlyString()
        {
            String customPrefixTrans = GetFriendlyCustomPrefixTransformations();
            string transformationString = string.Empty;
            if (!string.IsNullOrEmpty(customPrefixTrans))
            {
                transformationString = $"{customPrefixTrans}{SclMngTransfromation.TRANSFORMATION_SERPARATOR}";
            }

            foreach (var trans in Transformations)
            {
                transformationString += $"{trans.toFriendlyString()}{SclMngTransfromation.TRANSFORMATION_SERPARATOR}";
            }

            if (string.IsNullOrEmpty(GetFriendlyCustomPostfixTransformations()))
            {
                return transformationString.Remove(transformationString.Length - 1);
            }
            else
            {
                return transformationString + GetFriendlyCustomPostfixTransformations();
            }

        }

        public virtual string GetCustomPostfixTransformations()
        {
            return CustomPostfixTransformations;
        }

        public virtual string GetCustomPrefixTransformations()
        {
            return CustomPrefixTransformations;
        }

        /// <summary>
        /// With the map {"7.2": "Foo"}, the postfix "7.2:1:" becomes "Foo:1:". Ids with no map
        /// entry are kept as they are, and empty segments are skipped.
        /// </summary>
        public virtual string GetFriendlyCustomPostfixTransformations()
        {
            if (string.IsNullOrEmpty(CustomPostfixTransformations))
            {
                return string.Empty;
            }
            string[] trans = CustomPostfixTransformations.Split(SclMngTransfromation.TRANSFORMATION_SERPARATOR);
            string result = string.Empty;
            foreach (string tran in trans)
            {
                if (!string.IsNullOrEmpty(tran))
                {
                    string[] parts = tran.Split(SclMngTransfromation.TRANSFORMATION_DOMAIN_SEPARATOR);
                    if (transformationNames.ContainsKey(parts[0]))
                    {
                        parts[0] = transformationNames[parts[0]];
                    }

                    result += string.Join(":", parts);
                    result += ",";
                }
            }
            // Each segment adds a trailing comma, and it is removed unless the stored text itself
            // ended with a comma.
            if (!CustomPostfixTransformations.EndsWith(SclMngTransfromation.TRANSFORMATION_SERPARATOR.ToString()))
            {
                result = result.Remove(result.Length - 1);
            }
            return result;
        }

        public virtual string GetFriendlyCustomPrefixTransformations()
        {
            if (string.IsNullOrEmpty(CustomPrefixTransformations))
            {
                return string.Empty;
            }
            string[] trans = CustomPrefixTransformations.Split(SclMngTransfromation.TRANSFORMATION_SERPARATOR);
            string result = string.Empty;
            foreach (string tran in trans)
            {
                if (!string.IsNullOrEmpty(tran))
                {
                    string[] parts = tran.Split(SclMngTransfromation.TRANSFORMATION_DOMAIN_SEPARATOR);
                    if (transformationNames.ContainsKey(parts[0]))
                    {
                        parts[0] = transformationNames[parts[0]];
                    }

                    result += string.Join(":", parts);
                    result += ",";
                }
            }
            if (!CustomPrefixTransformations.EndsWith(SclMngTransfromation.TRANSFORMATION_SERPARATOR.ToString()))
            {
                result = result.Remove(result.Length - 1);
            }
            return result;
            
        }



        /// <summary>
        /// Reverses the friendly conversion; "Foo:1:" becomes "7.2:1:" when exactly one id maps to
        /// "Foo". Unknown names pass through unchanged, and empty input clears the postfix.
        /// </summary>
        public virtual void SetCustomPostfixTransformationFromFriendlyNames(string transformation)
        {
            if (string.IsNullOrEmpty(transformation))
            {
                CustomPostfixTransformations = string.Empty;
                return;
            }
            string[] trans = transformation.Split(SclMngTransfromation.TRANSFORMATION_SERPARATOR);
            string result = string.Empty;
            foreach (string tran in trans)
            {
                if(!string.IsNullOrEmpty(tran))
                {
                    string[] transNameVersion = tran.Split(SclMngTransfromation.TRANSFORMATION_DOMAIN_SEPARATOR);
                    if (transformationNames.ContainsValue(transNameVersion[0]))
                    {
                        // If several ids share the same friendly name, Single throws
                        // InvalidOperationException.
                        var newName = transformationNames.Where(x => x.Value.Equals(transNameVersion[0]));
                        if (newName.Any())
                        {
                            transNameVersion[0] = newName.Single().Key;
                        }
                        
                    }

                    result += string.Join(":", transNameVersion);
                    result += ",";
                }
            }

            // Every kept segment appends a comma, so this trims one whenever the result is
            // non-empty; input with only empty segments such as "," leaves an empty string.
            if (result.EndsWith(SclMngTransfromation.TRANSFORMATION_SERPARATOR.ToString()))
            {
                result = result.Remove(result.Length-1);
            }
            CustomPostfixTransformations = result;
        }

        /// <summary>
        /// Works the same way as the postfix setter, but writes to CustomPrefixTransformations.
        /// </summary>
        public virtual void SetCustomPrefixTransformationFromFriendlyNames(string transformation)
        {
            if (string.IsNullOrEmpty(transformation))
            {
                CustomPrefixTransformations = string.Empty;
                return;
            }
            string[] trans = transformation.Split(SclMngTransfromation.TRANSFORMATION_SERPARATOR);
            string result = string.Empty;
            foreach (string tran in trans)
            {
                if (!string.IsNullOrEmpty(tran))
                {
                    string[] transNameVersion = tran.Split(SclMngTransfromation.TRANSFORMATION_DOMAIN_SEPARATOR);
                    if (transformationNames.ContainsValue(transNameVersion[0]))
                    {
                        var newName = transformationNames.Where(x => x.Value.Equals(transNameVersion[0]));
                        if (newName.Any())
                        {
                            transNameVersion[0] = newName.Single().Key;
                        }

                    }

                    result += string.Join(":", transNameVersion);
                    result += ",";
                }
            }

            if (result.EndsWith(SclMngTransfromation.TRANSFORMATION_SERPARATOR.ToString()))
            {
                result = result.Remove(result.Length - 1);
            }
            CustomPrefixTransformations = result;
        }



        /// <summary>
        /// Validates the full ToString output, including the prefix and postfix, against the
        /// plugins folder; that path is built with a literal backslash.
        /// </summary>
        public virtual bool Validate()
        {
            return SclMngTransformationsHelper.Validate(Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location) + @"\plugins", ToString());
        }
    }
}
