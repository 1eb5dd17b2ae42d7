''' <summary>
''' Holds the same numbers as CSDefines.HASH_SIZE and SALT_SIZE. Change both enums together or
''' buffers sized from each will disagree.
''' </summary>
Public Enum CSConstant

    ''' <summary>
    '''Specify the length of a buffer used to store the user-provided password hash.
    '''It should equal the length of the output of the hash function.
    '''Each time the hash function is changed, this value must be updated. 
    '''</summary>
    CS_RBAC_HASH_LENGTH = 64
    ''' <summary>
    '''Specify the length of a buffer used to store the randomised salt obtained
    '''from the user-login procedure.
    ''' </summary>
    CS_RBAC_SALT_LENGTH = 16

End Enum
