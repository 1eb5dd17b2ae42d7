using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Text.RegularExpressions;
using Studio.Iec61850Bridge.Interface;

using SCLLib;

namespace Studio.Iec61850Bridge
{
    /// <summary>
    /// Implementaion of interface ISclIed.
    /// </summary>
    public class ASclIed : ISclIed
    {
        /// <summary>
        /// Set once in the constructor; true exactly when at least one model number matched one of
        /// the three patterns.
        /// </summary>
        private bool isMelrovexIed;

        private cIEDIdentification ied;
        private string name;
        private string description;
        private string type;
        private string manufacturer;
        private List<string> supportedModelNumbers;
        private List<string> invalidModelNumbers;
        private string configVersion;
        private string subNetwork;
        private string modelNumber;
        private bool isModelNumberFixed;
        private SclIedState state;

        /// <summary>
        /// Empty constructor of ASclIed class.
        /// </summary>
        /// <param name="sclIed">SCL IED identification.</param>
        public ASclIed(cIEDIdentification sclIed)
        {
            // Works on a copy of the identification, so the IED data held here is independent of
            // the array produced by the SCL library.
            ied = (cIEDIdentification)sclIed.Clone();

            name = ied.IEDName;
            description = ied.IEDDescription;
            type = ied.IEDType;
            supportedModelNumbers = new List<string>();
            invalidModelNumbers = new List<string>();

            // Each raw model number is tried against three patterns in turn; the first whose match
            // yields the expected group count wins, and a number matching none goes to the invalid
            // list.
            for (int i = 0; i < ied.ModelNumbers.Length; i++)
            {
                Regex regexp = new Regex(Patterns.Px30ModelWithIssue);
                Match match = regexp.Match(ied.ModelNumbers[i]);

                // Four groups means the whole match plus three captures; only the first two are
                // joined, so the result has the form "first-second".
                if (match.Groups.Count == 4)
                {
                    string model = string.Format("{0}-{1}", match.Groups[1].Value, match.Groups[2].Value);
                    // Different raw numbers can reduce to the same model, so duplicates are
                    // skipped and the list keeps first-seen order.
                    if (!supportedModelNumbers.Contains(model))
                    {
                        supportedModelNumbers.Add(model);
                    }
                }
                else
                {
                    regexp = new Regex(Patterns.Px40ModelWithIssue);
                    match = regexp.Match(ied.ModelNumbers[i]);

                    // Three groups means the whole match plus two captures; only the first capture
                    // is kept as the model.
                    if (match.Groups.Count == 3)
                    {
                        string model = string.Format("{0}", match.Groups[1].Value);
                        if (!supportedModelNumbers.Contains(model))
                        {
                            supportedModelNumbers.Add(model);
                        }
                    }
                    else
                    {
                        regexp = new Regex(Patterns.Px40ModelWithIssueBranded);
                        match = regexp.Match(ied.ModelNumbers[i]);

                        if (match.Groups.Count == 3)
                        {
                            string model = string.Format("{0}", match.Groups[1].Value);
                            if (!supportedModelNumbers.Contains(model))
                            {
                                supportedModelNumbers.Add(model);
                            }
                        }
                        else
                        {
                            // The unmatched raw string is kept unchanged, so it can be reported as
                            // it appeared in the file.
                            invalidModelNumbers.Add(ied.ModelNumbers[i]);
                        }
                    }
                }
            }

            configVersion = ied.ConfigRev;
            subNetwork = ied.SubNetworkName;

            // determine the model number and whether it is fixed or not
            isMelrovexIed = supportedModelNumbers.Count > 0;
            if (isMelrovexIed)
            {
                // Any supported model makes the fixed label win, whatever manufacturer the file
                // declares.
                manufacturer = ManufacturerMelrovexLabel;
            }
            else
            {
                // Non-matching IEDs keep the declared manufacturer, or fall back to the generic
                // label when it is null or empty.
                if (string.IsNullOrEmpty(ied.IEDManufacturer))
                {
                    manufacturer = ManufacturerNotMelrovexLabel;
                }
                else
                {
                    manufacturer = ied.IEDManufacturer;
                }
            }

            isModelNumberFixed = false;
            // A model is fixed only when exactly one supported model exists; zero or several leave
            // the user to choose one.
            if (supportedModelNumbers.Count == 1)
            {
                modelNumber = supportedModelNumbers[0];
                isModelNumberFixed = true;

                // if model number is fixed but contains wildcards then it is considered not fixed
                if (isModelNumberFixed && supportedModelNumbers[0].Contains("?"))
                {
                    isModelNumberFixed = false;
                }

                if (isModelNumberFixed && supportedModelNumbers[0].Contains("*"))
                {
                    isModelNumberFixed = false;
                }
            }

            // This also covers the zero and several cases, where modelNumber was never assigned
            // and would otherwise stay null.
            if (!isModelNumberFixed)
            {
                modelNumber = string.Empty;
            }

            // if Melrovex IED is not going to be configured the model number should be the same as type
            if (!isMelrovexIed)
            {
                // Overrides whatever was set above; for these IEDs supportedModelNumbers is empty,
                // so the fixed flag is always false.
                modelNumber = type;
            }
        }

        /// <summary>
        /// Determine if model number is valid for IED or not.
        /// </summary>
        /// <param name="modelNumber">Model number to check validity for.</param>
        /// <returns>True is model number is valid for IED, otherwise false.</returns>
        public bool IsModelNumberValid(string modelNumber)
        {
            // With no supported models there is nothing to check against, so any model number is
            // accepted, including an empty one.
            if (supportedModelNumbers.Count == 0)
            {
                return true;
            }

            foreach (string item in SupportedModelNumbers)
            {
                // Each supported model, wildcards included, is turned into a regular expression; a
                // match against any of them makes the number valid.
                string replacedItem = Patterns.ReplaceWildcardsInPx40ModelNumber(item);

                Regex regexp = new Regex(replacedItem);
                if (regexp.IsMatch(modelNumber))
                {
                    return true;
                }
            }

            return false;
        }

        /// <summary>
        /// Get SCL IED.
        /// </summary>
        public cIEDIdentification Ied
        {
            get { return ied; }
        }

        /// <summary>
        /// IED is Melrovex IED.
        /// </summary>
        public bool IsMelrovexIed
        {
            get { return isMelrovexIed; }
        }

        /// <summary>
        /// IED name.
        /// </summary>
        public string Name
        {
            get { return name; }
        }

        /// <summary>
        /// IDE description.
        /// </summary>
        public string Description
        {
            get { return description; }
        }

        /// <summary>
        /// IED type.
        /// </summary>
        public string Type
        {
            get { return type; }
        }

        /// <summary>
        /// IED manufacturer.
        /// </summary>
        public string Manufacturer
        {
            get { return manufacturer; }
        }

        /// <summary>
        /// Manufacturer label of Melrovex IEDs.
        /// </summary>
        static private string ManufacturerMelrovexLabel = "Northwind Relays";
        /// <summary>
        /// Manufacturer label of other IEDs without a manufacturer.
        /// </summary>
        static private string ManufacturerNotMelrovexLabel = "Third Party";

        /// <summary>
        /// IEDs supported model numbers.
        /// </summary>
        public ReadOnlyCollection<string> SupportedModelNumbers
        {
            get { return supportedModelNumbers.AsReadOnly(); }
        }

        /// <summary>
        /// IEDs invalid model numbers.
        /// </summary>
        public ReadOnlyCollection<string> InvalidModelNumbers
        {
            get { return invalidModelNumbers.AsReadOnly(); }
        }

        /// <summary>
        /// IEDs configuration version.
        /// </summary>
        public string ConfigVersion
        {
            get { return configVersion; }
        }

        /// <summary>
        /// IEDs sub network.
        /// </summary>
        public string SubNetwork
        {
            get { return subNetwork; }
        }

        /// <summary>
        /// IEDs model number.
        /// </summary>
        public string ModelNumber
        {
            get { return modelNumber; }
            // Writable so a caller can set the model when it is not fixed; the setter does not
            // check the value with IsModelNumberValid.
            set { modelNumber = value; }
        }

        /// <summary>
        /// IEDs model number fixed in description.
        /// </summary>
        public bool IsModelNumberFixed
        {
            get { return isModelNumberFixed; }
        }

        /// <summary>
        /// Depends on the third character of ModelNumber: '3' or '4' gives the first four
        /// characters, anything else or fewer than four characters gives empty. ModelNumber must
        /// not be null.
        /// </summary>
        public string DeviceType
        {
            get
            {
                if (ModelNumber.Length < 4)
                {
                    return string.Empty;
                }

                switch (ModelNumber[2])
                {
                    case '3': return ModelNumber.Substring(0, 4);
                    case '4': return ModelNumber.Substring(0, 4);
                    default: return string.Empty;
                }
            }
        }

        /// <summary>
        /// For a '3' model everything after the fifth character is returned (the fifth is skipped),
        /// for a '4' model the whole string; five characters or fewer give empty.
        /// </summary>
        public string DeviceModelNumber
        {
            get
            {
                if (ModelNumber.Length <= 5)
                {
                    return string.Empty;
                }

                switch (ModelNumber[2])
                {
                    case '3': return ModelNumber.Substring(5);
                    case '4': return ModelNumber;
                    default: return string.Empty;
                }
            }
        }

        /// <summary>
        /// Sccl file validation state.
        /// </summary>
        public SclIedState State
        {
            get { return state; }
            set { state = value; }
        }
    }
}
