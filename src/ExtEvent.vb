''' <summary>
''' Runs keynote maintenance work inside Revit's API context when a Revit external event is raised.
''' The caller picks the work by setting bttonClick and any inputs it needs, such as ProjectName or
''' linkSpecGUID, before raising the event. Execute refreshes the active view, stores the
''' UIApplication and dispatches on bttonClick. Most branches hook Idling so that revitidol, on
''' Revit's next idle, clears SharedBol, sets isRevitIdol and stops the title poll timer.
''' Reconciling compares the current user's keynoted elements with kn_NextGenDoc, stamps parameter
''' values, and can then show frm_reconcile and apply AuditlstToProcess.
''' </summary>
Public Class ExtEvent
    Implements Autodesk.Revit.UI.IExternalEventHandler
    ''' <summary>
    ''' Selects the branch in Execute: "isRevitIdol", "getMKElements", "getcurrentDocKN",
    ''' "orphanExRevitElements", "changeResource", "writePGUID", "reloadResource",
    ''' "reconcileElements" or "PostCommand". Any other value only logs.
    ''' </summary>
    Public bttonClick As String
    Public tView As System.Windows.Controls.TreeView
    Public btn_topbutton As System.Windows.Controls.Button
    Public WSGUIDRemoved As String
    Public clauseNo As String = vbNullString
    Public clauseTxt As String = vbNullString
    Public clausestoBeUpdatedEXTEVENT As New List(Of String)

    Public docName As String = ""
    Public changeResource As Boolean = False
    ''' <summary>
    ''' Compared by loadLinkedResource with each resource's short display name as ProjectName +
    ''' ".txt", so it must be set before a "changeResource" request.
    ''' </summary>
    Public ProjectName As String = ""
    Public exKNValues As New List(Of String)
    Public ShowResultDialog As Boolean = False
    Public AddModifyProjectSpecificSP As Boolean = False

    Public ProjectSPecificLocation As String = ""
    ''' <summary>
    ''' Set by every Execute call so that revitidol can later unhook itself from this application's
    ''' Idling event.
    ''' </summary>
    Dim sharedApp As Autodesk.Revit.UI.UIApplication

    ''' <summary>
    ''' Passed with linkDocName to setSpecGUIDtoProject by the "writePGUID" branch, so both must be
    ''' set before that request is raised.
    ''' </summary>
    Public linkSpecGUID As String = ""
    Public linkDocName As String = ""
    ''' <summary>
    ''' Created the first time a "changeResource" or "reloadResource" request needs it, then reused.
    ''' It is stopped by revitidol, by EnumWindowsProc on a title match, and at the end of the
    ''' "reloadResource" branch.
    ''' </summary>
    Public titlePollTimer As Windows.Forms.Timer = Nothing
    ''' <summary>
    ''' Polling period of titlePollTimer in milliseconds.
    ''' </summary>
    Public timer_interval As Integer = 100


    ''' <summary>
    ''' Idling handler that runs once for each time Execute hooks it, because its first step removes
    ''' it from sharedApp.Idling. The flags are set before the timer is touched, so a failure while
    ''' stopping the timer can't leave them unset. The inner Try keeps a timer failure from skipping
    ''' anything else.
    ''' </summary>
    Private Sub revitidol(sender As Object, e As Autodesk.Revit.UI.Events.IdlingEventArgs)
        Try
            RemoveHandler sharedApp.Idling, AddressOf revitidol
            SharedBol = False
            isRevitIdol = True
            Try
                If Not titlePollTimer Is Nothing Then
                    titlePollTimer.Stop()
                    titlePollTimer.Dispose()
                    titlePollTimer.Enabled = False
                End If
            Catch ex As Exception

            End Try

        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Each tick walks all top-level windows. EnumWindowsProc is called once per window and decides
    ''' whether the walk goes on.
    ''' </summary>
    Private Sub TitlePollTimer_Tick(sender As Object, e As EventArgs)
        User32.EnumWindows(AddressOf EnumWindowsProc, 0)
    End Sub

    ''' <summary>
    ''' Called by Revit on its API thread when the external event is raised. The value in bttonClick
    ''' selects the work. The first If stands alone, so "isRevitIdol" also reaches the final Else of
    ''' the ElseIf chain and logs "Finished Ext Event".
    ''' </summary>
    Public Sub Execute(app As Autodesk.Revit.UI.UIApplication) Implements Autodesk.Revit.UI.IExternalEventHandler.Execute
        Logger("in ext event")
        app.ActiveUIDocument.RefreshActiveView()
        ' Stored before any branch runs, because each AddHandler below relies on revitidol finding
        ' the same application in sharedApp.
        sharedApp = app
        If bttonClick = "isRevitIdol" Then
            isRevitIdol = True
            Logger("isRevitIdol = True")
        End If
        If bttonClick = "getMKElements" Then
            Logger("ExtEvent => getMKElements")
            'on idle make sure nothign else is running EX: Reload resource.
            AddHandler app.Idling, AddressOf revitidol


            'Remove any existing elements
            RevitMKElements.Clear()
            ' Clear empties the existing list object in place, so any other holder of that
            ' reference sees it emptied. The variable then points to the freshly read list.
            RevitMKElements = getExistingMKRevitElements()
        ElseIf bttonClick = "getcurrentDocKN" Then
            Logger("ExtEvent => getcurrentDocKN")

            AddHandler app.Idling, AddressOf revitidol

            kn_CurrentDoc.Clear()
            ' Same pattern as getMKElements: the old kn_CurrentDoc list is emptied before the
            ' variable is pointed at the new result.
            kn_CurrentDoc = SharedCode.get_KN_CurrentDoc()

        ElseIf bttonClick = "orphanExRevitElements" Then
            Logger("ExtEvent => orphanExRevitElements")
            AddHandler app.Idling, AddressOf revitidol
            ' Works on whatever RevitMKElements currently holds, so the list must be filled first,
            ' for example by a "getMKElements" request.
            orpahnClausesFromLst(app.ActiveUIDocument.Document)
        ElseIf bttonClick = "changeResource" Then
            Logger("ExtEvent => changeResource")
            AddHandler app.Idling, AddressOf revitidol
            ' RemoveHandler before AddHandler keeps Tick subscribed only once, even when the same
            ' timer is reused by several requests.
            If titlePollTimer Is Nothing Then titlePollTimer = New Windows.Forms.Timer()
            titlePollTimer.Interval = timer_interval
            RemoveHandler titlePollTimer.Tick, AddressOf TitlePollTimer_Tick
            AddHandler titlePollTimer.Tick, AddressOf TitlePollTimer_Tick
            ' A Forms timer delivers Tick through this thread's message loop. Polling therefore
            ' goes on while loadLinkedResource pumps messages, for example while its message boxes
            ' are up, and after it returns until revitidol stops it.
            titlePollTimer.Start()
            loadLinkedResource(app.ActiveUIDocument.Document)
        ElseIf bttonClick = "writePGUID" Then
            Logger("ExtEvent => writePGUID")
            AddHandler app.Idling, AddressOf revitidol
            Try
                ' Errors from writing the spec GUID are reported and not rethrown, so Revit's
                ' Idling hook above stays in place either way.
                setSpecGUIDtoProject(linkSpecGUID, linkDocName)
            Catch ex As Exception
                errorReport(ex)
            End Try

        ElseIf bttonClick = "reloadResource" Then
            Logger("ExtEvent => reloadResource")
            AddHandler app.Idling, AddressOf revitidol


            If titlePollTimer Is Nothing Then titlePollTimer = New Windows.Forms.Timer()
            titlePollTimer.Interval = timer_interval
            RemoveHandler titlePollTimer.Tick, AddressOf TitlePollTimer_Tick
            AddHandler titlePollTimer.Tick, AddressOf TitlePollTimer_Tick

            titlePollTimer.Start()
            Try
                ' The reload runs before reconciling, so reconcileElements compares elements with
                ' the freshly loaded keynote table. SharedBol is cleared here only on success;
                ' otherwise revitidol clears it at the next idle.
                reloadResource()
                reconcileElements(app.ActiveUIDocument.Document)
                SharedBol = False
            Catch ex As Exception
                errorReport(ex)
            End Try
            ' The timer is stopped right after the work, so in this branch polling covers only the
            ' reload and the reconcile.
            If Not titlePollTimer Is Nothing Then
                titlePollTimer.Stop()
                titlePollTimer.Dispose()
                titlePollTimer.Enabled = False
            End If

        ElseIf bttonClick = "reconcileElements" Then
            Logger("ExtEvent => reconcileElements")
            Try
                ' This branch does not hook Idling, so SharedBol is cleared here on both the
                ' success path and the failure path.
                reconcileElements(app.ActiveUIDocument.Document)
                SharedBol = False
            Catch ex As Exception
                errorReport(ex)
                SharedBol = False
            End Try

        ElseIf bttonClick = "PostCommand" Then
            Logger("ExtEvent => PostCommand")
            ' Opens Revit's keynoting settings, whose Reload button the out-of-date notice points to.
            app.PostCommand(Autodesk.Revit.UI.RevitCommandId.LookupPostableCommandId(Autodesk.Revit.UI.PostableCommand.KeynotingSettings))
        Else
            Logger("Finished Ext Event")
        End If
    End Sub
    ''' <summary>
    ''' EnumWindows callback: returning True asks for the next window and returning False ends the
    ''' walk. Untitled windows are skipped. For example, a window titled exactly
    ''' formapp.Application.VersionName stops the timer, sets wasReloadSucessfull to False and ends
    ''' the walk, while any other title moves on.
    ''' </summary>
    Public Function EnumWindowsProc(hwnd As Int32, lParam As Int32) As Boolean
        ' GetWindowText copies at most Capacity - 1 characters, so a title of 256 or more
        ' characters is cut to 255.
        Dim sb As New Text.StringBuilder(256)
        Dim nRet As Integer = User32.GetWindowText(hwnd, sb, sb.Capacity)

        Dim value As String = sb.ToString()
        If value.Length = 0 Then Return True

        If value = formapp.Application.VersionName Then
            titlePollTimer.Stop()
            wasReloadSucessfull = False
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Checks each element in RevitMKElements that is owned by the current user against
    ''' kn_NextGenDoc by keynote GUID. No match or a deleted match gives "Removed", status
    ''' "DuplicateWS" gives "Duplicate WS", and a different number gives the new number. Every
    ''' parameter write has its own Start and Commit, so a failing parameter rolls back only that
    ''' write. Edits go to SharedCode.get_cDoc; doc is used only for the dialog and processAuditLst.
    ''' </summary>
    Private Sub reconcileElements(ByVal doc As Autodesk.Revit.DB.Document)
        'Go through the existing MK Element List and look at current KN Elements
        'If record is not in the current kn list mark it as removed.

        Logger("In EXTEvent - Reconcile ELements")
        ' Emptied on each run, so the dialog lists only elements flagged by this run.
        mkelementsThatNeedAttention.Clear()
        ' One Transaction object is reused for many short Start/Commit or Start/RollBack pairs,
        ' and each commit is a separate undo step named "Set Keynote".
        Using t As Autodesk.Revit.DB.Transaction = New Autodesk.Revit.DB.Transaction(SharedCode.get_cDoc, "Set Keynote")
            Try
                RevitMKElements.Clear()
                ' Re-read here, so reconciling uses the model as it is now and not an older
                ' "getMKElements" snapshot.
                RevitMKElements = getExistingMKRevitElements()
                Logger("RevitMK Elements Count => " + RevitMKElements.Count.ToString)

                For Each mkel As cl_ExistingRevitElements In RevitMKElements
                    ' Elements whose OwnerName is not the current Revit user are skipped and never
                    ' written.
                    If mkel.OwnerName = formapp.Application.Username Then
                        ' The LINQ query is deferred, so both Count and the For Each below run it
                        ' over kn_NextGenDoc again.
                        Dim matchingKeynotes = (From kne In kn_NextGenDoc
                                   Where kne.KeynoteGUID = mkel.KeynoteClauseGUID Select kne)

                        If matchingKeynotes.Count = 0 Then

                            mkelementsThatNeedAttention.Add(mkel)

                            Dim el As Autodesk.Revit.DB.Element = SharedCode.get_cDoc.GetElement(mkel.ElementID)
                            Dim alreadyOrphaned As Boolean = False
                            Try
                                t.Start()
                                Dim tkcode As String = el.Parameter(Autodesk.Revit.DB.BuiltInParameter.ALL_MODEL_KEYNOTE).AsString
                                ' An element already reading "Orphaned" in any of the three
                                ' keynote parameters keeps that value. The alreadyOrphaned flag then
                                ' stops its GUID data from being overwritten with "Removed".
                                If tkcode <> "Orphaned" Then
                                    el.Parameter(Autodesk.Revit.DB.BuiltInParameter.ALL_MODEL_KEYNOTE).Set("Removed")
                                    t.Commit()
                                Else
                                    t.RollBack()
                                    alreadyOrphaned = True
                                End If

                            Catch ex As Exception
                                t.RollBack()

                            End Try
                            Try
                                t.Start()
                                Dim tkcode As String = el.Parameter(Autodesk.Revit.DB.BuiltInParameter.ALL_MODEL_KEYNOTE_PARAM).AsString
                                If tkcode <> "Orphaned" Then
                                    el.Parameter(Autodesk.Revit.DB.BuiltInParameter.ALL_MODEL_KEYNOTE_PARAM).Set("Removed")
                                    el.Parameter(Autodesk.Revit.DB.BuiltInParameter.ALL_MODEL_KEYNOTE_PARAM).Set("Removed")
                                    t.Commit()
                                Else
                                    t.RollBack()
                                    alreadyOrphaned = True
                                End If
                            Catch ex As Exception
                                t.RollBack()
                            End Try
                            Try
                                t.Start()
                                Dim tkcode As String = el.Parameter(Autodesk.Revit.DB.BuiltInParameter.ALL_MODEL_KEYNOTE_TEXT).AsString
                                If tkcode <> "Orphaned" Then
                                    el.Parameter(Autodesk.Revit.DB.BuiltInParameter.ALL_MODEL_KEYNOTE_TEXT).Set("Removed")
                                    el.Parameter(Autodesk.Revit.DB.BuiltInParameter.ALL_MODEL_KEYNOTE_TEXT).Set("Removed")
                                    t.Commit()
                                Else
                                    t.RollBack()
                                    alreadyOrphaned = True
                                End If
                            Catch ex As Exception
                                t.RollBack()
                            End Try

                            If alreadyOrphaned = False Then
                                t.Start()
                                writeElementGUIDData("", Nothing, el, "Removed", "")
                                t.Commit()
                                ' Keeps the in-memory record in step with the parameter just
                                ' written.
                                mkel.KeynoteNo = "Removed"
                            End If
                        Else
                            ' If several keynotes share the GUID, each one is processed in turn,
                            ' so the element can be written more than once and the last match's
                            ' values stay.
                            For Each kne In matchingKeynotes
                                ' A deleted keynote is checked first, so it wins over a
                                ' "DuplicateWS" status on the same entry.
                                If kne.KeynoteDeleted = True Then

                                    mkelementsThatNeedAttention.Add(mkel)


                                    Dim el As Autodesk.Revit.DB.Element = SharedCode.get_cDoc.GetElement(mkel.ElementID)
                                    Try
                                        t.Start()
                                        el.Parameter(Autodesk.Revit.DB.BuiltInParameter.ALL_MODEL_KEYNOTE).Set("Removed")
                                        t.Commit()
                                    Catch ex As Exception
                                        t.RollBack()

                                    End Try
                                    Try
                                        t.Start()
                                        el.Parameter(Autodesk.Revit.DB.BuiltInParameter.ALL_MODEL_KEYNOTE_PARAM).Set("Removed")
                                        t.Commit()
                                    Catch ex As Exception
                                        t.RollBack()
                                    End Try
                                    Try
                                        t.Start()
                                        el.Parameter(Autodesk.Revit.DB.BuiltInParameter.ALL_MODEL_KEYNOTE_TEXT).Set("Removed")
                                        t.Commit()
                                    Catch ex As Exception
                                        t.RollBack()
                                    End Try
                                    t.Start()
                                    ' Unlike the no-match case, the keynote's parent, GUID and
                                    ' text are kept while the number becomes "Removed".
                                    writeElementGUIDData(kne.KeynoteParant, kne.KeynoteGUID, el, "Removed", kne.KeynoteText)
                                    t.Commit()
                                    mkel.KeynoteNo = "Removed"

                                ElseIf kne.KeynoteStatus = "DuplicateWS" Then

                                    mkelementsThatNeedAttention.Add(mkel)


                                    Dim el As Autodesk.Revit.DB.Element = SharedCode.get_cDoc.GetElement(mkel.ElementID)

                                    Try
                                        t.Start()
                                        el.Parameter(Autodesk.Revit.DB.BuiltInParameter.ALL_MODEL_KEYNOTE).Set("Duplicate WS")
                                        t.Commit()
                                    Catch ex As Exception
                                        t.RollBack()

                                    End Try
                                    Try
                                        t.Start()
                                        el.Parameter(Autodesk.Revit.DB.BuiltInParameter.ALL_MODEL_KEYNOTE_PARAM).Set("Duplicate WS")
                                        t.Commit()
                                    Catch ex As Exception
                                        t.RollBack()
                                    End Try
                                    Try
                                        t.Start()
                                        el.Parameter(Autodesk.Revit.DB.BuiltInParameter.ALL_MODEL_KEYNOTE_TEXT).Set("Duplicate WS")
                                        t.Commit()
                                    Catch ex As Exception
                                        t.RollBack()
                                    End Try
                                    t.Start()
                                    writeElementGUIDData(kne.KeynoteParant, kne.KeynoteGUID, el, "Duplicate WS", kne.KeynoteText)
                                    t.Commit()

                                    mkel.KeynoteNo = "Duplicate WS"

                                Else
                                    ' Trailing dots are trimmed before comparing. For example,
                                    ' "4.2." and "4.2" are equal and nothing is written, while
                                    ' "4.2." and "4.3" differ and lead to a rewrite.
                                    Dim myTempmkNo As String = mkel.KeynoteNo
                                    If mkel.KeynoteNo.EndsWith(".") Then myTempmkNo = mkel.KeynoteNo.TrimEnd(".")
                                    Dim myTempkneNo As String = kne.KeynoteNo
                                    If kne.KeynoteNo.EndsWith(".") Then myTempkneNo = kne.KeynoteNo.TrimEnd(".")


                                    If myTempmkNo <> myTempkneNo Then
                                        Logger("Keynotes were fixed in the ui = > " + kne.KeynoteNo)
                                        Dim tempKNO As String = kne.KeynoteNo
                                        ' The element's own trailing-dot style is kept. With
                                        ' element "4.2." and keynote "4.3", tempKNO becomes
                                        ' "4.3.".
                                        If mkel.KeynoteNo.EndsWith(".") Then tempKNO = kne.KeynoteNo + "."

                                        Dim el As Autodesk.Revit.DB.Element = SharedCode.get_cDoc.GetElement(mkel.ElementID)

                                        Try
                                            t.Start()
                                            el.Parameter(Autodesk.Revit.DB.BuiltInParameter.ALL_MODEL_KEYNOTE).Set(tempKNO)
                                            t.Commit()
                                        Catch ex As Exception
                                            t.RollBack()

                                        End Try
                                        Try
                                            t.Start()
                                            el.Parameter(Autodesk.Revit.DB.BuiltInParameter.ALL_MODEL_KEYNOTE_PARAM).Set(tempKNO)
                                            t.Commit()
                                        Catch ex As Exception
                                            t.RollBack()
                                        End Try
                                        Try
                                            t.Start()
                                            el.Parameter(Autodesk.Revit.DB.BuiltInParameter.ALL_MODEL_KEYNOTE_TEXT).Set(tempKNO)
                                            t.Commit()
                                        Catch ex As Exception
                                            t.RollBack()
                                        End Try
                                        t.Start()
                                        writeElementGUIDData(kne.KeynoteParant, kne.KeynoteGUID, el, tempKNO, kne.KeynoteText)
                                        t.Commit()
                                        mkel.KeynoteNo = tempKNO
                                    End If
                                End If
                            Next
                        End If
                    End If
                Next
            Catch ex As Exception
                ' An exception outside the per-parameter Try blocks, such as one from
                ' writeElementGUIDData, ends the whole loop. Steps already committed stay in the
                ' model.
                Logger(ex.Message.ToString() + vbCrLf + ex.StackTrace.ToString())
                t.RollBack()
            End Try
        End Using

        ' The dialog and the audit apply only when NewReconcileClicked is set. The flag is reset
        ' afterwards in every case, so the next reconcile skips them unless it is set again.
        If NewReconcileClicked = True Then
            Logger("mkelementsThatNeedAttention.Count => " + mkelementsThatNeedAttention.Count.ToString)
            Logger("UnrelatedKNElements.Count  => " + UnrelatedKNElements.Count.ToString)
            Try
                ' The dialog opens when elements need attention, or when only UnrelatedKNElements
                ' has entries, in which case it gets an empty mkElementsLst.
                If mkelementsThatNeedAttention.Count > 0 Then
                    Logger("1 About to load form")
                    Dim frm As New frm_reconcile
                    frm.mkElementsLst = mkelementsThatNeedAttention
                    frm.doc = doc

                    ' Modal, so processAuditLst below reads AuditlstToProcess only after the
                    ' dialog has closed.
                    frm.ShowDialog()
                ElseIf UnrelatedKNElements.Count > 0 Then
                    Logger("2 About to load form")
                    Dim frm As New frm_reconcile
                    frm.mkElementsLst = mkelementsThatNeedAttention
                    frm.doc = doc

                    frm.ShowDialog()
                End If
            Catch ex As Exception
                Logger(ex.Message.ToString())
            End Try

            ' Runs whether or not the dialog was shown. The list is emptied once applied, so an
            ' audit that is cancelled or needs no dialog applies nothing.
            processAuditLst(doc)
            AuditlstToProcess.Clear()
        End If
        NewReconcileClicked = False

        Logger("finished reconcile")
    End Sub

    ''' <summary>
    ''' Applies entries of the form "elementId|choice" in one "Assign Keynote" transaction that
    ''' commits once after the loop. "12345|4.3" writes 4.3 to the keynote text and parameter of
    ''' element 12345. "12345|Remove Keynote" clears its GUID data and writes "". "12345|Leave
    ''' Unassigned" is skipped.
    ''' </summary>
    Private Sub processAuditLst(ByVal doc As Autodesk.Revit.DB.Document)
        Try
            Logger("In Process Audit List")
            Logger("Keynotes to process => " + AuditlstToProcess.Count.ToString)
            Using t As Autodesk.Revit.DB.Transaction = New Autodesk.Revit.DB.Transaction(doc, "Assign Keynote")
                t.Start()

                For Each lne As String In AuditlstToProcess
                    ' An entry with no "|" makes veArr(1) throw, which ends the loop before the
                    ' commit and is only logged.
                    Dim veArr() As String = Split(lne, "|")
                    Dim keyno As String = ""

                    If veArr(1) = "Leave Unassigned" Then
                        Continue For
                    ElseIf veArr(1) = "Remove Keynote" Then
                        keyno = ""
                    Else
                        keyno = veArr(1)
                    End If

                    ' CInt throws on a non-numeric id, with the same result as a malformed entry.
                    Dim elNo As Integer = CInt(veArr(0))
                    Dim el As Autodesk.Revit.DB.Element = doc.GetElement(New Autodesk.Revit.DB.ElementId(elNo))
                    ' Set when either keynote parameter already shows the target value. Those
                    ' elements are first set to "Audit", so the final Set writes a changed value.
                    Dim sameasCurrent As Boolean = False
                    Try
                        If el.Parameter(Autodesk.Revit.DB.BuiltInParameter.ALL_MODEL_KEYNOTE_TEXT).AsValueString = keyno Then
                            sameasCurrent = True
                        End If
                    Catch ex As Exception

                    End Try
                    Try
                        If el.Parameter(Autodesk.Revit.DB.BuiltInParameter.ALL_MODEL_KEYNOTE_PARAM).AsValueString = keyno Then
                            sameasCurrent = True
                        End If
                    Catch ex As Exception

                    End Try

                    If sameasCurrent = True Then

                        Logger("Family Keynote found is the same but connected to different spec => " + keyno)
                        ' The SubTransaction groups the temporary "Audit" writes inside the outer
                        ' transaction, and each write has its own Try so a missing parameter
                        ' doesn't stop the other.
                        Dim sTran As New Autodesk.Revit.DB.SubTransaction(doc)
                        sTran.Start()
                        Try

                            Try
                                el.Parameter(Autodesk.Revit.DB.BuiltInParameter.ALL_MODEL_KEYNOTE_TEXT).Set("Audit")
                            Catch ex As Exception

                            End Try
                            Try
                                el.Parameter(Autodesk.Revit.DB.BuiltInParameter.ALL_MODEL_KEYNOTE_PARAM).Set("Audit")
                            Catch ex As Exception

                            End Try
                        Catch ex As Exception

                        End Try
                        sTran.Commit()
                        Try
                            Logger("Changed to Temp => " + el.Parameter(Autodesk.Revit.DB.BuiltInParameter.ALL_MODEL_KEYNOTE_TEXT).AsValueString)
                        Catch ex As Exception
                            Logger(ex.Message + vbCrLf + ex.StackTrace.ToString)
                        End Try

                    End If

                    Try
                        ' An empty target, which comes from "Remove Keynote", also blanks the
                        ' element's GUID data before the parameters are set to "".
                        If keyno = "" Then
                            writeElementGUIDData("", "", el, "", "")

                        End If

                        Try
                            el.Parameter(Autodesk.Revit.DB.BuiltInParameter.ALL_MODEL_KEYNOTE_TEXT).Set(keyno)
                        Catch ex As Exception

                        End Try
                        Try
                            el.Parameter(Autodesk.Revit.DB.BuiltInParameter.ALL_MODEL_KEYNOTE_PARAM).Set(keyno)
                        Catch ex As Exception

                        End Try

                    Catch ex As Exception
                        Logger(ex.Message.ToString() + vbCrLf + ex.StackTrace.ToString)
                    End Try

                Next
                t.Commit()
            End Using
        Catch ex As Exception
            Logger(ex.Message.ToString() + vbCrLf + ex.StackTrace.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Reloads the keynote table from its current source in a "Reload" transaction. ManRefresh is
    ''' True only while the reload runs and is reset on both the success and the failure path. If
    ''' the reload throws, msgfailures stays the empty list, so the loop below logs a count of zero.
    ''' </summary>
    Private Sub reloadResource()
        Dim loadResults As New Autodesk.Revit.DB.KeyBasedTreeEntriesLoadResults
        Dim msgfailures As New List(Of Autodesk.Revit.DB.FailureMessage)
        Try
            Logger("Going to reload Reosurce.")
            ManRefresh = True
            Dim doc As Autodesk.Revit.DB.Document = SharedCode.get_cDoc()
            Dim keyynoteTable As Autodesk.Revit.DB.KeynoteTable = Autodesk.Revit.DB.KeynoteTable.GetKeynoteTable(doc)
            Using resourceLoadTransaction As Autodesk.Revit.DB.Transaction = New Autodesk.Revit.DB.Transaction(doc, "Reload")
                resourceLoadTransaction.Start()
                keyynoteTable.Reload(loadResults)
                resourceLoadTransaction.Commit()
            End Using
            msgfailures = loadResults.GetFailureMessages
            ManRefresh = False
            Logger("Sucessfully Reloaded Resource.")
        Catch ex As Exception
            ManRefresh = False
            Logger(ex.Message.ToString() + vbCrLf + ex.StackTrace.ToString)
        End Try


        Try
            Logger("Msg Failure count => " + msgfailures.Count.ToString)
            ' Load failures are only logged here; nothing is shown to the user.
            For Each msgf As Autodesk.Revit.DB.FailureMessage In msgfailures
                Logger(msgf.GetDescriptionText())
            Next
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Registers linkedDocName + ".txt" with the external resource server identified by the fixed
    ''' GUID, tagged with DBKey "1" and KeynotesDatabase.CurrentVersion. It then loads the resource
    ''' named ProjectName + ".txt" into formdoc's keynote table.
    ''' </summary>
    Private Sub loadLinkedResource(ByVal doc As Autodesk.Revit.DB.Document)
        Dim myKT As Autodesk.Revit.DB.KeynoteTable = Autodesk.Revit.DB.KeynoteTable.GetKeynoteTable(doc)
        Dim options As New Autodesk.Revit.DB.KeyBasedTreeEntriesLoadResults
        Dim loadTransaction As Autodesk.Revit.DB.Transaction
        loadTransaction = New Autodesk.Revit.DB.Transaction(doc, "Reload")
        ' A single transaction covers both registering and loading the resource. It commits at the
        ' end whatever happens, because both Try blocks below catch their errors.
        loadTransaction.Start()

        Dim externalResourceMatchOptions As New Autodesk.Revit.DB.ExternalResourceMatchOptions(Autodesk.Revit.DB.ExternalResourceTypes.BuiltInExternalResourceTypes.KeynoteTable)
        Dim erbdSave As Autodesk.Revit.DB.ExternalResourceBrowserData = New Autodesk.Revit.DB.ExternalResourceBrowserData(doc, New Guid("c0de18ec-d48b-4db5-9403-c3362db09fe9"), "/", externalResourceMatchOptions)
        Dim addintoDict As New Dictionary(Of String, String)
        Dim linkedDocName As String = ""

        Try
            Dim linkedSpecGUID As String = SharedCode.readPGUIDData(linkedDocName)

            addintoDict("DBKey") = "1"
            erbdSave.AddResource(linkedDocName + ".txt", KeynotesDatabase.CurrentVersion, addintoDict)

        Catch ex As Exception

        End Try

        Try
            Dim lres As List(Of Autodesk.Revit.DB.ExternalResourceReference) = erbdSave.GetResources
            For Each lre As Autodesk.Revit.DB.ExternalResourceReference In lres
                ' Matching uses the short display name, and only the first resource with that name
                ' is loaded before Exit For. If no name matches, nothing is loaded and the
                ' transaction still commits.
                If lre.GetResourceShortDisplayName = ProjectName + ".txt" Then
                    Dim rkt As Autodesk.Revit.DB.KeynoteTable = Autodesk.Revit.DB.KeynoteTable.GetKeynoteTable(formdoc)
                    Dim loadResults As New Autodesk.Revit.DB.KeyBasedTreeEntriesLoadResults
                    rkt.LoadFrom(lre, loadResults)

                    For Each flm As Autodesk.Revit.DB.FailureMessage In loadResults.GetFailureMessages
                        ' Each load failure opens its own blocking message box.
                        MsgBox(flm.GetDescriptionText())
                    Next
                    Exit For
                End If

            Next

        Catch ex As Exception
            errorReport(ex)
        End Try

        loadTransaction.Commit()


    End Sub

    ''' <summary>
    ''' Marks every element in RevitMKElements as "Orphaned" in one "Assign Keynote" transaction.
    ''' Its GUID data keeps the clause GUID, and the keynote text and parameter are also set. A
    ''' failing element is reported and the loop moves on; only a failure outside the per-element
    ''' Try rolls back the whole batch.
    ''' </summary>
    Private Sub orpahnClausesFromLst(ByVal doc As Autodesk.Revit.DB.Document)
        'go throuigh ExRevitELements
        'Change parameter value to Orphaned.
        Dim t As New Autodesk.Revit.DB.Transaction(doc, "Assign Keynote")
        Try

            t.Start()
            For Each mkel In RevitMKElements

                Dim el As Autodesk.Revit.DB.Element = doc.GetElement(mkel.ElementID)
                Try


                    writeElementGUIDData("Orphaned", mkel.KeynoteClauseGUID, el, "Orphaned", "Orphaned")

                    Try
                        el.Parameter(Autodesk.Revit.DB.BuiltInParameter.ALL_MODEL_KEYNOTE_TEXT).Set("Orphaned")
                    Catch ex As Exception

                    End Try
                    Try
                        el.Parameter(Autodesk.Revit.DB.BuiltInParameter.ALL_MODEL_KEYNOTE_PARAM).Set("Orphaned")
                    Catch ex As Exception

                    End Try
                Catch ex As Exception
                    errorReport(ex)
                End Try
            Next
            t.Commit()
        Catch ex2 As Exception
            t.RollBack()
        End Try
    End Sub

    ''' <summary>
    ''' Name Revit asks the handler for to identify this external event handler.
    ''' </summary>
    Public Function GetName() As String Implements Autodesk.Revit.UI.IExternalEventHandler.GetName
        Return "ExtEvent"
    End Function

    Private Sub ProcessCollectors(ByVal collector As Autodesk.Revit.DB.FilteredElementCollector, ByVal guidLst As List(Of String), ByVal test As Boolean)
        Dim elCount As Integer = 0
        Dim errCount As Integer = 0
        Dim changeCount As Integer = 0
        Dim lstReturnValues As New List(Of String)

    End Sub
End Class
