''' <summary>
''' Mirrors CSConstant, with HASH_SIZE equal to CS_RBAC_HASH_LENGTH and SALT_SIZE equal to
''' CS_RBAC_SALT_LENGTH.
''' </summary>
Public Enum CSDefines
    ''' <summary>
    '''Specify the length of a buffer used to store the user-provided password hash.
    '''It should equal the length of the output of the hash function.
    '''Each time the hash function is changed, this value must be updated. 
    '''</summary>
    HASH_SIZE = 64
    ''' <summary>
    '''Specify the length of a buffer used to store the randomised salt.
    ''' </summary>
    SALT_SIZE = 16

End Enum
