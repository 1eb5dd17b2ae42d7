Option Strict On
Option Explicit On

Imports System.Xml
Imports System.Xml.XPath

Partial Public Class cSCL

    Public Sub New(ByVal xPathNavigator As XPathNavigator, ByVal namespaceManager As XmlNamespaceManager)
        m_SCLFilename = Nothing
        m_Navigator = xPathNavigator
        m_NamepaceManager = namespaceManager
        ' Every query in this class is evaluated with this manager, so both prefixes must be
        ' registered before any Select call.
        m_NamepaceManager.AddNamespace(NameSpaceDefinition, "http://www.iec.ch/61850/2003/SCL")
        m_NamepaceManager.AddNamespace(FENNOZA_NAMESPACE_PREFIX, "http://www.zallanex-electric.com/FennoZa/XMLSchema")
    End Sub

    ''' <summary>
    ''' Namespaces are registered by the constructor. No file name is kept, so the methods that
    ''' reopen the file cannot be used on this instance.
    ''' </summary>
    Public Shared Function Build(xdocument As XDocument) As cSCL
        Dim xPathNavigator As XPathNavigator = xdocument.CreateNavigator()
        Dim pNamespaceManager As XmlNamespaceManager = New XmlNamespaceManager(xPathNavigator.NameTable)

        Return New cSCL(xPathNavigator, pNamespaceManager)
    End Function
End Class
