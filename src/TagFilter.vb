' Restricts an interactive pick to keynote tags. AllowElement accepts only elements whose category
' id is in the list, rejecting elements without a category, while every reference is accepted.
Imports Autodesk.Revit.UI.Selection
Imports Autodesk.Revit.DB

Friend Class TagFilter
    Implements ISelectionFilter
    Private Shared _categories As Int32() = New Int32() {BuiltInCategory.OST_KeynoteTags}
    Private Shared _list As List(Of Integer) = New List(Of Integer)(_categories)

    Public Function AllowElement(ByVal e As Element) As Boolean Implements ISelectionFilter.AllowElement

        Return Not e.Category Is Nothing AndAlso _list.Contains(e.Category.Id.IntegerValue)


    End Function

    Public Function AllowReference(ByVal r As Reference, ByVal p As XYZ) As Boolean _
           Implements ISelectionFilter.AllowReference

        Return True

    End Function
End Class
