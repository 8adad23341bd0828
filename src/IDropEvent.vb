' Handles a keynote tree node being dropped onto a Revit view. Dropping the tag family node loads
' that family from the add-in folder. Any other node is stored in SharedVars and an auto-closer is
' armed for the keynote dialog. Then either a keynote command is posted or, in edit mode, an
' existing keynote tag is picked and rewritten. After the drop, a 2-second timer sets processIdol,
' and the next Idling event clears the shared state and detaches itself. EnumWindowsProc,
' EnumChildProc and the dialogCloseTimer pair form a separate poller that finds the keynote dialog
' and presses its Cancel button.
Imports System.Text
Imports System.Runtime.InteropServices
Imports Autodesk.Revit
Imports Autodesk.Revit.ApplicationServices
Imports System.Windows
Imports System.Windows.Media
Imports System.IO
Imports System.Windows.Interop
Imports System.Drawing
Imports System.Windows.Forms
Imports Autodesk.Revit.UI.Selection
Imports Autodesk.Revit.DB

Public Class IDropEvent
    Implements Autodesk.Revit.UI.IDropHandler

    ''' <summary>
    ''' Set on each Execute call; revitidol uses it to detach from the Idling event.
    ''' </summary>
    Public doc As UI.UIDocument = Nothing
    ''' <summary>
    ''' The dragged tree node: its Text selects the family-load branch, and its Name is written into
    ''' tag parameters in edit mode. If it is Nothing, Execute fails inside its Try and the error is
    ''' reported.
    ''' </summary>
    Public selNode As DevComponents.AdvTree.Node
    ''' <summary>
    ''' Parent of the dragged node, handed on through SharedVars.SharedDroppedPNode.
    ''' </summary>
    Public pNode As DevComponents.AdvTree.Node
    Public user As Boolean = False
    ''' <summary>
    ''' When True, a drop edits an existing keynote tag picked by the user instead of posting a
    ''' keynote command.
    ''' </summary>
    Public editMode As Boolean = False
    Private idleDelayTimer As New System.Windows.Forms.Timer
    ''' <summary>
    ''' Set by the 2-second timer; until it is True, revitidol lets every idle event pass without
    ''' acting.
    ''' </summary>
    Private processIdol As Boolean = False


    ''' <summary>
    ''' This stays attached across idle events and acts only once IdleDelayTimer_Tick has set processIdol. It
    ''' then kills the suppress process, clears the dropped node and detaches itself, so this
    ''' happens on the first idle at least 2 seconds after the drop.
    ''' </summary>
    Private Sub revitidol(ByVal sender As Object, _
      ByVal e As Autodesk.Revit.UI.Events.IdlingEventArgs)


        If processIdol = True Then
            Try
                ' Detaching first keeps this cleanup to a single run, and any exception in the
                ' steps below is swallowed.
                RemoveHandler doc.Application.Idling, AddressOf revitidol
                SharedCode.killSuppressProcess()

                ' Lowers the flag that Execute raised just before arming the auto-closer.
                SharedVars.suppressKill = False
                ' A tag placed by the posted command has already taken the node; a cancelled
                ' command must not leave it for a later tag.
                SharedVars.SharedDroppedNode = Nothing
            Catch ex As Exception

            End Try
        End If

    End Sub
    Public Sub Execute(ByVal document As Autodesk.Revit.UI.UIDocument, ByVal data As Object) Implements Autodesk.Revit.UI.IDropHandler.Execute

        Try

            ' Reset at the start of every drop, whichever branch follows.
            SharedVars.ProcessedUpdaterOnce = False

            doc = document
            document.RefreshActiveView()

            ' The match ignores case, so a node titled in upper case still takes the family-load
            ' branch.
            If selNode.Text.ToLower = "Dortedex_KN_Tag.RFA".ToLower Then

                Dim AssemblyPath As String = System.Reflection.Assembly.GetExecutingAssembly().Location
                ' The family path is the folder of the running add-in assembly plus the fixed file
                ' name.
                Dim directory As String = System.IO.Path.GetDirectoryName(AssemblyPath)

                ' The family is loaded into SharedVars.formdoc, not the dropped-on document, and
                ' needs an open transaction; a load failure lands in the outer Catch and is
                ' reported.
                Using loadTransaction = New Transaction(SharedVars.formdoc, "Load Tag")

                    loadTransaction.Start()

                    SharedVars.formdoc.LoadFamily(directory + "\Dortedex_KN_Tag.RFA")
                    loadTransaction.Commit()
                End Using

                MsgBox("Family Loaded into Project")

            Else

                SharedVars.SharedBol = False

                'allow dialog to be shown and then killed quickly
                SharedVars.SharedDroppedNode = selNode
                SharedVars.SharedDroppedPNode = pNode

                ' Any earlier auto-closer is stopped and a new one is armed before the command is
                ' posted, so it is already running when Revit's keynote dialog shows.
                SharedCode.killSuppressProcess()

                ' The auto-closer is given the keynote dialog's title pattern followed by the
                ' button caption Cancel.
                Dim tmpList As New List(Of String)
                tmpList.Add("Keynotes|-|[MasterKey|ver|2://")
                tmpList.Add("Cancel")
                ' Raised before arming and lowered again in revitidol once the delay has passed.
                SharedVars.suppressKill = True
                SharedCode.autoCloseDialog(tmpList, True)

                document.Selection.GetElementIds.Clear()
                ' The selection is emptied so that the posted keynote command or the edit-mode
                ' pick starts with nothing selected.
                document.Selection.SetElementIds(New List(Of Autodesk.Revit.DB.ElementId))

                ' Edit mode picks and rewrites a tag right away. Otherwise the sIsElementMode
                ' setting chooses the command, and a value other than Element, Material or User
                ' posts nothing, though the idle cleanup below is still armed.
                If editMode Then
                    ' Edit mode adds no tag, so the tags updater would otherwise keep the dropped
                    ' node for the next tag the user places.
                    SharedVars.SharedDroppedNode = Nothing
                    ' Runs synchronously: the pick and the parameter writes finish before the idle
                    ' cleanup is armed below.
                    adduserKeynotes(document)

                Else

                    'select keynotes
                    If My.Settings.sIsElementMode = "Element" Then
                        Dim commandId As UI.RevitCommandId = UI.RevitCommandId.LookupPostableCommandId(UI.PostableCommand.ElementKeynote)
                        ' PostCommand only queues the command, which runs after this handler
                        ' returns; that is why the dialog closer and the idle cleanup are armed
                        ' around it.
                        document.Application.PostCommand(commandId)
                    ElseIf My.Settings.sIsElementMode = "Material" Then
                        Dim commandId As UI.RevitCommandId = UI.RevitCommandId.LookupPostableCommandId(UI.PostableCommand.MaterialKeynote)
                        document.Application.PostCommand(commandId)
                    ElseIf My.Settings.sIsElementMode = "User" Then
                        Dim commandId As UI.RevitCommandId = UI.RevitCommandId.LookupPostableCommandId(UI.PostableCommand.UserKeynote)
                        document.Application.PostCommand(commandId)
                    End If
                End If

                ' Cleanup is tied to Idling rather than to the timer tick so that it runs from a
                ' Revit idle event; it does nothing until the tick sets processIdol.
                AddHandler document.Application.Idling, AddressOf revitidol

                ' A 2000 ms delay that fires once, because the tick handler stops the timer on its
                ' first tick.
                idleDelayTimer.Interval = 2000
                AddHandler idleDelayTimer.Tick, AddressOf IdleDelayTimer_Tick
                idleDelayTimer.Start()

            End If

        Catch ex As Exception
            shared_Error.errorReport(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Turns the repeating timer into a one-shot delay: the first tick stops it and opens the gate
    ''' for revitidol.
    ''' </summary>
    Private Sub IdleDelayTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs)
        idleDelayTimer.Stop()
        processIdol = True
    End Sub
    ''' <summary>
    ''' Callback for EnumWindows. Returning True moves on to the next top-level window; returning
    ''' False ends the enumeration once the keynote dialog has been found and its children searched.
    ''' </summary>
    Public Function EnumWindowsProc(hwnd As Integer, lParam As Integer) As Boolean
        Dim title As New StringBuilder(256)
        ' At most 255 title characters are read, which is enough for the prefix test below.
        Dim retLength As Integer = User32.GetWindowText(hwnd, title, title.Capacity)
        Dim titleStr As String = title.ToString()

        If titleStr.Length = 0 Then
            Return True
        End If

        ' A prefix test, so any text after the fixed start of the dialog title still matches.
        If titleStr.StartsWith("Keynotes - [MasterKey ver 2://") Then

        Else
            Return True
        End If
        ' Searches the dialog's child windows for its Cancel button.
        User32.EnumChildWindows(hwnd, AddressOf EnumChildProc, 0)

        Return False
    End Function

    ''' <summary>
    ''' Stops at the first child titled "Cancel" and presses it with button-down and button-up
    ''' messages, then stops polling and discards dialogCloseTimer.
    ''' </summary>
    Public Function EnumChildProc(ByVal hwnd As Integer, lParam As Integer) As Boolean

        Dim title As New System.Text.StringBuilder(256)
        User32.GetWindowText(hwnd, title, title.Capacity)
        Dim titleStr As String = title.ToString()

        If titleStr.Length = 0 Then
            Return True
        End If

        If titleStr = "Cancel" Then

        Else
            Return True
        End If

        ' now we can click the cancel button!
        User32.SendMessage(hwnd, User32.BM_SETSTATE, 1, 0)
        User32.SendMessage(hwnd, User32.WM_LBUTTONDOWN, 0, 0)
        User32.SendMessage(hwnd, User32.WM_LBUTTONUP, 0, 0)
        User32.SendMessage(hwnd, User32.BM_SETSTATE, 1, 0)
        dialogCloseTimer.Stop()
        dialogCloseTimer = Nothing

        Return False
    End Function

    Public dialogCloseTimer As System.Windows.Forms.Timer
    ''' <summary>
    ''' Poll interval in milliseconds. With the 500-attempt limit in DialogCloseTimer_Tick, 100 ms
    ''' gives about 50 seconds of searching.
    ''' </summary>
    Public timer_interval As Integer = 100
    Public Sub closeKNDialog()

        ' Resets the shared attempt count so that each start gets the full 500 attempts.
        SharedVars.timer_attempts = 0
        ' An existing timer is reused; EnumChildProc sets it to Nothing after pressing Cancel, so
        ' the next start builds a new one.
        If dialogCloseTimer Is Nothing Then
            dialogCloseTimer = New System.Windows.Forms.Timer
        End If
        dialogCloseTimer.Interval = timer_interval
        AddHandler dialogCloseTimer.Tick, AddressOf DialogCloseTimer_Tick
        dialogCloseTimer.Start()
    End Sub
    Private Sub DialogCloseTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Each tick scans all top-level windows once. After 500 ticks the timer stops without
        ' having found the dialog.
        If SharedVars.timer_attempts < 500 Then
            User32.EnumWindows(AddressOf EnumWindowsProc, 0)
        Else
            dialogCloseTimer.Stop()
        End If
        SharedVars.timer_attempts += 1
    End Sub

    ''' <summary>
    ''' Edit-mode path: the user picks one keynote tag, and the dragged node's Name is written into
    ''' three of its parameters in one transaction.
    ''' </summary>
    Private Sub adduserKeynotes(ByVal document As Autodesk.Revit.UI.UIDocument)


        Dim ids As ICollection(Of ElementId) = document.Selection.GetElementIds()

        document.Selection.GetElementIds.Clear()
        document.Selection.SetElementIds(New List(Of Autodesk.Revit.DB.ElementId))

        ids.Clear()
        Dim r As Autodesk.Revit.DB.Reference = Nothing
        Dim e As Element = Nothing

        ' The transaction is started only after a successful pick, so pressing Escape leaves
        ' nothing to roll back.
        Dim t As New Autodesk.Revit.DB.Transaction(document.Document(), "Set Keynote")
        Try

            ' TagFilter limits the pick to keynote tags. Escape raises OperationCanceledException,
            ' which the first Catch swallows without an error report.
            r = document.Selection.PickObject(ObjectType.Element, New TagFilter, "Select a Keynote Tag to edit, or press ESC to end the command.")
            Dim elem As Element = document.Document.GetElement(r)
            t.Start()
            ' Each parameter is set in its own Try so that a tag lacking one of them, where
            ' Parameter returns Nothing, still gets the others.
            Try
                elem.Parameter(CType(-1140418, DB.BuiltInParameter)).Set(selNode.Name)
            Catch ex As Exception

            End Try
            Try
                elem.Parameter(CType(-1140421, DB.BuiltInParameter)).Set(selNode.Name)
            Catch ex As Exception

            End Try
            Try
                elem.Parameter(CType(-1140422, DB.BuiltInParameter)).Set(selNode.Name)
            Catch ex As Exception

            End Try

            t.Commit()

        Catch ex As Autodesk.Revit.Exceptions.OperationCanceledException
        Catch ex As Exception
            shared_Error.errorReport(ex)
        End Try


    End Sub

    ''' <summary>
    ''' Shows a short-lived tick or cross image beside the mouse pointer to report success or
    ''' failure.
    ''' </summary>
    Private Sub showResultBollon(ByVal result As Boolean)
        Dim ball As DevComponents.DotNetBar.Balloon = New frm_NotificationBollon
        Dim pt As System.Drawing.Point = New System.Drawing.Point
        ' Offsetting by 16 pixels on each axis places the balloon up and to the left of the
        ' pointer; e.g. a pointer at (500, 300) gives (484, 284).
        pt.X = Cursor.Position.X - 16
        pt.Y = Cursor.Position.Y - 16
        ball.Location = pt
        ball.AutoClose = True
        ball.AutoCloseTimeOut = 1
        ball.AlertAnimation = DevComponents.DotNetBar.eAlertAnimation.BottomToTop
        ball.AlertAnimationDuration = 100
        If (result) Then
            ball.BackgroundImage = My.Resources.tick
        Else
            ball.BackgroundImage = My.Resources.cross
        End If

        ball.Show(False)

    End Sub
End Class
