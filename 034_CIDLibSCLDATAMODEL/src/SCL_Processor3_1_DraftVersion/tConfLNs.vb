' Maps two optional Boolean attributes, fixPrefix and fixLnInst. Each has a flag that its setter
' raises and a read-only Specified property that reads it back. The serializer therefore writes an
' attribute only after code or deserialization has assigned it.
Option Strict Off
Option Explicit On

Imports System.Xml.Serialization

Namespace SCL_Processor3_1_DraftVersion
    Public Class tConfLNs

        Private p_attribute_fixPrefix As Boolean = False

        Private p_attribute_fixPrefix_specified As Boolean = False

        Private p_attribute_fixLnInst As Boolean = False

        Private p_attribute_fixLnInst_specified As Boolean = False

        <XmlAttributeAttribute(AttributeName:="fixPrefix")> _
        Public Property FixPrefix() As Boolean
            Get
                Return p_attribute_fixPrefix
            End Get
            Set(value As Boolean)
                p_attribute_fixPrefix = value
                ' The flag is raised for False as well: FixPrefix = False writes
                ' fixPrefix="false", which an untouched object would omit.
                p_attribute_fixPrefix_specified = True
            End Set
        End Property

        <XmlIgnoreAttribute()>
        Public ReadOnly Property FixPrefixSpecified() As Boolean
            Get
                Return p_attribute_fixPrefix_specified
            End Get

        End Property

        <XmlAttributeAttribute(AttributeName:="fixLnInst")> _
        Public Property FixLnInst() As Boolean
            Get
                Return p_attribute_fixLnInst
            End Get
            Set(value As Boolean)
                p_attribute_fixLnInst = value
                p_attribute_fixLnInst_specified = True
            End Set
        End Property

        <XmlIgnoreAttribute()>
        Public ReadOnly Property FixLnInstSpecified() As Boolean
            Get
                Return p_attribute_fixLnInst_specified
            End Get

        End Property

    End Class
End Namespace
