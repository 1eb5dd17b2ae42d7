' Lists the kinds of primary apparatus device as three-letter tokens, and XmlSerializer maps each
' token to a member with a readable name and a UI label. Members get implicit integer values from
' their order, starting at zero. Inserting or reordering members changes any stored numeric value,
' while the XML tokens stay the same.
Imports System.Xml.Serialization

Namespace SCL_Exporter.SCL_Processor1_4
<System.SerializableAttribute(), _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.iec.ch/61850/2003/SCL")> _
Public Enum tPrimaryApparatusDeviceTypesEnum
    ''' <summary>
    ''' CircuitBreaker has the value zero, so an unassigned field of this type holds CircuitBreaker.
    ''' </summary>
    <System.Xml.Serialization.XmlEnumAttribute("CBR"), UIEnumElementDisplayText("Circuit Breaker")> CircuitBreaker

    ''' <summary>
    ''' One member covers both disconnecters and earthing switches, so both serialize as DIS and
    ''' cannot be told apart after a round trip.
    ''' </summary>
    <System.Xml.Serialization.XmlEnumAttribute("DIS"), UIEnumElementDisplayText("Disconnecter/Earthing Switch")> Disconnecter

    <System.Xml.Serialization.XmlEnumAttribute("VTR"), UIEnumElementDisplayText("Voltage Transformer")> VoltageTransformer

    <System.Xml.Serialization.XmlEnumAttribute("CTR"), UIEnumElementDisplayText("Current Transformer")> CurrentTransformer

    ''' <summary>
    ''' The winding and the whole transformer are separate tokens, PTW and PTR, which differ only in
    ''' their last letter, as do TCF and TCR below.
    ''' </summary>
    <System.Xml.Serialization.XmlEnumAttribute("PTW"), UIEnumElementDisplayText("Power Transformer Winding")> PowerTransformerWinding

    <System.Xml.Serialization.XmlEnumAttribute("PTR"), UIEnumElementDisplayText("Power Transformer")> PowerTransformer

    <System.Xml.Serialization.XmlEnumAttribute("LTC"), UIEnumElementDisplayText("Load Tap Changer")> LoadTapChanger

    <System.Xml.Serialization.XmlEnumAttribute("GEN"), UIEnumElementDisplayText("Generator")> Generator

    <System.Xml.Serialization.XmlEnumAttribute("CAP"), UIEnumElementDisplayText("Capacitor Bank")> CapacitorBank

    <System.Xml.Serialization.XmlEnumAttribute("REA"), UIEnumElementDisplayText("Reactor")> Reactor

    <System.Xml.Serialization.XmlEnumAttribute("CON"), UIEnumElementDisplayText("Converter")> Converter

    <System.Xml.Serialization.XmlEnumAttribute("MOT"), UIEnumElementDisplayText("Motor")> Motor

    <System.Xml.Serialization.XmlEnumAttribute("EFN"), UIEnumElementDisplayText("Earth Fault Neutralizer")> EarthFaultNeutralizer

    <System.Xml.Serialization.XmlEnumAttribute("PSH"), UIEnumElementDisplayText("Power Shunt")> PowerShunt

    <System.Xml.Serialization.XmlEnumAttribute("AXN"), UIEnumElementDisplayText("Auxiliary Network")> AuxiliaryNetwork

    <System.Xml.Serialization.XmlEnumAttribute("BAT"), UIEnumElementDisplayText("Battery")> Battery

    <System.Xml.Serialization.XmlEnumAttribute("BSH"), UIEnumElementDisplayText("Bushing")> Bushing

    ''' <summary>
    ''' Cable, gas insulated line and overhead line are three separate members, so picking the wrong
    ''' one writes a different token rather than failing.
    ''' </summary>
    <System.Xml.Serialization.XmlEnumAttribute("CAB"), UIEnumElementDisplayText("Power Cable")> PowerCable

    <System.Xml.Serialization.XmlEnumAttribute("GIL"), UIEnumElementDisplayText("Gas Insulated Line")> GasInsulatedLine

    <System.Xml.Serialization.XmlEnumAttribute("LIN"), UIEnumElementDisplayText("Power Overhead Line")> PowerOverheadLine

    <System.Xml.Serialization.XmlEnumAttribute("RRC"), UIEnumElementDisplayText("Rotating Reactive Component")> RotatingReactiveComponent

    <System.Xml.Serialization.XmlEnumAttribute("SAR"), UIEnumElementDisplayText("Surge Arrestor")> SurgeArrestor

    <System.Xml.Serialization.XmlEnumAttribute("TCF"), UIEnumElementDisplayText("Thyristor Controlled Frequency Converter")> ThyristorControlledFrequencyConverter

    <System.Xml.Serialization.XmlEnumAttribute("TCR"), UIEnumElementDisplayText("Thyristor Controlled Reactive Component")> ThyristorControlledReactiveComponent

    ''' <summary>
    ''' Adding a kind after this last member leaves every existing integer value unchanged.
    ''' </summary>
    <System.Xml.Serialization.XmlEnumAttribute("IFL"), UIEnumElementDisplayText("Infeeding Line")> InfeedingLine
End Enum

End Namespace
