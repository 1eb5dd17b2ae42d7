' Dialog that lets the user pick functional-constrained data references from an IEC 61850 model,
' shown as a tree, for one IED in an SCL file. The caller constructs it with the file, calls
' PerformPreProcessing with the IED name, and only then shows it. That call builds the IED,
' logical-device and logical-node levels. Each logical node's contents are loaded only when it is
' first expanded. Ticking a node at FC level or deeper adds its reference to the summary list and
' records its attribute count in m_FcdaToDAMapList. The OK handler totals those counts against the
' IED's dataset limit. Checkboxes are hidden on the upper levels through a Win32 tree-view
' message.
Imports System.Runtime.InteropServices
Imports System.Drawing.Drawing2D
Imports gPopup
Imports IEC61850_IED_Configurator.cFormTitles.MyFormType
Imports SCLLib

Public Class frmDatasetPicker

#Region "Win32"
    ''' <summary>
    ''' Mirrors the native tree-view item structure; sequential layout makes the fields marshal in
    ''' declared order.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)> _
    private Structure TVITEM
        Dim mask As Integer
        Dim hItem As IntPtr
        Dim state As Integer
        Dim stateMask As Integer
        <MarshalAs(UnmanagedType.LPTStr)> _
        Dim lpszText As String
        Dim cchTextMax As Integer
        Dim iImage As Integer
        Dim iSelectedImage As Integer
        Dim cChildren As Integer
        Dim lParam As IntPtr
    End Structure
    Public Const TVIF_STATE As Integer = 8
    ''' <summary>
    ''' The state image index occupies bits 12 to 15 of the item state, which is what this mask
    ''' selects.
    ''' </summary>
    Public Const TVIS_STATEIMAGEMASK As Integer = &HF000
    Public Const TV_FIRST As Integer = &H1100
    ''' <summary>
    ''' TV_FIRST + 63 is the wide-character set-item message.
    ''' </summary>
    Public Const TVM_SETITEM As Integer = TV_FIRST + 63

    <DllImport("User32.dll", CharSet:=CharSet.Auto, SetLastError:=True)> _
    private Shared Function SendMessage(ByVal hwnd As IntPtr, ByVal msg As Integer, ByVal wParam As IntPtr, ByRef lParam As TVITEM) As Integer
    End Function

    ''' <summary>
    ''' Writes only the state image bits, with the index shifted by 12. Index 0 leaves no state
    ''' image, which removes the node's checkbox; index 1 would give &amp;H1000.
    ''' </summary>
    private Sub TreeNode_SetStateImageIndex(node As TreeNode, index As Integer)
        Dim tvi As new TVITEM()
        tvi.hItem = node.Handle
        tvi.mask = TVIF_STATE
        tvi.stateMask = TVIS_STATEIMAGEMASK
        tvi.state = index<<12
        SendMessage(node.TreeView.Handle, TVM_SETITEM, IntPtr.Zero, tvi)
    End Sub
#End Region

#Region "Private variables"
    ''' <summary>
    ''' Filled by PerformPreProcessing. Expansion, tooltips and count lookups all read its IED and
    ''' access point names, so it must be set first.
    ''' </summary>
    Private m_IED As cIEDIdentification = Nothing
    Private m_SCL_File As String = String.Empty
    Private m_Model_browser As cSCL = Nothing
    Private m_Cancelled As Boolean = False
    Private m_Allow_FC As Boolean = True
    ''' <summary>
    ''' Functional constraints kept by Filter_model. The tooltip handler also uses these names to
    ''' recognise FC nodes.
    ''' </summary>
    Private m_FCs() As String = {"ST", "MX", "CF", "SV", "EX", "SR"}
    Private m_FC_Selected As Boolean = False
    Private m_Tooltip As New gToolTip

    ''' <summary>
    ''' Maps each selected object reference to its data-attribute count. The OK handler sums the
    ''' values.
    ''' </summary>
    Public m_FcdaToDAMapList As New Dictionary(of string, uInteger)
    ''' <summary>
    ''' Attributes the target dataset already holds before this dialog adds more; it is added to the
    ''' new total when checking the limit.
    ''' </summary>
    Private m_CurAttrCount As UInteger = 0UI
#End Region

#Region "Constants"
    ''' <summary>
    ''' Key of the placeholder child that gives an unloaded logical node its expand glyph. The image
    ''' keys below also serve as level markers.
    ''' </summary>
    Private Const DUMMY_NODE As String  = "Dummy"
    Private Const IMG_IED As String     = "IED"
    Private Const IMG_LD As String      = "LD"
    Private Const IMG_LN As String      = "LN"
    Private Const IMG_FC As String      = "FC"
    Private Const IMG_FCDA As String    = "FCDA"
#End Region

#Region "Form code"
    Public Sub New(SCL_file As String)
        InitializeComponent()
        m_SCL_File = SCL_file
        m_Model_browser = New cSCL(m_SCL_File)
        m_Tooltip.UseFading = True
        m_Tooltip.UseGradientBackground = True
        m_Tooltip.ShowDelay = 500
        m_Tooltip.DisplayTime = 8000
        m_Tooltip.Placement = gPopup.gPopup.enumPlacement.Right
        m_Tooltip.Tooltip_Title = "Description:"
    End Sub

    ''' <summary>
    ''' Same as the single-argument constructor, but with the number of attributes already in use
    ''' for the limit check.
    ''' </summary>
    Public Sub New(SCL_file As String, CurAttrCount As UInteger)
        Me.New(SCL_file)
        m_CurAttrCount = CurAttrCount
    End Sub

    ''' <summary>
    ''' Paints a diagonal gradient into a bitmap the size of the form at load time. The graphics and
    ''' brush are disposed, but the bitmap is kept because the form uses it as its background.
    ''' </summary>
    Private Sub frmDatasetPicker_Load(sender As Object, e As EventArgs) Handles Me.Load
        'Draw background image
        Dim NewImage As New Bitmap(Me.Size.Width, Me.Size.Height, Imaging.PixelFormat.Format32bppArgb)
        Dim gDest As Graphics = Graphics.FromImage(NewImage)
        Dim myRectF As New RectangleF(0, 0, Me.Size.Width, Me.Size.Height)
        ' Grab a linear gradient brush
        Dim myBrush As New LinearGradientBrush(myRectF,
                                               ProfessionalColors.ToolStripGradientEnd,
                                               ProfessionalColors.ToolStripGradientBegin,
                                               LinearGradientMode.ForwardDiagonal)
        gDest.FillRectangle(myBrush, myRectF)
        Me.BackgroundImage = NewImage
        gDest.Dispose()
        myBrush.Dispose()
    End Sub

    ''' <summary>
    ''' Runs at Shown because TreeNode_SetStateImageIndex sends a message to the node and tree
    ''' handles.
    ''' </summary>
    Private Sub frmDatasetPicker_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        Remove_Node_selection(tvModel.Nodes)
    End Sub

    Private Sub frmDatasetPicker_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        tvModel.Nodes.Clear()
        ' Closing through the window frame also yields Cancel, so the flag is set here as well as
        ' by the Cancel button.
        If Me.DialogResult = Windows.Forms.DialogResult.Cancel AndAlso (Not m_Cancelled) Then 
            m_Cancelled = True
        End If
    End Sub

    ''' <summary>
    ''' BeforeCheck fires before the state flips, so an unchecked node here is being ticked. Level 3
    ''' nodes are FCs; for example, IED1\LD0\MMXU1\MX gives the reference "LD0/MMXU1.MX".
    ''' </summary>
    Private Sub tvModel_BeforeCheck(sender As Object, e As TreeViewCancelEventArgs) Handles tvModel.BeforeCheck
        ' IED, LD and LN nodes stay unticked, as their hidden checkboxes keep them on Windows.
        If e.Node.Level < 3 Then e.Cancel = True : Return
        ' set children
        If Not e.Node.Checked Then
            Dim SelNodeRef As String = Convert_to_ObjRef(e.Node)
            If Not lstSummary.Items.Contains(SelNodeRef) Then lstSummary.Items.Add(SelNodeRef)
            ' Counts the data attributes under this reference so the OK handler can check the
            ' dataset limit.
            Dim addCount As UInteger = GetSelectedDACount(e.Node)
            ' Keys are object references. Assigning through the indexer replaces the entry if the
            ' reference is already a key.
            m_FcdaToDAMapList(SelNodeRef) = addCount
            AddButton.Enabled = lstSummary.Items.Count > 0
            m_FC_Selected = e.Node.ImageKey.Equals(IMG_FC)
        Else
            Dim SelNodeRef As String = Convert_to_ObjRef(e.Node)
            m_FcdaToDAMapList.Remove(SelNodeRef)
            ' A node no longer in a tree converts to an empty string, so no list item is removed
            ' for it.
            If e.Node.TreeView IsNot Nothing Then lstSummary.Items.Remove(SelNodeRef)
            AddButton.Enabled = lstSummary.Items.Count > 0
            If lstSummary.Items.Count = 0 Then m_FC_Selected = False
        End If
    End Sub

    ''' <summary>
    ''' Lazy load runs only on user expansion while the placeholder is still present, so an already
    ''' built logical node is never rebuilt. New children then have their checkboxes stripped by the
    ''' same rules as the initial tree.
    ''' </summary>
    Private Sub tvModel_BeforeExpand(sender As Object, e As TreeViewCancelEventArgs) Handles tvModel.BeforeExpand
        If e.Action = TreeViewAction.Expand AndAlso
            e.Node.Nodes.Find(DUMMY_NODE, False).Length > 0 Then
            e.Node.Nodes.Clear()
            Build_model_from_LN(e.Node)
            Remove_Node_selection(e.Node.Nodes)
        End If
    End Sub

    Private Sub Cancel_Button_Click(sender As Object, e As EventArgs) Handles Cancel_Button.Click
        m_Cancelled = True
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    ''' <summary>
    ''' For editions other than 1, the new counts plus m_CurAttrCount are compared with the IED's
    ''' maximum. With 10 in use, new counts 5 and 3, and a maximum of 16, the total is 18, so the
    ''' add is rejected. Setting DialogResult to None keeps the dialog open. In the message, %a is
    ''' the new count, %f the number of references and %m the maximum. Edition 1 skips the check.
    ''' </summary>
    Private Sub OK_Button_Click(sender As Object, e As EventArgs) Handles AddButton.Click
        Dim ValidItem As Boolean = True

        If m_Model_browser.Get_IEC_Edition <> IEC_Edition.Edition_1 Then
            Dim cntr As Integer = 0

            For Each cnt As UInt32 In m_FcdaToDAMapList.Values
                cntr += cnt

            Next
            Dim MaxAttrCount As Integer = m_Model_browser.Get_max_dataset_attrs(m_IED.IEDName)
            
            If m_CurAttrCount + cntr > m_Model_browser.Get_max_dataset_attrs(m_IED.IEDName) Then
                ValidItem = False
                Me.DialogResult = Windows.Forms.DialogResult.None
                
                cApplicationMessageBox.Show(My.Resources.ERROR_FCDA_MAX_ATTRIBUTES.Replace("%a", cntr.ToString).Replace("%f", lstSummary.Items.Count.ToString).Replace("%m", MaxAttrCount.ToString), MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If

        End If

        If ValidItem Then
            Me.DialogResult = Windows.Forms.DialogResult.OK
            Me.Close()
        End If

    End Sub

    Private Sub ctxSummary_Opening(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles ctxSummary.Opening
        ' The menu acts on the selected item, so it is suppressed when nothing is selected.
        If lstSummary.SelectedIndex = -1 Then e.Cancel = True
    End Sub

    Private Sub RemoveSelectionToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles RemoveSelectionToolStripMenuItem.Click
        ' Removal goes through the tree node so that BeforeCheck updates both the list and the
        ' count map. A reference whose node is not yet loaded is not found, and nothing changes.
        Dim TVNode As TreeNode = Find_ObjRef_TreeNode(tvModel.Nodes, lstSummary.SelectedItem)
        If TVNode IsNot Nothing Then
            ' A preselected reference may belong to an unchecked node, so it is checked first and
            ' then unchecked.
            If Not TVNode.Checked Then TVNode.Checked = True
            TVNode.Checked = False
        End If
    End Sub

    Private Sub lstSummary_MouseDown(sender As Object, e As MouseEventArgs) Handles lstSummary.MouseDown
        If e.Button = Windows.Forms.MouseButtons.Right Then
            ' Selects the item under the pointer so the context menu acts on it. Off any item the
            ' index is -1, which clears the selection and makes the menu's Opening handler cancel.
            lstSummary.SelectedIndex = lstSummary.IndexFromPoint(e.Location)
        End If
    End Sub

    Private Sub tvModel_MouseLeave(sender As Object, e As EventArgs) Handles tvModel.MouseLeave
        m_Tooltip.HideTooltip()
    End Sub

    Private Sub tvModel_MouseMove(sender As Object, e As MouseEventArgs) Handles tvModel.MouseMove
        Dim Node As TreeNode = tvModel.GetNodeAt(e.X, e.Y)
        If Node IsNot Nothing Then
            ' Hovering an FC node clears the remembered node so that a later hover on a data node
            ' shows its tooltip again.
            For Each s As String In m_FCs
                If Node.Text.Equals(s) Then
                    m_Tooltip.Tag = Nothing
                    m_Tooltip.HideTooltip
                    Return
                End If
            Next

            Dim FullPath() As String = Node.FullPath.Split("\"c)

            ' IED and logical-device nodes have no description lookup.
            If FullPath.Length < 3 Then
                m_Tooltip.HideTooltip
                Return
            End If

            ' Path parts 1 and 2 identify the logical device and node, part 3 is the FC and part 4
            ' the data object. Any later parts are appended with a leading dot and the first
            ' character is then removed. Starting from an empty name, MX\PhV\phsA\cVal yields DO
            ' "PhV" and DA "phsA.cVal".
            Dim Path As cPath = m_Model_browser.Get_LogicalNode_signal_path(m_IED.IEDName, m_IED.APName, FullPath(1), FullPath(2))
            If FullPath.Length > 3 Then
                Path.FC = FullPath(3)
                If FullPath.Length > 4 Then Path.DOName = FullPath(4)
                If FullPath.Length > 5 Then
                    For i As Integer = 5 To FullPath.Length - 1
                        Path.DAName += "." & FullPath(i)
                    Next
                    Path.DAName = Path.DAName.Remove(0, 1)
                End If

            End If

            Dim Description As String = m_Model_browser.Get_ObjectReference_description(m_IED.IEDName, m_IED.APName, Path)
            If String.IsNullOrEmpty(Description) Then
                m_Tooltip.Tag = Nothing
                m_Tooltip.HideTooltip
                Return
            End If
            ' The tooltip restarts only when the pointer reaches a different node, so moving
            ' within one node does not keep resetting it.
            If m_Tooltip.Tag Is Nothing OrElse Not DirectCast(m_Tooltip.Tag, TreeNode).FullPath.Equals(Node.FullPath) Then
                m_Tooltip.HideTooltip
                m_Tooltip.Tag = Node
                m_Tooltip.Tooltip_Text = "    " & Description
                m_Tooltip.ShowTooltip(tvModel)
                Return
            End If
            Return
        End If

        m_Tooltip.HideTooltip
        m_Tooltip.Tag = Nothing
    End Sub
#End Region

#Region "Properties"
    Public ReadOnly Property Cancelled As Boolean
        Get
            Return m_Cancelled
        End Get
    End Property

    ''' <summary>
    ''' Returns Nothing, not an empty array, when no reference is selected; otherwise returns the
    ''' references in list order.
    ''' </summary>
    Public ReadOnly Property SelectedItems As String()
        Get
            If lstSummary.Items.Count = 0 Then Return Nothing
            Dim Index As Integer = 0
            Dim Lst(lstSummary.Items.Count - 1) As String
            For Each s As String In lstSummary.Items
                Lst(Index) = s
                Index += 1
            Next
            Return Lst
        End Get
    End Property
#End Region

#Region "Preprocessing"
    ''' <summary>
    ''' Must run before the form is shown. It returns False when the IED cannot be resolved, leaving
    ''' the tree empty. It also resets the summary and the cancelled flag.
    ''' </summary>
    Public Function PerformPreProcessing(IED_Name As String) As Boolean
        Dim res As Boolean = True
        'Find the SCL ID of the relevant IED
        m_IED = Get_IED_details_based_on_SCL_template(IED_Name)
        If m_IED Is Nothing Then
            res = False
        Else
            Me.Text = New cFormTitles(String.Empty).CompileFormTitle(cFormTitles.MyFormType.DATASET_FCDA_PICKER)
            lstSummary.Items.Clear()
            m_Cancelled = False
            res = Build_model_to_LN(IED_Name)
        End If
        Return res
    End Function

    Public Sub Preselect_LN_Instance(Inst_ref As String,Optional Expand_FC As String = "")
        ' The part before the first "/" is the IED name, and the remainder is the instance
        ' searched under it. A reference without "/" makes Substring throw.
        Dim IEDName As String = Inst_ref.Substring(0, Inst_ref.IndexOf("/"))
        Dim LNInst As String = Inst_ref.Remove(0, IEDName.Length + 1)

        ' The IED key is searched through the whole tree, and exactly one match is required.
        Dim res() As TreeNode = tvModel.Nodes.Find(IEDName, True)
        If res.Length <> 1 Then Exit Sub

        Dim LN() As TreeNode = res(0).Nodes.Find(LNInst, False)
        If LN.Length <> 1 Then Exit Sub

        ' Children are cleared and rebuilt so that the placeholder is replaced before expanding.
        LN(0).Nodes.Clear()
        Build_model_from_LN(LN(0))
        LN(0).Expand()

        'If not null and an FC is valid
        tvModel.SelectedNode = LN(0)

        ' The FC is expanded only when exactly one child has that key.
        If Not String.IsNullOrEmpty (Expand_fc) Then
            Dim fcs() As TreeNode = LN(0).Nodes.Find(Expand_FC, False)
            If fcs.Length = 1 Then fcs(0).Expand
        End if

        LN(0).EnsureVisible
    End Sub

    ''' <summary>
    ''' Read only by Remove_Node_selection, so call it before the form is shown for it to affect the
    ''' initial tree.
    ''' </summary>
    Public Sub Deny_FC_Selection()
        m_Allow_FC = False
    End Sub

    ''' <summary>
    ''' Replaces the FC-level reference fcdaRef with one reference per direct child of that FC. For
    ''' editions other than 1, each child's attribute count is recorded. Dictionary.Add throws if a
    ''' child reference is already a key.
    ''' </summary>
    Public Sub Expand_and_select_FC (Inst_ref As String, Expand_FC As String, fcdaRef As String)
        Dim IEDName As String = Inst_ref.Substring(0, Inst_ref.IndexOf("/"))
        Dim LNInst As String = Inst_ref.Remove(0, IEDName.Length + 1)

        Dim res() As TreeNode = tvModel.Nodes.Find(IEDName, True)
        If res.Length <> 1 Then Exit Sub

        Dim LN() As TreeNode = res(0).Nodes.Find(LNInst, False)
        If LN.Length <> 1 Then Exit Sub

        LN(0).Nodes.Clear()
        Build_model_from_LN(LN(0))

        Dim fcs() As TreeNode = LN(0).Nodes.Find(Expand_FC, False)
        If fcs.Length = 1 Then
            If m_Model_browser.Get_IEC_Edition <> IEC_Edition.Edition_1 Then
                m_FcdaToDAMapList.Remove (fcdaRef)
            End If
            For Each sub_child As TreeNode In fcs(0).Nodes
                Dim SelNodeRef As String = Convert_to_ObjRef(sub_child)
                If Not lstSummary.Items.Contains(SelNodeRef) Then lstSummary.Items.Add(SelNodeRef)

                If m_Model_browser.Get_IEC_Edition <> IEC_Edition.Edition_1 Then
                    Dim addCount As UInteger = GetSelectedDACount(sub_child)
                    m_FcdaToDAMapList.Add(SelNodeRef, addCount)
                End If

            Next
        End If

    End Sub

    ''' <summary>
    ''' Node keys equal their text so that Nodes.Find can locate them by name. Tags carry the device
    ''' and node IDs that Build_model_from_LN reads. Each logical node gets only the placeholder
    ''' child. Always returns True.
    ''' </summary>
    Private Function Build_model_to_LN(IED_Name As String) As Boolean

        Dim TVNode As TreeNode = tvModel.Nodes.Add(IED_Name, IED_Name, IMG_IED, IMG_IED)

        Dim lds() As cLogicalDeviceID = m_Model_browser.GetLogicalDevices (m_IED.IEDName, m_IED.APName)
        Dim TmpANI As New List(Of String)
        ' The name the model gives a bindable ANI-type logical node; logical nodes with that name
        ' are left out of the tree.
        TmpANI.Add(m_Model_browser.BuildBindableTypeLNName(m_IED.IEDName, m_IED.APName, "ANI"))

        For Each ld As cLogicalDeviceID In lds
            Dim lns() As cLogicalNodeID = m_Model_browser.GetLogicalNodes (m_IED.IEDName, m_IED.APName, ld.Inst)
            Dim LdNode As TreeNode = TVNode.Nodes.Add(ld.Inst, ld.Inst, IMG_LD, IMG_LD)
            LdNode.Tag = ld

            For Each ln As cLogicalNodeID In lns
                'Skip any ANI
                If TmpANI.Contains(ln.SCL_name) Then Continue For
                Dim LNNode As TreeNode = LdNode.Nodes.Add(ln.SCL_name, ln.SCL_name, IMG_LN, IMG_LN)
                LNNode.Tag = ln
                LNNode.Nodes.Add(DUMMY_NODE, "Loading...")
            Next
        Next

        Return True
    End Function

    ''' <summary>
    ''' Requires the parent's Tag to hold a device ID and the node's Tag a logical-node ID. Each
    ''' kept leaf path is merged into the tree under its FC node, one level per dotted name part,
    ''' reusing existing nodes. For example, MX PhV.phsA.cVal becomes MX\PhV\phsA\cVal.
    ''' </summary>
    Private Sub Build_model_from_LN(ByRef LN_Node As TreeNode)
        Dim Path As New cPath
        Path.LD = CType(LN_Node.Parent.Tag, cLogicalDeviceID)
        Path.LN = CType(LN_Node.Tag, cLogicalNodeID)

        For Each Attr As cLogicalNode_contents In m_Model_browser.GetLogicalNodeContents (m_IED.IEDName, Path)
            Dim LN_Attr() As cPath = {}
            ' Flattens the content tree into the leaf paths whose FC is one of m_FCs.
            Filter_model(Attr, LN_Attr)

            For Each subattr As cPath In LN_Attr
                Dim FCNode As TreeNode = Nothing
                Dim TVNode() As TreeNode = LN_Node.Nodes.Find(subattr.FC, False)
                If TVNode.Length = 0 Then
                    FCNode = LN_Node.Nodes.Add(subattr.FC, subattr.FC, IMG_FC, IMG_FC)
                Else
                    FCNode = TVNode(0)
                End If

                For Each s As String In (subattr.DOName & "." & subattr.DAName).Split("."c)
                    TVNode = FCNode.Nodes.Find(s, False)
                    If TVNode.Length = 0 Then
                        FCNode = FCNode.Nodes.Add(s, s, IMG_FCDA, IMG_FCDA)
                    Else
                        FCNode = TVNode(0)
                    End If
                Next
            Next
        Next
    End Sub

    ''' <summary>
    ''' For .ICD files, and for .CID files outside Edition 1, the first IED in the summary is used
    ''' whatever the name. Otherwise the name must match exactly. Returns Nothing when the summary
    ''' is empty or nothing matches.
    ''' </summary>
    Private Function Get_IED_details_based_on_SCL_template(IEDName As String) As cIEDIdentification
        Dim res As cIEDIdentification = Nothing

        Dim summary() As cIEDIdentification = m_Model_browser.GenerateIEDSummary
        If (System.IO.Path.GetExtension(m_SCL_File).ToUpperInvariant = ".ICD") Or
           (m_Model_browser.Get_IEC_Edition <> IEC_Edition.Edition_1 AndAlso System.IO.Path.GetExtension(m_SCL_File).ToUpperInvariant = ".CID") Then
            If summary.Length > 0 Then
                res = CType(summary(0).Clone, cIEDIdentification)
            End If
        Else
            For Each IED As cIEDIdentification In summary
                If IED.IEDName.Equals(IEDName) Then
                    res = CType(IED.Clone, cIEDIdentification)
                    Exit For
                End If
            Next
        End If
        Return res
    End Function

    ''' <summary>
    ''' Recurses to the leaves and appends each leaf whose FC is in m_FCs, growing the array by one
    ''' each time. Leaves with any other FC are dropped.
    ''' </summary>
    Private Sub Filter_model (LN_Attr As cLogicalNode_contents, ByRef Filtered_Attr() As cPath)
        If LN_Attr.Nodes.Length = 0 Then
            For Each s As String In m_FCs
                If String.Equals (LN_Attr.id.FC, s) Then
                    ReDim Preserve Filtered_Attr(Filtered_Attr.Length)
                    Filtered_Attr(Filtered_Attr.Length - 1) = LN_Attr.id
                    Return
                End If
            Next


        Else
            For Each Attr As cLogicalNode_contents In LN_Attr.Nodes
                Filter_model(Attr, Filtered_Attr)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Drops the IED name and joins the rest. IED1\LD0\MMXU1\MX\PhV\phsA gives
    ''' "LD0/MMXU1.MX.PhV.phsA". Nodes above FC level, and nodes not in a tree, give an empty
    ''' string.
    ''' </summary>
    Private Function Convert_to_ObjRef(Node As TreeNode) As String
        If Node.TreeView Is Nothing Then Return String.Empty
        Dim FullPath() As String = Node.FullPath.Split(CChar (tvModel.PathSeparator))
        If FullPath.Length < 4 Then Return String.Empty
        Dim Text As String = FullPath(1) & "/" & FullPath(2) & "." & FullPath(3)
        For i As Integer = 4 To FullPath.GetUpperBound (0)
            Text = Text & "." & FullPath(i)
        Next
        Return Text
    End Function

    ''' <summary>
    ''' Recursively hides checkboxes on IED, LD and LN nodes, and on FC nodes when FC selection is
    ''' denied. Only nodes already built are affected.
    ''' </summary>
    Private Sub Remove_Node_selection(Parent As TreeNodeCollection)
        For Each node As TreeNode In Parent
            If node.ImageKey.Equals(IMG_IED) Or
               node.ImageKey.Equals(IMG_LD) Or
               node.ImageKey.Equals(IMG_LN) Then
                TreeNode_SetStateImageIndex(node, 0)
            End If
            If node.ImageKey.Equals(IMG_FC) AndAlso (Not m_Allow_FC) Then TreeNode_SetStateImageIndex(node, 0)
            If node.Nodes.Count > 0 Then Remove_Node_selection(node.Nodes)
        Next
    End Sub

    ''' <summary>
    ''' Depth-first search that compares each node's computed reference and returns the first match.
    ''' Only already built nodes are searched.
    ''' </summary>
    Private Function Find_ObjRef_TreeNode(ByRef Nodes As TreeNodeCollection, ObjRef As String) As TreeNode
        For Each Node As TreeNode In Nodes
            If ObjRef.Equals(Convert_to_ObjRef(Node)) Then Return Node

            Dim res As TreeNode = Find_ObjRef_TreeNode(Node.Nodes, ObjRef)
            If res IsNot Nothing Then Return res
        Next

        Return Nothing
    End Function
#End Region

#Region "Getting list of datasets to be added"
    ''' <summary>
    ''' Only called for FC-level or deeper nodes, so at least four path parts exist. Parts from
    ''' index 4 are joined with dots, for example "PhV.phsA.cVal". GetDODANameSplit then separates
    ''' them into DO and DA names for the count lookup. An FC node keeps the names returned by the
    ''' path lookup.
    ''' </summary>
    Private Function GetSelectedDACount(Node As TreeNode) As UInteger
        Dim FullPath() As String = Node.FullPath.Split(CChar (tvModel.PathSeparator))

        Dim fcda_path As cPath = m_Model_browser.Get_LogicalNode_signal_path(m_IED.IEDName, m_IED.APName, FullPath(1), FullPath(2))
        fcda_path.FC = FullPath(3)

        Dim dc As UInteger = FullPath.Length

        If dc > 4 Then
            For i As Integer = 4 To dc - 1
                fcda_path.DOName &= IIf(String.IsNullOrEmpty (fcda_path.DOName), "", ".") & FullPath(i)
            Next

            Dim DoName As String = ""
            Dim DaName As String = ""

            m_Model_browser.GetDODANameSplit (m_IED.IEDName, fcda_path, DoName, DaName)
            fcda_path.DOName = DoName
            fcda_path.DAName = DaName
        End If

        Return m_Model_browser.GetDACountInFCDA(m_IED.IEDName, fcda_path)
    End Function
#End Region

End Class
