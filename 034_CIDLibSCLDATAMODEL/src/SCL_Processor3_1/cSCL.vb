' Enumerations of SCL value sets for buffering mode, association kind, authentication and name
' structure.
Namespace SCL_Processor3_1
Public Enum bufMode
    unbuffered
    buffered
    both
End Enum
Public Enum tAssociationKindEnum
    pre_established
    predefined
End Enum
Public Enum tAuthenticationEnum
    none
    password
    weak
    strong
    certificate
End Enum
Public Enum nameStructure
    IEDName
End Enum

End Namespace
