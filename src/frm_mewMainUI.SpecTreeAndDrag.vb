Imports DevComponents.AdvTree
Imports DevComponents.DotNetBar

Partial Public Class frm_mewMainUI

    ''' <summary>
    ''' Fills the Specification Library tree from the account's specifications (the records of
    ''' SharedVars.NxtGenListofProjects): Being Edited, Completed and Archived, then each project,
    ''' then its specifications, whose Tag is the specification GUID and whose double-click links
    ''' it (docNodeClick). With isSearch only the records whose project or specification name holds
    ''' the search box text are listed, and the matches are marked.
    ''' </summary>
    Private Sub buildProjectTree(ByVal projects As List(Of List(Of String)), ByVal isSearch As Boolean)
        ' BackgroundWorker1 builds the tree from its own thread, so the work is handed to the
        ' window's thread.
        If AdvTree_SpecList.InvokeRequired Then
            AdvTree_SpecList.Invoke(Sub() buildProjectTree(projects, isSearch))
            Exit Sub
        End If

        Try
            AdvTree_SpecList.BeginUpdate()
            AdvTree_SpecList.Nodes.Clear()

            If projects Is Nothing Then
                Dim specStatusNode As New Node
                specStatusNode.Text = "Unable to connect to server..."
                specStatusNode.Selectable = False
                specStatusNode.Editable = False
                AdvTree_SpecList.Nodes.Add(specStatusNode)
                Exit Sub
            End If

            Dim docNode As New Node
            docNode.Text = "Specifications (Double click to select and Link Specification.)"
            docNode.Selectable = False
            docNode.Editable = False
            docNode.ContextMenu = ContextMenuStrip1
            docNode.Style = nodeStyleBold()
            AdvTree_SpecList.Nodes.Add(docNode)

            Dim statusNodes As New List(Of Node)
            For Each statusTxt In {"Being Edited", "Completed", "Archived"}
                Dim statusNode As New Node
                statusNode.Text = statusTxt
                statusNode.Selectable = False
                statusNode.Editable = False
                statusNode.Style = nodeStyleBold()
                statusNode.ContextMenu = ContextMenuStrip1
                docNode.Nodes.Add(statusNode)
                statusNodes.Add(statusNode)
            Next

            Dim searchTxt As String = MaskedTextBoxAdv2.Text.ToLower
            For Each retL In projects
                If isSearch AndAlso Not (retL(1).ToLower.Contains(searchTxt) Or retL(3).ToLower.Contains(searchTxt)) Then
                    Continue For
                End If

                ' A project is listed once under its status; its specifications gather below it.
                foundDocNode = Nothing
                doesProJNameExist(docNode, retL(1), getStatus(retL(4)))
                If foundDocNode Is Nothing Then
                    foundDocNode = New Node
                    foundDocNode.ContextMenu = ContextMenuStrip1
                    foundDocNode.Text = retL(1)
                    statusNodes.First(Function(s) s.Text = getStatus(retL(4))).Nodes.Add(foundDocNode)
                End If

                Dim specNode As New Node
                specNode.ContextMenu = ContextMenuStrip1
                specNode.Text = retL(3)
                specNode.Tag = retL(0)
                AddHandler specNode.NodeDoubleClick, AddressOf docNodeClick
                foundDocNode.Nodes.Add(specNode)
            Next

            ' Matches are marked once the tree is built, since doesProJNameExist compares plain
            ' project names.
            If isSearch Then
                For Each statusNode In statusNodes
                    For Each projNode As Node In statusNode.Nodes
                        For Each specNode As Node In projNode.Nodes
                            If specNode.Text.ToLower.Contains(searchTxt) Then colourSearchNode(specNode, True)
                        Next
                        If projNode.Text.ToLower.Contains(searchTxt) Then colourSearchNode(projNode, True)
                    Next
                Next
            End If

            docNode.ExpandAll()
            If Not isSearch Then
                statusNodes(1).Expanded = False
                statusNodes(2).Expanded = False
            End If

        Catch ex As Exception
            errorReport(ex)
        Finally
            AdvTree_SpecList.EndUpdate()
        End Try

    End Sub

    ''' <summary>
    ''' Loads a keynote's children from kn_NextGenDoc when it is expanded: number and " - text"
    ''' cells, formatted by formatNodeTxt (deleted keynotes struck through with a Reinstate cell),
    ''' each with its tooltip, and, under a clause or the project keynotes, an "Add Keynote" child
    ''' last. While a search is shown, its tree already holds the children.
    ''' </summary>
    Private Sub KN_Tree_BeforeExpand(ByVal sender As Object, ByVal e As AdvTreeNodeCancelEventArgs) Handles AdvTree_KNTree.BeforeExpand
        Try
            If Searching = True Then
                Exit Sub
            End If

            Dim currNd As Node = e.Node
            Dim currKN As cl_kn_NextGenDoc = TryCast(currNd.Tag, cl_kn_NextGenDoc)
            If currKN Is Nothing Then
                Exit Sub
            End If

            currNd.Nodes.Clear()

            If currKN.KeynoteStatus = "DuplicateWS" Then
                Dim dupNd As New Node
                Dim textCell As New Cell
                textCell.Text = "<font color='blue'>Duplicate – Either remove or renumber section in NG2</font>"
                textCell.Editable = False
                dupNd.Cells.Add(textCell)
                currNd.Nodes.Add(dupNd)
                Exit Sub
            End If

            ' Keynotes of a clause or of the project keynotes are edited in place.
            Dim isEditParent As Boolean = currKN.KeynoteType = "Clause" Or currKN.KeynoteType = "UserRoot"

            Dim kns = From vp In kn_NextGenDoc Where vp.KeynoteParant = currKN.KeynoteNo Select vp
            For Each item In kns
                Dim knNd As New Node
                knNd.Name = item.KeynoteNo

                Dim knnoCell As New Cell
                knnoCell.Text = item.KeynoteNo
                knnoCell.Editable = False
                Dim kntxtCell As New Cell
                kntxtCell.Text = ""
                If item.KeynoteText <> "" Then
                    kntxtCell.Text = " - " & item.KeynoteText
                End If
                kntxtCell.Editable = isEditParent

                knNd.Cells.Add(knnoCell)
                knNd.Cells.Add(kntxtCell)
                knNd.Tag = item

                ' The placeholder shows the expander; clauses and the project keynotes always
                ' have their "Add Keynote" child.
                Dim itemNo As String = item.KeynoteNo
                If item.KeynoteType = "Clause" Or item.KeynoteType = "UserRoot" Or kn_NextGenDoc.Exists(Function(k) k.KeynoteParant = itemNo) Then
                    knNd.Nodes.Add(dummyTag())
                End If

                Dim statusdisplay As String = ""
                formatNodeTxt(knNd, statusdisplay)
                If statusdisplay <> "" Then
                    statusdisplay = "   Status: " & statusdisplay
                End If

                Dim nosp As New NodeSuperTooltipProvider(knNd)
                item.superToolTipProv = nosp
                SuperTooltip1.SetSuperTooltip(nosp, New SuperTooltipInfo(item.KeynoteNo, PersonModified(item.PersonModifiedGUID) & " - " & item.dateModified & statusdisplay, item.KeynoteText, My.Resources.MasterKeyIconS, Nothing, eTooltipColor.Info, True, False, Size.Empty))

                currNd.Nodes.Add(knNd)
            Next

            ' BeforeCellEdit opens the new keynote on this cell; AfterCellEditComplete knows it by
            ' its Name "new". New keynotes are inserted before it, so it stays last.
            If isEditParent Then
                Dim addNd As New Node
                Dim addCell As New Cell
                addCell.Text = "<font color='blue'><u><i>Add Keynote</i></u></font>"
                addCell.Name = "new"
                addNd.Cells.Add(addCell)
                addNd.DragDropEnabled = False
                addNd.Tooltip = "Click to add a keynote."
                currNd.Nodes.Add(addNd)
            End If

        Catch ex As Exception
            errorReport(ex)
        End Try
    End Sub

    ''' <summary>
    ''' An empty child that makes its node show an expander until the real children are loaded.
    ''' </summary>
    Private Function dummyTag() As Node
        Return New Node
    End Function

    ''' <summary>
    ''' Sorts the node's children by their text (NodeSorter).
    ''' </summary>
    Private Sub orderSubNodes(ByVal parent As Node)
        parent.Nodes.Sort(New NodeSorter())
    End Sub

    ''' <summary>
    ''' A clause of the keynote-file tree: pressing the mouse on it drags it onto the Revit view,
    ''' where IDropEvent places its keynote.
    ''' </summary>
    Private Sub clauseNodeMouseDown(ByVal sender As Object, ByVal e As EventArgs)
        Dim cNode As Node = CType(sender, Node)
        dragToView(cNode, False)
        If cNode.HasChildNodes Then
            cNode.Expand()
        End If
    End Sub

    ''' <summary>
    ''' A user keynote of the keynote-file tree: dragged onto the Revit view as a user keynote.
    ''' </summary>
    Private Sub clauseUserNodeMouseDown(ByVal sender As Object, ByVal e As EventArgs)
        dragToView(CType(sender, Node), True)
    End Sub

    ''' <summary>
    ''' The keynote tag family node: dragged onto the Revit view, IDropEvent loads the family.
    ''' </summary>
    Private Sub KNTagNodeMouseDown(ByVal sender As Object, ByVal e As EventArgs)
        dragToView(CType(sender, Node), False)
    End Sub

    Private Sub dragToView(ByVal cNode As Node, ByVal user As Boolean)
        Try
            Dim de As New IDropEvent
            de.user = user
            de.selNode = cNode
            de.pNode = cNode.Parent
            Autodesk.Revit.UI.UIApplication.DoDragDrop(cNode, de)
        Catch ex As Exception
            errorReport(ex)
        End Try
    End Sub

End Class
