Imports Autodesk.Revit.DB

''' <summary>
''' The add-in's link data on Revit elements and on the project information, and the ownership
''' checks for a workshared model.
''' </summary>
Public Module shared_API_mods

    Public Sub writeElementGUIDData(ByVal parentKey As String, ByVal keynoteGUID As String, ByVal el As Element, ByVal keynoteNo As String, ByVal keynoteText As String)
        Throw New NotImplementedException()
    End Sub

    Public Function getKNInfoFromTag(ByVal id As ElementId) As cl_kn_NextGenDoc
        Throw New NotImplementedException()
    End Function

    Public Function getKNInfoFromElement(ByVal id As ElementId) As cl_kn_NextGenDoc
        Throw New NotImplementedException()
    End Function

    Public Function getExistingMKRevitElements() As List(Of cl_ExistingRevitElements)
        Throw New NotImplementedException()
    End Function

    Public Sub setSpecGUIDtoProject(ByVal specGUID As String, ByVal docName As String)
        Throw New NotImplementedException()
    End Sub

    Public Function doYouHavePermissiontoEditPInfo() As Boolean
        Throw New NotImplementedException()
    End Function

    Public Function doYouHavePermissiontoEditRevitElements() As Boolean
        Throw New NotImplementedException()
    End Function

End Module
