' Keeps the main form's keynote tree in step with the keynote file of the active Revit document
' and adds the form's smaller handlers. When another part of the program sets
' SharedVars.sharedRefresh, the refresh timer tick rebuilds the tree, but only when the keynote
' table's in-session path has changed or SharedVars.frm_Ini was cleared. getExpandedNodes and
' refreshCurrentlyExpandedNodes share currentExpNodes, which records open nodes by name before a
' rebuild and reopens them afterwards. removeKNOLD deletes a keynote branch by rewriting
' SharedVars.docKNPathLoc from a temporary copy. The remaining handlers highlight search hits,
' filter a tree by search text, start drags into Revit, open building-code pages and switch the
' keynote mode.
Imports System.IO
Imports System.Runtime.InteropServices

Imports Autodesk.Revit.DB
Imports Autodesk.Revit.ApplicationServices
Imports Autodesk.Revit.UI
Imports DevComponents.AdvTree
Imports System.Windows.Resources

Imports DevComponents.DotNetBar
Imports DevComponents.DotNetBar.SuperGrid
Imports Microsoft.VisualBasic.FileIO
Imports MasterKeyver2_2022.FindReplaceFunctionality

Partial Public Class frm_mewMainUI

    ''Event Handlers
#Region "Events Handlers"


    Private Sub EditKeynoteToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles EditKeynoteToolStripMenuItem.Click


    End Sub


#End Region

    'User Keynote List
    Private UserKNNode = New DevComponents.AdvTree.Node
    'Master Keynote List
    Private masterKNNode = New DevComponents.AdvTree.Node
    Private reloadKNFile As Boolean = False
    Private allKNLines As New List(Of String)
    ''' <summary>
    ''' Exact tab-joined keynote file lines that removeKNOLD drops during its rewrite. It is cleared
    ''' and refilled on each deletion before the file is touched.
    ''' </summary>
    Private listToDelete As New List(Of String)
    Private customClausesToBeKept As New List(Of String)

    'Revit Document actions functionality local variables and declarations

#Region "Find and Replace Functionality"

    ''' <summary>
    ''' The keynote table path seen on the last refresh. When Revit reports a different path,
    ''' frm_Ini is cleared so the tree is rebuilt for the new file.
    ''' </summary>
    Private insessionKNPath As String = ""


    ''' <summary>
    ''' Node names, not node references, so they survive Nodes.Clear. Every node whose Name equals a
    ''' saved name is reopened, including unrelated nodes that share a name.
    ''' </summary>
    Private currentExpNodes As New List(Of String)

    ''' <summary>
    ''' Deletes the selected keynote and the lines gathered from its branch from the keynote file,
    ''' then removes the node from the tree. The file is copied to tmp.txt beside it and read from
    ''' there while the original is truncated and rewritten. Every line not in listToDelete is
    ''' copied back unchanged.
    ''' </summary>
    Private Sub removeKNOLD()

        Try

            Dim cNode As Node
            cNode = AdvTree_KNTree.SelectedNode

            ' The node is expanded before the confirmation question, so the branch stays open even
            ' if the user declines the deletion.
            cNode.ExpandAll()
            cNode.Expanded = True

            expandAllCNodes(cNode)

            If SharedCode.TD_DeleteKNQuestion() Then


                listToDelete.Clear()
                ' The node's three tag values are joined with tabs to rebuild its file line. A
                ' line is removed only when it matches this text character for character, so any
                ' difference in spacing or case leaves it in the file.
                listToDelete.Add(cNode.Tag(0) + vbTab + cNode.Tag(1) + vbTab + cNode.Tag(2))
                'get all the childnodes
                getTVItoDelete(cNode)
                'do the deletion of the selected tag item

                'remove the keynotes
                File.Copy(SharedVars.docKNPathLoc, Path.GetDirectoryName(SharedVars.docKNPathLoc) + "\tmp.txt", True)

                ' The reader works on the copy because the writer below opens the original with
                ' append False, which empties the original before any line is read.
                Dim sr As New StreamReader(Path.GetDirectoryName(SharedVars.docKNPathLoc) + "\tmp.txt")

                Dim sw As New StreamWriter(SharedVars.docKNPathLoc, False)

                Dim rl As String = sr.ReadLine

                ' Each line is tested against every entry in listToDelete, so all duplicate copies
                ' of a matching line are removed.
                Do While rl IsNot Nothing

                    For Each tmpDelString In listToDelete
                        If tmpDelString = rl Then
                            ' The next line is read here and GoTo jumps past the ReadLine at the
                            ' bottom of the loop. Without that jump, the line after each deleted
                            ' line would be skipped unread.
                            rl = sr.ReadLine
                            GoTo nextLine
                        End If
                    Next

                    sw.WriteLine(rl)

                    rl = sr.ReadLine
nextLine:
                Loop
                ' The reader has to be closed before tmp.txt can be deleted. Closing the writer
                ' afterwards flushes the rewritten keynote file.
                sr.Close()
                File.Delete(Path.GetDirectoryName(SharedVars.docKNPathLoc) + "\tmp.txt")
                sw.Close()

                ' The tree node is removed only after the file has been rewritten. If an exception
                ' is raised earlier, the tree keeps the node and the error goes to errorReport.
                cNode.Parent.Nodes.Remove(cNode)

                SharedCode.showKNOutOfDateDialog()

            End If
        Catch ex As Exception
            shared_Error.errorReport(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Climbs parents for as long as each parent has the same runtime type as its child. It returns
    ''' the first node whose parent differs in type, or the topmost node. When every level is a
    ''' plain Node, the result is the tree's root node.
    ''' </summary>
    Private Function FindRootNode(treeNode As DevComponents.AdvTree.Node) As DevComponents.AdvTree.Node
        While treeNode.Parent IsNot Nothing
            If treeNode.[GetType]() Is treeNode.Parent.[GetType]() Then
                treeNode = treeNode.Parent
            Else
                Return treeNode
            End If
        End While

        Return treeNode
    End Function

    ''' <summary>
    ''' Reopens nodes after a rebuild by walking the new tree from its roots. A node's children are
    ''' visited only if the node itself was reopened. Any exception is swallowed, so a partly
    ''' restored tree gives no message.
    ''' </summary>
    Private Sub refreshCurrentlyExpandedNodes()
        Try

            For Each rn As DevComponents.AdvTree.Node In AdvTree_KNTree.Nodes


                ' Every root is compared with every saved name. A root expands only when one of
                ' those names equals it exactly.
                For Each expandedName As String In currentExpNodes

                    If rn.Name = expandedName Then
                        rn.Expand()
                        refreshCurrentlyExpandedChildNodes(rn)
                    End If
                Next

            Next

        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Mirrors getExpandedChildnodes one level at a time, recursing only into children that were
    ''' reopened.
    ''' </summary>
    Private Sub refreshCurrentlyExpandedChildNodes(cNode As DevComponents.AdvTree.Node)
        For Each cjNode As DevComponents.AdvTree.Node In cNode.Nodes

            For Each expandedName As String In currentExpNodes

                If cjNode.Name = expandedName Then
                    cjNode.Expand()
                    refreshCurrentlyExpandedChildNodes(cjNode)
                End If
            Next


        Next

    End Sub


    ''' <summary>
    ''' Must run before the tree is cleared, or there is nothing left to record. Names are collected
    ''' top-down. The descendants of a collapsed node are not recorded, even if they are themselves
    ''' marked expanded.
    ''' </summary>
    Private Sub getExpandedNodes()
        'load each node to be expanded into a list for reference

        currentExpNodes.Clear()
        For Each rn As DevComponents.AdvTree.Node In AdvTree_KNTree.Nodes

            If rn.Expanded Then
                currentExpNodes.Add(rn.Name)
                If rn.HasChildNodes Then
                    getExpandedChildnodes(rn)
                End If

            End If
        Next
    End Sub

    ''' <summary>
    ''' Adds each expanded child's name and then recurses into it, so the list follows tree order.
    ''' </summary>
    Private Sub getExpandedChildnodes(cNode As DevComponents.AdvTree.Node)

        For Each cjNode As DevComponents.AdvTree.Node In cNode.Nodes
            If cjNode.Expanded Then
                currentExpNodes.Add(cjNode.Name)
                If cjNode.HasChildNodes Then
                    getExpandedChildnodes(cjNode)
                End If
            End If

        Next

    End Sub

#End Region

    ''' <summary>
    ''' Returns every line that follows the "#User Specific Keynotes" marker line. The marker is
    ''' tested after the add, so the marker itself is left out. For the lines A, marker, B, C the
    ''' result is B, C. With no exact marker line, the result is an empty list. A second marker line
    ''' would be returned as data.
    ''' </summary>
    Private Function getallCustomKNLines() As List(Of String)

        Dim KNlines As New List(Of String)
        Dim sr As New StreamReader(SharedVars.docKNPathLoc)

        Dim rl As String = sr.ReadLine
        Dim inUserSection As Boolean = False

        Do While rl IsNot Nothing


            If inUserSection Then
                KNlines.Add(rl)
            End If

            If rl = "#User Specific Keynotes" Then
                inUserSection = True
            End If

            rl = sr.ReadLine
        Loop

        sr.Close()

        Return KNlines

    End Function

    ''' <summary>
    ''' Filters a WPF tree by a case-insensitive substring of each item's header and recurses into
    ''' items that have children. A non-matching item is collapsed. A matching item makes its parent
    ''' visible, not itself, so the item keeps whatever visibility it had before.
    ''' </summary>
    Private Sub searchMSKN(n As System.Windows.Controls.TreeViewItem, ByVal searchStr As String)

        Dim placeholderNode As DevComponents.AdvTree.Node

        For Each item As System.Windows.Controls.TreeViewItem In n.Items

            Dim headerText As String = item.Header
            headerText = headerText.ToLower
            If headerText.Contains(searchStr.ToLower) Then
                Dim pnode As System.Windows.Controls.TreeViewItem = CType(item.Parent, System.Windows.Controls.TreeViewItem)
                pnode.Visibility = Windows.Visibility.Visible
            Else
                item.Visibility = Windows.Visibility.Collapsed
            End If


            If item.HasItems Then searchMSKN(item, searchStr)
        Next

        ' Runs at the end of every call, including each recursive call, so the user node is
        ' cleared and given a fresh placeholder once per level visited.
        UserKNNode.Nodes.Clear()
        placeholderNode = New DevComponents.AdvTree.Node
        placeholderNode.Text = "Search not available for user keynotes yet!"
        UserKNNode.Nodes.Add(placeholderNode)

    End Sub
    ''' <summary>
    ''' Highlighting uses DotNetBar text markup. Replace is case-sensitive, so only the lower, upper
    ''' (in a keynote's text: as typed) and proper-case spellings of the search text are wrapped.
    ''' For "wall" that is "wall", "WALL" and "Wall", while "wALL" stays plain. The search text must
    ''' not be empty, because String.Replace throws on an empty old value. A spelling equal to one
    ''' already wrapped is skipped, so no match is wrapped twice.
    ''' </summary>
    Private Sub colourSearchNode(cNode As DevComponents.AdvTree.Node, isProject As Boolean)

        Dim searchStr As String = ""

        Dim searchBox As DevComponents.DotNetBar.Controls.MaskedTextBoxAdv
        ' Project search reads MaskedTextBoxAdv2 and marks the node's Text in blue bold. The other
        ' search reads MaskedTextBoxAdv1 and marks cells 1 and 2 in red bold italic, and only in
        ' cells whose lower-cased text contains the search text.
        If isProject Then

            searchBox = MaskedTextBoxAdv2
            searchStr = searchBox.Text
            cNode.Text = cNode.Text.Replace(searchBox.Text.ToLower, "<font color='blue'><b>" + searchBox.Text.ToLower + "</b></font>")
            If searchBox.Text.ToUpper <> searchBox.Text.ToLower Then cNode.Text = cNode.Text.Replace(searchBox.Text.ToUpper, "<font color='blue'><b>" + searchBox.Text.ToUpper + "</b></font>")
            ' The proper-case pass runs only when proper case differs from both the lower and the
            ' upper form. For "a", proper case equals upper case, so the pass is skipped.
            If StrConv(searchBox.Text, vbProperCase) <> searchBox.Text.ToLower And StrConv(searchBox.Text, vbProperCase) <> searchBox.Text.ToUpper Then cNode.Text = cNode.Text.Replace(StrConv(searchBox.Text, vbProperCase), "<font color='blue'><b>" + StrConv(searchBox.Text, vbProperCase) + "</b></font>")


        Else

            searchBox = MaskedTextBoxAdv1
            searchStr = searchBox.Text


            ' Cells 1 and 2 are checked separately. Cell 2 wraps the lower, typed and proper-case
            ' spellings of the txtFormater form of the search text. A spelling equal to one already
            ' wrapped is skipped, so no match is wrapped twice.
            If cNode.Cells(1).Text.ToLower.Contains(searchStr.ToLower) Then

                cNode.Cells(1).Text = cNode.Cells(1).Text.Replace(searchStr.ToLower, "<font color='red'><b><i>" + searchStr.ToLower + "</i></b></font>")
                If searchStr.ToUpper <> searchStr.ToLower Then cNode.Cells(1).Text = cNode.Cells(1).Text.Replace(searchStr.ToUpper, "<font color='red'><b><i>" + searchStr.ToUpper + "</i></b></font>")
                ' Proper case here comes from the lower-cased text, so typing "WALL" still wraps
                ' "wall", "WALL" and "Wall".
                If StrConv(searchStr.ToLower, vbProperCase) <> searchStr.ToLower And StrConv(searchStr.ToLower, vbProperCase) <> searchStr.ToUpper Then cNode.Cells(1).Text = cNode.Cells(1).Text.Replace(StrConv(searchStr.ToLower, vbProperCase), "<font color='red'><b><i>" + StrConv(searchStr.ToLower, vbProperCase) + "</i></b></font>")

            End If

            If cNode.Cells(2).Text.ToLower.Contains(searchStr.ToLower) Then
                Dim formattedStr As String = SharedCode.txtFormater(searchStr)
                cNode.Cells(2).Text = cNode.Cells(2).Text.Replace(formattedStr.ToLower, "<font color='red'><b><i>" + formattedStr.ToLower + "</i></b></font>")
                If formattedStr <> formattedStr.ToLower Then cNode.Cells(2).Text = cNode.Cells(2).Text.Replace(formattedStr, "<font color='red'><b><i>" + formattedStr + "</i></b></font>")
                If StrConv(formattedStr, vbProperCase) <> formattedStr.ToLower And StrConv(formattedStr, vbProperCase) <> formattedStr Then cNode.Cells(2).Text = cNode.Cells(2).Text.Replace(StrConv(formattedStr, vbProperCase), "<font color='red'><b><i>" + StrConv(formattedStr, vbProperCase) + "</i></b></font>")

            End If

        End If

    End Sub

#Region "SearchText"

    Dim currentSelNode = New DevComponents.AdvTree.Node



#End Region


#Region "Keynote Selector Creation"
    'keynote selector code

    Dim editedCellGUID As String = ""

    Private PrevActiveDocName As String = ""
    Dim progressMessageTxt As String = ""


#End Region

    ''' <summary>
    ''' Publishes this instance through SharedVars.sharedFrm after InitializeComponent, so other
    ''' code that reaches the form finds its controls already created.
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        SharedVars.sharedFrm = Me

    End Sub
    ''Events Handlers

    Private Sub AdvTree1_BeforeExpand(sender As Object, e As AdvTreeNodeCancelEventArgs)
        WebBrowser1.Dock = DockStyle.Fill
        WebBrowser1.BringToFront()
    End Sub

    ''' <summary>
    ''' Cancels every expand, so AdvTree3 nodes never open. The click handler also collapses the
    ''' clicked node.
    ''' </summary>
    Private Sub AdvTree3_BeforeExpand(sender As Object, e As DevComponents.AdvTree.AdvTreeNodeCancelEventArgs) Handles AdvTree3.BeforeExpand
        e.Cancel = True
    End Sub

    Private Sub AdvTree3_NodeClick(sender As Object, e As DevComponents.AdvTree.TreeNodeMouseEventArgs) Handles AdvTree3.NodeClick

        e.Node.Expanded = False
        ' The colons are removed so the time string can convert implicitly to a number for the
        ' arithmetic below.
        Dim todString As String = TimeOfDay.TimeOfDay.ToString
        todString = todString.Replace(":", "")


        Dim timeCode As Integer = ((todString * 7 - 442) * 8 + 3044) * 24
        Dim rnd As New Random()
        ' The random part, 0 to 9999, is placed in front of timeCode as text, not added to it.
        Dim ranNum As Integer = rnd.Next(10000)
        ' The query sends the saved user name, followed by the random digits with timeCode written
        ' directly after them as one string.
        Process.Start("http://www.dortedex.example/mslink.aspx?pl=212&mk=" + My.Settings.sUserName + "&mkid=" + ranNum.ToString + timeCode.ToString)

    End Sub

    ''' <summary>
    ''' Only the node whose text is exactly "New Zealand Building Code" opens the document and stays
    ''' collapsed. All other nodes expand normally.
    ''' </summary>
    Private Sub AdvTree2_BeforeExpand(sender As Object, e As DevComponents.AdvTree.AdvTreeNodeCancelEventArgs) Handles AdvTree2.BeforeExpand
        If e.Node.Text = "New Zealand Building Code" Then
            Process.Start("http://www.dbh.govt.nz/UserFiles/File/Publications/Building/Compliance-documents/building-code-handbook-amendment-12.pdf")
            e.Cancel = True
        End If
    End Sub

    ''' <summary>
    ''' Does work only when sharedRefresh is set. It stops SharedVars.SharedTimer and clears the
    ''' flag first, so one request causes one pass. Nothing in this handler restarts the timer.
    ''' </summary>
    Private Sub Timer_Refresh_Tick(sender As Object, e As EventArgs)
        Try

            If SharedVars.sharedRefresh = True Then

                SharedVars.SharedTimer.Stop()
                SharedVars.sharedRefresh = False


                ' The label text acts as the unassigned marker. Only in that state is the stored
                ' name read. A Nothing result keeps the marker text.
                If LabelX1.Text = "Project Unassigned to Specification" Then
                    Dim OCString As String = SharedCode.readPIDOcNameStr()
                    If OCString IsNot Nothing Then

                        LabelX1.Text = OCString
                    Else
                        LabelX1.Text = "Project Unassigned to Specification"

                    End If

                End If

                ' Both trees are cleared on every pass. The keynote tree is rebuilt below only
                ' when frm_Ini is False.
                AdvTree_KNTree.Nodes.Clear()
                AdvTree_SpecList.Nodes.Clear()


                ' Retrieve current KeynoteTable
                Dim KNtable As KeynoteTable = KeynoteTable.GetKeynoteTable(SharedVars.formdoc)
                ' Get its path
                Dim knTableRef As Autodesk.Revit.DB.ExternalResourceReference = KNtable.GetExternalResourceReference(ExternalResourceTypes.BuiltInExternalResourceTypes.KeynoteTable)

                ' A changed in-session path forces a rebuild even if the tree was already built
                ' for the previous file.
                If knTableRef.InSessionPath <> insessionKNPath Then
                    SharedVars.frm_Ini = False
                    insessionKNPath = knTableRef.InSessionPath
                End If

                If SharedVars.frm_Ini = False Then

                    ' Only keynote tables with this path prefix get the tree. Any other path sets
                    ' the unassigned label and leaves the tree empty.
                    If knTableRef.InSessionPath.StartsWith("MasterKey 2016://") Then
                        'Keynote table is loaded as it is a master key 2016 file

                        AdvTree_KNTree.Nodes.Clear()

                        ' The label shows the table's short display name with every ".txt"
                        ' removed.
                        LabelX1.Text = knTableRef.GetResourceShortDisplayName.Replace(".txt", "")

                        Dim mNode = New DevComponents.AdvTree.Node
                        mNode.Text = "Dortedex Keynotes"
                        mNode.Style = nodeStyleBold()
                        mNode.ContextMenu = CMS_MSRMCMenu
                        AdvTree_KNTree.Nodes.Add(mNode)
                        ' Kept in masterKNNode so other code can reach the current master branch
                        ' after a rebuild.
                        masterKNNode = mNode


                        'load in tree list all the MK categories

                        Dim specPlaceholder As New DevComponents.AdvTree.Node
                        ' An empty child gives the master node an expander, the same pattern used
                        ' for the project node below.
                        mNode.Nodes.Add(specPlaceholder)


                        'Add the user Node

                        Dim projectNode As New DevComponents.AdvTree.Node
                        projectNode.Text = SharedCode.txtFormater("Project Keynotes")
                        projectNode.Style = nodeStyleBold()
                        projectNode.ContextMenu = CMS_LoadCustomKeynotes
                        ' UserKNNode is replaced on each rebuild, so searchMSKN and other code
                        ' work on the new node, not on one that was cleared.
                        UserKNNode = projectNode
                        AdvTree_KNTree.Nodes.Add(UserKNNode)

                        'we need to create a dummy node in here in order for the node to have an expander; we fill the nodes in

                        Dim projectPlaceholder As New DevComponents.AdvTree.Node
                        UserKNNode.nodes.add(projectPlaceholder)


                        'Build a Keynote Tag Node this node allows user to insert a custom DorteDexNZ keynote tag
                        '           If no keynote tag is selected. Will insert DorteDexNZ tag to Sheet.
                        Dim TagMainNode As New DevComponents.AdvTree.Node
                        TagMainNode.Text = "Dortedex Keynote Tag"
                        TagMainNode.Style = nodeStyleBold()

                        AdvTree_KNTree.Nodes.Add(TagMainNode)

                        Dim tagFamilyNode As New DevComponents.AdvTree.Node
                        tagFamilyNode.Text = "Dortedex_KN_Tag.RFA"
                        tagFamilyNode.Tooltip = "Drag and Drop to load and insert Sample Keynote Tag."

                        ' Mouse-down on the tag family node goes to KNTagNodeMouseDown, which
                        ' handles dragging the family into the model.
                        AddHandler tagFamilyNode.NodeMouseDown, AddressOf KNTagNodeMouseDown

                        TagMainNode.Nodes.Add(tagFamilyNode)

                        AdvTree_KNTree.CollapseAll()

                    Else
                        LabelX1.Text = "Project Unassigned to Specification"

                    End If
                    ' Set after both branches. No further rebuild happens until the path changes
                    ' or frm_Ini is cleared elsewhere.
                    SharedVars.frm_Ini = True

                End If

                Try

                    ' Only for family documents with disabledFix set. handler.bttonClick selects
                    ' the action before ExEvent.Raise. Errors here appear in a message box rather
                    ' than going to errorReport, and the refresh still counts as done.
                    If SharedVars.disabledFix = True Then
                        If SharedVars.formdoc.IsFamilyDocument Then
                            handler.bttonClick = "BugFix"
                            ExEvent.Raise()

                        End If

                    End If

                Catch ex As Exception
                    MsgBox(ex.Message.ToString)
                End Try

            End If

        Catch ex As Exception
            shared_Error.errorReport(ex)
        End Try

    End Sub

    Private Sub Node3_NodeClick(sender As Object, e As EventArgs)

    End Sub

    Private Sub Node4_NodeClick(sender As Object, e As EventArgs)
        Process.Start("http://www.dbh.govt.nz/UserFiles/File/Publications/Building/Compliance-documents/building-code-handbook-amendment-12.pdf")

    End Sub

    ''' <summary>
    ''' Each handler from here to Node38 opens one fixed building-code clause page through
    ''' Process.Start. The pairing of node and page exists only in these handlers.
    ''' </summary>
    Private Sub Node5_NodeClick(sender As Object, e As EventArgs) Handles Node5.NodeClick
        Process.Start("https://www.building.govt.nz/building-code-compliance/b-stability/b1-structure/")
    End Sub

    Private Sub Node1_NodeClick(sender As Object, e As EventArgs) Handles Node1.NodeClick
        Process.Start("https://www.building.govt.nz/building-code-compliance/b-stability/b2-durability/")
    End Sub

    Private Sub Node9_NodeClick(sender As Object, e As EventArgs) Handles Node9.NodeClick
        Process.Start("https://www.building.govt.nz/building-code-compliance/c-protection-from-fire/c-clauses-c1-c6/")
    End Sub

    Private Sub Node10_NodeClick(sender As Object, e As EventArgs) Handles Node10.NodeClick
        Process.Start("https://www.building.govt.nz/building-code-compliance/d-access/d1-access-routes/")
    End Sub

    Private Sub Node11_NodeClick(sender As Object, e As EventArgs) Handles Node11.NodeClick
        Process.Start("https://www.building.govt.nz/building-code-compliance/d-access/d2-mechanical-installations-for-access/")
    End Sub

    Private Sub Node12_NodeClick(sender As Object, e As EventArgs) Handles Node12.NodeClick
        Process.Start("https://www.building.govt.nz/building-code-compliance/e-moisture/e1-surface-water/")
    End Sub

    Private Sub Node13_NodeClick(sender As Object, e As EventArgs) Handles Node13.NodeClick
        Process.Start("https://www.building.govt.nz/building-code-compliance/e-moisture/e2-external-moisture/")
    End Sub

    Private Sub Node14_NodeClick(sender As Object, e As EventArgs) Handles Node14.NodeClick
        Process.Start("https://www.building.govt.nz/building-code-compliance/e-moisture/e3-internal-moisture/")
    End Sub

    Private Sub Node15_NodeClick(sender As Object, e As EventArgs) Handles Node15.NodeClick
        Process.Start("https://www.building.govt.nz/building-code-compliance/f-safety-of-users/f1-hazardous-agents-on-site/")
    End Sub

    Private Sub Node16_NodeClick(sender As Object, e As EventArgs) Handles Node16.NodeClick
        Process.Start("https://www.building.govt.nz/building-code-compliance/f-safety-of-users/f2-hazardous-building-materials/")
    End Sub

    Private Sub Node17_NodeClick(sender As Object, e As EventArgs) Handles Node17.NodeClick
        Process.Start("https://www.building.govt.nz/building-code-compliance/f-safety-of-users/f3-hazardous-substances-and-processes/")
    End Sub

    Private Sub Node18_NodeClick(sender As Object, e As EventArgs) Handles Node18.NodeClick
        Process.Start("https://www.building.govt.nz/building-code-compliance/f-safety-of-users/")
    End Sub

    Private Sub Node19_NodeClick(sender As Object, e As EventArgs) Handles Node19.NodeClick
        Process.Start("https://www.building.govt.nz/building-code-compliance/f-safety-of-users/f5-construction-and-demolition-hazards/")
    End Sub

    Private Sub Node20_NodeClick(sender As Object, e As EventArgs) Handles Node20.NodeClick
        Process.Start("https://www.building.govt.nz/building-code-compliance/f-safety-of-users/f6-visibility-in-escape-routes/")
    End Sub

    Private Sub Node21_NodeClick(sender As Object, e As EventArgs) Handles Node21.NodeClick
        Process.Start("https://www.building.govt.nz/building-code-compliance/f-safety-of-users/f7-warning-systems/")
    End Sub

    Private Sub Node22_NodeClick(sender As Object, e As EventArgs) Handles Node22.NodeClick
        Process.Start("https://www.building.govt.nz/building-code-compliance/f-safety-of-users/f8-signs/")
    End Sub

    Private Sub Node23_NodeClick(sender As Object, e As EventArgs) Handles Node23.NodeClick
        Process.Start("https://www.building.govt.nz/building-code-compliance/g-services-and-facilities/g1-personal-hygiene/")
    End Sub

    Private Sub Node24_NodeClick(sender As Object, e As EventArgs) Handles Node24.NodeClick
        Process.Start("https://www.building.govt.nz/building-code-compliance/g-services-and-facilities/g2-laundering/")
    End Sub

    Private Sub Node25_NodeClick(sender As Object, e As EventArgs) Handles Node25.NodeClick
        Process.Start("https://www.building.govt.nz/building-code-compliance/g-services-and-facilities/g3-food-preparation-and-prevention-of-contamination/")
    End Sub

    Private Sub Node26_NodeClick(sender As Object, e As EventArgs) Handles Node26.NodeClick
        Process.Start("https://www.building.govt.nz/building-code-compliance/g-services-and-facilities/g4-ventilation/")
    End Sub

    Private Sub Node27_NodeClick(sender As Object, e As EventArgs) Handles Node27.NodeClick
        Process.Start("https://www.building.govt.nz/building-code-compliance/g-services-and-facilities/g5-interior-environment/")
    End Sub

    Private Sub Node28_NodeClick(sender As Object, e As EventArgs) Handles Node28.NodeClick
        Process.Start("https://www.building.govt.nz/building-code-compliance/g-services-and-facilities/g6-airborne-and-impact-sound/")
    End Sub

    Private Sub Node29_NodeClick(sender As Object, e As EventArgs) Handles Node29.NodeClick
        Process.Start("https://www.building.govt.nz/building-code-compliance/g-services-and-facilities/g7-natural-light/")
    End Sub

    Private Sub Node30_NodeClick(sender As Object, e As EventArgs) Handles Node30.NodeClick
        Process.Start("https://www.building.govt.nz/building-code-compliance/g-services-and-facilities/g8-artificial-light/")
    End Sub

    Private Sub Node31_NodeClick(sender As Object, e As EventArgs) Handles Node31.NodeClick
        Process.Start("https://www.building.govt.nz/building-code-compliance/g-services-and-facilities/g9-electricity/")
    End Sub

    Private Sub Node32_NodeClick(sender As Object, e As EventArgs) Handles Node32.NodeClick
        Process.Start("https://www.building.govt.nz/building-code-compliance/g-services-and-facilities/g10-piped-services/")
    End Sub

    Private Sub Node33_NodeClick(sender As Object, e As EventArgs) Handles Node33.NodeClick
        Process.Start("https://www.building.govt.nz/building-code-compliance/g-services-and-facilities/g11-gas-as-an-energy-source/")
    End Sub

    Private Sub Node34_NodeClick(sender As Object, e As EventArgs) Handles Node34.NodeClick
        Process.Start("https://www.building.govt.nz/building-code-compliance/g-services-and-facilities/g12-water-supplies/")
    End Sub

    Private Sub Node35_NodeClick(sender As Object, e As EventArgs) Handles Node35.NodeClick
        Process.Start("https://www.building.govt.nz/building-code-compliance/g-services-and-facilities/g13-foul-water/")
    End Sub

    Private Sub Node36_NodeClick(sender As Object, e As EventArgs) Handles Node36.NodeClick
        Process.Start("https://www.building.govt.nz/building-code-compliance/g-services-and-facilities/g14-industrial-liquid-waste/")
    End Sub

    Private Sub Node37_NodeClick(sender As Object, e As EventArgs) Handles Node37.NodeClick
        Process.Start("https://www.building.govt.nz/building-code-compliance/g-services-and-facilities/g15-solid-waste/")
    End Sub

    Private Sub Node38_NodeClick(sender As Object, e As EventArgs) Handles Node38.NodeClick
        Process.Start("https://www.building.govt.nz/building-code-compliance/h-energy-efficiency/h1-energy-efficiency/")
    End Sub

    ''' <summary>
    ''' Holding Shift stops the drag from starting. Holding Ctrl sets editMode on the drop event,
    ''' and a plain drag clears it.
    ''' </summary>
    Private Sub AdvTree_KNTree_NodeDragStart(sender As Object, e As EventArgs) Handles AdvTree_KNTree.NodeDragStart
        'Check that Shift is NOT down
        If Not My.Computer.Keyboard.ShiftKeyDown Then

            'Start Dragging

            Try
                ' sender is taken as the dragged node. For a top-level node, Parent is Nothing, so
                ' pNode is Nothing as well.
                Dim cNode = CType(sender, DevComponents.AdvTree.Node)
                Dim pNode As DevComponents.AdvTree.Node = cNode.Parent


                Dim drpEvent As New IDropEvent

                If My.Computer.Keyboard.CtrlKeyDown Then
                    drpEvent.editMode = True
                Else
                    drpEvent.editMode = False
                End If

                drpEvent.selNode = cNode
                drpEvent.pNode = pNode

                ' The drop (IDropEvent.Execute) arms the dropped node and the auto-closer; a drag
                ' released outside every view drops nothing and leaves neither for a later tag.
                ' Exceptions during the drag are swallowed, so a failed drag ends without a
                ' message.
                UIApplication.DoDragDrop(cNode, drpEvent)

            Catch ex As Exception

            End Try

        End If

    End Sub

    ''' <summary>
    ''' The three mode handlers differ only in the mode string, icon, colour table and tooltip. The
    ''' settings string "Element", "Material" or "User" is the value other code reads. Save is
    ''' called at once, so the mode persists into later sessions.
    ''' </summary>
    Private Sub SplitBtn_Element_Click(sender As Object, e As EventArgs) Handles SplitBtn_Element.Click

        My.Settings.sIsElementMode = "Element"
        Me.SPlitBtn_Host.Image = My.Resources.KNElementIcon16x16Trans
        Me.SPlitBtn_Host.ColorTable = CType(2, eButtonColor)

        Me.SPlitBtn_Host.Tooltip = "Element Keynote Mode"
        My.Settings.Save()

    End Sub

    Private Sub SplitBtn_Material_Click(sender As Object, e As EventArgs) Handles SplitBtn_Material.Click

        My.Settings.sIsElementMode = "Material"
        Me.SPlitBtn_Host.Image = My.Resources.KNMaterialIcon16x16Trans
        Me.SPlitBtn_Host.ColorTable = CType(0, eButtonColor)


        Me.SPlitBtn_Host.Tooltip = "Material Keynote Mode"
        My.Settings.Save()

    End Sub

    Private Sub PlitBtn_User_Click(sender As Object, e As EventArgs) Handles PlitBtn_User.Click

        My.Settings.sIsElementMode = "User"
        Me.SPlitBtn_Host.Image = My.Resources.KNUserIcon16x16
        Me.SPlitBtn_Host.ColorTable = CType(4, eButtonColor)

        Me.SPlitBtn_Host.Tooltip = "User Keynote Mode"
        My.Settings.Save()

    End Sub

End Class
