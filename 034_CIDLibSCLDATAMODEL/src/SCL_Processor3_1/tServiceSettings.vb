' Declared MustInherit, this base supplies the cbName and datSet attributes shared by derived
' settings types such as tReportSettings. Each attribute is kept as a value field plus a flag that
' its setter raises, so every derived type inherits the same presence tracking for these two
' attributes.
Imports System.Xml.Serialization

Namespace SCL_Processor3_1
Public MustInherit Class tServiceSettings

    ''' <summary>
    ''' cbName uses tServiceSettingsNoDynEnum, a different enum from datSet's tServiceSettingsEnum;
    ''' both start at Fix, so absent attributes read Fix.
    ''' </summary>
    Private p_attribute_cbName As tServiceSettingsNoDynEnum = tServiceSettingsNoDynEnum.Fix
    Private p_attribute_cbName_specified As Boolean = False
    Private p_attribute_datSet As tServiceSettingsEnum = tServiceSettingsEnum.Fix
    Private p_attribute_datSet_specified As Boolean = False

    <XmlAttribute("cbName", Namespace:="http://www.iec.ch/61850/2003/SCL")>
    Public Property CbName As tServiceSettingsNoDynEnum
        Get
            Return p_attribute_cbName
        End Get
        Set(value As tServiceSettingsNoDynEnum)
            p_attribute_cbName = value
            p_attribute_cbName_specified = True
        End Set
    End Property
    ''' <summary>
    ''' Read-only: the flag is raised only by assigning CbName and is never cleared.
    ''' </summary>
    <XmlIgnore()>
    Public ReadOnly Property CbNameSpecified As Boolean
        Get
            Return (p_attribute_cbName_specified)
        End Get
    End Property
    <XmlAttribute("datSet", Namespace:="http://www.iec.ch/61850/2003/SCL")>
    Public Property DatSet As tServiceSettingsEnum
        Get
            Return p_attribute_datSet
        End Get
        Set(value As tServiceSettingsEnum)
            p_attribute_datSet = value
            p_attribute_datSet_specified = True
        End Set
    End Property
    <XmlIgnore()>
    Public ReadOnly Property DatSetSpecified As Boolean
        Get
            Return (p_attribute_datSet_specified)
        End Get
    End Property
End Class
End Namespace
