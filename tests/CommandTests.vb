Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI
Imports MasterKeyver2_2022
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

    Private Shared Function StartWithPane() As RevitSession
        Dim session As New RevitSession()
        SharedVars.docPaneID = New DockablePaneId(New Guid(SharedVars.SharedGUID))
        session.UICApp.RegisterDockablePane(SharedVars.docPaneID, "MasterKey", New PaneProvider())
        Return session
    End Function

    Private Shared Function Run(command As IExternalCommand, session As RevitSession) As Result
        Return command.Execute(New ExternalCommandData(session.UIApp), "", New ElementSet())
    End Function

    <Fact>
    Public Sub ExtCmd_Hide_hides_the_pane()
        Dim session = StartWithPane()
        Dim pane = session.UIApp.GetDockablePane(SharedVars.docPaneID)
        pane.Show()

        Assert.Equal(Result.Succeeded, Run(New ExtCmd_Hide(), session))
        Assert.False(pane.IsShown())
    End Sub

End Class
