Partial Public Class c32cs_extract_DistRec

    ''' <summary>
    ''' Extracts the record given at construction into the upload directory and answers with the
    ''' base name of the saved cfg/dat pair in Data.
    ''' </summary>
    Public Sub Execute(ByRef pEngine As C32CSLib.C32) Implements Ic32cs_Request.Execute
        Dim Response As New c32cs_data

        ' The record number goes to the engine Courier-encoded, as the record list writes it.
        Extract_comressed_record(pEngine, Response, New ceStdValue().Encode_value(40, 2, mRecord))

        If mSuccess Then
            Response.Error_number = c32cs_data.c32cs_data_ERROR.ERR_OK
            Response.Error_description = My.Resources.C32CS_DATA_ERR_ENG_NO_ERROR
        Else
            Response.Error_number = c32cs_data.c32cs_data_ERROR.ERR_GENERAL
            Response.Error_description = My.Resources.C32CS_DATA_ERR_ENG_GENERAL
        End If

        mComplete = True
        RaiseEvent Response(Me, Response, mSuccess)
    End Sub

End Class
