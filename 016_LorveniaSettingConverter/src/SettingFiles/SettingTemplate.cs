namespace Lorvenia.SettingConverter.SettingFiles
{
    using System;
    using System.Linq;
    using System.Xml;
    using System.Xml.Linq;
    using System.Xml.Schema;
    using Consts;
    using Properties;
    using Tools;

    /// <summary>
    ///     Represent a converter setting template that tells which setting to convert.
    /// </summary>
    internal class SettingTemplate : BaseFile
    {
        #region Properties

        /// <summary>
        ///     Gets the path to the XML schema file.
        /// </summary>
        /// <value>The XML schema file.</value>
        public string SchemaFilePath { get; }

        #endregion

        #region Fields

        /// <summary>
        ///     The supported devices.
        /// </summary>
        private readonly DeviceSet supportedDevices = new DeviceSet();

        #endregion

        #region Ctors

        /// <summary>
        ///     Initializes a new instance of the <see cref="SettingTemplate"/> class.
        /// </summary>
        /// <param name="filePath">The file path.</param>
        /// <param name="schemaFilePath">The schema file path.</param>
        public SettingTemplate(string filePath, string schemaFilePath)
            : base(filePath)
        {
            SchemaFilePath = schemaFilePath;
        }

        #endregion

        #region Methods

        /// <summary>
        ///     Loads the configuration.
        /// </summary>
        /// <returns><c>true</c> if succeeded; otherwise, <c>false</c>.</returns>
        public bool LoadConfiguration()
        {
            bool success = true;

            // Errors from an earlier load are dropped so the count checked below reflects only
            // this load.
            ClearErrors();

            try
            {
                XNamespace ns = "http://www.vendor.example/LORVENIA/SettingConverter/SettingNames";
                XmlSchemaSet schemas = new XmlSchemaSet();
                schemas.Add(ns.NamespaceName, SchemaFilePath);

                XDocument doc;
                // Schema errors are reported through ValidationEventHandler into Errors rather
                // than thrown, so the count must be checked after loading.
                using (XmlReader reader = XmlValidatedReader.GetReader(FilePath, schemas, ValidationEventHandler))
                {
                    doc = XDocument.Load(reader);
                }

                success = Errors.Count == 0;
                if (success)
                {
                    // Get the model devices
                    System.Collections.Generic.IEnumerable<XElement> deviceNodes = doc?.Element(ns + "template")?.Element(ns + "configuration")?.Element(ns + "devices")?.Elements(ns + "device");
                    // A template listing no device is rejected, since no device could then be
                    // compatible.
                    success = deviceNodes != null && deviceNodes.Count() > 0;
                    if (success)
                    {
                        foreach (XElement deviceNode in deviceNodes)
                        {
                            // Missing model or firmware elements pass null into Device rather than
                            // failing the load.
                            string model = deviceNode?.Element(ns + "model")?.Value;
                            string firmware = deviceNode?.Element(ns + "firmware")?.Value;
                            Device device = new Device(model, firmware);
                            supportedDevices.Devices.Add(device);
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                AddException(Resources.AnExceptionOccurredWhileReadingTheFile, FilePath, ex.Message);
                success = false;
            }

            return success;
        }

        /// <summary>
        ///     Validation event handler for the XML reader.
        /// </summary>
        /// <param name="sender">The sender.</param>
        /// <param name="e">The <see cref="ValidationEventArgs"/> instance containing the event data sent by XML reader.</param>
        private void ValidationEventHandler(object sender, System.Xml.Schema.ValidationEventArgs e)
        {
            AddError(e.Message);
        }

        /// <summary>
        ///     Determines whether the device firmware type is compatible with the template.
        /// </summary>
        /// <param name="device">The device.</param>
        /// <returns><c>true</c> if compatible; otherwise, <c>false</c>.</returns>
        public bool IsDeviceCompatible(Interface.IDevice device)
        {
            return supportedDevices.IsCompatible(device);
        }
    }

    #endregion
}
