' Holds six process-wide delegate slots, one for each C32CSLib COURIERCALLBACK type named below.
' Each slot is a Shared field with a Shared property whose getter and setter only read and write
' that field, so one assignment is seen by every caller in the process. The fields are Friend, so
' code in the same assembly can use them without going through the property. Every slot starts as
' Nothing until something assigns it.
Imports C32CSLib

Public Class c32cs_cyber_security
    ''' <summary>
    ''' Shared rather than per instance, so a single delegate serves all connections at once;
    ''' assigning again replaces the earlier delegate instead of adding to it, and assigning Nothing
    ''' clears it.
    ''' </summary>
    Friend Shared m_fpGetPasswordCallback As COURIERCALLBACK_GETPASSWORD = Nothing
    Public Shared Property GetPasswordCallback() As COURIERCALLBACK_GETPASSWORD
        Get
            Return m_fpGetPasswordCallback
        End Get
        Set(value As COURIERCALLBACK_GETPASSWORD)
            m_fpGetPasswordCallback = value
        End Set
    End Property

    Friend Shared m_fpPasswordAcceptedCallback As COURIERCALLBACK_PASSWORDACCEPTED = Nothing
    Public Shared Property PasswordAcceptedCallback() As COURIERCALLBACK_PASSWORDACCEPTED
        Get
            Return m_fpPasswordAcceptedCallback
        End Get
        Set(value As COURIERCALLBACK_PASSWORDACCEPTED)
            m_fpPasswordAcceptedCallback = value
        End Set
    End Property

    Friend Shared m_fpGetUsernameAndPasswordCallback As COURIERCALLBACK_GETUSERNAMEANDPASSWORD = Nothing
    Public Shared Property GetUsernameAndPasswordCallback() As COURIERCALLBACK_GETUSERNAMEANDPASSWORD
        Get
            Return m_fpGetUsernameAndPasswordCallback
        End Get
        Set(value As COURIERCALLBACK_GETUSERNAMEANDPASSWORD)
            m_fpGetUsernameAndPasswordCallback = value
        End Set
    End Property

    Friend Shared m_fpUsernameAndPasswordAcceptedCallback As COURIERCALLBACK_USERNAMEANDPASSWORDACCEPTED = Nothing
    Public Shared Property UsernameAndPasswordAcceptedCallback() As COURIERCALLBACK_USERNAMEANDPASSWORDACCEPTED
        Get
            Return m_fpUsernameAndPasswordAcceptedCallback
        End Get
        Set(value As COURIERCALLBACK_USERNAMEANDPASSWORDACCEPTED)
            m_fpUsernameAndPasswordAcceptedCallback = value
        End Set
    End Property

    Friend Shared m_fpGetUsernameAndPasswordCSEd3Callback As COURIERCALLBACK_GETUSERNAMEANDPASSWORDCSED3 = Nothing
    Public Shared Property GetUsernameAndPasswordCSEd3Callback() As COURIERCALLBACK_GETUSERNAMEANDPASSWORDCSED3
        Get
            Return m_fpGetUsernameAndPasswordCSEd3Callback
        End Get
        Set(value As COURIERCALLBACK_GETUSERNAMEANDPASSWORDCSED3)
            m_fpGetUsernameAndPasswordCSEd3Callback = value
        End Set
    End Property

    Friend Shared m_fpAuthorizationCancelledCallback As COURIERCALLBACK_AUTHORIZATIONCANCELLED = Nothing
    Public Shared Property AuthorizationCancelledCallback() As COURIERCALLBACK_AUTHORIZATIONCANCELLED
        Get
            Return m_fpAuthorizationCancelledCallback
        End Get
        Set(value As COURIERCALLBACK_AUTHORIZATIONCANCELLED)
            m_fpAuthorizationCancelledCallback = value
        End Set
    End Property
End Class
