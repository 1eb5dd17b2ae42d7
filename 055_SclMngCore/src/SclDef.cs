/*
 * Holds the fixed vocabulary for reading and writing SCL XML: its namespace, file extensions,
 * element and attribute local names, private key strings, default address values, and enums with
 * lookup tables. Every member is static and set once during type initialization, so all callers
 * share one set of values and no instance is needed to reach them. Element names are meant to be
 * joined with the namespace to form qualified names. Attribute names need no namespace, because
 * unprefixed XML attributes belong to none. The two dictionaries turn enum values into text or
 * categories, and their keys cover every distinct value of the enum they index.
 */
using System;
using System.Collections.Generic;
using System.Xml.Linq;

namespace SclMng.Core
{
    /// <summary>
    /// Every member below is static, so an instance carries no state of its own.
    /// </summary>
    public class SclDef
    {
        /// <summary>
        /// The constructor does nothing; creating an instance gives no access to anything the
        /// static members do not already offer.
        /// </summary>
        public SclDef()
        {
        }

        /// <summary>
        /// Element lookups must use this namespace, as in ns_scl + SCL_E_IED. A bare local name
        /// such as "IED" builds an XName in no namespace, so Element or Elements calls with it
        /// return nothing for elements in the SCL namespace.
        /// </summary>
        public static readonly XNamespace ns_scl = (XNamespace)"http://www.iec.ch/61850/2003/SCL";

        /// <summary>
        /// Each extension includes its leading dot and is lower case, so ordinary string equality
        /// does not match "icd" or ".ICD".
        /// </summary>
        public static readonly string SCL_ICD_ext = ".icd";
        public static readonly string SCL_IID_ext = ".iid";
        public static readonly string SCL_CID_ext = ".cid";
        public static readonly string SCL_SCD_ext = ".scd";

        /// <summary>
        /// Only the text for each service type is stored; turning text back into an enum value
        /// means scanning the values. SCL_ServiceType.GOOSE has the same underlying value as
        /// SCL_GOOSE, so looking it up returns "GOOSE". Adding a separate entry for that alias
        /// would make the collection initializer's Add throw for a duplicate key during type
        /// initialization.
        /// </summary>
        public static readonly Dictionary<SCL_ServiceType, string> SCL_ServiceType_value = new Dictionary<SCL_ServiceType, string>{ { SCL_ServiceType.SCL_POLL, "Poll"}
                                                    ,{ SCL_ServiceType.SCL_REPORT, "Report"}
                                                    ,{ SCL_ServiceType.SCL_GOOSE, "GOOSE"}
                                                    ,{ SCL_ServiceType.SCL_SMV, "SMV"} };


        #region SCL CDC
        /// <summary>
        /// Members take underlying values 0 to 50 in declaration order, so SPS is 0, MV is 10 and
        /// OTS is 50. Inserting or reordering members shifts every later value, which changes any
        /// integer already stored or compared. ToString returns the member name, for example "MV".
        /// </summary>
        public enum SCL_CDC
        {
            SPS,
            DPS,
            INS,
            ENS,
            ACT,
            ACD,
            SEC,
            BCR,
            HST,
            VSS,
            MV,
            CMV,
            SAV,
            WYE,
            DEL,
            SEQ,
            HMV,
            HWYE,
            HDEL,
            SPC,
            DPC,
            INC,
            ENC,
            BSC,
            ISC,
            APC,
            BAC,
            SPG,
            ING,
            ENG,
            ORG,
            TSG,
            CUG,
            VSG,
            ASG,
            CURVE,
            CSG,
            DPL,
            LPL,
            CSD,
            VSD,
            CST,
            BTS,
            UTS,
            LTS,
            GTS,
            MTS,
            NTS,
            STS,
            CTS,
            OTS
        }

        /// <summary>
        /// Seven categories, numbered 0 to 6 in declaration order. SCL_CDC_CAT_Dict assigns each
        /// SCL_CDC member to one of them.
        /// </summary>
        public enum SCL_CDC_CAT
        {
            SCL_CDC_CAT_STATUS,
            SCL_CDC_CAT_CONTROL,
            SCL_CDC_CAT_ANALOGUE,
            SCL_CDC_CAT_SETTING_STATUS,
            SCL_CDC_CAT_SETTING_ANALOGUE,
            SCL_CDC_CAT_COMMON,
            SCL_CDC_CAT_SERVICE_TRACKING
        }

        /// <summary>
        /// Contains exactly one entry for each of the 51 SCL_CDC members, so the indexer succeeds
        /// for any declared member. It throws KeyNotFoundException for an integer cast outside 0 to
        /// 50, or for a member added to SCL_CDC without a matching entry here. DPS appears after
        /// CST, but entry order has no effect on lookups. The trailing numbers equal the underlying
        /// enum values: BTS is 42 because it is the 43rd declared member. The counts are 10 status,
        /// 9 analogue, 8 control, 7 setting status, 3 setting analogue, 4 common and 10 service
        /// tracking. The field cannot be reassigned, but its entries can still be changed at run
        /// time.
        /// </summary>
        public static readonly Dictionary<SCL_CDC, SCL_CDC_CAT> SCL_CDC_CAT_Dict = new Dictionary<SCL_CDC, SCL_CDC_CAT>()
        {
            {SCL_CDC.SPS , SCL_CDC_CAT.SCL_CDC_CAT_STATUS},
            {SCL_CDC.INS , SCL_CDC_CAT.SCL_CDC_CAT_STATUS},
            {SCL_CDC.ENS , SCL_CDC_CAT.SCL_CDC_CAT_STATUS},
            {SCL_CDC.ACT , SCL_CDC_CAT.SCL_CDC_CAT_STATUS},
            {SCL_CDC.ACD , SCL_CDC_CAT.SCL_CDC_CAT_STATUS},
            {SCL_CDC.SEC , SCL_CDC_CAT.SCL_CDC_CAT_STATUS},
            {SCL_CDC.BCR , SCL_CDC_CAT.SCL_CDC_CAT_STATUS},
            {SCL_CDC.HST , SCL_CDC_CAT.SCL_CDC_CAT_STATUS},
            {SCL_CDC.VSS , SCL_CDC_CAT.SCL_CDC_CAT_STATUS},
            {SCL_CDC.MV , SCL_CDC_CAT.SCL_CDC_CAT_ANALOGUE},
            {SCL_CDC.CMV , SCL_CDC_CAT.SCL_CDC_CAT_ANALOGUE},
            {SCL_CDC.SAV , SCL_CDC_CAT.SCL_CDC_CAT_ANALOGUE},
            {SCL_CDC.WYE , SCL_CDC_CAT.SCL_CDC_CAT_ANALOGUE},
            {SCL_CDC.DEL , SCL_CDC_CAT.SCL_CDC_CAT_ANALOGUE},
            {SCL_CDC.SEQ , SCL_CDC_CAT.SCL_CDC_CAT_ANALOGUE},
            {SCL_CDC.HMV , SCL_CDC_CAT.SCL_CDC_CAT_ANALOGUE},
            {SCL_CDC.HWYE , SCL_CDC_CAT.SCL_CDC_CAT_ANALOGUE},
            {SCL_CDC.HDEL , SCL_CDC_CAT.SCL_CDC_CAT_ANALOGUE},
            {SCL_CDC.SPC , SCL_CDC_CAT.SCL_CDC_CAT_CONTROL},
            {SCL_CDC.DPC , SCL_CDC_CAT.SCL_CDC_CAT_CONTROL},
            {SCL_CDC.INC , SCL_CDC_CAT.SCL_CDC_CAT_CONTROL},
            {SCL_CDC.ENC , SCL_CDC_CAT.SCL_CDC_CAT_CONTROL},
            {SCL_CDC.BSC , SCL_CDC_CAT.SCL_CDC_CAT_CONTROL},
            {SCL_CDC.ISC , SCL_CDC_CAT.SCL_CDC_CAT_CONTROL},
            {SCL_CDC.APC , SCL_CDC_CAT.SCL_CDC_CAT_CONTROL},
            {SCL_CDC.BAC , SCL_CDC_CAT.SCL_CDC_CAT_CONTROL},
            {SCL_CDC.SPG , SCL_CDC_CAT.SCL_CDC_CAT_SETTING_STATUS},
            {SCL_CDC.ING , SCL_CDC_CAT.SCL_CDC_CAT_SETTING_STATUS},
            {SCL_CDC.ENG , SCL_CDC_CAT.SCL_CDC_CAT_SETTING_STATUS},
            {SCL_CDC.ORG , SCL_CDC_CAT.SCL_CDC_CAT_SETTING_STATUS},
            {SCL_CDC.TSG , SCL_CDC_CAT.SCL_CDC_CAT_SETTING_STATUS},
            {SCL_CDC.CUG , SCL_CDC_CAT.SCL_CDC_CAT_SETTING_STATUS},
            {SCL_CDC.VSG , SCL_CDC_CAT.SCL_CDC_CAT_SETTING_STATUS},
            {SCL_CDC.ASG , SCL_CDC_CAT.SCL_CDC_CAT_SETTING_ANALOGUE},
            {SCL_CDC.CURVE , SCL_CDC_CAT.SCL_CDC_CAT_SETTING_ANALOGUE},
            {SCL_CDC.CSG , SCL_CDC_CAT.SCL_CDC_CAT_SETTING_ANALOGUE},
            {SCL_CDC.DPL , SCL_CDC_CAT.SCL_CDC_CAT_COMMON},
            {SCL_CDC.LPL , SCL_CDC_CAT.SCL_CDC_CAT_COMMON},
            {SCL_CDC.CSD , SCL_CDC_CAT.SCL_CDC_CAT_COMMON},
            {SCL_CDC.VSD , SCL_CDC_CAT.SCL_CDC_CAT_COMMON},
            {SCL_CDC.CST , SCL_CDC_CAT.SCL_CDC_CAT_SERVICE_TRACKING},
            {SCL_CDC.DPS , SCL_CDC_CAT.SCL_CDC_CAT_STATUS},
            {SCL_CDC.BTS , SCL_CDC_CAT.SCL_CDC_CAT_SERVICE_TRACKING},//042
            {SCL_CDC.UTS , SCL_CDC_CAT.SCL_CDC_CAT_SERVICE_TRACKING},//043
            {SCL_CDC.LTS , SCL_CDC_CAT.SCL_CDC_CAT_SERVICE_TRACKING},//044
            {SCL_CDC.GTS , SCL_CDC_CAT.SCL_CDC_CAT_SERVICE_TRACKING},//045
            {SCL_CDC.MTS , SCL_CDC_CAT.SCL_CDC_CAT_SERVICE_TRACKING},//046
            {SCL_CDC.NTS , SCL_CDC_CAT.SCL_CDC_CAT_SERVICE_TRACKING},//047
            {SCL_CDC.STS , SCL_CDC_CAT.SCL_CDC_CAT_SERVICE_TRACKING},//048
            {SCL_CDC.CTS , SCL_CDC_CAT.SCL_CDC_CAT_SERVICE_TRACKING},//049
            {SCL_CDC.OTS , SCL_CDC_CAT.SCL_CDC_CAT_SERVICE_TRACKING},//050
        };
        #endregion

        #region IEC NAME
        /// <summary>
        /// These are chars, so string.Split and IndexOf can use them directly. Splitting
        /// "LD0/LLN0.Mod.stVal" at '/' gives "LD0" and "LLN0.Mod.stVal". Splitting the second part
        /// at '.' gives three segments.
        /// </summary>
        public static readonly char IECRefLDLNSep = '/';   //IEC 61850-7-2 10.8 => LD Name Separator’/’ (61850-8-0)
        public static readonly char IECRefSep = '.';       //IEC 61850-7-2 10.8 => Separator ’.’ (61850-8-0)
        /// <summary>
        /// Replacing IECRefSep with this char in a dotted reference gives its '$' form. For
        /// example, "Mod.stVal" becomes "Mod$stVal".
        /// </summary>
        public static readonly char IECMMSRefSep = '$';    //IEC 61850-7-2 10.8 => MMS $ Separator  (61850-8-0)
        #endregion






        #region SCL

        #region SCL Const
        public static readonly string SCL_V_Manufacturer = "ZALLANEX";
        public static readonly string SCL_V_ICD_IEDNAME = "TEMPLATE";

        /// <summary>
        /// Only four distinct values exist, 0 to 3; the last four names are aliases that share
        /// them, so IED == IED_Px3x is true. Because of that, ToString on a shared value may return
        /// either name. A switch cannot have case labels for both IED and IED_Px3x, since they are
        /// the same constant. Enum.GetNames still returns all eight names.
        /// </summary>
        public enum SCL_IED_RANGE
        {
            IED_Px3x,
            IED_Px4x,
            IED_SMTB,//SMT-C790, 
            IED_UNKNOWN,
            // The plug-ins' names for the same ranges
            IED = IED_Px3x, LNODE_TYPE = IED_Px4x, System = IED_SMTB, Undefined = IED_UNKNOWN
        }

        /// <summary>
        /// SCL_ICD, SCL_IID, SCL_CID and SCL_SCD are the powers of two 1, 2, 4 and 8, so they
        /// combine without overlap. For example, SCL_ICD | SCL_CID is 5, and HasFlag(SCL_CID) on it
        /// is true. SCL_UNkNOWN and INVALID are both 0, so HasFlag with either is true for every
        /// value.
        /// </summary>
        [Flags]
        public enum SCL_ENTITY
        {
            SCL_UNkNOWN = 0x000,
            SCL_ICD = 0x001,
            SCL_IID = 0x002,
            SCL_CID = 0x004,
            SCL_SCD = 0x008,
            /// <summary>
            /// INVALID is an alias of 0, so it cannot be told apart from SCL_UNkNOWN. A variable
            /// set to INVALID compares equal to SCL_UNkNOWN.
            /// </summary>
            INVALID = SCL_UNkNOWN
        }

        /// <summary>
        /// Private/type keys are matched as exact, case-sensitive strings against the file content,
        /// including spaces. "FennoZa Poll Rate" has spaces where the other keys use hyphens, so any
        /// change to these values breaks reading existing files.
        /// </summary>
        public static readonly string SCL_V_IED_type_ModellingToolID = "FennoZa-ModellingToolID";
        public static readonly string SCL_V_IED_type_FennoZa_ModellingToolVersion = "FennoZa-ModellingToolVersion";
        public static readonly string SCL_V_IED_type_FennoZa_CIDVersion = "FennoZa-CIDVersion";
        public static readonly string SCL_V_IED_type_FennoZa_ModelNumber = "FennoZa-ModelNumber";
        public static readonly string SCL_V_IED_type_FennoZa_SNTPServers = "FennoZa-SNTPServers";
        public static readonly string SCL_V_IED_type_FennoZa_SNTPPollRate = "FennoZa Poll Rate";
        /// <summary>
        /// This key and the next differ in more than their trailing digit. Each must be kept
        /// character for character as written.
        /// </summary>
        public static readonly string SCL_V_IED_type_SNTP_External_Server1 = "SNPP External Server 1 IP Address";
        public static readonly string SCL_V_IED_type_SNTP_External_Server2 = "SNTP External Server 2 IP Address";
        public static readonly string SCL_V_IED_type_FennoZa_TimeServer = "FennoZa-TimeServer";
        public static readonly string SCL_V_IED_type_FennoZa_UniqueID = "FennoZa-UniqueID";
        public static readonly string SCL_V_IED_type_FennoZa_MCLVersion = "FennoZa-MCLVersion";

        /// <summary>
        /// These three keys have no hyphen or prefix, unlike the hyphenated keys above. They are
        /// separate strings and are not derived from those keys.
        /// </summary>
        public static readonly string SCL_V_IED_type_ZallanexSclMngToolID = "ZallanexSclMngToolID";
        public static readonly string SCL_V_IED_type_ZallanexSclMngToolVersion = "ZallanexSclMngToolVersion";
        public static readonly string SCL_V_IED_type_ZallanexSclMngToolParam = "ZallanexSclMngToolParam";

        /// <summary>
        /// The key written to and read from files is "ZallanexSclMngToolConfigBackup", not the
        /// field name. Renaming the field is harmless, but changing the value stops existing files
        /// from being recognised.
        /// </summary>
        public static readonly string SCL_V_IED_type_ZallanexSclMngToolOrginalConfigVersion = "ZallanexSclMngToolConfigBackup";

        /// <summary>
        /// The field name lacks the SCL_V_ prefix its neighbours carry, so a search by prefix
        /// misses it. The value contains a space.
        /// </summary>
        public static readonly string ConnectedAP_Private_type_TCP_Keepalive = "TCP Keepalive";
        /// <summary>
        /// Each key for a second interface is the matching primary key below with "2nd-" in front.
        /// For example, "2nd-IP" pairs with "IP", and "2nd-OSI-PSEL" pairs with "OSI-PSEL".
        /// </summary>
        public static readonly string SCL_V_ConnectedAP_Private_type_2nd_SUBNET_NAME = "2nd-SUBNET-NAME";
        public static readonly string SCL_V_ConnectedAP_Private_type_2nd_IP = "2nd-IP";
        public static readonly string SCL_V_ConnectedAP_Private_type_2nd_IP_SUBNET = "2nd-IP-SUBNET";
        /// <summary>
        /// The field name has no "_type_" segment, unlike its neighbours; only the value matters
        /// for matching text.
        /// </summary>
        public static readonly string SCL_V_ConnectedAP_Private_2nd_IP_GATEWAY = "2nd-IP-GATEWAY";
        public static readonly string SCL_V_ConnectedAP_Private_type_2nd_OSI_PSEL = "2nd-OSI-PSEL";
        public static readonly string SCL_V_ConnectedAP_Private_type_2nd_OSI_SSEL = "2nd-OSI-SSEL";
        public static readonly string SCL_V_ConnectedAP_Private_type_2nd_OSI_TSEL = "2nd-OSI-TSEL";

        public static readonly string SCL_V_ConnectedAP_AddressP_type_IP = "IP";
        public static readonly string SCL_V_ConnectedAP_AddressP_type_IP_SUBNET = "IP-SUBNET";
        /// <summary>
        /// As with its second-interface counterpart, "_type_" is missing from this field name, but
        /// the value follows the same pattern.
        /// </summary>
        public static readonly string SCL_V_ConnectedAP_AddressP_IP_GATEWAY = "IP-GATEWAY";
        public static readonly string SCL_V_ConnectedAP_AddressP_type_OSI_PSEL = "OSI-PSEL";
        public static readonly string SCL_V_ConnectedAP_AddressP_type_OSI_SSEL = "OSI-SSEL";
        public static readonly string SCL_V_ConnectedAP_AddressP_type_OSI_TSEL = "OSI-TSEL";
        /// <summary>
        /// Defaults are kept as text so leading zeros survive. Parsing "00000001" as an integer
        /// gives 1 and loses the eight-character width. Likewise, the "0001" selectors would shrink
        /// to 1.
        /// </summary>
        public static readonly string SCL_V_ConnectedAP_AddressP_IP_Default = "0.0.0.0";
        public static readonly string SCL_V_ConnectedAP_AddressP_OSI_PSEL_Default = "00000001";
        public static readonly string SCL_V_ConnectedAP_AddressP_OSI_SSEL_Default = "0001";
        public static readonly string SCL_V_ConnectedAP_AddressP_OSI_TSEL_Default = "0001";

        /// <summary>
        /// Second-interface GSE keys add "-2" at the end. This differs from the "2nd-" prefix used
        /// for the ConnectedAP keys above, so the two sets cannot be built with one rule.
        /// </summary>
        public static readonly string SCL_V_ConnectedAP_GSE_Private_type_MAC_2 = "MAC-2";
        public static readonly string SCL_V_ConnectedAP_GSE_Private_type_APPID_2 = "APPID-2";
        public static readonly string SCL_V_ConnectedAP_GSE_Private_type_VLAN_2 = "VLAN-2";
        public static readonly string SCL_V_ConnectedAP_GSE_Private_type_VLAN_PRIORITY_2 = "VLAN-PRIORITY-2";

        /// <summary>
        /// The MAC default is six hyphen-separated hex pairs, so ordinary string comparison does
        /// not match a colon-separated or lower-case form of the same address.
        /// </summary>
        public static readonly string SCL_V_ConnectedAP_GSE_DefMac = "01-0C-CD-01-00-00";
        /// <summary>
        /// APPID has four characters and VLAN has three. As text, they keep those widths, including
        /// their zeros.
        /// </summary>
        public static readonly string SCL_V_ConnectedAP_GSE_DefAppId = "0000";
        public static readonly string SCL_V_ConnectedAP_GSE_DefVlan = "000";
        public static readonly string SCL_V_ConnectedAP_GSE_DefVlanPriority = "4";

        public static readonly string SCL_V_ConnectedAP_GSE_AddressP_type_MAC = "MAC-Address";
        public static readonly string SCL_V_ConnectedAP_GSE_AddressP_type_APPID = "APPID";
        public static readonly string SCL_V_ConnectedAP_GSE_AddressP_type_VLAN = "VLAN-ID";
        public static readonly string SCL_V_ConnectedAP_GSE_AddressP_type_VLAN_PRIORITY = "VLAN-PRIORITY";
        /// <summary>
        /// These three are private keys, despite sitting among the address types. Their field names
        /// say Private_type.
        /// </summary>
        public static readonly string SCL_V_ConnectedAP_GSE_Private_type_Interface1_Publish_Enable = "Interface1-Publish-Enable";
        public static readonly string SCL_V_ConnectedAP_GSE_Private_type_Interface2_Publish_Enable = "Interface2-Publish-Enable";
        public static readonly string SCL_V_ConnectedAP_GSE_Private_type_GOOSE_Publishing_PB = "GOOSE-Publishing-PB";

        /// <summary>
        /// This string is unrelated to the SCL_IED_RANGE.System alias. ToString on that enum value
        /// may return "IED_SMTB" rather than "System", so it should not be used to produce this
        /// text.
        /// </summary>
        public static readonly string SCL_V_Default_System_LDevice = "System";
        #endregion

        #region SCL Element
        /// <summary>
        /// Local names only. Combine each with ns_scl before calling Element or Elements, and keep
        /// the exact case, because XML names are case-sensitive.
        /// </summary>
        public static readonly string SCL_E_AccessControl = "AccessControl";
        public static readonly string SCL_E_AccessPoint = "AccessPoint";
        public static readonly string SCL_E_Address = "Address";
        public static readonly string SCL_E_Association = "Association";
        public static readonly string SCL_E_Authentication = "Authentication";
        public static readonly string SCL_E_BDA = "BDA";        //Basic Data Attribute
        public static readonly string SCL_E_BitRate = "BitRate";
        public static readonly string SCL_E_ClientLN = "ClientLN";
        public static readonly string SCL_E_ClientServices = "ClientServices";
        public static readonly string SCL_E_CommProt = "CommProt";
        public static readonly string SCL_E_Communication = "Communication";
        public static readonly string SCL_E_ConfDataSet = "ConfDataSet";
        public static readonly string SCL_E_ConfLdName = "ConfLdName";
        public static readonly string SCL_E_ConfLNs = "ConfLNs";
        public static readonly string SCL_E_ConfLogControl = "ConfLogControl";
        public static readonly string SCL_E_ConfReportControl = "ConfReportControl";
        public static readonly string SCL_E_ConfSG = "ConfSG";
        public static readonly string SCL_E_ConfSigRef = "ConfSigRef";
        public static readonly string SCL_E_ConnectedAP = "ConnectedAP";
        public static readonly string SCL_E_DA = "DA";          //Data Attribute
        public static readonly string SCL_E_DAI = "DAI";        //Data Attribute Instance
        public static readonly string SCL_E_DataObjectDirectory = "DataObjectDirectory";
        public static readonly string SCL_E_DataSet = "DataSet";
        public static readonly string SCL_E_DataSetDirectory = "DataSetDirectory";
        public static readonly string SCL_E_DataTypeTemplates = "DataTypeTemplates";
        public static readonly string SCL_E_DAType = "DAType";      // Data Attribute Type
        public static readonly string SCL_E_DO = "DO";          //Data Object
        public static readonly string SCL_E_DOI = "DOI";        //Data Object Instance
        public static readonly string SCL_E_DOType = "DOType";  // Data Object Type
        public static readonly string SCL_E_DynAssociation = "DynAssociation";
        public static readonly string SCL_E_DynDataSet = "DynDataSet";
        public static readonly string SCL_E_EnumType = "EnumType";
        public static readonly string SCL_E_EnumVal = "EnumVal";
        public static readonly string SCL_E_ExtRef = "ExtRef";
        public static readonly string SCL_E_FCDA = "FCDA";      //Functionally Constrained Data Attribute
        public static readonly string SCL_E_FileHandling = "FileHandling";
        public static readonly string SCL_E_GetCBValues = "GetCBValues";
        public static readonly string SCL_E_GetDataObjectDefinition = "GetDataObjectDefinition";
        public static readonly string SCL_E_GetDataSetValue = "GetDataSetValue";
        public static readonly string SCL_E_GetDirectory = "GetDirectory";
        public static readonly string SCL_E_GOOSE = "GOOSE";
        public static readonly string SCL_E_GOOSESecurity = "GOOSESecurity";
        public static readonly string SCL_E_GSE = "GSE";
        public static readonly string SCL_E_GSEControl = "GSEControl";
        public static readonly string SCL_E_GSEDir = "GSEDir";
        public static readonly string SCL_E_GSESettings = "GSESettings";
        public static readonly string SCL_E_GSSE = "GSSE";
        public static readonly string SCL_E_Header = "Header";
        public static readonly string SCL_E_History = "History";
        public static readonly string SCL_E_Hitem = "Hitem";
        public static readonly string SCL_E_IED = "IED";
        public static readonly string SCL_E_IEDName = "IEDName";
        public static readonly string SCL_E_Inputs = "Inputs";
        public static readonly string SCL_E_IssuerName = "IssuerName";
        public static readonly string SCL_E_KDC = "KDC";
        public static readonly string SCL_E_LDevice = "LDevice";
        public static readonly string SCL_E_LN = "LN";          //Logical Node
        /// <summary>
        /// LN0 is a different element name from LN, so a search for LN elements does not return LN0
        /// elements. Code that walks every logical node has to query both names.
        /// </summary>
        public static readonly string SCL_E_LN0 = "LN0";        //Logical Node
        public static readonly string SCL_E_LNodeType = "LNodeType";
        public static readonly string SCL_E_Log = "Log";
        public static readonly string SCL_E_LogControl = "LogControl";
        public static readonly string SCL_E_LogSettings = "LogSettings";
        public static readonly string SCL_E_MaxTime = "MaxTime";
        public static readonly string SCL_E_MinTime = "MinTime";
        public static readonly string SCL_E_OptFields = "OptFields";
        public static readonly string SCL_E_P = "P";
        public static readonly string SCL_E_PhysConn = "PhysConn";
        /// <summary>
        /// The same "Private" element name carries all of the key strings in the region above. A
        /// key is one of the element's values, not an element name of its own.
        /// </summary>
        public static readonly string SCL_E_Private = "Private";
        public static readonly string SCL_E_ProtNs = "ProtNs";
        public static readonly string SCL_E_Protocol = "Protocol";
        public static readonly string SCL_E_ReadWrite = "ReadWrite";
        public static readonly string SCL_E_RedProt = "RedProt";
        public static readonly string SCL_E_ReportControl = "ReportControl";
        public static readonly string SCL_E_ReportSettings = "ReportSettings";
        public static readonly string SCL_E_RptEnabled = "RptEnabled";
        public static readonly string SCL_E_SampledValueControl = "SampledValueControl";
        public static readonly string SCL_E_SamplesPerSec = "SamplesPerSec";
        public static readonly string SCL_E_SCL = "SCL";
        public static readonly string SCL_E_SDI = "SDI";        //Sub Data Instance
        public static readonly string SCL_E_SDO = "SDO";        //Sub Data Object
        public static readonly string SCL_E_SecPerSamples = "SecPerSamples";
        public static readonly string SCL_E_Server = "Server";
        public static readonly string SCL_E_ServerAt = "ServerAt";
        public static readonly string SCL_E_Services = "Services";
        public static readonly string SCL_E_SetDataSetValue = "SetDataSetValue";
        public static readonly string SCL_E_SettingControl = "SettingControl";
        public static readonly string SCL_E_SettingGroups = "SettingGroups";
        public static readonly string SCL_E_SGEdit = "SGEdit";
        public static readonly string SCL_E_SmpRate = "SmpRate";
        public static readonly string SCL_E_SMV = "SMV";
        public static readonly string SCL_E_SmvOpts = "SmvOpts";
        public static readonly string SCL_E_SMVsc = "SMVsc";
        public static readonly string SCL_E_SMVSecurity = "SMVSecurity";
        public static readonly string SCL_E_SMVSettings = "SMVSettings";
        public static readonly string SCL_E_Subject = "Subject";
        public static readonly string SCL_E_SubNetwork = "SubNetwork";
        public static readonly string SCL_E_SupSubscription = "SupSubscription";
        public static readonly string SCL_E_Text = "Text";
        public static readonly string SCL_E_TimerActivatedControl = "TimerActivatedControl";
        public static readonly string SCL_E_TimeSyncProt = "TimeSyncProt";
        public static readonly string SCL_E_TrgOps = "TrgOps";
        public static readonly string SCL_E_Val = "Val";
        public static readonly string SCL_E_ValueHandling = "ValueHandling";
        #endregion

        #region SCL Attributes

        /// <summary>
        /// Attribute names are looked up without ns_scl: unprefixed XML attributes are in no
        /// namespace. As a result, element.Attribute(ns_scl + SCL_A_name) returns null where
        /// element.Attribute(SCL_A_name) finds the attribute.
        /// </summary>
        public static readonly string SCL_A_accessControl = "accessControl";
        public static readonly string SCL_A_actSG = "actSG";                        // SettingGroups__SGEdit
        public static readonly string SCL_A_apName = "apName";                      //Authentication__Association
        public static readonly string SCL_A_appID = "appID";
        public static readonly string SCL_A_apRef = "apRef";
        public static readonly string SCL_A_associationID = "associationID";        //Authentication__Association
        public static readonly string SCL_A_bType = "bType";                        //DOType basic data type str, hex, int...
        public static readonly string SCL_A_bufConf = "bufConf";
        public static readonly string SCL_A_buffered = "buffered";
        public static readonly string SCL_A_bufMode = "bufMode";
        public static readonly string SCL_A_bufOvfl = "bufOvfl";
        public static readonly string SCL_A_bufReport = "bufReport";
        public static readonly string SCL_A_bufTime = "bufTime";
        /// <summary>
        /// The underscore is part of the attribute name itself and must not be changed to a hyphen
        /// or dot.
        /// </summary>
        public static readonly string SCL_A_c37_238 = "c37_238";
        public static readonly string SCL_A_cbName = "cbName";
        public static readonly string SCL_A_cdc = "cdc";
        public static readonly string SCL_A_certificate = "certificate";
        public static readonly string SCL_A_clock = "clock";
        public static readonly string SCL_A_commonName = "commonName";
        public static readonly string SCL_A_configRef = "configRef";
        public static readonly string SCL_A_configVersion = "configVersion";
        public static readonly string SCL_A_confRev = "confRev";
        public static readonly string SCL_A_count = "count";
        public static readonly string SCL_A_daName = "daName";
        public static readonly string SCL_A_dataLabel = "dataLabel";
        public static readonly string SCL_A_dataRef = "dataRef";
        /// <summary>
        /// "dataSet" and "datSet" are two different attribute names. Reading one where the other is
        /// written returns nothing.
        /// </summary>
        public static readonly string SCL_A_dataSet = "dataSet";
        public static readonly string SCL_A_datSet = "datSet";
        public static readonly string SCL_A_dchg = "dchg";
        public static readonly string SCL_A_delivery = "delivery";
        public static readonly string SCL_A_deliveryConf = "deliveryConf";
        public static readonly string SCL_A_desc = "desc";
        public static readonly string SCL_A_doName = "doName";
        public static readonly string SCL_A_dupd = "dupd";
        public static readonly string SCL_A_engRight = "engRight";
        public static readonly string SCL_A_entryID = "entryID";
        public static readonly string SCL_A_fc = "fc";
        public static readonly string SCL_A_fixedOffs = "fixedOffs";
        public static readonly string SCL_A_fixLnInst = "fixLnInst";
        public static readonly string SCL_A_fixPrefix = "fixPrefix";
        public static readonly string SCL_A_ftp = "ftp";
        public static readonly string SCL_A_ftps = "ftps";
        public static readonly string SCL_A_gi = "gi";
        public static readonly string SCL_A_goose = "goose";
        public static readonly string SCL_A_gsse = "gsse";
        public static readonly string SCL_A_hsr = "hsr";
        public static readonly string SCL_A_id = "id";
        public static readonly string SCL_A_idHierarchy = "idHierarchy";
        /// <summary>
        /// This name keeps its underscores exactly as they appear in the file.
        /// </summary>
        public static readonly string SCL_A_iec61850_9_3 = "iec61850_9_3";
        public static readonly string SCL_A_iedName = "iedName";
        public static readonly string SCL_A_iedType = "iedType";
        public static readonly string SCL_A_indexed = "indexed";
        public static readonly string SCL_A_inst = "inst";
        public static readonly string SCL_A_intAddr = "intAddr";
        public static readonly string SCL_A_intgPd = "intgPd";
        public static readonly string SCL_A_ipv6 = "ipv6";
        public static readonly string SCL_A_ix = "ix";
        public static readonly string SCL_A_kdc = "kdc";
        public static readonly string SCL_A_kind = "kind";
        public static readonly string SCL_A_ldInst = "ldInst";
        public static readonly string SCL_A_ldName = "ldName";
        public static readonly string SCL_A_lnClass = "lnClass";
        public static readonly string SCL_A_lnInst = "lnInst";
        public static readonly string SCL_A_lnType = "lnType";
        public static readonly string SCL_A_logEna = "logEna";
        public static readonly string SCL_A_logName = "logName";
        public static readonly string SCL_A_manufacturer = "manufacturer";      //do not use
        public static readonly string SCL_A_max = "max";
        public static readonly string SCL_A_maxAttributes = "maxAttributes";
        public static readonly string SCL_A_maxBuf = "maxBuf";
        /// <summary>
        /// "maxGo" and "maxGOOSE" are separate attributes, as are "maxSv" and "maxSMV" below. Using
        /// one name in place of the other finds nothing.
        /// </summary>
        public static readonly string SCL_A_maxGo = "maxGo";
        public static readonly string SCL_A_maxGOOSE = "maxGOOSE";
        public static readonly string SCL_A_maxReports = "maxReports";
        public static readonly string SCL_A_maxSMV = "maxSMV";
        public static readonly string SCL_A_maxSv = "maxSv";
        public static readonly string SCL_A_mms = "mms";
        public static readonly string SCL_A_modify = "modify";
        public static readonly string SCL_A_multicast = "multicast";
        public static readonly string SCL_A_multiplier = "multiplier";
        public static readonly string SCL_A_mustUnderstand = "mustUnderstand";
        public static readonly string SCL_A_name = "name";
        public static readonly string SCL_A_nameLength = "nameLength";
        public static readonly string SCL_A_nameStructure = "nameStructure";
        public static readonly string SCL_A_nofASDU = "nofASDU";
        public static readonly string SCL_A_noIctBinding = "noIctBinding";
        public static readonly string SCL_A_none = "none";
        public static readonly string SCL_A_numOfSGs = "numOfSGs";
        public static readonly string SCL_A_optFields = "optFields";
        public static readonly string SCL_A_ord = "ord";
        public static readonly string SCL_A_originalSclRelease = "originalSclRelease";
        public static readonly string SCL_A_originalSclRevision = "originalSclRevision";
        public static readonly string SCL_A_originalSclVersion = "originalSclVersion";
        public static readonly string SCL_A_other = "other";
        public static readonly string SCL_A_owner = "owner";
        public static readonly string SCL_A_password = "password";
        public static readonly string SCL_A_pDA = "pDA";
        public static readonly string SCL_A_pdcTimeStamp = "pdcTimeStamp";
        public static readonly string SCL_A_pDO = "pDO";
        public static readonly string SCL_A_period = "period";
        public static readonly string SCL_A_pLN = "pLN";
        public static readonly string SCL_A_prefix = "prefix";
        public static readonly string SCL_A_prp = "prp";
        public static readonly string SCL_A_pServT = "pServT";
        public static readonly string SCL_A_qchg = "qchg";
        public static readonly string SCL_A_readLog = "readLog";
        public static readonly string SCL_A_reasonCode = "reasonCode";
        public static readonly string SCL_A_redProt = "redProt";
        public static readonly string SCL_A_refreshTime = "refreshTime";
        public static readonly string SCL_A_release = "release";
        public static readonly string SCL_A_resvTms = "resvTms";
        public static readonly string SCL_A_revision = "revision";
        public static readonly string SCL_A_rGOOSE = "rGOOSE";
        public static readonly string SCL_A_router = "router";
        public static readonly string SCL_A_rptID = "rptID";
        public static readonly string SCL_A_rstp = "rstp";
        public static readonly string SCL_A_rSV = "rSV";
        public static readonly string SCL_A_sAddr = "sAddr";
        public static readonly string SCL_A_sampleRate = "sampleRate";
        public static readonly string SCL_A_samplesPerSec = "samplesPerSec";
        public static readonly string SCL_A_sampleSynchronized = "sampleSynchronized";
        public static readonly string SCL_A_security = "security";
        public static readonly string SCL_A_securityEnable = "securityEnable";
        public static readonly string SCL_A_seqNum = "seqNum";
        public static readonly string SCL_A_serialNumber = "serialNumber";
        public static readonly string SCL_A_serviceType = "serviceType";
        public static readonly string SCL_A_setToRO = "setToRO";
        public static readonly string SCL_A_sGroup = "sGroup";
        public static readonly string SCL_A_smpMod = "smpMod";
        public static readonly string SCL_A_smpRate = "smpRate";
        public static readonly string SCL_A_smvID = "smvID";
        public static readonly string SCL_A_sntp = "sntp";
        public static readonly string SCL_A_source = "source";
        public static readonly string SCL_A_srcCBName = "srcCBName";
        public static readonly string SCL_A_srcLDInst = "srcLDInst";
        public static readonly string SCL_A_srcLNClass = "srcLNClass";
        public static readonly string SCL_A_srcLNInst = "srcLNInst";
        public static readonly string SCL_A_srcPrefix = "srcPrefix";
        public static readonly string SCL_A_strong = "strong";
        public static readonly string SCL_A_supportsLdName = "supportsLdName";
        public static readonly string SCL_A_sv = "sv";
        public static readonly string SCL_A_svID = "svID";
        /// <summary>
        /// "synchSourceId" and "synchSrcId" are distinct names and do not match each other.
        /// </summary>
        public static readonly string SCL_A_synchSourceId = "synchSourceId";
        public static readonly string SCL_A_synchSrcId = "synchSrcId";
        public static readonly string SCL_A_timeout = "timeout";
        /// <summary>
        /// These two names differ only by the case of one letter. Because XML is case-sensitive,
        /// each matches a different attribute.
        /// </summary>
        public static readonly string SCL_A_timestamp = "timestamp";
        public static readonly string SCL_A_timeStamp = "timeStamp";
        public static readonly string SCL_A_toolID = "toolID";
        public static readonly string SCL_A_transient = "transient";
        public static readonly string SCL_A_trgOps = "trgOps";
        public static readonly string SCL_A_type = "type";
        public static readonly string SCL_A_unbufReport = "unbufReport";
        public static readonly string SCL_A_unit = "unit";
        public static readonly string SCL_A_valImport = "valImport";
        public static readonly string SCL_A_valKind = "valKind";
        public static readonly string SCL_A_value = "value";
        public static readonly string SCL_A_version = "version";
        public static readonly string SCL_A_weak = "weak";
        public static readonly string SCL_A_what = "what";
        public static readonly string SCL_A_when = "when";
        public static readonly string SCL_A_who = "who";
        public static readonly string SCL_A_why = "why";
        public static readonly string SCL_A_xferNumber = "xferNumber";
        #endregion

        #region SCL Value
        /// <summary>
        /// Four distinct values, 0 to 3. GOOSE is an alias of SCL_GOOSE (value 2), so both names
        /// find the same entry in SCL_ServiceType_value, and a switch cannot list both as case
        /// labels.
        /// </summary>
        public enum SCL_ServiceType
        {
            SCL_POLL,
            SCL_REPORT,
            SCL_GOOSE,
            SCL_SMV,
            GOOSE = SCL_GOOSE
        }
        #endregion


        #endregion
    }
}
