Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI
Imports MasterKeyver2_2022
Imports MasterKeyver2_2022.My
Imports Xunit

''' <summary>
''' The ribbon's commands and the manifest's ExtCmd_Hide, run as Revit runs them.
''' </summary>
Public Class CommandTests

    ''' <summary>
    ''' Revit's side of OnStartup's RegisterDockablePane (frm_NewUIWPF itself is WPF).
    ''' </summary>
    Private Class PaneProvider
        Implements IDockablePaneProvider
        Public Sub SetupDockablePane(data As DockablePaneProviderData) Implements IDockablePaneProvider.SetupDockablePane
        End Sub
    End Class

    ''' <summary>
    ''' Registers the pane under the GUID in SharedVars.SharedGUID and keeps its id in
    ''' SharedVars.docPaneID, so every command that looks the pane up through that shared id finds
    ''' this registration rather than nothing.
    ''' </summary>
    Private Shared Function StartWithPane() As RevitSession
        Dim session As New RevitSession()
        SharedVars.docPaneID = New DockablePaneId(New Guid(SharedVars.SharedGUID))
        session.UICApp.RegisterDockablePane(SharedVars.docPaneID, "MasterKey", New PaneProvider())
        Return session
    End Function

    ''' <summary>
    ''' Answers the modal settings form: it fills in the account fields and presses Save, which must
    ''' write the user name to MySettings, since a test checks that value afterwards.
    ''' </summary>
    Private Shared Sub SaveAccount(f As Form)
        CType(f, frm_settings).txt_UserName.Text = "anna@example.com"
        CType(f, frm_settings).txt_Password.Text = "secret"
        CType(f, frm_settings).btn_Save.PerformClick()
    End Sub

    ''' <summary>
    ''' Calls Execute the way Revit does, with command data built over the session's UIApp, an empty
    ''' message and an empty element set.
    ''' </summary>
    Private Shared Function Run(command As IExternalCommand, session As RevitSession) As Result
        Return command.Execute(New ExternalCommandData(session.UIApp), "", New ElementSet())
    End Function

    <Fact>
    Public Sub ExtCmd_Hide_hides_the_pane()
        Dim session = StartWithPane()
        Dim pane = session.UIApp.GetDockablePane(SharedVars.docPaneID)
        ' The pane is shown first, so a hidden pane afterwards can only be the command's doing.
        pane.Show()

        Assert.Equal(Result.Succeeded, Run(New ExtCmd_Hide(), session))
        Assert.False(pane.IsShown())
    End Sub

    <Fact>
    Public Sub ExtCmd_Show_without_an_account_asks_for_it_checks_the_licence_and_hides_the_pane()
        Dim session = StartWithPane()
        MySettings.Default.sUserName = ""
        MySettings.Default.sPassword = ""
        ' What setupRibbon leaves when no account is saved.
        SharedVars.Registered = True
        ' The service runs while the settings form is answered, because saving the account goes on
        ' to the licence check, and that check is what clears Registered.
        Using svc = SpecServiceHost.Start()
            AnswerModal(Sub() Run(New ExtCmd_Show(), session), "frm_settings", AddressOf SaveAccount)
        End Using
        Assert.Equal("anna@example.com", MySettings.Default.sUserName)
        Assert.False(SharedVars.Registered)
        Assert.False(session.UIApp.GetDockablePane(SharedVars.docPaneID).IsShown())
    End Sub

    <Fact>
    Public Sub ExtCmd_Show_with_a_refused_licence_tells_the_user_and_hides_the_pane()
        Dim session = StartWithPane()
        MySettings.Default.sUserName = "anna@example.com"
        MySettings.Default.sPassword = "secret"
        Dim shown As List(Of String)
        Using svc = SpecServiceHost.Start()
            ' The licence is checked once with the service up, before the command runs; the
            ' command must then report the refusal in exactly one task dialog and leave the pane
            ' hidden.
            SharedCode.checkLic(1)
            shown = TaskDialogsShown(Sub() Assert.Equal(Result.Succeeded, Run(New ExtCmd_Show(), session)))
        End Using
        Assert.Contains("holds no MasterKey licence", Assert.Single(shown))
        Assert.False(session.UIApp.GetDockablePane(SharedVars.docPaneID).IsShown())
    End Sub

    <Fact>
    Public Sub Settings_command_saving_an_account_checks_the_licence_before_the_pane_shows()
        Dim session = StartWithPane()
        Dim pane = session.UIApp.GetDockablePane(SharedVars.docPaneID)
        pane.Show()
        MySettings.Default.sUserName = ""
        MySettings.Default.sPassword = ""
        ' What setupRibbon leaves when no account is saved.
        SharedVars.Registered = True
        Dim shown As List(Of String)
        Using svc = SpecServiceHost.Start()
            AnswerModal(Sub() Assert.Equal(Result.Succeeded, Run(New settings(), session)), "frm_settings", AddressOf SaveAccount)
            ' Registered is already False straight after the Settings command, before ExtCmd_Show
            ' runs, which shows that saving the account checked the licence.
            Assert.False(SharedVars.Registered)
            shown = TaskDialogsShown(Sub() Run(New ExtCmd_Show(), session))
        End Using
        Assert.Contains("holds no MasterKey licence", Assert.Single(shown))
        Assert.False(pane.IsShown())
    End Sub

End Class
