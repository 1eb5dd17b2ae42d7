Imports System.ComponentModel
Imports System.Windows.Forms


Partial Public Class gCollapsableGroupBoxList
    Inherits UserControl

    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Clean up any resources being used.
    ''' </summary>
    ''' <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If components IsNot Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    ''' <summary>
    ''' Required method for Designer support - do not modify
    ''' the contents of this method with the code editor.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        ' 
        ' gCollapsableGroupBoxList
        ' 
        Me.AutoScroll = True
        Me.Name = "gCollapsableGroupBoxList"
    End Sub

End Class
