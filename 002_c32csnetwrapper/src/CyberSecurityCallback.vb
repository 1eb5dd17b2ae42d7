''' <summary>
''' Delegate signatures for callbacks. Three of them receive a DeviceInfo and return their answers
''' through ByRef parameters along with an Integer result. Two receive only a model number string,
''' and one takes no arguments and returns nothing. The credential callbacks also get an errorCode
''' and errorArg pair, and buffer lengths that bound what may be written back.
''' </summary>
Public Delegate Function COURIERCALLBACK_GETPASSWORD(ByVal info As DeviceInfo, _
                                           ByRef buffer As String, _
                                           ByVal bufferLength As Integer, _
                                           ByRef isDefault As Integer, _
                                           ByVal errorCode As Integer, ByVal errorArg As Integer) As Integer

Public Delegate Function COURIERCALLBACK_PASSWORDACCEPTED(ByVal modelNumber As String) As Integer

''' <summary>
''' The username is chosen by setting currentUserIndex into availableUsernames. The count is passed
''' separately from the array, so an index must stay below availableUsernamesCount.
''' </summary>
Public Delegate Function COURIERCALLBACK_GETUSERNAMEANDPASSWORD(ByVal info As DeviceInfo, _
                                            ByRef passwordBuffer As String, _
                                            ByVal passwordBufferLength As Integer, _
                                            ByVal availableUsernames() As String, _
                                            ByRef currentUserIndex As Integer, _
                                            ByVal availableUsernamesCount As Integer, _
                                            ByVal errorCode As Integer, ByVal errorArg As Integer) As Integer

''' <summary>
''' Unlike the indexed variant, the chosen username is written as text into selectedUsernameBuffer,
''' bounded by selectedUsernameBufferLength.
''' </summary>
Public Delegate Function COURIERCALLBACK_GETUSERNAMEANDPASSWORDCSED3(ByVal info As DeviceInfo, _
                                            ByRef passwordBuffer As String, _
                                            ByVal passwordBufferLength As Integer, _
                                            ByVal availableUsernames() As String, _
                                            ByVal usernamesCount As Integer, _
                                            ByRef selectedUsernameBuffer As String, _
                                            ByVal selectedUsernameBufferLength As Integer, _
                                            ByVal errorCode As Integer, ByVal errorArg As Integer) As Integer

Public Delegate Function COURIERCALLBACK_USERNAMEANDPASSWORDACCEPTED(ByVal modelNumber As String) As Integer

''' <summary>
''' Being a Sub, it cannot hand a status back to its caller.
''' </summary>
Public Delegate Sub COURIERCALLBACK_AUTHORIZATIONCANCELLED()
