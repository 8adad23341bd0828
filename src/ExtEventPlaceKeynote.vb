Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.UI.Selection
Imports System.Text
Imports System.Windows.Forms

''' <summary>
''' Revit external event handler, so Execute runs in the API context when its ExternalEvent is
''' raised; the caller sets the public fields beforehand to choose the branch and the keynote value.
''' </summary>
Public Class ExtEventPlaceKeynote
    Implements IExternalEventHandler

#Region "Private Variables"
    ''' <summary>
    ''' editMode picks the branch in Execute: True edits tags picked by the user, False posts a
    ''' keynote placement command.
    ''' </summary>
    Public editMode, user As Boolean

    ''' <summary>
    ''' selNode must be set before the event is raised in edit mode, because its Name is written
    ''' into the picked tag's type parameters.
    ''' </summary>
    Public selNode, pNode As DevComponents.AdvTree.Node

    Public dialogCloseTimer As Windows.Forms.Timer
    ''' <summary>
    ''' Tick interval in milliseconds; with the 500-tick cap in DialogCloseTimer_Tick, the default
    ''' of 100 gives roughly 50 seconds of polling.
    ''' </summary>
    Public timer_interval As Integer
#End Region

#Region "Execute and Methods"

    Sub New()

        user = False
        timer_interval = 100
    End Sub

    Public Sub Execute(app As UIApplication) Implements IExternalEventHandler.Execute

        ' Thread sleeping so the task can finish successfully.
        System.Threading.Thread.Sleep(400)

        Dim uidoc As UIDocument = app.ActiveUIDocument

        Try

            If editMode = True Then

                adduserKeynotes(uidoc)

            Else


                ' The timer starts before the command is posted; PostCommand only queues the
                ' command to run after this handler returns, so polling goes on while that command
                ' runs.
                closeKNDialog()
                ' A setting value other than these three posts nothing, but the timer started
                ' above still polls.
                If My.Settings.sIsElementMode = "Element" Then
                    'Run place keynote and reference element command.
                    Dim cmdID As RevitCommandId = RevitCommandId.LookupPostableCommandId(PostableCommand.ElementKeynote)
                    uidoc.Application.PostCommand(cmdID)

                ElseIf My.Settings.sIsElementMode = "Material" Then
                    'Run place keynote and reference material command.
                    Dim cmdID As RevitCommandId = RevitCommandId.LookupPostableCommandId(PostableCommand.MaterialKeynote)
                    uidoc.Application.PostCommand(cmdID)

                ElseIf My.Settings.sIsElementMode = "User" Then
                    'Run place keynote command.
                    Dim cmdID As RevitCommandId = RevitCommandId.LookupPostableCommandId(PostableCommand.UserKeynote)
                    uidoc.Application.PostCommand(cmdID)
                End If

            End If

        Catch ex As Exception
            shared_Error.errorReport(ex)
        End Try

    End Sub

    Private Sub adduserKeynotes(document As UIDocument)

        'Clearing the selection
        Dim selSet As ICollection(Of ElementId) = document.Selection.GetElementIds()
        ' Revit's selection is emptied by assigning an empty list; selSet is the collection read
        ' before that.
        document.Selection.GetElementIds().Clear()
        document.Selection.SetElementIds(New System.Collections.Generic.List(Of ElementId))
        selSet.Clear()

        'Setting selection references
        Dim pickedobject As Reference = Nothing
        Dim pickedElement As Element = Nothing

        Dim transaction As Transaction = New Transaction(document.Document, "Set Keynote")

        ' On ESC, PickObject throws OperationCanceledException, which is caught silently below, so
        ' no transaction is started in that case.
        Try
            'Selecting an element 
            pickedobject = document.Selection.PickObject(ObjectType.Element, New TagFilter(), "Select a Keynote Tag to edit, or press ESC to end the command.")

            Dim el As Element = document.Document.GetElement(pickedobject)
            'Starting the transaction to set the parameters
            transaction.Start()


            ' Each write has its own Try, so a missing, read-only or mismatched parameter, or a
            ' Nothing selNode, skips only that write and the transaction is still committed.
            Try
                el.Parameter(BuiltInParameter.TYPE_KEYNOTE_TEXT).Set(selNode.Name)
            Catch ex As Exception

            End Try

            Try
                el.Parameter(BuiltInParameter.TYPE_UNIFORMAT_CODE).Set(selNode.Name)
            Catch ex As Exception

            End Try

            Try
                el.Parameter(BuiltInParameter.TYPE_OMNICLASS_CODE).Set(selNode.Name)
            Catch ex As Exception

            End Try

            transaction.Commit()


        Catch ex As Autodesk.Revit.Exceptions.OperationCanceledException
        Catch ex As Exception
            shared_Error.errorReport(ex)
        End Try

    End Sub

    ''' <summary>
    ''' EnumWindows callback: returning True moves on to the next top-level window, and returning
    ''' False stops the enumeration once a window whose title starts with the keynote dialog prefix
    ''' has had its children searched.
    ''' </summary>
    Function EnumWindowsProc(hwnd As Integer, lParam As Integer) As Boolean

        Dim sb As New StringBuilder(256)

        User32.GetWindowText(hwnd, sb, sb.Capacity)
        Dim title As String = sb.ToString()

        If title.Length = 0 Then
            Return True
        End If

        If title.StartsWith("Keynotes - [MasterKey ver 2://") Then
        Else
            Return True
        End If

        ' enum children
        User32.EnumChildWindows(hwnd, AddressOf EnumChildProc, 0)

        Return False
    End Function

    ''' <summary>
    ''' Child-window callback that looks for a control titled exactly Cancel, presses it with
    ''' button-state and left-click messages, then stops the timer so later ticks do not search
    ''' again.
    ''' </summary>
    Function EnumChildProc(hwnd As Integer, lParam As Integer) As Boolean

        Dim sb As New StringBuilder(256)
        User32.GetWindowText(hwnd, sb, sb.Capacity)
        Dim title As String = sb.ToString()

        If title.Length = 0 Then
            Return True
        End If

        If title = "Cancel" Then
        Else
            Return True
        End If

        User32.SendMessage(hwnd, User32.BM_SETSTATE, 1, 0)
        User32.SendMessage(hwnd, User32.WM_LBUTTONDOWN, 0, 0)
        User32.SendMessage(hwnd, User32.WM_LBUTTONUP, 0, 0)
        User32.SendMessage(hwnd, User32.BM_SETSTATE, 1, 0)

        dialogCloseTimer.Stop()
        ' Clearing the field makes the next closeKNDialog call create a fresh timer.
        dialogCloseTimer = Nothing

        Return False
    End Function

    Public Sub closeKNDialog()

        ' Reseting the variable as it can be changed during the execution
        SharedVars.timer_attempts = 0
        ' The timer is reused across calls; removing the handler before adding it keeps one Tick
        ' handler attached, so repeated calls do not run the search several times per tick.
        If dialogCloseTimer Is Nothing Then
            dialogCloseTimer = New Timer
        End If

        dialogCloseTimer.Interval = timer_interval

        RemoveHandler dialogCloseTimer.Tick, AddressOf DialogCloseTimer_Tick
        AddHandler dialogCloseTimer.Tick, AddressOf DialogCloseTimer_Tick
        dialogCloseTimer.Start()

    End Sub

    Private Sub DialogCloseTimer_Tick(sender As Object, e As EventArgs)

        ' Polling stops after 500 ticks; the counter still rises after the stop until
        ' closeKNDialog resets it to zero.
        If SharedVars.timer_attempts < 500 Then
            User32.EnumWindows(AddressOf EnumWindowsProc, 0)
        Else
            dialogCloseTimer.Stop()
        End If
        SharedVars.timer_attempts += 1

    End Sub

    Public Function GetName() As String Implements IExternalEventHandler.GetName
        GetName = "ExtEventPlaceKeynote"
    End Function

#End Region

End Class
