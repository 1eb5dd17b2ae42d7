using System;
using System.Text.RegularExpressions;
using Lorvenia.SettingConverter.Consts;
using Lorvenia.SettingConverter.Interface;
using Lorvenia.SettingConverter.Tools;

namespace Lorvenia.SettingConverter
{
    /// <summary>
    ///     This class represents a device with a family, a type, a model, a firmware version and an application.
    /// </summary>
    public class Device : IDevice
    {
        #region Public Constructors

        /// <summary>
        ///     Creates a new instance.
        /// </summary>
        /// <param name="family">
        ///     The device family. Must not be null.
        /// </param>
        /// <param name="model">
        ///     The model. Must not be null or empty.
        ///     If set to '*', the device is compatible with any other device.
        /// </param>
        /// <param name="type">
        ///     The device type.
        /// </param>
        /// <param name="firmwareVersion">
        ///     The firmware version.
        /// </param>
        /// <param name="application">
        ///     The application.
        /// </param>
        public Device(string family, string type, string model, string firmwareVersion, string application)
        {
            Family = family;
            Type = type;
            Model = model;
            FirmwareVersion = firmwareVersion;
            Application = application;
            if (firmwareVersion != null)
            {
                for (var i = 0; i < firmwareVersion.Length; i++)
                {
                    if (!char.IsLetterOrDigit(firmwareVersion[i]))
                    {
                        // Adds the prefix that ends just before each separator, so "1.20.3" yields
                        // "1" and then "1.20".
                        firmwareVersions.Add(firmwareVersion.Substring(0, i));
                    }
                }
                // The full version is added last and the list is reversed, so it runs longest
                // first: "1.20.3", "1.20", "1". A null version leaves the list empty.
                firmwareVersions.Add(firmwareVersion);
                firmwareVersions.Reverse();
            }
        }

        /// <summary>
        ///     Creates a copy of device <paramref name="device" />.
        /// </summary>
        public Device(Interface.IDevice device)
            : this(device.Family, device.Type, device.Model, device.FirmwareVersion, device.Application)
        {
        }

        /// <summary>
        ///     Creates a new instance of model <paramref name="model" /> and no other property set.
        /// </summary>
        public Device(string model)
            : this(model, null)
        {
        }

        /// <summary>
        ///     Creates a new instance of model <paramref name="model" /> and firmware version <paramref name="firmwareVersion" />.
        /// </summary>
        public Device(string model, string firmwareVersion)
            : this(model, model, model, firmwareVersion, null)
        {
        }

        #endregion

        #region Public Properties

        /// <summary>
        ///     Gets the device's application.
        /// </summary>
        public string Application { get; }

        /// <summary>
        ///     Gets the device family.
        /// </summary>
        public string Family { get; }

        /// <summary>
        ///     Gets the device's firmware version.
        /// </summary>
        public string FirmwareVersion { get; }

        /// <summary>
        ///     Gets the model.
        /// </summary>
        public string Model { get; }

        /// <summary>
        ///     Gets the device type.
        /// </summary>
        public string Type { get; }


        private readonly System.Collections.Generic.List<string> firmwareVersions = new System.Collections.Generic.List<string>();

        /// <summary>
        ///     Returns <see cref="FirmwareVersion"/> and each of its prefixes that ends before
        ///     a character that is neither a letter nor a digit, longest first.
        /// </summary>
        public System.Collections.Generic.IEnumerable<string> FirmwareVersions => firmwareVersions;
        #endregion

        #region Public Methods

        /// <summary>
        ///     Check if the device is compatible with device <paramref name="other" />.
        /// </summary>
        public bool IsCompatible(Interface.IDevice other)
        {
            if (other == null) return false;
            // A wildcard model on the other device accepts it whatever its firmware version.
            if (other.Model == "*") return true;
            var modelPattern = StringHelper.GetRegexPattern(Model);
            // The other device must name a model; an empty or null model never matches.
            var modelIsMatch = !string.IsNullOrEmpty(other.Model) && Regex.IsMatch(other.Model, modelPattern, RegexOptions.IgnoreCase);
            var firmwareVersionPattern = StringHelper.GetRegexPattern(FirmwareVersion);
            // An other device with no firmware version matches any firmware pattern of this
            // device.
            var firmwareVersionIsMatch = string.IsNullOrEmpty(other.FirmwareVersion) || Regex.IsMatch(other.FirmwareVersion, firmwareVersionPattern, RegexOptions.IgnoreCase);
            return modelIsMatch && firmwareVersionIsMatch;
        }

        /// <summary>
        /// Indicate if a device is P5 with a firmware version >= 4.00
        /// </summary>
        public static bool IsP5Wave4(Interface.IDevice device)
        {
            var result = false;
            if (device.Family == "P5" && device.FirmwareVersion != null)
            {
                // Only the second dot-separated segment is read. For example, "x.400.2" gives 400,
                // which passes, and "x.399" gives 399, which fails.
                var t = device.FirmwareVersion.Split('.');
                // A version without a dot, or with a non-numeric second segment, is not treated as
                // this generation.
                if (t.Length > 1 && int.TryParse(t[1], out var n)) result = n >= 400;
            }
            return result;
        }
        #endregion

        #region Public Override Methods

        /// <summary>
        ///     Gets the model and the firmware version as text.
        /// </summary>
        public override string ToString()
        {
            // A null version prints only the model, as "M". An empty version still takes the
            // second format and prints "M ()".
            return string.Format(Globals.InternalFormatProvider, FirmwareVersion == null ? "{0}" : "{0} ({1})", Model, FirmwareVersion);
        }
        #endregion
    }
}
