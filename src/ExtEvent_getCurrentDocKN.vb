Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI

''' External Event used to get a list of keynotes from the file
Public Class ExtEvent_getCurrentDocKN
    Implements IExternalEventHandler

    Public Sub Execute(ByVal app As UIApplication) Implements IExternalEventHandler.Execute
        ' Clearing the collection to avoid duplicated entries
        SharedVars.kn_CurrentDoc.Clear()
        SharedVars.kn_CurrentDoc = SharedCode.get_KN_CurrentDoc()
        SharedVars.SharedBol = False
    End Sub

    Public Function GetName() As String Implements IExternalEventHandler.GetName
        GetName = "ExtEvent_getCurrentDocKN"
    End Function

End Class
