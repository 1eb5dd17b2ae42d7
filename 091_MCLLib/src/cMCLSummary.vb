' Writes an MCL summary XML file from an IED identification and its MCL data, and gives a text and
' count view of the same data. In cMCLSummary_XML, each Execute variant first calls
' OpenOutputFile, which creates the shared writer and leaves the MCL and IED elements open. It
' then writes the sections as children of IED in a fixed order, skipping each optional section
' when its array is empty and flushing after each one. Finally it calls FinaliseOutputFile and
' passes the finished file to XmlUtils.EscapeApostropheAndQuoteInFile. cMCLSummary wraps one
' cMCLData and computes a communications string and configured-item counts from it each time a
' property is read.
Imports System.Xml
Imports CommonsLib
Imports SCLLib


''' <summary>
''' Holds one XmlWriter in a field that Execute or Execute_Ed2, OpenOutputFile and
''' FinaliseOutputFile all use. The writer is closed but not cleared after a run, so a second
''' Execute on the same instance finds it non-Nothing and OpenOutputFile does not create a new file.
''' Use one instance per output file.
''' </summary>
Public Class cMCLSummary_XML
    ''' <summary>
    ''' Is Nothing until OpenOutputFile creates it. After that it points at the same writer, which
    ''' FinaliseOutputFile closes.
    ''' </summary>
    Private m_OutputXmlWriter As Xml.XmlWriter

    ''' <summary>
    ''' Every array it reads (ModelNumbers, SNTPServers, Services, Mapped_signals and the
    ''' Definitions arrays) must be non-Nothing, because each section calls .Length or loops over it
    ''' without a Nothing check. An empty array only omits that section.
    ''' </summary>
    Public Sub Execute(IEDIdentification As cIEDIdentification, MCLData As cMCLData, OutputFilename As String)

        ' This must run before any section is written: it opens the file and the MCL and IED
        ' elements that every later element nests inside.
        OpenOutputFile(IEDIdentification, MCLData, OutputFilename)

        'Model numbers
        If IEDIdentification.ModelNumbers.Length > 0 Then
            ' One ModelNumber child per entry, in array order. The section is skipped when the
            ' array is empty.
            m_OutputXmlWriter.WriteStartElement("ModelNumbers")

            For Each ModelNumber In IEDIdentification.ModelNumbers
                m_OutputXmlWriter.WriteElementString("ModelNumber", ModelNumber)
            Next
            m_OutputXmlWriter.WriteEndElement() 'ModelNumbers
            ' Each completed section is flushed, so the bytes on disk follow the same order as the
            ' code.
            m_OutputXmlWriter.Flush()
        End If

        'SCL
        m_OutputXmlWriter.WriteStartElement("SCL")
        ' The SCL section is written unconditionally, even when ID or Version are empty.
        m_OutputXmlWriter.WriteElementString("ID", MCLData.IEDDetails.SCLID)
        m_OutputXmlWriter.WriteElementString("Version", MCLData.IEDDetails.SCLVersion)
        m_OutputXmlWriter.WriteEndElement() 'SCL
        m_OutputXmlWriter.Flush()

        'Comms
        m_OutputXmlWriter.WriteStartElement("EthernetConfig")
        ' The type attribute is the fixed text "IP" whatever the data holds.
        m_OutputXmlWriter.WriteAttributeString("type", "IP")
        ' This uses the enum member name from ToString, not the DescriptionAttribute text that
        ' cMCLSummary.Communications shows for the same value.
        m_OutputXmlWriter.WriteAttributeString("defaultMedia", MCLData.CommunicationsConfig.DefaultMedia.ToString)
        m_OutputXmlWriter.WriteAttributeString("timeout", MCLData.CommunicationsConfig.Timeout.ToString)
        m_OutputXmlWriter.WriteStartElement("IP")
        m_OutputXmlWriter.WriteElementString("IPAddress", MCLData.CommunicationsConfig.Addresses.IPAddress)
        m_OutputXmlWriter.WriteElementString("SubNetMask", MCLData.CommunicationsConfig.Addresses.SubNetMask)
        m_OutputXmlWriter.WriteElementString("Gateway", MCLData.CommunicationsConfig.Addresses.Gateway)
        m_OutputXmlWriter.WriteEndElement() 'IP
        m_OutputXmlWriter.WriteEndElement() 'EthernetConfig
        m_OutputXmlWriter.Flush()

        'SNTP Config
        If MCLData.SNTPConfig.SNTPServers.Length > 0 Then

            ' Servers are numbered by their position in the array, starting at 1. With three
            ' servers the class attributes are "1", "2" and "3", so reordering the array changes
            ' the class each server gets.
            Dim ClassVal As Integer = 1
            m_OutputXmlWriter.WriteStartElement("SNTPConfig")
            m_OutputXmlWriter.WriteAttributeString("pollRate", MCLData.SNTPConfig.PollRate.ToString)

            For Each SNTPServer In MCLData.SNTPConfig.SNTPServers
                m_OutputXmlWriter.WriteStartElement("SNTPServer")
                m_OutputXmlWriter.WriteAttributeString("iedName", SNTPServer.IEDName)
                m_OutputXmlWriter.WriteAttributeString("apName", SNTPServer.APName)
                ' ClassVal is an Integer passed where a String is expected, so it relies on an
                ' implicit conversion to its decimal text.
                m_OutputXmlWriter.WriteAttributeString("class", ClassVal)
                m_OutputXmlWriter.WriteAttributeString("type", "IP")
                m_OutputXmlWriter.WriteStartElement("IP")
                m_OutputXmlWriter.WriteElementString("IPAddress", SNTPServer.IPAddress)
                m_OutputXmlWriter.WriteEndElement() 'IP
                m_OutputXmlWriter.WriteEndElement() 'SNTPServer
                ClassVal += 1
            Next
            m_OutputXmlWriter.WriteEndElement() 'SNTPConfig
            m_OutputXmlWriter.Flush()
        End If

        'Publishing (GSEPublish)
        If MCLData.Publishing.Services.Length > 0 Then
            ' One Service element per entry, each wrapping a single GSEPublish element that holds
            ' all the publishing parameters as attributes.
            m_OutputXmlWriter.WriteStartElement("Publishing")

            For Each xService As cService In MCLData.Publishing.Services

                m_OutputXmlWriter.WriteStartElement("Service")
                m_OutputXmlWriter.WriteAttributeString("type", xService.Type.ToString)

                m_OutputXmlWriter.WriteStartElement("GSEPublish")

                ' Hex gives uppercase hexadecimal with no leading zeros, and PadLeft widens it to
                ' at least four characters. For example, AppID 26 becomes "1A" and then "001A". A
                ' value needing five or more hex digits is written in full, not cut.
                m_OutputXmlWriter.WriteAttributeString("appID", Hex(xService.AppID).PadLeft(4, "0"))
                m_OutputXmlWriter.WriteAttributeString("goID", xService.GoID)
                m_OutputXmlWriter.WriteAttributeString("macAddr", xService.MACAddress)
                m_OutputXmlWriter.WriteAttributeString("dataSet", xService.DataSet)
                m_OutputXmlWriter.WriteAttributeString("confRev", xService.ConfRev.ToString)
                ' The VLAN, time and increment values are written with plain ToString, so their
                ' text form is whatever their types produce.
                m_OutputXmlWriter.WriteAttributeString("vlanIdentifier", xService.VLANIdentifier.ToString)
                m_OutputXmlWriter.WriteAttributeString("vlanPriority", xService.VLANPriority.ToString)
                m_OutputXmlWriter.WriteAttributeString("minTime", xService.MinTime.ToString)
                m_OutputXmlWriter.WriteAttributeString("maxTime", xService.MaxTime.ToString)
                m_OutputXmlWriter.WriteAttributeString("increment", xService.Increment.ToString)

                m_OutputXmlWriter.WriteEndElement() 'GSEPublish
                m_OutputXmlWriter.WriteEndElement() 'Service

            Next

            m_OutputXmlWriter.WriteEndElement() 'Publishing
            m_OutputXmlWriter.Flush()
        End If

        'External Binding
        If MCLData.ExternalBinding.Mapped_signals.Length > 0 Then

            ' Same Signal/GSESignal nesting as Publishing. Here every signal gets the full
            ' attribute set, whatever its binding type.
            m_OutputXmlWriter.WriteStartElement("ExternalBinding")

            For Each Signal In MCLData.ExternalBinding.Mapped_signals

                m_OutputXmlWriter.WriteStartElement("Signal")
                m_OutputXmlWriter.WriteAttributeString("type", Signal.Type.ToString)

                m_OutputXmlWriter.WriteStartElement("GSESignal")

                m_OutputXmlWriter.WriteAttributeString("srcPath", Signal.SrcPath)
                ' Same four-character hex padding as the publishing appID, so a signal and the
                ' service it subscribes to format a matching AppID identically.
                m_OutputXmlWriter.WriteAttributeString("appID", Hex(Signal.AppID).PadLeft(4, "0"))
                m_OutputXmlWriter.WriteAttributeString("goID", Signal.GoID)
                m_OutputXmlWriter.WriteAttributeString("dataSet", Signal.DataSet)
                m_OutputXmlWriter.WriteAttributeString("confRev", Signal.ConfRev.ToString)
                m_OutputXmlWriter.WriteAttributeString("destPath", Signal.DestPath)
                ' CStr and ToString give the same decimal text for numeric indices. Both forms
                ' appear here, but the output does not differ.
                m_OutputXmlWriter.WriteAttributeString("dataObjectIndex", CStr(Signal.DataObjectIndex))
                m_OutputXmlWriter.WriteAttributeString("dataAttribIndex", CStr(Signal.DataAttributeIndex))
                ' This drops the first three characters of the enum name, the length of "MY_",
                ' without checking that they actually are "MY_". A name such as MY_X becomes X. A
                ' name shorter than three characters makes Remove throw
                ' ArgumentOutOfRangeException and aborts the file mid-write.
                m_OutputXmlWriter.WriteAttributeString("dataType", Signal.DataType.ToString.Remove(0, "MY_".Length))

                ' The default value is lowercased with the invariant culture. For a Boolean, True
                ' becomes "true", which differs from the "True"/"False" written for Configurable
                ' further down.
                m_OutputXmlWriter.WriteAttributeString("defaultValue", Signal.DefaultValue.ToString.ToLowerInvariant)
                m_OutputXmlWriter.WriteAttributeString("expression", Signal.Expression.ToString)
                m_OutputXmlWriter.WriteAttributeString("targetValue", Signal.TargetValue.ToString)

                ' Quality attributes are only considered for VIRTUAL_INPUTS signals. A
                ' QualObjectIndex of 0 suppresses all three, including QualAttribIndex and
                ' QualMask, even if they are non-zero.
                If Signal.Binding_type = eBindingType.VIRTUAL_INPUTS Then
                    If Signal.QualObjectIndex <> 0 Then
                        m_OutputXmlWriter.WriteAttributeString("QualObjectIndex", Signal.QualObjectIndex.ToString)
                        m_OutputXmlWriter.WriteAttributeString("QualAttribIndex", Signal.QualAttributeIndex.ToString)
                        m_OutputXmlWriter.WriteAttributeString("QualMask", Signal.Quality_mask.ToString)
                    End If
                End If

                m_OutputXmlWriter.WriteEndElement() 'GSESignal

                m_OutputXmlWriter.WriteEndElement() 'Signal

            Next

            m_OutputXmlWriter.WriteEndElement() 'ExternalBinding
            m_OutputXmlWriter.Flush()
        End If

        'Dataset Definitions
        If MCLData.Dataset.Definitions.Length > 0 Then

            ' Each definition becomes a Dataset element named by SCL_Name, with one FCDA child per
            ' string in stored order. A definition with no FCDA strings still produces an empty
            ' Dataset element.
            m_OutputXmlWriter.WriteStartElement("DatasetDefinitions")

            For Each Definition In MCLData.Dataset.Definitions

                m_OutputXmlWriter.WriteStartElement("Dataset")

                m_OutputXmlWriter.WriteAttributeString("Name", Definition.SCL_Name)

                For Each FCDA As String In Definition.FCDA_Elements
                    m_OutputXmlWriter.WriteElementString("FCDA", FCDA)
                Next

                m_OutputXmlWriter.WriteEndElement() 'DataSet
            Next

            m_OutputXmlWriter.WriteEndElement() 'DatasetDefinitions
            m_OutputXmlWriter.Flush()
        End If

        'Report Control Block Configurations
        If MCLData.ReportControlBlock.Definitions.Length > 0 Then
            ' One RCB element per report control block. It carries only name, report ID, dataset
            ' reference and ConfRev as attributes.
            m_OutputXmlWriter.WriteStartElement("RCB_Configurations")

            For Each Report_Control_Block In MCLData.ReportControlBlock.Definitions
                m_OutputXmlWriter.WriteStartElement("RCB")

                m_OutputXmlWriter.WriteAttributeString("Name", Report_Control_Block.SCL_Name)
                m_OutputXmlWriter.WriteAttributeString("RptID", Report_Control_Block.Report_id)
                m_OutputXmlWriter.WriteAttributeString("Dataset", Report_Control_Block.Dataset)
                m_OutputXmlWriter.WriteAttributeString("ConfRev", Report_Control_Block.ConfRev.ToString)
                m_OutputXmlWriter.WriteEndElement() 'RCB
            Next ' Report_Control_Block

            m_OutputXmlWriter.WriteEndElement() 'RCB_Configurations
            m_OutputXmlWriter.Flush()
        End If

        'Control Objects
        If MCLData.Control_objects.Definitions.Length > 0 Then

            m_OutputXmlWriter.WriteStartElement("Controls")

            For Each Control_object In MCLData.Control_objects.Definitions
                m_OutputXmlWriter.WriteStartElement("Control")

                m_OutputXmlWriter.WriteAttributeString("Name", Control_object.SCL_Name)
                ' CtlModel and sboTimeout are read through their Value members, so the attribute
                ' holds the wrapped value's text, not the wrapper's.
                m_OutputXmlWriter.WriteAttributeString("CtlModel", Control_object.ctlModel.Value.ToString)
                m_OutputXmlWriter.WriteAttributeString("sboTimeout", Control_object.sboTimeout.Value.ToString)
                ' Configurable is the inverse of ReadOnly: a read-only control is written as
                ' "False" and an editable one as "True".
                m_OutputXmlWriter.WriteAttributeString("Configurable", (Not Control_object.ReadOnly).ToString)
                m_OutputXmlWriter.WriteEndElement() 'Control
            Next

            m_OutputXmlWriter.WriteEndElement() 'Controls
            m_OutputXmlWriter.Flush()
        End If

        'Configurable DAs
        If MCLData.Configurable_DA.Definitions.Length > 0 Then

            m_OutputXmlWriter.WriteStartElement("ConfDAs")
            For Each Conf_DA In MCLData.Configurable_DA.Definitions
                m_OutputXmlWriter.WriteStartElement("ConfDA")

                m_OutputXmlWriter.WriteAttributeString("Name", Conf_DA.SCL_Name)
                m_OutputXmlWriter.WriteAttributeString("Value", Conf_DA.Value.ToString)
                ' The enum attribute is added only when Associated_enum has text. A Nothing or
                ' empty string leaves it out instead of writing an empty attribute.
                If Not String.IsNullOrEmpty(Conf_DA.Associated_enum) Then
                    m_OutputXmlWriter.WriteAttributeString("enum", Conf_DA.Associated_enum)
                End If

                m_OutputXmlWriter.WriteEndElement() 'ConfDA

            Next ' Conf_DA

            m_OutputXmlWriter.WriteEndElement() 'ConfDAs
            m_OutputXmlWriter.Flush()
        End If

        ' This closes IED and MCL and releases the file. It has to happen before the next step,
        ' which works on the file on disk by path.
        FinaliseOutputFile()

        ' The same path is given as source and destination, so the finished XML is rewritten in
        ' place. Any copy of the file taken before this call is not the final output.
        XmlUtils.EscapeApostropheAndQuoteInFile(OutputFilename, OutputFilename)

    End Sub

    ''' <summary>
    ''' Writes the same sections in the same order as Execute, with two differences: EthernetConfig
    ''' has no defaultMedia attribute, and ANALOG_INPUTS signals omit defaultValue, expression,
    ''' targetValue and the quality attributes. Its preconditions on non-Nothing arrays are the same
    ''' as Execute.
    ''' </summary>
    Public Sub Execute_Ed2(IEDIdentification As cIEDIdentification, MCLData As cMCLData, OutputFilename As String)

        ' Like Execute, this relies on OpenOutputFile creating a fresh writer, so it also needs an
        ' instance that has not yet written a file.
        OpenOutputFile(IEDIdentification, MCLData, OutputFilename)

        'Model numbers
        If IEDIdentification.ModelNumbers.Length > 0 Then

            m_OutputXmlWriter.WriteStartElement("ModelNumbers")


            For Each ModelNumber In IEDIdentification.ModelNumbers
                m_OutputXmlWriter.WriteElementString("ModelNumber", ModelNumber)


            Next
            m_OutputXmlWriter.WriteEndElement() 'ModelNumbers
            m_OutputXmlWriter.Flush()
        End If



        'SCL
        m_OutputXmlWriter.WriteStartElement("SCL")
        m_OutputXmlWriter.WriteElementString("ID", MCLData.IEDDetails.SCLID)
        m_OutputXmlWriter.WriteElementString("Version", MCLData.IEDDetails.SCLVersion)
        m_OutputXmlWriter.WriteEndElement() 'SCL
        m_OutputXmlWriter.Flush()


        'Comms
        m_OutputXmlWriter.WriteStartElement("EthernetConfig")
        m_OutputXmlWriter.WriteAttributeString("type", "IP")
        ' Only timeout is written on EthernetConfig here. The media value that Execute emits is
        ' left out.
        m_OutputXmlWriter.WriteAttributeString("timeout", MCLData.CommunicationsConfig.Timeout.ToString)
        m_OutputXmlWriter.WriteStartElement("IP")
        m_OutputXmlWriter.WriteElementString("IPAddress", MCLData.CommunicationsConfig.Addresses.IPAddress)
        m_OutputXmlWriter.WriteElementString("SubNetMask", MCLData.CommunicationsConfig.Addresses.SubNetMask)
        m_OutputXmlWriter.WriteElementString("Gateway", MCLData.CommunicationsConfig.Addresses.Gateway)
        m_OutputXmlWriter.WriteEndElement() 'IP
        m_OutputXmlWriter.WriteEndElement() 'EthernetConfig
        m_OutputXmlWriter.Flush()

        'SNTP Config
        If MCLData.SNTPConfig.SNTPServers.Length > 0 Then

            ' Numbering starts at 1 in array order, exactly as in Execute.
            Dim ClassVal As Integer = 1
            m_OutputXmlWriter.WriteStartElement("SNTPConfig")
            m_OutputXmlWriter.WriteAttributeString("pollRate", MCLData.SNTPConfig.PollRate.ToString)

            For Each SNTPServer In MCLData.SNTPConfig.SNTPServers
                m_OutputXmlWriter.WriteStartElement("SNTPServer")
                m_OutputXmlWriter.WriteAttributeString("iedName", SNTPServer.IEDName)
                m_OutputXmlWriter.WriteAttributeString("apName", SNTPServer.APName)
                m_OutputXmlWriter.WriteAttributeString("class", ClassVal)
                m_OutputXmlWriter.WriteAttributeString("type", "IP")
                m_OutputXmlWriter.WriteStartElement("IP")
                m_OutputXmlWriter.WriteElementString("IPAddress", SNTPServer.IPAddress)
                m_OutputXmlWriter.WriteEndElement() 'IP
                m_OutputXmlWriter.WriteEndElement() 'SNTPServer
                ClassVal += 1
            Next
            m_OutputXmlWriter.WriteEndElement() 'SNTPConfig
            m_OutputXmlWriter.Flush()
        End If

        'Publishing (GSEPublish)
        If MCLData.Publishing.Services.Length > 0 Then
            m_OutputXmlWriter.WriteStartElement("Publishing")
            For Each xService In MCLData.Publishing.Services
                m_OutputXmlWriter.WriteStartElement("Service")
                m_OutputXmlWriter.WriteAttributeString("type", xService.Type.ToString)

                m_OutputXmlWriter.WriteStartElement("GSEPublish")
                ' Same four-digit minimum hex formatting as Execute, e.g. 26 becomes "001A".
                m_OutputXmlWriter.WriteAttributeString("appID", Hex(xService.AppID).PadLeft(4, "0"))
                m_OutputXmlWriter.WriteAttributeString("goID", xService.GoID)
                m_OutputXmlWriter.WriteAttributeString("macAddr", xService.MACAddress)
                m_OutputXmlWriter.WriteAttributeString("dataSet", xService.DataSet)
                m_OutputXmlWriter.WriteAttributeString("confRev", xService.ConfRev.ToString)
                m_OutputXmlWriter.WriteAttributeString("vlanIdentifier", xService.VLANIdentifier.ToString)
                m_OutputXmlWriter.WriteAttributeString("vlanPriority", xService.VLANPriority.ToString)
                m_OutputXmlWriter.WriteAttributeString("minTime", xService.MinTime.ToString)
                m_OutputXmlWriter.WriteAttributeString("maxTime", xService.MaxTime.ToString)
                m_OutputXmlWriter.WriteAttributeString("increment", xService.Increment.ToString)

                m_OutputXmlWriter.WriteEndElement() 'GSEPublish
                m_OutputXmlWriter.WriteEndElement() 'Service
            Next
            m_OutputXmlWriter.WriteEndElement() 'Publishing
            m_OutputXmlWriter.Flush()

        End If

        'External Binding
        If MCLData.ExternalBinding.Mapped_signals.Length > 0 Then


            m_OutputXmlWriter.WriteStartElement("ExternalBinding")

            For Each Signal In MCLData.ExternalBinding.Mapped_signals

                m_OutputXmlWriter.WriteStartElement("Signal")
                m_OutputXmlWriter.WriteAttributeString("type", Signal.Type.ToString)

                m_OutputXmlWriter.WriteStartElement("GSESignal")

                m_OutputXmlWriter.WriteAttributeString("srcPath", Signal.SrcPath)
                m_OutputXmlWriter.WriteAttributeString("appID", Hex(Signal.AppID).PadLeft(4, "0"))
                m_OutputXmlWriter.WriteAttributeString("goID", Signal.GoID)
                m_OutputXmlWriter.WriteAttributeString("dataSet", Signal.DataSet)
                m_OutputXmlWriter.WriteAttributeString("confRev", Signal.ConfRev.ToString)
                m_OutputXmlWriter.WriteAttributeString("destPath", Signal.DestPath)
                m_OutputXmlWriter.WriteAttributeString("dataObjectIndex", CStr(Signal.DataObjectIndex))
                m_OutputXmlWriter.WriteAttributeString("dataAttribIndex", CStr(Signal.DataAttributeIndex))
                ' Strips the first three characters as in Execute, with the same exception for
                ' names shorter than three characters.
                m_OutputXmlWriter.WriteAttributeString("dataType", Signal.DataType.ToString.Remove(0, "MY_".Length))
                ' For ANALOG_INPUTS the GSESignal ends after dataType. For every other binding
                ' type the default, expression and target attributes follow, and VIRTUAL_INPUTS
                ' may add quality attributes.
                If Signal.Binding_type <> eBindingType.ANALOG_INPUTS Then
                    m_OutputXmlWriter.WriteAttributeString("defaultValue", Signal.DefaultValue.ToString.ToLowerInvariant)
                    m_OutputXmlWriter.WriteAttributeString("expression", Signal.Expression.ToString)
                    m_OutputXmlWriter.WriteAttributeString("targetValue", Signal.TargetValue.ToString)
                    If Signal.Binding_type = eBindingType.VIRTUAL_INPUTS Then
                        ' As in Execute, a zero QualObjectIndex drops all three quality attributes
                        ' together.
                        If Signal.QualObjectIndex <> 0 Then
                            m_OutputXmlWriter.WriteAttributeString("QualObjectIndex", Signal.QualObjectIndex.ToString)
                            m_OutputXmlWriter.WriteAttributeString("QualAttribIndex", Signal.QualAttributeIndex.ToString)
                            m_OutputXmlWriter.WriteAttributeString("QualMask", Signal.Quality_mask.ToString)
                        End If
                    End If
                End If

                m_OutputXmlWriter.WriteEndElement() 'GSESignal
                m_OutputXmlWriter.WriteEndElement() 'Signal
            Next
            m_OutputXmlWriter.WriteEndElement() 'ExternalBinding
            m_OutputXmlWriter.Flush()

        End If

        'Dataset Definitions
        If MCLData.Dataset.Definitions.Length > 0 Then

            m_OutputXmlWriter.WriteStartElement("DatasetDefinitions")
            ' Dataset and FCDA output here is identical to Execute.
            For Each Definition In MCLData.Dataset.Definitions
                m_OutputXmlWriter.WriteStartElement("Dataset")

                m_OutputXmlWriter.WriteAttributeString("Name", Definition.SCL_Name)

                For Each FCDA As String In Definition.FCDA_Elements
                    m_OutputXmlWriter.WriteElementString("FCDA", FCDA)
                Next

                m_OutputXmlWriter.WriteEndElement() 'DataSet
            Next
            m_OutputXmlWriter.WriteEndElement() 'DatasetDefinitions
            m_OutputXmlWriter.Flush()
        End If

        'Report Control Block Configurations
        If MCLData.ReportControlBlock.Definitions.Length > 0 Then

            m_OutputXmlWriter.WriteStartElement("RCB_Configurations")

            For Each Report_Control_Block In MCLData.ReportControlBlock.Definitions
                m_OutputXmlWriter.WriteStartElement("RCB")
                m_OutputXmlWriter.WriteAttributeString("Name", Report_Control_Block.SCL_Name)
                m_OutputXmlWriter.WriteAttributeString("RptID", Report_Control_Block.Report_id)
                m_OutputXmlWriter.WriteAttributeString("Dataset", Report_Control_Block.Dataset)
                m_OutputXmlWriter.WriteAttributeString("ConfRev", Report_Control_Block.ConfRev.ToString)
                m_OutputXmlWriter.WriteEndElement() 'RCB
            Next ' Report_Control_Block

            m_OutputXmlWriter.WriteEndElement() 'RCB_Configurations
            m_OutputXmlWriter.Flush()
        End If

        'Control Objects
        If MCLData.Control_objects.Definitions.Length > 0 Then

            m_OutputXmlWriter.WriteStartElement("Controls")

            For Each Control_object In MCLData.Control_objects.Definitions
                m_OutputXmlWriter.WriteStartElement("Control")

                m_OutputXmlWriter.WriteAttributeString("Name", Control_object.SCL_Name)
                ' The Value members are unwrapped exactly as in Execute, so both variants give the
                ' same Controls section for the same data.
                m_OutputXmlWriter.WriteAttributeString("CtlModel", Control_object.ctlModel.Value.ToString)
                m_OutputXmlWriter.WriteAttributeString("sboTimeout", Control_object.sboTimeout.Value.ToString)
                m_OutputXmlWriter.WriteAttributeString("Configurable", (Not Control_object.ReadOnly).ToString)
                m_OutputXmlWriter.WriteEndElement() 'Control
            Next

            m_OutputXmlWriter.WriteEndElement() 'Controls
            m_OutputXmlWriter.Flush()
        End If

        'Configurable DAs
        If MCLData.Configurable_DA.Definitions.Length > 0 Then

            m_OutputXmlWriter.WriteStartElement("ConfDAs")
            For Each Conf_DA In MCLData.Configurable_DA.Definitions
                m_OutputXmlWriter.WriteStartElement("ConfDA")

                m_OutputXmlWriter.WriteAttributeString("Name", Conf_DA.SCL_Name)
                m_OutputXmlWriter.WriteAttributeString("Value", Conf_DA.Value.ToString)
                ' The enum attribute is optional in the same way as in Execute: it is written only
                ' for a non-empty Associated_enum.
                If Not String.IsNullOrEmpty(Conf_DA.Associated_enum) Then
                    m_OutputXmlWriter.WriteAttributeString("enum", Conf_DA.Associated_enum)
                End If

                m_OutputXmlWriter.WriteEndElement() 'ConfDA

            Next ' Conf_DA

            m_OutputXmlWriter.WriteEndElement() 'ConfDAs
            m_OutputXmlWriter.Flush()
        End If

        FinaliseOutputFile()

        ' This in-place rewrite must stay after FinaliseOutputFile, since the writer holds the
        ' file until it is closed.
        XmlUtils.EscapeApostropheAndQuoteInFile(OutputFilename, OutputFilename)
    End Sub

    ''' <summary>
    ''' It only does work when no writer exists yet. On a later call it silently does nothing and
    ''' ignores all three arguments. It leaves the MCL and IED elements open, and FinaliseOutputFile
    ''' closes them.
    ''' </summary>
    Private Sub OpenOutputFile(IEDIdentification As cIEDIdentification,
                               MCLData As cMCLData,
                               ResultFilename As String)

        If m_OutputXmlWriter Is Nothing Then


            Dim ResultWriterSettings As New XmlWriterSettings
            ' Output is indented four spaces per level. The encoding object comes from the
            ' referenced libraries and controls how the declaration and bytes are written.
            ResultWriterSettings.Indent = True
            ResultWriterSettings.Encoding = New UpperCaseUTF8Encoding
            ResultWriterSettings.IndentChars = "    "

            'warning this will overwrite a pre-existing file
            m_OutputXmlWriter = XmlWriter.Create(ResultFilename, ResultWriterSettings)
            ' MCL is the root and IED is its only child; every section written by Execute or
            ' Execute_Ed2 lands inside IED.
            m_OutputXmlWriter.WriteStartElement("MCL")
            m_OutputXmlWriter.WriteStartElement("IED")
            ' iedName and uniqueID come from the MCL data, while type, revision, access point name
            ' and description come from the identification object.
            m_OutputXmlWriter.WriteAttributeString("iedName", MCLData.IEDDetails.IEDName)
            m_OutputXmlWriter.WriteAttributeString("iedType", IEDIdentification.IEDType)
            m_OutputXmlWriter.WriteAttributeString("configRev", IEDIdentification.ConfigRev)
            m_OutputXmlWriter.WriteAttributeString("apName", IEDIdentification.APName)
            m_OutputXmlWriter.WriteAttributeString("desc", IEDIdentification.IEDDescription)
            m_OutputXmlWriter.WriteAttributeString("uniqueID", MCLData.IEDDetails.UniqueID)
            ' This flush puts the root and IED start tags on disk before any section is written.
            m_OutputXmlWriter.Flush()
        End If
    End Sub

    ''' <summary>
    ''' Does nothing if no writer was ever opened. Otherwise it closes the two elements
    ''' OpenOutputFile left open, innermost first, then closes the writer. The field is not set back
    ''' to Nothing.
    ''' </summary>
    Private Sub FinaliseOutputFile()

        If Not m_OutputXmlWriter Is Nothing Then
            ' IED must be closed before MCL. Each WriteEndElement closes the innermost open
            ' element, so the order here mirrors the two start calls.
            m_OutputXmlWriter.WriteEndElement() 'IED
            m_OutputXmlWriter.Flush()
            m_OutputXmlWriter.WriteEndElement() 'MCL
            m_OutputXmlWriter.Flush()
            m_OutputXmlWriter.Close()
        End If
    End Sub

End Class

''' <summary>
''' A read-only view over one cMCLData. Every property reads m_Data when called, so results follow
''' later changes to that object. Constructing it with Nothing makes every property throw
''' NullReferenceException.
''' </summary>
Public Class cMCLSummary

    Private m_Data As cMCLData = Nothing

    Public Sub New(MCLData As cMCLData)
        m_Data = MCLData
    End Sub

    Public ReadOnly Property IEDName() As String
        Get
            Return m_Data.IEDDetails.IEDName
        End Get
    End Property
    ''' <summary>
    ''' The label placed before every interface entry in the Communications text, such as "Interface
    ''' 1".
    ''' </summary>
    Public Const TXT_INTERFACE As String = "Interface"


    ''' <summary>
    ''' Builds one display line describing the network interfaces. The format depends on the
    ''' edition, and for other editions on whether VLANs are supported and configured.
    ''' </summary>
    Public ReadOnly Property Communications() As String
        Get
            Dim retVal As String
            Dim sCommsSummary As String = String.Empty

            If (IEC_Edition.Edition_1 = m_Data.IEC_Ed) Then
                With m_Data.CommunicationsConfig
                    sCommsSummary = $"{TXT_INTERFACE} 1: {m_Data.CommunicationsConfig.Addresses.IPAddress}/{m_Data.CommunicationsConfig.Addresses.SubNetMask}"

                    If m_Data.IsRejuvenated Then
                        ' AddrEth2 is read only on this path, so a non-rejuvenated Edition 1
                        ' configuration never shows a second interface.
                        sCommsSummary &= $", {TXT_INTERFACE} 2: {m_Data.CommunicationsConfig.AddrEth2.IPAddress}/{m_Data.CommunicationsConfig.AddrEth2.SubNetMask}"
                    End If

                    Dim sMedia As String = .DefaultMedia.ToString

                    ' This finds the enum member's field by name so its DescriptionAttribute text
                    ' can be shown. If the value is not a named member, ToString gives a number,
                    ' GetField returns Nothing, and the enum's ToString text is kept.
                    Dim oAttribInfo As System.Reflection.FieldInfo = .DefaultMedia.GetType.GetField(.DefaultMedia.ToString)
                    If oAttribInfo IsNot Nothing Then
                        Dim oAttribs As System.ComponentModel.DescriptionAttribute() = oAttribInfo.GetCustomAttributes(GetType(System.ComponentModel.DescriptionAttribute), False)
                        ' With no DescriptionAttribute on the member, sMedia stays as the plain
                        ' enum name.
                        If oAttribs.Length > 0 Then
                            sMedia = oAttribs(0).Description
                        End If
                    End If
                    If Not m_Data.IsRejuvenated Then
                        sCommsSummary &= ", Media: " & sMedia
                    End If
                    retVal = sCommsSummary
                End With
            Else
                'Ed2
                If m_Data.IEDDetails.VLANSupport AndAlso
                    m_Data.CommunicationsConfig.VLANsConfigured Then

                    Dim nIndex As Integer = 1
                    If m_Data.CommunicationsConfig.VLANsConfigs IsNot Nothing AndAlso
                        m_Data.CommunicationsConfig.VLANsConfigs.Length > 0 Then
                        For Each xVLANConfig As cVLANConfig In m_Data.CommunicationsConfig.VLANsConfigs
                            sCommsSummary &= $"{TXT_INTERFACE} 1 ({xVLANConfig.VLANName}): {xVLANConfig.IPAddress}/{xVLANConfig.SubNetMask}, "
                            nIndex += 1
                        Next
                        sCommsSummary = sCommsSummary.TrimEnd(Chr(44))
                    Else
                        ' With no VLAN list for the first port, its plain address is shown
                        ' instead, followed by ", " so the interface 2 text can follow.
                        sCommsSummary &= $"{TXT_INTERFACE} 1: {m_Data.CommunicationsConfig.Addresses.IPAddress}/{m_Data.CommunicationsConfig.Addresses.SubNetMask}, "
                    End If
                    If m_Data.CommunicationsConfig.VLANsEth2Configs IsNot Nothing AndAlso
                        m_Data.CommunicationsConfig.VLANsEth2Configs.Length > 0 Then
                        nIndex = 1
                        For Each xVLANConfig As cVLANConfig In m_Data.CommunicationsConfig.VLANsEth2Configs
                            sCommsSummary &= $"{TXT_INTERFACE} 2 ({xVLANConfig.VLANName}): {xVLANConfig.IPAddress}/{xVLANConfig.SubNetMask}, "
                            nIndex += 1
                        Next
                        ' Trailing spaces and commas are removed together, so after two entries
                        ' the text ends right after the last mask.
                        sCommsSummary = sCommsSummary.TrimEnd(Chr(32), Chr(44))
                    Else
                        ' Without a VLAN list for the second port, its plain address is appended
                        ' with one trailing space, which is left in the result.
                        sCommsSummary &= $"{TXT_INTERFACE} 2: {m_Data.CommunicationsConfig.AddrEth2.IPAddress}/{m_Data.CommunicationsConfig.AddrEth2.SubNetMask} "
                    End If
                Else
                    ' Both interfaces are always listed here, whatever IsRejuvenated is. The
                    ' result ends with a single space.
                    sCommsSummary = $"{TXT_INTERFACE} 1: {m_Data.CommunicationsConfig.Addresses.IPAddress}/{m_Data.CommunicationsConfig.Addresses.SubNetMask}, "
                    sCommsSummary &= $"{TXT_INTERFACE} 2: {m_Data.CommunicationsConfig.AddrEth2.IPAddress}/{m_Data.CommunicationsConfig.AddrEth2.SubNetMask} "
                End If

                retVal = sCommsSummary
            End If

            Return retVal
        End Get
    End Property

    Public ReadOnly Property NumConfiguredSNTP() As Integer
        Get
            ' The number of entries in the SNTP server array, which is also how many SNTPServer
            ' elements the XML writer emits.
            Return m_Data.SNTPConfig.SNTPServers.Length
        End Get
    End Property
    Public ReadOnly Property NumConfiguredDatasets() As Integer
        Get
            Return m_Data.Dataset.Definitions.Length
        End Get
    End Property
    Public ReadOnly Property NumConfiguredGoCB() As Integer
        Get
            ' Counts every publishing service. This equals NumConfiguredGoCB_SB plus
            ' NumConfiguredGoCB_PB, since those two split the same array on IsPBSignal.
            Return m_Data.Publishing.Services.Length
        End Get
    End Property

    Public ReadOnly Property NumConfiguredGoCB_SB() As Integer
        Get
            Dim nRetVal As Integer = 0
            For Each service In m_Data.Publishing.Services
                ' Services whose IsPBSignal is False are counted here. The True ones are counted
                ' by NumConfiguredGoCB_PB.
                If Not service.IsPBSignal Then
                    nRetVal += 1
                End If

            Next
            Return nRetVal
        End Get
    End Property
    Public ReadOnly Property NumConfiguredGoCB_PB() As Integer
        Get
            Dim nRetVal As Integer = 0
            For Each service In m_Data.Publishing.Services
                If service.IsPBSignal Then
                    nRetVal += 1
                End If

            Next
            Return nRetVal
        End Get
    End Property
    Public ReadOnly Property NumConfiguredSMV() As Integer
        Get
            Dim nRetVal As Integer = 0
            For Each Definition As cSample_Value_Subscribing In m_Data.SampleValueSubscribing.Definitions

                ' A sample value definition counts only when both MuNumber and Index are non-zero.
                ' A zero in either marks it as not configured.
                If Definition.MuNumber <> 0 AndAlso
                    Definition.Index <> 0 Then
                    nRetVal += 1
                End If
            Next
            Return nRetVal
        End Get
    End Property

    Public ReadOnly Property NumConfiguredExtRefs() As Integer
        Get
            Dim nRetVal As Integer = 0
            For Each Signal As cSignal In m_Data.ExternalBinding.Mapped_signals
                ' This counts a signal when its binding type has no bits set outside the mask 5
                ' (binary 101), so the values 0, 1, 4 and 5 count. For example, 5 And 5 is 5,
                ' which matches and counts, while 2 And 5 is 0, which does not match.
                If Signal.Binding_type = (Signal.Binding_type And 5) Then
                    nRetVal += 1
                End If
            Next
            Return nRetVal
        End Get
    End Property
    Public ReadOnly Property NumConfiguredRCB() As Integer
        Get
            Return m_Data.ReportControlBlock.Definitions.Length
        End Get
    End Property

    Public ReadOnly Property NumConfiguredOrdRun() As Integer
        Get
            Dim retVal As Integer = 0
            For Each Signal As cSignal In m_Data.ExternalBinding.Mapped_signals
                ' Only signals whose binding type equals UNIQUENESS_OF_CONTROL exactly are
                ' counted.
                If Signal.Binding_type = eBindingType.UNIQUENESS_OF_CONTROL Then
                    retVal += 1
                End If
            Next
            Return retVal
        End Get
    End Property

    ''' <summary>
    ''' Declared without a type, so callers receive an Object that holds the Integer count.
    ''' </summary>
    Public ReadOnly Property NumConfiguredControlObjs()
        Get
            Return m_Data.Control_objects.Definitions.Length
        End Get
    End Property

    ''' <summary>
    ''' Like the control-object count, this returns the array length as an Object because the
    ''' property has no declared type.
    ''' </summary>
    Public ReadOnly Property NumConfiguredDataAttributes()
        Get
            Return m_Data.Configurable_DA.Definitions.Length
        End Get
    End Property
    ''' <summary>
    ''' Returns the number of measurement definitions as an untyped Object. As with the other
    ''' counts, Measurements.Definitions must not be Nothing.
    ''' </summary>
    Public ReadOnly Property NumConfiguredMeasurements()
        Get
            Return m_Data.Measurements.Definitions.Length
        End Get
    End Property

End Class
