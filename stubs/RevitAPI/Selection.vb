' Stand-in for Revit's API (Autodesk.Revit.UI.Selection: the selection and picking), written for
' this project's tests. What the user will click next is queued by the host in PendingPicks.
Imports Autodesk.Revit.DB

Namespace Autodesk.Revit.UI.Selection

    ''' <summary>What the user may pick.</summary>
    Public Enum ObjectType
        Element = 1
    End Enum

    ''' <summary>Decides which elements the user may pick.</summary>
    Public Interface ISelectionFilter
        Function AllowElement(elem As Element) As Boolean
        Function AllowReference(reference As Reference, position As XYZ) As Boolean
    End Interface

    ''' <summary>The user's selection in a document.</summary>
    Public Class Selection
        Private ReadOnly doc As Document
        Private selected As New List(Of ElementId)

        Friend Sub New(doc As Document)
            Me.doc = doc
        End Sub

        ''' <summary>The elements the user will click at the next picks, in order (host).</summary>
        Public ReadOnly Property PendingPicks As New List(Of ElementId)

        ''' <summary>A copy of the selected ids.</summary>
        Public Function GetElementIds() As ICollection(Of ElementId)
            Return selected.ToList()
        End Function

        ''' <summary>Selects these elements (the user or the add-in).</summary>
        Public Sub SetElementIds(elementIds As ICollection(Of ElementId))
            selected = elementIds.ToList()
        End Sub

        ''' <summary>The user picks an element: the first pending pick, then the first selected element, that the filter allows; Esc (OperationCanceledException) when none does.</summary>
        Public Function PickObject(objectType As ObjectType, selectionFilter As ISelectionFilter, statusPrompt As String) As Reference
            Dim el = TakePick(Function(e) selectionFilter Is Nothing OrElse selectionFilter.AllowElement(e))
            If el Is Nothing Then Throw New Autodesk.Revit.Exceptions.OperationCanceledException("The user aborted the pick operation.")
            Return New Reference(el.Id)
        End Function

        ''' <summary>Takes pending picks until one is allowed, else the first allowed selected element; Nothing when none.</summary>
        Friend Function TakePick(allowed As Func(Of Element, Boolean)) As Element
            While PendingPicks.Count > 0
                Dim el = doc.GetElement(PendingPicks(0))
                PendingPicks.RemoveAt(0)
                If el IsNot Nothing AndAlso allowed(el) Then Return el
            End While
            For Each id In selected
                Dim el = doc.GetElement(id)
                If el IsNot Nothing AndAlso allowed(el) Then Return el
            Next
            Return Nothing
        End Function
    End Class

End Namespace
