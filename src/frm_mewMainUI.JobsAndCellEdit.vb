' Runs the form's long keynote jobs on BackgroundWorker1 and starts some of them from in-place
' edits of the keynote tree. BeforeCellEdit decides whether a cell may be edited and applies the
' change to the node and its cl_kn_NextGenDoc tag. If the worker is idle, it then stores
' editedCell, editedCellGUID and BGWType and starts the worker. DoWork branches on BGWType: 0
' builds the project tree, 1 switches projects, 2 reloads the keynote table, and 3 and 4 upload an
' edited keynote and refresh the kn_NextGenDoc cache from the server reply. Revit steps go through
' handler and ExEvent, with the SharedBol flag as a handshake. Messages return as a
' "message|title" string in e.Result, which RunWorkerCompleted shows before setting the sync
' status.
Imports System.ComponentModel
Imports System.IO
Imports System.Xml
Imports DevComponents.AdvTree
Imports DevComponents.DotNetBar

Partial Public Class frm_mewMainUI

    ''' <summary>
    ''' Runs on a worker thread, so form controls are touched only through Me.Invoke, and progress
    ''' text passes through the shared progressMessageTxt field that ProgressChanged reads. On
    ''' success e.Result stays Nothing and the completion handler shows no message; every message
    ''' set here has the form "text|title".
    ''' </summary>
    Private Sub BackgroundWorker1_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles BackgroundWorker1.DoWork
        Logger("In BkGroundWorker")
        e.Result = Nothing
        If IsConnectionAvailable() = False Then
            e.Result = "You currently do not have an internet connection or the NextGen2 server is down." + vbCr + vbLf + vbCr + vbLf +
                "MasterKey will not be available until this is resolved and Revit restarted.|MasterKey Error"
            Exit Sub
        End If
        Dim idlePolls As Integer = 0
        ' Waits at most 20 polls of 100 ms, about two seconds, for isRevitIdol to turn True. For
        ' example, if Revit becomes idle before the third poll, the loop ends after about 300 ms
        ' with idlePolls at 2.
        Do Until idlePolls = 20
            Threading.Thread.Sleep(100)
            If isRevitIdol = True Then Exit Do
            idlePolls += 1
        Loop
        Logger("finished loop => " + isRevitIdol.ToString)
        If isRevitIdol = False Then
            e.Result = "You have pushed the MasterKey Refresh or Audit function." + vbCr + vbLf + vbCr + vbLf +
                "Revit cannot perform this task until you escape edit mode, as the requested task requires MasterKey to write back to your local project keynote table." + vbCr + vbLf + vbCr + vbLf +
                "To continue close this dialog and escape edit mode.|MasterKey Warning"
            ' The Refresh or Audit is not done: no later job takes its click, and the table is not in sync.
            manRefreshBtnClick = False
            NewReconcileClicked = False
            wasReloadSucessfull = False
            Exit Sub
        End If

        ' BGWType is set by whoever starts the worker and selects one job per run. A value outside
        ' 0 to 4 does nothing here but still reaches the completion handler.
        If BGWType = 0 Then 'Build Project Tree
            progressMessageTxt = "Connecting to NextGen Server."
            BackgroundWorker1.ReportProgress(0)
            If NxtGenListofProjects Is Nothing Then
                buildProjectTree(getProjectListFromNextGen(True), False)
            Else
                buildProjectTree(NxtGenListofProjects, False)
            End If

        ElseIf BGWType = 1 Then  'Switch Projects
            Try
                Dim SpecNode = AdvTree_SpecList.SelectedNode

                ' SpecNode is the selected node and ProjectNode its parent. Their texts and
                ' SpecNode.Tag feed the link, download and read steps below. If nothing is
                ' selected, an exception is raised and the Catch reports it.
                Dim ProjectNode = SpecNode.Parent

                Dim i As Integer = 0

                progressMessageTxt = "Checking exisiting Elements in Revit."
                BackgroundWorker1.ReportProgress(0)
                ' Handshake used for every Revit step: set SharedBol True, name the job in
                ' handler.bttonClick, raise the event, then sleep in 100 ms steps until SharedBol
                ' reads False again. Each step therefore ends before the next is queued, and the
                ' wait has no time limit.
                SharedBol = True  'retrive MK Elements from Revit 
                handler.bttonClick = "getMKElements"
                ExEvent.Raise()
                i = 0
                Do Until SharedBol = False
                    Threading.Thread.Sleep(100)
                    i = i + 1
                Loop

                doYouHavePermissiontoEditRevitElements()
                ' Orphaning is requested only when the previous step left elements in
                ' RevitMKElements. With none, this step and its wait are skipped.
                If RevitMKElements.Count > 0 Then
                    progressMessageTxt = "Orphaning existing Revit Elements."
                    BackgroundWorker1.ReportProgress(0)
                    SharedBol = True
                    handler.bttonClick = "orphanExRevitElements"
                    ExEvent.Raise()
                    i = 0
                    Do Until SharedBol = False
                        Threading.Thread.Sleep(100)
                        i = i + 1
                    Loop
                End If

                progressMessageTxt = "Writing Project GUID."
                BackgroundWorker1.ReportProgress(0)
                SharedBol = True
                ' linkDocName is "Project - Spec" with the search highlight markup removed from both
                ' names.
                handler.linkSpecGUID = CStr(SpecNode.Tag)
                handler.linkDocName = removeSeachFormat(ProjectNode.Text) & " - " & removeSeachFormat(SpecNode.Text)
                handler.bttonClick = "writePGUID"
                ExEvent.Raise()
                i = 0
                Do Until SharedBol = False
                    Threading.Thread.Sleep(100)
                    i = i + 1
                Loop

                progressMessageTxt = "Connecting to NextGen server."
                BackgroundWorker1.ReportProgress(0)
                ' As on a switch, a failed download shows a message and leaves no keynotes and the
                ' table out of sync, and a good one brings the table in sync; the remaining steps
                ' still run.
                If downloadNextGenProjectKN(SpecNode.Tag) = True Then
                    progressMessageTxt = "Reading Masterspec Keynotes."
                    BackgroundWorker1.ReportProgress(0)
                    kn_NextGenDoc = get_KN_NextGenDoc(SpecNode.Tag)
                    wasReloadSucessfull = True
                Else
                    MsgBox("Failed")
                    kn_NextGenDoc = New List(Of cl_kn_NextGenDoc)
                    wasReloadSucessfull = False
                End If
                Dim rvtPGUIDName As String = ""
                readPGUIDData(rvtPGUIDName)

                ' The name read back by readPGUIDData is shown in LabelX1 on the UI thread and is
                ' also the name handed to changeResource below.
                Me.Invoke(Sub() LabelX1.Text = rvtPGUIDName)
                ' The resource is changed only while the table counts as in sync, as after a good
                ' download above.
                If wasReloadSucessfull = True Then
                    progressMessageTxt = "Changing Resource."
                    BackgroundWorker1.ReportProgress(0)
                    SharedBol = True
                    handler.ProjectName = rvtPGUIDName
                    handler.bttonClick = "changeResource"
                    ExEvent.Raise()

                    'check if event has finished
                    i = 0
                    Do Until SharedBol = False
                        Threading.Thread.Sleep(100)
                        i = i + 1
                    Loop
                End If
                ' Recolours on the UI thread from the wasReloadSucessfull value set by the
                ' download step.
                Me.Invoke(Sub() setBackColour())
                progressMessageTxt = "Reconciling Revit Elements."
                BackgroundWorker1.ReportProgress(0)
                ' Reconcile runs on every switch, including after a failed download that left
                ' kn_NextGenDoc empty.
                SharedBol = True  'Reconcile Elements
                handler.bttonClick = "reconcileElements"

                ExEvent.Raise()
                i = 0
                Do Until SharedBol = False
                    Threading.Thread.Sleep(100)
                    i = i + 1
                Loop
            Catch ex As Exception
                MsgBox(ex.Message.ToString & ex.StackTrace.ToString)
            End Try
        ElseIf BGWType = 2 Then   'Reload KN table
            Logger("In BKWKWER 2")
            Try
                ' A manual refresh always reloads. Otherwise the reload runs only when the
                ' bAutoReloadKNTable4 setting is on; with it off, the table is marked out of sync
                ' and recoloured without reloading. Clearing manRefreshBtnClick makes the next
                ' non-manual run fall back to the setting.
                If manRefreshBtnClick = True Then
                    Logger("Manual refresh")
                    reloadKNTable()
                    Logger("Finsihed Reload KN Table")
                    manRefreshBtnClick = False
                Else
                    If My.Settings.bAutoReloadKNTable4 Then
                        reloadKNTable()
                        manRefreshBtnClick = False
                    Else
                        wasReloadSucessfull = False
                        Me.Invoke(Sub() setBackColour())
                    End If
                End If
            Catch ex As Exception
                MsgBox(ex.Message.ToString & ex.StackTrace.ToString)
            End Try
        ElseIf BGWType = 3 Or BGWType = 4 Then  'Upload KN to NG Server
            progressMessageTxt = "Uploading Keynote to NextGen Server."
            BackgroundWorker1.ReportProgress(0)
            ' editedCell is the keynote's text cell, stored by BeforeCellEdit before the worker
            ' started. Its parent is the keynote node and its grandparent is the clause or
            ' "project keynotes" node. If the XML cannot be created, the job ends with no result
            ' message.
            Dim orginalCell = editedCell
            If createCBICustomXMLData(orginalCell, readPGUIDData(""), Nothing) = True Then
                If uploadloadCBIKNInfo() = True Then
                    Dim editedKN As cl_kn_NextGenDoc
                    Dim parentKN = orginalCell.Parent.Parent
                    Dim parentKNMK As cl_kn_NextGenDoc = parentKN.Tag
                    Dim knNode = orginalCell.Parent
                    editedKN = knNode.Tag

                    Dim parentKNGUID = CType(parentKN.Tag, cl_kn_NextGenDoc).KeynoteGUID

                    Dim xmlDoc As New Xml.XmlDocument
                    ' This Revit instance's files live under Temp\masterKey\ followed by
                    ' RevitInstanceGUID with spaces replaced by '*'. CBIKeyNoteReturn.xml in that
                    ' folder holds the reply to the upload.
                    Dim tempDir As String = My.Computer.FileSystem.SpecialDirectories.Temp & "\masterKey\" & RevitInstanceGUID.Replace(" ", "*")
                    ' The cached specification lacks this change, so the next switch to the
                    ' project downloads it again.
                    File.Delete(tempDir & "\full_" & readPGUIDData("") & ".xml")

                    Dim keyNoteCusotm As New List(Of cl_kn_NextGenDoc)
                    xmlDoc.Load(tempDir + "\CBIKeyNoteReturn.xml")
                    ' Only the first Specification node is read. Its DateUpdated becomes both the
                    ' server and the local timestamp, so the two match after this upload. With no
                    ' such node, both keep their old values.
                    Dim keyNoteNodeList As XmlNodeList = xmlDoc.DocumentElement.SelectNodes("/SynchKeynotesUpResponse/SynchKeynotesUp/Specification")
                    For Each keyNote As XmlNode In keyNoteNodeList
                        mk_ServerSideDataUpdated = keyNote.SelectSingleNode("DateUpdated").InnerText
                        mk_LocalSideDataUpdated = mk_ServerSideDataUpdated
                        Exit For
                    Next


                    ' The name is lowercased before the comparison, so any casing of "Project
                    ' Keynotes" selects the custom-keynote branch.
                    If parentKN.Name.ToLower = "project keynotes" Then
                        Try
                            keyNoteNodeList = xmlDoc.DocumentElement.SelectNodes("/SynchKeynotesUpResponse/SynchKeynotesUp/Keynotes_Custom/Keynote_Custom")
                            For Each keyNote As XmlNode In keyNoteNodeList
                                ' This match ignores case, while the cache lookup further down
                                ' compares KeynoteNo exactly.
                                If keyNote.SelectSingleNode("KeynoteID_Custom").InnerText.ToLower = editedKN.KeynoteNo.ToLower Then
                                    Dim keyN As New cl_kn_NextGenDoc
                                    keyN.KeynoteGUID = keyNote.SelectSingleNode("KeynoteGUID_Custom").InnerText
                                    ' The number is stored in uppercase, and ID is given the same
                                    ' value.
                                    keyN.KeynoteNo = keyNote.SelectSingleNode("KeynoteID_Custom").InnerText.ToUpper
                                    keyN.ID = keyN.KeynoteNo
                                    keyN.KeynoteParant = txtFormater("Project Keynotes")
                                    keyN.KeynoteText = txtFormater(keyNote.SelectSingleNode("KeynoteText_Custom").InnerText)
                                    keyN.KeynoteType = "UserCustom"
                                    keyN.KeynoteDeleted = keyNote.SelectSingleNode("IsDeleted_Custom").InnerText
                                    keyN.PersonModifiedGUID = keyNote.SelectSingleNode("PeopleGUID_UpdatedBy_Custom").InnerText
                                    keyN.dateModified = keyNote.SelectSingleNode("DateLastUpdated_Custom").InnerText
                                    ' The node first takes the fresh object built from the reply.
                                    ' If the number is already cached, the node is switched to the
                                    ' cached entry with the same GUID instead.
                                    knNode.Tag = keyN
                                    ' If the number is already cached, only the deleted flag of
                                    ' the entry with the same GUID is updated, the node keeps that
                                    ' entry, and the scan over the response stops. Otherwise the
                                    ' new keynote is appended and the scan goes on.
                                    Dim sameNumberKNs = (From kn2 In kn_NextGenDoc Where kn2.KeynoteNo = editedKN.KeynoteNo Select kn2)
                                    If sameNumberKNs.Count > 0 Then
                                        For Each kn2 As cl_kn_NextGenDoc In sameNumberKNs
                                            If kn2.KeynoteGUID = editedKN.KeynoteGUID Then
                                                kn2.KeynoteDeleted = keyNote.SelectSingleNode("IsDeleted_Custom").InnerText
                                                knNode.Tag = kn2
                                                Exit For
                                            End If
                                        Next
                                        Exit For
                                    Else
                                        kn_NextGenDoc.Add(keyN)
                                    End If
                                End If
                            Next
                        Catch ex As Exception
                            ' Any parsing error lands here and the rest of this scan is dropped,
                            ' but the tree refresh below still runs. For example, a missing child
                            ' element makes SelectSingleNode return Nothing, and reading InnerText
                            ' then throws.
                            errorReport(ex)
                        End Try

                    Else
                        ' Only the clause whose ClauseGUID equals the parent node's KeynoteGUID is
                        ' read. All of its Keynotes children are collected into keyNoteCusotm, and
                        ' the search stops at the first match.
                        keyNoteNodeList = xmlDoc.DocumentElement.SelectNodes("/SynchKeynotesUpResponse/SynchKeynotesUp/Specification/WorkSections/WorkSection/Clauses/Clause")
                        For Each keyNote As XmlNode In keyNoteNodeList
                            If keyNote.SelectSingleNode("ClauseGUID").InnerText = parentKNGUID Then
                                For Each keyNoteP As XmlNode In keyNote.SelectSingleNode("Keynotes")
                                    Dim keyN As New cl_kn_NextGenDoc
                                    keyN.KeynoteGUID = keyNoteP.SelectSingleNode("KeynoteGUID").InnerText
                                    keyN.KeynoteNo = txtFormater(keyNoteP.SelectSingleNode("KeynoteID_Masterspec").InnerText)
                                    keyN.ID = keyN.KeynoteNo
                                    ' Each entry is tied to the clause through the clause's
                                    ' KeynoteNo, which the removal below matches on.
                                    keyN.KeynoteParant = parentKNMK.KeynoteNo
                                    keyN.KeynoteText = txtFormater(keyNoteP.SelectSingleNode("KeynoteText").InnerText)
                                    keyN.KeynoteType = "CBICustom"
                                    keyN.KeynoteDeleted = keyNoteP.SelectSingleNode("IsDeleted").InnerText
                                    keyN.dateModified = keyNoteP.SelectSingleNode("DateLastUpdated").InnerText
                                    keyN.PersonModifiedGUID = keyNoteP.SelectSingleNode("PeopleGUID_UpdatedBy").InnerText
                                    keyNoteCusotm.Add(keyN)
                                Next
                                Exit For
                            End If
                        Next

                        ' Replaces the clause's cached children as a whole. Every entry whose
                        ' KeynoteParant equals the clause number is removed, walking backward so
                        ' RemoveAt shifts no unvisited item, then the reply's list is appended.
                        ' Example: cache [X(04), Y(05), Z(04)] for clause 04 and reply [Z', W']
                        ' gives [Y, Z', W']. If the reply has no matching clause, the clause's
                        ' entries are only removed.
                        For i = kn_NextGenDoc.Count - 1 To 0 Step -1
                            If kn_NextGenDoc(i).KeynoteParant = parentKNMK.KeynoteNo Then
                                kn_NextGenDoc.RemoveAt(i)
                            End If
                        Next
                        For Each kn2 In keyNoteCusotm
                            kn_NextGenDoc.Add(kn2)
                        Next
                    End If
                    ' Tree nodes belong to the UI thread, so the parent is collapsed and expanded
                    ' again there once the cache has changed.
                    Me.Invoke(Sub()
                                  parentKN.Collapse()
                                  parentKN.Expand()
                              End Sub)
                Else
                    ' Split into message and title by the completion handler.
                    e.Result = "The keynote could not be uploaded to the NextGen server.|MasterKey Error"
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Removes only these exact lowercase highlight tags, so other casings stay. Example: "&lt;font
    ''' color='blue'&gt;&lt;b&gt;Tower&lt;/b&gt;&lt;/font&gt; A" becomes "Tower A".
    ''' </summary>
    Private Function removeSeachFormat(str As String) As String
        str = str.Replace("<font color='blue'><b>", "")
        str = str.Replace("</b></font>", "")
        Return str
    End Function

    ''' <summary>
    ''' Runs on the UI thread for each ReportProgress call. The percentage is always 0 and is not
    ''' used. The text shown is whatever progressMessageTxt holds when this event runs.
    ''' </summary>
    Private Sub BackgroundWorker1_ProgressChanged(sender As Object, e As System.ComponentModel.ProgressChangedEventArgs) Handles BackgroundWorker1.ProgressChanged
        ProgressBarX1.Text = progressMessageTxt
        ProgressBarX1.ProgressType = DevComponents.DotNetBar.eProgressItemType.Marquee
    End Sub

    Private Sub BackgroundWorker1_RunWorkerCompleted(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles BackgroundWorker1.RunWorkerCompleted
        ' killSuppressProcess runs unless suppressKill is True.
        If suppressKill = False Then
            killSuppressProcess()
        End If
        If e.Result IsNot Nothing Then
            ' Each result string set in DoWork holds exactly one '|'. For example,
            ' "...restarted.|MasterKey Error" yields the message and the title "MasterKey Error".
            Dim resultParts() As String = Split(CStr(e.Result), "|")
            MsgBox(resultParts(0), MsgBoxStyle.OkOnly, resultParts(1))
        End If
        ProgressBarX1.ProgressType = DevComponents.DotNetBar.eProgressItemType.Standard
        ProgressBarX1.Value = 100
        ' Types 3 and 4 reload the Revit keynote table whether or not the upload set an error
        ' result.
        If BGWType = 3 Then
            reloadrevitKNTable()
            ProgressBarX1.Text = "Keynote Sucessfully uploaded"
        ElseIf BGWType = 4 Then
            reloadrevitKNTable()
            ProgressBarX1.Text = "Keynote Sucessfully uploaded"
        ElseIf BGWType = 1 Then
            ' After a project switch, the second tab is selected and tab2Click is called.
            SuperTabControl1.SelectedTab = SuperTabItem2
            tab2Click(False, True)
        ElseIf BGWType = 2 Then
            ' OutofSync.txt in the instance folder acts as a marker. If it exists, the table is
            ' flagged out of sync and the file is deleted, so each marker is acted on once. This
            ' path uses RevitInstanceGUID without the '*' substitution the upload branch applies.
            If File.Exists(My.Computer.FileSystem.SpecialDirectories.Temp & "\masterKey\" & RevitInstanceGUID & "\OutofSync.txt") Then
                wasReloadSucessfull = False
                File.Delete(My.Computer.FileSystem.SpecialDirectories.Temp & "\masterKey\" & RevitInstanceGUID & "\OutofSync.txt")
            End If
        Else
            ProgressBarX1.Text = "Operation completed"
        End If
        ' Resets the bar for every job and replaces any text set above, so the bar ends at 0 with
        ' "MasterKey Ready…" unless the sync check below applies.
        ProgressBarX1.ProgressType = DevComponents.DotNetBar.eProgressItemType.Standard
        ProgressBarX1.Value = 0
        ProgressBarX1.Text = "MasterKey Ready…"
        ' Out-of-sync state left by any job recolours the form and replaces the text with the
        ' warning.
        If wasReloadSucessfull = False Then
            setBackColour()
            ProgressBarX1.Text = "Revit is NOT in sync with MasterKey - Click for more Information..."
        End If
    End Sub


    ''' <summary>
    ''' Decides, before the in-place editor opens, whether and how a cell is edited; setting
    ''' e.Cancel keeps the editor closed. The dialog and link paths apply their change in code and
    ''' still cancel. Only text cells under a parent that is not UserRoot reach the in-place editor.
    ''' </summary>
    Private Sub AdvTree_KNTree_BeforeCellEdit(sender As Object, e As CellEditEventArgs) Handles AdvTree_KNTree.BeforeCellEdit
        ' The connection is checked only while the cached flag is False. When it comes back, the
        ' flag is set and Timer_RefreshCheck is started again.
        If internetConnectionAvaiable = False Then
            If IsConnectionAvailable() = False Then
                e.Cancel = True
                Exit Sub
            Else
                internetConnectionAvaiable = True
                Timer_RefreshCheck.Start()
            End If
        End If
        ' Cleared at the start of every edit; only the Add path further down sets it True again.
        SharedBol = False
        Dim parentKN As Node = Nothing
        Dim parentKNData As cl_kn_NextGenDoc
        ' Editable cells sit on keynote nodes under a clause. A top-level node, which has no node
        ' above it, or any error while reaching that clause cancels the edit.
        Try
            parentKN = e.Cell.Parent.Parent
        Catch ex As Exception
            e.Cancel = True
            Exit Sub
        End Try
        If parentKN Is Nothing Then
            e.Cancel = True
            Exit Sub
        End If
        parentKNData = parentKN.Tag
        ' Under a parent with empty KeynoteText, only the Reinstate and Add Keynote links may go
        ' on. The empty branches let those two through, and every other cell is cancelled.
        If parentKNData.KeynoteText = "" Then
            If e.Cell.Text.StartsWith("<font color='blue'><u>  Reinstate") Then
            ElseIf e.Cell.Text.StartsWith("<font color='blue'><u><i>Add Keynote") Then
            Else
                e.Cancel = True
                Exit Sub
            End If
        End If
        ' While MaskedTextBoxAdv1 holds any text, only cells starting with the blue " - " prefix
        ' may be edited.
        If MaskedTextBoxAdv1.Text <> "" Then
            If e.Cell.Text.StartsWith("<font color='blue'> - ") = False Then
                e.Cancel = True
                Exit Sub
            End If
        End If
        ' A blue or orange " - " prefix marks a keynote's text cell.
        If e.Cell.Text.StartsWith("<font color='blue'> - ") Or e.Cell.Text.StartsWith("<font color=""#FC973D""> - ") Then
            If parentKNData.KeynoteType <> "UserRoot" Then
                ' The markup is stripped so the editor opens on plain text, and the edit is not
                ' cancelled. Example: "<font color='blue'> - <b>Wall</b></font>" becomes "Wall".
                e.Cell.Text = e.Cell.Text.Replace("<font color='blue'> - ", "")
                e.Cell.Text = e.Cell.Text.Replace("<font color='red'>", "")
                e.Cell.Text = e.Cell.Text.Replace("<b>", "")
                e.Cell.Text = e.Cell.Text.Replace("<i>", "")
                e.Cell.Text = e.Cell.Text.Replace("</b>", "")
                e.Cell.Text = e.Cell.Text.Replace("</i>", "")
                e.Cell.Text = e.Cell.Text.Replace("<FONT COLOR='BLUE'> - ", "")
                e.Cell.Text = e.Cell.Text.Replace("<font color=""#FC973D""> - ", "")
                e.Cell.Text = e.Cell.Text.Replace("<FONT COLOR=""#FC973D""> - ", "")
                e.Cell.Text = e.Cell.Text.Replace("</font>", "")
                e.Cell.Text = e.Cell.Text.Replace("</FONT>", "")
            Else
                Dim exsitngKeynotes As New List(Of String)
                Dim editKNfrm As New frm_editKN
                ' Cells(1) holds the number and Cells(2) the text. Both lose their colour and red
                ' emphasis tags to give plain values for the dialog, and "&&" in the text becomes
                ' "&".
                Dim keynoteString As String = e.Cell.Parent.Cells(1).Text.Replace("<font color='blue'>", "")
                keynoteString = keynoteString.Replace("<FONT COLOR='BLUE'>", "")
                keynoteString = keynoteString.Replace("<font color=""#FC973D"">", "")
                keynoteString = keynoteString.Replace("<FONT COLOR=""#FC973D"">", "")
                keynoteString = keynoteString.Replace("</font>", "")
                keynoteString = keynoteString.Replace("</FONT>", "")
                keynoteString = keynoteString.Replace("<font color='red'><b><i>", "")
                keynoteString = keynoteString.Replace("</i></b>", "")

                Dim keynoteTextString As String = e.Cell.Parent.Cells(2).Text.Replace("<font color='blue'> - ", "")
                keynoteTextString = keynoteTextString.Replace("<FONT COLOR='BLUE'> - ", "")
                keynoteTextString = keynoteTextString.Replace("<font color=""#FC973D""> - ", "")
                keynoteTextString = keynoteTextString.Replace("<FONT COLOR=""#FC973D""> - ", "")
                keynoteTextString = keynoteTextString.Replace("</font>", "")
                keynoteTextString = keynoteTextString.Replace("</FONT>", "")
                keynoteTextString = keynoteTextString.Replace("<font color='red'><b><i>", "")
                keynoteTextString = keynoteTextString.Replace("</i></b>", "")
                keynoteTextString = keynoteTextString.Replace("&&", "&")
                ' The keynote's own current number is left out of the list passed to the dialog.
                For Each knn In kn_NextGenDoc
                    If knn.KeynoteNo <> keynoteString Then
                        exsitngKeynotes.Add(knn.KeynoteNo)
                    End If
                Next
                Dim editKN As String = editKNfrm.editKN(keynoteString, keynoteTextString, exsitngKeynotes, "Edit Specification Keynote", False, False)
                ' Nothing from the dialog means it was cancelled, and the edit is cancelled with
                ' it.
                If editKN IsNot Nothing Then
                    ' The dialog returns "number*text". If there is no '*', the text stays empty.
                    ' Everything after the first '*' is the text.
                    Dim splitKN() As String = Split(editKN, "*", 2)
                    Dim keyNote As String = splitKN(0)
                    Dim keyNoteText As String = ""
                    Try
                        keyNoteText = splitKN(1)
                    Catch ex As Exception
                    End Try
                    ' The node is updated in code, so the in-place edit is cancelled.
                    e.Cancel = True
                    Dim editNode = e.Cell.Parent
                    editNode.Name = keyNote
                    Dim cel As Cell = editNode.Cells(1)
                    Dim celT As Cell = editNode.Cells(2)
                    cel.Text = keyNote
                    celT.Text = " - " & keyNoteText
                    cel.Editable = True
                    celT.Editable = True
                    Dim editNodeData As cl_kn_NextGenDoc = editNode.Tag
                    ' The tag's own keynote is edited, as the menu's Edit does, so the cached
                    ' entry takes the new number and text.
                    editNodeData.KeynoteNo = keyNote
                    editNodeData.KeynoteText = keyNoteText
                    editNodeData.KeynoteParant = parentKN.Name
                    editNodeData.KeynoteType = "UserCustom"
                    ' editedSpecKN keeps the node that was just edited.
                    editedSpecKN = editNode

                    ' When the worker is already busy, nothing is queued and this request is not
                    ' run; the running job's cell and type are left as they are.
                    If BackgroundWorker1.IsBusy <> True Then
                        editedCell = celT
                        editedCellGUID = editNodeData.KeynoteGUID
                        BGWType = 4
                        BackgroundWorker1.RunWorkerAsync()
                    End If

                Else
                    e.Cancel = True
                    Exit Sub
                End If

            End If
        Else

            ' The Reinstate link removes the silver strike-through markup from the number and text
            ' cells and applies the change in code.
            If e.Cell.Text = "<font color='blue'><u>  Reinstate</u></font>" Then
                e.Cell.Parent.Cells(2).Text = e.Cell.Parent.Cells(2).Text.Replace("<font color='silver'><i><strike> - ", "")
                e.Cell.Parent.Cells(2).Text = e.Cell.Parent.Cells(2).Text.Replace("</strike></i></font>", "")
                e.Cell.Parent.Cells(1).Text = e.Cell.Parent.Cells(1).Text.Replace("<font color='silver'><i><strike>", "")
                e.Cell.Parent.Cells(1).Text = e.Cell.Parent.Cells(1).Text.Replace("</strike></i></font>", "")
                e.Cancel = True
                Dim deletedKN As cl_kn_NextGenDoc = e.Cell.Parent.Tag
                ' The new tag copies GUID, number, parent, text and type, with KeynoteDeleted set
                ' to False. dateModified and PersonModifiedGUID are not copied. Replacing the tag
                ' leaves the old object as it was.
                Dim reinstatedKN As New cl_kn_NextGenDoc
                reinstatedKN.KeynoteDeleted = False
                reinstatedKN.KeynoteGUID = deletedKN.KeynoteGUID
                reinstatedKN.KeynoteNo = deletedKN.KeynoteNo
                reinstatedKN.KeynoteParant = deletedKN.KeynoteParant
                reinstatedKN.KeynoteText = deletedKN.KeynoteText
                reinstatedKN.KeynoteType = deletedKN.KeynoteType
                e.Cell.Parent.Tag = reinstatedKN
                ' editedCell must be set before RunWorkerAsync, because the upload branch reads it
                ' and its two parents. It is set only when the worker is free to run this job.
                Dim textCell = e.Cell.Parent.Cells(2)
                setNodeInfoDeleted(e.Cell.Parent, False)
                ' After setNodeInfoDeleted, the Reinstate link cell itself is removed from the
                ' node.
                e.Cell.Parent.Cells.Remove(e.Cell)

                If BackgroundWorker1.IsBusy <> True Then
                    editedCell = textCell
                    editedCellGUID = reinstatedKN.KeynoteGUID
                    BGWType = 3
                    BackgroundWorker1.RunWorkerAsync()
                End If
            Else
                ' Set True on every path that is neither a text cell nor Reinstate, including a
                ' plain open of the Add Keynote cell.
                SharedBol = True
                ' Under a UserRoot parent, the Add cell opens the Add dialog, which gets every
                ' cached number because the new keynote has none yet.
                If parentKNData.KeynoteType = "UserRoot" Then
                    Dim exsitngKeynotes As New List(Of String)
                    For Each KnM In kn_NextGenDoc
                        exsitngKeynotes.Add(KnM.KeynoteNo)
                    Next
                    Dim editKNfrm As New frm_editKN
                    Dim editKN As String = editKNfrm.editKN(Nothing, Nothing, exsitngKeynotes, "Add Specification Keynote", False, True)
                    If editKN IsNot Nothing Then
                        ' Same "number*text" split as the edit dialog: no '*' leaves the text
                        ' empty, and everything after the first '*' is the text.
                        Dim splitKN() As String = Split(editKN, "*", 2)
                        Dim keyNote As String = splitKN(0)
                        Dim keyNoteText As String = ""
                        Try
                            keyNoteText = splitKN(1)
                        Catch ex As Exception
                        End Try
                        e.Cancel = True
                        Dim newNode As New Node
                        newNode.Name = keyNote
                        Dim cel As Cell = New Cell
                        Dim celT As Cell = New Cell
                        cel.Text = keyNote
                        celT.Text = ""
                        ' With no text the cell stays empty; otherwise it gets the " - " prefix
                        ' that marks text cells.
                        If keyNoteText <> "" Then
                            celT.Text = " - " & keyNoteText
                        End If
                        cel.Editable = True
                        celT.Editable = True
                        newNode.Cells.Add(cel)
                        newNode.Cells.Add(celT)
                        Dim newKN As New cl_kn_NextGenDoc
                        newKN.KeynoteNo = keyNote
                        newKN.KeynoteText = keyNoteText
                        newKN.KeynoteParant = parentKN.Name
                        newKN.KeynoteType = "UserCustom"
                        ' A fresh GUID identifies the new keynote in the upload and in
                        ' editedCellGUID.
                        newKN.KeynoteGUID = Guid.NewGuid.ToString
                        newNode.Tag = newKN
                        formatNodeTxt(newNode, "")
                        ' Inserting before the parent's last child keeps that child in last place.
                        ' This needs the parent to have at least one child, since an empty parent
                        ' gives index -1.
                        parentKN.Nodes.Insert(parentKN.Nodes.Count - 1, newNode)
                        If BackgroundWorker1.IsBusy <> True Then
                            ' After the node's own first cell, the two added cells sit at indexes
                            ' 1 and 2, so Cells(2) is celT. This matches the layout the edit path
                            ' reads.
                            editedCell = newNode.Cells(2)
                            editedCellGUID = newKN.KeynoteGUID
                            BGWType = 3
                            BackgroundWorker1.RunWorkerAsync()
                        End If
                    Else
                        e.Cancel = True
                        Exit Sub
                    End If
                Else
                    ' Only the Add Keynote cell opens empty; a keynote's text cell left plain by an
                    ' earlier edit opens on its own text.
                    If e.Cell.Name = "new" Then e.Cell.Text = ""
                End If
            End If

        End If
    End Sub

End Class
