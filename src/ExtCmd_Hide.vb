Imports Autodesk.Revit.Attributes
Imports Autodesk.Revit.UI

<Transaction(TransactionMode.Manual), Regeneration(RegenerationOption.Manual), Journaling(JournalingMode.UsingCommandData)> Public Class ExtCmd_Hide
    Implements IExternalCommand

    Public Function Execute(commandData As ExternalCommandData, ByRef message As String, elements As Autodesk.Revit.DB.ElementSet) As Result Implements IExternalCommand.Execute
        Try

            ' Fetches the pane by the identifier kept in SharedVars, so that identifier must name
            ' a registered pane before this command runs.
            Dim dPane As DockablePane = commandData.Application.GetDockablePane(SharedVars.docPaneID)
            dPane.Hide()


            Return Autodesk.Revit.UI.Result.Succeeded

        Catch ex As Exception
            ' Any exception, from the lookup or from Hide, yields Failed with message left unset.
            Return Autodesk.Revit.UI.Result.Failed
        End Try

    End Function
End Class
