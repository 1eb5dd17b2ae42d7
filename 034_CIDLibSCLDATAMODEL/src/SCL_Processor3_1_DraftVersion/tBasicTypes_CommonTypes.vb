' Defines the fixed value sets that typed fields of the SCL data model use when they are read from
' or written to XML with XmlSerializer. Each enum member maps to one text token: members carrying
' XmlEnum use that attribute's text, while members without it are written and matched by their own
' declared names, so renaming such a member changes the XML it accepts. Units and multipliers also
' carry a UIEnumElementDisplayText label that is kept apart from the serialized token. The enums
' share no state, and each one is used only through the field types that declare it.
Imports System.Xml.Serialization

Imports System.IO
Imports System.Xml.XPath

Namespace SCL_Processor3_1_DraftVersion

#Region "Types based in types.xsd"

#Region "- Basic data types for the ICD file"

#Region "---- Enumerations for Basic Types"


    ''' <summary>
    ''' Has no XmlEnum attributes, so the member names are the XML tokens. Set is a Visual Basic
    ''' keyword and needs brackets to be declared, but it is still serialized as the plain text Set.
    ''' </summary>
    Public Enum tValKindEnum
        Spec
        Conf
        RO
        [Set]
    End Enum

    ''' <summary>
    ''' Each member pairs a short XML symbol with a longer display label, and the member name
    ''' encodes quantity and unit for use in code. For example, Length_Meter is written as "m", and
    ''' reading "m" into a field of this type gives Length_Meter. The same "m" means Milli in
    ''' tUnitMultiplierEnum, so the meaning of a token depends on the declared type of the field
    ''' that holds it.
    ''' </summary>
    Public Enum tSIUnitEnum
        <XmlEnum("none")>
        <UIEnumElementDisplayText("Dimensionless")>
        None_Dimensionless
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
        ''' The token contains a non-ASCII degree sign, so the document's encoding has to keep that
        ''' character intact for the exact text match on read to succeed.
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
        <XmlEnum("T")>
        <UIEnumElementDisplayText("Tesla")>
        MagneticFluxDensity_Tesla
        <XmlEnum("W")>
        <UIEnumElementDisplayText("Watts")>
        Power_Watt
        <XmlEnum("Pa")>
        <UIEnumElementDisplayText("Pascals")>
        Pressure_Pascal
        <XmlEnum("m˛")>
        <UIEnumElementDisplayText("m˛")>
        Area_SquareMeter
        <XmlEnum("mł")>
        <UIEnumElementDisplayText("mł")>
        Volume_CubicMeter
        <XmlEnum("m/s")>
        <UIEnumElementDisplayText("m/s")>
        Velocity_MetersPerSecond
        <XmlEnum("m/s˛")>
        <UIEnumElementDisplayText("m/s˛")>
        Acceleration_MetersPerSecondSquared
        <XmlEnum("mł/s")>
        <UIEnumElementDisplayText("mł/s")>
        VolumetricFlowRate_CubicMetersPerSecond
        <XmlEnum("m/mł")>
        <UIEnumElementDisplayText("m/mł")>
        FuelEfficiency_MetersPerCubicMeter
        <XmlEnum("M")>
        <UIEnumElementDisplayText("M")>
        MomentOfMass_KilogramMeter
        <XmlEnum("kg/mł")>
        <UIEnumElementDisplayText("kg/mł")>
        Density_KilogramPerCubicMeter
        <XmlEnum("m˛/s")>
        <UIEnumElementDisplayText("m˛/s")>
        Viscosity_MeterSquarePerSecond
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
        ''' Here the display label is wordier than the serialized symbol "1/s". Edit the two
        ''' attributes separately depending on whether the UI text or the file format should change.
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
        <XmlEnum("W")>
        <UIEnumElementDisplayText("W")>
        RealPower_Watts
        <XmlEnum("VAr")>
        <UIEnumElementDisplayText("VAr")>
        ReactivePower_VoltAmpereReactive
        <XmlEnum("phi")>
        <UIEnumElementDisplayText("phi")>
        PhaseAngle_Degrees
        ''' <summary>
        ''' The token starts with a capital letter while the label is lower case. XmlSerializer
        ''' compares enum text exactly, so only "Cos(phi)" maps back to this member when reading.
        ''' </summary>
        <XmlEnum("Cos(phi)")>
        <UIEnumElementDisplayText("cos(phi)")>
        PowerFactor_Dimensionless
        <XmlEnum("Vs")>
        <UIEnumElementDisplayText("Volt Seconds")>
        VoltSeconds_VoltSeconds
        <XmlEnum("V˛")>
        <UIEnumElementDisplayText("V˛")>
        VoltsSquared_VoltSquare
        <XmlEnum("As")>
        <UIEnumElementDisplayText("Amp Seconds")>
        AmpSeconds_AmpSecond
        <XmlEnum("A˛")>
        <UIEnumElementDisplayText("A˛")>
        AmpsSquared_AmpSquareSecond
        <XmlEnum("A˛t")>
        <UIEnumElementDisplayText("A˛t")>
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
        <XmlEnum("V/Hz")>
        <UIEnumElementDisplayText("V/Hz")>
        MagneticFlux_VoltsPerHertz
        <XmlEnum("Hz/s")>
        <UIEnumElementDisplayText("Hertz/Second")>
        Frequency_HertzPerSecond
        <XmlEnum("char")>
        <UIEnumElementDisplayText("Char")>
        Character
        <XmlEnum("char/s")>
        <UIEnumElementDisplayText("Char/Second")>
        Char_CharPerSecond
        <XmlEnum("kgm˛")>
        <UIEnumElementDisplayText("kgm˛")>
        Density_KilogramPerMeterSquared
        <XmlEnum("dB")>
        <UIEnumElementDisplayText("dB")>
        Decibel
    End Enum

    ''' <summary>
    ''' The members are not declared in order of magnitude. Their underlying integer values follow
    ''' the order of declaration, so reordering them changes the numeric values but leaves the XML
    ''' tokens unchanged.
    ''' </summary>
    Public Enum tUnitMultiplierEnum
        <XmlEnum("")>
        <UIEnumElementDisplayText("None")>
        None
        <XmlEnum("m")>
        <UIEnumElementDisplayText("Milli")>
        Milli
        <XmlEnum("k")>
        <UIEnumElementDisplayText("Kilo")>
        Kilo
        <XmlEnum("M")>
        <UIEnumElementDisplayText("Mega")>
        Mega
        ''' <summary>
        ''' Uses the two-letter token "mu" rather than a single symbol, and reading matches only
        ''' that exact text.
        ''' </summary>
        <XmlEnum("mu")>
        <UIEnumElementDisplayText("Micro")>
        Micro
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
        <XmlEnum("c")>
        <UIEnumElementDisplayText("Centi")>
        Centi
        <XmlEnum("d")>
        <UIEnumElementDisplayText("Deci")>
        Deci
        ''' <summary>
        ''' Deca ("da") and Deci ("d") differ only in length. Because the match is on the whole
        ''' text, "da" never resolves to Deci.
        ''' </summary>
        <XmlEnum("da")>
        <UIEnumElementDisplayText("Deca")>
        Deca
        <XmlEnum("h")>
        <UIEnumElementDisplayText("Hecto")>
        Hecto
        <XmlEnum("G")>
        <UIEnumElementDisplayText("Giga")>
        Giga
        <XmlEnum("T")>
        <UIEnumElementDisplayText("Tera")>
        Tera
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

#End Region

#End Region

#End Region

#Region "Communication Enums"

#Region "- Communication Section"

#Region "---- Generic Types"

    ''' <summary>
    ''' The lower-case member names are the XML tokens themselves, so changing their case changes
    ''' what the serializer writes and which text it accepts.
    ''' </summary>
    Public Enum tSMVDeliveryEnum
        unicast
        multicast
        both
    End Enum

#End Region

#Region "---- GSE Type"

    ''' <summary>
    ''' A subset of tServiceSettingsEnum that leaves out Dyn. A field of this type cannot hold Dyn,
    ''' and XmlSerializer rejects Dyn in the XML because the text matches no member.
    ''' </summary>
    Public Enum tServiceSettingsNoDynEnum
        Conf
        Fix
    End Enum

#End Region

    ''' <summary>
    ''' The full set of service settings, including Dyn. Conf and Fix share their names with the
    ''' members of tServiceSettingsNoDynEnum, but the two types stay distinct and do not convert
    ''' implicitly.
    ''' </summary>
    Public Enum tServiceSettingsEnum
        Dyn
        Conf
        Fix
    End Enum

#Region "---- SMV Type"

    ''' <summary>
    ''' Has no XmlEnum attributes, so Poll, Report, GOOSE and SMV are matched exactly as declared,
    ''' upper case included.
    ''' </summary>
    Public Enum tServiceType
        Poll
        Report
        GOOSE
        SMV
    End Enum

    ''' <summary>
    ''' The member names are the XML tokens for the three sample-rate modes. Values outside these
    ''' names fail to deserialize.
    ''' </summary>
    Public Enum tSmpMod
        SmpPerPeriod
        SmpPerSec
        SecPerSmp
    End Enum

#End Region

#End Region

#Region "- Header Sections"

#Region "-- Sources for Oscillography"

#Region "--- Logical Nodes System and Optional"

    ''' <summary>
    ''' Each member name doubles as the logical-node class text written to XML, so a name here must
    ''' match the token used in the file exactly.
    ''' </summary>
    Public Enum tSystemLNGroupEnum
        LLN0
        LPHD
        LCCH
        LGOS
        LSVS
        LTIM
        LTMS
        LTRK
    End Enum

#End Region

#End Region

#End Region

#Region "- Substation Types"

#Region "-- Power System"

    ''' <summary>
    ''' Has exactly one member, so PTW is the only text a field of this type can accept or write.
    ''' </summary>
    Public Enum tTransformerWindingEnum
        PTW
    End Enum

#End Region

#End Region

#End Region

End Namespace
