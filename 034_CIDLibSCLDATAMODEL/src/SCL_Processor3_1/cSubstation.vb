Namespace SCL_Processor3_1
''' <summary>
''' Member names are the exact four-letter names grouped by first letter, so ToString and
''' [Enum].Parse depend on their spelling and case.
''' </summary>
Public Enum tDomainLNGroupAEnum
    ANCR
    ARCO
    ARIS
    ATCC
    AVCO
End Enum
''' <summary>
''' None of these enums sets explicit values, so members count up from 0 in declaration order, and
''' inserting a name shifts the number of every later member.
''' </summary>
Public Enum tDomainLNGroupCEnum
    CALH
    CCGR
    CILO
    CPOW
    CSWI
    CSYN
End Enum
''' <summary>
''' Members are listed alphabetically, as in the other groups.
''' </summary>
Public Enum tDomainLNGroupFEnum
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
Public Enum tDomainLNGroupGEnum
    GAPC
    GGIO
    GLOG
    GSAL
End Enum
Public Enum tDomainLNGroupIEnum
    IARC
    IHMI
    ISAF
    ITCI
    ITMI
    ITPC
End Enum
Public Enum tDomainLNGroupKEnum
    KFAN
    KFIL
    KPMP
    KTNK
    KVLV
End Enum
Public Enum tDomainLNGroupMEnum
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
''' <summary>
''' This is the largest group, with 30 members.
''' </summary>
Public Enum tDomainLNGroupPEnum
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
Public Enum tDomainLNGroupQEnum
    QFVR
    QITR
    QIUB
    QVTR
    QVUB
    QVVR
End Enum
''' <summary>
''' Parsing a name that is missing from its group's enum fails, so a new name must be added to the
''' matching letter group.
''' </summary>
Public Enum tDomainLNGroupREnum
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
End Namespace
