using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml;

using Studio.Data.Driver.File;
using Studio.Data.Facade.Settings.Export.XmlBased;
using Studio.Data.Facade.Settings.Export.XmlBased.Xrio.Ugid;
using Studio.Data.Model;
using Studio.Data.Model.Settings;

namespace Studio.Data.Facade.Settings.Export.XmlBased.Xrio
{
    /// <summary>
    ///     XRIO exporter
    /// </summary>
    internal class XrioExporter : AbstractXmlBasedExporter
    {
        /// <summary>
        ///     Xml element corresponging to root element for settings in export file
        /// </summary>
        private XmlElement settingsRoot;

        /// <summary>
        ///     Protocol specified Xrio UGID provider implementation
        /// </summary>
        private XrioUgid xrioUgid;

        /// <summary>
        ///     Class constructor
        /// </summary>
        /// <param name="properties">Exporter properties</param>
        public XrioExporter(ExporterProperties properties) : base(properties)
        {
            // The identifier scheme for groups depends on the protocol chosen at construction, so
            // one exporter instance serves a single protocol.
            xrioUgid = XrioIdentifiers.CreateXrioUgid(properties.ProtocolType);
        }

        /// <summary>
        ///     Xml element corresponging to root element for settings in export file
        /// </summary>
        protected override XmlElement SettingsRoot
        {
            // This is null until CreateDocumentRootStructure has run, because the field is
            // assigned only inside CreateSettingsRootElement.
            get { return settingsRoot; }
        }
        
        #region Override functions - create document skeleton

        /// <summary>
        ///     Create document root structure element
        /// </summary>
        /// <returns>Xml element corresponding to document root element</returns>
        protected override XmlElement CreateDocumentRootStructure()
        {
            // Create root document element
            XmlAttribute schemaLocationAttribute = CreateAttribute(XrioIdentifiers.GetMarkupIdentifier(XrioMarkupType.XmlSchemaNamespace),
                                                                   XrioIdentifiers.XmlSchemaNamespace);
            // The schema namespace attribute is attached while the root element is created, so it
            // is present before any children are appended.
            XmlElement xrioDocumentElement = CreateElement(XrioMarkupType.Xrio, schemaLocationAttribute);

            // create sub-elements
            XmlElement versionElement = CreateElement(XrioMarkupType.Version, XrioIdentifiers.SchemaVersion);
            XmlElement languageElement = CreateElement(XrioMarkupType.Language, XrioIdentifiers.FileLanguage);
            // All sub-elements are built before any of them is attached. Building the Custom
            // element also sets settingsRoot as a side effect.
            XmlElement rioConverterElement = CreateRioConverterElement();
            XmlElement customElement = CreateCustomElement();
            XmlElement rioElement = CreateRioElement();

            // complete structure
            xrioDocumentElement.AppendChild(versionElement);
            xrioDocumentElement.AppendChild(languageElement);
            // Child order follows the file layout: Version, Language, RioConverter, Custom, Rio.
            // Reordering these appends changes the document structure.
            xrioDocumentElement.AppendChild(rioConverterElement);
            xrioDocumentElement.AppendChild(customElement);
            xrioDocumentElement.AppendChild(rioElement);

            return xrioDocumentElement;
        }

        /// <summary>
        ///     Create RIO converter element for export file document
        /// </summary>
        /// <returns>Xml element corresponding to RIO converter element</returns>
        private XmlElement CreateRioConverterElement()
        {
            // Create root element
            XmlElement rioConverterElement = CreateElement(XrioMarkupType.RioConverter, String.Empty);

            // Create child elements
            XmlElement propertiesElement = CreateElement(XrioMarkupType.Properties, String.Empty);
            XmlElement revisionElement = CreateElement(XrioMarkupType.Revision, XrioIdentifiers.RevisionValue);
            // The change date is the local date of the export, in ISO form, for example
            // 2024-03-05.
            XmlElement changeDateElement = CreateElement(XrioMarkupType.ChangeDate, DateTime.Today.ToString("yyyy-MM-dd"));
            XmlElement authorElement = CreateElement(XrioMarkupType.Author, String.Empty);
            AppendChildElements(propertiesElement, new List<XmlElement> {revisionElement, changeDateElement, authorElement});

            // Create child elements
            XmlElement scriptReferencesElement = CreateElement(XrioMarkupType.ScriptReferences, String.Empty);
            XmlElement scriptElement = CreateElement(XrioMarkupType.Script, String.Empty);

            // Complete structure
            rioConverterElement.AppendChild(propertiesElement);
            rioConverterElement.AppendChild(scriptReferencesElement);
            rioConverterElement.AppendChild(scriptElement);

            return rioConverterElement;
        }

        /// <summary>
        ///     Create Custom element for export file document
        /// </summary>
        /// <returns>Xml element corresponding to Custom element</returns>
        private XmlElement CreateCustomElement()
        {
            // Create main element
            XmlElement customElement = CreateElement(XrioMarkupType.Custom);

            // Create child elements
            XmlElement nameElement = CreateElement(XrioMarkupType.Name, properties.DeviceType);
            XmlElement descriptionElement = CreateElement(XrioMarkupType.Description, XrioIdentifiers.CustomSectionDescription);
            // This call stores the returned block in settingsRoot, which later receives the group
            // elements.
            XmlElement settingsRootElement = CreateSettingsRootElement();

            // Complete structure
            customElement.AppendChild(nameElement);
            customElement.AppendChild(descriptionElement);
            customElement.AppendChild(settingsRootElement);

            return customElement;
        }

        /// <summary>
        ///     Create Settings root element for export file document
        /// </summary>
        /// <returns>Xml element corresponding to Setting root element</returns>
        private XmlElement CreateSettingsRootElement()
        {
            // Create main element
            XmlAttribute idAttribute = CreateAttribute(XrioMarkupType.Id, XrioIdentifiers.SettingSectionId);
            XmlElement blockElement = CreateElement(XrioMarkupType.Block, idAttribute);

            // Create child elements
            XmlElement nameElement = CreateElement(XrioMarkupType.Name, XrioIdentifiers.SettingsSectionDescription);

            // Complete structure
            blockElement.AppendChild(nameElement);

            // save reference to settings root element
            settingsRoot = blockElement;

            return blockElement;
        }

        /// <summary>
        ///     Create RIO element for export file document
        /// </summary>
        /// <returns>Xml element corresponding to RIO element</returns>
        private XmlElement CreateRioElement()
        {
            // Create main element
            XmlElement rioElement = CreateElement(XrioMarkupType.Rio, String.Empty);
            // The Rio element, the Device element and each device sub-block carry the same type
            // attribute, and differ only in their block type.
            rioElement.SetAttribute(XrioIdentifiers.GetMarkupIdentifier(XrioMarkupType.Type), XrioIdentifiers.RioBlockTypeName);
            rioElement.SetAttribute(XrioIdentifiers.GetMarkupIdentifier(XrioMarkupType.BlockType), XrioIdentifiers.RioBlockName);

            // Create child elements
            XmlElement nameElement = CreateElement(XrioMarkupType.Name, XrioIdentifiers.RioBlockName);
            XmlElement descriptionElement = CreateElement(XrioMarkupType.Description, XrioIdentifiers.RioBlockDescription);
            XmlElement deviceElement = CreateDeviceElement();

            // Complete structure
            rioElement.AppendChild(nameElement);
            rioElement.AppendChild(descriptionElement);
            rioElement.AppendChild(deviceElement);

            return rioElement;
        }

        /// <summary>
        ///     Create Device element for export file document
        /// </summary>
        /// <returns>Xml element corresponding to Device element</returns>
        private XmlElement CreateDeviceElement()
        {
            // Create main element
            XmlElement deviceElement = CreateElement(XrioMarkupType.Device, String.Empty);
            deviceElement.SetAttribute(XrioIdentifiers.GetMarkupIdentifier(XrioMarkupType.Type), XrioIdentifiers.RioBlockTypeName);
            deviceElement.SetAttribute(XrioIdentifiers.GetMarkupIdentifier(XrioMarkupType.BlockType), XrioIdentifiers.DeviceBlockName);
            
            // Create nameplate element and complete structure
            deviceElement.AppendChild(CreateDeviceNameplateElement());

            // Create location element and complete structure
            deviceElement.AppendChild(CreateDeviceLocationElement());

            // Create nominal values element and complete structure
            deviceElement.AppendChild(CreateDeviceNominalValuesElement());

            // Create residual factors element and complete structure
            deviceElement.AppendChild(CreateDeviceResidualFactorsElement());

            // Create limits element and complete structure
            deviceElement.AppendChild(CreateDeviceLimitsElement());

            // Create misc element and complete structure
            deviceElement.AppendChild(CreateDeviceMiscElement());

            return deviceElement;
        }

        /// <summary>
        ///     Create Nameplate element for export file document
        /// </summary>
        /// <returns>Xml element corresponding to Nameplate element</returns>
        private XmlElement CreateDeviceNameplateElement()
        {
            // Create main element
            XmlElement nameplateElement = CreateElement(XrioMarkupType.Nameplate, String.Empty);
            nameplateElement.SetAttribute(XrioIdentifiers.GetMarkupIdentifier(XrioMarkupType.Type), XrioIdentifiers.RioBlockTypeName);
            nameplateElement.SetAttribute(XrioIdentifiers.GetMarkupIdentifier(XrioMarkupType.BlockType), XrioIdentifiers.DeviceNameplateBlockName);

            // Create child device elements
            XmlElement deviceModelElement = CreateDeviceChildElement(XrioMarkupType.DeviceModel, XrioIdentifiers.NameplateDeviceModelValue);
            // Parameters without a value argument are written with an empty Value element, so the
            // block still has a slot for each field.
            XmlElement manufacturerElement = CreateDeviceChildElement(XrioMarkupType.Manufacturer);
            XmlElement deviceTypeElement = CreateDeviceChildElement(XrioMarkupType.DeviceType);
            XmlElement serialNoElement = CreateDeviceChildElement(XrioMarkupType.SerialNo);
            XmlElement additionalInfo2Element = CreateDeviceChildElement(XrioMarkupType.AdditionalInfo2);

            // Complete structure
            nameplateElement.AppendChild(deviceModelElement);
            nameplateElement.AppendChild(manufacturerElement);
            nameplateElement.AppendChild(deviceTypeElement);
            nameplateElement.AppendChild(serialNoElement);
            nameplateElement.AppendChild(additionalInfo2Element);

            return nameplateElement;
        }

        /// <summary>
        ///     Create Location element for export file document
        /// </summary>
        /// <returns>Xml element corresponding to Location element</returns>
        private XmlElement CreateDeviceLocationElement()
        {
            // Create main element
            XmlElement locationElement = CreateElement(XrioMarkupType.Location, String.Empty);
            locationElement.SetAttribute(XrioIdentifiers.GetMarkupIdentifier(XrioMarkupType.Type), XrioIdentifiers.RioBlockTypeName);
            locationElement.SetAttribute(XrioIdentifiers.GetMarkupIdentifier(XrioMarkupType.BlockType), XrioIdentifiers.DeviceLocationBlockName);

            // Create child device elements
            XmlElement deviceAddressElement = CreateDeviceChildElement(XrioMarkupType.DeviceAddress);
            XmlElement substationElement = CreateDeviceChildElement(XrioMarkupType.Substation);
            XmlElement substationAddressElement = CreateDeviceChildElement(XrioMarkupType.SubstationAddress);
            XmlElement bayElement = CreateDeviceChildElement(XrioMarkupType.Bay);
            XmlElement bayAddressElement = CreateDeviceChildElement(XrioMarkupType.BayAddress);
            XmlElement protectedObjectNameElement = CreateDeviceChildElement(XrioMarkupType.ProtectedObjectName);

            // Complete structure
            locationElement.AppendChild(deviceAddressElement);
            locationElement.AppendChild(substationElement);
            locationElement.AppendChild(substationAddressElement);
            locationElement.AppendChild(bayElement);
            locationElement.AppendChild(bayAddressElement);
            locationElement.AppendChild(protectedObjectNameElement);

            return locationElement;
        }

        /// <summary>
        ///     Create NominalValues element for export file document
        /// </summary>
        /// <returns>Xml element corresponding to NominalValues element</returns>
        private XmlElement CreateDeviceNominalValuesElement()
        {
            // Create main element
            XmlElement nominalValuesElement = CreateElement(XrioMarkupType.NominalValues, String.Empty);
            nominalValuesElement.SetAttribute(XrioIdentifiers.GetMarkupIdentifier(XrioMarkupType.Type), XrioIdentifiers.RioBlockTypeName);
            nominalValuesElement.SetAttribute(XrioIdentifiers.GetMarkupIdentifier(XrioMarkupType.BlockType), XrioIdentifiers.DeviceNominalValuesBlockName);

            // Create child device elements
            XmlElement phasesElement = CreateDeviceChildElement(XrioMarkupType.Phases, XrioIdentifiers.NominalValuesPhasesValue);
            XmlElement fnomElement = CreateDeviceChildElement(XrioMarkupType.Fnom, XrioIdentifiers.NominalValuesFnomValue);
            XmlElement vnomElement = CreateDeviceChildElement(XrioMarkupType.Vnom, XrioIdentifiers.NominalValuesVnomValue);
            XmlElement vprimllElement = CreateDeviceChildElement(XrioMarkupType.Vprimll, XrioIdentifiers.NominalValuesVprimllValue);
            XmlElement inomElement = CreateDeviceChildElement(XrioMarkupType.Inom, XrioIdentifiers.NominalValuesInomValue);
            XmlElement iprimElement = CreateDeviceChildElement(XrioMarkupType.Iprim, XrioIdentifiers.NominalValuesIprimValue);

            // Complete structure
            nominalValuesElement.AppendChild(phasesElement);
            nominalValuesElement.AppendChild(fnomElement);
            nominalValuesElement.AppendChild(vnomElement);
            nominalValuesElement.AppendChild(vprimllElement);
            nominalValuesElement.AppendChild(inomElement);
            nominalValuesElement.AppendChild(iprimElement);

            return nominalValuesElement;
        }

        /// <summary>
        ///     Create ResidualFactors element for export file document
        /// </summary>
        /// <returns>Xml element corresponding to ResidualFactors element</returns>
        private XmlElement CreateDeviceResidualFactorsElement()
        {
            // Create main element
            XmlElement residualFactorsElement = CreateElement(XrioMarkupType.ResidualFactors, String.Empty);
            residualFactorsElement.SetAttribute(XrioIdentifiers.GetMarkupIdentifier(XrioMarkupType.Type), XrioIdentifiers.RioBlockTypeName);
            residualFactorsElement.SetAttribute(XrioIdentifiers.GetMarkupIdentifier(XrioMarkupType.BlockType), XrioIdentifiers.DeviceResidualFactorsBlockName);

            // Create child device elements
            XmlElement vlnvnElement = CreateDeviceChildElement(XrioMarkupType.Vlnvn, XrioIdentifiers.ResidualFactorsVlnvnValue);
            XmlElement ininomElement = CreateDeviceChildElement(XrioMarkupType.Ininom, XrioIdentifiers.ResidualFactorsIninomValue);

            // Complete structure
            residualFactorsElement.AppendChild(vlnvnElement);
            residualFactorsElement.AppendChild(ininomElement);

            return residualFactorsElement;
        }

        /// <summary>
        ///     Create Limits element for export file document
        /// </summary>
        /// <returns>Xml element corresponding to Limits element</returns>
        private XmlElement CreateDeviceLimitsElement()
        {
            // Create main element
            XmlElement limitsElement = CreateElement(XrioMarkupType.Limits, String.Empty);
            limitsElement.SetAttribute(XrioIdentifiers.GetMarkupIdentifier(XrioMarkupType.Type), XrioIdentifiers.RioBlockTypeName);
            limitsElement.SetAttribute(XrioIdentifiers.GetMarkupIdentifier(XrioMarkupType.BlockType), XrioIdentifiers.DeviceLimitsBlockName);

            // Create child device elements
            XmlElement vmaxllElement = CreateDeviceChildElement(XrioMarkupType.Vmaxll, XrioIdentifiers.LimitsVmaxllValue);
            XmlElement imaxElement = CreateDeviceChildElement(XrioMarkupType.Imax, XrioIdentifiers.LimitsImaxValue);

            // Complete structure
            limitsElement.AppendChild(vmaxllElement);
            limitsElement.AppendChild(imaxElement);

            return limitsElement;
        }

        /// <summary>
        ///     Create Misc element for export file document
        /// </summary>
        /// <returns>Xml element corresponding to Misc element</returns>
        private XmlElement CreateDeviceMiscElement()
        {
            // Create main element
            XmlElement miscElement = CreateElement(XrioMarkupType.Misc, String.Empty);
            miscElement.SetAttribute(XrioIdentifiers.GetMarkupIdentifier(XrioMarkupType.Type), XrioIdentifiers.RioBlockTypeName);
            miscElement.SetAttribute(XrioIdentifiers.GetMarkupIdentifier(XrioMarkupType.BlockType), XrioIdentifiers.DeviceMiscBlockName);

            // Create child device elements
            XmlElement debounceTimeElement = CreateDeviceChildElement(XrioMarkupType.DebounceTime, XrioIdentifiers.MiscDebounceTimeValue);
            XmlElement deglitchTimeElement = CreateDeviceChildElement(XrioMarkupType.DeglitchTime, XrioIdentifiers.MiscDeglitchTimeValue);
            XmlElement overloadSupTimeElement = CreateDeviceChildElement(XrioMarkupType.OverloadSupTime, XrioIdentifiers.MiscOverloadSupTimeValue);

            // Complete structure
            miscElement.AppendChild(debounceTimeElement);
            miscElement.AppendChild(deglitchTimeElement);
            miscElement.AppendChild(overloadSupTimeElement);

            return miscElement;
        }

        /// <summary>
        ///     Create device child element for export file document
        /// </summary>
        /// <param name="type">The device child element type</param>
        /// <returns>Xml element corresponding to device child element</returns>
        private XmlElement CreateDeviceChildElement(XrioMarkupType type)
        {
            return CreateDeviceChildElement(type, String.Empty);
        }

        /// <summary>
        ///     Create device child element for export file document
        /// </summary>
        /// <param name="type">The device child element type</param>
        /// <param name="innerValue">The device child element inner value</param>
        /// <returns>Xml element corresponding to device child element</returns>
        private XmlElement CreateDeviceChildElement(XrioMarkupType type, string innerValue)
        {
            // Create main element
            XmlElement deviceChildElement = CreateElement(type, String.Empty);
            // Every device field is marked as a parameter through its type attribute, and its
            // content sits in a nested Value element.
            deviceChildElement.SetAttribute(XrioIdentifiers.GetMarkupIdentifier(XrioMarkupType.Type),
                                            XrioIdentifiers.GetMarkupIdentifier(XrioMarkupType.Parameter));

            // Create child elements
            XmlElement valueElement = CreateElement(XrioMarkupType.Value, innerValue);

            // Complete structure
            deviceChildElement.AppendChild(valueElement);

            return deviceChildElement;
        }

        #endregion Override functions - create document skeleton

        #region Override functions - create document content

        /// <summary>
        ///     Create settings group element for export file document
        /// </summary>
        /// <param name="group">The settings group instance</param>
        /// <returns>Xml element corresponding to settings group element</returns>
        protected override XmlElement CreateGroupElement(ASettingsGroup group)
        {
            // Create main element
            string ugidValue = xrioUgid.PrepareUgidForCurrentContext(group);
            XmlAttribute idAttribute = CreateAttribute(XrioMarkupType.Id, ugidValue);
            XmlElement blockElement = CreateElement(XrioMarkupType.Block, idAttribute);

            // Create child elements
            XmlElement nameElement = CreateElement(XrioMarkupType.Name, @group.Name);
            // ForeignId is identical to the block id here. Settings, in contrast, use distinct id
            // and foreign-id formats.
            string foreignIdValue = ugidValue;
            XmlElement foreignIdElement = CreateElement(XrioMarkupType.ForeigId, foreignIdValue);

            // Complete structure
            blockElement.AppendChild(nameElement);
            blockElement.AppendChild(foreignIdElement);

            return blockElement;
        }

        /// <summary>
        ///     Create setting elements for export file document
        /// </summary>
        /// <param name="parameters">The setting parameters</param>
        /// <returns>List of Xml elements corresponding to setting elements</returns>
        protected override List<XmlElement> CreateSettingElements(ExportableParameters parameters)
        {
            // Determine export method
            ExportMethod exportMethod = ChooseExportMethod(parameters);

            // If setting is not exportable => don't create
            if (exportMethod == ExportMethod.None)
            {
                // A setting that is not exported yields an empty list rather than null, so callers
                // can append the result unconditionally.
                return new List<XmlElement>();
            }

            // Create main export elements
            List<XmlElement> mainExportElements = new List<XmlElement>();

            // Create binary flags child elements if needed
            List<XmlElement> binaryFlagsItemsElements = new List<XmlElement>();

            // Create setting type specific elements
            switch (exportMethod)
            {
                case ExportMethod.AsText:
                {
                    // Create setting type specific elements
                    mainExportElements = CreateTextSettingElements(parameters);
                    break;
                }

                case ExportMethod.AsAnalogueFloatingPoint:
                {
                    // Create setting type specific elements
                    mainExportElements = CreateAnalogueFloatingPointSettingElements(parameters);
                    break;
                }

                case ExportMethod.AsAnalogueInteger:
                {
                    // Create setting type specific elements
                    mainExportElements = CreateAnalogueIntegerSettingElements(parameters);
                    break;
                }

                case ExportMethod.AsAnalogueDateTime:
                {
                    // Create setting type specific elements
                    mainExportElements = CreateAnalogueDateTimeSettingElements(parameters);
                    break;
                }

                case ExportMethod.AsSelectionTable:
                {
                    // Create setting type specific elements
                    mainExportElements = CreateSelectionTableSettingElements(parameters);
                    break;
                }

                case ExportMethod.AsBinaryFlags:
                {
                    // Create setting type specific elements
                    mainExportElements = CreateBinaryFlagsSettingElements(parameters);
                    // Only bit masks produce extra elements. They are placed after the parameter
                    // element in the returned list, so the caller adds them to the group in that
                    // order.
                    binaryFlagsItemsElements = CreateBinaryFlagsItemsElements(parameters);
                    break;
                }

                case ExportMethod.AsAnalogueEvent:
                {
                    // Create setting type specific elements
                    mainExportElements = CreateAnalogueEventSettingElements(parameters);
                    break;
                }

                case ExportMethod.AsComplex:
                {
                    // Create setting type specific elements
                    mainExportElements = CreateComplexSettingElements(parameters);
                    break;
                }

                default:
                {
                    // This is reached only for an ExportMethod value that has no case above. It is
                    // handled like None.
                    return new List<XmlElement>();
                }
            }

            // Create basic setting elements that are independent to setting type
            List<XmlElement> basicSettingElements = CreateBasicSettingElements(parameters);

            // Create parameter element
            XmlElement parameterElement = CreateSettingElement(parameters);

            // Complete structure
            AppendChildElements(parameterElement, basicSettingElements);
            // The basic elements (Name, ForeignId) are appended before the type-specific ones, so
            // every parameter starts with Name and ForeignId.
            AppendChildElements(parameterElement, mainExportElements);

            // The main parameter always comes first in the returned list, followed by any per-flag
            // parameters.
            List<XmlElement> resultingList = new List<XmlElement> {parameterElement};
            resultingList.AddRange(binaryFlagsItemsElements);

            return resultingList;
        }

        /// <summary>
        ///     Choose correct export method for export file document
        /// </summary>
        /// <param name="parameters">The setting parameters</param>
        /// <returns>The export method</returns>
        private ExportMethod ChooseExportMethod(ExportableParameters parameters)
        {
            // Settings of unsupported types are not exported
            ExportMethod exportMethod = ExportMethod.None;
            switch (parameters.Type)
            {
                case SettingType.Text:
                {
                    exportMethod = ExportMethod.AsText;
                    break;
                }

                case SettingType.FloatNumber:
                {
                    exportMethod = ExportMethod.AsAnalogueFloatingPoint;
                    break;
                }

                case SettingType.IntNumber:
                {
                    exportMethod = ExportMethod.AsAnalogueInteger;
                    break;
                }

                case SettingType.DateTime:
                {
                    exportMethod = ExportMethod.AsAnalogueDateTime;
                    break;
                }

                case SettingType.SelectionTable:
                {
                    exportMethod = ExportMethod.AsSelectionTable;
                    break;
                }

                case SettingType.BitMask:
                {
                    // Bit masks are exported only for IEC103. For any other protocol the method
                    // stays None and the setting is skipped.
                    if (properties.ProtocolType == ProtocolTypeEnum.IEC103)
                    {
                        exportMethod = ExportMethod.AsBinaryFlags;
                    }
                    break;
                }

                case SettingType.Event:
                {
                    // Events are exported only for Courier, where they are written as
                    // floating-point analogue values.
                    if (properties.ProtocolType == ProtocolTypeEnum.Courier)
                    {
                        exportMethod = ExportMethod.AsAnalogueEvent;
                    }
                    break;
                }
                
                case SettingType.Functions:
                {
                    // Function settings are exported only for IEC103, where they are written as
                    // floating-point analogue values.
                    if (properties.ProtocolType == ProtocolTypeEnum.IEC103)
                    {
                        exportMethod = ExportMethod.AsComplex;
                    }
                    break;
                }
            }

            // If setting is hidden => export as text
            if (exportMethod != ExportMethod.None)
            {
                // A setting flagged HiddenSetting, HiddenSettingInCalc or VisibleInAtlGarririo is
                // downgraded to a plain text parameter whatever its type. The check runs only when
                // a method was already chosen, so a type this protocol does not export stays
                // unexported even if it carries one of these flags.
                if (((parameters.Attributes & SettingAttributes.HiddenSetting) == SettingAttributes.HiddenSetting) ||
                    ((parameters.Attributes & SettingAttributes.HiddenSettingInCalc) == SettingAttributes.HiddenSettingInCalc) ||
                    ((parameters.Attributes & SettingAttributes.VisibleInAtlGarririo) == SettingAttributes.VisibleInAtlGarririo))
                {
                    exportMethod = ExportMethod.AsText;
                }
            }

            return exportMethod;
        }

        /// <summary>
        ///     Create setting element for export file document
        /// </summary>
        /// <param name="parameters">The setting parameters</param>
        /// <returns>Xml element corresponding to setting element</returns>
        private XmlElement CreateSettingElement(ExportableParameters parameters)
        {
            // Create attribute
            string settingUgidValue = XrioIdentifiers.CreateSettingId(FormatCellAddress(parameters.Column, parameters.Row));
            XmlAttribute idAttribute = CreateAttribute(XrioMarkupType.Id, settingUgidValue);
            return CreateElement(XrioMarkupType.Parameter, idAttribute);
        }

        /// <summary>
        ///     Create basic setting elements for export file document
        /// </summary>
        /// <param name="parameters">The setting parameters</param>
        /// <returns>List of basic setting elements</returns>
        private List<XmlElement> CreateBasicSettingElements(ExportableParameters parameters)
        {
            // Create child elements
            XmlElement nameElement = CreateElement(XrioMarkupType.Name, parameters.Name);
            // The foreign id is built from the same cell address as the parameter id, through a
            // separate format.
            string foreignIdValue = XrioIdentifiers.CreateSettingForeignId(FormatCellAddress(parameters.Column, parameters.Row));
            XmlElement foreignIdElement = CreateElement(XrioMarkupType.ForeigId, foreignIdValue);

            return new List<XmlElement> {nameElement, foreignIdElement};
        }

        /// <summary>
        ///     Create text setting elements for export file document
        /// </summary>
        /// <param name="parameters">The setting parameters</param>
        /// <returns>List of setting elements</returns>
        private List<XmlElement> CreateTextSettingElements(ExportableParameters parameters)
        {
            // Create child elements
            XmlElement dataTypeElement = CreateElement(XrioMarkupType.DataType, XrioIdentifiers.GetDataTypeIdentifier(XrioDataType.String));
            // The value is written verbatim as a string, with no transformation applied.
            XmlElement valueElement = CreateElement(XrioMarkupType.Value, parameters.Value);

            return new List<XmlElement> {dataTypeElement, valueElement};
        }

        /// <summary>
        ///     Create analogue integer setting elements for export file document
        /// </summary>
        /// <param name="parameters">The setting parameters</param>
        /// <returns>List of setting elements</returns>
        private List<XmlElement> CreateAnalogueIntegerSettingElements(ExportableParameters parameters)
        {
            // Handle possible max value overflow
            try
            {
                // UInt32.Parse accepts values up to 4294967295, while the integer type written to
                // the file is signed. A maximum such as 4294967295 is therefore capped to
                // 2147483647. Values up to Int32.MaxValue pass through unchanged.
                uint maximumValue = UInt32.Parse(parameters.Max);
                if (maximumValue > Int32.MaxValue)
                {
                    parameters.Max = Int32.MaxValue.ToString();
                }
            }
            catch (Exception exception)
            {
                // If Max is empty, negative, non-numeric or above UInt32.MaxValue, Parse throws.
                // The exception is only logged, Max is left as it was, and export of the setting
                // continues.
                Studio.Logger.EventLogger.Instance.WriteException("CreateAnalogueIntegerSettingElements: " +
                                                                  "exception occured during parsing of maximum value.", exception);
            }

            // Max may already have been capped above before the shared analogue builder runs.
            return CreateAnalogueSettingElements(XrioDataType.Integer, parameters);
        }

        /// <summary>
        ///     Create analogue floating point setting elements for export file document
        /// </summary>
        /// <param name="parameters">The setting parameters</param>
        /// <returns>List of setting elements</returns>
        private List<XmlElement> CreateAnalogueFloatingPointSettingElements(ExportableParameters parameters)
        {
            return CreateAnalogueSettingElements(XrioDataType.Real, parameters);
        }

        /// <summary>
        ///     Create analogue setting elements for export file document
        /// </summary>
        /// <param name="dataType">The setting data type</param>
        /// <param name="parameters">The setting parameters</param>
        /// <returns>List of setting elements</returns>
        private List<XmlElement> CreateAnalogueSettingElements(XrioDataType dataType, ExportableParameters parameters)
        {
            // some protocols use a specific numerical representation in order to represent an infinite value,
            // in this case the value is exported as an infinite real value without maximum
            bool hasUndefinedValue = HasUndefinedValue(parameters);

            // Create child elements
            string dataTypeValue = hasUndefinedValue
                                       ? XrioIdentifiers.GetDataTypeIdentifier(XrioDataType.Real)
                                       : XrioIdentifiers.GetDataTypeIdentifier(dataType);
            XmlElement dataTypeElement = CreateElement(XrioMarkupType.DataType, dataTypeValue);

            string valueElementInnerText = hasUndefinedValue
                                               ? XrioIdentifiers.InfiniteValue
                                               : TransformValue(parameters.Value);
            XmlElement valueElement = CreateElement(XrioMarkupType.Value, valueElementInnerText);

            // MinValue is always written, even for an infinite value. It goes through the same
            // transformation as the value.
            string minValueElementInnerText = TransformValue(parameters.Min);
            XmlElement minValueElement = CreateElement(XrioMarkupType.MinValue, minValueElementInnerText);

            List<XmlElement> resultingList = new List<XmlElement> {dataTypeElement, valueElement, minValueElement};

            // It is bad if range element misses, but we can interpret resulting XML
            if (!hasUndefinedValue)
            {
                // MaxValue is written only for finite values. A consumer can still read the
                // parameter when MaxValue is absent.
                string maxValueElementInnerText = TransformValue(parameters.Max);
                XmlElement maxValueElement = CreateElement(XrioMarkupType.MaxValue, maxValueElementInnerText);
                resultingList.Add(maxValueElement);
            }

            // Unit is omitted when it is null or empty.
            if (!String.IsNullOrEmpty(parameters.Unit))
            {
                XmlElement unitElement = CreateElement(XrioMarkupType.Unit, parameters.Unit);
                resultingList.Add(unitElement);
            }

            return resultingList;
        }

        /// <summary>
        ///     Create analogue date time setting elements for export file document
        /// </summary>
        /// <param name="parameters">The setting parameters</param>
        /// <returns>List of setting elements</returns>
        private List<XmlElement> CreateAnalogueDateTimeSettingElements(ExportableParameters parameters)
        {
            // Date-time settings are written as plain string parameters.
            return CreateTextSettingElements(parameters);
        }

        /// <summary>
        ///     Create selection table setting elements for export file document
        /// </summary>
        /// <param name="parameters">The setting parameters</param>
        /// <returns>List of setting elements</returns>
        private List<XmlElement> CreateSelectionTableSettingElements(ExportableParameters parameters)
        {
            // Create child elements
            XmlElement dataTypeElement = CreateElement(XrioMarkupType.DataType, XrioIdentifiers.GetDataTypeIdentifier(XrioDataType.Enumeration));
            XmlElement valueElement = CreateElement(XrioMarkupType.Value, String.Empty);

            XmlElement enumListElement = CreateElement(XrioMarkupType.EnumList, String.Empty);
            // Only the first selected value item counts. With no selected item the index is -1, no
            // item matches, and Value stays empty.
            int parameterValueIndex = parameters.ValueItems.Count > 0 ? parameters.ValueItems[0].Index : -1;

            foreach (Item item in parameters.Items)
            {
                // The display text of each entry is the item's value. Its id combines the setting
                // address with the item index.
                XmlElement enumValueElement = CreateElement(XrioMarkupType.EnumValue, item.Value);

                string enumValueElementId = XrioIdentifiers.CreateEnumId(FormatCellAddress(parameters.Column, parameters.Row), item.Index);
                enumValueElement.SetAttribute(XrioIdentifiers.GetMarkupIdentifier(XrioMarkupType.EnumId), enumValueElementId);

                // Append child
                enumListElement.AppendChild(enumValueElement);

                // Set parameter value
                if (item.Index == parameterValueIndex)
                {
                    // Value holds the enum id of the selected entry, not its display text, so it
                    // must be built exactly as the EnumId attribute above. If Items repeats an
                    // index, the last match wins.
                    valueElement.InnerText = enumValueElementId;
                }
            }

            // The order is DataType, EnumList, Value. Value comes after the list here, unlike the
            // analogue and text parameters, where Value precedes the range.
            return new List<XmlElement> {dataTypeElement, enumListElement, valueElement};
        }

        /// <summary>
        ///     Create analogue event setting elements for export file document
        /// </summary>
        /// <param name="parameters">The setting parameters</param>
        /// <returns>List of setting elements</returns>
        private List<XmlElement> CreateAnalogueEventSettingElements(ExportableParameters parameters)
        {
            // Events reuse the Real analogue layout, including the infinite-value handling.
            return CreateAnalogueFloatingPointSettingElements(parameters);
        }

        /// <summary>
        ///     Create binary flags setting elements for export file document
        /// </summary>
        /// <param name="parameters">The setting parameters</param>
        /// <returns>List of setting elements</returns>
        private List<XmlElement> CreateBinaryFlagsSettingElements(ExportableParameters parameters)
        {
            // This group setting is a text setting
            return CreateTextSettingElements(parameters);
        }

        /// <summary>
        ///     Create binary flags item elements for export file document
        /// </summary>
        /// <param name="parameters">The setting parameters</param>
        /// <returns>List of setting elements</returns>
        private List<XmlElement> CreateBinaryFlagsItemsElements(ExportableParameters parameters)
        {
            // These are the indexes of the set flags. Each item below is marked enabled only if
            // its index is in this list, so value items whose index matches no item are ignored.
            List<int> flaggedItems = new List<int>();

            foreach (ValueItem valueItem in parameters.ValueItems)
            {
                flaggedItems.Add(valueItem.Index);
            }

            List<XmlElement> resultingList = new List<XmlElement>();

            // Each item becomes its own two-state enumeration parameter. These parameters are
            // returned as siblings that follow the main text parameter, not as its children.
            foreach (Item item in parameters.Items)
            {
                XmlElement parameterElement = CreateElement(XrioMarkupType.Parameter, String.Empty);
                // Per-flag ids combine the setting address with the item index, so they are unique
                // within a setting only while item indexes are unique.
                string parameterElementId = XrioIdentifiers.CreateBinaryFlagParameterId(FormatCellAddress(parameters.Column, parameters.Row), item.Index);
                parameterElement.SetAttribute(XrioIdentifiers.GetMarkupIdentifier(XrioMarkupType.Id), parameterElementId);

                XmlElement nameElement = CreateElement(XrioMarkupType.Name, item.Value);
                string foreignIdValue = XrioIdentifiers.CreateBinaryFlagForeignId(FormatCellAddress(parameters.Column, parameters.Row), item.Index);
                XmlElement foreignIdElement = CreateElement(XrioMarkupType.ForeigId, foreignIdValue);

                XmlElement dataTypeElement = CreateElement(XrioMarkupType.DataType, XrioIdentifiers.GetDataTypeIdentifier(XrioDataType.Enumeration));
                // A fresh two-entry list is created for each flag, because an XmlElement can have
                // only one parent.
                XmlElement enumListElement = CreateBinaryFlagsItemEnumListElement();

                // A Contains lookup on a list costs O(items × set flags), which is acceptable for
                // the small item counts of a bit mask.
                string valueElementInnerText = flaggedItems.Contains(item.Index)
                                                   ? XrioIdentifiers.BinaryFlagEnabledEnumId
                                                   : XrioIdentifiers.BinaryFlagDisabledEnumId;
                XmlElement valueElement = CreateElement(XrioMarkupType.Value, valueElementInnerText);

                parameterElement.AppendChild(nameElement);
                parameterElement.AppendChild(foreignIdElement);
                parameterElement.AppendChild(dataTypeElement);
                parameterElement.AppendChild(enumListElement);
                parameterElement.AppendChild(valueElement);

                resultingList.Add(parameterElement);
            }

            return resultingList;
        }

        /// <summary>
        ///     Create binary flags item specific EnumList element for export file document
        /// </summary>
        /// <returns>Xml element corresponding to binary flags item specific EnumList element</returns>
        private XmlElement CreateBinaryFlagsItemEnumListElement()
        {
            // Create main element
            XmlElement enumListElement = CreateElement(XrioMarkupType.EnumList, String.Empty);

            // Create child elements
            XmlElement enableValueElement = CreateElement(XrioMarkupType.EnumValue, XrioIdentifiers.BinaryFlagEnabledParameterValue);
            // The enabled entry is listed first, then the disabled entry. The ids set here must
            // match the ones chosen for Value above.
            enableValueElement.SetAttribute(XrioIdentifiers.GetMarkupIdentifier(XrioMarkupType.EnumId), XrioIdentifiers.BinaryFlagEnabledEnumId);

            XmlElement disableValueElement = CreateElement(XrioMarkupType.EnumValue, XrioIdentifiers.BinaryFlagDisabledParameterValue);
            disableValueElement.SetAttribute(XrioIdentifiers.GetMarkupIdentifier(XrioMarkupType.EnumId), XrioIdentifiers.BinaryFlagDisabledEnumId);

            // Complete structure
            enumListElement.AppendChild(enableValueElement);
            enumListElement.AppendChild(disableValueElement);

            return enumListElement;
        }

        /// <summary>
        ///     Create complex setting elements for export file document
        /// </summary>
        /// <param name="parameters">The setting parameters</param>
        /// <returns>List of setting elements</returns>
        private List<XmlElement> CreateComplexSettingElements(ExportableParameters parameters)
        {
            // Complex settings reuse the Real analogue layout.
            return CreateAnalogueFloatingPointSettingElements(parameters);
        }

        #endregion Override functions - create document content

        #region Helper functions

        /// <summary>
        ///     Creates attribute for the document
        /// </summary>
        /// <param name="markupType">The markup type</param>
        /// <param name="value">The value</param>
        /// <returns>Xml attribute</returns>
        private XmlAttribute CreateAttribute(XrioMarkupType markupType, string value)
        {
            string markupName = XrioIdentifiers.GetMarkupIdentifier(markupType);
            // The markup enum is translated to its tag name, and the base class creates the node.
            return CreateAttribute(markupName, value);
        }

        /// <summary>
        ///     Creates element for the document
        /// </summary>
        /// <param name="markupType">The markup type</param>
        /// <returns>Xml element</returns>
        private XmlElement CreateElement(XrioMarkupType markupType)
        {
            return CreateElement(markupType, String.Empty);
        }

        /// <summary>
        ///     Creates element for the document
        /// </summary>
        /// <param name="markupType">The markup type</param>
        /// <param name="value">The value</param>
        /// <returns>Xml element</returns>
        private XmlElement CreateElement(XrioMarkupType markupType, string value)
        {
            string markupName = XrioIdentifiers.GetMarkupIdentifier(markupType);
            // Every element name passes through XrioIdentifiers, so tag spellings are defined in
            // one place.
            return CreateElement(markupName, value);
        }

        /// <summary>
        ///     Creates element for the document
        /// </summary>
        /// <param name="markupType">The markup type</param>
        /// <param name="attribute">The attribute</param>
        /// <returns>Xml element</returns>
        private XmlElement CreateElement(XrioMarkupType markupType, XmlAttribute attribute)
        {
            string markupName = XrioIdentifiers.GetMarkupIdentifier(markupType);
            return CreateElement(markupName, attribute);
        }

        #endregion Helper functions

        /// <summary>
        ///     Represents export method to be used by XRIO exporter
        /// </summary>
        private enum ExportMethod
        {
            /// <summary>
            /// None must remain the default value, because ChooseExportMethod starts from it to
            /// mean the setting is not exported.
            /// </summary>
            None = 0,
            AsText,
            AsAnalogueFloatingPoint,
            AsAnalogueInteger,
            AsAnalogueDateTime,
            AsSelectionTable,
            AsBinaryFlags,
            AsAnalogueEvent,
            AsComplex
        }
    }
}
