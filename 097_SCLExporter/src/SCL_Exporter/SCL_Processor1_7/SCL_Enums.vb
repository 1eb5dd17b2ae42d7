' Defines four enumerations that XmlSerializer uses to read and write SCL unit, unit multiplier,
' service-setting and value-kind values in the SCL namespace. Each member's XmlEnumAttribute gives
' the exact text written to or matched from the XML, while UIEnumElementDisplayText gives a
' separate label for display, so the two can differ: RealPower_Watts is written as "Watts" but
' shown as "W". A member with no XmlEnumAttribute, such as the first member of
' tServiceSettingsEnum, is written under its own member name. Members carry no explicit values, so
' they are numbered from zero in declaration order. Text matching is exact and case-sensitive, and
' XML text that matches no member makes deserialization fail.
Option Strict Off
Option Explicit On

Imports System.Xml.Serialization


Namespace SCL_Exporter.SCL_Processor1_7
    '
    '   This file defines the enumerations that can be used to
    '   serialise to and from an SCL v1.x file.

    <System.Serializable(), _
      System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.iec.ch/61850/2003/SCL")> _
    Public Enum tSIUnitEnum
        ''' <summary>
        ''' Numbering starts here at zero, so None_Dimensionless, written as "none", is the value an
        ''' unassigned unit field holds. Inserting or reordering members shifts every later value
        ''' and changes what any integer-stored or binary-serialized unit means. Only case separates
        ''' several members: "m" is metres but "M" is MomentOfMass_KilogramMeter, and "s" is seconds
        ''' but "S" is siemens. "C" is coulombs, while "°C" is Celsius. Power_Watt ("W") and
        ''' RealPower_Watts ("Watts") are separate members with different XML text, so files using
        ''' either spelling read back as different members.
        ''' </summary>
        <System.Xml.Serialization.XmlEnumAttribute("none"), _
       UIEnumElementDisplayText("Dimensionless")> _
        None_Dimensionless

        ''' <remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("m"), _
        UIEnumElementDisplayText("Metres")> _
        Length_Meter

        ''' <remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("kg"), _
        UIEnumElementDisplayText("Kilograms")> _
        Mass_Kilogram

        ''' <remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("s"), _
        UIEnumElementDisplayText("Seconds")> _
        Time_Second

        ''' <remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("A"), _
           UIEnumElementDisplayText("Amps")> _
        Current_Ampere

        ''' <remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("K"), _
        UIEnumElementDisplayText("Kelvin")> _
        Temperature_Kelvin

        ''' <remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("mol"), _
         UIEnumElementDisplayText("Moles")> _
        AmountOfSubstance_Mole

        ''' <remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("cd"), _
             UIEnumElementDisplayText("Candelas")> _
        LuminousIntensity_Candela

        ''' <remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("deg"), _
            UIEnumElementDisplayText("Degrees")> _
        PlaneAngle_Degrees

        ''' <remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("rad"), _
     UIEnumElementDisplayText("Radians")> _
        PlaneAngle_Radian

        ''' <remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("sr"), _
  UIEnumElementDisplayText("Steradians")> _
        SolidAngle_Steradian

        ''' <remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("Gy"), _
   UIEnumElementDisplayText("Grays")> _
        AbsorbedDose_Gray

        ''' <remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("Bq"), _
   UIEnumElementDisplayText("Becquerel")> _
        Activity_Becquerel

        ''' <remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("°C"), _
             UIEnumElementDisplayText("°C")> _
        RelativeTemperature_DegreesCelsius

        ''' <remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("Sv"), _
     UIEnumElementDisplayText("Sieverts")> _
        DoseEquivalent_Sievert

        ''' <remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("F"), _
UIEnumElementDisplayText("Farads")> _
        ElectricCapacitance_Farad

        ''' <remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("C"), _
     UIEnumElementDisplayText("Coulombs")> _
        ElectricCharge_Coulomb

        ''' <remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("S"), _
   UIEnumElementDisplayText("Siemens")> _
        ElectricConductance_Siemens

        ''' <remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("H"), _
        UIEnumElementDisplayText("Henrys")> _
        ElectricInductance_Henry

        ''' <remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("V"), _
   UIEnumElementDisplayText("Volts")> _
        ElectricPotential_Volt

        ''' <remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("ohm"), _
 UIEnumElementDisplayText("Ohms")> _
        ElectricResistance_Ohm

        ''' <remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("J"), _
     UIEnumElementDisplayText("Joules")> _
        Energy_Joule

        ''' <remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("N"), _
        UIEnumElementDisplayText("Newtons")> _
        Force_Newton

        ''' <remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("Hz"), _
       UIEnumElementDisplayText("Hertz")> _
        Frequency_Hertz

        ''' <remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("lx"), _
UIEnumElementDisplayText("Lux")> _
        Illuminance_Lux

        ''' <remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("Lm"), _
         UIEnumElementDisplayText("Lumens")> _
        LuminousFlux_Lumen

        ''' <remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("Wb"), _
     UIEnumElementDisplayText("Webers")> _
        MagneticFlux_Weber

        ''' <remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("T"), _
   UIEnumElementDisplayText("Tesla")> _
        MagneticFluxDensity_Tesla

        ''' <remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("W"), _
      UIEnumElementDisplayText("Watts")> _
        Power_Watt

        ''' <remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("Pa"), _
     UIEnumElementDisplayText("Pascals")> _
        Pressure_Pascal

        ''' <remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("m²"), _
     UIEnumElementDisplayText("m²")> _
        Area_SquareMeter

        ''' <remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("m³"), _
     UIEnumElementDisplayText("m³")> _
        Volume_CubicMeter

        ''' <remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("m/s"), _
     UIEnumElementDisplayText("m/s")> _
        Velocity_MetersPerSecond

        ''' <remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("m/s²"), _
     UIEnumElementDisplayText("m/s²")> _
        Acceleration_MetersPerSecondSquared

        ''' <remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("m³/s"), _
     UIEnumElementDisplayText("m³/s")> _
        VolumetricFlowRate_CubicMetersPerSecond

        ''' <remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("m/m³"), _
     UIEnumElementDisplayText("m/m³")> _
        FuelEfficiency_MetersPerCubicMeter

        ''' <remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("M"), _
     UIEnumElementDisplayText("M")> _
        MomentOfMass_KilogramMeter

        ''' <remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("kg/m³"), _
     UIEnumElementDisplayText("kg/m³")> _
        Density_KilogramPerCubicMeter

        ''' <remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("m²/s"), _
     UIEnumElementDisplayText("m²/s")> _
        Viscosity_MeterSquarePerSecond

        ''' <remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("W/m K"), _
     UIEnumElementDisplayText("W/m K")> _
        ThermalConductivity_WattPerMeterKelvin

        ''' <remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("J/K"), _
     UIEnumElementDisplayText("J/K")> _
        HeatCapacity_JoulePerKelvin

        ''' <remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("ppm"), _
     UIEnumElementDisplayText("ppm")> _
        Concentration_PartsPerMillion

        ''' <remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("1/s"), _
             UIEnumElementDisplayText("Rotations/Second")> _
        RotationalSpeed_RotationsPerSecond

        ''' <remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("rad/s"), _
     UIEnumElementDisplayText("rad/s")> _
        AngularVelocity_RadianPerSecond

        ''' <remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("VA"), _
     UIEnumElementDisplayText("VA")> _
        ApparentPower_VoltAmpere

        ''' <remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("Watts"), _
     UIEnumElementDisplayText("W")> _
        RealPower_Watts

        ''' <remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("VAr"), _
     UIEnumElementDisplayText("VAr")> _
        ReactivePower_VoltAmpereReactive

        ''' <remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("theta"), _
     UIEnumElementDisplayText("theta")> _
        PhaseAngle_Degrees

        ''' <remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("cos(theta)"), _
     UIEnumElementDisplayText("cos(theta)")> _
        PowerFactor_Dimensionless

        ''' <remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("Vs"), _
          UIEnumElementDisplayText("Volt Seconds")> _
        VoltSeconds_VoltSeconds

        ''' <remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("V²"), _
         UIEnumElementDisplayText("V²")> _
        VoltsSquared_VoltSquare

        ''' <remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("As"), _
          UIEnumElementDisplayText("Amp Seconds")> _
        AmpSeconds_AmpSecond

        ''' <remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("A²"), _
         UIEnumElementDisplayText("A²")> _
        AmpsSquared_AmpSquareSecond

        ''' <remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("A²t"), _
         UIEnumElementDisplayText("A²t")> _
        AmpsSquaredTime_AmpSquareSecond

        ''' <remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("VAh"), _
         UIEnumElementDisplayText("VAh")> _
        ApparentEnergy_VoltAmpereHours

        ''' <remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("Wh"), _
         UIEnumElementDisplayText("Wh")> _
        RealEnergy_WattHours

        ''' <remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("VArh"), _
         UIEnumElementDisplayText("VArh")> _
        ReactiveEnergy_VoltAmpereReactiveHours

        ''' <remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("V/Hz"), _
  UIEnumElementDisplayText("V/Hz")> _
        MagneticFlux_VoltsPerHertz

        ''' <remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("b/s"), _
    UIEnumElementDisplayText("Bits/Second")> _
        BitRate_BitsPerSecond
    End Enum

    ''' <remarks/>
    <System.Serializable(), _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.iec.ch/61850/2003/SCL")> _
    Public Enum tServiceSettingsEnum

        ''' <remarks/>
        XmlIgnoreAttribute

        ''' <remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("Dyn"), _
        UIEnumElementDisplayText("Dynamic")> _
        Dynamic

        ''' <remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("Conf"), _
             UIEnumElementDisplayText("Configurable")> _
        Configurable

        ''' <remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("Fix"), _
     UIEnumElementDisplayText("Fixed")> _
        Fix
    End Enum

    ''' <remarks/>
    <System.Serializable(), _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.iec.ch/61850/2003/SCL")> _
    Public Enum tUnitMultiplierEnum
        ''' <summary>
        ''' Yocto takes value zero here, and None comes eleventh with value 10, so a multiplier
        ''' field left unassigned holds Yocto rather than None. Code that wants no multiplier must
        ''' assign None. Some letter texts also appear in tSIUnitEnum: "m" is milli here but metres
        ''' there, "M" is mega versus MomentOfMass, and "T" is tera versus tesla. They do not
        ''' conflict because each enum is matched on its own. Within this enum, case alone tells "m"
        ''' milli from "M" mega and "p" pico from "P" Petra.
        ''' </summary>
        <System.Xml.Serialization.XmlEnumAttribute("y"), _
        UIEnumElementDisplayText("Yocto")> _
        Yocto

        ''' <remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("z"), _
        UIEnumElementDisplayText("Zepto")> _
        Zepto

        ''' <remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("a"), _
       UIEnumElementDisplayText("Atto")> _
        Atto

        ''' <remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("f"), _
    UIEnumElementDisplayText("Femto")> _
        Femto

        ''' <remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("p"), _
        UIEnumElementDisplayText("Pico")> _
        Pico

        ''' <remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("n"), _
        UIEnumElementDisplayText("Nano")> _
        Nano

        ''' <remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("μ"), _
   UIEnumElementDisplayText("Micro")> _
        Micro

        ''' <remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("m"), _
        UIEnumElementDisplayText("Milli")> _
        Milli

        ''' <remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("c"), _
        UIEnumElementDisplayText("Centi")> _
        Centi

        ''' <remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("d"), _
           UIEnumElementDisplayText("Deci")> _
        Deci

        ''' <remarks/>
        <System.Xml.Serialization.XmlEnumAttribute(""), _
          UIEnumElementDisplayText("None")> _
        None

        ''' <remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("da"), _
       UIEnumElementDisplayText("Deca")> _
        Deca

        ''' <remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("h"), _
        UIEnumElementDisplayText("Hecto")> _
        Hecto

        ''' <remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("k"), _
         UIEnumElementDisplayText("Kilo")> _
        Kilo

        ''' <remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("M"), _
         UIEnumElementDisplayText("Mega")> _
        Mega

        ''' <remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("G"), _
         UIEnumElementDisplayText("Giga")> _
        Giga

        ''' <remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("T"), _
          UIEnumElementDisplayText("Tera")> _
        Tera

        ''' <remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("P"), _
         UIEnumElementDisplayText("Petra")> _
        Petra

        ''' <remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("E"), _
         UIEnumElementDisplayText("Exa")> _
        Exa

        ''' <remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("Z"), _
          UIEnumElementDisplayText("Zetta")> _
        Zetta

        ''' <remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("Y"), _
          UIEnumElementDisplayText("Yotta")> _
        Yotta
    End Enum

    ''' <remarks/>
    <System.Serializable(), System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.iec.ch/61850/2003/SCL")> _
    Public Enum tValKindEnum

        ''' <remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("Spec"), _
        UIEnumElementDisplayText("Specification")> _
        Specification

        ''' <remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("Conf"), _
          UIEnumElementDisplayText("Configuration")> _
        Configuration

        ''' <remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("RO"), _
         UIEnumElementDisplayText("Read Only")> _
        [ReadOnly]

        ''' <remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("Set"), _
         UIEnumElementDisplayText("Setting")> _
        Setting
    End Enum


End Namespace
