' Builds and refreshes the keynote tree palette on the main form and manages its expandable side
' panels. refreshKBPallette reads the keynote text file at docKNPathLoc. When a marker line
' appears, it builds a MasterKeyver2 branch from mspecSpecexport.xml in the same folder, then adds
' project keynotes listed after a second marker and a draggable tag-family node.
' refreshKBPalletteNew instead rebuilds the top level from the in-memory kn_NextGenDoc collection,
' giving each node a placeholder child for later expansion. Both write AdvTree_KNTree, and the
' first also sets masterKNNode and UserKNNode for other handlers. The panel handler keeps one
' ExpandablePanel open at a time, switching title styles through setSectedTitle and unSectedTitle.
Imports System.IO
Imports Autodesk.Revit.UI
Imports Autodesk.Revit
Imports Autodesk.Revit.DB
Imports System.Drawing.Drawing2D
Imports DevComponents
Imports DevComponents.AdvTree
Imports DevComponents.DotNetBar
Imports DevComponents.Editors
Imports VB = Microsoft.VisualBasic
Imports DevComponents.DotNetBar.Controls
Imports System.Xml

Partial Public Class frm_mewMainUI


    ''' <summary>
    ''' Idling handler that detaches itself first, so it runs on only the next idle event before
    ''' setting isRevitIdol; any exception is discarded and leaves the flag unchanged.
    ''' </summary>
    Private Sub revitidol(sender As Object, e As Autodesk.Revit.UI.Events.IdlingEventArgs)
        Try
            RemoveHandler sharedUIApp.Idling, AddressOf revitidol

            isRevitIdol = True
        Catch ex As Exception

        End Try

    End Sub


    ''' <summary>
    ''' Rebuilds the tree in one pass over the keynote file; nothing happens when docKNPathLoc is
    ''' empty or names no file, and any exception goes to errorReport with the tree left as far as
    ''' it got.
    ''' </summary>
    Sub refreshKBPallette()

        Try
            If docKNPathLoc <> "" Then
                If File.Exists(docKNPathLoc) Then
                    ' Stays False until the "#User Specific Keynotes" line is read; only lines
                    ' after it are parsed as project keynotes.
                    Dim isuserdefined As Boolean = False
                    Using inStreamReader As New StreamReader(docKNPathLoc)
                        Dim sline As String = inStreamReader.ReadLine
                        Do While sline IsNot Nothing

                            ' The XML branch is built only when this exact line appears; without
                            ' it the tree is not cleared here and UserKNNode is not recreated.
                            If sline = "#Masterspec Specific Keynotes" Then

                                Dim xmlDoc As New XmlDocument()
                                ' The export is expected beside the keynote file; a missing or
                                ' malformed file throws and ends the whole refresh through
                                ' errorReport.
                                xmlDoc.Load(System.IO.Path.GetDirectoryName(docKNPathLoc) & "\mspecSpecexport.xml")

                                Dim workclauses As XmlNodeList = xmlDoc.SelectNodes("SpecDataResponse/SpecData/Specification/WorkSections")


                                AdvTree_KNTree.Nodes.Clear()

                                Dim masterspecNode As New DevComponents.AdvTree.Node
                                masterspecNode.Text = "MasterKeyver2 Keynotes"
                                masterspecNode.ContextMenu = CMS_MSRMCMenu
                                masterspecNode.Style = nodeStyleBold()
                                AdvTree_KNTree.Nodes.Add(masterspecNode)

                                masterKNNode = masterspecNode

                                For Each worksectionsXmlNode As XmlNode In workclauses

                                    For Each worksectionitemNode As XmlNode In worksectionsXmlNode.ChildNodes

                                        ' Child elements are read by position, not name: index 0
                                        ' feeds clause tags, indexes 1 and 2 form the section code
                                        ' and index 3 is the title, so an item with fewer than
                                        ' four elements throws.
                                        Dim worksectionFields As New List(Of String)


                                        For Each worksectionitemInfs As XmlElement In worksectionitemNode.ChildNodes
                                            worksectionFields.Add(worksectionitemInfs.InnerText)
                                        Next


                                        Dim worksectionnode As New DevComponents.AdvTree.Node
                                        worksectionnode.ContextMenu = CMS_MSRMCMenu
                                        ' For fields "x", "A", "10", "Walls" the node reads "A10 -
                                        ' Walls" and its Tag is "A10".
                                        worksectionnode.Text = worksectionFields.Item(1) & worksectionFields.Item(2) & " - " & worksectionFields.Item(3)
                                        worksectionnode.Tag = worksectionFields.Item(1) & worksectionFields.Item(2)


                                        masterspecNode.Nodes.Add(worksectionnode)

                                        ' Scans the same children again to find the Clauses
                                        ' element, whose children are this worksection's clauses.
                                        For Each clauseorsection As XmlNode In worksectionitemNode.ChildNodes
                                            If clauseorsection.Name = "Clauses" Then

                                                For Each clausenode As XmlNode In clauseorsection.ChildNodes
                                                    Dim clauseFields As New List(Of String)


                                                    For Each clauseInf As XmlElement In clausenode.ChildNodes
                                                        clauseFields.Add(clauseInf.InnerText)
                                                    Next

                                                    Dim clauseTreeNode As New DevComponents.AdvTree.Node
                                                    clauseTreeNode.ContextMenu = CMS_MSRMCMenu

                                                    ' Clause index 1 is the number, prefixed with "4.",
                                                    ' and index 2 the title, so fields "c7", "3",
                                                    ' "Mortar" display "4.3 Mortar".
                                                    clauseTreeNode.Text = "4." & clauseFields.Item(1) & " " & clauseFields.Item(2)


                                                    Dim kntags As New List(Of String)
                                                    kntags.Add(worksectionFields.Item(0))
                                                    kntags.Add(clauseFields.Item(0))
                                                    kntags.Add("4." & clauseFields.Item(1))


                                                    ' Tag is a three-string list: worksection index 0,
                                                    ' clause index 0 and the prefixed number, e.g. "x",
                                                    ' "c7", "4.3".
                                                    clauseTreeNode.Tag = kntags
                                                    AddHandler clauseTreeNode.NodeMouseDown, AddressOf clauseNodeMouseDown

                                                    worksectionnode.Nodes.Add(clauseTreeNode)

                                                Next
                                            End If
                                        Next


                                    Next
                                Next


                                ' Created while the masterspec marker line is processed, so the
                                ' Else branch below already targets this new node for that same
                                ' line.
                                Dim userDefined As New DevComponents.AdvTree.Node
                                userDefined.Text = "Project Keynotes"
                                userDefined.Style = nodeStyleBold()
                                UserKNNode = userDefined
                                AdvTree_KNTree.Nodes.Add(UserKNNode)

                            End If


                            ' The marker test sits at the end of the loop, so the "#User Specific
                            ' Keynotes" line itself still goes to the Else branch and only later
                            ' lines reach this one.
                            If isuserdefined = True Then
                                If sline.StartsWith("#") Then
                                Else
                                    ' Columns are tab-separated: number, text, second text. "B2"
                                    ' alone gives one column, leaving both texts empty;
                                    ' "B2<tab>Brick" gives two, and reading index 2 throws inside
                                    ' its Try, leaving KNTXT2 empty.
                                    Dim sline_arry() As String = VB.Split(sline, vbTab)
                                    Dim KNNum As String = sline_arry(0)
                                    Dim KNTXT As String = ""
                                    Dim KNTXT2 As String = ""
                                    If sline_arry.Count > 1 Then
                                        Try
                                            KNTXT = sline_arry(1)
                                        Catch ex As Exception
                                        End Try
                                        Try
                                            KNTXT2 = sline_arry(2)
                                        Catch ex As Exception
                                        End Try
                                    End If

                                    ' A node is added only when the second column is empty; lines
                                    ' carrying keynote text are read but produce no node.
                                    If KNTXT = "" Then

                                        Dim treenode As New DevComponents.AdvTree.Node
                                        treenode.Text = KNNum
                                        treenode.Name = "custom"

                                        Dim kntags As New List(Of String)
                                        kntags.Add(KNNum)
                                        kntags.Add(KNTXT)
                                        kntags.Add(KNTXT2)
                                        treenode.Tag = kntags

                                        treenode.ContextMenu = CMS_CKNEditors

                                        AddHandler treenode.NodeMouseDown, AddressOf clauseUserNodeMouseDown


                                        UserKNNode.nodes.Add(treenode)
                                        ' dummyTag gives the node a child, so it shows as
                                        ' expandable.
                                        treenode.Nodes.Add(dummyTag)

                                        ' Once any project keynote is added, the load menu is
                                        ' removed from the Project Keynotes root.
                                        UserKNNode.ContextMenu = Nothing
                                    End If

                                End If
                            Else
                                ' Runs for every line before the user marker, the marker included,
                                ' and relies on UserKNNode already holding a node.
                                UserKNNode.ContextMenu = CMS_LoadCustomKeynotes
                            End If



                            If sline = "#User Specific Keynotes" Then
                                isuserdefined = True
                            End If

                            sline = inStreamReader.ReadLine
                        Loop
                    End Using


                    ' Added after the file is fully read, so the tag group sits below the keynote
                    ' branches.
                    Dim tagGroupNode As New DevComponents.AdvTree.Node
                    tagGroupNode.Text = "Masterspec Keynote Tag"
                    tagGroupNode.Style = nodeStyleBold()
                    AdvTree_KNTree.Nodes.Add(tagGroupNode)

                    Dim tagFamilyNode As New DevComponents.AdvTree.Node
                    tagFamilyNode.Text = "Masterspec_KN_Tag.RFA"
                    tagFamilyNode.Tooltip = "Drag and Drop to load and insert Sample Keynote Tag."
                    ' Besides the tooltip, the mouse-down handler is the only behaviour given to
                    ' this node here.
                    AddHandler tagFamilyNode.NodeMouseDown, AddressOf KNTagNodeMouseDown
                    tagGroupNode.Nodes.Add(tagFamilyNode)

                End If
            End If
        Catch ex As Exception
            errorReport(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Builds only the root level, from kn_NextGenDoc entries whose KeynoteParant is "Root"; deeper
    ''' levels are not built here.
    ''' </summary>
    Sub refreshKBPalletteNew()

        ' The rebuilt tree holds no search, so its nodes load their children again on expand.
        Searching = False

        ' The LINQ query is deferred and is evaluated in the loop below, after the tree is
        ' cleared.
        Dim rootKeynotes = From knodes In kn_NextGenDoc Where knodes.KeynoteParant = "Root" Select knodes

        AdvTree_KNTree.Nodes.Clear()

        ' BeginUpdate and EndUpdate batch repaints while the nodes are added.
        AdvTree_KNTree.BeginUpdate()
        For Each knode In rootKeynotes


            Dim tnode As New Node
            tnode.Name = knode.KeynoteNo

            Dim knnoCell As New Cell

            knnoCell.Text = knode.KeynoteNo

            Dim kntxtCell As New Cell
            kntxtCell.Text = ""
            ' An empty KeynoteText leaves the second cell blank rather than showing a bare " - ".
            If knode.KeynoteText <> "" Then
                kntxtCell.Text = " - " & knode.KeynoteText

            End If

            knnoCell.Editable = False
            kntxtCell.Editable = False

            tnode.Cells.Add(knnoCell)
            tnode.Cells.Add(kntxtCell)

            tnode.Tag = knode

            ' This empty child makes the node expandable before its real children exist.
            Dim cn As New Node
            tnode.Nodes.Add(cn)

            Dim statusdisplay As String = ""

            ' statusdisplay can become non-empty only through formatNodeTxt, which is called just
            ' for "DuplicateWS" entries; all other tooltips show no status.
            If knode.KeynoteStatus = "DuplicateWS" Then

                formatNodeTxt(tnode, statusdisplay)

            End If

            ' Only these four labels gain the prefix, e.g. "In Sync" becomes "   Status: In Sync";
            ' any other text is appended unchanged.
            If statusdisplay = "Out of Sync" Then
                statusdisplay = "   Status: " & statusdisplay
            ElseIf statusdisplay = "In Sync" Then
                statusdisplay = "   Status: " & statusdisplay
            ElseIf statusdisplay = "Duplicate Worksection" Then
                statusdisplay = "   Status: " & statusdisplay
            ElseIf statusdisplay = "Keynote Deleted" Then
                statusdisplay = "   Status: " & statusdisplay
            End If


            ' The provider binds the tooltip to this node and is kept on the keynote object, so
            ' code holding the keynote can reach it.
            Dim nosp As New NodeSuperTooltipProvider(tnode)
            knode.superToolTipProv = nosp
            ' The tooltip combines the keynote number, the modifier name looked up from
            ' PersonModifiedGUID with the date and status, and the keynote text, plus the small
            ' MasterKey icon.
            SuperTooltip1.SetSuperTooltip(nosp, New SuperTooltipInfo(knode.KeynoteNo, PersonModified(knode.PersonModifiedGUID) & " - " & knode.dateModified & statusdisplay, knode.KeynoteText, My.Resources.MasterKeyIconS, Nothing, eTooltipColor.Info, True, False, Size.Empty))


            tnode.Tag = knode

            AdvTree_KNTree.Nodes.Add(tnode)

        Next

        AdvTree_KNTree.EndUpdate()

    End Sub

    ''' <summary>
    ''' Returns every line of the keynote file in order, including blank and "#" lines; an empty
    ''' file gives an empty list, and a missing path throws to the caller.
    ''' </summary>
    Private Function getallKNLines() As List(Of String)
        Dim inStreamReader As New StreamReader(docKNPathLoc)
        Dim sline As String = inStreamReader.ReadLine

        Dim linelist As New List(Of String)

        Do While sline IsNot Nothing
            linelist.Add(sline)
            sline = inStreamReader.ReadLine
        Loop
        inStreamReader.Close()

        Return linelist

    End Function



    'Properties panel expanded only one at a time
    Private Sub ExpandablePanel2_ExpandedChanging(ByVal sender As Object, ByVal e As DevComponents.DotNetBar.ExpandedChangeEventArgs)


        ' Only mouse-driven changes are handled; other sources pass unchanged.
        If e.EventSource = eEventSource.Mouse Then
            If e.NewExpandedValue = False Then
                ' Clicking an open panel's title cannot close it, so one panel stays open.
                e.Cancel = True
            Else
                Dim expPanel As ExpandablePanel = CType(sender, ExpandablePanel)

                Dim controlList As New List(Of Control)
                ' FindControlRecursive walks the whole form, so panels nested in any container are
                ' included.
                For Each expPanelobj In FindControlRecursive(controlList, Me, GetType(ExpandablePanel))

                    Dim itemppanel As ExpandablePanel = CType(expPanelobj, DevComponents.DotNetBar.ExpandablePanel)
                    ' ExpandablePanel1 is excluded, keeping its state and style whichever panel is
                    ' opened.
                    If itemppanel.Name <> expPanel.Name AndAlso itemppanel.Name <> "ExpandablePanel1" Then
                        itemppanel.Expanded = False
                        unSectedTitle(itemppanel)
                    End If

                Next
                If e.NewExpandedValue = True Then
                    setSectedTitle(expPanel)
                Else
                    unSectedTitle(expPanel)
                End If

            End If
        End If
    End Sub

    ''' <summary>
    ''' Depth-first walk that adds parent and each descendant whose type is exactly ctrlType
    ''' (subclasses do not match) to list, then returns that same list; a Nothing parent returns
    ''' list unchanged.
    ''' </summary>
    Public Shared Function FindControlRecursive(ByVal list As List(Of Control), ByVal parent As Control, ByVal ctrlType As System.Type) As List(Of Control)
        If parent Is Nothing Then Return list
        If parent.[GetType]() Is ctrlType Then
            list.Add(parent)
        End If
        For Each ctl As Control In parent.Controls
            FindControlRecursive(list, ctl, ctrlType)
        Next
        Return list
    End Function

    ''' <summary>
    ''' Selected look: a pressed-colour title gradient, bold 9.75 pt white title text and a hidden
    ''' expand button.
    ''' </summary>
    Private Sub setSectedTitle(ByVal expPanel As ExpandablePanel)

        expPanel.Style.BackColor1.ColorSchemePart = eColorSchemePart.PanelBackground
        expPanel.Style.BackColor2.ColorSchemePart = eColorSchemePart.PanelBackground2
        expPanel.Style.Border = eBorderType.SingleLine
        expPanel.Style.BorderColor.ColorSchemePart = eColorSchemePart.BarDockedBorder
        expPanel.Style.ForeColor.ColorSchemePart = eColorSchemePart.ItemText
        expPanel.Style.GradientAngle = 90
        expPanel.ExpandButtonVisible = False


        expPanel.StyleMouseDown.BackColor1.Color = System.Drawing.Color.FromArgb(255, 128, 128)

        expPanel.TabIndex = 0
        expPanel.TitleHeight = 30

        expPanel.TitleStyle.Alignment = StringAlignment.Center

        expPanel.TitleStyle.BackColor1.ColorSchemePart = eColorSchemePart.ItemPressedBackground
        expPanel.TitleStyle.BackColor2.ColorSchemePart = eColorSchemePart.ItemPressedBackground2
        expPanel.TitleStyle.Border = eBorderType.RaisedInner

        expPanel.TitleStyle.BorderColor.ColorSchemePart = eColorSchemePart.PanelBorder
        expPanel.TitleStyle.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        expPanel.TitleStyle.ForeColor.Color = System.Drawing.Color.White
        expPanel.TitleStyle.GradientAngle = 90


    End Sub

    ''' <summary>
    ''' Unselected look: the title uses panel background and panel text colours at regular 8.25 pt,
    ''' and the expand button is shown again; body settings match setSectedTitle.
    ''' </summary>
    Private Sub unSectedTitle(ByVal expPanel As ExpandablePanel)
        expPanel.Style.BackColor1.ColorSchemePart = eColorSchemePart.PanelBackground
        expPanel.Style.BackColor2.ColorSchemePart = eColorSchemePart.PanelBackground2
        expPanel.Style.Border = eBorderType.SingleLine
        expPanel.Style.BorderColor.ColorSchemePart = eColorSchemePart.BarDockedBorder
        expPanel.Style.ForeColor.ColorSchemePart = eColorSchemePart.ItemText
        expPanel.ExpandButtonVisible = True
        expPanel.Style.GradientAngle = 90
        expPanel.StyleMouseDown.BackColor1.Color = System.Drawing.Color.FromArgb(255, 128, 128)
        expPanel.TabIndex = 0
        expPanel.TitleHeight = 30

        expPanel.TitleStyle.Alignment = StringAlignment.Center

        expPanel.TitleStyle.BackColor1.ColorSchemePart = eColorSchemePart.PanelBackground
        expPanel.TitleStyle.BackColor2.ColorSchemePart = eColorSchemePart.PanelBackground2
        expPanel.TitleStyle.Border = eBorderType.RaisedInner

        expPanel.TitleStyle.BorderColor.ColorSchemePart = eColorSchemePart.PanelBorder
        expPanel.TitleStyle.ForeColor.ColorSchemePart = eColorSchemePart.PanelText
        expPanel.TitleStyle.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        expPanel.TitleStyle.GradientAngle = 90
    End Sub

End Class
