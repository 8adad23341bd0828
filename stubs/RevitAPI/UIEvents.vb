' Stand-in for Revit's API (Autodesk.Revit.UI.Events: the arguments of UI events), written for
' this project's tests.
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.Events

Namespace Autodesk.Revit.UI.Events

    ''' <summary>Revit is idle.</summary>
    Public Class IdlingEventArgs
        Inherits EventArgs
        Friend Sub New()
        End Sub
    End Class

    ''' <summary>A view has been activated; Document is the current view's document.</summary>
    Public Class ViewActivatedEventArgs
        Inherits RevitAPIPostDocEventArgs

        Friend Sub New(current As View, previous As View)
            MyBase.New(current.Document)
            CurrentActiveView = current
            PreviousActiveView = previous
        End Sub

        Public ReadOnly Property CurrentActiveView As View
        ''' <summary>The view active before, or Nothing for the first activation.</summary>
        Public ReadOnly Property PreviousActiveView As View
    End Class

    ''' <summary>Revit is about to show a dialog; a handler may answer it instead of the user.</summary>
    Public Class DialogBoxShowingEventArgs
        Inherits EventArgs
        Friend Result As Integer = -1
        Private valid As Boolean = True

        Friend Sub New(dialogId As String)
            Me.DialogId = dialogId
        End Sub

        ''' <summary>True while the event is being handled.</summary>
        Public Property IsValidObject As Boolean
            Get
                Return valid
            End Get
            Friend Set(value As Boolean)
                valid = value
            End Set
        End Property
        Public ReadOnly Property DialogId As String

        ''' <summary>Answers the dialog with this result; it is then not shown.</summary>
        Public Function OverrideResult(resultCode As Integer) As Boolean
            Result = resultCode
            Return True
        End Function
    End Class

    ''' <summary>A dockable pane gained or lost the focus.</summary>
    Public Class DockableFrameFocusChangedEventArgs
        Inherits EventArgs

        Friend Sub New(paneId As DockablePaneId, focusGained As Boolean)
            Me.PaneId = paneId
            Me.FocusGained = focusGained
        End Sub

        Public ReadOnly Property PaneId As DockablePaneId
        Public ReadOnly Property FocusGained As Boolean
    End Class

    ''' <summary>A dockable pane was shown or hidden.</summary>
    Public Class DockableFrameVisibilityChangedEventArgs
        Inherits EventArgs

        Friend Sub New(paneId As DockablePaneId, shown As Boolean)
            Me.PaneId = paneId
            DockableFrameShown = shown
        End Sub

        Public ReadOnly Property PaneId As DockablePaneId
        Public ReadOnly Property DockableFrameShown As Boolean
    End Class

End Namespace
