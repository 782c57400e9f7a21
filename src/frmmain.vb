''' <summary>
''' Drives the setup dialog. On load it calls ThemeManager.SetupForm and fills cboDevices, and the
''' resulting first-index selection fires the change handler, which enables cboProfiles and refills
''' it for that device. Apply hands the selected profile string back to the same device's
''' SetProfile. Each handler catches exceptions and shows their message in a critical box, so a
''' missing selection is raised as an exception to reach it; success appears in an information box.
''' </summary>
Public Class frmmain
  Private Sub frmmain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
    Try
      ThemeManager.SetupForm(Me)
      CaptureDevice.Fill(cboDevices)
    Catch ex As Exception
      ShowError(ex.Message)
    End Try
  End Sub
  Private Sub cboDevices_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboDevices.SelectedIndexChanged
    Try
      Dim dev As CaptureDevice = cboDevices.SelectedItem
      If dev IsNot Nothing Then
        cboProfiles.Enabled = True
        dev.FillProfiles(cboProfiles)
      Else
        cboProfiles.Enabled = False
      End If
    Catch ex As Exception
      ShowError(ex.Message)
    End Try
  End Sub
  Private Sub ShowError(ByVal message As String)
    MsgBox(message, MsgBoxStyle.Critical, "calneRel Capture Setup")
  End Sub
  Private Sub ShowMessage(ByVal message As String)
    MsgBox(message, MsgBoxStyle.Information, "calneRel Capture Setup")
  End Sub
  Private Sub cmdApply_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdApply.Click
    Try
      Dim dev As CaptureDevice = cboDevices.SelectedItem
      If dev Is Nothing Then
        Throw New Exception("Please select a device first.")
      End If
      Dim szProfile As String = cboProfiles.SelectedItem
      If szProfile Is Nothing Then
        Throw New Exception("Please select a profile first.")
      End If
      dev.SetProfile(szProfile)
      ShowMessage("Profile applied successfully")
    Catch ex As Exception
      ShowError(ex.Message)
    End Try
  End Sub
End Class
