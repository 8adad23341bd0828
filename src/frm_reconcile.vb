' Lets the user pair Revit elements with keynotes from kn_NextGenDoc, then hands the chosen
' pairings back through AuditlstToProcess. Load adds one grid row per element in mkElementsLst and
' UnrelatedKNElements, tagging each with its ElementId, and then builds the keynote tree.
' Double-clicking a tree node runs assignKeynotes, which writes that choice into column 3 of every
' checked row and turns the row's Tag into an "id|choice" string. Tree children are built lazily
' in BeforeExpand, each time replacing a placeholder child node. Button1 copies every
' string-tagged row whose choice is not "Leave Unassigned" into AuditlstToProcess and closes the
' form.
Imports Autodesk.Revit.DB
Imports DevComponents.AdvTree
Imports DevComponents.DotNetBar.SuperGrid

Public Class frm_reconcile
    ''' <summary>
    ''' Load iterates this list, so the caller must set it before the form loads; if it is Nothing,
    ''' the For Each throws.
    ''' </summary>
    Public mkElementsLst As List(Of cl_ExistingRevitElements)
    Private selNode As Node
    Public doc As Autodesk.Revit.DB.Document
    ''' <summary>
    ''' Declared without a type, so it holds a Boolean as Object. It turns True once assignKeynotes
    ''' has changed at least one checked row, and Button1 reads it to decide whether to ask about
    ''' closing with no changes.
    ''' </summary>
    Dim keynotesAssigned = False

    Private Sub frm_reconcile_Load(sender As Object, e As EventArgs) Handles Me.Load
        Logger("Starting Reconcile Form")
        ' Each element becomes one row of four cells: an empty first cell, the display name, the
        ' current keynote and the pending choice, which starts as "Leave Unassigned". With
        ' FamilyName "Door", ElementName "900x2100" and Cat "Doors", the name reads "Door -
        ' 900x2100 (Doors)". With an empty family, it reads "900x2100 (Doors)".
        For Each item In mkElementsLst
            Dim newrow As GridRow
            If item.FamilyName = "" Then
                newrow = New GridRow("", item.ElementName & " (" & item.Cat & ")", item.KeynoteNo, "Leave Unassigned")
            Else
                newrow = New GridRow("", item.FamilyName & " - " & item.ElementName & " (" & item.Cat & ")", item.KeynoteNo, "Leave Unassigned")
            End If

            SuperGridControl1.PrimaryGrid.Rows.Add(newrow)
            ' The row just added is the last one in the collection. Its Tag stays an ElementId
            ' until assignKeynotes replaces it with a string, and Button1 tells assigned rows from
            ' untouched ones by that type.
            Dim grdRow = SuperGridControl1.PrimaryGrid.Rows.Cast(Of GridRow).Last
            grdRow.Tag = item.elementID
        Next
        ' Unrelated elements get rows of the same layout, so assignKeynotes and Button1 treat both
        ' groups the same way.
        For Each unrelated In UnrelatedKNElements
            Dim newrow As GridRow
            If unrelated.familyname = "" Then
                newrow = New GridRow("", unrelated.ElementName & " (" & unrelated.Cat & ")", unrelated.KeynoteNo, "Leave Unassigned")
            Else
                newrow = New GridRow("", unrelated.familyname & " - " & unrelated.ElementName & " (" & unrelated.Cat & ")", unrelated.KeynoteNo, "Leave Unassigned")
            End If

            SuperGridControl1.PrimaryGrid.Rows.Add(newrow)
            Dim grdRow = SuperGridControl1.PrimaryGrid.Rows.Cast(Of GridRow).Last
            grdRow.Tag = unrelated.ElementID
        Next
        refreshKBPalletteNew()
        Logger("Finished Loading Reconcile Form")
    End Sub

    Private Sub SuperGridControl1_DragEnter(sender As Object, e As DragEventArgs)
        Exit Sub
    End Sub

    Private Sub assignKeynotes()
        ' A duplicate section's message line holds no keynote, so it assigns nothing.
        If AdvTree_KNTree.SelectedNode.Tag Is Nothing AndAlso AdvTree_KNTree.SelectedNode.Text = "" Then Exit Sub

        Dim checkFlag = False
        ' Every checked row is unchecked as it is handled, so a second double-click on another
        ' node only changes rows checked again. The action is chosen by the selected node's text:
        ' the two bold special nodes, or else a keynote node.
        For Each row As GridRow In SuperGridControl1.PrimaryGrid.Rows
            If row.Checked Then
                row.Checked = False
                checkFlag = True

                If AdvTree_KNTree.SelectedNode.Text = "<b>LEAVE UNASSIGNED</b>" Then
                    row.Cells(3).Value = "Leave Unassigned"
                    ' The Tag is an ElementId if the row was never assigned, or "id|choice" if it
                    ' was. Either way, only the id survives. For example, "12345|A10" reassigned
                    ' here becomes "12345|Leave Unassigned".
                    If TypeOf row.Tag Is String Then
                        Dim splitArr = Split(row.Tag, "|")
                        row.Tag = Nothing
                        row.Tag = splitArr(0) & "|" & "Leave Unassigned"
                    Else
                        Dim rowElementId As ElementId = row.Tag
                        row.Tag = Nothing

                        row.Tag = rowElementId.ToString & "|" & "Leave Unassigned"

                    End If
                ElseIf AdvTree_KNTree.SelectedNode.Text = "<b>REMOVE KEYNOTE</b>" Then
                    row.Cells(3).Value = "Remove Keynote"
                    ' Same tag rebuild as above. Button1 later collects these rows, and
                    ' getremovedCount counts them through the column 3 text "Remove Keynote".
                    If TypeOf row.Tag Is String Then
                        Dim splitArr = Split(row.Tag, "|")
                        row.Tag = Nothing
                        row.Tag = splitArr(0) & "|" & "Remove Keynote"
                    Else
                        Dim rowElementId As ElementId = row.Tag
                        row.Tag = Nothing

                        row.Tag = rowElementId.ToString & "|" & "Remove Keynote"

                    End If

                Else
                    ' The grid shows the number followed by the text cell. Cells "A10" and " -
                    ' Concrete" display as "A10 - Concrete", but the tag below keeps only "A10".
                    row.Cells(3).Value = AdvTree_KNTree.SelectedNode.Cells(1).Text & AdvTree_KNTree.SelectedNode.Cells(2).Text

                    If TypeOf row.Tag Is String Then
                        Dim splitArr = Split(row.Tag, "|")
                        row.Tag = Nothing
                        row.Tag = splitArr(0) & "|" & AdvTree_KNTree.SelectedNode.Cells(1).Text

                    Else
                        Dim rowElementId As ElementId = row.Tag
                        row.Tag = Nothing
                        row.Tag = rowElementId.ToString & "|" & AdvTree_KNTree.SelectedNode.Cells(1).Text

                    End If
                End If

            End If
        Next
        ' If no row was checked, the user is warned and keynotesAssigned keeps its value.
        If checkFlag = False Then
            System.Windows.MessageBox.Show("To assign a keynote you must first select a row by checking the checkbox.", "MasterKey", System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning)
            Exit Sub
        Else
            keynotesAssigned = True
        End If

    End Sub

    Public Sub refreshKBPalletteNew()
        ' Only entries whose KeynoteParant is "Root" become top-level nodes; deeper levels wait
        ' for BeforeExpand.
        Dim rootKeynotes = From vp In kn_NextGenDoc Where vp.KeynoteParant = "Root"
                        Select vp
        AdvTree_KNTree.Nodes.Clear()
        AdvTree_KNTree.BeginUpdate()
        ' The two special nodes come first, with a Nothing Tag and no cells. assignKeynotes
        ' recognises them by their exact markup text, so changing that text here means changing it
        ' there too.
        Dim removeNoTeNd = New DevComponents.AdvTree.Node
        removeNoTeNd.Text = "<b>REMOVE KEYNOTE</b>"
        removeNoTeNd.Tag = Nothing
        AdvTree_KNTree.Nodes.Add(removeNoTeNd)
        Dim leaveUnassignedNd = New DevComponents.AdvTree.Node
        leaveUnassignedNd.Text = "<b>LEAVE UNASSIGNED</b>"
        leaveUnassignedNd.Tag = Nothing
        AdvTree_KNTree.Nodes.Add(leaveUnassignedNd)
        For Each item In rootKeynotes
            Dim rootNd = New DevComponents.AdvTree.Node
            rootNd.Name = item.KeynoteNo

            Dim NodeCell As New DevComponents.AdvTree.Cell
            NodeCell.Text = item.KeynoteNo
            Dim NodeCell2 As New DevComponents.AdvTree.Cell
            NodeCell2.Text = ""
            If item.KeynoteText <> "" Then
                NodeCell2.Text = " - " & item.KeynoteText
            End If
            NodeCell.Editable = False
            NodeCell.Tooltip = item.KeynoteNo & " - " & item.KeynoteText
            NodeCell2.Tooltip = item.KeynoteNo & " - " & item.KeynoteText
            NodeCell2.Editable = False

            rootNd.Cells.Add(NodeCell)
            rootNd.Cells.Add(NodeCell2)
            rootNd.Tag = item
            ' This empty child only makes the node show an expand control. BeforeExpand clears it
            ' and adds the real children.
            Dim loadNd = New DevComponents.AdvTree.Node
            rootNd.Nodes.Add(loadNd)
            Dim nodeToolTip = ""
            If nodeToolTip = "Out of Sync" Then
                nodeToolTip = "   Status: " & nodeToolTip
            ElseIf nodeToolTip = "In Sync" Then
                nodeToolTip = "   Status: " & nodeToolTip
            ElseIf nodeToolTip = "Duplicate Worksection" Then
                nodeToolTip = "   Status: " & nodeToolTip
            ElseIf nodeToolTip = "Keynote Deleted" Then
                nodeToolTip = "   Status: " & nodeToolTip
            End If

            ' The tooltip provider is stored on the keynote item itself as well as serving this
            ' node.
            Dim NodeSuperToolTip As New NodeSuperTooltipProvider(rootNd)
            item.superToolTipProv = NodeSuperToolTip
            rootNd.Tag = item

            AdvTree_KNTree.Nodes.Add(rootNd)
        Next
        AdvTree_KNTree.EndUpdate()

    End Sub

    ''' <summary>
    ''' While Searching is True, expansion leaves the node's children as they are. Otherwise it
    ''' rebuilds one level of children from kn_NextGenDoc.
    ''' </summary>
    Private Sub AdvTree_KNTree_BeforeExpand(sender As Object, e As AdvTreeNodeCancelEventArgs) Handles AdvTree_KNTree.BeforeExpand
        ' Any exception, such as a Tag that is not a cl_kn_NextGenDoc, ends the expansion with no
        ' message.
        Try
            If Searching = True Then
                Exit Sub
            Else
                Dim currNd = e.Node
                Dim currKN As cl_kn_NextGenDoc = currNd.Tag
                ' A duplicate section gets no keynote children. It shows only a single
                ' non-editable message line instead.
                If currKN.KeynoteStatus = "DuplicateWS" Then
                    currNd.Nodes.Clear()
                    Dim duplicateMsgNd = New DevComponents.AdvTree.Node
                    Dim textCell As New DevComponents.AdvTree.Cell


                    textCell.Text = "Duplicate – Either remove or renumber section in NG2"
                    ' The whole text is replaced by itself wrapped in font markup, which colours
                    ' the message blue.
                    textCell.Text = textCell.Text.Replace(textCell.Text, "<font color='blue'>" & textCell.Text & "</font>")
                    textCell.Editable = False
                    duplicateMsgNd.Cells.Add(textCell)
                    currNd.Nodes.Add(duplicateMsgNd)
                    Exit Sub
                End If
                ' Children are the entries whose KeynoteParant equals the expanded node's
                ' KeynoteNo. Entries with KeynoteDeleted set are skipped in the loop.
                Dim kns = From vp In kn_NextGenDoc Where vp.KeynoteParant = currKN.KeynoteNo
                               Select vp

                ' Clearing removes the placeholder and any earlier children, so each expansion
                ' rebuilds the level from current data.
                currNd.Nodes.Clear()


                For Each item In kns
                    If item.KeynoteDeleted = True Then
                        Continue For
                    End If
                    Dim knNd = New DevComponents.AdvTree.Node
                    knNd.Name = item.KeynoteNo

                    Dim NodeCell As New DevComponents.AdvTree.Cell
                    NodeCell.Text = item.KeynoteNo
                    Dim NodeCell2 As New DevComponents.AdvTree.Cell
                    NodeCell2.Text = ""
                    If item.KeynoteText <> "" Then
                        NodeCell2.Text = " - " & item.KeynoteText
                    End If
                    NodeCell.Editable = False
                    ' The number cell is always read-only. The text cell is locked only under a
                    ' "WS" parent.
                    If currKN.KeynoteType = "WS" Then

                        NodeCell2.Editable = False

                    End If

                    NodeCell.Tooltip = item.KeynoteNo & " - " & item.KeynoteText
                    NodeCell2.Tooltip = item.KeynoteNo & " - " & item.KeynoteText
                    knNd.Cells.Add(NodeCell)
                    knNd.Cells.Add(NodeCell2)

                    Try
                        ' Only children of a "WS" node that have children of their own get a
                        ' placeholder. This lets deeper levels load through this same handler when
                        ' expanded.
                        If currKN.KeynoteType = "WS" Then

                            Dim childKNs = From vp In kn_NextGenDoc Where vp.KeynoteParant = item.KeynoteNo
                                                    Select vp
                            If childKNs.Count > 0 Then
                                Dim loadKNNd = New DevComponents.AdvTree.Node
                                knNd.Nodes.Add(loadKNNd)
                            End If

                        End If
                        knNd.Tag = item

                        Dim nodeToolTip = ""
                        If nodeToolTip = "Out of Sync" Then
                            nodeToolTip = "   Status: " & nodeToolTip
                        ElseIf nodeToolTip = "In Sync" Then
                            nodeToolTip = "   Status: " & nodeToolTip
                        ElseIf nodeToolTip = "Duplicate Worksection" Then
                            nodeToolTip = "   Status: " & nodeToolTip
                        ElseIf nodeToolTip = "Keynote Deleted" Then
                            nodeToolTip = "   Status: " & nodeToolTip
                        End If

                        Dim NodeSuperToolTip As New NodeSuperTooltipProvider(knNd)
                        item.superToolTipProv = NodeSuperToolTip
                        If currKN.KeynoteType = "Clause" Or currKN.KeynoteType = "UserRoot" Then
                            Try


                                Dim editedtext = item.dateModified
                                editedtext = editedtext.Replace("T", " ")
                                Dim indexOfplus = editedtext.IndexOf("+")
                                If indexOfplus > -1 Then
                                    editedtext = editedtext.Remove(indexOfplus)
                                End If

                            Catch ex As Exception

                            End Try
                        Else
                        End If
                        knNd.Tag = item

                    Catch ex As Exception
                        ' A failure while decorating one child is reported, but that child is
                        ' still added to the tree below.
                        errorReport(ex)
                    End Try

                    If currKN.KeynoteType = "Clause" Or currKN.KeynoteType = "UserRoot" Then
                    Else
                    End If

                    currNd.Nodes.Add(knNd)
                Next

            End If
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Keeps the last node pressed in the tree.
    ''' </summary>
    Private Sub AdvTree_KNTree_NodeMouseDown(sender As Object, e As TreeNodeMouseEventArgs) Handles AdvTree_KNTree.NodeMouseDown
        selNode = e.Node
    End Sub

    ''' <summary>
    ''' Counts the rows whose pending choice cell reads "Remove Keynote". Button1 uses this count to
    ''' decide whether to confirm.
    ''' </summary>
    Private Function getremovedCount() As Integer
        Dim removeCount = 0
        For Each row As GridRow In SuperGridControl1.PrimaryGrid.Rows
            If row.Cells(3).Value = "Remove Keynote" Then
                removeCount = removeCount + 1
            End If
        Next
        Return removeCount
    End Function

    ''' <summary>
    ''' Closes after collecting the assignments, with up to two prompts first: one when nothing was
    ''' assigned, one when any row is set to be removed.
    ''' </summary>
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Try

            If keynotesAssigned = False Then
                Dim exitAnswer As System.Windows.MessageBoxResult = System.Windows.MessageBox.Show("No changes were assigned. Do want to exit?", "MasterKey", System.Windows.MessageBoxButton.YesNo, System.Windows.MessageBoxImage.Warning)
                If exitAnswer = System.Windows.MessageBoxResult.Yes Then

                    Me.Close()
                Else
                    Exit Sub
                End If

            End If
            Dim removedCount = getremovedCount()
            ' Only "Remove Keynote" rows trigger this confirmation. Choosing Cancel keeps the form
            ' open with every assignment intact.
            If removedCount > 0 Then
                Dim removeCheck As System.Windows.MessageBoxResult = System.Windows.MessageBox.Show("You are about to Remove and/or Assign " & removedCount.ToString & " Keynotes.  Are you sure you want to do this?", "Remove/Assign Keynotes", System.Windows.MessageBoxButton.OKCancel, System.Windows.MessageBoxImage.Warning)
                If removeCheck = System.Windows.MessageBoxResult.Cancel Then
                    Exit Sub
                End If

            End If

            '*********  Does Not AFFECT DataBase *********
            AuditlstToProcess.Clear()
            ' Rows still tagged with an ElementId were never assigned and are skipped. Of the
            ' string-tagged rows, "Leave Unassigned" ones are dropped, and the rest go in whole,
            ' e.g. "12345|A10" or "12345|Remove Keynote".
            For Each row As GridRow In SuperGridControl1.PrimaryGrid.Rows
                If TypeOf row.Tag Is String Then
                    Dim splitArr = Split(row.Tag, "|")
                    Dim doContentUpdate = ""
                    If splitArr(1) = "Leave Unassigned" Then

                        Continue For
                    Else
                        AuditlstToProcess.Add(row.Tag.ToString)
                    End If
                End If
            Next

        Catch ex As Exception
            ' An error while collecting is logged, and the form still closes below, with
            ' AuditlstToProcess holding whatever was added before the error.
            Logger(ex.Message.ToString & vbNewLine & ex.StackTrace.ToString)
        End Try

        Me.Close()

    End Sub

    ''' <summary>
    ''' Checks every row, so the next node double-clicked applies to all elements.
    ''' </summary>
    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        For Each row As GridRow In SuperGridControl1.PrimaryGrid.Rows
            row.Checked = True
        Next
    End Sub

    ''' <summary>
    ''' Unchecks every row, clearing the target set for assignKeynotes.
    ''' </summary>
    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles Button3.Click
        For Each row As GridRow In SuperGridControl1.PrimaryGrid.Rows
            row.Checked = False
        Next
    End Sub

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()
        Logger("New Form")
        ' Add any initialization after the InitializeComponent() call.

    End Sub

    ''' <summary>
    ''' Applies the tree's SelectedNode to all checked rows.
    ''' </summary>
    Private Sub AdvTree_KNTree_NodeDoubleClick(sender As Object, e As TreeNodeMouseEventArgs) Handles AdvTree_KNTree.NodeDoubleClick
        assignKeynotes()
    End Sub

    Private Sub AdvTree_KNTree_BeforeNodeDrop(sender As Object, e As TreeDragDropEventArgs) Handles AdvTree_KNTree.BeforeNodeDrop
        Exit Sub

    End Sub


    ''' <summary>
    ''' Closes without touching AuditlstToProcess.
    ''' </summary>
    Private Sub Button4_Click(sender As Object, e As EventArgs) Handles Button4.Click
        Me.Close()

    End Sub

    ''' <summary>
    ''' A tree drag is cancelled unless at least one grid row is selected. This test uses
    ''' IsSelected, not the checkbox state.
    ''' </summary>
    Private Sub AdvTree_KNTree_BeforeNodeDragStart(sender As Object, e As AdvTreeNodeCancelEventArgs) Handles AdvTree_KNTree.BeforeNodeDragStart
        Dim checkFlag = False
        For Each row As GridRow In SuperGridControl1.PrimaryGrid.Rows
            If row.IsSelected Then
                checkFlag = True
                Exit For
            End If
        Next
        If checkFlag = False Then
            e.Cancel = True
            MsgBox("To assign a keynote you must first select a row by checking the checkbox.")
            Exit Sub
        End If
        Exit Sub
    End Sub

    ''' <summary>
    ''' Turns the grid's current selection into checked rows, which is the state assignKeynotes acts
    ''' on.
    ''' </summary>
    Private Sub Button5_Click(sender As Object, e As EventArgs) Handles Button5.Click
        For Each row As GridRow In SuperGridControl1.PrimaryGrid.Rows
            If row.IsSelected Then
                row.Checked = True
            End If
        Next
    End Sub
End Class
