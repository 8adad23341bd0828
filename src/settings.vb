Imports DevComponents.DotNetBar
Imports Autodesk.Revit.Attributes
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI
Imports System.Windows
Imports Autodesk.Revit.UI.Selection

''' <summary>
''' Manual transaction mode, yet the command opens no transaction and only shows the settings form.
''' </summary>
<Autodesk.Revit.Attributes.Transaction(Autodesk.Revit.Attributes.TransactionMode.Manual), Regeneration(RegenerationOption.Manual), Journaling(JournalingMode.UsingCommandData)> _
Public Class settings
    Implements IExternalCommand
    Public Function Execute(commandData As ExternalCommandData, ByRef message As String, elements As ElementSet) As Result Implements IExternalCommand.Execute


        Try

            Dim myForm As New frm_settings

            ' SharedCode.checkLic(1) runs only when run returns True; the command reports
            ' Succeeded either way.
            If myForm.run() Then
                SharedCode.checkLic(1)
            End If
            Return Autodesk.Revit.UI.Result.Succeeded

        Catch ex As Exception
            ' Exceptions from the form or the check become Failed, with message left unset.
            Return Autodesk.Revit.UI.Result.Failed
        End Try


    End Function

End Class
