' Declares the enumerated value sets of an XML data model in two parallel namespaces,
' SCL_Processor3_1 and SCL_Processor3_1_DraftVersion, which repeat many enum names with their
' members in the same order. No member is given an explicit value, so each is an Integer numbered
' from 0 in declaration order, and inserting or moving a member renumbers every member after it.
' Members with an XmlEnum attribute are read and written by XmlSerializer under that attribute's
' text. All other members use their own names exactly, case included. Same-named enums in the two
' namespaces are distinct types, so values must be converted explicitly between them.
Option Strict On
Option Explicit On

Imports CIDLib

#Region "Generated Enums"

#Region "Generated Enums for Processor 3_1"

Namespace SCL_Processor3_1

    ''' <summary>
    ''' Each member starts with the group letter in the enum's name, and the list is alphabetical,
    ''' so a member added in its alphabetical place shifts the numbers of those after it.
    ''' </summary>
    Public Enum  tDomainLNGroupSEnum
        SARC
        SCBR
        SIMG
        SIML
        SLTC
        SOPM
        SPDC
        SPTR
        SSWI
        STMP
        SVBR
    End Enum

    Public Enum  tDomainLNGroupTEnum
        TANG
        TAXD
        TCTR
        TDST
        TFLW
        TFRQ
        TGSN
        THUM
        TLVL
        TMGF
        TMVM
        TPOS
        TPRS
        TRTN
        TSND
        TTMP
        TTNS
        TVBR
        TVTR
        TWPH
    End Enum

    Public Enum  tDomainLNGroupXEnum
        XCBR
        XSWI
    End Enum

    Public Enum  tDomainLNGroupYEnum
        YEFN
        YLTC
        YPSH
        YPTR
    End Enum

    Public Enum  tDomainLNGroupZEnum
        ZAXN
        ZBAT
        ZBSH
        ZCAB
        ZCAP
        ZCON
        ZGEN
        ZGIL
        ZLIN
        ZMOT
        ZREA
        ZRES
        ZRRC
        ZSAR
        ZSCR
        ZSMC
        ZTCF
        ZTCR
    End Enum

    ''' <summary>
    ''' XmlSerializer writes each member as its two-letter XmlEnum code, so XML holding MX reads
    ''' back as Measurands. The UIEnumElementDisplayText text is separate from that code. Renaming a
    ''' member leaves the XML form unchanged, but editing a code changes what is written and
    ''' accepted.
    ''' </summary>
    Public Enum  tFCEnum
        <System.Xml.Serialization.XmlEnum("ST")>
       <UIEnumElementDisplayText("Status")>
        StatusInformation
        <System.Xml.Serialization.XmlEnum("MX")>
       <UIEnumElementDisplayText("Measurands")>
        Measurands
        <System.Xml.Serialization.XmlEnum("CO")>
       <UIEnumElementDisplayText("Control")>
        Control
        <System.Xml.Serialization.XmlEnum("SP")>
       <UIEnumElementDisplayText("SetPoint")>
        SetPoint
        <System.Xml.Serialization.XmlEnum("SG")>
       <UIEnumElementDisplayText("Setting Group")>
        SettingGroup
        <System.Xml.Serialization.XmlEnum("SE")>
       <UIEnumElementDisplayText("Setting Group Editable")>
        SettingGroupEditable
        <System.Xml.Serialization.XmlEnum("SV")>
       <UIEnumElementDisplayText("Substitution")>
        Substitution
        <System.Xml.Serialization.XmlEnum("CF")>
       <UIEnumElementDisplayText("Configuration")>
        Configuration
        <System.Xml.Serialization.XmlEnum("DC")>
       <UIEnumElementDisplayText("Description")>
        Description
        <System.Xml.Serialization.XmlEnum("EX")>
       <UIEnumElementDisplayText("Extended Definition")>
        ExtendedDefinition
        <System.Xml.Serialization.XmlEnum("SR")>
       <UIEnumElementDisplayText("SR")>
        SR
        <System.Xml.Serialization.XmlEnum("BL")>
       <UIEnumElementDisplayText("BL")>
        BL
        ''' <summary>
        ''' Only the XmlEnum attribute ties the text OR in XML to the member TheOR, so the attribute
        ''' must stay with the member.
        ''' </summary>
        <System.Xml.Serialization.XmlEnum("OR")>
       <UIEnumElementDisplayText("OR")>
        [TheOR]
    End Enum

    ''' <summary>
    ''' GOOSE is 1 here but 2 in tServiceType, so convert between the two by name rather than by
    ''' number.
    ''' </summary>
    Public Enum  tGSEControlTypeEnum
        GSSE
        ''' <summary>
        ''' The brackets only escape the identifier, so the member's name, and its XML text, stay
        ''' GOOSE.
        ''' </summary>
        [GOOSE]
    End Enum

    ''' <summary>
    ''' LLN0 is 0 here and also 0 in tSystemLNGroupEnum.
    ''' </summary>
    Public Enum  tLLN0Enum
        LLN0
    End Enum

    ''' <summary>
    ''' LPHD is 0 here but 1 in tSystemLNGroupEnum, so a numeric cast between the two gives the
    ''' wrong member.
    ''' </summary>
    Public Enum  tLPHDEnum
        LPHD
    End Enum

    ''' <summary>
    ''' XmlSerializer matches all and none by case, unlike None in tPredefinedTypeOfSecurityEnum.
    ''' </summary>
    Public Enum  tPhaseEnum
        A
        B
        C
        N
        all
        none
        AB
        BC
        CA
    End Enum

    Public Enum  tPowerTransformerEnum
        PTR
    End Enum

    ''' <summary>
    ''' Check also appears in tPredefinedBasicTypeEnum, but as 2 here and 27 there.
    ''' </summary>
    Public Enum  tPredefinedAttributeNameEnum
        T
        Test
        Check
        SIUnit
        [Oper]
        SBO
        SBOw
        Cancel
    End Enum

    Public Enum  tPredefinedBasicTypeEnum
        ''' <summary>
        ''' Boolean and Enum are Visual Basic keywords, matched without regard to case, so these two
        ''' members need brackets. The brackets leave the names, and their XML text, exactly as
        ''' written.
        ''' </summary>
        [BOOLEAN]
        INT8
        INT16
        INT24
        INT32
        INT64
        INT128
        INT8U
        INT16U
        INT24U
        INT32U
        FLOAT32
        FLOAT64
        [Enum]
        Dbpos
        Tcmd
        Quality
        Timestamp
        VisString32
        VisString64
        VisString65
        VisString129
        VisString255
        Octet64
        Unicode255
        Struct
        EntryTime
        Check
        [ObjRef]
        Currency
        PhyComAddr
        TrgOps
        OptFlds
        SvOptFlds
        EntryID
    End Enum

    ''' <summary>
    ''' Apart from VSD, these members match the DraftVersion list in the same order, so every shared
    ''' member has the same number in both. VSD is 50, one past the draft's last value, so casting
    ''' it into the draft type gives a value that Enum.IsDefined reports as undefined.
    ''' </summary>
    Public Enum  tPredefinedCDCEnum
        SPS
        DPS
        INS
        ENS
        ACT
        ACD
        SEC
        BCR
        HST
        VSS
        MV
        CMV
        SAV
        WYE
        DEL
        SEQ
        HMV
        HWYE
        HDEL
        SPC
        DPC
        INC
        ENC
        BSC
        ISC
        APC
        BAC
        SPG
        ING
        ENG
        ORG
        TSG
        CUG
        VSG
        ASG
        CURVE
        CSG
        DPL
        LPL
        CSD
        CST
        BTS
        UTS
        LTS
        GTS
        MTS
        NTS
        STS
        CTS
        OTS
        VSD
    End Enum

    ''' <summary>
    ''' BAT, MOT, FAN and PMP also appear in tPredefinedGeneralEquipmentEnum with other numbers.
    ''' MOT, for example, is 8 here and 2 there.
    ''' </summary>
    Public Enum  tPredefinedCommonConductingEquipmentEnum
        CBR
        DIS
        VTR
        CTR
        GEN
        CAP
        REA
        CON
        MOT
        EFN
        PSH
        BAT
        BSH
        CAB
        GIL
        LIN
        RES
        RRC
        SAR
        TCF
        TCR
        IFL
        FAN
        SCR
        SMC
        PMP
    End Enum

    Public Enum  tPredefinedGeneralEquipmentEnum
        AXN
        BAT
        MOT
        FAN
        FIL
        PMP
        TNK
        VLV
    End Enum

    Public Enum  tPredefinedPTypeEnum
        ''' <summary>
        ''' XmlSerializer uses each name as written, underscores and mixed case included, so
        ''' OSI_AP_Title must appear in XML exactly so.
        ''' </summary>
        IP
        [IP_SUBNET]
        [IP_GATEWAY]
        OSI_NSAP
        OSI_TSEL
        OSI_SSEL
        OSI_PSEL
        OSI_AP_Title
        OSI_AP_Invoke
        OSI_AE_Qualifier
        OSI_AE_Invoke
        MAC_Address
        APPID
        VLAN_PRIORITY
        VLAN_ID
        SNTP_Port
        MMS_Port
        DNSName
        [IPv6FlowLabel]
        IPv6ClassOfTraffic
        C37_118_IP_Port
        ''' <summary>
        ''' IP_UDP_PORT (21) and IP_TCP_PORT (22) exist only in this namespace's version. A value
        ''' holding them has no member in the DraftVersion type.
        ''' </summary>
        [IP_UDP_PORT]
        [IP_TCP_PORT]
    End Enum

    Public Enum  tPredefinedPTypePhysConnEnum
        Type
        Plug
        Cable
        Port
    End Enum

    Public Enum  tPredefinedPhysConnTypeEnum
        [Connection]
        [RedConn]
    End Enum

    Public Enum  tPredefinedTypeOfSecurityEnum
        None
        Signature
        SignatureAndEncryption
    End Enum

    ''' <summary>
    ''' Names here are lowercase and must appear so in XML.
    ''' </summary>
    Public Enum  tRedProtEnum
        [none]
        [hsr]
        [prp]
        [rstp]
    End Enum

    Public Enum  tRightEnum
        [full]
        [fix]
        [dataflow]
    End Enum

    ''' <summary>
    ''' both is 2, the same number bufMode gives its own both in the DraftVersion namespace.
    ''' </summary>
    Public Enum  tSMVDeliveryEnum
        [unicast]
        [multicast]
        both
    End Enum

    ''' <summary>
    ''' Conf and Fix are 1 and 2 here but 0 and 1 in tServiceSettingsNoDynEnum, so a cast between
    ''' these two enums shifts the meaning by one.
    ''' </summary>
    Public Enum  tServiceSettingsEnum
        [Dyn]
        Conf
        Fix
    End Enum

    ''' <summary>
    ''' With Option Strict On, an Integer or another enum becomes this type only through CType or
    ''' DirectCast. A cast from tServiceSettingsEnum.Fix (2) gives an undefined value here, not Fix
    ''' (1).
    ''' </summary>
    Public Enum  tServiceSettingsNoDynEnum
        [Conf]
        Fix
    End Enum

    ''' <summary>
    ''' GOOSE shares its name with tGSEControlTypeEnum.GOOSE but is 2 here.
    ''' </summary>
    Public Enum  tServiceType
        Poll
        Report
        [GOOSE]
        SMV
    End Enum

    Public Enum  tSmpMod
        SmpPerPeriod
        SmpPerSec
        SecPerSmp
    End Enum

    ''' <summary>
    ''' LLN0 and LPHD also have single-member enums of their own, tLLN0Enum and tLPHDEnum, numbered
    ''' 0 there.
    ''' </summary>
    Public Enum  tSystemLNGroupEnum
        LLN0
        LPHD
        LCCH
        LGOS
        LSVS
        LTIM
        LTMS
        LTRK
    End Enum

    Public Enum  tTransformerWindingEnum
        PTW
    End Enum

    ''' <summary>
    ''' XML codes are case-sensitive: m reads as Milli and M as Mega, and d and da are separate
    ''' codes for Deci and Deca. Members are not in order of magnitude, so comparing numbers does
    ''' not compare scale. Kilo is 2 and Mega 3, but Micro is 4.
    ''' </summary>
    Public Enum  tUnitMultiplierEnum
        <System.Xml.Serialization.XmlEnum("")>
       <UIEnumElementDisplayText("None")>
        None
        <System.Xml.Serialization.XmlEnum("m")>
       <UIEnumElementDisplayText("Milli")>
        Milli
        <System.Xml.Serialization.XmlEnum("k")>
       <UIEnumElementDisplayText("Kilo")>
        Kilo
        <System.Xml.Serialization.XmlEnum("M")>
       <UIEnumElementDisplayText("Mega")>
        Mega
        <System.Xml.Serialization.XmlEnum("mu")>
       <UIEnumElementDisplayText("Micro")>
        Micro
        <System.Xml.Serialization.XmlEnum("y")>
       <UIEnumElementDisplayText("Yocto")>
        Yocto
        <System.Xml.Serialization.XmlEnum("z")>
       <UIEnumElementDisplayText("Zepto")>
        Zepto
        <System.Xml.Serialization.XmlEnum("a")>
       <UIEnumElementDisplayText("Atto")>
        Atto
        <System.Xml.Serialization.XmlEnum("f")>
       <UIEnumElementDisplayText("Femto")>
        Femto
        <System.Xml.Serialization.XmlEnum("p")>
       <UIEnumElementDisplayText("Pico")>
        Pico
        <System.Xml.Serialization.XmlEnum("n")>
       <UIEnumElementDisplayText("Nano")>
        Nano
        <System.Xml.Serialization.XmlEnum("c")>
       <UIEnumElementDisplayText("Centi")>
        Centi
        <System.Xml.Serialization.XmlEnum("d")>
       <UIEnumElementDisplayText("Deci")>
        Deci
        <System.Xml.Serialization.XmlEnum("da")>
       <UIEnumElementDisplayText("Deca")>
        Deca
        <System.Xml.Serialization.XmlEnum("h")>
       <UIEnumElementDisplayText("Hecto")>
        Hecto
        <System.Xml.Serialization.XmlEnum("G")>
       <UIEnumElementDisplayText("Giga")>
        Giga
        <System.Xml.Serialization.XmlEnum("T")>
       <UIEnumElementDisplayText("Tera")>
        Tera
        <System.Xml.Serialization.XmlEnum("P")>
       <UIEnumElementDisplayText("Petra")>
        Petra
        <System.Xml.Serialization.XmlEnum("E")>
       <UIEnumElementDisplayText("Exa")>
        Exa
        <System.Xml.Serialization.XmlEnum("Z")>
       <UIEnumElementDisplayText("Zetta")>
        Zetta
        <System.Xml.Serialization.XmlEnum("Y")>
       <UIEnumElementDisplayText("Yotta")>
        Yotta
    End Enum

    ''' <summary>
    ''' Set is a Visual Basic keyword and needs its brackets. On the other three members the
    ''' brackets change nothing.
    ''' </summary>
    Public Enum  tValKindEnum
        [Spec]
        [Conf]
        [RO]
        [Set]
    End Enum

End Namespace

#End Region

#Region "Generated Enums for Processor 3_1_Draftversion"

Namespace SCL_Processor3_1_DraftVersion

    ''' <summary>
    ''' bufMode, nameStructure, tAssociationKindEnum, tAuthenticationEnum and LN groups A to R are
    ''' declared only in this namespace of the two. The service, sampling, unit-multiplier and
    ''' value-kind enums are declared only in SCL_Processor3_1.
    ''' </summary>
    Public Enum  bufMode
        unbuffered
        buffered
        both
    End Enum

    Public Enum  nameStructure
        IEDName
    End Enum

    Public Enum  tAssociationKindEnum
        [pre_established]
        [predefined]
    End Enum

    Public Enum  tAuthenticationEnum
        [none]
        [password]
        [weak]
        [strong]
        [certificate]
    End Enum

    Public Enum  tDomainLNGroupAEnum
        ANCR
        ARCO
        ARIS
        ATCC
        AVCO
    End Enum

    Public Enum  tDomainLNGroupCEnum
        CALH
        CCGR
        CILO
        CPOW
        CSWI
        CSYN
    End Enum

    Public Enum  tDomainLNGroupFEnum
        FCNT
        FCSD
        FFIL
        FLIM
        FPID
        FRMP
        FSPT
        FXOT
        FXUT
    End Enum

    Public Enum  tDomainLNGroupGEnum
        GAPC
        GGIO
        GLOG
        GSAL
    End Enum

    Public Enum  tDomainLNGroupIEnum
        IARC
        IHMI
        ISAF
        ITCI
        ITMI
        ITPC
    End Enum

    Public Enum  tDomainLNGroupKEnum
        KFAN
        KFIL
        KPMP
        KTNK
        KVLV
    End Enum

    Public Enum  tDomainLNGroupMEnum
        MDIF
        MENV
        MFLK
        MHAI
        MHAN
        MHYD
        MMDC
        MMET
        MMTN
        MMTR
        MMXN
        MMXU
        MSQI
        MSTA
    End Enum

    Public Enum  tDomainLNGroupPEnum
        PDIF
        PDIR
        PDIS
        PDOP
        PDUP
        PFRC
        PHAR
        PHIZ
        PIOC
        PMRI
        PMSS
        POPF
        PPAM
        PRTR
        PSCH
        PSDE
        PTEF
        PTHF
        PTOC
        PTOF
        PTOV
        PTRC
        PTTR
        PTUC
        PTUF
        PTUV
        PUPF
        PVOC
        PVPH
        PZSU
    End Enum

    Public Enum  tDomainLNGroupQEnum
        QFVR
        QITR
        QIUB
        QVTR
        QVUB
        QVVR
    End Enum

    Public Enum  tDomainLNGroupREnum
        RADR
        RBDR
        RBRF
        RDIR
        RDRE
        RDRS
        RFLO
        RMXU
        RPSB
        RREC
        RSYN
    End Enum

    ''' <summary>
    ''' This enum matches SCL_Processor3_1.tDomainLNGroupSEnum member for member, but it is a
    ''' distinct type. A value moves between the two only through an explicit cast of its Integer or
    ''' by parsing its name.
    ''' </summary>
    Public Enum  tDomainLNGroupSEnum
        SARC
        SCBR
        SIMG
        SIML
        SLTC
        SOPM
        SPDC
        SPTR
        SSWI
        STMP
        SVBR
    End Enum

    Public Enum  tDomainLNGroupTEnum
        TANG
        TAXD
        TCTR
        TDST
        TFLW
        TFRQ
        TGSN
        THUM
        TLVL
        TMGF
        TMVM
        TPOS
        TPRS
        TRTN
        TSND
        TTMP
        TTNS
        TVBR
        TVTR
        TWPH
    End Enum

    Public Enum  tDomainLNGroupXEnum
        XCBR
        XSWI
    End Enum

    Public Enum  tDomainLNGroupYEnum
        YEFN
        YLTC
        YPSH
        YPTR
    End Enum

    Public Enum  tDomainLNGroupZEnum
        ZAXN
        ZBAT
        ZBSH
        ZCAB
        ZCAP
        ZCON
        ZGEN
        ZGIL
        ZLIN
        ZMOT
        ZREA
        ZRES
        ZRRC
        ZSAR
        ZSCR
        ZSMC
        ZTCF
        ZTCR
    End Enum

    ''' <summary>
    ''' The XmlEnum codes match the SCL_Processor3_1 version of tFCEnum, so XML written with either
    ''' type reads back with the other.
    ''' </summary>
    Public Enum  tFCEnum
        <System.Xml.Serialization.XmlEnum("ST")>
       <UIEnumElementDisplayText("Status")>
        StatusInformation
        <System.Xml.Serialization.XmlEnum("MX")>
       <UIEnumElementDisplayText("Measurands")>
        Measurands
        <System.Xml.Serialization.XmlEnum("CO")>
       <UIEnumElementDisplayText("Control")>
        Control
        <System.Xml.Serialization.XmlEnum("SP")>
       <UIEnumElementDisplayText("SetPoint")>
        SetPoint
        <System.Xml.Serialization.XmlEnum("SG")>
       <UIEnumElementDisplayText("Setting Group")>
        SettingGroup
        <System.Xml.Serialization.XmlEnum("SE")>
       <UIEnumElementDisplayText("Setting Group Editable")>
        SettingGroupEditable
        <System.Xml.Serialization.XmlEnum("SV")>
       <UIEnumElementDisplayText("Substitution")>
        Substitution
        <System.Xml.Serialization.XmlEnum("CF")>
       <UIEnumElementDisplayText("Configuration")>
        Configuration
        <System.Xml.Serialization.XmlEnum("DC")>
       <UIEnumElementDisplayText("Description")>
        Description
        <System.Xml.Serialization.XmlEnum("EX")>
       <UIEnumElementDisplayText("Extended Definition")>
        ExtendedDefinition
        <System.Xml.Serialization.XmlEnum("SR")>
       <UIEnumElementDisplayText("SR")>
        SR
        <System.Xml.Serialization.XmlEnum("BL")>
       <UIEnumElementDisplayText("BL")>
        BL
        <System.Xml.Serialization.XmlEnum("OR")>
       <UIEnumElementDisplayText("OR")>
        [TheOR]
    End Enum

    Public Enum  tGSEControlTypeEnum
        GSSE
        [GOOSE]
    End Enum

    Public Enum  tLLN0Enum
        LLN0
    End Enum

    Public Enum  tLPHDEnum
        LPHD
    End Enum

    Public Enum  tPhaseEnum
        A
        B
        C
        N
        all
        none
        AB
        BC
        CA
    End Enum

    Public Enum  tPowerTransformerEnum
        PTR
    End Enum

    Public Enum  tPredefinedAttributeNameEnum
        T
        Test
        Check
        SIUnit
        [Oper]
        SBO
        SBOw
        Cancel
    End Enum

    Public Enum  tPredefinedBasicTypeEnum
        [BOOLEAN]
        INT8
        INT16
        INT24
        INT32
        INT64
        INT128
        INT8U
        INT16U
        INT24U
        INT32U
        FLOAT32
        FLOAT64
        [Enum]
        Dbpos
        Tcmd
        Quality
        Timestamp
        VisString32
        VisString64
        VisString65
        VisString129
        VisString255
        Octet64
        Unicode255
        Struct
        EntryTime
        Check
        [ObjRef]
        Currency
        PhyComAddr
        TrgOps
        OptFlds
        SvOptFlds
        EntryID
    End Enum

    Public Enum  tPredefinedCDCEnum
        SPS
        DPS
        INS
        ENS
        ACT
        ACD
        SEC
        BCR
        HST
        VSS
        MV
        CMV
        SAV
        WYE
        DEL
        SEQ
        HMV
        HWYE
        HDEL
        SPC
        DPC
        INC
        ENC
        BSC
        ISC
        APC
        BAC
        SPG
        ING
        ENG
        ORG
        TSG
        CUG
        VSG
        ASG
        CURVE
        CSG
        DPL
        LPL
        CSD
        CST
        BTS
        UTS
        LTS
        GTS
        MTS
        NTS
        STS
        CTS
        ''' <summary>
        ''' OTS is 49 and the last member. The SCL_Processor3_1 version goes on to VSD.
        ''' </summary>
        OTS
    End Enum

    Public Enum  tPredefinedCommonConductingEquipmentEnum
        CBR
        DIS
        VTR
        CTR
        GEN
        CAP
        REA
        CON
        MOT
        EFN
        PSH
        BAT
        BSH
        CAB
        GIL
        LIN
        RES
        RRC
        SAR
        TCF
        TCR
        IFL
        FAN
        SCR
        SMC
        PMP
    End Enum

    Public Enum  tPredefinedGeneralEquipmentEnum
        AXN
        BAT
        MOT
        FAN
        FIL
        PMP
        TNK
        VLV
    End Enum

    Public Enum  tPredefinedPTypeEnum
        IP
        [IP_SUBNET]
        [IP_GATEWAY]
        OSI_NSAP
        OSI_TSEL
        OSI_SSEL
        OSI_PSEL
        OSI_AP_Title
        OSI_AP_Invoke
        OSI_AE_Qualifier
        OSI_AE_Invoke
        MAC_Address
        APPID
        VLAN_PRIORITY
        VLAN_ID
        SNTP_Port
        MMS_Port
        DNSName
        [IPv6FlowLabel]
        IPv6ClassOfTraffic
        ''' <summary>
        ''' C37_118_IP_Port is the last member here. Enum.Parse of IP_UDP_PORT or IP_TCP_PORT into
        ''' this type throws ArgumentException, because only SCL_Processor3_1 declares them.
        ''' </summary>
        C37_118_IP_Port
    End Enum

    Public Enum  tPredefinedPTypePhysConnEnum
        Type
        Plug
        Cable
        Port
    End Enum

    Public Enum  tPredefinedPhysConnTypeEnum
        [Connection]
        [RedConn]
    End Enum

    Public Enum  tPredefinedTypeOfSecurityEnum
        None
        Signature
        SignatureAndEncryption
    End Enum

    Public Enum  tRedProtEnum
        [none]
        [hsr]
        [prp]
        [rstp]
    End Enum

    ''' <summary>
    ''' The names and order match SCL_Processor3_1.tRightEnum, so shared values keep their numbers
    ''' across the two types.
    ''' </summary>
    Public Enum  tRightEnum
        [full]
        [fix]
        [dataflow]
    End Enum

End Namespace

#End Region

#End Region
