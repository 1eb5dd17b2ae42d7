' Runs the application's options dialog: it gathers general settings, option pages borrowed from
' other forms and an SCL transformation policy tab, and writes them to My.Settings when the user
' confirms. On load it fills m_OptionForms with itself and, if asked, a communications options
' form, then moves that form's tab pages into tabOptions and points each HelpProvider it finds at
' the help file. The OK button calls UpdateApplicationSettings on every hosted form by late
' binding, stores this form's own controls, and saves only if the transformation list validates.
' Schema versions are read from a bank file for the chosen edition, and FormClosing reconciles the
' saved version with that bank on every close.
Imports System.Collections.ObjectModel
Imports System.Drawing.Drawing2D
Imports CommonsLib.SclMngWrapper
Imports CommonsLib.SclMngWrapper.Transformations

Public Class frmOptions

  ''' <summary>
  ''' ShowCommsOptions decides whether the communications options form joins m_OptionForms at load;
  ''' RecentFileEngine may be Nothing, and then OK only stores the recent file count in settings.
  ''' </summary>
  Public Sub New(ShowCommsOptions As Boolean, RecentFileEngine As cRecentFileListEngine)

    ' This call is required by the designer.
    InitializeComponent()

    ' IEC_Edition is stored as a string; any value other than 1 switches the caption to the plural
    ' editor wording.
    If CDbl(My.Settings.IEC_Edition) <> 1 Then
      chkLargeIcons.Text = "Use large icons in CID Editor(s)"
    End If

    ' Add any initialization after the InitializeComponent() call.
    m_ShowCommsOptions = ShowCommsOptions
    m_RecentFileEngine = RecentFileEngine

  End Sub

  ''' <summary>
  ''' Forms whose tab pages appear in this dialog; Me is always added first, and loops that skip Me
  ''' treat every other entry as a hosted page provider.
  ''' </summary>
  Private m_OptionForms As New Collection(Of Form)
  Private m_ShowCommsOptions As Boolean = True
  Private m_RecentFileEngine As cRecentFileListEngine

  Private Sub frmOptions_Load(sender As Object, e As System.EventArgs) Handles MyBase.Load
    ' Starts fully transparent so nothing shows until the Shown event starts ShowTimer.
    Me.Opacity = 0.0

    ' --------------------------------------------------------------------
    ' Create tab pages for each options page we've got and showing them
    ' --------------------------------------------------------------------
    InitializeGeneralTab()

    ' Must run after InitializeGeneralTab, because that is where m_OptionForms is filled.
    InitializeOtherTabs()

    ' False loads the current transformations rather than machine defaults and moves the policy
    ' tab behind the hosted pages.
    InitializeSclMngPolicyTab(False)

    ' The resource string is appended to the startup path with no separator added.
    Dim HelpFileName As String = Application.StartupPath & My.Resources.HelpFile
    For Each RegForm As Form In m_OptionForms

      ' HelpProvider is a component rather than a control, so it is found by reflecting over the
      ' form's fields.
      Dim HelpProvider As HelpProvider = Find_help_provider(RegForm)
      If HelpProvider IsNot Nothing Then
        HelpProvider.HelpNamespace = HelpFileName
      End If
    Next

    ' Runs after all tabs are added so the moved pages also get the background.
    Show_background_for_dialog()
    Wizard_ToolStrip.Renderer = New WizardRenderer()
  End Sub

  Private Sub InitializeOtherTabs()
    ' protocol specific
    For Each RegForm As Form In m_OptionForms

      If RegForm IsNot Me Then
        ' The hosted form must hold a TabControl with the same name as tabOptions; adding its
        ' pages here reparents them into this dialog.
        For Each TabItm As TabPage In CType(RegForm.Controls.Item(tabOptions.Name), TabControl).TabPages
          tabOptions.TabPages.Add(TabItm)
        Next

        ' Forms without a PopulateTabPages method, or whose call throws, are silently ignored.
        Try
          CallByName(RegForm, "PopulateTabPages", CallType.Method)
        Catch ex As Exception
          ' do nothing
        End Try
      End If

    Next
  End Sub

  Private Sub InitializeGeneralTab()
    IEC61850EditionCombo.Items.Add(My.Resources.IEC_EDITION_1)
    IEC61850EditionCombo.Items.Add(My.Resources.IEC_EDITION_2)
    ' Setting "1" selects index 0 and "2" selects index 1, which relies on the items being added
    ' in edition order.
    IEC61850EditionCombo.SelectedIndex = CInt(CDbl(My.Settings.IEC_Edition) - 1.0)

    ' Needs the dialog to have an owner; while that owner has any MDI child open, edition and
    ' schema version cannot be changed.
    If Me.Owner.MdiChildren.Length > 0 Then
      IEC61850EditionCombo.Enabled = False
      CBVersionList.Enabled = False
    End If

    m_OptionForms.Add(Me)

    If m_ShowCommsOptions = True Then
      m_OptionForms.Add(New CommunicationsLib.frmOptionsTab())
    End If

    chkAlwaysValidateAgainstSCL.Checked = My.Settings.Options_Always_Validate_Against_Schema
    chkAlwaysActivateConfigurationAfterDownload.Checked = My.Settings.Options_Always_Activate_After_Download

    chkWarnErrorsDownload.Checked = My.Settings.MCLEditor_Warn_on_errors_on_download
    chkAlwaysInstallTemplate.Checked = My.Settings.New_Always_install_templates
    chkLargeIcons.Checked = My.Settings.MCLEditor_Large_icons

    ' The stored count must lie within the control's Minimum and Maximum, otherwise the assignment
    ' throws.
    numRecentFileList.Value = My.Settings.NumberOfRecentFiles

    EnumerateLanguages()
  End Sub

  Private Sub frmOptions_Shown(sender As Object, e As EventArgs) Handles MyBase.Shown
    ShowTimer.Enabled = True
  End Sub
  ' --------------------------------------------------------------------
  ' Fade in the form...
  ' --------------------------------------------------------------------
#Region "Fade In Form"

  Private Sub ShowTimer_Tick(sender As Object, e As EventArgs) Handles ShowTimer.Tick
    ' Adds 0.1 per tick, so full opacity is reached after about ten ticks; the timer interval sets
    ' how long the fade takes.
    Me.Opacity += 0.1
    If Me.Opacity >= 1.0 Then
      ShowTimer.Enabled = False
    End If
  End Sub
#End Region


  ' --------------------------------------------------------------------
  ' Make sure the cancel and OK buttons work
  ' --------------------------------------------------------------------
#Region "Wizard Toolstrip button functionality"

  Private Sub Cancel_ToolStripButton_Click(sender As Object, e As System.EventArgs) Handles Cancel_ToolStripButton.Click
    Me.Close()
  End Sub

  Private Sub Select_ToolStripButton_Click(sender As Object, e As System.EventArgs) Handles Select_ToolStripButton.Click

    ' Moving focus and pumping messages lets the control being edited finish its edit before
    ' values are read below.
    lblTitle.Focus()
    Application.DoEvents()

    ' dispatch for each tab page
    For Each RegForm As Form In m_OptionForms

      If RegForm IsNot Me Then
        Try
          ' Each hosted form writes its own settings; any failure is swallowed so the rest of OK
          ' still runs.
          CallByName(RegForm, "UpdateApplicationSettings", CallType.Method)
        Catch ex As Exception
          ' do nothing
        End Try
      End If

    Next

    ' --------------------------------------------------------------------
    ' reset settings properly...
    ' --------------------------------------------------------------------
    If CBVersionList.SelectedItem Is Nothing Then
      ' With no schema selected the stored version is cleared; the message appears only when
      ' validation on load is switched on.
      If chkAlwaysValidateAgainstSCL.Checked Then
        cApplicationMessageBox.Show("There is no schema to validate SCL file. ", MessageBoxButtons.OK, MessageBoxIcon.Information)
      End If
      My.Settings.SCL_SchemaVersion = ""
    Else
      My.Settings.SCL_SchemaVersion = CBVersionList.SelectedItem.ToString
    End If

    My.Settings.Options_Always_Validate_Against_Schema = chkAlwaysValidateAgainstSCL.Checked
    My.Settings.Options_Always_Activate_After_Download = chkAlwaysActivateConfigurationAfterDownload.Checked

    My.Settings.MCLEditor_Warn_on_errors_on_download = chkWarnErrorsDownload.Checked
    My.Settings.New_Always_install_templates = chkAlwaysInstallTemplate.Checked
    My.Settings.MCLEditor_Large_icons = chkLargeIcons.Checked

    My.Settings.NumberOfRecentFiles = CInt(numRecentFileList.Value)

    ' --------------------------------------------------------------------
    ' change to the selected edition of IEC 61850...will affect which
    ' schema we are using - Edition #1 or Edition #2
    ' Only load special icon set ONCE IF SELECTED....
    ' --------------------------------------------------------------------

    frmMain.SetIECEdition(CInt(IEC61850EditionCombo.SelectedItem))

    ' The engine is optional; when present, the new count takes effect immediately instead of only
    ' through settings.
    If m_RecentFileEngine IsNot Nothing Then
      m_RecentFileEngine.NumberOfRecentFiles = CInt(numRecentFileList.Value)
    End If

    ' Entries look like "English (United Kingdom) [en-GB]": splitting on "[" gives "en-GB]" in the
    ' second part, and trimming gives "en-GB". The change applies only after a restart.
    If Not String.Equals(m_InitialisedCulture, cmbLanguage.SelectedItem.ToString) Then
      Dim Components() As String = cmbLanguage.SelectedItem.ToString.Split(New Char() {"["c})
      My.Settings.UserLanguage = Components(1).Trim("]"c).Trim("["c)
      My.Settings.LanguageSelected = True

      cApplicationMessageBox.Show(My.Resources.LANG_CHANGE_SO_RESTART, MessageBoxButtons.OK, MessageBoxIcon.Information)
    End If

    ' --------------------------------------------------------------------
    ' dismiss the frame
    ' --------------------------------------------------------------------


    If ValidateTransformations(False) Then
      ' Only a valid list is persisted together with the current file version, and only then are
      ' settings saved and the dialog closed; when invalid, the policy tab is shown and the values
      ' assigned above stay unsaved in memory.
      SclMngTransformationsConfig.SetUserTransformations(SclMngTrans.ToString())
      SclMngTransformationsConfig.SetUserTransformationsVersion(CommonsLib.Common.VersionHelper.GetCurrentFileVersion())
      My.Settings.Save()

      Me.Close()
    End If
  End Sub
#End Region

  ' --------------------------------------------------------------------
  ' Reset help file and represent it...!
  ' ------------------------------------------------------------------
#Region "Help File Handling"
  Private Sub tabOptions_HelpRequested(sender As Object, hlpevent As HelpEventArgs) Handles tabOptions.HelpRequested
    ' F1 is consumed when tabOptions has no help keyword, so no help opens without a topic.
    If String.IsNullOrEmpty(MyHelpProvider.GetHelpKeyword(CType(sender, Control))) = True Then
      hlpevent.Handled = True
    End If
  End Sub

  Private Sub tabOptions_SelectedIndexChanged(sender As Object, e As EventArgs) Handles tabOptions.SelectedIndexChanged
    ' For a tab captioned "General" the title becomes "        General Options".
    Me.lblTitle.Text = "        " & tabOptions.SelectedTab.Text & " Options"

    Dim strHelpKey As String = String.Empty
    ' Pages moved from hosted forms keep their keywords in that form's own HelpProvider, so every
    ' provider is asked and the first non-empty keyword wins; that keyword is then attached to
    ' tabOptions for HelpRequested.
    For Each RegForm As Form In m_OptionForms
      Dim helpProvider As HelpProvider = Find_help_provider(RegForm)
      If helpProvider IsNot Nothing Then
        strHelpKey = helpProvider.GetHelpKeyword(tabOptions.SelectedTab)
      End If

      If Not String.IsNullOrEmpty(strHelpKey) Then
        Exit For
      End If
    Next

    MyHelpProvider.SetHelpKeyword(tabOptions, strHelpKey)
  End Sub
#End Region

  ' --------------------------------------------------------------------
  ' Mangage agisnt the schema information...
  ' ------------------------------------------------------------------
#Region "Schema Management"

  ' read the correct schema and populate the combobox
  Private Sub ManageSchemas_Button_Click(sender As System.Object, e As System.EventArgs) Handles ManageSchemas_Button.Click
    ' Kept so the same version can be reselected after the list is rebuilt below.
    Dim CurrentSelection As String = CStr(CBVersionList.SelectedItem)
    Dim FoundSchema As Boolean = False

    Dim SchemaFrm As New frmManageSchema
    With SchemaFrm
      ' Passes whether version choice is allowed, which is false while documents are open.
      .m_VersionDropdown = Me.CBVersionList.Enabled
      'change to selected edition of IEC 61850
      .SetSelectedIECEdition(CInt(IEC61850EditionCombo.SelectedItem))
      .ShowDialog()
      .Dispose()
    End With


    ' The bank is reopened because the manage dialog may have added or removed schemas.
    Dim Sclschema As SCLLib.cSchema = GetSchema()

    ' A new DataSource replaces the items and loses the selection; the saved one is restored if
    ' still present, otherwise the latest version is chosen.
    CBVersionList.DataSource = Sclschema.SchemaVersions
    For Each xxx As String In Sclschema.SchemaVersions
      If xxx = CurrentSelection Then
        CBVersionList.SelectedItem = CurrentSelection
        FoundSchema = True
      End If
    Next

    If Not FoundSchema Then
      CBVersionList.SelectedItem = Sclschema.LatestSchemaVersion
    End If
  End Sub
#End Region

  Private Sub ResetDialogsButton_Click(sender As System.Object, e As System.EventArgs) Handles ResetDialogsButton.Click
    ' Can be used only once per opening of the dialog.
    ResetDialogsButton.Enabled = False
    'change to selected edition of IEC 61850
    My.Settings.IEC_Edition = CStr(CInt(IEC61850EditionCombo.SelectedItem))
    With My.Settings
      ' controls how the Select Update/Clone dialog works
      .Always_delete_dataset_FCDA = False
      .Always_Open_For_Restricted_Editing_MsgBox = False

      .Inhibit_Comms_Parameters_Warning_MsgBox = False
      .Inhibit_Config_Management_Px40_MsgBox = False
      .Inihibit_Download_Complete_MsgBox = False

      .MCLEditor_Ask_ExtRef_assign = True
      .MCLEditor_Ask_for_dataset_confrev_change = True

    End With
  End Sub

  ' show a window background on the form and the tabs
  Private Sub Show_background_for_dialog()
    ' One bitmap, sized to the form at load, is shared by the form and every tab page.
    Dim Img As Bitmap = Generate_background()

    For Each TabX As TabPage In tabOptions.TabPages
      TabX.BackgroundImage = Img
      TabX.BackgroundImageLayout = ImageLayout.Center
    Next
    Me.BackgroundImage = Img
  End Sub

  ' build a background image which is Winzard-like gradient colours
  Private Function Generate_background() As Bitmap
    ' Vertical gradient from white at the top to the rafting container colour at the bottom,
    ' covering the whole form area.
    Dim tmpImg As New Bitmap(Me.Size.Width, Me.Size.Height, Imaging.PixelFormat.Format32bppArgb)
    Dim rect As New RectangleF(0, 0, Me.Size.Width, Me.Size.Height)
    Dim iGraph As Graphics = Drawing.Graphics.FromImage(tmpImg)

    Dim BackgroundBrush As New LinearGradientBrush(rect, Color.White, ProfessionalColors.RaftingContainerGradientEnd, LinearGradientMode.Vertical)

    iGraph.FillRectangle(BackgroundBrush, rect)
    ' The Graphics and brush are released here; the bitmap itself is returned to become the
    ' background image.
    iGraph.Dispose()
    BackgroundBrush.Dispose()

    Return tmpImg
  End Function

  ' retrieve list of locally installed languages
  Private Sub EnumerateLanguages()
    ' English is always listed first, whether or not any satellite assemblies exist.
    Dim EnglishInfo As New Globalization.CultureInfo("en-GB")
    cmbLanguage.Items.Add(EnglishInfo.DisplayName & " [" & EnglishInfo.IetfLanguageTag & "]")

    ' Another culture is listed only when a folder named by its IETF tag sits beside the
    ' executable and its satellite assembly loads; a failed load throws and the catch skips that
    ' culture.
    For Each Culture As Globalization.CultureInfo In Globalization.CultureInfo.GetCultures(Globalization.CultureTypes.NeutralCultures Or Globalization.CultureTypes.SpecificCultures)


      Try
        If Culture.IetfLanguageTag.Equals(EnglishInfo.IetfLanguageTag) = False Then
          If IO.Directory.Exists(Application.StartupPath & IO.Path.DirectorySeparatorChar & Culture.IetfLanguageTag) = True Then
            ' this may throw an exception if the resource set is not recognized
            Dim Ass As Reflection.Assembly = Reflection.Assembly.GetAssembly(Me.GetType)
            Ass.GetSatelliteAssembly(Culture)
            cmbLanguage.Items.Add(Culture.DisplayName & " [" & Culture.IetfLanguageTag & "]")
          End If
        End If
      Catch ex As Exception
      End Try

    Next

    ' Preselects the entry whose bracketed tag equals UserLanguage; with no match nothing is
    ' selected and the baseline becomes an empty string.
    For Each entry As String In cmbLanguage.Items
      Dim Parts As String() = entry.Split(New Char() {"["c})
      If Parts.Length > 1 Then
        If Parts(1).Trim("]"c).Trim("["c) = My.Settings.UserLanguage Then
          cmbLanguage.SelectedItem = entry
          Exit For
        End If
      End If
    Next
    ' Baseline that OK compares against to decide whether the language changed.
    m_InitialisedCulture = CStr(cmbLanguage.SelectedItem)
  End Sub

  ' Interrogate the form to find the help provider component
  Private Function Find_help_provider(ByRef InForm As Form) As HelpProvider

    ' ==============================================================
    ' find the help provider component so we can update it
    ' ==============================================================
    Dim Fields As System.Reflection.FieldInfo() = InForm.GetType().GetFields(CType(System.Reflection.BindingFlags.DeclaredOnly Or System.Reflection.BindingFlags.Instance Or System.Reflection.BindingFlags.NonPublic, System.Reflection.BindingFlags))
    ' Searches only fields declared on the form's own type, instance and non-public, matching by
    ' the type's simple name; the first match is returned, or Nothing if none.
    For Each Fld As System.Reflection.FieldInfo In Fields
      If Fld.FieldType.Name.Equals(GetType(HelpProvider).Name) Then
        Return CType(Fld.GetValue(InForm), HelpProvider)
      End If
    Next
    Return Nothing
  End Function

  Private Sub IEC61850EditionCombo_SelectedValueChanged(sender As Object, e As EventArgs) Handles IEC61850EditionCombo.SelectedValueChanged
    ' Only edition 1 allows the warn-on-download option; the schema list is then rebuilt for the
    ' new edition's bank.
    If CInt(IEC61850EditionCombo.SelectedItem) = CDbl(My.Resources.IEC_EDITION_1) Then
      chkWarnErrorsDownload.Enabled = True
    Else
      chkWarnErrorsDownload.Enabled = False
    End If

    Dim Sclschema As SCLLib.cSchema = GetSchema()

    CBVersionList.DataSource = Sclschema.SchemaVersions
    ' A change made by the user picks the latest schema; the change made while loading restores
    ' the saved version if that bank still holds it.
    If IEC61850EditionCombo.ContainsFocus() = True Then
      CBVersionList.SelectedItem = Sclschema.LatestSchemaVersion
    Else
      If Sclschema.SchemaExists(My.Settings.SCL_SchemaVersion.ToString) = True Then
        CBVersionList.SelectedItem = My.Settings.SCL_SchemaVersion.ToString
      Else
        CBVersionList.SelectedItem = Sclschema.LatestSchemaVersion
      End If
    End If

  End Sub

  ''' <summary>
  ''' Set once when the form is created.
  ''' </summary>
  Private m_ApplicationPath As String = Application.StartupPath

  Private Function GetSchema() As SCLLib.cSchema
    Dim StrPathSchema As String = IO.Path.Combine(m_ApplicationPath, "Schemas")
    Dim Str1 As String = Nothing

    ' Edition 1 reads Schemas\SCL_Bank.bin and edition 2 reads Schemas\SCL_Bank_Ed2.bin under the
    ' startup folder.
    If CInt(IEC61850EditionCombo.SelectedItem) = 1 Then
      Str1 = IO.Path.Combine(StrPathSchema, "SCL_Bank.bin")
    ElseIf CInt(IEC61850EditionCombo.SelectedItem) = 2 Then
      Str1 = IO.Path.Combine(StrPathSchema, "SCL_Bank_Ed2.bin")
    End If

    Dim SclSchema As New SCLLib.cSchema(Str1)
    SclSchema.OpenBank()
    Return SclSchema
  End Function

  Private Sub frmOptions_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing
    Dim bVersionExists As Boolean = False

    Dim stSclVersion As String = My.Settings.SCL_SchemaVersion
    Dim SoftwarePath As String = IO.Path.Combine(m_ApplicationPath, "Schemas")
    Dim FileStr As String = Nothing
    ' Uses the edition stored in settings, not the combo, so the check matches what was kept after
    ' OK or Cancel.
    If CDbl(My.Settings.IEC_Edition) = 1 Then
      FileStr = IO.Path.Combine(SoftwarePath, "SCL_Bank.bin")
    ElseIf CDbl(My.Settings.IEC_Edition) = 2 Then
      FileStr = IO.Path.Combine(SoftwarePath, "SCL_Bank_Ed2.bin")
    End If

    Dim SclSchema As New SCLLib.cSchema(FileStr)
    SclSchema.OpenBank()

    For Each VersionX As String In SclSchema.SchemaVersions
      If VersionX = stSclVersion Then
        bVersionExists = True
      End If
    Next
    ' A saved version missing from the bank is replaced by the combo's selection, or cleared when
    ' the bank has no versions, and the user is told; an empty saved version is filled from the
    ' combo when the bank has one.
    If bVersionExists = False AndAlso stSclVersion IsNot String.Empty Then
      Dim MESSAGE As String = String.Empty
      If SclSchema.LatestSchemaVersion IsNot String.Empty Then
        MESSAGE = "The Schema version " & stSclVersion & " is deleted from Manage Schema. " & vbCrLf & SclSchema.LatestSchemaVersion & " will be selected version."
        My.Settings.SCL_SchemaVersion = CBVersionList.SelectedItem.ToString
      Else
        MESSAGE = "There is no schema to validate SCL file. "
        My.Settings.SCL_SchemaVersion = String.Empty
      End If
      cApplicationMessageBox.Show(MESSAGE, MessageBoxButtons.OK, MessageBoxIcon.Information)
    ElseIf stSclVersion Is String.Empty Then
      If SclSchema.LatestSchemaVersion IsNot String.Empty Then
        My.Settings.SCL_SchemaVersion = CBVersionList.SelectedItem.ToString
      Else
        My.Settings.SCL_SchemaVersion = String.Empty
      End If

    End If
    ' Applies the stored edition to the main form on every close, so a Cancel reverts any edition
    ' shown in the dialog.
    frmMain.SetIECEdition(CInt(My.Settings.IEC_Edition))
  End Sub

  Private Sub ResetToDefaultButton_Click(sender As Object, e As EventArgs) Handles ResetToDefaultButton.Click
    ' True loads the machine-level transformations, falling back to the default list, and leaves
    ' the tab where it is.
    InitializeSclMngPolicyTab(True)
  End Sub

  Private Sub validateButton_Click(sender As Object, e As EventArgs) Handles validateButton.Click
    ValidateTransformations(True)
  End Sub

  ''' <summary>
  ''' successMessage only controls the confirmation box; on failure the policy tab is brought
  ''' forward, an error is shown and False is returned.
  ''' </summary>
  Private Function ValidateTransformations(ByVal successMessage As Boolean) As Boolean
    If SclMngTrans.Validate() Then
      If (successMessage) Then
        MessageBox.Show(String.Format("{0}.", My.Resources.TransformationConfigIsValid), My.Resources.SclPluginsValidation, MessageBoxButtons.OK, MessageBoxIcon.Information)
      End If

      Return True
    End If

    tabOptions.SelectedTab = tabPageSclMngPolicy
    MessageBox.Show(String.Format("{0}.", My.Resources.TransformationConfigIsInvalid), My.Resources.SclPluginsValidation, MessageBoxButtons.OK, MessageBoxIcon.Error)
    Return False
  End Function

  Private Sub StationBusComboBox_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles StationBusComboBox.SelectedIndexChanged
    ' The item's nullable integer is unwrapped and cast to the station bus enum; every edit
    ' handler below then re-renders the whole list into TransListTextBox.
    ApTrans.SbusAp = CType(DirectCast(StationBusComboBox.SelectedItem, ComboBoxTransformationItem).Value.Value, SclMngPx34xApTransformation.SbusApEnum)
    TransListTextBox.Text = SclMngTrans.ToFriendlyString()
  End Sub

  Private Sub ProcessBusComboBox_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ProcessBusComboBox.SelectedIndexChanged
    ' Kept nullable so a process bus option can be written back without unwrapping.
    ApTrans.PbusAp = CType(DirectCast(ProcessBusComboBox.SelectedItem, ComboBoxTransformationItem).Value, SclMngPx34xApTransformation.PbusApEnum?)
    TransListTextBox.Text = SclMngTrans.ToFriendlyString()
  End Sub

  Private Sub AdvancedPostfixTextBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles AdvancedPostfixTextBox.TextChanged
    ' Each keystroke re-parses the friendly names into the custom postfix transformations.
    SclMngTrans.SetCustomPostfixTransformationFromFriendlyNames(AdvancedPostfixTextBox.Text)
    TransListTextBox.Text = SclMngTrans.ToFriendlyString()
  End Sub

  Private Sub AdvancedPrefixTextBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles AdvancedPrefixTextBox.TextChanged
    SclMngTrans.SetCustomPrefixTransformationFromFriendlyNames(AdvancedPrefixTextBox.Text)
    TransListTextBox.Text = SclMngTrans.ToFriendlyString()
  End Sub

  Private Sub OtherParametersTextBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles OtherParametersTextBox.TextChanged
    ApTrans.OtherParameters = OtherParametersTextBox.Text
    TransListTextBox.Text = SclMngTrans.ToFriendlyString()
  End Sub

  Private Sub OtherParametersTextBox_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs) Handles OtherParametersTextBox.KeyPress
    ' Typed colons and commas are dropped before they reach the text.
    If (e.KeyChar = ":"c OrElse e.KeyChar = ","c) Then
      e.Handled = True
    End If
  End Sub

  Private Sub AdvancedPostfixTextBox_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles AdvancedPostfixTextBox.KeyDown
    If (e.KeyCode = Keys.Enter) Then
      ' Suppressing the key press keeps Enter from adding anything to the text.
      e.SuppressKeyPress = True
    End If
  End Sub

  Private Sub AdvancedPrefixTextBox_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles AdvancedPrefixTextBox.KeyDown
    If (e.KeyCode = Keys.Enter) Then
      e.SuppressKeyPress = True
    End If
  End Sub

  Private Sub pbTransformOptions_Click(ByVal sender As Object, ByVal e As EventArgs) Handles pbTransformOptions.Click
    ' Opens the transformation help popup with no animation, fading and a shadow, anchored at the
    ' clicked control's bottom right, then sized to fit its content.
    Dim mgr = New Popup_SclMng_Transformations()
    Dim popup As New gPopup.gPopup(mgr, DirectCast(sender, Control)) With {.AnimationSpeed = 0, .UseFading = True, .ShowShadow = True,
    .HorizontalPlacement = gPopup.gPopup.enumPlacement.BottomRight
    }
    popup.Show()
    popup.ForceResize(mgr.Size)
  End Sub

  ''' <summary>
  ''' The list being edited; ApTrans is the access point transformation taken from it, and handlers
  ''' edit ApTrans and then re-render this list.
  ''' </summary>
  Private SclMngTrans As SclMngTransformations
  Private ApTrans As SclMngPx34xApTransformation
  ''' <summary>
  ''' Each Value must equal its SbusApEnum value, because selection at load matches on Value with
  ''' Single.
  ''' </summary>
  Private SbusOptions As New List(Of ComboBoxTransformationItem) From {
      (New ComboBoxTransformationItem() With {
          .Text = "Single physical port",
          .Value = SclMngPx34xApTransformation.SbusApEnum.NoRed
      }),
      (New ComboBoxTransformationItem() With {
          .Text = "Redundant physical ports",
          .Value = SclMngPx34xApTransformation.SbusApEnum.Red
      })
  }
  ''' <summary>
  ''' Each Value must equal the matching PbusApEnum value. A PbusAp with no value is matched to the
  ''' "Not used" option (PbusApEnum.None).
  ''' </summary>
  Private PbusOptions As New List(Of ComboBoxTransformationItem) From {
      (New ComboBoxTransformationItem() With {
          .Text = "Single physical port",
          .Value = SclMngPx34xApTransformation.PbusApEnum.NoRed
      }),
      (New ComboBoxTransformationItem() With {
          .Text = "Redundant physical ports",
          .Value = SclMngPx34xApTransformation.PbusApEnum.Red
      }),
      (New ComboBoxTransformationItem() With {
          .Text = "Not used",
          .Value = SclMngPx34xApTransformation.PbusApEnum.None
      })
  }

  Private Sub InitializeSclMngPolicyTab(ByVal toDefault As Boolean)
    If (Not toDefault) Then
      ' Removing and re-adding moves the policy tab behind the pages added from hosted forms; only
      ' the initial load does this.
      tabOptions.Controls.Remove(tabPageSclMngPolicy)
      tabOptions.Controls.Add(tabPageSclMngPolicy)
    End If

    Dim transListString = String.Empty

    If (toDefault) Then
      transListString = SclMngTransformationsConfig.GetMachineTransformations()

      If (String.IsNullOrEmpty(transListString)) Then
        transListString = My.Settings.DefaultTransformationsList
      End If
    Else
      transListString = SclMngTransformationsConfig.GetTransformations()

      If (String.IsNullOrEmpty(transListString)) Then
        transListString = My.Settings.DefaultTransformationsList
      End If
    End If

    SclMngTrans = New SclMngTransformations(transListString)
    ' Single requires exactly one access point transformation in the list; none or several throw.
    ApTrans = CType(SclMngTrans.Transformations.Where(Function(trans) TypeOf trans Is SclMngPx34xApTransformation).[Select](Function(trans) trans).Single(), SclMngPx34xApTransformation)

    ' Items are cleared first so that resetting to defaults does not duplicate the options.
    StationBusComboBox.Items.Clear()
    StationBusComboBox.DisplayMember = "Text"
    StationBusComboBox.ValueMember = "Value"
    StationBusComboBox.Items.AddRange(SbusOptions.ToArray())
    ProcessBusComboBox.Items.Clear()
    ProcessBusComboBox.DisplayMember = "Text"
    ProcessBusComboBox.ValueMember = "Value"
    ProcessBusComboBox.Items.AddRange(PbusOptions.ToArray())

    ' Setting SelectedItem raises SelectedIndexChanged, which writes the same value back into
    ' ApTrans and refreshes the preview.
    StationBusComboBox.SelectedItem = SbusOptions.Where(Function(x) CBool(x.Value = ApTrans.SbusAp)).[Select](Function(x) x).Single()

    If (ApTrans.PbusAp.HasValue) Then
      ProcessBusComboBox.SelectedItem = PbusOptions.Where(Function(x) CBool(x.Value = ApTrans.PbusAp.Value)).[Select](Function(x) x).Single()
    Else
      ' A process bus with no value is shown as the "Not used" option.
      ProcessBusComboBox.SelectedItem = PbusOptions.Where(Function(x) CBool(x.Value = SclMngPx34xApTransformation.PbusApEnum.None)).[Select](Function(x) x).Single()
    End If

    ' Setting these texts raises their TextChanged handlers, which re-parse them into SclMngTrans
    ' before the final preview refresh.
    OtherParametersTextBox.Text = ApTrans.OtherParameters
    AdvancedPostfixTextBox.Text = SclMngTrans.GetFriendlyCustomPostfixTransformations()
    AdvancedPrefixTextBox.Text = SclMngTrans.GetFriendlyCustomPrefixTransformations()
    TransListTextBox.Text = SclMngTrans.ToFriendlyString()
  End Sub

  ''' <summary>
  ''' Paints the wizard tool strip with a vertical gradient and draws a border around each button.
  ''' </summary>
  Friend Class WizardRenderer
    Inherits ToolStripProfessionalRenderer

    Public Sub New()
      MyBase.New()
    End Sub

    Protected Overrides Sub Initialize(ts As ToolStrip)
      MyBase.Initialize(ts)
    End Sub

    Protected Overrides Sub OnRenderToolStripBackground(e As ToolStripRenderEventArgs)
      MyBase.OnRenderToolStripBackground(e)

      ' paint gradient
      Using GradientBrush As New LinearGradientBrush(e.ToolStrip.ClientRectangle, ProfessionalColors.ToolStripGradientBegin, ProfessionalColors.ToolStripGradientEnd, 90.0F, True)
        e.Graphics.FillRectangle(GradientBrush, e.AffectedBounds)
      End Using

    End Sub

    Protected Overrides Sub OnRenderButtonBackground(e As ToolStripItemRenderEventArgs)
      MyBase.OnRenderButtonBackground(e)

      Dim g As Graphics = e.Graphics

      Dim ab As ToolStripButton = CType(e.Item, ToolStripButton)

      Dim borderWidth As Integer = 1
      ' Subtracting one keeps the 1-pixel outline inside the item: a 75 by 25 button gets a 74 by
      ' 24 rectangle from 0,0, which covers pixels 0 to 74.
      Dim borderRect As New Rectangle(0, 0, (e.Item.Width - 1) * borderWidth, (e.Item.Height - 1) * borderWidth)
      Dim p As New Pen(ProfessionalColors.ToolStripBorder)

      If p IsNot Nothing Then
        g.DrawRectangle(p, borderRect)
      End If
      p.Dispose()
    End Sub
  End Class
  ''' <summary>
  ''' Language entry selected at load, or empty if no entry matched UserLanguage.
  ''' </summary>
  Private m_InitialisedCulture As String = String.Empty

  ''' <summary>
  ''' Combo item bound through DisplayMember Text and ValueMember Value; Value holds the matching
  ''' enum as a nullable integer.
  ''' </summary>
  Public Class ComboBoxTransformationItem
    Public Property Text As String
    Public Property Value As Integer?
  End Class
End Class
