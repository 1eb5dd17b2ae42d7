Imports System.Xml.Serialization
Imports SCL_Exporter.SCL_Exporter.SCL_Processor1_4
Imports SCL_Exporter.SCL_Exporter.SCL_Processor1_7


Namespace SCL_Exporter.SCL_Processor1_7
    ''' <summary>
    ''' Every named type here shares the SCL namespace. A type in any other namespace would not
    ''' match the elements of a configuration file. Files carry the XmlEnum spelling, not the member
    ''' name, so members can be renamed without changing what is read or written.
    ''' </summary>
    <Serializable, XmlType(Namespace:="http://www.iec.ch/61850/2003/SCL")>
    Public Enum tAssociationKindEnum
        <XmlEnum("pre-established")>
        <UIEnumElementDisplayText("Pre-Established")>
        PreEstablished

        <XmlEnum("predefined")>
        <UIEnumElementDisplayText("Pre-Defined")>
        PreDefined
    End Enum

    ''' <summary>
    ''' Each functional constraint is stored as a two-letter code and exposed as a descriptive
    ''' member. For example, an attribute value "MX" reads back as Measurands, and writing
    ''' StatusInformation emits "ST". The serializer compares these spellings case-sensitively, so a
    ''' value such as "mx" does not match any member and makes deserialization fail.
    ''' </summary>
    <Serializable, XmlType(Namespace:="http://www.iec.ch/61850/2003/SCL")>
    Public Enum tFCEnum
        ''' <summary>
        ''' The member name StatusInformation, the display text "Status" and the file spelling "ST"
        ''' all differ. Code can rename the member freely, but changing the XmlEnum string changes
        ''' the files that are read and written.
        ''' </summary>
        <XmlEnum("ST")>
        <UIEnumElementDisplayText("Status")>
        StatusInformation
        <XmlEnum("MX")>
        <UIEnumElementDisplayText("Measurands")>
        Measurands
        <XmlEnum("CO")>
        <UIEnumElementDisplayText("Control")>
        Control
        <XmlEnum("SP")>
        <UIEnumElementDisplayText("SetPoint")>
        SetPoint
        <XmlEnum("SG")>
        <UIEnumElementDisplayText("Setting Group")>
        SettingGroup
        <XmlEnum("SE")>
        <UIEnumElementDisplayText("Setting Group Editable")>
        SettingGroupEditable
        <XmlEnum("SV")>
        <UIEnumElementDisplayText("Substitution")>
        Substitution
        <XmlEnum("CF")>
        <UIEnumElementDisplayText("Configuration")>
        Configuration
        <XmlEnum("DC")>
        <UIEnumElementDisplayText("Description")>
        Description
        ''' <summary>
        ''' Members without explicit values are numbered from 0 in declaration order, so
        ''' ExtendedDefinition is 9. Moving or inserting members changes these integers but not the
        ''' XML spelling.
        ''' </summary>
        <XmlEnum("EX")>
        <UIEnumElementDisplayText("Extended Definition")>
        ExtendedDefinition
    End Enum

    ''' <summary>
    ''' The file spelling and the member name are identical here, so renaming a member still
    ''' requires keeping the XmlEnum string as it is.
    ''' </summary>
    <Serializable, XmlType(Namespace:="http://www.iec.ch/61850/2003/SCL")>
    Public Enum tGSEControlTypeEnum
        <XmlEnum("GSSE")>
        <UIEnumElementDisplayText("GSSE")>
        GSSE
        <XmlEnum("GOOSE")>
        <UIEnumElementDisplayText("GOOSE")>
        GOOSE
    End Enum

    ''' <summary>
    ''' This type is anonymous and has no namespace of its own. It is written as part of the element
    ''' that uses it rather than as a named schema type.
    ''' </summary>
    <Serializable, XmlTypeAttribute(AnonymousType:=True)>
    Public Enum tHeaderNameStructure
        ''' <summary>
        ''' XmlEnumAttribute and XmlEnum are the same attribute class, because Visual Basic lets the
        ''' Attribute suffix be dropped. A file value "FuncName" reads as FunctionName.
        ''' </summary>
        <XmlEnumAttribute("FuncName")>
        <UIEnumElementDisplayText("Functional Naming")>
        FunctionName
        <XmlEnumAttribute("IEDName")>
        <UIEnumElementDisplayText("IED Naming")>
        IEDName
    End Enum

    ''' <summary>
    ''' The single-letter phases are upper case, while "all" and "none" are lower case. Matching is
    ''' exact, so "ALL" or "None" in a file is rejected.
    ''' </summary>
    <Serializable, XmlType(Namespace:="http://www.iec.ch/61850/2003/SCL")>
    Public Enum tPhaseEnum
        ''' <summary>
        ''' "A" is also the ampere spelling in tSIUnitEnum. Each attribute value is read through its
        ''' own enum type, so the shared spelling does not clash.
        ''' </summary>
        <XmlEnum("A")>
        <UIEnumElementDisplayText("Phase A")>
        PhaseA
        <XmlEnum("B")>
        <UIEnumElementDisplayText("Phase B")>
        PhaseB
        <XmlEnum("C")>
        <UIEnumElementDisplayText("Phase C")>
        PhaseC
        <XmlEnum("N")>
        <UIEnumElementDisplayText("Phase N")>
        PhaseN
        <XmlEnum("all")>
        <UIEnumElementDisplayText("All Phases")>
        AllPhases
        ''' <summary>
        ''' NoPhases is the last member, with value 5, after the four single phases and AllPhases.
        ''' </summary>
        <XmlEnum("none")>
        <UIEnumElementDisplayText("No Phases")>
        NoPhases
    End Enum

    <Serializable, XmlType(Namespace:="http://www.iec.ch/61850/2003/SCL")>
    Public Enum tPhysicalConnectionPlugs
        <XmlEnum("RJ45")>
        <UIEnumElementDisplayText("RJ45")>
        RJ45
        ''' <summary>
        ''' "ST" is also a functional constraint code in tFCEnum. Each enum is read separately, so
        ''' the same spelling does not clash.
        ''' </summary>
        <XmlEnum("ST")>
        <UIEnumElementDisplayText("ST")>
        ST
    End Enum

    ''' <summary>
    ''' The file spelling "10BaseT" starts with a digit and cannot be an identifier, so the member
    ''' is named BaseT10. The display text "Electrical" is not used when matching file values.
    ''' </summary>
    <Serializable, XmlType(Namespace:="http://www.iec.ch/61850/2003/SCL")>
    Public Enum tPhysicalConnectionTypes
        <XmlEnum("10BaseT")>
        <UIEnumElementDisplayText("Electrical")>
        BaseT10
        <XmlEnum("FOC")>
        <UIEnumElementDisplayText("Fibre Optic")>
        FibreOptic
        <XmlEnum("Radio")>
        <UIEnumElementDisplayText("Radio")>
        Radio
    End Enum


    <Serializable, XmlType(Namespace:="http://www.iec.ch/61850/2003/SCL")>
    Public Enum tPreDefinedBasicTypes
        ''' <summary>
        ''' Boolean is a Visual Basic keyword, and VB identifiers ignore case, so BOOLEAN must be
        ''' bracketed to serve as a member name. The file spelling stays "BOOLEAN".
        ''' </summary>
        <XmlEnum("BOOLEAN")>
        <UIEnumElementDisplayText("Boolean")>
        [BOOLEAN]
        <XmlEnum("INT8")>
        <UIEnumElementDisplayText("8 Bit Integer")>
        INT8
        <XmlEnum("INT16")>
        <UIEnumElementDisplayText("16 Bit Integer")>
        INT16
        <XmlEnum("INT24")>
        <UIEnumElementDisplayText("24 Bit Integer")>
        INT24
        <XmlEnum("INT32")>
        <UIEnumElementDisplayText("32 Bit Integer")>
        INT32
        <XmlEnum("INT128")>
        <UIEnumElementDisplayText("128 Bit Integer")>
        INT128
        ''' <summary>
        ''' For unsigned types the U comes last in the file but first in the member name. For
        ''' example, writing UINT16 emits "INT16U", and reading "INT24U" gives UINT24.
        ''' </summary>
        <XmlEnum("INT8U")>
        <UIEnumElementDisplayText("8 Bit Unsigned Integer")>
        UINT8
        <XmlEnum("INT16U")>
        <UIEnumElementDisplayText("16 Bit Unsigned Integer")>
        UINT16
        <XmlEnum("INT24U")>
        <UIEnumElementDisplayText("24 Bit Unsigned Integer")>
        UINT24
        <XmlEnum("INT32U")>
        <UIEnumElementDisplayText("32 Bit Unsigned Integer")>
        UINT32
        <XmlEnum("FLOAT32")>
        <UIEnumElementDisplayText("32 Bit Floating Point")>
        FLOAT32
        <XmlEnum("FLOAT64")>
        <UIEnumElementDisplayText("64 Bit Floating Point")>
        FLOAT64
        ''' <summary>
        ''' "Enum" and "Struct" mean the value's type is described elsewhere in the file. They are
        ''' not sized primitives.
        ''' </summary>
        <XmlEnum("Enum")>
        <UIEnumElementDisplayText("Enumeration")>
        Enumeration
        ''' <summary>
        ''' "Dbpos" and "Tcmd" are mixed-case file spellings. They must appear in a file exactly as
        ''' written here.
        ''' </summary>
        <XmlEnum("Dbpos")>
        <UIEnumElementDisplayText("Double Point Position")>
        DoublePointPosition
        <XmlEnum("Tcmd")>
        <UIEnumElementDisplayText("Trip Command")>
        TripCommand
        <XmlEnum("Quality")>
        <UIEnumElementDisplayText("Quality")>
        Quality
        <XmlEnum("Timestamp")>
        <UIEnumElementDisplayText("Timestamp")>
        Timestamp
        ''' <summary>
        ''' The number in each string type is its maximum length in characters. For example,
        ''' VisString32 holds at most 32 characters.
        ''' </summary>
        <XmlEnum("VisString32")>
        <UIEnumElementDisplayText("32 Character Visible String")>
        VisibleString32
        <XmlEnum("VisString64")>
        <UIEnumElementDisplayText("64 Character Visible String")>
        VisibleString64
        <XmlEnum("VisString255")>
        <UIEnumElementDisplayText("255 Character Visible String")>
        VisibleString255
        <XmlEnum("Octet64")>
        <UIEnumElementDisplayText("64 Bit Octet")>
        Octet64
        ''' <summary>
        ''' Structure is a Visual Basic keyword, so the member is bracketed. Its file spelling is
        ''' the shorter "Struct".
        ''' </summary>
        <XmlEnum("Struct")>
        <UIEnumElementDisplayText("Structure")>
        [Structure]
        <XmlEnum("EntryTime")>
        <UIEnumElementDisplayText("Entry Time")>
        EntryTime
        ''' <summary>
        ''' The file spelling is "Unicode255" with a lower-case c, while the member is UniCode255.
        ''' Only the XmlEnum string is compared against the file.
        ''' </summary>
        <XmlEnum("Unicode255")>
        <UIEnumElementDisplayText("255 Character UniCode String")>
        UniCode255
    End Enum


End Namespace

Namespace SCL_Exporter.SCL_Processor1_4
    ''' <summary>
    ''' These enums are declared in the SCL_Processor1_4 namespace, while the ones above are in
    ''' SCL_Processor1_7. The Imports at the top bring both into scope, and both sets use the same
    ''' XML namespace, so the .NET namespace has no effect on the XML.
    ''' </summary>
    <Serializable, XmlType(Namespace:="http://www.iec.ch/61850/2003/SCL")>
    Public Enum tSIUnitEnum
        ''' <summary>
        ''' Each member name joins a quantity and a unit with an underscore, such as Length_Meter.
        ''' The file holds only the short symbol, so "none" reads as None_Dimensionless.
        ''' </summary>
        <XmlEnum("none")>
        <UIEnumElementDisplayText("Dimensionless")>
        None_Dimensionless
        ''' <summary>
        ''' "m" is also the Milli spelling in tUnitMultiplierEnum, and each enum is read separately.
        ''' As a worked case, Milli with Length_Meter and a stored value of 2 stands for 0.002
        ''' metres.
        ''' </summary>
        <XmlEnum("m")>
        <UIEnumElementDisplayText("Metres")>
        Length_Meter
        <XmlEnum("kg")>
        <UIEnumElementDisplayText("Kilograms")>
        Mass_Kilogram
        <XmlEnum("s")>
        <UIEnumElementDisplayText("Seconds")>
        Time_Second
        <XmlEnum("A")>
        <UIEnumElementDisplayText("Amps")>
        Current_Ampere
        <XmlEnum("K")>
        <UIEnumElementDisplayText("Kelvin")>
        Temperature_Kelvin
        <XmlEnum("mol")>
        <UIEnumElementDisplayText("Moles")>
        AmountOfSubstance_Mole
        <XmlEnum("cd")>
        <UIEnumElementDisplayText("Candelas")>
        LuminousIntensity_Candela
        ''' <summary>
        ''' Two members describe plane angle. "deg" gives PlaneAngle_Degrees and "rad" gives
        ''' PlaneAngle_Radian, so the unit chosen decides how the number is scaled.
        ''' </summary>
        <XmlEnum("deg")>
        <UIEnumElementDisplayText("Degrees")>
        PlaneAngle_Degrees
        <XmlEnum("rad")>
        <UIEnumElementDisplayText("Radians")>
        PlaneAngle_Radian
        <XmlEnum("sr")>
        <UIEnumElementDisplayText("Steradians")>
        SolidAngle_Steradian
        <XmlEnum("Gy")>
        <UIEnumElementDisplayText("Grays")>
        AbsorbedDose_Gray
        <XmlEnum("Bq")>
        <UIEnumElementDisplayText("Becquerel")>
        Activity_Becquerel
        ''' <summary>
        ''' The degree sign and the superscripts in later entries are part of the XML spelling and
        ''' must match the file exactly.
        ''' </summary>
        <XmlEnum("°C")>
        <UIEnumElementDisplayText("°C")>
        RelativeTemperature_DegreesCelsius
        <XmlEnum("Sv")>
        <UIEnumElementDisplayText("Sieverts")>
        DoseEquivalent_Sievert
        <XmlEnum("F")>
        <UIEnumElementDisplayText("Farads")>
        ElectricCapacitance_Farad
        <XmlEnum("C")>
        <UIEnumElementDisplayText("Coulombs")>
        ElectricCharge_Coulomb
        <XmlEnum("S")>
        <UIEnumElementDisplayText("Siemens")>
        ElectricConductance_Siemens
        <XmlEnum("H")>
        <UIEnumElementDisplayText("Henrys")>
        ElectricInductance_Henry
        <XmlEnum("V")>
        <UIEnumElementDisplayText("Volts")>
        ElectricPotential_Volt
        ''' <summary>
        ''' Resistance is spelled out as "ohm" in the file rather than written as a symbol.
        ''' </summary>
        <XmlEnum("ohm")>
        <UIEnumElementDisplayText("Ohms")>
        ElectricResistance_Ohm
        <XmlEnum("J")>
        <UIEnumElementDisplayText("Joules")>
        Energy_Joule
        <XmlEnum("N")>
        <UIEnumElementDisplayText("Newtons")>
        Force_Newton
        <XmlEnum("Hz")>
        <UIEnumElementDisplayText("Hertz")>
        Frequency_Hertz
        <XmlEnum("lx")>
        <UIEnumElementDisplayText("Lux")>
        Illuminance_Lux
        <XmlEnum("Lm")>
        <UIEnumElementDisplayText("Lumens")>
        LuminousFlux_Lumen
        <XmlEnum("Wb")>
        <UIEnumElementDisplayText("Webers")>
        MagneticFlux_Weber
        ''' <summary>
        ''' "T" is Tesla here and Tera in tUnitMultiplierEnum. Likewise "M" is
        ''' MomentOfMass_KilogramMeter here and Mega there.
        ''' </summary>
        <XmlEnum("T")>
        <UIEnumElementDisplayText("Tesla")>
        MagneticFluxDensity_Tesla
        ''' <summary>
        ''' "W" reads as Power_Watt. A separate member further down uses the spelling "Watts". A
        ''' file value is matched against the XmlEnum and not the display text, so each spelling
        ''' leads to one member only.
        ''' </summary>
        <XmlEnum("W")>
        <UIEnumElementDisplayText("Watts")>
        Power_Watt
        <XmlEnum("Pa")>
        <UIEnumElementDisplayText("Pascals")>
        Pressure_Pascal
        <XmlEnum("m²")>
        <UIEnumElementDisplayText("m²")>
        Area_SquareMeter
        <XmlEnum("m³")>
        <UIEnumElementDisplayText("m³")>
        Volume_CubicMeter
        <XmlEnum("m/s")>
        <UIEnumElementDisplayText("m/s")>
        Velocity_MetersPerSecond
        <XmlEnum("m/s²")>
        <UIEnumElementDisplayText("m/s²")>
        Acceleration_MetersPerSecondSquared
        <XmlEnum("m³/s")>
        <UIEnumElementDisplayText("m³/s")>
        VolumetricFlowRate_CubicMetersPerSecond
        <XmlEnum("m/m³")>
        <UIEnumElementDisplayText("m/m³")>
        FuelEfficiency_MetersPerCubicMeter
        <XmlEnum("M")>
        <UIEnumElementDisplayText("M")>
        MomentOfMass_KilogramMeter
        <XmlEnum("kg/m³")>
        <UIEnumElementDisplayText("kg/m³")>
        Density_KilogramPerCubicMeter
        <XmlEnum("m²/s")>
        <UIEnumElementDisplayText("m²/s")>
        Viscosity_MeterSquarePerSecond
        ''' <summary>
        ''' This spelling contains a space between "m" and "K". The space is part of the comparison,
        ''' so "W/mK" does not match.
        ''' </summary>
        <XmlEnum("W/m K")>
        <UIEnumElementDisplayText("W/m K")>
        ThermalConductivity_WattPerMeterKelvin
        <XmlEnum("J/K")>
        <UIEnumElementDisplayText("J/K")>
        HeatCapacity_JoulePerKelvin
        <XmlEnum("ppm")>
        <UIEnumElementDisplayText("ppm")>
        Concentration_PartsPerMillion
        ''' <summary>
        ''' The file spelling is "1/s", while the display text reads "Rotations/Second". Writing
        ''' RotationalSpeed_RotationsPerSecond emits "1/s".
        ''' </summary>
        <XmlEnum("1/s")>
        <UIEnumElementDisplayText("Rotations/Second")>
        RotationalSpeed_RotationsPerSecond
        <XmlEnum("rad/s")>
        <UIEnumElementDisplayText("rad/s")>
        AngularVelocity_RadianPerSecond
        <XmlEnum("VA")>
        <UIEnumElementDisplayText("VA")>
        ApparentPower_VoltAmpere
        ''' <summary>
        ''' The file spelling "Watts" selects RealPower_Watts, and its display text is "W". This is
        ''' the reverse of Power_Watt, whose file spelling is "W" and whose display text is "Watts".
        ''' </summary>
        <XmlEnum("Watts")>
        <UIEnumElementDisplayText("W")>
        RealPower_Watts
        <XmlEnum("VAr")>
        <UIEnumElementDisplayText("VAr")>
        ReactivePower_VoltAmpereReactive
        <XmlEnum("theta")>
        <UIEnumElementDisplayText("theta")>
        PhaseAngle_Degrees
        ''' <summary>
        ''' The XML spelling and the display text both start with a lower-case c.
        ''' Only the XmlEnum value is read or written.
        ''' </summary>
        <XmlEnum("cos(theta)")>
        <UIEnumElementDisplayText("cos(theta)")>
        PowerFactor_Dimensionless
        <XmlEnum("Vs")>
        <UIEnumElementDisplayText("Volt Seconds")>
        VoltSeconds_VoltSeconds
        <XmlEnum("V²")>
        <UIEnumElementDisplayText("V²")>
        VoltsSquared_VoltSquare
        <XmlEnum("As")>
        <UIEnumElementDisplayText("Amp Seconds")>
        AmpSeconds_AmpSecond
        ''' <summary>
        ''' AmpsSquared_AmpSquareSecond and AmpsSquaredTime_AmpSquareSecond share a suffix in their
        ''' names. They are told apart in the file only by "A²" versus "A²t".
        ''' </summary>
        <XmlEnum("A²")>
        <UIEnumElementDisplayText("A²")>
        AmpsSquared_AmpSquareSecond
        <XmlEnum("A²t")>
        <UIEnumElementDisplayText("A²t")>
        AmpsSquaredTime_AmpSquareSecond
        <XmlEnum("VAh")>
        <UIEnumElementDisplayText("VAh")>
        ApparentEnergy_VoltAmpereHours
        <XmlEnum("Wh")>
        <UIEnumElementDisplayText("Wh")>
        RealEnergy_WattHours
        <XmlEnum("VArh")>
        <UIEnumElementDisplayText("VArh")>
        ReactiveEnergy_VoltAmpereReactiveHours
        ''' <summary>
        ''' "V/Hz" maps to a member named MagneticFlux_VoltsPerHertz. It is distinct from
        ''' MagneticFlux_Weber, whose file spelling is "Wb".
        ''' </summary>
        <XmlEnum("V/Hz")>
        <UIEnumElementDisplayText("V/Hz")>
        MagneticFlux_VoltsPerHertz
        <XmlEnum("b/s")>
        <UIEnumElementDisplayText("Bits/Second")>
        BitRate_BitsPerSecond
    End Enum

    <Serializable, XmlType(Namespace:="http://www.iec.ch/61850/2003/SCL")>
    Public Enum tServiceSettingsEnum
        ''' <summary>
        ''' This member carries no XmlEnum and no display text. It is ordinary member value 0, so a
        ''' new or unset tServiceSettingsEnum field holds it, and the serializer writes it under its
        ''' member name.
        ''' </summary>
        XmlIgnoreAttribute
        ''' <summary>
        ''' Because the unattributed member above takes value 0, Dynamic is 1, Configurable is 2 and
        ''' Fix is 3. A freshly created field of this type therefore does not hold Dynamic.
        ''' </summary>
        <XmlEnum("Dyn")>
        <UIEnumElementDisplayText("Dynamic")>
        Dynamic
        ''' <summary>
        ''' "Conf" is also the Configuration spelling in tValKindEnum. Each attribute is read
        ''' through its own enum type, so the same text maps to different members.
        ''' </summary>
        <XmlEnum("Conf")>
        <UIEnumElementDisplayText("Configurable")>
        Configurable
        <XmlEnum("Fix")>
        <UIEnumElementDisplayText("Fixed")>
        Fix
    End Enum

    ''' <summary>
    ''' Prefixes are declared from smallest to largest, so the integer values rise with the power of
    ''' ten. The integer is not the exponent: Yocto is 0, None is 10 and Kilo is 13, although Kilo
    ''' stands for a factor of 1000.
    ''' </summary>
    <Serializable, XmlType(Namespace:="http://www.iec.ch/61850/2003/SCL")>
    Public Enum tUnitMultiplierEnum
        <XmlEnum("y")>
        <UIEnumElementDisplayText("Yocto")>
        Yocto
        <XmlEnum("z")>
        <UIEnumElementDisplayText("Zepto")>
        Zepto
        <XmlEnum("a")>
        <UIEnumElementDisplayText("Atto")>
        Atto
        <XmlEnum("f")>
        <UIEnumElementDisplayText("Femto")>
        Femto
        <XmlEnum("p")>
        <UIEnumElementDisplayText("Pico")>
        Pico
        <XmlEnum("n")>
        <UIEnumElementDisplayText("Nano")>
        Nano
        ''' <summary>
        ''' The serializer matches this spelling character for character on read. A look-alike
        ''' character in a file is rejected as an invalid value.
        ''' </summary>
        <XmlEnum("μ")>
        <UIEnumElementDisplayText("Micro")>
        Micro
        <XmlEnum("m")>
        <UIEnumElementDisplayText("Milli")>
        Milli
        <XmlEnum("c")>
        <UIEnumElementDisplayText("Centi")>
        Centi
        <XmlEnum("d")>
        <UIEnumElementDisplayText("Deci")>
        Deci
        ''' <summary>
        ''' None sits between Deci and Deca, at integer value 10, which keeps the smaller and larger
        ''' prefixes on either side of it.
        ''' </summary>
        <XmlEnum("")>
        <UIEnumElementDisplayText("None")>
        None
        <XmlEnum("da")>
        <UIEnumElementDisplayText("Deca")>
        Deca
        <XmlEnum("h")>
        <UIEnumElementDisplayText("Hecto")>
        Hecto
        ''' <summary>
        ''' For example, Kilo with unit V and a stored value of 1.5 stands for 1500 volts.
        ''' </summary>
        <XmlEnum("k")>
        <UIEnumElementDisplayText("Kilo")>
        Kilo
        <XmlEnum("M")>
        <UIEnumElementDisplayText("Mega")>
        Mega
        <XmlEnum("G")>
        <UIEnumElementDisplayText("Giga")>
        Giga
        <XmlEnum("T")>
        <UIEnumElementDisplayText("Tera")>
        Tera
        ''' <summary>
        ''' The file spelling "P" and the member name Petra are both used as written. Code and files
        ''' refer to this member only by them.
        ''' </summary>
        <XmlEnum("P")>
        <UIEnumElementDisplayText("Petra")>
        Petra
        <XmlEnum("E")>
        <UIEnumElementDisplayText("Exa")>
        Exa
        <XmlEnum("Z")>
        <UIEnumElementDisplayText("Zetta")>
        Zetta
        <XmlEnum("Y")>
        <UIEnumElementDisplayText("Yotta")>
        Yotta
    End Enum


    ''' <summary>
    ''' The four kinds are stored as short codes "Spec", "Conf", "RO" and "Set", and read back as
    ''' the descriptive members listed here.
    ''' </summary>
    <Serializable, XmlType(Namespace:="http://www.iec.ch/61850/2003/SCL")>
    Public Enum tValKindEnum
        <XmlEnum("Spec")>
        <UIEnumElementDisplayText("Specification")>
        Specification

        <XmlEnum("Conf")>
        <UIEnumElementDisplayText("Configuration")>
        Configuration

        ''' <summary>
        ''' The brackets escape the ReadOnly keyword so that it can be used as a member name.
        ''' </summary>
        <XmlEnum("RO")>
        <UIEnumElementDisplayText("Read Only")>
        [ReadOnly]

        <XmlEnum("Set")>
        <UIEnumElementDisplayText("Setting")>
        Setting

    End Enum

End Namespace

Namespace SCL_Exporter.SCL_Processor1_7
    ''' <summary>
    ''' Each device type is a three-letter upper-case code in the file. The member name is the
    ''' spelled-out equipment name, such as "CBR" for CircuitBreaker.
    ''' </summary>
    <Serializable, XmlType(Namespace:="http://www.iec.ch/61850/2003/SCL")>
    Public Enum tPrimaryApparatusDeviceTypesEnum
        <XmlEnum("CBR")>
        <UIEnumElementDisplayText("Circuit Breaker")>
        CircuitBreaker
        ''' <summary>
        ''' This one code covers both disconnectors and earthing switches. Nothing in the XML
        ''' separates the two.
        ''' </summary>
        <XmlEnum("DIS")>
        <UIEnumElementDisplayText("Disconnecter/Earthing Switch")>
        Disconnecter
        <XmlEnum("VTR")>
        <UIEnumElementDisplayText("Voltage Transformer")>
        VoltageTransformer
        <XmlEnum("CTR")>
        <UIEnumElementDisplayText("Current Transformer")>
        CurrentTransformer
        ''' <summary>
        ''' "PTW" (one transformer winding) and "PTR" (the whole transformer) are separate members
        ''' that differ in their final letter.
        ''' </summary>
        <XmlEnum("PTW")>
        <UIEnumElementDisplayText("Power Transformer Winding")>
        PowerTransformerWinding
        <XmlEnum("PTR")>
        <UIEnumElementDisplayText("Power Transformer")>
        PowerTransformer
        <XmlEnum("LTC")>
        <UIEnumElementDisplayText("Load Tap Changer")>
        LoadTapChanger
        <XmlEnum("GEN")>
        <UIEnumElementDisplayText("Generator")>
        Generator
        <XmlEnum("CAP")>
        <UIEnumElementDisplayText("Capacitor Bank")>
        CapacitorBank
        <XmlEnum("REA")>
        <UIEnumElementDisplayText("Reactor")>
        Reactor
        <XmlEnum("CON")>
        <UIEnumElementDisplayText("Converter")>
        Converter
        <XmlEnum("MOT")>
        <UIEnumElementDisplayText("Motor")>
        Motor
        <XmlEnum("EFN")>
        <UIEnumElementDisplayText("Earth Fault Neutralizer")>
        EarthFaultNeutralizer
        <XmlEnum("PSH")>
        <UIEnumElementDisplayText("Power Shunt")>
        PowerShunt
        <XmlEnum("AXN")>
        <UIEnumElementDisplayText("Auxiliary Network")>
        AuxiliaryNetwork
        <XmlEnum("BAT")>
        <UIEnumElementDisplayText("Battery")>
        Battery
        <XmlEnum("BSH")>
        <UIEnumElementDisplayText("Bushing")>
        Bushing
        <XmlEnum("CAB")>
        <UIEnumElementDisplayText("Power Cable")>
        PowerCable
        <XmlEnum("GIL")>
        <UIEnumElementDisplayText("Gas Insulated Line")>
        GasInsulatedLine
        <XmlEnum("LIN")>
        <UIEnumElementDisplayText("Power Overhead Line")>
        PowerOverheadLine
        <XmlEnum("RRC")>
        <UIEnumElementDisplayText("Rotating Reactive Component")>
        RotatingReactiveComponent
        <XmlEnum("SAR")>
        <UIEnumElementDisplayText("Surge Arrestor")>
        SurgeArrestor
        ''' <summary>
        ''' "TCF" and "TCR" share the TC prefix and differ in the last letter, giving the frequency
        ''' converter and the reactive component respectively.
        ''' </summary>
        <XmlEnum("TCF")>
        <UIEnumElementDisplayText("Thyristor Controlled Frequency Converter")>
        ThyristorControlledFrequencyConverter
        <XmlEnum("TCR")>
        <UIEnumElementDisplayText("Thyristor Controlled Reactive Component")>
        ThyristorControlledReactiveComponent
        ''' <summary>
        ''' InfeedingLine is the last member, so its integer value equals the number of members
        ''' before it. Any member added above it shifts that number but not its "IFL" spelling.
        ''' </summary>
        <XmlEnum("IFL")>
        <UIEnumElementDisplayText("Infeeding Line")>
        InfeedingLine
    End Enum
End Namespace
