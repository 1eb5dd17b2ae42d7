Option Explicit On
Option Strict On
Option Infer Off

Imports System.Runtime.InteropServices
Imports Microsoft.VisualBasic.FileIO.FileSystem
Imports System.Reflection
Imports System.Collections.ObjectModel

Public NotInheritable Class frmAbout
    ' Private to the class declarations:
    Private m_AppDetails As New ArrayList

    ''' <summary>
    ''' Fields default to empty strings so a managed executable that never sets a value still yields
    ''' text.
    ''' </summary>
    Private Class AppDetails
        Public Title As String = String.Empty
        Public Version As String = String.Empty
        Public BuildNumber As String = String.Empty
        Public Description As String = String.Empty
        Public Company As String = String.Empty
        Public Copyright As String = String.Empty
        Public Icon As Icon = Nothing
    End Class

    ''' <summary>
    ''' Matches the shell's file-info layout, with the display and type names stored inline as fixed
    ''' 260 and 80 character buffers so the marshalled size is correct.
    ''' </summary>
    Private Structure SHFILEINFO
        Public hIcon As IntPtr ' : icon 
        Public iIcon As Integer ' : icoIndex 
        Public dwAttributes As Integer ' : SFGAO_ flags 
        <VBFixedString(260), MarshalAs(UnmanagedType.ByValTStr, SizeConst:=260)> Public szDisplayName As String
        <VBFixedString(80), MarshalAs(UnmanagedType.ByValTStr, SizeConst:=80)> Public szTypeName As String
    End Structure

    Private Const SHGFI_ICON As Integer = &H100
    Private Const SHGFI_SMALLICON As Integer = &H1
    Private Const SHGFI_LARGEICON As Integer = &H0

    Private Declare Function SHGetFileInfo Lib "shell32" Alias "SHGetFileInfoA" _
    (ByVal pszPath As String, ByVal dwFileAttributes As Integer, _
      ByRef psfi As SHFILEINFO, ByVal ByValcbFileInfo As Integer, _
      ByVal uFlags As Integer) As Integer

    Private Declare Function DestroyIcon Lib "user32" (ByVal hIcon As IntPtr) As Integer
    ''' <summary>
    ''' Extract the icon for the associated file path
    ''' </summary>
    ''' <param name="File">Disk based file</param>
    ''' <returns>Icon for the file</returns>
    Private Function Extract_icon(ByVal File As String) As Icon
        Dim sfi As SHFILEINFO
        sfi = New SHFILEINFO()
        Dim uFlags As Integer
        ' The shell call needs the marshalled structure size to know how much it may write.
        Dim cbFileInfo As Integer = Marshal.SizeOf(sfi)
        ' SHGFI_LARGEICON is zero, so passing only SHGFI_ICON asks for the large icon.
        uFlags = SHGFI_ICON
        SHGetFileInfo(File, 0, sfi, cbFileInfo, uFlags)

        Dim ico As Icon
        ' The clone owns its own copy, so the native handle can be destroyed straight after
        ' without invalidating the returned icon.
        Using tmp As Icon = Icon.FromHandle(sfi.hIcon)
            ico = CType(tmp.Clone(), Icon)
        End Using
        DestroyIcon(sfi.hIcon)
        Return ico
    End Function

    Private Sub AboutForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Starts fully transparent; ShowTimer_Tick fades the form in after it is shown.
        Me.Opacity = 0
        ' Set the title of the form.
        lblTitle.Text = My.AppInfo.AppTitle
        ' Initialize all of the text displayed on the About Box.
        lblAppVersion.Text = My.AppInfo.AppVersion
        Compile_Application_data()
        ' Load the release related information
        Dim ReleaseVersion As New cRegistryData
        ' The value "?" is treated as not available, so the release row is hidden rather than
        ' shown empty.
        If Not ReleaseVersion.PackageVersion = "?" Then
            lblReleaseVersion.Text = ReleaseVersion.PackageVersion
        Else
            lblReleaseVersionTitle.Visible = False
            lblReleaseVersion.Visible = False
        End If

        ' Load the registered organisation
        If Not ReleaseVersion.RegisteredOrganisation = "?" Then
            ' Doubling each ampersand stops the label from reading it as a keyboard mnemonic
            ' marker.
            lblRegisteredOrganization.Text = ReleaseVersion.RegisteredOrganisation.Replace("&", "&&")
        End If
        ' Load the registered owner information
        If Not ReleaseVersion.RegisteredOwner = "?" Then
            lblRegisteredOwner.Text = ReleaseVersion.RegisteredOwner.Replace("&", "&&")
        End If
        Configure_engineer_mode()
    End Sub

    Private Sub frmAbout_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        ' Selecting the first item raises SelectedIndexChanged, which fills the details and icon
        ' before the fade starts.
        If lstInstalledProds.Items.Count > 0 Then
            lstInstalledProds.SelectedIndex = 0
        End If
        ShowTimer.Enabled = True
    End Sub

    Private Sub OKButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Me.Close()
    End Sub

    Private Sub ShowTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ShowTimer.Tick
        ' Each tick adds 0.1, so about ten ticks take the form from invisible to opaque.
        Me.Opacity = Me.Opacity + 0.1
        If Me.Opacity >= 1 Then
            Me.ShowTimer.Enabled = False
        End If
    End Sub

    Private Sub lstInstalledProds_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lstInstalledProds.SelectedIndexChanged

        If lstInstalledProds.SelectedIndex >= 0 Then
            For Each AppData As AppDetails In m_AppDetails
                ' If two entries share a title, the first one added wins.
                If AppData.Title.Equals(lstInstalledProds.SelectedItem.ToString) Then
                    txtProdDetails.Text = AppData.Title & AppData.Version & vbNewLine & AppData.Copyright & vbNewLine & vbNewLine & AppData.Description
                    If AppData.Icon IsNot Nothing Then
                        picIcon.Image = AppData.Icon.ToBitmap()
                    Else
                        picIcon.Image = My.Resources.question
                    End If


                    Exit Sub
                End If
            Next
        End If
        ' Reached when nothing is selected or no stored title matches, so stale details are
        ' cleared.
        picIcon.Image = Nothing
        txtProdDetails.Text = String.Empty
    End Sub

    ''' <summary>
    ''' Configure for engineer mode
    ''' </summary>
    Private Sub Configure_engineer_mode()
        Dim RegData As New cRegistryData
        If RegData.Engineer_mode Then
            ' Appends the fourth part of the running assembly's version only when the registry
            ' reports engineer mode.
            lblAppVersion.Text = lblAppVersion.Text & " Revision: " & My.Application.Info.Version.Revision.ToString
        End If
    End Sub

    ''' <summary>
    ''' Get All the necessary resources for the application
    ''' </summary>
    Private Sub Compile_Application_data()
        ' Only the top level of the startup folder is searched, and only for .exe files.
        Dim FileLocations As ReadOnlyCollection(Of String) = My.Computer.FileSystem.GetFiles(Application.StartupPath,
                                                                                             FileIO.SearchOption.SearchTopLevelOnly, New String() {"*.exe"})
        For Each FileLoc As String In FileLocations
            ' Load the running application
            FileLoc = FileLoc.ToLowerInvariant
            Dim AppData As New AppDetails
            ' Visual Studio hosting processes are left out of the list.
            If Not FileLoc.Contains(".vshost.") Then

                Try
                    Dim asmbly As Assembly = Assembly.LoadFrom(FileLoc)
                    ' Get the title
                    AppData.Title = TryCast(asmbly.GetCustomAttributes(GetType(AssemblyTitleAttribute), False)(0), AssemblyTitleAttribute).Title
                    ' Get the company
                    AppData.Company = TryCast(asmbly.GetCustomAttributes(GetType(AssemblyCompanyAttribute), False)(0), AssemblyCompanyAttribute).Company
                    ' Get the copyright string
                    AppData.Copyright = TryCast(asmbly.GetCustomAttributes(GetType(AssemblyCopyrightAttribute), False)(0), AssemblyCopyrightAttribute).Copyright
                    ' Get the description
                    AppData.Description = TryCast(asmbly.GetCustomAttributes(GetType(AssemblyDescriptionAttribute), False)(0), AssemblyDescriptionAttribute).Description
                    ' Get the build version
                    AppData.BuildNumber = TryCast(asmbly.GetCustomAttributes(GetType(AssemblyFileVersionAttribute), False)(0), AssemblyFileVersionAttribute).Version
                    Dim VersionSplit() As String = asmbly.FullName.Split(","c)
                    If VersionSplit.Length > 0 Then
                        AppData.Version = VersionSplit(1).Replace("=", ": ")
                    End If

                    ' If we want remove the last digit the following should be conditional on using the same app code
                    If AppData.Version.Split("."c).Length > 3 Then
                        AppData.Version = AppData.Version.Remove(AppData.Version.LastIndexOf("."))
                    End If
                    AppData.Version = String.Format("{0} ({1})", AppData.Version, AppData.BuildNumber)
                    AppData.Icon = Extract_icon(FileLoc)

                Catch ex As Exception
                    ' A file that cannot be loaded as a managed assembly is described from its
                    ' Win32 version resource instead.
                    If TypeOf (ex) Is BadImageFormatException Then
                        ' This is most likely an unmanaged application
                        Dim Fvi As FileVersionInfo = FileVersionInfo.GetVersionInfo(FileLoc)
                        AppData.Title = Fvi.ProductName
                        AppData.Company = String.Empty
                        AppData.Copyright = Fvi.LegalCopyright
                        AppData.Description = Fvi.FileDescription
                        AppData.Version = Fvi.ProductVersion
                        AppData.Icon = Extract_icon(FileLoc)
                    Else
                        ' catch all
                        AppData = Nothing
                    End If

                Finally
                    ' Items are added to the list box and to m_AppDetails together, so the two
                    ' stay aligned.
                    If Not AppData Is Nothing Then
                        lstInstalledProds.Items.Add(AppData.Title)
                        m_AppDetails.Add(AppData)
                    End If
                End Try
            End If
        Next
    End Sub

End Class
