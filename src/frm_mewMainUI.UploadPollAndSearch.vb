' Handles keynote editing, deletion, background polling and search in the main form's keynote
' tree. Edits and deletions change the cl_kn_NextGenDoc held in a node's Tag. They then set the
' shared editedCell and editedCellGUID fields and BGWType 3 before starting BackgroundWorker1, and
' createCBICustomXMLData reads editedCellGUID when it writes the single-keynote XML file.
' Timer_RefreshCheck starts BackgroundWorker2, which compares the server's update date with
' mk_LocalSideDataUpdated and downloads the full keynote list when they differ; its completion
' handler then adopts the new date and reloads the tree. Search rebuilds the tree from
' kn_NextGenDoc with matching keynotes and their ancestors.
Imports Autodesk.Revit.DB
Imports DevComponents.DotNetBar
Imports System.ComponentModel
Imports System.Xml


Partial Public Class frm_mewMainUI

    ''' <summary>
    ''' Writes one keynote, nested under its specification, worksection and clause, to
    ''' CBIkeyNoteUpload.xml in the temp folder for this Revit instance. Returns True once the file
    ''' is written and False on any exception. If keynoteCell is Nothing it also returns False, the default
    ''' Boolean result.
    ''' </summary>
    Private Function createCBICustomXMLData(ByVal keynoteCell As DevComponents.AdvTree.Cell, ByVal SpecGUID As String, ByVal editedNode As DevComponents.AdvTree.Node) As Boolean
        Try
            If Not IsNothing(keynoteCell) Then
                Dim isUserDefined As Boolean = False
                ' The cell's node is the keynote, its parent is the clause and the clause's parent
                ' is the worksection. The keynote data and the clause GUID come from those nodes'
                ' Tag objects, so each must hold a cl_kn_NextGenDoc, or the outer Catch reports
                ' the error and returns False.
                Dim keynoteNode As DevComponents.AdvTree.Node = keynoteCell.Parent
                Dim editedNodeData As cl_kn_NextGenDoc = keynoteNode.Tag
                Dim clauseNode As DevComponents.AdvTree.Node = keynoteNode.Parent
                Dim worksectionNode As DevComponents.AdvTree.Node = clauseNode.Parent

                Dim nodeWorksectionGUID As String = ""
                ' If the worksection node's Tag can't be read as a cl_kn_NextGenDoc, the keynote
                ' is marked as user defined and the worksection GUID is written as an empty
                ' string.
                Try
                    Dim worksectionData As cl_kn_NextGenDoc = worksectionNode.Tag
                    nodeWorksectionGUID = worksectionData.KeynoteGUID
                Catch ex As Exception
                    isUserDefined = True
                End Try

                Dim clauseData As cl_kn_NextGenDoc = clauseNode.Tag
                Dim nodeClauseGUID As String = clauseData.KeynoteGUID

                'Setting up the XMLExport settings.
                Dim writerSettings As XmlWriterSettings = New XmlWriterSettings With {
                    .Indent = True
                }

                'Get the temp location 
                Dim loc_Temp_masterKey As String = My.Computer.FileSystem.SpecialDirectories.Temp & "\masterKey\" & SharedVars.RevitInstanceGUID.Replace(" ", "*")

                'Creating the CSI XML File.
                Using writer As XmlWriter = XmlWriter.Create(loc_Temp_masterKey & "\CBIkeyNoteUpload.xml", writerSettings)
                    writer.WriteStartDocument()
                    writer.WriteStartElement("Specification")
                    writer.WriteElementString("SpecGUID", SpecGUID)
                    writer.WriteStartElement("WorkSections")
                    writer.WriteStartElement("WorkSection")
                    writer.WriteElementString("WorkSectionGUID", nodeWorksectionGUID)
                    writer.WriteStartElement("Clauses")
                    writer.WriteStartElement("Clause")
                    writer.WriteElementString("ClauseGUID", nodeClauseGUID)
                    writer.WriteStartElement("Keynotes")
                    writer.WriteStartElement("Keynote")
                    ' The GUID comes from the shared editedCellGUID field that the caller set
                    ' before starting BackgroundWorker1, not from the editedNode argument. An
                    ' empty value, as for a cell named "new", gets a fresh GUID.
                    If editedCellGUID <> "" Then
                        writer.WriteElementString("KeynoteGUID", editedCellGUID)
                    Else
                        writer.WriteElementString("KeynoteGUID", System.Guid.NewGuid.ToString)
                    End If
                    ' The field is cleared right after use, so a later write that finds no GUID
                    ' set creates a new keynote GUID instead of reusing this one.
                    editedCellGUID = ""

                    ' KeynoteID is filled only for user-defined keynotes; for all others the
                    ' element is written empty next to the GUIDs.
                    If isUserDefined = False Then
                        writer.WriteElementString("KeynoteID", "")
                    Else
                        writer.WriteElementString("KeynoteID", editedNodeData.KeynoteNo)
                    End If
                    ' Text in the tree holds doubled ampersands, so each && is collapsed to one
                    ' before writing; XmlWriter escapes the remaining & itself.
                    writer.WriteElementString("KeynoteText", editedNodeData.KeynoteText.Replace("&&", "&"))
                    ' The timestamp is taken in UTC but formatted with the current culture's
                    ' default date pattern.
                    writer.WriteElementString("DateLastUpdated_Client", System.DateTime.UtcNow.ToString)
                    writer.WriteElementString("PeopleGUID_UpdatedBy_Client", SharedVars.mk_UserGUID)
                    ' A deleted keynote is still written, flagged inactive, so a deletion goes
                    ' through the same file as an edit.
                    If editedNodeData.KeynoteDeleted = True Then
                        writer.WriteElementString("IsActive", "false")
                    Else
                        writer.WriteElementString("IsActive", "true")
                    End If

                    ' These seven end calls close Keynote, Keynotes, Clause, Clauses, WorkSection,
                    ' WorkSections and Specification, in that order.
                    writer.WriteEndElement()
                    writer.WriteEndElement()
                    writer.WriteEndElement()
                    writer.WriteEndElement()
                    writer.WriteEndElement()
                    writer.WriteEndElement()
                    writer.WriteEndElement()

                    writer.WriteEndDocument()
                End Using
                Return True
            End If
        Catch ex As Exception
            errorReport(ex)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Used to send the edited CBI Custom Keynote and User Edited Keynote to NextGen as well as to create the CBI Custom keynote.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub AdvTree_KNTree_AfterCellEditComplete(sender As Object, e As DevComponents.AdvTree.CellEditEventArgs) Handles AdvTree_KNTree.AfterCellEditComplete
        ' The edited cell's node is the keynote, and its parent's Tag decides what happens; only
        ' edits directly under a Clause node are handled.
        Dim editedNode As DevComponents.AdvTree.Node = e.Cell.Parent
        Dim editedNodeParent As DevComponents.AdvTree.Node = editedNode.Parent
        Dim parentData As cl_kn_NextGenDoc = editedNodeParent.Tag
        If parentData.KeynoteType = "Clause" Then
            ' A cell named "new" is a keynote just typed in. It gets a fresh cl_kn_NextGenDoc with
            ' an empty GUID, which later makes createCBICustomXMLData generate a GUID.
            If e.Cell.Name = "new" Then

                Dim CBIKNDoc As New cl_kn_NextGenDoc
                CBIKNDoc.KeynoteText = e.Cell.Text
                CBIKNDoc.KeynoteGUID = ""

                editedNode.Tag = CBIKNDoc
            Else
                'KeyNoteText
                editedNode.Cells(2).Text = txtFormater(editedNode.Cells(2).Text)
                Dim UserCustomKNDoc As cl_kn_NextGenDoc = editedNode.Tag
                UserCustomKNDoc.KeynoteText = editedNode.Cells(2).Text
            End If
            ' BGWType 3 is set before every upload start in this file. If BackgroundWorker1 is
            ' already busy, no second run is queued, and the running job keeps its cell and GUID.
            If BackgroundWorker1.IsBusy <> True Then
                ' For a new keynote the edited cell itself is recorded; otherwise the text cell at
                ' index 2 is. The GUID is read after the Tag was replaced above, so it is empty
                ' for new keynotes.
                editedCell = If(e.Cell.Name = "new", e.Cell, editedNode.Cells(2))
                editedCellGUID = CType(editedNode.Tag, cl_kn_NextGenDoc).KeynoteGUID
                BGWType = 3
                BackgroundWorker1.RunWorkerAsync()
            End If

        End If
    End Sub


    ''' <summary>
    ''' Runs on a worker thread. It checks connectivity and the project GUID, then downloads a small
    ''' update-check file and compares its DateUpdated with the last date applied locally. The full
    ''' keynote download happens only when the dates differ.
    ''' </summary>
    Private Sub BackgroundWorker2_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles BackgroundWorker2.DoWork

        ' ischecking starts False and is passed to the small download; unless that call sets it to
        ' True, the refresh timer is stopped at the end of this run.
        Dim ischecking As Boolean
        e.Result = Nothing
        If SharedCode.IsConnectionAvailable() = True Then
            Dim PGUID As String
            Dim noData As String = ""
            PGUID = SharedCode.readPGUIDData(noData)

            If PGUID IsNot Nothing Then

                Dim loc_Temp_masterKey As String = My.Computer.FileSystem.SpecialDirectories.Temp & "\masterKey\" & SharedVars.RevitInstanceGUID.Replace(" ", "*")

                If SharedCode.downloadNextGenProjectKNSmall(PGUID, ischecking) = True Then

                    ' The check file is read from the per-instance temp folder under a name that
                    ' contains the project GUID. Its date is kept in a form field that the
                    ' completion handler compares again.
                    Dim updatedCheck As XElement = XElement.Load(loc_Temp_masterKey & "\updatedCheck-" & PGUID & ".xml")
                    mk_ServerSideDataUpdated = updatedCheck.Element("DateUpdated").Value


                    ' Example: local date "A" and server date "B" lead to a full download and a
                    ' rebuilt kn_NextGenDoc; the completion handler then sees that B differs from
                    ' A, adopts B and reloads. Equal dates skip both steps.
                    If mk_ServerSideDataUpdated <> mk_LocalSideDataUpdated Then
                        If SharedCode.downloadNextGenProjectKN(PGUID) = True Then
                            kn_NextGenDoc = SharedCode.get_KN_NextGenDoc(PGUID)
                        Else
                            ' Not counted as the new version, so the next poll downloads again.
                            ' The old copy now sits beside the new date, so it is dropped and a
                            ' switch back to the project downloads it too.
                            mk_ServerSideDataUpdated = mk_LocalSideDataUpdated
                            If IO.File.Exists(loc_Temp_masterKey & "\full_" & PGUID & ".xml") Then IO.File.Delete(loc_Temp_masterKey & "\full_" & PGUID & ".xml")
                        End If
                    End If


                End If
                If ischecking = False Then
                    Timer_RefreshCheck.Stop()
                End If

            End If

        End If

    End Sub

    ''' <summary>
    ''' Runs on the UI thread after each poll. A pending sync-with-central flag is used up once: the
    ''' reload is marked successful, the colours and link icon are updated, the tab is reloaded and
    ''' the progress bar is reset.
    ''' </summary>
    Private Sub BackgroundWorker2_RunWorkerCompleted(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles BackgroundWorker2.RunWorkerCompleted
        If SharedVars.syncedWithCentral = True Then
            SharedVars.wasReloadSucessfull = True
            setBackColour()
            SharedVars.syncedWithCentral = False


            tab2Click(True, True)
            ProgressBarX1.ProgressType = eProgressItemType.Standard
            ProgressBarX1.Value = 0
            ProgressBarX1.Text = "MasterKey Ready…"


        End If


        ' In the code shown, DoWork sets the server date and puts it back to the local date when a
        ' full download fails. So the dates differ here only after a successful download, or when
        ' the server date was set elsewhere, as with the "OutOfDate" marker from
        ' ButtonItem1_Click.
        If mk_ServerSideDataUpdated <> mk_LocalSideDataUpdated Then
            mk_LocalSideDataUpdated = mk_ServerSideDataUpdated
            tab2Click(True, False)
            reloadrevitKNTable()
        End If
    End Sub


    ''' <summary>
    ''' Chooses the tree's expand background colour: orange after a failed reload, the window colour
    ''' otherwise.
    ''' </summary>
    Private Sub setBackColour()

        If wasReloadSucessfull = False Then
            AdvTree_KNTree.ExpandBackColor = Color.FromArgb(252, 151, 61)
        Else
            AdvTree_KNTree.ExpandBackColor = Color.FromKnownColor(KnownColor.Window)
        End If
        ' While a document is opening, the colour is forced to the window colour and DocOpening
        ' lasts for two calls: the first call sets SharedBol, the second clears both flags.
        If DocOpening = True Then
            AdvTree_KNTree.ExpandBackColor = Color.FromKnownColor(KnownColor.Window)
            If SharedBol = False Then
                SharedBol = True
            Else
                DocOpening = False
                SharedBol = False
            End If
        End If
        ' The link button is shown only for workshared documents, with an intact or broken link
        ' image depending on the reload result. Any exception raised here is swallowed.
        Try
            If SharedVars.formdoc.IsWorkshared Then

                Btn_Linked.Visible = True
                If wasReloadSucessfull = True Then
                    Btn_Linked.Image = My.Resources.link
                Else
                    Btn_Linked.Image = My.Resources.link_break
                End If
            Else
                Btn_Linked.Visible = False


            End If
        Catch ex As Exception

        End Try

    End Sub


    ''' <summary>
    ''' Downloads the full keynote list for the current project. If the download fails,
    ''' kn_NextGenDoc keeps its old contents, and the table and palette refreshes run in either
    ''' case.
    ''' </summary>
    Private Sub SplitBtn_Refresh_Click_1(sender As Object, e As EventArgs)

        Dim PGUID As String
        Dim noData As String = ""
        PGUID = SharedCode.readPGUIDData(noData)

        If PGUID IsNot Nothing Then
            If SharedCode.downloadNextGenProjectKN(PGUID) = True Then
                kn_NextGenDoc.Clear()
                kn_NextGenDoc = SharedCode.get_KN_NextGenDoc(PGUID)
            End If

        End If

        ' getExpandedNodes is called before refreshKBPalletteNew, and
        ' refreshCurrentlyExpandedNodes after it, the same order ButtonItem1_Click uses.
        reloadrevitKNTable()
        getExpandedNodes()
        refreshKBPalletteNew()
        refreshCurrentlyExpandedNodes()


    End Sub
    ''' <summary>
    ''' A one-shot reset: the timer stops itself after putting the progress bar back to its idle
    ''' state.
    ''' </summary>
    Private Sub Timer_Status_Tick(sender As Object, e As EventArgs) Handles Timer_Status.Tick
        ProgressBarX1.ProgressType = eProgressItemType.Standard
        ProgressBarX1.Value = 0
        ProgressBarX1.Text = "MasterKey Ready…"
        Timer_Status.Stop()

    End Sub

    ''' <summary>
    ''' Project search: a non-empty box rebuilds the project tree with the True flag, and an empty
    ''' box leaves the tree unchanged; clearing rebuilds it with False.
    ''' </summary>
    Private Sub MaskedTextBoxAdv2_ButtonCustomClick(sender As Object, e As EventArgs) Handles MaskedTextBoxAdv2.ButtonCustomClick
        If MaskedTextBoxAdv2.Text <> "" Then
            buildProjectTree(NxtGenListofProjects, True)
        End If
    End Sub

    Private Sub MaskedTextBoxAdv2_ButtonClearClick(sender As Object, e As CancelEventArgs) Handles MaskedTextBoxAdv2.ButtonClearClick
        MaskedTextBoxAdv2.Text = ""
        buildProjectTree(NxtGenListofProjects, False)

    End Sub

    Private Sub MaskedTextBoxAdv1_ButtonCustomClick_1(sender As Object, e As EventArgs) Handles MaskedTextBoxAdv1.ButtonCustomClick
        If MaskedTextBoxAdv1.Text <> "" Then

            ' Searching is set here and cleared again by the clear button.
            Searching = True
            searchKN()


        End If
    End Sub

    ''' <summary>
    ''' Builds the search view in two passes. The first pass adds every match, and through
    ''' createPnode its missing ancestors, to the tree so that FindNodeByName can find them. The
    ''' tree is then emptied and only root-level nodes are added back, with getChildNodes called on
    ''' each.
    ''' </summary>
    Private Sub searchKN()
        AdvTree_KNTree.Nodes.Clear()
        Dim searchTxt As String = MaskedTextBoxAdv1.Text
        searchNodes = New List(Of DevComponents.AdvTree.Node)

        ' Matching is a case-insensitive substring test on the number or the text. For example,
        ' "con" matches a keynote numbered "A10" whose text is "Concrete".
        Dim results = kn_NextGenDoc.Where(Function(x) x.KeynoteNo.ToLower.Contains(searchTxt.ToLower) Or x.KeynoteText.ToLower.Contains(searchTxt.ToLower))

        For Each r In results
            Dim n As New DevComponents.AdvTree.Node

            n.Name = r.KeynoteNo
            Dim numberCell As New DevComponents.AdvTree.Cell
            numberCell.Text = r.KeynoteNo
            Dim textCell As New DevComponents.AdvTree.Cell
            ' The text cell is empty when the keynote has no text; otherwise it is prefixed with "
            ' - ", the same as in createPnode.
            textCell.Text = ""
            If r.KeynoteText <> "" Then
                textCell.Text = " - " & r.KeynoteText
            End If

            numberCell.Editable = False
            n.Cells.Add(numberCell)
            n.Cells.Add(textCell)
            n.Tag = r
            n.Tooltip = r.KeynoteNo & " - " & r.KeynoteText
            formatNodeTxt(n, "")

            ' searchNodes collects both the matches and the ancestors created for them, and it is
            ' the source for the second pass, not the tree.
            searchNodes.Add(n)
            AdvTree_KNTree.Nodes.Add(n)

            ' If a match's parent number is not yet a node name in the tree, createPnode adds that
            ' parent and climbs further up.
            If parentNodeExists(n) = False Then
                createPnode(n)
            End If
        Next

        AdvTree_KNTree.Nodes.Clear()

        For Each sn In searchNodes
            Dim nodeData As cl_kn_NextGenDoc = sn.Tag

            ' A node counts as root level when its parent is "Root" or empty; nodes with any other
            ' parent are not added here directly.
            If nodeData.KeynoteParant = "Root" Or nodeData.KeynoteParant = "" Then
                AdvTree_KNTree.Nodes.Add(sn)
                If MaskedTextBoxAdv1.Text <> "" Then
                    colourSearchNode(sn, False)
                End If

                getChildNodes(sn)
            End If
        Next

        AdvTree_KNTree.ExpandAll()

    End Sub


    ''' <summary>
    ''' Returns the node's Tag data and copies its GUID, number, text and parent number into the
    ''' ByRef arguments.
    ''' </summary>
    Private Function getNodeInfo(n As DevComponents.AdvTree.Node, ByRef nGUID As String, ByRef nValue As String, ByRef nTxt As String,
                                 ByRef nParent As String) As cl_kn_NextGenDoc
        Dim nodeData As cl_kn_NextGenDoc = n.Tag

        nGUID = nodeData.KeynoteGUID
        nValue = nodeData.KeynoteNo
        nTxt = nodeData.KeynoteText
        nParent = nodeData.KeynoteParant
        Return nodeData
    End Function

    ''' <summary>
    ''' The parent is looked up by node name, which searchKN and createPnode set to the keynote
    ''' number. So a parent counts as present only once a node with that exact name is in the tree.
    ''' </summary>
    Private Function parentNodeExists(n As DevComponents.AdvTree.Node) As Boolean

        Dim nodeData As cl_kn_NextGenDoc = n.Tag

        Dim pKeynote As DevComponents.AdvTree.Node = AdvTree_KNTree.FindNodeByName(nodeData.KeynoteParant)
        If pKeynote Is Nothing = True Then
            Return False
        Else
            Return True
        End If


    End Function
    ''' <summary>
    ''' Adds a node for each keynote whose number equals the child's parent number, ignoring case,
    ''' and recurses while each new node's parent is missing. Example: a child B10.20 with parent
    ''' B10, whose own parent is Root, adds B10; no keynote is numbered "root", so the climb stops
    ''' there.
    ''' </summary>
    Private Sub createPnode(cNode As DevComponents.AdvTree.Node)

        Dim cnodeData As cl_kn_NextGenDoc = cNode.Tag

        Dim nParent As String = cnodeData.KeynoteParant
        Dim results = kn_NextGenDoc.Where(Function(x) x.KeynoteNo.ToLower.Equals(nParent.ToLower))

        For Each r In results
            Dim n As New DevComponents.AdvTree.Node

            n.Name = r.KeynoteNo
            Dim numberCell As New DevComponents.AdvTree.Cell
            numberCell.Text = r.KeynoteNo
            Dim textCell As New DevComponents.AdvTree.Cell
            textCell.Text = ""
            If r.KeynoteText <> "" Then
                textCell.Text = " - " & r.KeynoteText
            End If

            numberCell.Editable = False
            n.Cells.Add(numberCell)
            n.Cells.Add(textCell)
            n.Tag = r
            n.Tooltip = r.KeynoteNo & " - " & r.KeynoteText
            formatNodeTxt(n, "")

            searchNodes.Add(n)
            AdvTree_KNTree.Nodes.Add(n)

            If parentNodeExists(n) = False Then
                createPnode(n)
            End If
        Next

    End Sub

    ''' <summary>
    ''' Clearing the search resets the flag and lets refreshKBPalletteNew rebuild the normal tree.
    ''' </summary>
    Private Sub MaskedTextBoxAdv1_ButtonClearClick_1(sender As Object, e As CancelEventArgs) Handles MaskedTextBoxAdv1.ButtonClearClick
        MaskedTextBoxAdv1.Text = ""
        Searching = False

        refreshKBPalletteNew()
    End Sub

    ''' <summary>
    ''' Sets the deleted flag on every entry in kn_NextGenDoc that shares the node's number,
    ''' compared exactly and case-sensitively, so all duplicates under one number are flagged
    ''' together.
    ''' </summary>
    Private Sub setNodeInfoDeleted(n As DevComponents.AdvTree.Node, isDeleted As Boolean)

        Dim myNodeData As cl_kn_NextGenDoc = n.Tag

        Dim sameNumberKNs = kn_NextGenDoc.Where(Function(e) e.KeynoteNo = myNodeData.KeynoteNo)

        For Each kn In sameNumberKNs
            kn.KeynoteDeleted = isDeleted
        Next

    End Sub

    ''' <summary>
    ''' For a CBICustom keynote, sets the deleted flag on the node's data and on all entries with
    ''' its number, strips the blue markup from the text cell and reformats the node. If
    ''' BackgroundWorker1 is idle, it then starts a BGWType 3 run.
    ''' </summary>
    Private Sub ButtonItem4_Click_1(sender As Object, e As EventArgs)

        Dim selNode As DevComponents.AdvTree.Node = Nothing
        selNode = AdvTree_KNTree.SelectedNode
        If Not selNode Is Nothing Then
            Dim nodeData As cl_kn_NextGenDoc = selNode.Tag
            If nodeData.KeynoteType = "CBICustom" Or nodeData.KeynoteType = "UserCustom" Then
                'delete here.

                If nodeData.KeynoteType = "CBICustom" Then
                    nodeData.KeynoteDeleted = True
                    ' Removes the blue opening tag together with its " - " prefix, and the closing
                    ' tag, from the text cell before formatNodeTxt is called.
                    selNode.Cells(2).Text = selNode.Cells(2).Text.Replace("<font color='blue'> - ", "")
                    selNode.Cells(2).Text = selNode.Cells(2).Text.Replace("</font>", "")

                    setNodeInfoDeleted(selNode, True)

                    formatNodeTxt(selNode, "")
                    If BackgroundWorker1.IsBusy <> True Then
                        editedCell = selNode.Cells(2)
                        editedCellGUID = nodeData.KeynoteGUID
                        BGWType = 3
                        BackgroundWorker1.RunWorkerAsync()
                    End If

                End If


            Else

                MessageBox.Show("You must first select a Clause Keynote or Specification Keynote to delete.", "No Keynote Selected.", MessageBoxButtons.OK, MessageBoxIcon.Error)

            End If


        Else
            MessageBox.Show("You must first select a Clause Keynote or Specification Keynote to delete.", "No Keynote Selected.", MessageBoxButtons.OK, MessageBoxIcon.Error)

        End If


    End Sub

    ''' <summary>
    ''' The dialog is modal, so the timer restarts only after the dialog closes, using the refresh
    ''' setting in seconds; for example, 30 becomes a 30000 ms interval.
    ''' </summary>
    Private Sub ButtonItem3_Click_1(sender As Object, e As EventArgs) Handles ButtonItem3.Click
        Dim settingsForm As New frm_settings
        settingsForm.ShowDialog()

        'Only want the refresh at this point.
        Timer_RefreshCheck.Stop()
        Timer_RefreshCheck.Interval = My.Settings.iRefreshFocus4 * 1000
        Timer_RefreshCheck.Start()
    End Sub

    ''' <summary>
    ''' Calls the spec export service, saves the reply to a file and closes the client. A failure
    ''' shows the message and then the stack trace, and "done" appears either way.
    ''' </summary>
    Private Sub TestExportToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles TestExportToolStripMenuItem.Click

        MsgBox("here")
        Try

            Dim NextGenClient As New MKSvr.SpecDocExportClient
            Dim ProjectDataBrkDwn As XElement = NextGenClient.GetSpecDocList("tester@mail.example", "<password>", "", "1", "MKVerNo1", "RevitVerNo1", "WinVerNo1")
            ProjectDataBrkDwn.Save("c:\temp\MKProjLst.xml")
            NextGenClient.Close()
        Catch ex As Exception
            MsgBox(ex.Message.ToString)
            MsgBox(ex.StackTrace.ToString)

        End Try

        MsgBox("done")

    End Sub

    ''' <summary>
    ''' Full manual refresh. handler.bttonClick is set before ExEvent.Raise, so the value is in
    ''' place when the event is raised. The project list is fetched again, and wasReloadSucessfull
    ''' ends True only if the keynote download succeeds.
    ''' </summary>
    Private Sub ButtonItem1_Click(sender As Object, e As EventArgs) Handles ButtonItem1.Click

        SharedCode.Logger("refresh button clicked.")

        isRevitIdol = False
        handler.bttonClick = "isRevitIdol"

        ExEvent.Raise()

        SharedCode.getProjectListFromNextGen(False)
        manRefreshBtnClick = True
        wasReloadSucessfull = False
        Dim PGUID As String
        Dim noData As String = ""
        PGUID = SharedCode.readPGUIDData(noData)

        SharedCode.Logger("Project guid => " & PGUID)

        If PGUID IsNot Nothing Then
            If SharedCode.downloadNextGenProjectKN(PGUID) = True Then
                SharedCode.Logger("Downloaded Project")
                wasReloadSucessfull = True
                kn_NextGenDoc.Clear()
                kn_NextGenDoc = SharedCode.get_KN_NextGenDoc(PGUID)
            End If

        End If

        ' The expanded-node state is read before the palette rebuild, and
        ' refreshCurrentlyExpandedNodes runs after it.
        getExpandedNodes()
        SharedCode.Logger("Finished getting expanded nodes.")
        refreshKBPalletteNew()
        SharedCode.Logger("Finished refresh KB Pallette.")
        refreshCurrentlyExpandedNodes()
        ' The marker lasts only until a poll reads the real server date. If that poll cannot read
        ' it, the completion handler copies "OutOfDate" into the local date and reloads, and the
        ' next successful check then finds a mismatch and downloads the full list.
        mk_ServerSideDataUpdated = "OutOfDate"
        reloadrevitKNTable()

    End Sub

    Private Sub DeleteToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles DeleteToolStripMenuItem.Click


        ' A connection that was marked lost is checked again first. If it is back, the flag is set
        ' and polling restarts; otherwise the delete is dropped without a message.
        If internetConnectionAvaiable = False Then
            If SharedCode.IsConnectionAvailable = True Then
                internetConnectionAvaiable = True
                Timer_RefreshCheck.Start()
            Else
                Exit Sub
            End If
        End If


        Dim selNode As DevComponents.AdvTree.Node = Nothing
        selNode = AdvTree_KNTree.SelectedNode
        If Not selNode Is Nothing Then
            Dim nodeData As cl_kn_NextGenDoc = selNode.Tag
            ' CBICustom and UserCustom keynotes take the same steps: the flag is set on the node
            ' and on all entries with its number, the blue markup is removed, the node is
            ' reformatted, and a BGWType 3 run starts if BackgroundWorker1 is idle.
            If nodeData.KeynoteType = "CBICustom" Or nodeData.KeynoteType = "UserCustom" Then
                'delete here.

                If nodeData.KeynoteType = "CBICustom" Then
                    nodeData.KeynoteDeleted = True
                    selNode.Cells(2).Text = selNode.Cells(2).Text.Replace("<font color='blue'> - ", "")
                    selNode.Cells(2).Text = selNode.Cells(2).Text.Replace("</font>", "")

                    setNodeInfoDeleted(selNode, True)

                    formatNodeTxt(selNode, "")
                    If BackgroundWorker1.IsBusy <> True Then
                        editedCell = selNode.Cells(2)
                        editedCellGUID = nodeData.KeynoteGUID
                        BGWType = 3
                        BackgroundWorker1.RunWorkerAsync()
                    End If
                Else
                    nodeData.KeynoteDeleted = True
                    selNode.Cells(2).Text = selNode.Cells(2).Text.Replace("<font color='blue'> - ", "")
                    selNode.Cells(2).Text = selNode.Cells(2).Text.Replace("</font>", "")

                    setNodeInfoDeleted(selNode, True)

                    formatNodeTxt(selNode, "")
                    If BackgroundWorker1.IsBusy <> True Then
                        editedCell = selNode.Cells(2)
                        editedCellGUID = nodeData.KeynoteGUID
                        BGWType = 3
                        BackgroundWorker1.RunWorkerAsync()
                    End If

                End If

            Else

                MessageBox.Show("You must first select a Clause Keynote or Specification Keynote to delete.", "No Keynote Selected.", MessageBoxButtons.OK, MessageBoxIcon.Error)

            End If


        Else
            MessageBox.Show("You must first select a Clause Keynote or Specification Keynote to delete.", "No Keynote Selected.", MessageBoxButtons.OK, MessageBoxIcon.Error)

        End If

    End Sub


    Private Sub Timer_RefreshCheck_Tick(sender As Object, e As EventArgs) Handles Timer_RefreshCheck.Tick


        ' The interval is read again from the settings on each tick unless revitVer is "2016", so
        ' a settings change takes effect from the next tick.
        If revitVer <> "2016" Then
            Timer_RefreshCheck.Interval = My.Settings.iRefreshFocus4 * 1000
        End If


        ' Polling happens only while the tab named SuperTabItem2 is selected, and a tick that
        ' finds BackgroundWorker2 busy is skipped rather than queued.
        If SuperTabControl1.SelectedTab.Name = "SuperTabItem2" Then

            If BackgroundWorker2.IsBusy <> True Then
                BackgroundWorker2.RunWorkerAsync()

            End If
        End If

    End Sub

    ''' <summary>
    ''' Edits the selected keynote through frm_editKN, after the same connection check as the delete
    ''' menu.
    ''' </summary>
    Private Sub ToolStripMenuItem3_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItem3.Click


        If internetConnectionAvaiable = False Then
            If SharedCode.IsConnectionAvailable = True Then
                internetConnectionAvaiable = True
                Timer_RefreshCheck.Start()
            Else
                Exit Sub
            End If
        End If


        Dim selNode As DevComponents.AdvTree.Node
        selNode = AdvTree_KNTree.SelectedNode
        If selNode Is Nothing Then Exit Sub

        ' Cells(1) holds the number and Cells(2) the text, the order in which searchKN and
        ' createPnode add them after the node's first cell.
        Dim editedKeyNoteValue As DevComponents.AdvTree.Cell = selNode.Cells(2)
        Dim editedKeynoteName As DevComponents.AdvTree.Cell = selNode.Cells(1)

        ' Replace is case-sensitive, so each tag is removed in both its lower-case and upper-case
        ' spelling, including the blue, hex-coloured and red bold italic forms; in the text cell
        ' the " - " after the opening tag is removed too.
        Dim Keynote As String = selNode.Cells(1).Text.Replace("<font color='blue'>", "")
        Keynote = Keynote.Replace("<FONT COLOR='BLUE'>", "")
        Keynote = Keynote.Replace("<font color=""#FC973D"">", "")
        Keynote = Keynote.Replace("<FONT COLOR=""#FC973D"">", "")

        Keynote = Keynote.Replace("</font>", "")
        Keynote = Keynote.Replace("</FONT>", "")
        Keynote = Keynote.Replace("<font color='red'><b><i>", "")
        Keynote = Keynote.Replace("</i></b>", "")

        Dim KeynoteText As String = selNode.Cells(2).Text.Replace("<font color='blue'> - ", "")
        KeynoteText = KeynoteText.Replace("<FONT COLOR='BLUE'> - ", "")
        KeynoteText = KeynoteText.Replace("<font color=""#FC973D""> - ", "")
        KeynoteText = KeynoteText.Replace("<FONT COLOR=""#FC973D""> - ", "")

        KeynoteText = KeynoteText.Replace("</font>", "")
        KeynoteText = KeynoteText.Replace("</FONT>", "")
        ' Doubled ampersands are collapsed to single ones before the text is passed to the editor.
        KeynoteText = KeynoteText.Replace("&&", "&")

        KeynoteText = KeynoteText.Replace("<font color='red'><b><i>", "")
        KeynoteText = KeynoteText.Replace("</i></b>", "")
        'Editing custom CBI and User Keynotes..
        Dim editKN As New frm_editKN
        Dim results As String = Nothing
        Dim nodeData As cl_kn_NextGenDoc = selNode.Tag
        ' For a UserCustom keynote the editor receives every other keynote number in
        ' kn_NextGenDoc, duplicates included. Any other keynote passes Nothing instead of that
        ' list, with a different title and True as the fifth argument.
        If nodeData.KeynoteType = "UserCustom" Then
            Dim nList As New List(Of String)
            For Each kn In kn_NextGenDoc
                If kn.KeynoteNo <> Keynote Then
                    nList.Add(kn.KeynoteNo)
                End If
            Next
            results = editKN.editKN(Keynote, KeynoteText, nList, "Edit Custom Keynote", False, False)

        Else
            results = editKN.editKN(Keynote, KeynoteText, Nothing, "Edit CBI Keynote", True, False)
        End If

        If Not results Is Nothing Then
            ' The editor returns "number*text". For example, "A10*Concrete" gives A10 and
            ' Concrete. A star inside the text stays in result(1). Nothing means the edit was
            ' cancelled.
            Dim result() As String = Split(results, "*", 2)
            Dim newKNNumber As String = result(0)
            Dim newKNText As String = result(1)

            ' The new number and text go into the Tag data, into the node name that parent lookups
            ' use, and into both cells.
            Dim nData As cl_kn_NextGenDoc = selNode.Tag
            nData.KeynoteText = newKNText
            nData.KeynoteNo = newKNNumber
            selNode.Name = newKNNumber

            editedKeyNoteValue.Text = newKNText
            editedKeynoteName.Text = newKNNumber

            ' The text cell is then reformatted, and the formatted text and the number cell are
            ' copied back into the Tag, so the Tag ends up holding the displayed form.
            selNode.Cells(2).Text = txtFormater(selNode.Cells(2).Text)

            Dim UserCustomKNDoc2 As cl_kn_NextGenDoc = selNode.Tag

            UserCustomKNDoc2.KeynoteText = selNode.Cells(2).Text
            UserCustomKNDoc2.KeynoteNo = selNode.Cells(1).Text

            ' As with deletion, the run starts only if BackgroundWorker1 is idle.
            If BackgroundWorker1.IsBusy <> True Then
                editedCell = selNode.Cells(2)
                editedCellGUID = UserCustomKNDoc2.KeynoteGUID
                BGWType = 3
                BackgroundWorker1.RunWorkerAsync()
            End If

        End If
    End Sub

End Class
