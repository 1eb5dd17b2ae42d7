''' <summary>
''' Fills an about dialog with the application's assembly details and with values read through
''' cRegistryData, then fades the dialog in. Load starts the form transparent and fills the labels.
''' Shown then starts ShowTimer, whose ticks raise the opacity until the form is fully visible.
''' Registry values equal to "-" are treated as absent.
''' </summary>
Public NotInheritable Class frmAbout

#Region "Form functions"
  Private Sub AboutForm_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
    ' The form starts fully transparent, so it stays invisible until ShowTimer fades it in after
    ' Shown.
    Me.Opacity = 0.0
    lblTitle.Text = My.Application.Info.Title
    lblAppVersion.Text = My.Application.Info.Version.Major.ToString() & "." & My.Application.Info.Version.Minor.ToString() & "." & My.Application.Info.Version.Build.ToString()

    Dim RData = New cRegistryData
    ' A package version of "-" hides both the value label and its title label.
    If Not String.Equals(RData.PackageVersion, "-") Then
      lblReleaseVersion.Text = RData.PackageVersion
    Else
      lblReleaseVersionTitle.Visible = False
      lblReleaseVersion.Visible = False
    End If

    If Not String.Equals(RData.RegisteredOrganisation, "-") Then
      'search for & Character in the text and replace it to && (double char) to present the text correctly (prevent underline )
      lblRegisteredOrganization.Text = RData.RegisteredOrganisation.Replace("&", "&&")
    End If
    If Not String.Equals(RData.RegisteredOwner, "-") Then lblRegisteredOwner.Text = RData.RegisteredOwner

    txtProdDetails.Text = My.Application.Info.Title & " " & My.Application.Info.Version.ToString & vbNewLine &
                          My.Application.Info.Copyright & vbNewLine &
                          vbNewLine &
                          My.Application.Info.Description

    picIcon.Image = My.Resources.SCL_App_icon.ToBitmap

    'Engineer mode
    Configure_engineer_mode()

  End Sub

  Private Sub frmAbout_Shown(sender As Object, e As EventArgs) Handles Me.Shown
    ShowTimer.Enabled = True
  End Sub

  Private Sub OKButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdOK.Click
    Me.Close()
  End Sub

#End Region

#Region "Animation timers"

  Private Sub ShowTimer_Tick(sender As Object, e As EventArgs) Handles ShowTimer.Tick
    ' Each tick adds 0.1, so full opacity takes about ten ticks; the >= test copes with
    ' floating-point rounding.
    Me.Opacity += 0.1
    If Me.Opacity >= 1.0 Then
      ShowTimer.Enabled = False
    End If
  End Sub

#End Region

#Region "Private methods"
  Private Sub Configure_engineer_mode()
    Dim CurrentProfile = New cRegistryData
    If CurrentProfile.Engineer_mode Then
      ' Adds the fourth version part, turning "1.2.3" into "1.2.3 Revision: 4".
      lblAppVersion.Text = lblAppVersion.Text & " Revision: " & My.Application.Info.Version.Revision.ToString()
    End If
  End Sub

#End Region

End Class
