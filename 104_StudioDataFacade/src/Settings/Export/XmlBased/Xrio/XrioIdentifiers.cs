/*
 * Holds the fixed strings and naming rules for the exported XML: header values, section texts,
 * default device block values and identifier prefixes. Its static helpers turn a dotted cell
 * address into setting, enum and flag identifiers, and map the markup and data type enums to their
 * written names. It also picks the group identifier builder that matches a protocol. The group
 * builders reuse GroupIdPrefix and IdSeparator from here, so changing either one changes every
 * generated identifier.
 */
using System;
using Studio.Data.Facade.Settings.Export.XmlBased.Xrio.Ugid;
using Studio.Data.Model;

namespace Studio.Data.Facade.Settings.Export.XmlBased.Xrio
{
  internal class XrioIdentifiers
  {
    /// <summary>
    /// Header values written into the document root and its properties.
    /// </summary>
    internal static readonly string XmlVersion = "1.0";
    internal static readonly string XmlSchemaNamespace = "http://www.w3.org/2001/XMLSchema-instance";
    internal static readonly string SchemaVersion = "2.2.0";
    internal static readonly string FileLanguage = "en";
    internal static readonly string RevisionValue = "0";

    /// <summary>
    /// Description texts for the custom and settings sections.
    /// </summary>
    internal static readonly string CustomSectionDescription = "Custom defined relay parameters";

    internal static readonly string SettingsSectionDescription = "Relay parameters section";
    internal static readonly string SettingSectionId = "SETTINGS";
    /// <summary>
    /// Prefix for each setting identifier built by CreateSettingId.
    /// </summary>
    internal static readonly string ParameterIdPrefix = "PARAMETER";

    /// <summary>
    /// Shared by the group identifier builders and the Create methods below; every generated
    /// identifier uses '_' between its parts.
    /// </summary>
    internal static readonly string GroupIdPrefix = "GROUP";
    internal static readonly char IdSeparator = '_';

    /// <summary>
    /// Enum identifiers and display values written for the two states of a binary flag.
    /// </summary>
    internal static readonly string BinaryFlagEnabledEnumId = "ENABLED";
    internal static readonly string BinaryFlagDisabledEnumId = "DISABLED";
    internal static readonly string BinaryFlagEnabledParameterValue = "Enabled";
    internal static readonly string BinaryFlagDisabledParameterValue = "Disabled";

    internal static readonly string InfiniteValue = "INF";

    /// <summary>
    /// Type, name and description of the top-level block.
    /// </summary>
    internal static readonly string RioBlockTypeName = "RIOBlock";
    internal static readonly string RioBlockName = "RIO";
    internal static readonly string RioBlockDescription = "Relay Interface by OMICRON";

    /// <summary>
    /// Fixed device block names and default parameter values, kept as strings so they can be
    /// written verbatim.
    /// </summary>
    internal static readonly string DeviceBlockName = "DEVICE";
    internal static readonly string DeviceNameplateBlockName = "DEVICE_NAMEPLATE";
    internal static readonly string NameplateDeviceModelValue = "Test Object";
    internal static readonly string DeviceLocationBlockName = "DEVICE_LOCATION";
    internal static readonly string DeviceNominalValuesBlockName = "DEVICE_NOMINALVALUES";
    internal static readonly string NominalValuesPhasesValue = "3";
    internal static readonly string NominalValuesFnomValue = "50";
    internal static readonly string NominalValuesVnomValue = "100";
    internal static readonly string NominalValuesVprimllValue = "110000";
    internal static readonly string NominalValuesInomValue = "1";
    internal static readonly string NominalValuesIprimValue = "1000";
    internal static readonly string DeviceResidualFactorsBlockName = "DEVICE_RESIDUALFACTORS";
    internal static readonly string ResidualFactorsVlnvnValue = "1.7321";
    internal static readonly string ResidualFactorsIninomValue = "1";
    internal static readonly string DeviceLimitsBlockName = "DEVICE_LIMITS";
    internal static readonly string LimitsVmaxllValue = "200";
    internal static readonly string LimitsImaxValue = "50";
    internal static readonly string DeviceMiscBlockName = "DEVICE_MISC";
    internal static readonly string MiscDebounceTimeValue = "0.003";
    internal static readonly string MiscDeglitchTimeValue = "0";
    internal static readonly string MiscOverloadSupTimeValue = "0.05";

    /// <summary>
    /// Replaces every '.' in the address and adds the prefix; for example "1.2.3" gives
    /// "PARAMETER_1_2_3".
    /// </summary>
    internal static string CreateSettingId(string cellAddress)
    {
      string cellId = cellAddress.Replace('.', IdSeparator);
      return string.Format("{0}{1}{2}", XrioIdentifiers.ParameterIdPrefix, IdSeparator, cellId);
    }

    /// <summary>
    /// The foreign identifier is the cell address unchanged, dots included.
    /// </summary>
    internal static string CreateSettingForeignId(string cellAddress)
    {
      return cellAddress;
    }

    /// <summary>
    /// Appends the item index to the setting identifier; for example ("1.2", 4) gives
    /// "PARAMETER_1_2_4".
    /// </summary>
    internal static string CreateEnumId(string cellAddress, int itemIndex)
    {
      string settingId = CreateSettingId(cellAddress);
      return string.Format("{0}{1}{2}", settingId, IdSeparator, itemIndex);
    }

    /// <summary>
    /// Builds the same string as CreateEnumId for equal arguments.
    /// </summary>
    internal static string CreateBinaryFlagParameterId(string cellAddress, int itemIndex)
    {
      string settingId = CreateSettingId(cellAddress);
      return string.Format("{0}{1}{2}", settingId, IdSeparator, itemIndex);
    }

    /// <summary>
    /// Keeps the raw address and appends the index; for example ("1.2", 0) gives "1.2_0".
    /// </summary>
    internal static string CreateBinaryFlagForeignId(string cellAddress, int itemIndex)
    {
      string settingForeignId = CreateSettingForeignId(cellAddress);
      return string.Format("{0}{1}{2}", settingForeignId, IdSeparator, itemIndex);
    }

    /// <summary>
    /// Maps each markup kind to the literal name written into the XML. Structural kinds use mixed
    /// case, the device block kinds use upper case, and XmlSchemaNamespace maps to the attribute
    /// name "xmlns:xsi".
    /// </summary>
    internal static string GetMarkupIdentifier(XrioMarkupType markupType)
    {
      switch (markupType)
      {
        case XrioMarkupType.Block:
          return "Block";
        case XrioMarkupType.Id:
          return "Id";
        case XrioMarkupType.Name:
          return "Name";
        case XrioMarkupType.ForeigId:
          return "ForeignId";
        case XrioMarkupType.Parameter:
          return "Parameter";
        case XrioMarkupType.DataType:
          return "DataType";
        case XrioMarkupType.Value:
          return "Value";
        case XrioMarkupType.EnumList:
          return "EnumList";
        case XrioMarkupType.EnumValue:
          return "EnumValue";
        case XrioMarkupType.EnumId:
          return "EnumId";
        case XrioMarkupType.Unit:
          return "Unit";
        case XrioMarkupType.MinValue:
          return "MinValue";
        case XrioMarkupType.MaxValue:
          return "MaxValue";
        case XrioMarkupType.Xrio:
          return "XRio";
        case XrioMarkupType.Version:
          return "Version";
        case XrioMarkupType.Language:
          return "Language";
        case XrioMarkupType.RioConverter:
          return "RioConverter";
        case XrioMarkupType.Custom:
          return "CUSTOM";
        case XrioMarkupType.Description:
          return "Description";
        case XrioMarkupType.Rio:
          return "RIO";
        case XrioMarkupType.XmlSchemaNamespace:
          return "xmlns:xsi";
        case XrioMarkupType.Properties:
          return "Properties";
        case XrioMarkupType.Revision:
          return "Revision";
        case XrioMarkupType.ChangeDate:
          return "ChangeDate";
        case XrioMarkupType.Author:
          return "Author";
        case XrioMarkupType.ScriptReferences:
          return "ScriptReferences";
        case XrioMarkupType.Script:
          return "Script";
        case XrioMarkupType.Type:
          return "Type";
        case XrioMarkupType.BlockType:
          return "BlockType";
        case XrioMarkupType.Device:
          return "DEVICE";
        case XrioMarkupType.Nameplate:
          return "NAMEPLATE";
        case XrioMarkupType.DeviceModel:
          return "DEVICE_MODEL";
        case XrioMarkupType.Manufacturer:
          return "MANUFACTURER";
        case XrioMarkupType.DeviceType:
          return "DEVICE_TYPE";
        case XrioMarkupType.SerialNo:
          return "SERIALNR";
        case XrioMarkupType.AdditionalInfo2:
          return "ADDITIONAL_INFO2";
        case XrioMarkupType.Location:
          return "LOCATION";
        case XrioMarkupType.NominalValues:
          return "NOMINALVALUES";
        case XrioMarkupType.ResidualFactors:
          return "RESIDUALFACTORS";
        case XrioMarkupType.Limits:
          return "LIMITS";
        case XrioMarkupType.Misc:
          return "MISC";

        // Device Location
        case XrioMarkupType.DeviceAddress:
          return "DEVICE_ADDRESS";
        case XrioMarkupType.Substation:
          return "SUBSTATION";
        case XrioMarkupType.SubstationAddress:
          return "SUBSTATION_ADDRESS";
        case XrioMarkupType.Bay:
          return "BAY";
        case XrioMarkupType.BayAddress:
          return "BAY_ADDRESS";
        case XrioMarkupType.ProtectedObjectName:
          return "PROTECTED_OBJECT_NAME";

        // Nominal Values
        case XrioMarkupType.Phases:
          return "PHASES";
        case XrioMarkupType.Fnom:
          return "FNOM";
        case XrioMarkupType.Vnom:
          return "VNOM";
        case XrioMarkupType.Vprimll:
          return "VPRIM_LL";
        case XrioMarkupType.Inom:
          return "INOM";
        case XrioMarkupType.Iprim:
          return "IPRIM";

        // Residual Factors
        case XrioMarkupType.Vlnvn:
          return "VLNVN";
        case XrioMarkupType.Ininom:
          return "ININOM";

        // Limits
        case XrioMarkupType.Vmaxll:
          return "VMAX_LL";
        case XrioMarkupType.Imax:
          return "IMAX";

        // Misc
        case XrioMarkupType.DebounceTime:
          return "DEBOUNCETIME";
        case XrioMarkupType.DeglitchTime:
          return "DEGLITCHTIME";
        case XrioMarkupType.OverloadSupTime:
          return "OVERLOADSUPTIME";
      }

      // Any value without a case returns an empty string instead of throwing, so an unmapped kind
      // yields an empty name.
      return string.Empty;
    }

    /// <summary>
    /// Maps the data type enum to the name written in the DataType markup.
    /// </summary>
    internal static string GetDataTypeIdentifier(XrioDataType dataType)
    {
      switch (dataType)
      {
        case XrioDataType.String:
          return "String";
        case XrioDataType.Real:
          return "Real";
        case XrioDataType.Integer:
          return "Integer";
        case XrioDataType.Enumeration:
          return "Enumeration";
        case XrioDataType.Boolean:
          return "Boolean";
      }

      // A data type without a case returns an empty string.
      return string.Empty;
    }

    /// <summary>
    /// Returns a new builder for each call, so an IEC103 builder starts with an empty path and
    /// empty repeat counts.
    /// </summary>
    internal static XrioUgid CreateXrioUgid(ProtocolTypeEnum protocolType)
    {
      XrioUgid xrioUgid = null;

      switch (protocolType)
      {
        case ProtocolTypeEnum.IEC103:
          xrioUgid = new XrioUgidIEC103();
          break;
        case ProtocolTypeEnum.Modbus:
          xrioUgid = new XrioUgidModbus();
          break;
        case ProtocolTypeEnum.Courier:
          xrioUgid = new XrioUgidCourier();
          break;
      }

      // Protocols without a case leave the result null, and callers receive null.
      return xrioUgid;
    }
  }
}
