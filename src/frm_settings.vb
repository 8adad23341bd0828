''' <summary>
''' The account and user settings dialog: the MasterKey account, the service address, how keynotes
''' are placed, how often the specification is checked for changes and whether the Revit keynote
''' table reloads by itself.
''' </summary>
Public Class frm_settings

    Dim returnRes As Boolean = False

    ''' <summary>
    ''' Shows the dialog; True when the settings were saved.
    ''' </summary>
    Public Function run() As Boolean
        Me.ShowDialog()
        Return returnRes
    End Function

    Private Sub frm_settings_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            txt_UserName.Text = My.Settings.sUserName
            txt_Password.Text = My.Settings.sPassword
            txt_ServiceAddress.Text = My.Settings.sServiceAddress
            cmb_ElementMode.SelectedItem = My.Settings.sIsElementMode
            num_RefreshFocus.Value = Math.Max(1, My.Settings.iRefreshFocus4)
            num_RefreshOutFocus.Value = Math.Max(1, My.Settings.iRefreshOutFocus4)
            chk_AutoReload.Checked = My.Settings.bAutoReloadKNTable4
        Catch ex As Exception
            shared_Error.errorReport(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Saves the settings and closes; an empty user name or password is refused and the dialog stays open.
    ''' </summary>
    Private Sub btn_Save_Click(sender As Object, e As EventArgs) Handles btn_Save.Click
        Try
            If txt_UserName.Text.Trim = "" Then
                lbl_Message.Text = "Enter the user name of your MasterKey account."
                Exit Sub
            End If
            If txt_Password.Text = "" Then
                lbl_Message.Text = "Enter the password of your MasterKey account."
                Exit Sub
            End If
            My.Settings.sUserName = txt_UserName.Text.Trim
            My.Settings.sPassword = txt_Password.Text
            My.Settings.sServiceAddress = txt_ServiceAddress.Text.Trim
            If cmb_ElementMode.SelectedItem IsNot Nothing Then
                My.Settings.sIsElementMode = cmb_ElementMode.SelectedItem.ToString
            End If
            My.Settings.iRefreshFocus4 = CInt(num_RefreshFocus.Value)
            My.Settings.iRefreshOutFocus4 = CInt(num_RefreshOutFocus.Value)
            My.Settings.bAutoReloadKNTable4 = chk_AutoReload.Checked
            My.Settings.Save()
            SharedCode.Logger("Settings saved for " & My.Settings.sUserName)
            returnRes = True
            Me.Close()
        Catch ex As Exception
            shared_Error.errorReport(ex)
        End Try
    End Sub

    Private Sub btn_Cancel_Click(sender As Object, e As EventArgs) Handles btn_Cancel.Click
        returnRes = False
        Me.Close()
    End Sub

End Class
