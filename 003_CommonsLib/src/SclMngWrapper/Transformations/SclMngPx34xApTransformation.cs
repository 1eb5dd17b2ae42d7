/*
 * Models one particular transformation entry, whose id is "34.1", as a parsed object. Init reads a
 * colon-separated entry of the form id, version and parameters into the base class's Version and
 * Parameters. SbusAp, PbusAp and OtherParameters then read and rewrite the Parameters dictionary
 * in place. The base class's ToString turns the edited state back into text. SclMngTransformations
 * picks this class through IsSupported, calls Init once during construction, and later serialises
 * it.
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace CommonsLib.SclMngWrapper.Transformations
{

    public class SclMngPx34xApTransformation : SclMngTransfromation
    {
        /// <summary>
        /// Both IsSupported and the inherited ToString use this id, so an entry parsed here is
        /// written back under the same id.
        /// </summary>
        private const string TRANSFORMNATION_ID = "34.1";

        private const string SBUSAP_NAME = "SbusAp";
        private const string PBUSAP_NAME = "PbusAp";

        /// <summary>
        /// The setter stores these values under their names, for example "Red"; the getter's
        /// Enum.TryParse also accepts numeric text such as "1".
        /// </summary>
        public enum SbusApEnum
        {
            NoRed = 0,
            Red = 1,
            Both = 2
        }

        /// <summary>
        /// None is a stored value and differs from PbusAp being absent, which the property reports
        /// as null.
        /// </summary>
        public enum PbusApEnum
        {
            NoRed = 0,
            Red = 1,
            None = 2
        }

        /// <summary>
        /// Stays null until Init runs; GetFriendlyName, and through it toFriendlyString, return it
        /// unchanged.
        /// </summary>
        private string friendlyName;
        /// <summary>
        /// For example "34.1:2:SbusAp=Red#X" gives version "2" and Parameters {SbusAp: "Red", X:
        /// ""}; the friendly name comes from nameDict when "34.1" is a key there, otherwise it is
        /// "34.1" itself.
        /// </summary>
        public override void Init(string transString, Dictionary<string, string> nameDict)
        {

            // The entry needs at least three colon-separated parts, otherwise indexing [1] or [2]
            // throws IndexOutOfRangeException; "34.1:2::" still works because its third part is
            // empty.
            string[] transNameValue = transString.Split(TRANSFORMATION_DOMAIN_SEPARATOR);

            friendlyName = nameDict.ContainsKey(transNameValue[0]) ? nameDict[transNameValue[0]] : transNameValue[0];

            // An empty version part leaves Version as it was, null on a fresh instance.
            if (!string.IsNullOrEmpty(transNameValue[1]))
            {
                Version = transNameValue[1];
            }
            if (!string.IsNullOrEmpty(transNameValue[2]))
            {
                string[] pararmList = transNameValue[2].Split(TRANSFORMATION_PARAMETER_SEPARATOR);
                foreach (string t in pararmList)
                {
                    if (t.Contains(TRANSFORMATION_PARAMETER_VALUE_SEPARATOR))
                    {
                        // In "k=a=b" only "a" is kept as the value; a key repeated within one
                        // entry makes Dictionary.Add throw ArgumentException.
                        string[] paramValue = t.Split(TRANSFORMATION_PARAMETER_VALUE_SEPARATOR);

                        Parameters.Add(paramValue[0], paramValue[1]);
                          
                    }
                    else
                    {
                        Parameters.Add(t,string.Empty);
                    }

                }
            }
        }

        protected override string GetTransformationId()
        {
            return TRANSFORMNATION_ID;
        }


        protected override string GetFriendlyName()
        {
            return friendlyName;
        }

        /// <summary>
        /// The entry must start with the id followed directly by ',' or ':', so "34.10:..." does
        /// not match.
        /// </summary>
        public override bool IsSupported(string transString)
        {
            return transString.StartsWith($"{TRANSFORMNATION_ID}{TRANSFORMATION_SERPARATOR}") || transString.StartsWith($"{TRANSFORMNATION_ID}{TRANSFORMATION_DOMAIN_SEPARATOR}");
        }

        /// <summary>
        /// Throws KeyNotFoundException when the entry had no SbusAp parameter; text that does not
        /// parse yields NoRed, the enum default.
        /// </summary>
        public SbusApEnum SbusAp {
            get
            {
                SbusApEnum sbusApEnum;
                Enum.TryParse(Parameters[SBUSAP_NAME], out sbusApEnum);
                return sbusApEnum;
            }
            set
            {
                Parameters[SBUSAP_NAME] = value.ToString();
            }
        }

        /// <summary>
        /// Returns null only when the key is missing; setting null deletes the key, so ToString
        /// then omits it.
        /// </summary>
        public PbusApEnum? PbusAp
        {
            get {
                if (Parameters.ContainsKey(PBUSAP_NAME))
                {
                    PbusApEnum pbusApEnum;
                    Enum.TryParse(Parameters[PBUSAP_NAME], out pbusApEnum);
                    return pbusApEnum;    
                }
                return null;   
            }
            set {
                if (value != null)
                {
                    Parameters[PBUSAP_NAME] = value.ToString();
                }
                else
                {
                    Parameters.Remove(PBUSAP_NAME);
                }       

            }
        }

        /// <summary>
        /// Serialises every parameter except SbusAp and PbusAp, sorted by key; {SbusAp: "Red", b:
        /// "2", a: ""} gives "a#b=2" after the trailing '#' is trimmed.
        /// </summary>
        public string OtherParameters
        {
            get
            {
                string result = string.Empty;
                foreach (KeyValuePair<string, string> pair in Parameters.OrderBy(x => x.Key))
                {
                    if (!pair.Key.Equals(SBUSAP_NAME) && !pair.Key.Equals(PBUSAP_NAME))
                    {
                        if (string.IsNullOrEmpty(pair.Value))
                        {
                            result += $"{pair.Key}{TRANSFORMATION_PARAMETER_SEPARATOR}";
                        }
                        else
                        {
                            result += $"{pair.Key}{TRANSFORMATION_PARAMETER_VALUE_SEPARATOR}{pair.Value}{TRANSFORMATION_PARAMETER_SEPARATOR}";
                        }
                    }
                }
                if (!string.IsNullOrEmpty(result))
                {
                    return result.Remove(result.Length - 1);
                }
                return result;
            }
            set
            {
                // The keys are copied with ToList first, because removing entries while
                // enumerating the dictionary would throw InvalidOperationException.
                Parameters.Where(x => !x.Key.Equals(SBUSAP_NAME) && !x.Key.Equals(PBUSAP_NAME))
                    .Select(x => x.Key).ToList().ForEach(x=> Parameters.Remove(x));
                if (!string.IsNullOrEmpty(value))
                {
                    string[] values = value.Split(TRANSFORMATION_PARAMETER_SEPARATOR);

                    foreach (string s in values)
                    {
                        if (!string.IsNullOrEmpty(s))
                        {
                            string[] membervalue = s.Split(TRANSFORMATION_PARAMETER_VALUE_SEPARATOR);
                            string paramValue = string.Empty;
                            // A segment with no '=' or with an empty value is stored with an empty
                            // string, and text after a second '=' is dropped.
                            if (membervalue.Length>1 && !string.IsNullOrEmpty(membervalue[1]))
                            {
                                paramValue = membervalue[1];
                            }
                            // Naming SbusAp or PbusAp in the text overwrites those entries, even
                            // though they were kept above.
                            if (Parameters.ContainsKey(membervalue[0]))
                            {
                                Parameters[membervalue[0]] = paramValue;
                            }
                            else
                            {
                                Parameters.Add(membervalue[0], paramValue);
                            }
                        }
                    }
                }

            }
        }


    }
}
