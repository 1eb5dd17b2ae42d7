' Abstract base for logical-node elements, mapping the lnType attribute and the DataSet,
' ReportControl, LogControl, DOI, Inputs and Log children. Concrete subclasses and tUnNaming
' supply the remaining members. Each array property holds the repeated children of one element
' name, one entry each, with no wrapper element. Nothing in the class checks counts or what lnType
' names.
Option Strict Off
Option Explicit On

Imports System.Xml.Serialization

Namespace SCL_Processor3_1_DraftVersion
    Public MustInherit Class tAnyLN
        Inherits tUnNaming


        Private p_attribute_lnType As String

        Private p_element_dataset() As tDataSet

        Private p_element_reportcontrol() As tReportControl

        Private p_element_logcontrol() As tLogControl

        Private p_element_doi() As tDOI

        Private p_element_inputs As tInputs

        Private p_element_log() As tLog

        ''' <summary>
        ''' lnType has no Specified flag, so a Nothing value leaves the attribute out, while any
        ''' other string, even an empty one, is written.
        ''' </summary>
        <XmlAttributeAttribute(AttributeName:="lnType", Namespace:="http://www.iec.ch/61850/2003/SCL")> _
        Public Property LnType() As String
            Get
                Return p_attribute_lnType
            End Get
            Set(value As String)
                p_attribute_lnType = value
            End Set
        End Property

        ''' <summary>
        ''' The serializer fills this array from the DataSet children in the order they appear;
        ''' assigning Nothing writes none.
        ''' </summary>
        <XmlElementAttribute(ElementName:="DataSet", Namespace:="http://www.iec.ch/61850/2003/SCL")> _
        Public Property DataSet() As tDataSet()
            Get
                Return p_element_dataset
            End Get
            Set(value() As tDataSet)
                p_element_dataset = value
            End Set
        End Property

        <XmlElementAttribute(ElementName:="ReportControl", Namespace:="http://www.iec.ch/61850/2003/SCL")> _
        Public Property ReportControl() As tReportControl()
            Get
                Return p_element_reportcontrol
            End Get
            Set(value() As tReportControl)
                p_element_reportcontrol = value
            End Set
        End Property

        <XmlElementAttribute(ElementName:="LogControl", Namespace:="http://www.iec.ch/61850/2003/SCL")> _
        Public Property LogControl() As tLogControl()
            Get
                Return p_element_logcontrol
            End Get
            Set(value() As tLogControl)
                p_element_logcontrol = value
            End Set
        End Property

        <XmlElementAttribute(ElementName:="DOI", Namespace:="http://www.iec.ch/61850/2003/SCL")> _
        Public Property DOI() As tDOI()
            Get
                Return p_element_doi
            End Get
            Set(value() As tDOI)
                p_element_doi = value
            End Set
        End Property

        ''' <summary>
        ''' Unlike its neighbours, Inputs is a single object rather than an array, so it maps to at
        ''' most one Inputs element.
        ''' </summary>
        <XmlElementAttribute(ElementName:="Inputs", Namespace:="http://www.iec.ch/61850/2003/SCL")> _
        Public Property Inputs() As tInputs
            Get
                Return p_element_inputs
            End Get
            Set(value As tInputs)
                p_element_inputs = value
            End Set
        End Property

        <XmlElementAttribute(ElementName:="Log", Namespace:="http://www.iec.ch/61850/2003/SCL")> _
        Public Property Log() As tLog()
            Get
                Return p_element_log
            End Get
            Set(value() As tLog)
                p_element_log = value
            End Set
        End Property
    End Class
End Namespace
