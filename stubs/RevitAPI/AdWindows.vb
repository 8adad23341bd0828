' Stand-in for the Revit UI framework (Autodesk.Windows and Autodesk.Internal.InfoCenter: the
' Info Center balloon), written for this project's tests. Showing a balloon does nothing here.
Namespace Autodesk.Internal.InfoCenter

    ''' <summary>An item shown in an Info Center balloon.</summary>
    Public Class ResultItem
        Public Property Category As String
        Public Property Title As String
        Public Property TooltipText As String
        Public Property IsFavorite As Boolean
        Public Property IsNew As Boolean
    End Class

    ''' <summary>Arguments of a click on a balloon item.</summary>
    Public Class ResultClickEventArgs
        Inherits EventArgs
    End Class

    ''' <summary>Shows Info Center balloons.</summary>
    Public Class InfoCenterPaletteManager
        Friend Sub New()
        End Sub

        ''' <summary>Shows the item in a balloon (nothing is shown here).</summary>
        Public Sub ShowBalloon(item As ResultItem)
        End Sub
    End Class

End Namespace

Namespace Autodesk.Windows

    ''' <summary>Entry point to the Revit UI framework's managers.</summary>
    Public NotInheritable Class ComponentManager
        Private Sub New()
        End Sub

        Public Shared ReadOnly Property InfoCenterPaletteManager As New Autodesk.Internal.InfoCenter.InfoCenterPaletteManager()
    End Class

End Namespace
