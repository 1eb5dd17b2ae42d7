Imports System.Xml.Serialization

Namespace SCL_Processor3_1
''' <summary>
''' Services a device supports. Every child element is optional: a property left Nothing writes no
''' element, and one missing from the file stays Nothing after reading. Without Order settings,
''' XmlSerializer writes elements in the order it finds the properties, normally the order declared
''' here. Keep new members in the intended position.
''' </summary>
Public Class tServices

    ''' <summary>
    ''' NameLength is text, not a number. It reads "32" when absent and is written only after
    ''' assignment, even if assigned "32".
    ''' </summary>
    Private p_attribute_nameLength As String = "32"
    ''' <summary>
    ''' Tracks whether NameLength has been assigned, not whether its value differs from the default.
    ''' Only the NameLength setter changes it, and nothing sets it back to False. It therefore
    ''' starts False on every new instance and can only go from False to True.
    ''' </summary>
    Private p_attribute_nameLength_specified As Boolean = False
    ''' <summary>
    ''' The element types carry the rules. tServiceYesNo elements show support by presence alone.
    ''' The tServiceWithMax types differ in whether max is always written, optional, or held as
    ''' text.
    ''' </summary>
    Private p_element_dynassociation As tServiceWithOptionalMax
    ''' <summary>
    ''' Each element field starts as Nothing and is touched only by its own property pair. A newly
    ''' constructed tServices, with the flag above still False, serializes as an element with no
    ''' attributes and no children.
    ''' </summary>
    Private p_element_settinggroups As tSettingGroups
    Private p_element_getdirectory As tServiceYesNo
    Private p_element_getdataobjectdefinition As tServiceYesNo
    Private p_element_dataobjectdirectory As tServiceYesNo
    Private p_element_getdatasetvalue As tServiceYesNo
    Private p_element_setdatasetvalue As tServiceYesNo
    Private p_element_datasetdirectory As tServiceYesNo
    Private p_element_confdataset As tServiceForConfDataSet
    Private p_element_dyndataset As tServiceWithMaxAndMaxAttributes
    Private p_element_readwrite As tServiceYesNo
    Private p_element_timeractivatedcontrol As tServiceYesNo
    Private p_element_confreportcontrol As tServiceConfReportControl
    Private p_element_getcbvalues As tServiceYesNo
    ''' <summary>
    ''' ConfLogControl and ConfSigRef share a field type but have separate fields, so setting one
    ''' never changes the other unless the same object is assigned to both.
    ''' </summary>
    Private p_element_conflogcontrol As tServiceWithMaxNonZero
    Private p_element_reportsettings As tReportSettings
    Private p_element_logsettings As tLogSettings
    Private p_element_gsesettings As tGSESettings
    Private p_element_smvsettings As tSMVSettings
    Private p_element_gsedir As tServiceYesNo
    Private p_element_goose As tGOOSEcapabilities
    Private p_element_gsse As tServiceWithMax
    Private p_element_smvsc As tSMVsc
    Private p_element_filehandling As tFileHandling
    Private p_element_conflns As tConfLNs
    Private p_element_clientservices As tClientServices
    Private p_element_confldname As tServiceYesNo
    Private p_element_supsubscription As tSupSubscription
    Private p_element_confsigref As tServiceWithMaxNonZero
    Private p_element_valuehandling As tValueHandling
    Private p_element_redprot As tRedProt
    Private p_element_timesyncprot As tTimeSyncProt
    Private p_element_commprot As tCommProt

    ''' <summary>
    ''' No Namespace is given here, so nameLength is written and read as an unqualified attribute on
    ''' this element. The child elements below all carry the SCL namespace instead.
    ''' </summary>
    <XmlAttribute("nameLength")>
    Public Property NameLength As String
        Get
            ' Returns the stored text whether or not it was ever assigned, so a value of "32"
            ' cannot tell a missing attribute from an explicit one. NameLengthSpecified makes that
            ' distinction.
            Return p_attribute_nameLength
        End Get
        Set(value As String)
            ' The value is stored as given, with no check that it is numeric, so "abc" is kept and
            ' written unchanged. Assigning Nothing replaces the default and raises the flag, so
            ' the getter then returns Nothing rather than "32", and XmlSerializer writes no
            ' attribute for a null string.
            p_attribute_nameLength = value
            ' XmlSerializer fills the property through this setter while reading, so an attribute
            ' present in the file also raises the flag. Example: reading nameLength="32" gives
            ' NameLength "32" and NameLengthSpecified True, and the attribute survives a round
            ' trip. A file without it gives "32" and False, and none is written.
            p_attribute_nameLength_specified = True
        End Set
    End Property
    ''' <summary>
    ''' XmlIgnore stops the flag from being written as data of its own. XmlSerializer still finds it
    ''' by the NameLength-plus-Specified name to decide whether nameLength is written.
    ''' </summary>
    <XmlIgnore()>
    Public ReadOnly Property NameLengthSpecified As Boolean
        Get
            ' There is no setter, so once NameLength has been assigned on an instance, the
            ' attribute is written for that instance from then on.
            Return (p_attribute_nameLength_specified)
        End Get
    End Property

    ''' <summary>
    ''' DynAssociation uses tServiceWithOptionalMax, so its max may be left out. ConfDataSet and
    ''' DynDataSet derive from tServiceWithMax, whose max is always written.
    ''' </summary>
    <XmlElement("DynAssociation", Namespace:="http://www.iec.ch/61850/2003/SCL")>
    Public Property DynAssociation As tServiceWithOptionalMax
        Get
            Return p_element_dynassociation
        End Get
        Set(value As tServiceWithOptionalMax)
            p_element_dynassociation = value
        End Set
    End Property

    ''' <summary>
    ''' Element name and namespace must both match when reading. A child whose name or namespace
    ''' differs does not bind to this property, which then stays Nothing.
    ''' </summary>
    <XmlElement("SettingGroups", Namespace:="http://www.iec.ch/61850/2003/SCL")>
    Public Property SettingGroups As tSettingGroups
        Get
            Return p_element_settinggroups
        End Get
        Set(value As tSettingGroups)
            p_element_settinggroups = value
        End Set
    End Property

    ''' <summary>
    ''' GetDirectory and the other tServiceYesNo elements carry no attributes. Setting one to a new
    ''' instance writes an empty element; setting it to Nothing removes the element.
    ''' </summary>
    <XmlElement("GetDirectory", Namespace:="http://www.iec.ch/61850/2003/SCL")>
    Public Property GetDirectory As tServiceYesNo
        Get
            ' Support is tested by comparing with Nothing. GetDirectory IsNot Nothing is True
            ' exactly when the element was in the file or an instance was assigned.
            Return p_element_getdirectory
        End Get
        Set(value As tServiceYesNo)
            p_element_getdirectory = value
        End Set
    End Property

    ''' <summary>
    ''' GetDataObjectDefinition through DataSetDirectory follow the same presence-only rule as
    ''' GetDirectory. Each has its own field, so setting one never creates or clears a neighbour.
    ''' </summary>
    <XmlElement("GetDataObjectDefinition", Namespace:="http://www.iec.ch/61850/2003/SCL")>
    Public Property GetDataObjectDefinition As tServiceYesNo
        Get
            Return p_element_getdataobjectdefinition
        End Get
        Set(value As tServiceYesNo)
            p_element_getdataobjectdefinition = value
        End Set
    End Property

    <XmlElement("DataObjectDirectory", Namespace:="http://www.iec.ch/61850/2003/SCL")>
    Public Property DataObjectDirectory As tServiceYesNo
        Get
            Return p_element_dataobjectdirectory
        End Get
        Set(value As tServiceYesNo)
            p_element_dataobjectdirectory = value
        End Set
    End Property

    <XmlElement("GetDataSetValue", Namespace:="http://www.iec.ch/61850/2003/SCL")>
    Public Property GetDataSetValue As tServiceYesNo
        Get
            Return p_element_getdatasetvalue
        End Get
        Set(value As tServiceYesNo)
            p_element_getdatasetvalue = value
        End Set
    End Property

    <XmlElement("SetDataSetValue", Namespace:="http://www.iec.ch/61850/2003/SCL")>
    Public Property SetDataSetValue As tServiceYesNo
        Get
            Return p_element_setdatasetvalue
        End Get
        Set(value As tServiceYesNo)
            p_element_setdatasetvalue = value
        End Set
    End Property

    <XmlElement("DataSetDirectory", Namespace:="http://www.iec.ch/61850/2003/SCL")>
    Public Property DataSetDirectory As tServiceYesNo
        Get
            Return p_element_datasetdirectory
        End Get
        Set(value As tServiceYesNo)
            p_element_datasetdirectory = value
        End Set
    End Property

    ''' <summary>
    ''' ConfDataSet adds a modify flag that reads True when absent but is written only after
    ''' assignment.
    ''' </summary>
    <XmlElement("ConfDataSet", Namespace:="http://www.iec.ch/61850/2003/SCL")>
    Public Property ConfDataSet As tServiceForConfDataSet
        Get
            Return p_element_confdataset
        End Get
        Set(value As tServiceForConfDataSet)
            p_element_confdataset = value
        End Set
    End Property

    ''' <summary>
    ''' DynDataSet's maxAttributes is a string. Nothing omits it, while max is always written.
    ''' </summary>
    <XmlElement("DynDataSet", Namespace:="http://www.iec.ch/61850/2003/SCL")>
    Public Property DynDataSet As tServiceWithMaxAndMaxAttributes
        Get
            Return p_element_dyndataset
        End Get
        Set(value As tServiceWithMaxAndMaxAttributes)
            p_element_dyndataset = value
        End Set
    End Property

    ''' <summary>
    ''' ReadWrite and TimerActivatedControl are both presence-only, and their order here decides
    ''' which of the two is written first.
    ''' </summary>
    <XmlElement("ReadWrite", Namespace:="http://www.iec.ch/61850/2003/SCL")>
    Public Property ReadWrite As tServiceYesNo
        Get
            Return p_element_readwrite
        End Get
        Set(value As tServiceYesNo)
            p_element_readwrite = value
        End Set
    End Property

    <XmlElement("TimerActivatedControl", Namespace:="http://www.iec.ch/61850/2003/SCL")>
    Public Property TimerActivatedControl As tServiceYesNo
        Get
            Return p_element_timeractivatedcontrol
        End Get
        Set(value As tServiceYesNo)
            p_element_timeractivatedcontrol = value
        End Set
    End Property

    ''' <summary>
    ''' ConfReportControl's bufMode and bufConf are written only after assignment. Its max is always
    ''' written.
    ''' </summary>
    <XmlElement("ConfReportControl", Namespace:="http://www.iec.ch/61850/2003/SCL")>
    Public Property ConfReportControl As tServiceConfReportControl
        Get
            Return p_element_confreportcontrol
        End Get
        Set(value As tServiceConfReportControl)
            p_element_confreportcontrol = value
        End Set
    End Property

    ''' <summary>
    ''' GetCBValues is presence-only like GetDirectory, so an empty element in the file is enough to
    ''' make it non-Nothing.
    ''' </summary>
    <XmlElement("GetCBValues", Namespace:="http://www.iec.ch/61850/2003/SCL")>
    Public Property GetCBValues As tServiceYesNo
        Get
            Return p_element_getcbvalues
        End Get
        Set(value As tServiceYesNo)
            p_element_getcbvalues = value
        End Set
    End Property

    ''' <summary>
    ''' ConfLogControl and ConfSigRef share tServiceWithMaxNonZero. Its max is a string written
    ''' exactly as assigned and omitted when Nothing.
    ''' </summary>
    <XmlElement("ConfLogControl", Namespace:="http://www.iec.ch/61850/2003/SCL")>
    Public Property ConfLogControl As tServiceWithMaxNonZero
        Get
            Return p_element_conflogcontrol
        End Get
        Set(value As tServiceWithMaxNonZero)
            p_element_conflogcontrol = value
        End Set
    End Property

    ''' <summary>
    ''' ReportSettings carries its own attributes plus cbName and datSet from the base
    ''' tServiceSettings. All of them are guarded by Specified flags.
    ''' </summary>
    <XmlElement("ReportSettings", Namespace:="http://www.iec.ch/61850/2003/SCL")>
    Public Property ReportSettings As tReportSettings
        Get
            ' A file without ReportSettings leaves this Nothing, so callers reading its attributes
            ' have to test for Nothing first.
            Return p_element_reportsettings
        End Get
        Set(value As tReportSettings)
            p_element_reportsettings = value
        End Set
    End Property

    ''' <summary>
    ''' LogSettings, GSESettings and SMVSettings each hold their own settings type. Assigning one of
    ''' them leaves the others Nothing and writes only that element.
    ''' </summary>
    <XmlElement("LogSettings", Namespace:="http://www.iec.ch/61850/2003/SCL")>
    Public Property LogSettings As tLogSettings
        Get
            Return p_element_logsettings
        End Get
        Set(value As tLogSettings)
            p_element_logsettings = value
        End Set
    End Property

    <XmlElement("GSESettings", Namespace:="http://www.iec.ch/61850/2003/SCL")>
    Public Property GSESettings As tGSESettings
        Get
            Return p_element_gsesettings
        End Get
        Set(value As tGSESettings)
            p_element_gsesettings = value
        End Set
    End Property

    <XmlElement("SMVSettings", Namespace:="http://www.iec.ch/61850/2003/SCL")>
    Public Property SMVSettings As tSMVSettings
        Get
            Return p_element_smvsettings
        End Get
        Set(value As tSMVSettings)
            p_element_smvsettings = value
        End Set
    End Property

    ''' <summary>
    ''' XML names are case-sensitive, so the element must be spelled GSEDir exactly. A file using
    ''' other casing leaves this property Nothing.
    ''' </summary>
    <XmlElement("GSEDir", Namespace:="http://www.iec.ch/61850/2003/SCL")>
    Public Property GSEDir As tServiceYesNo
        Get
            Return p_element_gsedir
        End Get
        Set(value As tServiceYesNo)
            p_element_gsedir = value
        End Set
    End Property

    ''' <summary>
    ''' GOOSE and GSSE are separate elements with separate types. A device declaring both gets two
    ''' elements, and reading one never fills the other.
    ''' </summary>
    <XmlElement("GOOSE", Namespace:="http://www.iec.ch/61850/2003/SCL")>
    Public Property GOOSE As tGOOSEcapabilities
        Get
            Return p_element_goose
        End Get
        Set(value As tGOOSEcapabilities)
            p_element_goose = value
        End Set
    End Property

    ''' <summary>
    ''' GSSE uses tServiceWithMax, so any instance writes max, as "0" if never assigned.
    ''' </summary>
    <XmlElement("GSSE", Namespace:="http://www.iec.ch/61850/2003/SCL")>
    Public Property GSSE As tServiceWithMax
        Get
            Return p_element_gsse
        End Get
        Set(value As tServiceWithMax)
            p_element_gsse = value
        End Set
    End Property

    ''' <summary>
    ''' The mixed-case name SMVsc must match the file exactly, for the same case-sensitivity reason
    ''' as GSEDir.
    ''' </summary>
    <XmlElement("SMVsc", Namespace:="http://www.iec.ch/61850/2003/SCL")>
    Public Property SMVsc As tSMVsc
        Get
            Return p_element_smvsc
        End Get
        Set(value As tSMVsc)
            p_element_smvsc = value
        End Set
    End Property

    <XmlElement("FileHandling", Namespace:="http://www.iec.ch/61850/2003/SCL")>
    Public Property FileHandling As tFileHandling
        Get
            Return p_element_filehandling
        End Get
        Set(value As tFileHandling)
            p_element_filehandling = value
        End Set
    End Property

    <XmlElement("ConfLNs", Namespace:="http://www.iec.ch/61850/2003/SCL")>
    Public Property ConfLNs As tConfLNs
        Get
            Return p_element_conflns
        End Get
        Set(value As tConfLNs)
            p_element_conflns = value
        End Set
    End Property

    ''' <summary>
    ''' ClientServices is a nested element whose contents come from its own type's members. This
    ''' property only decides whether that element appears at all.
    ''' </summary>
    <XmlElement("ClientServices", Namespace:="http://www.iec.ch/61850/2003/SCL")>
    Public Property ClientServices As tClientServices
        Get
            Return p_element_clientservices
        End Get
        Set(value As tClientServices)
            p_element_clientservices = value
        End Set
    End Property

    ''' <summary>
    ''' ConfLdName is presence-only, and its exact casing, including the lower-case "d", must match
    ''' the file.
    ''' </summary>
    <XmlElement("ConfLdName", Namespace:="http://www.iec.ch/61850/2003/SCL")>
    Public Property ConfLdName As tServiceYesNo
        Get
            Return p_element_confldname
        End Get
        Set(value As tServiceYesNo)
            p_element_confldname = value
        End Set
    End Property

    <XmlElement("SupSubscription", Namespace:="http://www.iec.ch/61850/2003/SCL")>
    Public Property SupSubscription As tSupSubscription
        Get
            Return p_element_supsubscription
        End Get
        Set(value As tSupSubscription)
            p_element_supsubscription = value
        End Set
    End Property

    ''' <summary>
    ''' If one object is assigned to both ConfSigRef and ConfLogControl, it is written twice.
    ''' Reading the file back yields two separate objects, because XmlSerializer keeps no shared
    ''' references.
    ''' </summary>
    <XmlElement("ConfSigRef", Namespace:="http://www.iec.ch/61850/2003/SCL")>
    Public Property ConfSigRef As tServiceWithMaxNonZero
        Get
            Return p_element_confsigref
        End Get
        Set(value As tServiceWithMaxNonZero)
            p_element_confsigref = value
        End Set
    End Property

    <XmlElement("ValueHandling", Namespace:="http://www.iec.ch/61850/2003/SCL")>
    Public Property ValueHandling As tValueHandling
        Get
            Return p_element_valuehandling
        End Get
        Set(value As tValueHandling)
            p_element_valuehandling = value
        End Set
    End Property

    <XmlElement("RedProt", Namespace:="http://www.iec.ch/61850/2003/SCL")>
    Public Property RedProt As tRedProt
        Get
            Return p_element_redprot
        End Get
        Set(value As tRedProt)
            p_element_redprot = value
        End Set
    End Property

    <XmlElement("TimeSyncProt", Namespace:="http://www.iec.ch/61850/2003/SCL")>
    Public Property TimeSyncProt As tTimeSyncProt
        Get
            Return p_element_timesyncprot
        End Get
        Set(value As tTimeSyncProt)
            p_element_timesyncprot = value
        End Set
    End Property

    ''' <summary>
    ''' CommProt is declared last, so it is written after every other child. A new property declared
    ''' after it would be written after CommProt.
    ''' </summary>
    <XmlElement("CommProt", Namespace:="http://www.iec.ch/61850/2003/SCL")>
    Public Property CommProt As tCommProt
        Get
            Return p_element_commprot
        End Get
        Set(value As tCommProt)
            p_element_commprot = value
        End Set
    End Property
End Class
End Namespace
