namespace Studio.Data.Facade.Settings.Export.XmlBased.Xrio
{
    /// <summary>
    /// Defines the different type of markup that are used within an Xrio document.
    /// </summary>
    internal enum XrioMarkupType
    {
        /// <summary>
        /// Members before BlockType exist in every supported XRIO version. Those marked as added in
        /// 3.09.0 must be left out when writing an earlier version.
        /// </summary>
        Xrio,
        XmlSchemaNamespace,
        Version,
        Language,
        RioConverter,
        Custom,
        Description,
        Rio,
        Block,
        Id,
        Name,
        // Name - only in 3.09.0 or after
        ForeigId,
        /// <summary>
        /// Parameter nodes carry DataType, Value, limits and an optional enumeration list.
        /// </summary>
        Parameter,
        DataType,
        Value,
        EnumList,
        EnumValue,
        EnumId,
        Unit,
        MinValue,
        MaxValue,
        Properties,
        Revision,
        ChangeDate,
        Author,
        ScriptReferences,
        Script,
        Type,
        // Id, Name - only in 3.09.0 or after
        BlockType,     // added in Xrio 3.09.0
        /// <summary>
        /// Members from here down form the device nameplate and its rated values, which only XRIO
        /// 3.09.0 or later can hold.
        /// </summary>
        Device,        // added in Xrio 3.09.0
        Nameplate,     // added in Xrio 3.09.0
        DeviceModel,   // added in Xrio 3.09.0
        Manufacturer,  // added in Xrio 3.09.0
        DeviceType,    // added in Xrio 3.09.0
        SerialNo,      // added in Xrio 3.09.0
        AdditionalInfo2, // added in Xrio 3.09.0
        Location,      // added in Xrio 3.09.0
        NominalValues, // added in Xrio 3.09.0
        ResidualFactors, // added in Xrio 3.09.0
        Limits,        // added in Xrio 3.09.0
        Misc,          // added in Xrio 3.09.0
        DeviceAddress, // added in Xrio 3.09.0
        Substation,    // added in Xrio 3.09.0
        SubstationAddress, // added in Xrio 3.09.0
        Bay,           // added in Xrio 3.09.0
        BayAddress,    // added in Xrio 3.09.0
        ProtectedObjectName, // added in Xrio 3.09.0
        Phases,        // added in Xrio 3.09.0
        Fnom,          // added in Xrio 3.09.0
        Vnom,          // added in Xrio 3.09.0
        Vprimll,       // added in Xrio 3.09.0
        Inom,          // added in Xrio 3.09.0
        Iprim,         // added in Xrio 3.09.0
        Vlnvn,         // added in Xrio 3.09.0
        Ininom,        // added in Xrio 3.09.0
        Vmaxll,        // added in Xrio 3.09.0
        Imax,          // added in Xrio 3.09.0
        DebounceTime,  // added in Xrio 3.09.0
        DeglitchTime,  // added in Xrio 3.09.0
        OverloadSupTime,// added in Xrio 3.09.0
    }
}
