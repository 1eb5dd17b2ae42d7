Imports System.Xml.Serialization


Namespace SCL_Processor3_1_DraftVersion
''' <summary>
''' Capability list of a server. Each element property is Nothing until assigned, and XmlSerializer
''' leaves out an element whose property is Nothing. So Nothing means the capability is not
''' declared, and assigning an instance declares it.
''' </summary>
Public Class tServices
    
    ''' <summary>
    ''' DynAssociation uses tServiceWithOptionalMax, so its max can be left unset. The
    ''' tServiceWithMax elements further down always carry a max.
    ''' </summary>
    Private p_element_dynassociation As tServiceWithOptionalMax
    
    ''' <summary>
    ''' Stays Nothing unless the SettingGroups setter runs, either from caller code or from
    ''' XmlSerializer finding a SettingGroups element while reading, so an absent element and an
    ''' undeclared capability look the same here.
    ''' </summary>
    Private p_element_settinggroups As SettingGroups
    
    ''' <summary>
    ''' tServiceYesNo holds no data. To declare one of these services, assign any instance; it is
    ''' written as an empty element.
    ''' </summary>
    Private p_element_getdirectory As tServiceYesNo
    
    ''' <summary>
    ''' This and the other tServiceYesNo fields are independent of one another; declaring one never
    ''' declares another, so each yes/no service must be assigned on its own.
    ''' </summary>
    Private p_element_getdataobjectdefinition As tServiceYesNo
    
    Private p_element_dataobjectdirectory As tServiceYesNo
    
    Private p_element_getdatasetvalue As tServiceYesNo
    
    ''' <summary>
    ''' SetDataSetValue is kept apart from GetDataSetValue, so declaring one of them leaves the
    ''' other Nothing and unwritten.
    ''' </summary>
    Private p_element_setdatasetvalue As tServiceYesNo
    
    Private p_element_datasetdirectory As tServiceYesNo
    
    ''' <summary>
    ''' ConfDataSet uses tServiceForConfDataSet, which has max, maxAttributes and modify. DynDataSet
    ''' below uses tServiceWithMaxAndMaxAttributes, which has no modify.
    ''' </summary>
    Private p_element_confdataset As tServiceForConfDataSet
    
    ''' <summary>
    ''' Kept alongside p_element_confdataset; both may be set on one instance, and each then becomes
    ''' its own element.
    ''' </summary>
    Private p_element_dyndataset As tServiceWithMaxAndMaxAttributes
    
    Private p_element_readwrite As tServiceYesNo
    
    Private p_element_timeractivatedcontrol As tServiceYesNo
    
    ''' <summary>
    ''' Among the fields here, only ConfReportControl uses tServiceConfReportControl, so that type's
    ''' content affects this one element only.
    ''' </summary>
    Private p_element_confreportcontrol As tServiceConfReportControl
    
    Private p_element_getcbvalues As tServiceYesNo
    
    ''' <summary>
    ''' ConfLogControl, GSSE, SupSubscription and ConfSigRef all share tServiceWithMax. Its max has
    ''' no Specified flag, so it is written as 0 when never set.
    ''' </summary>
    Private p_element_conflogcontrol As tServiceWithMax
    
    ''' <summary>
    ''' ReportSettings, LogSettings and GSESettings each have their own type, so any rules about
    ''' their content live in those types and not in this class.
    ''' </summary>
    Private p_element_reportsettings As tReportSettings
    
    Private p_element_logsettings As tLogSettings
    
    Private p_element_gsesettings As tGSESettings
    
    ''' <summary>
    ''' tSMVSettings inherits cbName and datSet tracking from tServiceSettings.
    ''' </summary>
    Private p_element_smvsettings As tSMVSettings
    
    Private p_element_gsedir As tServiceYesNo
    
    Private p_element_goose As tGOOSEcapabilities
    
    Private p_element_gsse As tServiceWithMax
    
    ''' <summary>
    ''' SMVsc holds sampled-value capability and SMVSettings holds sampled-value settings. They are
    ''' separate types, and both may be set on the same instance.
    ''' </summary>
    Private p_element_smvsc As tSMVsc
    
    ''' <summary>
    ''' FileHandling, ConfLNs and ClientServices are declared after SMVsc, which fixes where their
    ''' elements fall in the written XML.
    ''' </summary>
    Private p_element_filehandling As tFileHandling
    
    Private p_element_conflns As tConfLNs
    
    ''' <summary>
    ''' Holds a nested tClientServices object; like every other element field here it is left out of
    ''' the output while Nothing.
    ''' </summary>
    Private p_element_clientservices As tClientServices
    
    Private p_element_confldname As tServiceYesNo
    
    ''' <summary>
    ''' SupSubscription and ConfSigRef share tServiceWithMax with ConfLogControl and GSSE, so a
    ''' change to that type changes all four elements at once.
    ''' </summary>
    Private p_element_supsubscription As tServiceWithMax
    
    Private p_element_confsigref As tServiceWithMax
    
    Private p_element_valuehandling As tValueHandling
    
    ''' <summary>
    ''' RedProt and TimeSyncProt are declared last, so when set they are written after every other
    ''' declared service.
    ''' </summary>
    Private p_element_redprot As tRedProt
    
    Private p_element_timesyncprot As tTimeSyncProt
    
    ''' <summary>
    ''' nameLength is kept as a string, so no numeric check or range check happens here.
    ''' </summary>
    Private p_attribute_nameLength As String
    
    ''' <summary>
    ''' Backs NameLengthSpecified; only the constructor and the NameLength setter write it.
    ''' </summary>
    Private p_attribute_nameLength_specified As Boolean
    
    ''' <summary>
    ''' The element fields need no setup here because they start as Nothing, so a new instance
    ''' declares no services until properties are assigned.
    ''' </summary>
    Public Sub New()
        MyBase.New
        ' nameLength reads "32" until assigned, while NameLengthSpecified stays False. Assigning
        ' "32" explicitly still marks it as given, and nothing can mark it unset again.
        Me.p_attribute_nameLength = "32"
        ' XmlSerializer consults NameLengthSpecified and leaves the nameLength attribute out while
        ' it is False, so the default "32" set just above is never written unless NameLength is
        ' assigned.
        Me.p_attribute_nameLength_specified = false
    End Sub
    
    ''' <summary>
    ''' XmlSerializer writes these elements in property declaration order, so moving a property here
    ''' moves its element in the output.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("DynAssociation", [Namespace]:="http://www.iec.ch/61850/2003/SCL")> _
    Public Property DynAssociation() As tServiceWithOptionalMax
        Get
            ' Returns Nothing when DynAssociation was never declared, so callers must check for
            ' Nothing before reading its max.
            Return Me.p_element_dynassociation
        End Get
        Set
            ' No check is made on the value; assigning Nothing withdraws the DynAssociation
            ' element from the next serialization.
            Me.p_element_dynassociation = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute("SettingGroups", [Namespace]:="http://www.iec.ch/61850/2003/SCL")> _
    Public Property SettingGroups() As SettingGroups
        Get
            Return Me.p_element_settinggroups
        End Get
        Set
            ' Assigning Nothing here removes SettingGroups from the output just as it does for
            ' every other element property.
            Me.p_element_settinggroups = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute("GetDirectory", [Namespace]:="http://www.iec.ch/61850/2003/SCL")> _
    Public Property GetDirectory() As tServiceYesNo
        Get
            Return Me.p_element_getdirectory
        End Get
        Set
            ' During deserialization XmlSerializer calls this setter only when a GetDirectory
            ' element is present, so a missing element leaves the field Nothing.
            Me.p_element_getdirectory = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute("GetDataObjectDefinition", [Namespace]:="http://www.iec.ch/61850/2003/SCL")> _
    Public Property GetDataObjectDefinition() As tServiceYesNo
        Get
            Return Me.p_element_getdataobjectdefinition
        End Get
        Set
            Me.p_element_getdataobjectdefinition = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute("DataObjectDirectory", [Namespace]:="http://www.iec.ch/61850/2003/SCL")> _
    Public Property DataObjectDirectory() As tServiceYesNo
        Get
            Return Me.p_element_dataobjectdirectory
        End Get
        Set
            Me.p_element_dataobjectdirectory = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute("GetDataSetValue", [Namespace]:="http://www.iec.ch/61850/2003/SCL")> _
    Public Property GetDataSetValue() As tServiceYesNo
        Get
            ' A non-Nothing result is the whole meaning of this service: tServiceYesNo carries no
            ' data, so presence alone says the service is declared.
            Return Me.p_element_getdatasetvalue
        End Get
        Set
            Me.p_element_getdatasetvalue = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute("SetDataSetValue", [Namespace]:="http://www.iec.ch/61850/2003/SCL")> _
    Public Property SetDataSetValue() As tServiceYesNo
        Get
            Return Me.p_element_setdatasetvalue
        End Get
        Set
            Me.p_element_setdatasetvalue = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute("DataSetDirectory", [Namespace]:="http://www.iec.ch/61850/2003/SCL")> _
    Public Property DataSetDirectory() As tServiceYesNo
        Get
            Return Me.p_element_datasetdirectory
        End Get
        Set
            Me.p_element_datasetdirectory = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute("ConfDataSet", [Namespace]:="http://www.iec.ch/61850/2003/SCL")> _
    Public Property ConfDataSet() As tServiceForConfDataSet
        Get
            Return Me.p_element_confdataset
        End Get
        Set
            ' Assigning a new tServiceForConfDataSet declares ConfDataSet with whatever max,
            ' maxAttributes and modify that object holds at serialization time.
            Me.p_element_confdataset = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute("DynDataSet", [Namespace]:="http://www.iec.ch/61850/2003/SCL")> _
    Public Property DynDataSet() As tServiceWithMaxAndMaxAttributes
        Get
            Return Me.p_element_dyndataset
        End Get
        Set
            Me.p_element_dyndataset = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute("ReadWrite", [Namespace]:="http://www.iec.ch/61850/2003/SCL")> _
    Public Property ReadWrite() As tServiceYesNo
        Get
            Return Me.p_element_readwrite
        End Get
        Set
            Me.p_element_readwrite = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute("TimerActivatedControl", [Namespace]:="http://www.iec.ch/61850/2003/SCL")> _
    Public Property TimerActivatedControl() As tServiceYesNo
        Get
            ' Returns Nothing unless TimerActivatedControl was assigned or read from XML.
            Return Me.p_element_timeractivatedcontrol
        End Get
        Set
            Me.p_element_timeractivatedcontrol = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute("ConfReportControl", [Namespace]:="http://www.iec.ch/61850/2003/SCL")> _
    Public Property ConfReportControl() As tServiceConfReportControl
        Get
            Return Me.p_element_confreportcontrol
        End Get
        Set
            Me.p_element_confreportcontrol = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute("GetCBValues", [Namespace]:="http://www.iec.ch/61850/2003/SCL")> _
    Public Property GetCBValues() As tServiceYesNo
        Get
            Return Me.p_element_getcbvalues
        End Get
        Set
            Me.p_element_getcbvalues = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute("ConfLogControl", [Namespace]:="http://www.iec.ch/61850/2003/SCL")> _
    Public Property ConfLogControl() As tServiceWithMax
        Get
            Return Me.p_element_conflogcontrol
        End Get
        Set
            ' Assigning a new tServiceWithMax without setting its max declares ConfLogControl with
            ' max written as 0, so set max before serializing if another limit is meant.
            Me.p_element_conflogcontrol = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute("ReportSettings", [Namespace]:="http://www.iec.ch/61850/2003/SCL")> _
    Public Property ReportSettings() As tReportSettings
        Get
            Return Me.p_element_reportsettings
        End Get
        Set
            Me.p_element_reportsettings = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute("LogSettings", [Namespace]:="http://www.iec.ch/61850/2003/SCL")> _
    Public Property LogSettings() As tLogSettings
        Get
            Return Me.p_element_logsettings
        End Get
        Set
            Me.p_element_logsettings = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute("GSESettings", [Namespace]:="http://www.iec.ch/61850/2003/SCL")> _
    Public Property GSESettings() As tGSESettings
        Get
            Return Me.p_element_gsesettings
        End Get
        Set
            Me.p_element_gsesettings = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute("SMVSettings", [Namespace]:="http://www.iec.ch/61850/2003/SCL")> _
    Public Property SMVSettings() As tSMVSettings
        Get
            Return Me.p_element_smvsettings
        End Get
        Set
            ' Setting SMVSettings leaves SMVsc untouched, and SMVSettings is written before
            ' GSEDir, GOOSE, GSSE and SMVsc because of declaration order.
            Me.p_element_smvsettings = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute("GSEDir", [Namespace]:="http://www.iec.ch/61850/2003/SCL")> _
    Public Property GSEDir() As tServiceYesNo
        Get
            Return Me.p_element_gsedir
        End Get
        Set
            Me.p_element_gsedir = value
        End Set
    End Property
    
    ''' <summary>
    ''' GOOSE has its own tGOOSEcapabilities type, while GSSE reuses the plain tServiceWithMax.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("GOOSE", [Namespace]:="http://www.iec.ch/61850/2003/SCL")> _
    Public Property GOOSE() As tGOOSEcapabilities
        Get
            Return Me.p_element_goose
        End Get
        Set
            Me.p_element_goose = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute("GSSE", [Namespace]:="http://www.iec.ch/61850/2003/SCL")> _
    Public Property GSSE() As tServiceWithMax
        Get
            Return Me.p_element_gsse
        End Get
        Set
            ' Stored in its own field, so GSSE and SupSubscription, though of the same type, are
            ' set and written independently.
            Me.p_element_gsse = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute("SMVsc", [Namespace]:="http://www.iec.ch/61850/2003/SCL")> _
    Public Property SMVsc() As tSMVsc
        Get
            Return Me.p_element_smvsc
        End Get
        Set
            Me.p_element_smvsc = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute("FileHandling", [Namespace]:="http://www.iec.ch/61850/2003/SCL")> _
    Public Property FileHandling() As tFileHandling
        Get
            Return Me.p_element_filehandling
        End Get
        Set
            Me.p_element_filehandling = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute("ConfLNs", [Namespace]:="http://www.iec.ch/61850/2003/SCL")> _
    Public Property ConfLNs() As tConfLNs
        Get
            ' Returns Nothing until ConfLNs is assigned or read from XML.
            Return Me.p_element_conflns
        End Get
        Set
            Me.p_element_conflns = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute("ClientServices", [Namespace]:="http://www.iec.ch/61850/2003/SCL")> _
    Public Property ClientServices() As tClientServices
        Get
            Return Me.p_element_clientservices
        End Get
        Set
            Me.p_element_clientservices = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute("ConfLdName", [Namespace]:="http://www.iec.ch/61850/2003/SCL")> _
    Public Property ConfLdName() As tServiceYesNo
        Get
            Return Me.p_element_confldname
        End Get
        Set
            ' Like the other tServiceYesNo setters, any instance declares ConfLdName and Nothing
            ' withdraws it.
            Me.p_element_confldname = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute("SupSubscription", [Namespace]:="http://www.iec.ch/61850/2003/SCL")> _
    Public Property SupSubscription() As tServiceWithMax
        Get
            Return Me.p_element_supsubscription
        End Get
        Set
            Me.p_element_supsubscription = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute("ConfSigRef", [Namespace]:="http://www.iec.ch/61850/2003/SCL")> _
    Public Property ConfSigRef() As tServiceWithMax
        Get
            Return Me.p_element_confsigref
        End Get
        Set
            ' No check is made on the assigned tServiceWithMax or on its max.
            Me.p_element_confsigref = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute("ValueHandling", [Namespace]:="http://www.iec.ch/61850/2003/SCL")> _
    Public Property ValueHandling() As tValueHandling
        Get
            Return Me.p_element_valuehandling
        End Get
        Set
            ' ValueHandling follows ConfSigRef in the output and comes before RedProt and
            ' TimeSyncProt.
            Me.p_element_valuehandling = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute("RedProt", [Namespace]:="http://www.iec.ch/61850/2003/SCL")> _
    Public Property RedProt() As tRedProt
        Get
            Return Me.p_element_redprot
        End Get
        Set
            Me.p_element_redprot = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute("TimeSyncProt", [Namespace]:="http://www.iec.ch/61850/2003/SCL")> _
    Public Property TimeSyncProt() As tTimeSyncProt
        Get
            Return Me.p_element_timesyncprot
        End Get
        Set
            ' Assigning Nothing leaves TimeSyncProt out of the output; there is no separate flag
            ' for this element.
            Me.p_element_timesyncprot = value
        End Set
    End Property
    
    ''' <summary>
    ''' nameLength is an unqualified attribute, unlike the SCL-namespaced elements of this class.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute("nameLength")> _
    Public Property NameLength() As String
        Get
            ' Returns "32" on a fresh instance even though no attribute was given, so check
            ' NameLengthSpecified to tell the default from an explicit value.
            Return Me.p_attribute_nameLength
        End Get
        Set
            ' No parsing happens, so a non-numeric or empty string is stored as is and, once
            ' specified, passed to XmlSerializer unchanged.
            Me.p_attribute_nameLength = value
            ' Every assignment marks the attribute as given, including one made by XmlSerializer
            ' while reading a nameLength attribute; a freshly deserialized instance therefore
            ' reports True exactly when the attribute was present in the XML.
            Me.p_attribute_nameLength_specified = true
        End Set
    End Property
    
    ''' <summary>
    ''' XmlIgnore keeps this flag out of the XML itself, while XmlSerializer still pairs it with
    ''' NameLength through the Specified suffix when deciding whether to write the attribute.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public ReadOnly Property NameLengthSpecified() As Boolean
        Get
            ' Reports the flag set by the constructor and the NameLength setter; it has no setter
            ' of its own, so reading XML updates it only through NameLength.
            Return Me.p_attribute_nameLength_specified
        End Get
    End Property
End Class
End Namespace
