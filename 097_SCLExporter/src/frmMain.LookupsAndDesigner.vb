' Late-bound lookup helpers walk an SCL object model from servers through logical devices, logical
' nodes and data object instances, beside the designer setup of a small status window.
' Find_LogicalNode resolves a node by device instance and node name. Find_DAI splits a dotted path
' and hands each DOI to Scan_for_DAI, which recurses through DOI and SDI items and uses up one
' name per level. Clear_All_DataSets empties the data set arrays of one named IED in place. The
' generic SCL_Type parameter only selects the namespace whose tDOI and tSDI types mark the nested
' levels.
Imports System.Threading.Thread
Imports gMsgBox.modMain
Imports MCLLib.modMain
Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Pairs a schema version string with a parameterless routine held in SCLFct, both set through
    ''' the constructor.
    ''' </summary>
    Private Class Schema
        Public Version As String = String.Empty
        Public SCLFct As dSchemaFunction = Nothing

        Public Sub New(ByVal SchemaVer As String, ByVal Func As dSchemaFunction)
            Version = SchemaVer
            SCLFct = Func
        End Sub

        Public Delegate Sub dSchemaFunction()
    End Class
    Private Enum Wizard_Action
        Move_next = 0
        Move_previous
        Cancel
    End Enum

    ''' <summary>
    ''' Returns Nothing when the server has no devices or nothing matches.
    ''' </summary>
    Private Function Find_LogicalNode(ByRef Server As Object, ByVal LD_Inst As String, ByVal LN_Inst As String) As Object
        If Server.LogicalDevices Is Nothing Then Return Nothing
        For Each LD In Server.LogicalDevices
            If Equals(LD.Instance, LD_Inst) Then
                ' "LLN0" is answered by the device's LN0 without scanning LNs.
                If String.Equals(LN_Inst, "LLN0") Then Return LD.LN0
                If LD.LNs IsNot Nothing Then
                    For Each LN In LD.LNs
                        ' Other nodes match on Prefix, Class and Instance joined, so prefix "Q0",
                        ' class "XCBR" and instance 1 give "Q0XCBR1".
                        If String.Equals(String.Concat(LN.Prefix, LN.Class, LN.Instance.ToString), LN_Inst) Then Return LN
                    Next
                End If
            End If
        Next

        Return Nothing
    End Function

    Private Delegate Sub dStatus_fct(ByVal Text As String)
    Private Sub Clear_All_DataSets(Of SCL_Type)(ByRef SCL As Object, ByVal IEDName As String)
        If SCL.IEDs IsNot Nothing Then
            For Each IED In SCL.IEDs
                ' Only IEDs whose Name equals IEDName are visited, and every server under their
                ' access points is covered.
                If (IED.Name = IEDName) And (IED.AccessPoints IsNot Nothing) Then
                    For Each AP In IED.AccessPoints
                        If AP.Items IsNot Nothing Then
                            For Each SrvName In AP.Items
                                If SrvName.LogicalDevices IsNot Nothing Then
                                    For Each LD In SrvName.LogicalDevices
                                        ' Data set arrays are resized to length zero rather than
                                        ' set to Nothing, so later code finds empty arrays.
                                        If LD.LN0 IsNot Nothing AndAlso LD.LN0.DataSets IsNot Nothing Then Array.Resize(LD.LN0.DataSets, 0)
                                        If LD.LNs IsNot Nothing Then
                                            For Each LN In LD.LNs
                                                If LN.DataSets IsNot Nothing Then Array.Resize(LN.DataSets, 0)
                                            Next
                                        End If
                                    Next
                                End If
                            Next
                        End If
                    Next
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' The dotted name is split by level, so "Pos.stVal" becomes {"Pos","stVal"}; the first DOI
    ''' whose subtree yields a match wins.
    ''' </summary>
    Private Function Find_DAI(Of SCL_Type)(ByRef LN As Object, ByVal Name As String) As Object
        Dim Object_names As String() = Name.Split(".")
        Dim Obj As Object = Nothing

        If LN.DOIs Is Nothing Then Return Nothing
        For Each DOI As Object In LN.DOIs
            Obj = Scan_for_DAI(Of SCL_Type)(DOI, Object_names)
            If Obj IsNot Nothing Then Return Obj
        Next

        Return Nothing
    End Function

    'Finds the object by scanning all object names while going deeper
    Private Function Scan_for_DAI(Of SCL_Type)(ByRef Obj As Object, ByVal Object_names As String()) As Object
        Dim Result As Object = Nothing
        ' Types are resolved by name in SCL_Type's namespace; passing True makes GetType throw if
        ' tDOI or tSDI is not there.
        Dim Type_DOI As Type = GetType(SCL_Type).Assembly.GetType(GetType(SCL_Type).Namespace & ".tDOI", True)
        Dim Type_SDI As Type = GetType(SCL_Type).Assembly.GetType(GetType(SCL_Type).Namespace & ".tSDI", True)


        If (Obj.GetType Is Type_DOI) Or (Obj.GetType Is Type_SDI) Then
            If Equals(Obj.Name, Object_names(0)) Then
                'Resize array Object_names
                Object_names = CType(Object_names.Clone(), String())
                Array.Reverse(Object_names)
                Array.Resize(Object_names, Object_names.Length - 1)
                Array.Reverse(Object_names)

                For Each item In Obj.Items
                    Result = Scan_for_DAI(Of SCL_Type)(item, Object_names)
                    If Result IsNot Nothing Then
                        Return Result
                    End If
                Next
                Return Nothing
            Else
                Return Nothing
            End If
        ElseIf Equals(Obj.Name, Object_names(0)) Then
            Return Obj
        Else
            Return Nothing
        End If

    End Function

    Private Function Get_FC_Enumerated_value(ByVal FC As String) As Global.SCL_Exporter.SCL_Exporter.SCL_Processor1_4.tFCEnum

        ' The FC text is matched against each member's XmlEnum name, not the member name itself.
        For Each EnumType As [Enum] In [Enum].GetValues(GetType(Global.SCL_Exporter.SCL_Exporter.SCL_Processor1_4.tFCEnum))
            Dim MemInfo As Reflection.MemberInfo
            Dim EnumAttr As System.Xml.Serialization.XmlEnumAttribute

            MemInfo = EnumType.GetType().GetField(EnumType.ToString("G"))
            EnumAttr = CType(MemInfo.GetCustomAttributes(GetType(System.Xml.Serialization.XmlEnumAttribute), False)(0), System.Xml.Serialization.XmlEnumAttribute)
            If String.Equals(FC, EnumAttr.Name) Then Return EnumType
        Next

        ' Text that matches no member falls back to StatusInformation.
        Return Global.SCL_Exporter.SCL_Exporter.SCL_Processor1_4.tFCEnum.StatusInformation
    End Function


#Region "Windows Form Designer generated code "
    ''' <summary>
    ''' Disposes the designer components container only when disposing is True, before the base form
    ''' cleans up.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.bgwProcessor = New System.ComponentModel.BackgroundWorker
        Me.lblStatus = New System.Windows.Forms.Label
        Me.lblSubStatus = New System.Windows.Forms.Label
        Me.gpcStatus = New gProgressCircle.gProgressCircle
        Me.SuspendLayout()
        '
        'lblStatus
        '
        Me.lblStatus.BackColor = System.Drawing.Color.Transparent
        Me.lblStatus.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblStatus.Location = New System.Drawing.Point(41, 9)
        Me.lblStatus.Name = "lblStatus"
        Me.lblStatus.Size = New System.Drawing.Size(258, 16)
        Me.lblStatus.TabIndex = 1
        Me.lblStatus.Text = "..."
        Me.lblStatus.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblStatus.Visible = False
        '
        'lblSubStatus
        '
        Me.lblSubStatus.BackColor = System.Drawing.Color.Transparent
        Me.lblSubStatus.Location = New System.Drawing.Point(48, 32)
        Me.lblSubStatus.Name = "lblSubStatus"
        Me.lblSubStatus.Size = New System.Drawing.Size(241, 17)
        Me.lblSubStatus.TabIndex = 2
        Me.lblSubStatus.Text = "..."
        Me.lblSubStatus.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblSubStatus.Visible = False
        '
        'gpcStatus
        '
        Me.gpcStatus.Active = True
        Me.gpcStatus.BackColor = System.Drawing.Color.Transparent
        Me.gpcStatus.Color = System.Drawing.Color.SpringGreen
        Me.gpcStatus.InnerCircleRadius = 11
        Me.gpcStatus.Location = New System.Drawing.Point(1, 8)
        Me.gpcStatus.Name = "gpcStatus"
        Me.gpcStatus.OuterCircleRadius = 12
        Me.gpcStatus.RotationSpeed = 25
        Me.gpcStatus.Size = New System.Drawing.Size(41, 54)
        Me.gpcStatus.Spokes = 48
        Me.gpcStatus.SpokeThickness = 2
        Me.gpcStatus.TabIndex = 3
        Me.gpcStatus.Visible = False
        '
        'frmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(301, 69)
        Me.ControlBox = False
        Me.Controls.Add(Me.gpcStatus)
        Me.Controls.Add(Me.lblSubStatus)
        Me.Controls.Add(Me.lblStatus)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Name = "frmMain"
        Me.Opacity = 0.85
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.ResumeLayout(False)

    End Sub

#End Region

End Class
