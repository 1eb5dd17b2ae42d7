''' <summary>
''' Shows a validation error icon next to one form control for one kind of configuration error. The
''' constructor turns the error kind into a message from the resources, fills in the length limits
''' where the text has placeholders, and turns off blinking. The icon appears only once Show is
''' called. Dispose with an error kind disposes the provider only when that kind matches the one it
''' was built with, so a caller can drop just the error that was fixed, while Clear_and_dispose
''' removes the icon first and then disposes.
''' </summary>
Public Class cMCL_ErrorProvider : Inherits ErrorProvider

    Public Enum Error_type
        Dataset_ref_invalid = 0
        Dataset_too_large = 1
        Dataset_name_invalid = 2
        Report_name_invalid = 3
        Report_name_length_incorrect = 4
        Report_ID_too_long = 5
        Report_ID_null = 6
        GCB_name_length_incorrect = 7
        GCB_name_invalid = 8
    End Enum

    Dim m_ErrorType As Error_type
    Dim m_Error_message As String = String.Empty
    Dim m_Control As Control = Nothing

    Public Sub New(ByVal ErrorType As Error_type, ByRef Associated_control As Control)

        m_ErrorType = ErrorType

        Select Case ErrorType
            Case Error_type.Dataset_ref_invalid
                m_Error_message = My.Resources.ERROR_INVALID_REFERENCE
            Case Error_type.Dataset_too_large
                m_Error_message = My.Resources.ERROR_CONTROL_BLOCK_DATASET_TOO_LARGE
            Case Error_type.Dataset_name_invalid
                m_Error_message = My.Resources.ERROR_DATASET_NAME_INVALID
            Case Error_type.Report_name_invalid
                m_Error_message = My.Resources.ERROR_RCB_NAME_INVALID
            Case Error_type.Report_name_length_incorrect
                ' Fills %MIN% with "1" and %MAX% with "30", so a text such as "between %MIN% and
                ' %MAX%" reads "between 1 and 30".
                m_Error_message = Replace(My.Resources.ERROR_RCB_NAME_LENGTH_INCORRECT.Replace("%MIN%", CStr(1UI)), "%MAX%", CStr(30UI))
            Case Error_type.Report_ID_null
                m_Error_message = My.Resources.ERROR_RCB_REPORTID_NULL
            Case Error_type.Report_ID_too_long
                m_Error_message = My.Resources.ERROR_RCB_REPORTID_TOO_LONG
            Case Error_type.GCB_name_length_incorrect
                ' %s is swapped for the GCB label first, then %MIN% becomes "1" and %MAX% becomes
                ' "32".
                m_Error_message = Replace(My.Resources.VALIDATION_NAME_LENGTH_INCORRECT.Replace("%s", My.Resources.VALUE_GCB).Replace("%MIN%", CStr(1UI)), "%MAX%", CStr(32UI))
            Case Error_type.GCB_name_invalid
                m_Error_message = My.Resources.VALIDATION_ACSI_NAME_INVALID.Replace("%s", My.Resources.VALUE_GCB)
            ' None of the nine named values reach this branch; it only catches integers cast to
            ' Error_type that are outside the enum.
            Case Else
                m_Error_message = My.Resources.ERROR_CONFIG_DATA_NOT_VALID
        End Select

        ' The control is kept so that Show can attach the message to it later.
        m_Control = Associated_control

        Me.BlinkStyle = Windows.Forms.ErrorBlinkStyle.NeverBlink

    End Sub

    Public Sub Show()
        Me.SetError(m_Control, m_Error_message)
    End Sub

    ''' <summary>
    ''' If the kind does not match, nothing happens and the provider stays alive with its icon.
    ''' </summary>
    Public Overloads Sub Dispose(ByVal ErrorType As Error_type)
        If ErrorType = m_ErrorType Then
            MyBase.Dispose()
        End If
    End Sub

    Public Sub Clear_and_dispose()
        ' Clear removes the icon from every control before the provider is disposed.
        Me.Clear()
        MyBase.Dispose()
    End Sub


End Class
