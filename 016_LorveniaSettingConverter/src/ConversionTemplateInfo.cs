/*
 * Holds a conversion template's header (version, date, description) and two device lists, one for
 * input setting files and one for output (P3/P5) setting files, and moves them to and from XML.
 * Load reads the header, then the input devices, then the output devices, and finally checks that
 * both lists are non-empty, recording problems in the error collection this class inherits. ToXml
 * writes the same element layout that Load reads, and both substitute the same fixed defaults for
 * an empty version, date or description. Validate checks the in-memory state and returns its
 * findings separately, while the two compatibility methods answer whether a given device matches
 * any listed device.
 */
using System.Xml.Linq;
using Lorvenia.SettingConverter.Consts;
using Lorvenia.SettingConverter.Errors;
using Lorvenia.SettingConverter.Interface;
using Lorvenia.SettingConverter.Interface.Errors;
using Lorvenia.SettingConverter.Interface.SettingFiles;
using Lorvenia.SettingConverter.Properties;
using NLog;

namespace Lorvenia.SettingConverter
{
    /// <summary>
    /// Represents ConversionTemplateInfo.
    /// </summary>
    public class ConversionTemplateInfo : ErrorCollection, IConversionTemplateInfo, IValidator
    {
        /// <summary>
        /// Gets the FilePath property.
        /// </summary>
        public string FilePath { get; private set; }

        /// <summary>
        /// Gets or sets the input device set.
        /// </summary>
        public DeviceSet InputDevices { get; set; }

        /// <summary>
        /// Gets or sets the output (P3/P5) device set.
        /// </summary>
        public DeviceSet OutputDevices { get; set; }

        /// <summary>
        /// Gets or sets the version.
        /// </summary>
        public string Version { get; set; }

        /// <summary>
        /// Gets or sets the date.
        /// </summary>
        public string Date { get; set; }

        /// <summary>
        /// Gets or sets the description.
        /// </summary>
        public string Description { get; set; }

        /// <summary>
        /// Initializes an instance of ConversionTemplateInfo.
        /// </summary>
        /// <param name="filePath">File path.</param>
        public ConversionTemplateInfo(string filePath)
        {
            // The parameterless constructor passes null here, so FilePath stays null until a path
            // is given. The default version, date and description set below are the same literals
            // that LoadInfo and ToXml fall back to.
            FilePath = filePath;
            InputDevices = new DeviceSet();
            OutputDevices = new DeviceSet();
            Version = "1.0";
            Date = "2021-11-01";
            Description = "Conversion template";
        }

        /// <summary>
        /// Initializes an empty instance of ConversionTemplateInfo.
        /// </summary>
        public ConversionTemplateInfo() : this(null) { }

        /// <summary>
        /// Validates the conversion template info.
        /// </summary>
        /// <returns>An Lorvenia.SettingConverter.Interface.Errors.IErrorCollection interface.</returns>
        public IErrorCollection Validate()
        {
            // Errors go into a new collection rather than the inherited one, so validating leaves
            // the errors from Load untouched. Every check runs, so several errors can come back
            // together. Right after Clear, for example, both device lists and all three strings
            // are empty, and five errors are returned.
            var errors = new ErrorCollection();
            if (InputDevices.Devices.Count == 0)
            {
                errors.AddError(Resources.ConversionTemplateDoesNotContainDevicesForTheInputSettingFile);
            }
            if (OutputDevices.Devices.Count == 0)
            {
                errors.AddError(Resources.ConversionTemplateDoesNotContainDevicesForTheP3P5SettingFile);
            }
            if (string.IsNullOrEmpty(Version))
            {
                errors.AddError(Resources.ConversionTemplateInfoErrorVersionIsUndefined);
            }
            if (string.IsNullOrEmpty(Date))
            {
                errors.AddError(Resources.ConversionTemplateInfoErrorDateIsUndefined);
            }
            if (string.IsNullOrEmpty(Description))
            {
                errors.AddError(Resources.ConversionTemplateInfoErrorDescriptionIsUndefined);
            }
            return errors;
        }

        /// <summary>
        /// Clears this instance.
        /// </summary>
        public void Clear()
        {
            // Resets the inherited errors as well as the data. Version, Date, Description and
            // FilePath become empty strings rather than the constructor defaults, so Validate
            // reports them as undefined until they are set again, while ToXml still writes its
            // defaults for them.
            ClearErrors();
            InputDevices.Clear();
            OutputDevices.Clear();
            Version = string.Empty;
            Date = string.Empty;
            Description = string.Empty;
            FilePath = string.Empty;
        }

        /// <summary>
        /// Indicates if an input device is compatible with this instance.
        /// </summary>
        /// <param name="device">An input device.</param>
        /// <returns>True if the device is compatible.</returns>
        public bool IsInputDeviceCompatible(IDevice device)
        {
            // DeviceSet.IsCompatible returns true when at least one listed device reports itself
            // compatible with the given one, so an empty input list makes every device
            // incompatible.
            return InputDevices.IsCompatible(device);
        }

        /// <summary>
        /// Indicates if an output device is compatible with this instance.
        /// </summary>
        /// <param name="device">An output device.</param>
        /// <returns>True if the device is compatible.</returns>
        public bool IsOutputDeviceCompatible(IDevice device)
        {
            // Applies the same rule as for input devices to the output (P3/P5) list.
            return OutputDevices.IsCompatible(device);
        }

        /// <summary>
        /// Loads the conversion template info from XML.
        /// </summary>
        /// <param name="configurationElement">A XELement element.</param>
        /// <returns>True if the conversion template info is succesfully loaded from XML.</returns>
        public bool Load(XElement configurationElement)
        {
            // A null element fails at once with a not-a-valid-file error that names FilePath.
            // Otherwise the && chain runs in order and stops at the first step returning false.
            // LoadInfo and LoadDevices return true in the code shown, so the outcome comes from
            // CheckDevices. Devices are appended to whatever the lists already hold.
            var result = configurationElement != null;
            if (result == true)
                result = LoadInfo(configurationElement)
                      && LoadDevices(configurationElement, SettingFileType.Input)
                      && LoadDevices(configurationElement, SettingFileType.Output)
                      && CheckDevices();
            else
                AddError(Resources.FileIsNotAValidFile, FilePath, Resources.ConversionTemplateFileType);
            return result;
        }

        /// <summary>
        /// Converts this instance to XML.
        /// </summary>
        /// <returns>A XElement instance.</returns>
        public XElement ToXml()
        {
            // Empty or null header values are written as the same defaults LoadInfo uses, so a
            // cleared instance still serialises with a version, date and description.
            var version = !string.IsNullOrEmpty(Version) ? Version : "1.0";
            var date = !string.IsNullOrEmpty(Date) ? Date : "2021-11-01";
            var description = !string.IsNullOrEmpty(Description) ? Description : "Conversion template";
            var inputDevices = new System.Collections.Generic.List<XElement>();
            foreach (var inputDevice in InputDevices.Devices)
            {
                // When a device has no firmware version this element is null, and LINQ to XML
                // skips null content, so the device gets only a model element. LoadDevices then
                // reads the missing firmware back as null.
                var firmwareElement = inputDevice.FirmwareVersion != null ?
                    new XElement(ConversionTemplateNames.ConfigurationDeviceFirmware, inputDevice.FirmwareVersion) : null;
                var deviceElement = new XElement
                    (
                        ConversionTemplateNames.ConfigurationDevice,
                        new XElement(ConversionTemplateNames.ConfigurationDeviceModel, inputDevice.Model),
                        firmwareElement
                    );
                inputDevices.Add(deviceElement);
            }
            var outputDevices = new System.Collections.Generic.List<XElement>();
            foreach (var outputDevice in OutputDevices.Devices)
            {
                var firmwareElement = outputDevice.FirmwareVersion != null ?
                    new XElement(ConversionTemplateNames.ConfigurationDeviceFirmware, outputDevice.FirmwareVersion) : null;
                var deviceElement = new XElement
                    (
                        ConversionTemplateNames.ConfigurationDevice,
                        new XElement(ConversionTemplateNames.ConfigurationDeviceModel, outputDevice.Model),
                        firmwareElement
                    );
                outputDevices.Add(deviceElement);
            }
            // Produces the layout LoadInfo and LoadDevices read: the header elements first, then
            // the input and output elements, each wrapping a devices element with one device
            // element per listed device. An empty list gives an empty devices element, which loads
            // but is then rejected by CheckDevices.
            return new XElement(ConversionTemplateNames.Configuration,
                new XElement(ConversionTemplateNames.ConfigurationVersion, version),
                new XElement(ConversionTemplateNames.ConfigurationDate, date),
                new XElement(ConversionTemplateNames.ConfigurationDescription, description),
                new XElement(ConversionTemplateNames.ConfigurationInput, new XElement(ConversionTemplateNames.ConfigurationDevices, inputDevices)),
                new XElement(ConversionTemplateNames.ConfigurationOutput, new XElement(ConversionTemplateNames.ConfigurationDevices, outputDevices)));
        }

        #region Private methods

        private bool LoadInfo(XElement configurationElement)
        {
            var result = true;
            // Null-conditional access makes an absent element behave like an empty one: either way
            // the property takes its default. The method never records an error and always returns
            // true.
            var version = configurationElement?.Element(ConversionTemplateNames.ConfigurationVersion)?.Value;
            Version = !string.IsNullOrEmpty(version) ? version : "1.0";
            var date = configurationElement?.Element(ConversionTemplateNames.ConfigurationDate)?.Value;
            Date = !string.IsNullOrEmpty(date) ? date : "2021-11-01";
            var description = configurationElement?.Element(ConversionTemplateNames.ConfigurationDescription)?.Value;
            Description = !string.IsNullOrEmpty(description) ? description : "Conversion template";
            return result;
        }

        private bool LoadDevices(XElement configurationElement, SettingFileType fileType)
        {
            var result = true;
            var fileElement = fileType == SettingFileType.Input ? ConversionTemplateNames.ConfigurationInput : ConversionTemplateNames.ConfigurationOutput;
            // Descendants finds device elements at any depth under the input or output element,
            // not only direct children of a devices element. If the input or output element is
            // absent, the sequence is null and nothing is added, which leaves the list for
            // CheckDevices to flag.
            var devicesElement = configurationElement?.Element(fileElement)?.Descendants(ConversionTemplateNames.ConfigurationDevice);
            if (devicesElement != null)
            {
                foreach (var deviceElement in devicesElement)
                {
                    // A device without a model element is still created, with a null model; a
                    // missing firmware element gives a null firmware version.
                    var model = deviceElement?.Element(ConversionTemplateNames.ConfigurationDeviceModel)?.Value;
                    var firmwareVersion = deviceElement?.Element(ConversionTemplateNames.ConfigurationDeviceFirmware)?.Value;
                    var device = new Device(model, firmwareVersion);
                    AddDevice(fileType, device);
                }
            }
            return result;
        }

        private void AddDevice(SettingFileType fileType, IDevice device)
        {
            // Only the Input and Output file types are routed; for any other value the device is
            // not stored.
            switch (fileType)
            {
                case SettingFileType.Input:
                    InputDevices.Devices.Add(device);
                    break;
                case SettingFileType.Output:
                    OutputDevices.Devices.Add(device);
                    break;
            }
        }

        private bool CheckDevices()
        {
            var result = true;
            // Both lists are checked even when the first is empty, so a template lacking both gets
            // two errors. Unlike Validate, these errors go into this instance's own collection.
            if (InputDevices.Devices.Count == 0)
            {
                var errorMessage = Resources.ConversionTemplateDoesNotContainDevicesForTheInputSettingFile;
                AddError(errorMessage);
                result = false;
            }
            if (OutputDevices.Devices.Count == 0)
            {
                var errorMessage = Resources.ConversionTemplateDoesNotContainDevicesForTheP3P5SettingFile;
                AddError(errorMessage);
                result = false;
            }
            return result;
        }

        /// <summary>
        /// Logs the conversion template.
        /// </summary>
        /// <param name="level">NLog.LogLevel instance.</param>
        public void Log(LogLevel level)
        {
            Loggers.Log(level, "----");
            Loggers.Log(level, "Conversion template info");
            Loggers.Log(level, "Conversion template info : {0} : '{1}'", nameof(FilePath), FilePath);
            Loggers.Log(level, "Conversion template info : {0} : '{1}'", nameof(Version), Version);
            Loggers.Log(level, "Conversion template info : {0} : '{1}'", nameof(Date), Date);
            Loggers.Log(level, "Conversion template info : {0} : '{1}'", nameof(Description), Description);
            for (var i = 0; i < InputDevices.Devices.Count; i++)
            {
                var device = InputDevices.Devices[i];
                // The {0,3} format right-aligns the index in three characters, so index 7 is
                // logged as '  7'; a null firmware version is logged as an empty string.
                Loggers.Log(level, "Conversion template info : Input device [{0,3}] : '{1}', '{2}'", i, device.Model, device.FirmwareVersion ?? string.Empty);
            }
            for (var i = 0; i < OutputDevices.Devices.Count; i++)
            {
                var device = OutputDevices.Devices[i];
                Loggers.Log(level, "Conversion template info : P3/P5 device [{0,3}] : '{1}', '{2}'", i, device.Model, device.FirmwareVersion ?? string.Empty);
            }
        }

        #endregion
    }
}
