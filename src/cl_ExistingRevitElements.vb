''' <summary>
''' An element of the model that carries a keynote of the linked specification.
''' </summary>
Public Class cl_ExistingRevitElements
    Public Property ElementID As Autodesk.Revit.DB.ElementId
    Public Property KeynoteNo As String = ""
    Public Property KeynoteClauseGUID As String = ""
    Public Property OwnerName As String = ""
    Public Property FamilyName As String = ""
    Public Property ElementName As String = ""
    Public Property Cat As String = ""
End Class
