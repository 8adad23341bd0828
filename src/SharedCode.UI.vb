Imports System.Text
Imports System.Threading
Imports Autodesk.Revit.UI

''' <summary>
''' SharedCode's helpers for the add-in's windows and Revit's dialogs.
''' </summary>
Partial Public Module SharedCode

    ''' <summary>
    ''' The watcher autoCloseDialog started, until killSuppressProcess stops it.
    ''' </summary>
    Friend suppressWatcher As Thread
    Private suppressStop As ManualResetEvent

    ''' <summary>
    ''' The add-in's automatic formatting of keynote numbers and texts. A keynote is one line of the
    ''' keynote table, so line breaks become spaces, and runs of spaces become one. Tabs stay: the
    ''' keynote file's lines pass through whole and keep their columns. Letter case is kept, so
    ''' "Project Keynotes" stays as it is. Nothing gives "".
    ''' </summary>
    Public Function txtFormater(ByVal txt As String) As String
        If txt Is Nothing Then
            Return ""
        End If
        txt = txt.Replace(vbCrLf, " ").Replace(vbCr, " ").Replace(vbLf, " ")
        Do While txt.Contains("  ")
            txt = txt.Replace("  ", " ")
        Loop
        Return txt
    End Function

    ''' <summary>
    ''' Asks whether the selected keynote and the keynotes below it are to be deleted; True for Yes.
    ''' </summary>
    Public Function TD_DeleteKNQuestion() As Boolean
        Return TaskDialog.Show("MasterKey", "Delete the selected keynote and all the keynotes below it from the keynote file?",
                               TaskDialogCommonButtons.Yes Or TaskDialogCommonButtons.No) = TaskDialogResult.Yes
    End Function

    ''' <summary>
    ''' Asks whether the user keynotes of the document's previous keynote file are to be merged into
    ''' the new one; True for Yes.
    ''' </summary>
    Public Function TD_MergeQuestion() As Boolean
        Return TaskDialog.Show("MasterKey", "Merge the user keynotes of the previous keynote file into the new keynote file?",
                               TaskDialogCommonButtons.Yes Or TaskDialogCommonButtons.No) = TaskDialogResult.Yes
    End Function

    ''' <summary>
    ''' Tells the user the keynote file has changed and offers its reload (frm_knFileOutOfDate), at
    ''' the bottom right of the screen; not again while that notice is showing.
    ''' </summary>
    Public Sub showKNOutOfDateDialog()
        Try
            If SharedVars.notificationDiaShowing Then
                Exit Sub
            End If
            SharedVars.notificationDiaShowing = True
            Dim notice As New frm_knFileOutOfDate
            Dim area As Rectangle = Screen.PrimaryScreen.WorkingArea
            notice.Location = New Point(area.Right - notice.Width, area.Bottom - notice.Height)
            notice.Show(False)
        Catch ex As Exception
            shared_Error.errorReport(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Starts the watcher that presses a button of a Revit dialog as soon as it shows: items(0) is
    ''' the start of the dialog's title with its spaces written as "|", items(1) the button's
    ''' caption. With keepWatching it goes on pressing until killSuppressProcess, otherwise it
    ''' stops after the first press. A watcher already running is stopped first.
    ''' </summary>
    Public Sub autoCloseDialog(ByVal items As List(Of String), ByVal keepWatching As Boolean)
        killSuppressProcess()
        Dim title As String = items(0).Replace("|", " ")
        Dim buttonCaption As String = items(1)
        Dim stopSignal As New ManualResetEvent(False)
        suppressStop = stopSignal
        suppressWatcher = New Thread(Sub() watchForDialog(title, buttonCaption, keepWatching, stopSignal))
        suppressWatcher.IsBackground = True
        suppressWatcher.Name = "MasterKey suppress"
        suppressWatcher.Start()
        Logger("Suppress watcher started for " & title)
    End Sub

    ''' <summary>
    ''' Stops the watcher autoCloseDialog started, if one runs.
    ''' </summary>
    Public Sub killSuppressProcess()
        If suppressWatcher Is Nothing Then
            Exit Sub
        End If
        suppressStop.Set()
        suppressWatcher.Join(1000)
        suppressWatcher = Nothing
        Logger("Suppress watcher stopped")
    End Sub

    ''' <summary>
    ''' Looks for the dialog every 100 ms until stopped. A failure to look (the window functions
    ''' are Windows only) is reported once and the watch goes on.
    ''' </summary>
    Private Sub watchForDialog(ByVal title As String, ByVal buttonCaption As String, ByVal keepWatching As Boolean, ByVal stopSignal As ManualResetEvent)
        Dim reported As Boolean = False
        Do Until stopSignal.WaitOne(100)
            Try
                If pressDialogButton(title, buttonCaption) AndAlso Not keepWatching Then
                    Exit Do
                End If
            Catch ex As Exception
                If Not reported Then
                    shared_Error.errorReport(ex)
                    reported = True
                End If
            End Try
        Loop
    End Sub

    ''' <summary>
    ''' Presses the button captioned buttonCaption of the first top-level window whose title starts
    ''' with title; True when one was pressed.
    ''' </summary>
    Private Function pressDialogButton(ByVal title As String, ByVal buttonCaption As String) As Boolean
        Dim pressed As Boolean = False
        User32.EnumWindows(Function(hwnd As Integer, lParam As Integer) As Boolean
                               If Not windowText(hwnd).StartsWith(title) Then
                                   Return True
                               End If
                               User32.EnumChildWindows(hwnd, Function(child As Integer, l As Integer) As Boolean
                                                                 If windowText(child) <> buttonCaption Then
                                                                     Return True
                                                                 End If
                                                                 User32.SendMessage(child, User32.BM_SETSTATE, 1, 0)
                                                                 User32.SendMessage(child, User32.WM_LBUTTONDOWN, 0, 0)
                                                                 User32.SendMessage(child, User32.WM_LBUTTONUP, 0, 0)
                                                                 User32.SendMessage(child, User32.BM_SETSTATE, 1, 0)
                                                                 pressed = True
                                                                 Return False
                                                             End Function, 0)
                               Return False
                           End Function, 0)
        Return pressed
    End Function

    Private Function windowText(ByVal hwnd As Integer) As String
        Dim text As New StringBuilder(256)
        User32.GetWindowText(hwnd, text, text.Capacity)
        Return text.ToString()
    End Function

End Module
