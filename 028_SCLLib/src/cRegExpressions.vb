Imports System.Text.RegularExpressions

''' <summary>
''' Checks of user text and SCL values against the patterns the library works with.
''' </summary>
Public Class cRegExpressions

    Public Shared Function IsAlpha(ByVal Value As String) As Boolean
        Return Regex.IsMatch(Value, "^[A-Za-z]+$")
    End Function

    ''' <summary>
    ''' Letters and digits; AllowUnderscore also lets "_" pass, as IEC 61850 names do.
    ''' </summary>
    Public Shared Function IsAlphaNumeric(ByVal Value As String, ByVal AllowUnderscore As Boolean) As Boolean
        Return Regex.IsMatch(Value, If(AllowUnderscore, "^[A-Za-z0-9_]+$", "^[A-Za-z0-9]+$"))
    End Function

    ''' <summary>
    ''' Digits only, so 0 passes.
    ''' </summary>
    Public Shared Function IsWholeNumber(ByVal Value As String) As Boolean
        Return Regex.IsMatch(Value, "^[0-9]+$")
    End Function

    ''' <summary>
    ''' Digits only and not zero.
    ''' </summary>
    Public Shared Function IsNaturalNumber(ByVal Value As String) As Boolean
        Return Regex.IsMatch(Value, "^0*[1-9][0-9]*$")
    End Function

    Public Shared Function IsHex(ByVal Value As String) As Boolean
        Return Regex.IsMatch(Value, "^[0-9A-Fa-f]+$")
    End Function

    ''' <summary>
    ''' Six hex byte pairs joined by "-", as SCL writes MAC-Address, e.g. 01-0C-CD-01-00-01.
    ''' </summary>
    Public Shared Function IsMacAddress(ByVal Value As String) As Boolean
        Return Regex.IsMatch(Value, "^[0-9A-Fa-f]{2}(-[0-9A-Fa-f]{2}){5}$")
    End Function

    ''' <summary>
    ''' A schema bank version folder name: "V" and a number, with more numbers after "-", each number may be
    ''' dotted, e.g. V5024, V5025-0001, V1.7 or V03.1-2011.02.22.
    ''' </summary>
    Public Shared Function IsVersionString(ByVal Value As String) As Boolean
        Return Regex.IsMatch(Value, "^V[0-9]+(\.[0-9]+)*(-[0-9]+(\.[0-9]+)*)*$")
    End Function

    ''' <summary>
    ''' The functional constraint of an MMS object reference, e.g. ST in LD/LLN0$ST$Ind1$stVal; empty when it has none.
    ''' </summary>
    Public Shared Function Get_ObjRef_FC(ByVal ObjRef As String) As String
        Return Regex.Match(ObjRef, "\$([A-Z]{2})\$").Groups(1).Value
    End Function

    ''' <summary>
    ''' The MMS object reference without its functional constraint, each level joined by Separator:
    ''' LD/LLN0$ST$Ind1$stVal gives LD/LLN0\Ind1\stVal for "\".
    ''' </summary>
    Public Shared Function Replace_FC(ByVal ObjRef As String, ByVal Separator As String) As String
        Return Regex.Replace(ObjRef, "\$[A-Z]{2}\$", "$").Replace("$", Separator)
    End Function

End Class
