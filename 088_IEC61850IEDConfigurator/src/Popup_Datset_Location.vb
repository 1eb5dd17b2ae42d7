' Lets the user pick a dataset location from a tree of the IED's logical devices and logical
' nodes, shown inside a gPopup host. A constructor supplies either MCL data or an SCL file path.
' PerformPreProcessing then builds the tree from whichever source is present and preselects any
' given location. After the host closes, the caller reads Cancelled and Dataset_Location. Only
' leaf nodes can be accepted, and the selected node's key, not its label, is the returned
' location.
Imports IEDCommon
Imports gPopup.gPopup

Public Class Popup_Datset_Location
    Implements IPopupUserControl
    Private m_Owner As gPopup.gPopup = Nothing
    Private m_IED As SCLLib.cIEDIdentification = Nothing
    Private m_MCLData As MCLLib.cMCLData = Nothing
    Private m_SCL_File As String = String.Empty
    ''' <summary>
    ''' Starts True and only the Accept button clears it, so closing by Cancel or by any other route
    ''' reports a cancellation.
    ''' </summary>
    Private m_Cancelled As Boolean = True

    Public Function AcceptPopupClosing() As Boolean Implements IPopupUserControl.AcceptPopupClosing
        Return True
    End Function

    Public Sub Set_popup_control_obj(ByRef pObj As gPopup.gPopup) Implements IPopupUserControl.Set_popup_control_obj
        m_Owner = pObj
    End Sub

    ''' <summary>
    ''' Paints a diagonal gradient in toolstrip colours into a bitmap the size of the control; the
    ''' brush and graphics are disposed, but the bitmap is kept because it becomes BackgroundImage.
    ''' </summary>
    Private Sub Popup_Datset_Location_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        'Set up the BackGround Image
        Dim ThisImage As Bitmap = New Bitmap(Me.Size.Width, Me.Size.Height, System.Drawing.Imaging.PixelFormat.Format32bppArgb)
        Dim TheGBuffer As Graphics = Graphics.FromImage(ThisImage)
        Dim Background As RectangleF = New RectangleF(0, 0, Me.Size.Width(), Me.Size.Height())

        Dim LGBrush As System.Drawing.Drawing2D.LinearGradientBrush = New System.Drawing.Drawing2D.LinearGradientBrush(Background, ProfessionalColors.ToolStripGradientEnd, ProfessionalColors.ToolStripGradientBegin, System.Drawing.Drawing2D.LinearGradientMode.ForwardDiagonal)
        TheGBuffer.FillRectangle(LGBrush, Background)
        LGBrush.Dispose()
        Me.BackgroundImage = ThisImage
        TheGBuffer.Dispose()
    End Sub

    Private Sub AcceptButton_Click(sender As Object, e As EventArgs) Handles AcceptButton.Click
        m_Cancelled = False

        If m_Owner IsNot Nothing Then m_Owner.Close()
    End Sub

    Private Sub Cancel_Button_Click(sender As Object, e As EventArgs) Handles Cancel_Button.Click
        If m_Owner IsNot Nothing Then m_Owner.Close()
    End Sub

    Private Sub tvDataModel_NodeMouseClick(sender As Object, e As TreeNodeMouseClickEventArgs) Handles tvDataModel.NodeMouseClick
        ' A node with no descendants is a leaf, and only a leaf may be accepted; an LD from the
        ' SCL path that has no logical nodes also counts as one.
        AcceptButton.Enabled = e.Node.GetNodeCount(True) = 0
    End Sub

    Private Sub tvDataModel_AfterSelect(sender As Object, e As TreeViewEventArgs) Handles tvDataModel.AfterSelect
        ' Mouse selection is handled by NodeMouseClick, so this applies the same leaf rule to
        ' keyboard moves only.
        If e.Action = TreeViewAction.ByKeyboard Then AcceptButton.Enabled = e.Node.GetNodeCount(True) = 0
    End Sub

    Public Sub New(IED As SCLLib.cIEDIdentification, SCL_file As String)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        m_IED = IED.Clone
        m_SCL_File = SCL_file

    End Sub

    Public Sub New(IED As SCLLib.cIEDIdentification, MCLData As MCLLib.cMCLData)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        m_IED = IED.Clone
        m_MCLData = MCLData.Clone

    End Sub

    ''' <summary>
    ''' Returns False without touching the tree when neither MCL data nor an SCL path was given, and
    ''' MCL data wins when both exist. Accept is disabled before the search, so it ends enabled only
    ''' if the requested location is found.
    ''' </summary>
    Public Function PerformPreProcessing(ByVal Datset_Location As String, ByVal Highlight_selection As Boolean) As Boolean
        Dim RetVal As Boolean = True

        If m_MCLData IsNot Nothing Then
            RetVal = Build_model_from_MCL()
        Else
            If Not String.IsNullOrEmpty(m_SCL_File) Then
                RetVal = Build_model_from_SCL()
            Else
                RetVal = False
            End If
        End If
        If RetVal Then
            AcceptButton.Enabled = False
            Find_and_select_location(Datset_Location, Highlight_selection)
        End If

        Return RetVal
    End Function

    Public ReadOnly Property Cancelled() As Boolean
        Get
            Return m_Cancelled
        End Get
    End Property

    Public ReadOnly Property Dataset_Location() As String
        Get
            ' The node key is the location: for MCL it is the dataset's SCL_Dataset_Location, and
            ' for SCL it is the LD inst and LN name joined by a backslash, such as LD0\LLN0.
            Return tvDataModel.SelectedNode.Name
        End Get
    End Property

    Private Function Build_model_from_MCL() As Boolean

        Dim RootNOde As TreeNode = tvDataModel.Nodes.Add(m_IED.IEDName, m_IED.IEDName, "IED")
        For Each TheDataset As MCLLib.cDataset In m_MCLData.Dataset.Definitions
            ' Find searches the whole tree by key, so each LD_inst gets one node and later
            ' datasets of the same LD reuse it.
            Dim tNode() As TreeNode = tvDataModel.Nodes.Find(TheDataset.LD_inst, True)
            If tNode.Length = 0 Then
                Dim LDNode As TreeNode = RootNOde.Nodes.Add(TheDataset.LD_inst, TheDataset.LD_inst, "LD", "LD")
                LDNode.Nodes.Add(TheDataset.SCL_Dataset_Location, TheDataset.LN_inst, "LN", "LN")
            Else
                ' Skips a location key that is already present, so two datasets sharing one
                ' SCL_Dataset_Location yield a single LN node.
                If tNode(0).Nodes.Find(TheDataset.SCL_Dataset_Location, True).Length = 0 Then
                    tNode(0).Nodes.Add(TheDataset.SCL_Dataset_Location, TheDataset.LN_inst, "LN", "LN")
                End If
            End If
        Next
        Return True
    End Function

    Private Function Build_model_from_SCL() As Boolean
        Dim TheIED As SCLLib.cIEDIdentification = Get_IED_details_based_on_SCL_template(m_IED, m_SCL_File)
        Dim SCL_Parser As SCLLib.cSCL = New SCLLib.cSCL(m_SCL_File)
        ' The IED name comes from the template summary, but the access point name comes from the
        ' passed IED, and the root node keeps the passed IED's name.
        Dim TheLDevices As SCLLib.cLogicalDeviceID() = SCL_Parser.GetLogicalDevices(TheIED.IEDName, m_IED.APName)
        Dim RootNOde As TreeNode = tvDataModel.Nodes.Add(m_IED.IEDName, m_IED.IEDName, "IED")
        For Each TheLDevice As SCLLib.cLogicalDeviceID In TheLDevices
            Dim TheLNodes As SCLLib.cLogicalNodeID() = SCL_Parser.GetLogicalNodes(TheIED.IEDName, m_IED.APName, TheLDevice.Inst)
            Dim LDNode As TreeNode = RootNOde.Nodes.Add(TheLDevice.Inst, TheLDevice.Inst, "LD", "LD")
            For Each TheLNode As SCLLib.cLogicalNodeID In TheLNodes
                LDNode.Nodes.Add(TheLDevice.Inst & "\" & TheLNode.SCL_name, TheLNode.SCL_name, "LN", "LN")
            Next
        Next

        Return True
    End Function

    Private Function Get_IED_details_based_on_SCL_template(ByVal Original_IED As SCLLib.cIEDIdentification, ByVal SCL_Template As String) As SCLLib.cIEDIdentification

        Dim AllIEDs As SCLLib.cIEDIdentification() = Nothing

        Dim RetVal As SCLLib.cIEDIdentification = Original_IED.Clone

        If String.IsNullOrEmpty(SCL_Template) Then
            Return RetVal
        End If

        ' After upper-casing, a name ending in ICD always qualifies, and one ending in CID
        ' qualifies only when the edition setting is not 1.0; for example, a.cid is skipped under
        ' edition 1.0. When a file qualifies, the first IED of its summary replaces the clone.
        If SCL_Template.ToUpper.EndsWith("ICD") Or (My.Settings.IEC_Edition <> 1.0 AndAlso SCL_Template.ToUpper.EndsWith("CID")) Then

            Dim TheSCLEngine As SCLLib.cSCL = New SCLLib.cSCL(SCL_Template)

            ' Set the Details based on the Original_IED nomenclature
            AllIEDs = TheSCLEngine.GenerateIEDSummary()

            If AllIEDs.Length > 0 Then
                RetVal = AllIEDs(0).Clone()
            End If
        End If

        Return RetVal

    End Function

    Private Sub Find_and_select_location(ByVal Datset_Location As String, ByVal Highlight_selection As Boolean)

        If String.IsNullOrEmpty(Datset_Location) Then Exit Sub

        Dim TheNode() As TreeNode = tvDataModel.Nodes.Find(Datset_Location, True)
        If TheNode.Length > 0 Then
            tvDataModel.SelectedNode = TheNode(0)
            TheNode(0).EnsureVisible()

            AcceptButton.Enabled = True
            If Highlight_selection Then
                ' The label is lengthened and then restored around the bold font change, so the
                ' text ends as it was and only the font differs.
                TheNode(0).Text = TheNode(0).Text & "@@@@"
                TheNode(0).NodeFont = New Font(tvDataModel.Font, FontStyle.Bold)
                TheNode(0).Text = TheNode(0).Text.Replace("@@@@", "")
            End If
        End If
    End Sub

End Class
