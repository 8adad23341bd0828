' Hosts a Revit dockable WPF pane that shows a keynote tree built from the active document's
' tab-separated keynote file, where each line holds a key, a text and a parent key. When
' SharedVars.Masterspec is True, a file section starting at the spec header is shown as a section
' and clause tree read from an XML export in the same folder, and user keynotes follow the "#User
' Specific Keynotes" line. Add, remove and import edits rewrite the file and then reload the
' allKNLines cache, which lazy node expansion and search read. Shared timers poll the file's write
' time. A refresh runs an external connector, rewrites the file and raises a Revit external event
' with the results.
Imports System.Windows.Markup
Imports Autodesk.Revit.UI
Imports System.ServiceModel
Imports System.Windows
Imports System.Windows.Controls.TreeView
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Diagnostics
Imports System.IO
Imports Microsoft.Win32
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI.Events
Imports Autodesk.Revit.DB.Events
Imports Autodesk.Revit.UI.Selection
Imports System.Windows.Media
Imports System.Xml
Imports System.Timers
Imports Autodesk.Windows
Imports Autodesk.Internal.InfoCenter
''' <summary>
''' Revit calls SetupDockablePane to take this page as the pane content. The instance members run
''' from WPF and Revit events and share the fields below with the static SharedVars state.
''' </summary>
Class frm_Main
    Implements IDockablePaneProvider
    ''' <summary>
    ''' Set to True by doesClauseStillExit when a clause keeps its GUID and number but its text
    ''' differs between the old and new exports.
    ''' </summary>
    Dim reloadKNFile As Boolean = False
    Dim pageHandlersAdded As Boolean = False
    ''' <summary>
    ''' Flat list read in groups of five: a GUID, a number or new key, a text, the kind
    ''' ("WorkSection" or "Clause") and the action ("Remove" or "Update"). compareExportedXMLS
    ''' clears it and hands it to the external event handler.
    ''' </summary>
    Dim clausestoBeUpdated As New List(Of String)
    Dim MspecAssigned As Boolean = False
    ''' <summary>
    ''' Typed Object, so calls such as items.clear resolve at run time. After a tree build it points
    ''' at the user root then in TView; before any build it points at a detached item.
    ''' </summary>
    Dim UserKNNode As Object = New TreeViewItem
    ''' <summary>
    ''' Spec root that searchMSKN filters; it is set whenever a spec tree is built.
    ''' </summary>
    Dim masterKNNode As Object = New TreeViewItem
    Dim knPath As String
    ''' <summary>
    ''' Shared timer: first a 2-second poll for SharedVars.DocStateIni, then the 10-second keynote
    ''' file check that replaces it.
    ''' </summary>
    Private Shared aTimer As Timer
    ''' <summary>
    ''' User-section lines captured by getExistingCustKN before refreshSpecDoc rewrites the file.
    ''' btn_ProDocName_Copy_Click appends whatever is left here after the refresh, and
    ''' refreshSpecDoc clears the list in the cases where those lines are kept some other way.
    ''' </summary>
    Dim customClausesToBeKept As New List(Of String)
    ''' <summary>
    ''' In-memory copy of the keynote file lines. cKNExpanded_click builds children from it, so
    ''' every write to the file is followed by a fresh getallKNLines. Search swaps in the user-only
    ''' lines for a moment and then restores the full list.
    ''' </summary>
    Dim allKNLines As New List(Of String)
    ''' <summary>
    ''' Line texts, with key, text and parent joined by tabs, that removeKN_Click drops from the
    ''' file: the chosen node first, then its descendants from getTVItoDelete.
    ''' </summary>
    Dim listToDelete As New List(Of String)
    Dim tmpTreeView As New TreeView
    ''' <summary>
    ''' Rectangle takes left, top, right and bottom, so the floating pane starts 700 by 700 at
    ''' 10,10. The external event and its handler are created here, before any refresh sets handler
    ''' fields and calls Raise. The 2-second timer then starts the out-of-date polling, and any
    ''' exception goes to shared_Error.errorReport.
    ''' </summary>
    Public Sub SetupDockablePane(data As DockablePaneProviderData) Implements IDockablePaneProvider.SetupDockablePane

        Try

            data.FrameworkElement = Me
            data.InitialState.DockPosition = DockPosition.Bottom

            data.InitialState.SetFloatingRectangle(New Autodesk.Revit.DB.Rectangle(10, 10, 710, 710))
            SharedVars.handler = New ExtEvent

            SharedVars.ExEvent = ExternalEvent.Create(SharedVars.handler)
            ' AutoReset keeps its default of True, so Elapsed repeats every 2 seconds on a
            ' thread-pool thread until OnTimedEvent swaps the timer.
            aTimer = New Timer(2000)
            aTimer.Enabled = True
            AddHandler aTimer.Elapsed, AddressOf OnTimedEvent


            Dim fakeKB As Autodesk.Internal.InfoCenter.ResultItem = New Autodesk.Internal.InfoCenter.ResultItem

        Catch ex As Exception
                    shared_Error.errorReport(ex)

        End Try

    End Sub

    ''' <summary>
    ''' Runs on the timer's thread and touches only shared state. Until SharedVars.DocStateIni is
    ''' True it does nothing, so the write-time check starts only after that flag is set.
    ''' </summary>
    Private Shared Sub OnTimedEvent(source As Object, e As ElapsedEventArgs)

        If SharedVars.DocStateIni = True Then
            ' The handler is detached and the 2 s timer disposed before aTimer is reassigned,
            ' because afterwards the name points at the new timer.
            RemoveHandler aTimer.Elapsed, AddressOf OnTimedEvent
            aTimer.Dispose()
            aTimer = New Timer(10000)

            aTimer.Enabled = True
            AddHandler aTimer.Elapsed, AddressOf CheckKNDateTimedEvent
        End If
    End Sub
    ''' <summary>
    ''' Compares the write time recorded by Application_ViewActivated with the file's current one,
    ''' both as time-of-day text from ToLongTimeString. Example: a recorded 3:15:02 PM and a new
    ''' save at 3:16:40 PM give different strings, so KNFileOutOfDate becomes True. The method sets
    ''' the flag but never clears it or docKNTime; TView_MouseEnter acts on it on the UI thread.
    ''' Nothing is checked while the notification flag is up or when no path or time is stored.
    ''' </summary>
    Private Shared Sub CheckKNDateTimedEvent(source As Object, e As ElapsedEventArgs)
        If SharedVars.notificationDiaShowing = False Then
            If SharedVars.docKNPathLoc <> "" Then
                If SharedVars.docKNTime <> "" Then

                    If SharedVars.docKNTime <> System.IO.File.GetLastWriteTime(SharedVars.docKNPathLoc).ToLongTimeString Then

                        SharedVars.KNFileOutOfDate = True

                    End If

                End If
            End If
        End If

    End Sub

    Public Sub showNotBool()


    End Sub

    ''' <summary>
    ''' Builds the tree for a keynote file outside spec mode: one user root, plus a root node for
    ''' each line whose second field is empty or missing. Deeper lines are not read here. Each root
    ''' carries a placeholder child, and cKNExpanded_click fills in the real children from
    ''' allKNLines on the first expand. Example: "A10" followed by two tabs becomes a root, while
    ''' the line "A10.1", "Wall", "A10" appears only when A10 is expanded. Lines starting with # are
    ''' skipped.
    ''' </summary>
    Private Sub builduserKN()
        Try

            If SharedVars.docKNPathLoc <> "" Then

                If System.IO.File.Exists(SharedVars.docKNPathLoc) Then

                    Dim usrKn As Boolean = False
                    Dim sr As New IO.StreamReader(SharedVars.docKNPathLoc)
                    Dim strln As String

                    strln = sr.ReadLine
                    Dim userRootNode = New TreeViewItem
                    userRootNode.Header = "Keynotes Loaded"
                    ' The empty key in the root's Tag gives keynotes added under it an empty
                    ' parent field, and cKNExpanded_click finds no children for it.
                    userRootNode.Tag = New List(Of String) From {"", "", ""}
                    TView.Items.Add(userRootNode)
                    UserKNNode = userRootNode
                    Do Until strln Is Nothing
                        If strln.StartsWith("#") Then
                        Else

                            Dim strlnParts() As String = Strings.Split(strln, vbTab)
                            Dim knKey As String = strlnParts(0)
                            Dim knText As String = Nothing
                            Dim parentKey As String = Nothing
                            If strlnParts.Count > 1 Then
                                knText = strlnParts(1)
                                If strlnParts.Count > 2 Then parentKey = strlnParts(2)

                            End If

                            ' knText stays Nothing for a line without tabs, and VB's = treats
                            ' Nothing as equal to "". Such lines, blank ones included, therefore
                            ' also become roots.
                            If knText = "" Then

                                Dim tmpNode As New TreeViewItem

                                tmpNode.Header = knKey
                                Dim tmp As New List(Of String)
                                tmp.Add(knKey)
                                tmp.Add(knText)
                                tmp.Add(parentKey)
                                tmpNode.Tag = tmp
                                tmpNode.ContextMenu = BuildMenu()
                                AddHandler tmpNode.Expanded, AddressOf cKNExpanded_click
                                AddHandler tmpNode.PreviewMouseLeftButtonDown, AddressOf clauseUserNodeMouseDown



                                userRootNode.Items.Add(tmpNode)
                                ' dummyTag is a Function called without parentheses. The empty
                                ' child only makes the expander arrow show until cKNExpanded_click
                                ' replaces it.
                                tmpNode.Items.Add(dummyTag)

                            End If


                        End If
                        strln = sr.ReadLine
                    Loop
                    sr.Close()
                End If
            End If

        Catch ex As Exception
                    shared_Error.errorReport(ex)

        End Try

    End Sub


    ''' <summary>
    ''' Sets the labels, then builds the tree. With SharedVars.Masterspec False it hands off to
    ''' builduserKN. Otherwise it scans the file: the spec header line triggers a rebuild of the
    ''' spec tree from the export XML and adds an empty user root. After that, each line following
    ''' the user header whose second field is empty becomes a user root. TView is cleared only when
    ''' the spec header is met, so a caller that needs a fresh tree clears it first, as
    ''' Application_ViewActivated does.
    ''' </summary>
    Public Sub refreshKBPallette()
        Try

            If SharedVars.docKNPathLoc <> "" Then

                If System.IO.File.Exists(SharedVars.docKNPathLoc) Then
                    lbl_1.Content = "KN File: " & SharedVars.docKNPathLoc
                    lbl_1.ToolTip = "KN File: " & SharedVars.docKNPathLoc
                Else
                    lbl_1.Content = "No keynote file found."
                    lbl_1.ToolTip = "No keynote file found."
                    ' Clearing the path makes later refreshes skip the file and label it as not
                    ' found.
                    SharedVars.docKNPathLoc = ""
                End If
                lbl_1.Visibility = Windows.Visibility.Visible
                lbl_2.Visibility = Windows.Visibility.Visible
            Else

                lbl_1.Content = "No keynote file found."
                lbl_1.ToolTip = "No keynote file found."
            End If

            If SharedVars.Masterspec = False Then
                TView.Items.Clear()
                lbl_2.Visibility = Windows.Visibility.Hidden
                builduserKN()
                Exit Sub
            End If

            lbl_2.Content = "MS Doc: Not Reporting Yet. "
            lbl_2.ToolTip = "MS Doc: Not Reporting Yet."
            If SharedVars.docKNPathLoc <> "" Then

                If System.IO.File.Exists(SharedVars.docKNPathLoc) Then

                    Dim usrKn As Boolean = False
                    Using sr As New IO.StreamReader(SharedVars.docKNPathLoc)
                        Dim strln As String

                        strln = sr.ReadLine
                        Do Until strln Is Nothing
                            ' The header is matched by exact, case-sensitive equality, so a line
                            ' with trailing spaces does not start the spec tree.
                            If strln = "#Masterspec Specific Keynotes" Then
                                Dim msXMLDoc As New XmlDocument
                                ' The export XML is read from the keynote file's own folder. If it
                                ' is missing, Load throws and the catch below reports it before
                                ' the tree has been cleared.
                                msXMLDoc.Load(IO.Path.GetDirectoryName(SharedVars.docKNPathLoc) & "\mspecSpecexport.xml")
                                ' Each child of a WorkSections element is a work section read by
                                ' position: child 0 is its GUID, children 1 and 2 join into the
                                ' section code, and child 3 is the title. Only the Clauses child
                                ' is looked up by name. Every child must be an element, or the
                                ' XmlElement loop variable fails its cast.
                                Dim sections As XmlNodeList = msXMLDoc.SelectNodes("SpecDataResponse/SpecData/Specification/WorkSections")


                                TView.Items.Clear()
                                Dim msNode = New TreeViewItem
                                msNode.Header = "MasterKeyver2 Keynotes"
                                AddHandler msNode.PreviewMouseDown, AddressOf expandOnMouseCLick


                                TView.Items.Add(msNode)
                                masterKNNode = msNode
                                For Each workSectionsNode As XmlNode In sections
                                    For Each wsNode As XmlNode In workSectionsNode.ChildNodes
                                        Dim paramList As New List(Of String)
                                        For Each paramChild As XmlElement In wsNode.ChildNodes
                                            paramList.Add(paramChild.InnerText)
                                        Next
                                        Dim sectionItem As New TreeViewItem
                                        ' Example: children GUID, "09", "210", "Plasterboard" give
                                        ' the header "09210 - Plasterboard" and the tag "09210".
                                        sectionItem.Header = paramList(1) & paramList(2) & " - " & paramList(3)


                                        sectionItem.Tag = paramList(1) & paramList(2)

                                        msNode.Items.Add(sectionItem)
                                        For Each wsField As XmlNode In wsNode.ChildNodes

                                            If wsField.Name = "Clauses" Then
                                                For Each clauseNode As XmlNode In wsField.ChildNodes
                                                    Dim clauseList As New List(Of String)
                                                    For Each paramChild As XmlElement In clauseNode.ChildNodes
                                                        clauseList.Add(paramChild.InnerText)
                                                    Next
                                                    Dim tmpClause As New TreeViewItem

                                                    ' Clause children are also read by position: 0 is
                                                    ' the clause GUID, 1 its number and 2 its text.
                                                    ' Number "3" with text "Framing" shows as "4.3
                                                    ' Framing". The Tag holding the section GUID, clause
                                                    ' GUID and "4.3" travels with the item into
                                                    ' DoDragDrop.
                                                    tmpClause.Header = "4." & clauseList(1) & " " & clauseList(2)
                                                    Dim tagL As New List(Of String)
                                                    tagL.Add(paramList(0))
                                                    tagL.Add(clauseList(0))
                                                    tagL.Add("4." & clauseList(1))
                                                    tmpClause.Tag = tagL
                                                    AddHandler tmpClause.PreviewMouseLeftButtonDown, AddressOf clauseNodeMouseDown
                                                    sectionItem.Items.Add(tmpClause)


                                                Next
                                            End If
                                        Next
                                    Next
                                Next

                                ' The user root is added right after the spec tree, so it exists
                                ' before the user header line turns on usrKn for the lines that
                                ' follow.
                                Dim userRootNode = New TreeViewItem
                                userRootNode.Header = "User Keynotes"
                                userRootNode.Tag = New List(Of String) From {"", "", ""}
                                TView.Items.Add(userRootNode)
                                UserKNNode = userRootNode


                            End If

                            ' This test runs before the header check below, so the user header
                            ' line itself is never parsed as a keynote.
                            If usrKn = True Then
                                Dim strlnParts() As String = Strings.Split(strln, vbTab)
                                Dim knKey As String = strlnParts(0)
                                Dim knText As String = Nothing
                                Dim parentKey As String = Nothing
                                If strlnParts.Count > 1 Then
                                    knText = strlnParts(1)
                                    If strlnParts.Count > 2 Then parentKey = strlnParts(2)
                                End If

                                If knText = "" Then

                                    Dim tmpNode As New TreeViewItem

                                    tmpNode.Header = knKey
                                    Dim tmp As New List(Of String)
                                    tmp.Add(knKey)
                                    tmp.Add(knText)
                                    tmp.Add(parentKey)
                                    tmpNode.Tag = tmp
                                    tmpNode.ContextMenu = BuildMenu()
                                    AddHandler tmpNode.Expanded, AddressOf cKNExpanded_click
                                    AddHandler tmpNode.PreviewMouseLeftButtonDown, AddressOf clauseUserNodeMouseDown


                                    UserKNNode.Items.Add(tmpNode)
                                    tmpNode.Items.Add(dummyTag)

                                End If

                            End If
                            If strln = "#User Specific Keynotes" Then
                                usrKn = True
                            End If

                            strln = sr.ReadLine

                        Loop
                    End Using
                End If
            End If

        Catch ex As Exception
                    shared_Error.errorReport(ex)

        End Try

    End Sub
    ''' <summary>
    ''' Copies the items into a list first, because Items cannot be cleared while it is being
    ''' enumerated, then re-adds them sorted by Header.
    ''' </summary>
    Private Sub orderSubNodes(ByVal pnode As TreeViewItem)
        Dim tmpTVIs As New List(Of TreeViewItem)
        For Each kn As TreeViewItem In pnode.Items
            tmpTVIs.Add(kn)
        Next

        ' Header is typed Object, so OrderBy uses the default comparer, which compares strings as
        ' text rather than numbers: "A10" sorts before "A2". The sort is stable, so equal headers
        ' keep their order.
        Dim ordered As IEnumerable(Of TreeViewItem) = tmpTVIs.OrderBy(Function(kn) kn.Header)

        pnode.Items.Clear()
        For Each tvi In ordered

            pnode.Items.Add(tvi)

        Next

    End Sub


    ''' <summary>
    ''' Climbs while the parent has exactly the same type as the node, so it returns the topmost
    ''' TreeViewItem, whose parent is the TreeView. A node with no parent is returned as is.
    ''' </summary>
    Private Function FindRootNode(ByVal treeNode As TreeViewItem) As TreeViewItem

        Do While Not treeNode.Parent Is Nothing

            If treeNode.GetType Is treeNode.Parent.GetType Then
                treeNode = treeNode.Parent
            Else
                Return treeNode
            End If

        Loop

        Return treeNode

    End Function

    ''' <summary>
    ''' Removes the selected user keynote and all its descendants from the file and the tree when
    ''' SharedCode.TD_DeleteKNQuestion returns True. The file is first copied to tmp.txt in the same
    ''' folder. It is then rewritten line by line from that copy, skipping every line equal to an
    ''' entry of listToDelete, duplicates included. allKNLines is read again afterwards so that
    ''' later expansions no longer show the removed lines.
    ''' </summary>
    Private Sub removeKN_Click(sender As Object, e As RoutedEventArgs)
        Try


            Dim selNode As TreeViewItem = TView.SelectedItem
            ' ExpandSubtree sets IsExpanded down the tree, which runs cKNExpanded_click on every
            ' node not yet loaded. getTVItoDelete therefore sees real children instead of
            ' placeholders.
            selNode.ExpandSubtree()
            If SharedCode.TD_DeleteKNQuestion = True Then

                listToDelete.Clear()
                ' The file line is rebuilt from the Tag as three tab-joined fields and must match
                ' a file line, trailing tabs aside. A line with other spacing or extra fields is not
                ' removed.
                listToDelete.Add(selNode.Tag(0) + vbTab + selNode.Tag(1) + vbTab + selNode.Tag(2))
                getTVItoDelete(selNode)

                ' Overwrites any existing tmp.txt in that folder. The original file is then opened
                ' with append False, which truncates it.
                IO.File.Copy(SharedVars.docKNPathLoc, Path.GetDirectoryName(SharedVars.docKNPathLoc) & "\tmp.txt", True)
                Dim strLine As String
                Dim copy As New StreamReader(Path.GetDirectoryName(SharedVars.docKNPathLoc) & "\tmp.txt")
                Dim paste As New StreamWriter(SharedVars.docKNPathLoc, False)
                strLine = copy.ReadLine
                Do Until strLine Is Nothing
                    For Each li In listToDelete
                        If li.TrimEnd(ControlChars.Tab) = strLine.TrimEnd(ControlChars.Tab) Then
                            strLine = copy.ReadLine
                            ' The next line is read before the jump, so the loop test after the
                            ' label sees the new line and a matched line is never written.
                            GoTo skip
                        End If
                    Next
                    paste.WriteLine(strLine)
                    strLine = copy.ReadLine

skip:
                Loop
                copy.Close()
                IO.File.Delete(Path.GetDirectoryName(SharedVars.docKNPathLoc) & "\tmp.txt")
                paste.Close()
                Dim tmpParent As TreeViewItem = selNode.Parent
                ' Nodes with this menu sit under the user root or under another keynote node, so
                ' their parent is a TreeViewItem.
                tmpParent.Items.Remove(selNode)
                SharedCode.showKNOutOfDateDialog()
                allKNLines = getallKNLines()
            End If
        Catch ex As Exception
                    shared_Error.errorReport(ex)

        End Try
    End Sub
    ''' <summary>
    ''' Depth-first walk that adds the line of each descendant. It reads Tag(0) to Tag(2) of every
    ''' child, so it depends on ExpandSubtree having replaced the placeholders, which have no Tag.
    ''' </summary>
    Private Sub getTVItoDelete(ByVal pnode As TreeViewItem)


        For Each kn As TreeViewItem In pnode.Items

            listToDelete.Add(kn.Tag(0) + vbTab + kn.Tag(1) + vbTab + kn.Tag(2))
            If kn.HasItems Then

                getTVItoDelete(kn)

            End If
        Next


    End Sub
    ''' <summary>
    ''' frm_addKN.addKN returns "name*number*level", or Nothing when cancelled; a '*' inside the
    ''' number stays in it. Level "1" adds under the selected node's grandparent, "2" as a child of
    ''' the selected node, and anything else as a sibling.
    ''' </summary>
    Private Sub addKN_Click(sender As Object, e As RoutedEventArgs)
        Try


            ' TView.SelectedItem is the right-clicked node because TView_ContextMenuOpening
            ' selects it before the menu opens.
            Dim selNode As TreeViewItem = TView.SelectedItem
            Dim parentpNode As TreeViewItem = selNode.Parent

            Dim afrm As New frm_addKN
            Dim addResult As String = afrm.addKN(allKNLines)
            If addResult IsNot Nothing Then

                Dim strParams() As String = Strings.Split(addResult, "*")
                Dim knKey As String = strParams(0)
                ' Example: "A20*Steel*stud*2" splits into four parts. The key is "A20", the text
                ' rejoins parts 1 and 2 as "Steel*stud", and the level is "2".
                Dim knText As String = String.Join("*", strParams, 1, strParams.Length - 2)
                Dim level As String = strParams(strParams.Length - 1)

                ' A keynote at the top has no level above it, so it gets a sibling there.
                If level = "1" AndAlso TypeOf parentpNode.Parent Is TreeViewItem Then
                    parentpNode = parentpNode.Parent
                ElseIf level = "2" Then
                    parentpNode = selNode
                End If


                Dim tmpNode As New TreeViewItem

                tmpNode.Header = knKey & " " & knText
                Dim tmp As New List(Of String)
                tmp.Add(knKey)
                tmp.Add(knText)
                ' The third field is the parent's key. Under the user root that key is "", which
                ' makes the new line a root.
                tmp.Add(parentpNode.Tag(0))
                tmpNode.Tag = tmp
                AddHandler tmpNode.Expanded, AddressOf cKNExpanded_click
                AddHandler tmpNode.PreviewMouseLeftButtonDown, AddressOf clauseUserNodeMouseDown


                    ' If the target has never been expanded, its placeholder is still there. Its
                    ' first expansion clears both items and rebuilds from allKNLines, which by
                    ' then holds the new line.
                    parentpNode.Items.Add(tmpNode)
                    tmpNode.Items.Add(dummyTag)
                    orderSubNodes(parentpNode)

                    ' Appended at the end of the file, so it lands in the last section. A spec
                    ' file without a user section gets its header first, or a refresh drops the line.
                    Dim sw As New StreamWriter(SharedVars.docKNPathLoc, True)
                    If allKNLines.Count > 0 AndAlso allKNLines(0) = "#Masterspec Specific Keynotes" AndAlso Not allKNLines.Contains("#User Specific Keynotes") Then sw.WriteLine("#User Specific Keynotes")
                    sw.WriteLine(knKey + vbTab + knText + vbTab + parentpNode.Tag(0))
                    sw.Close()
                    SharedCode.showKNOutOfDateDialog()
                    allKNLines = getallKNLines()


            End If
        Catch ex As Exception
                    shared_Error.errorReport(ex)

        End Try
    End Sub
    ''' <summary>
    ''' The balloon shows fixed category and title strings, with text as its tooltip. The values are
    ''' set on the item held in SharedVars.outOfDateResult before it is passed to the InfoCenter
    ''' palette.
    ''' </summary>
    Public Shared Sub ShowBalloonTip(ByVal category As String, ByVal title As String, ByVal text As String)

        SharedVars.outOfDateResult.Category = "Keynote File is out of Date."
        SharedVars.outOfDateResult.Title = "Your keynote file has been modified and needs" & System.Environment.NewLine & "to be reloaded.  Click on the button below and" & System.Environment.NewLine & "then click on the Reload Button in the next Dialog."
        SharedVars.outOfDateResult.TooltipText = text
        SharedVars.outOfDateResult.IsFavorite = False
        SharedVars.outOfDateResult.IsNew = False
        ComponentManager.InfoCenterPaletteManager.ShowBalloon(SharedVars.outOfDateResult)

    End Sub

    ''' <summary>
    ''' Has the signature of an InfoCenter result click handler and opens the same dialog that the
    ''' other out-of-date paths call.
    ''' </summary>
    Private Shared Sub outOfDateResult_ResultClicked(ByVal sender As Object, ByVal e As Autodesk.Internal.InfoCenter.ResultClickEventArgs)
        SharedCode.showKNOutOfDateDialog()

    End Sub

    ''' <summary>
    ''' Appends the chosen file's tabbed lines to the current keynote file, under a user header when
    ''' it has none yet, as a refresh keeps only the lines after the last one; the chosen file is
    ''' only read.
    ''' </summary>
    Private Sub importKNFile_Click(sender As Object, e As RoutedEventArgs)
        Try

            Dim dlg As New OpenFileDialog
            dlg.Filter = "Txt Files (*.txt)|*.txt"
            dlg.Multiselect = False
            dlg.Title = "Select Existing Keynote File to Import."

            If dlg.ShowDialog().Value = True Then
                Dim sw As New StreamWriter(SharedVars.docKNPathLoc, True)
                ' The header test reads the allKNLines cache, so it is only as current as the last
                ' getallKNLines.
                If Not allKNLines.Contains("#User Specific Keynotes") Then sw.WriteLine("#User Specific Keynotes")


                Dim tmp As New List(Of String)
                tmp.Add("")
                tmp.Add("")
                tmp.Add("")
                ' The user root's Tag is reset to three empty strings, so keynotes added under it
                ' stay roots with an empty parent field.
                UserKNNode.tag = tmp

                Dim fileName As String = dlg.FileName
                knPath = fileName
                Dim sr As New StreamReader(fileName)
                Dim ln As String
                ln = sr.ReadLine
                Do Until ln Is Nothing

                    Dim lnParts() As String = Strings.Split(ln, vbTab)
                    ' Lines without a tab, blank lines and # comments among them, are neither
                    ' shown nor copied. Example: "B10" with two empty tab fields becomes a root
                    ' and is copied. The line "B10.1", "Concrete", "B10" is only copied, and
                    ' appears when B10 expands.
                    If lnParts.Count = 1 Then
                        ln = sr.ReadLine
                    Else


                        Dim knKey As String = lnParts(0)
                        Dim knText As String = Nothing
                        Dim parentKey As String = Nothing
                        If lnParts.Count > 1 Then
                            knText = lnParts(1)
                            If lnParts.Count > 2 Then parentKey = lnParts(2)
                        End If


                        If knText = "" Then

                            Dim tmpNode As New TreeViewItem

                            tmpNode.Header = knKey
                            Dim tmpL As New List(Of String)
                            tmpL.Add(knKey)
                            tmpL.Add(knText)
                            tmpL.Add(parentKey)
                            tmpNode.Tag = tmpL
                            tmpNode.ContextMenu = BuildMenu()
                            AddHandler tmpNode.Expanded, AddressOf cKNExpanded_click
                            AddHandler tmpNode.PreviewMouseLeftButtonDown, AddressOf clauseUserNodeMouseDown


                            UserKNNode.Items.Add(tmpNode)
                            tmpNode.Items.Add(dummyTag)

                        End If

                        sw.WriteLine(ln)
                        ln = sr.ReadLine
                    End If
                Loop

                sr.Close()
                sw.Close()


                SharedCode.showKNOutOfDateDialog()
                allKNLines = getallKNLines()
            End If
        Catch ex As Exception
                    shared_Error.errorReport(ex)

        End Try

    End Sub
    ''' <summary>
    ''' Returns a new empty item on each call, since a WPF element can have only one parent.
    ''' </summary>
    Private Function dummyTag() As TreeViewItem
        Return New TreeViewItem
    End Function
    ''' <summary>
    ''' Loads a node's children on its first expand. The placeholder is cleared, every cached line
    ''' whose third field equals this node's key becomes a child with its own placeholder, and the
    ''' children are sorted. Example: key "A10" with the lines "A10.1", "Wall", "A10" and "A10.2",
    ''' "Roof", "A10" gives "A10.1 Wall" and "A10.2 Roof". Children show key and text, while roots
    ''' show only the key.
    ''' </summary>
    Private Sub cKNExpanded_click(sender As Object, e As RoutedEventArgs)
        Dim pNode As TreeViewItem = TryCast(sender, TreeViewItem)
        pNode.Items.Clear()

        Try


            For Each knLine In allKNLines

                Dim lineParts() As String = Strings.Split(knLine, vbTab)
                Dim knKey As String = lineParts(0)
                Dim knText As String = Nothing
                Dim parentKey As String = Nothing
                If lineParts.Count > 1 Then
                    knText = lineParts(1)
                    If lineParts.Count > 2 Then parentKey = lineParts(2)
                End If
                ' A node with an empty key, such as a blank line, has no children; "" would match
                ' every line without a parent, the blank line itself included.
                If pNode.Tag(0) <> "" AndAlso parentKey = pNode.Tag(0) Then

                    Dim tmpNode As New TreeViewItem

                    tmpNode.Header = knKey & " " & knText
                    Dim tmp As New List(Of String)
                    tmp.Add(knKey)
                    tmp.Add(knText)
                    tmp.Add(parentKey)

                    tmpNode.Tag = tmp
                    tmpNode.ContextMenu = BuildMenu()
                    AddHandler tmpNode.Expanded, AddressOf cKNExpanded_click
                    AddHandler tmpNode.PreviewMouseLeftButtonDown, AddressOf clauseUserNodeMouseDown


                    pNode.Items.Add(tmpNode)
                    tmpNode.Items.Add(dummyTag)
                End If
            Next
            ' Detaching after the first load keeps a later collapse and expand from reloading.
            ' Expanded bubbles, so detaching here also stops a child's expansion from reaching
            ' this node's handler and clearing its children.
            RemoveHandler pNode.Expanded, AddressOf cKNExpanded_click
            orderSubNodes(pNode)

        Catch ex As Exception
                    shared_Error.errorReport(ex)

        End Try
    End Sub


    ''' <summary>
    ''' Declared as a Function without a return type, so it returns Nothing; VB still binds it to
    ''' the ViewActivated event. Family documents hide the pane. For project documents, the keynote
    ''' path, write time, tree and cache are reloaded only on the first activation or when the
    ''' active document changes. Switching views inside one document only shows the pane.
    ''' </summary>
    Function Application_ViewActivated(sender As Object, args As Autodesk.Revit.UI.Events.ViewActivatedEventArgs)

        Dim _pane As DockablePane = SharedVars.formapp.GetDockablePane(SharedVars.docPaneID)


        If args.Document.IsFamilyDocument = False Then
            'Probe view activated


            If args.PreviousActiveView Is Nothing OrElse args.CurrentActiveView.Document IsNot args.PreviousActiveView.Document Then
                SharedVars.formdoc = args.CurrentActiveView.Document


                SharedVars.docKNPathLoc = SharedCode.getKNFilePath(args.CurrentActiveView.Document.PathName)
                If SharedVars.docKNPathLoc <> "" Then
                    ' Stored with ToLongTimeString, the same format that CheckKNDateTimedEvent
                    ' compares against.
                    SharedVars.docKNTime = System.IO.File.GetLastWriteTime(SharedVars.docKNPathLoc).ToLongTimeString
                End If


                TView.Items.Clear()
                refreshKBPallette()
                allKNLines = If(SharedVars.docKNPathLoc = "", New List(Of String), getallKNLines())
            End If
            _pane.Show()
        Else
            _pane.Hide()

        End If

    End Function
    ''' <summary>
    ''' Reads the WS_GUID string held on the project information element under the schema from
    ''' SharedCode.createPDataSchema. Any exception gives Nothing, which btn_ProDocName_Copy_Click
    ''' treats as no stored GUID.
    ''' </summary>
    Public Function readPI() As String
        Try


            Dim pInfo As ProjectInfo = SharedVars.formapp.ActiveUIDocument.Document.ProjectInformation
            Dim schema As ExtensibleStorage.Schema = SharedCode.createPDataSchema()

            Dim entity As ExtensibleStorage.Entity = pInfo.GetEntity(schema)
            Return entity.Get(Of String)(schema.GetField("WS_GUID"))
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Same read for the WS_DocName field. TView_MouseEnter shows the result in lbl_2, where
    ''' Nothing adds no text.
    ''' </summary>
    Public Function readPIDocName() As String
        Try


            Dim pInfo As ProjectInfo = SharedVars.formapp.ActiveUIDocument.Document.ProjectInformation
            Dim schema As ExtensibleStorage.Schema = SharedCode.createPDataSchema()

            Dim entity As ExtensibleStorage.Entity = pInfo.GetEntity(schema)
            Return entity.Get(Of String)(schema.GetField("WS_DocName"))
        Catch ex As Exception
            Return Nothing
        End Try


    End Function

    Private Sub btn_ProDocName_Click(sender As Object, e As RoutedEventArgs) Handles btn_ProDocName.Click


    End Sub
    Private Sub doesProJNameExist(node As TreeViewItem, ByVal name As String, ByVal status As String)


    End Sub
    ''' <summary>
    ''' Maps status words to display text. Any other value, Nothing included, gives "Archived".
    ''' </summary>
    Private Function getStatus(ByVal status As String) As String
        Select Case status
            Case "Complete"
                Return "Completed"
            Case "Editing"
                Return "Being Edited"
            Case Else
                Return "Archived"
        End Select
    End Function

    ''' <summary>
    ''' Runs the connector to export fresh spec data, then rebuilds the keynote file and tree from
    ''' it. On exit code 0 it compares the old and new exports and rewrites the file with the spec
    ''' header, a root line, one line per section and one line per clause. It then builds the
    ''' matching tree and adds an empty user root. A file that did not start with the spec header is
    ''' backed up first and can be merged back. Any other exit code leaves the tree empty and the
    ''' file unchanged. Last, the shared handler is given its fields and the event is raised.
    ''' </summary>
    Private Sub refreshSpecDoc(ByVal guid As String, ByVal newMSDoc As Boolean)
        Dim docName As String = ""
        Try

            TView.Items.Clear()

            Dim newDoc As Boolean = False
            ' The previous export is kept as the -bak XML so that compareExportedXMLS can compare
            ' it with the new one.
            If IO.File.Exists(IO.Path.GetDirectoryName(SharedVars.docKNPathLoc) & "\mspecSpecexport.xml") Then
                IO.File.Copy(IO.Path.GetDirectoryName(SharedVars.docKNPathLoc) & "\mspecSpecexport.xml", IO.Path.GetDirectoryName(SharedVars.docKNPathLoc) & "\mspecSpecexport-bak.xml", True)
            End If
            ' Spaces become '*' so the folder stays one space-separated argument: "C:\Proj A" is
            ' passed as "C:\Proj*A".
            Dim dir As String = IO.Path.GetDirectoryName(SharedVars.docKNPathLoc).Replace(" ", "*")

            ' Arguments in order: GUID, user name setting, password setting, folder.
            Dim param As String = guid & " " & My.Settings.sUserName & " " & My.Settings.sPassword & " " & dir
            ' The connector is looked up in a fixed folder under Program Files, with one subfolder
            ' per value of SharedVars.revitVer.
            Dim proDir As String = "C:\Program Files\Masterspec\Masterkey\" & SharedVars.revitVer

            Dim startInfo As New ProcessStartInfo(proDir & "\MSpecConnectorv2.exe", param)

            startInfo.UseShellExecute = False
            startInfo.CreateNoWindow = True
            Dim p As New Process()
            p.StartInfo = startInfo
            p.Start()

            ' WaitForExit blocks this UI thread until the connector ends, so the pane does not
            ' respond in the meantime.
            p.WaitForExit()
            If p.ExitCode = 0 Then
                ' Runs before the keynote file is rewritten, comparing the -bak export with the
                ' new one.
                compareExportedXMLS()

                If IO.File.Exists(SharedVars.docKNPathLoc) Then
                    Dim txtStrm As New StreamReader(SharedVars.docKNPathLoc)
                    Dim ln As String = txtStrm.ReadLine
                    txtStrm.Close()
                    ' A file already in spec form is overwritten without a backup. When the caller
                    ' is btn_ProDocName_Copy_Click, its user lines were captured by
                    ' getExistingCustKN and are appended again there.
                    If ln = "#Masterspec Specific Keynotes" Then
                    Else

                        ' The replace ignores case and covers every ".txt" in the path: "Keys.TXT"
                        ' becomes "Keys-bak.txt".
                        IO.File.Copy(SharedVars.docKNPathLoc, Strings.Replace(SharedVars.docKNPathLoc, ".txt", "-bak.txt", Compare:=CompareMethod.Text), True)
                        newDoc = True
                        ' Its user lines come back only if the merge below is accepted.
                        customClausesToBeKept.Clear()

                    End If
                End If

                ' Opening with append False truncates the file before the spec lines are written.
                Dim sw As New StreamWriter(SharedVars.docKNPathLoc, False)
                sw.WriteLine("#Masterspec Specific Keynotes")
                sw.WriteLine("Masterspec Clauses")

                Dim msXMLDoc As New XmlDocument
                msXMLDoc.Load(IO.Path.GetDirectoryName(SharedVars.docKNPathLoc) & "\mspecSpecexport.xml")
                ' docName takes child 3 of each Specification element, so with several elements
                ' the last one wins.
                Dim sections As XmlNodeList = msXMLDoc.SelectNodes("SpecDataResponse/SpecData/Specification")
                For Each specNode As XmlNode In sections
                    Dim paramList As New List(Of String)
                    For Each paramChild As XmlElement In specNode.ChildNodes
                        paramList.Add(paramChild.InnerText)
                    Next
                    docName = paramList(3)

                Next


                sections = msXMLDoc.SelectNodes("SpecDataResponse/SpecData/Specification/WorkSections")
                Dim msNode = New TreeViewItem
                msNode.Header = SharedCode.txtFormater("MasterKeyver2 Keynotes")
                AddHandler msNode.PreviewMouseDown, AddressOf expandOnMouseCLick

                TView.Items.Add(msNode)
                masterKNNode = msNode
                For Each workSectionsNode As XmlNode In sections
                    For Each wsNode As XmlNode In workSectionsNode.ChildNodes
                        Dim paramList As New List(Of String)
                        For Each paramChild As XmlElement In wsNode.ChildNodes
                            paramList.Add(paramChild.InnerText)
                        Next
                        ' A section whose second field starts with "1" is left out of both the
                        ' tree and the file, and the GoTo moves on to the next section.
                        If paramList(1).StartsWith("1") Then
                            GoTo skipClause
                        End If
                        Dim sectionItem As New TreeViewItem
                        sectionItem.Header = paramList(1) & paramList(2) & " - " & SharedCode.txtFormater(paramList(3))


                        sectionItem.Tag = paramList(1) & paramList(2)

                        msNode.Items.Add(sectionItem)
                        sw.WriteLine(paramList(1) & paramList(2) & vbTab & SharedCode.txtFormater(paramList(3) & vbTab & "Masterspec Clauses"))
                        For Each wsField As XmlNode In wsNode.ChildNodes

                            If wsField.Name = "Clauses" Then
                                For Each clauseNode As XmlNode In wsField.ChildNodes
                                    Dim clauseList As New List(Of String)
                                    For Each paramChild As XmlElement In clauseNode.ChildNodes
                                        clauseList.Add(paramChild.InnerText)
                                    Next
                                    Dim tmpClause As New TreeViewItem

                                    tmpClause.Header = "4." & clauseList(1) & " " & SharedCode.txtFormater(clauseList(2))
                                    Dim tagL As New List(Of String)
                                    tagL.Add(paramList(0))
                                    tagL.Add(clauseList(0))
                                    tagL.Add("4." & clauseList(1))
                                    tmpClause.Tag = tagL
                                    AddHandler tmpClause.PreviewMouseLeftButtonDown, AddressOf clauseNodeMouseDown
                                    sectionItem.Items.Add(tmpClause)
                                    ' Clause lines take the form section code, "_4.", number, then
                                    ' the text and the section code as parent. Example: section
                                    ' "09210", number "3" and text "Framing" give "09210_4.3",
                                    ' "Framing", "09210".
                                    sw.WriteLine(sectionItem.Tag + "_4." + clauseList(1) + vbTab + (SharedCode.txtFormater(clauseList(2)) & vbTab & paramList(1) & paramList(2)))

                                Next
                            End If
                        Next
skipClause:
                    Next
                Next
                ' Closed here because the merge below reopens the file for append.
                sw.Close()

                ' The user root starts empty. Its nodes come from the merge below or from the
                ' lines the caller appends.
                Dim userRootNode = New TreeViewItem
                userRootNode.Header = SharedCode.txtFormater("User Keynotes")
                userRootNode.Tag = New List(Of String) From {"", "", ""}
                TView.Items.Add(userRootNode)
                UserKNNode = userRootNode
            Else
                ' The file keeps its user section, so the lines a caller captured are not
                ' appended to it a second time.
                customClausesToBeKept.Clear()

                If SharedCode.IsConnectionAvailable() Then


                Else

                End If

            End If

            ' The merge appends the user header and every line of the -bak copy but its own user
            ' header, comments included. Lines with an empty second field also become root nodes.
            If newDoc = True Then

                If SharedCode.TD_MergeQuestion Then
                    ' The -bak copy already holds any user section, so it is not appended twice.
                    customClausesToBeKept.Clear()

                    Dim sw As New StreamWriter(SharedVars.docKNPathLoc, True)
                    sw.WriteLine("#User Specific Keynotes")

                    Dim tmp As New List(Of String)
                    tmp.Add("")
                    tmp.Add("")
                    tmp.Add("")
                    UserKNNode.tag = tmp

                    Dim fileName As String = Strings.Replace(SharedVars.docKNPathLoc, ".txt", "-bak.txt", Compare:=CompareMethod.Text)
                    knPath = fileName
                    Dim sr As New StreamReader(fileName)
                    Dim ln As String
                    ln = sr.ReadLine
                    Do Until ln Is Nothing

                        Dim lnParts() As String = Strings.Split(ln, vbTab)
                        Dim knKey As String = lnParts(0)
                        Dim knText As String = Nothing
                        Dim parentKey As String = Nothing
                        If lnParts.Count > 1 Then
                            knText = SharedCode.txtFormater(lnParts(1))
                            If lnParts.Count > 2 Then parentKey = lnParts(2)
                        End If


                        If knText = "" Then

                            Dim tmpNode As New TreeViewItem

                            tmpNode.Header = SharedCode.txtFormater(knKey)
                            Dim tmpL As New List(Of String)
                            tmpL.Add(knKey)
                            tmpL.Add(SharedCode.txtFormater(knText))
                            tmpL.Add(parentKey)
                            tmpNode.Tag = tmpL
                            AddHandler tmpNode.Expanded, AddressOf cKNExpanded_click
                            AddHandler tmpNode.PreviewMouseLeftButtonDown, AddressOf clauseUserNodeMouseDown


                            UserKNNode.Items.Add(tmpNode)
                            tmpNode.Items.Add(dummyTag)

                        End If
                        If ln <> "#User Specific Keynotes" Then sw.WriteLine(SharedCode.txtFormater(ln))
                        ln = sr.ReadLine

                    Loop

                    sr.Close()
                    sw.Close()

                End If
            End If

            ' newMSDoc False sends "ClausesChecked" with the GUID; True sends "PIGuidUpdate" with
            ' the GUID and the document name read above. compareExportedXMLS may already have
            ' raised this event during the same call. Revit runs a raised handler later, so the
            ' handler sees the fields set last.
            If newMSDoc = False Then
                SharedVars.handler.bttonClick = "ClausesChecked"
                SharedVars.handler.WSGUIDRemoved = guid
                SharedVars.ExEvent.Raise()
            Else
                SharedVars.handler.bttonClick = "PIGuidUpdate"
                SharedVars.handler.WSGUIDRemoved = guid
                SharedVars.handler.docName = docName

                SharedVars.ExEvent.Raise()
            End If

        Catch ex As Exception
                    shared_Error.errorReport(ex)

        End Try

    End Sub

    ''' <summary>
    ''' Uses the clicked item's Tag as the GUID and refreshes with newMSDoc True, so the handler
    ''' receives "PIGuidUpdate" along with the exported document name.
    ''' </summary>
    Private Sub docNodeClick(sender As Object, e As RoutedEventArgs)

        Dim tvi As TreeViewItem = e.Source
        refreshSpecDoc(tvi.Tag, True)
        SharedCode.showKNOutOfDateDialog()

    End Sub

    ''' <summary>
    ''' Attached to the spec root's PreviewMouseDown, which tunnels through every click inside that
    ''' root. The e.Source item is opened if it has children.
    ''' </summary>
    Private Sub expandOnMouseCLick(sender As Object, e As RoutedEventArgs)
        Dim tvi As TreeViewItem = e.Source
        If tvi.HasItems = True Then
            tvi.IsExpanded = True
        End If
    End Sub
    ''' <summary>
    ''' Starts a Revit drag and drop carrying the clicked clause item, whose Tag holds the section
    ''' GUID, the clause GUID and the clause number. It then opens the item if it has children.
    ''' </summary>
    Private Sub clauseNodeMouseDown(sender As Object, e As RoutedEventArgs)
        Dim tvi As TreeViewItem = e.Source
        Dim pvti As TreeViewItem = tvi.Parent

            Dim de As New IDropEvent
            UIApplication.DoDragDrop(tvi, de)
            If tvi.HasItems = True Then
                tvi.IsExpanded = True
            End If

    End Sub

    ''' <summary>
    ''' Same drag start for user keynote nodes, but with de.user set to True, which
    ''' clauseNodeMouseDown leaves unset.
    ''' </summary>
    Private Sub clauseUserNodeMouseDown(sender As Object, e As RoutedEventArgs)
        Dim tvi As TreeViewItem = e.Source
        Dim pvti As TreeViewItem = tvi.Parent
        Dim de As New IDropEvent
        de.user = True
        UIApplication.DoDragDrop(tvi, de)


    End Sub

    ''' <summary>
    ''' Runs only when a previous export was backed up. A five-entry Remove group is added for each
    ''' old work section whose GUID, its first child, is gone from the new export. The same happens
    ''' for each old clause that doesClauseStillExit cannot find; that method adds Update groups
    ''' itself. The list is then handed to the shared handler and the event is raised, even when the
    ''' list is empty. Example group: clause GUID, "3", "Framing", "Clause", "Remove".
    ''' </summary>
    Private Sub compareExportedXMLS()
        clausestoBeUpdated.Clear()

        If IO.File.Exists(IO.Path.GetDirectoryName(SharedVars.docKNPathLoc) & "\mspecSpecexport-bak.xml") Then

            Dim msXMLDoc As New XmlDocument
            msXMLDoc.Load(IO.Path.GetDirectoryName(SharedVars.docKNPathLoc) & "\mspecSpecexport-bak.xml")
            Dim sections As XmlNodeList = msXMLDoc.SelectNodes("SpecDataResponse/SpecData/Specification/WorkSections")

            'MasterSpec Check after update
            For Each workSectionsNode As XmlNode In sections

                For Each wsNode As XmlNode In workSectionsNode.ChildNodes
                    ' Only the first child element is read and taken as the section GUID. A
                    ' section with no element children leaves it Nothing.
                    Dim wsGUID As String = Nothing
                    For Each paramChild As XmlElement In wsNode.ChildNodes
                        wsGUID = paramChild.InnerText
                        Exit For
                    Next

                    If Not doesWSStillExit(wsGUID) Then

                        clausestoBeUpdated.Add(wsGUID)
                        clausestoBeUpdated.Add("")
                        clausestoBeUpdated.Add("")
                        clausestoBeUpdated.Add("WorkSection")
                        clausestoBeUpdated.Add("Remove")
                    End If

                    For Each wsField As XmlNode In wsNode.ChildNodes
                        If wsField.Name = "Clauses" Then
                            For Each clauseNode As XmlNode In wsField.ChildNodes
                                Dim clauseList As New List(Of String)
                                For Each paramChild As XmlElement In clauseNode.ChildNodes
                                    clauseList.Add(paramChild.InnerText)
                                Next

                                If Not doesClauseStillExit(clauseList(0), clauseList(1), clauseList(2)) Then
                                    Try
                                        clausestoBeUpdated.Add(clauseList(0))
                                        clausestoBeUpdated.Add(clauseList(1))
                                        clausestoBeUpdated.Add(clauseList(2))
                                        clausestoBeUpdated.Add("Clause")
                                        clausestoBeUpdated.Add("Remove")

                                    Catch ex As Exception


                                    End Try
                                End If
                            Next
                        End If
                    Next
                Next
            Next

            SharedVars.handler.bttonClick = "ClausesChecked"
            SharedVars.handler.clausestoBeUpdatedEXTEVENT = clausestoBeUpdated
            SharedVars.ExEvent.Raise()

        End If

    End Sub

    ''' <summary>
    ''' Looks for the clause GUID in the new export. A match with a different number appends an
    ''' Update group, with a new key built like the clause keys in the keynote file. A match with
    ''' different text sets reloadKNFile. Any match returns True, and no match returns False.
    ''' Example: old number "3" and new number "5" in section "09210" add GUID, "09210_4.5", "",
    ''' "Clause", "Update".
    ''' </summary>
    Private Function doesClauseStillExit(ByVal CL_GUID As String, ByVal CL_No As String, ByVal CL_Text As String) As Boolean

        Dim msXMLDoc As New XmlDocument
        msXMLDoc.Load(IO.Path.GetDirectoryName(SharedVars.docKNPathLoc) & "\mspecSpecexport.xml")
        Dim sections As XmlNodeList = msXMLDoc.SelectNodes("SpecDataResponse/SpecData/Specification/WorkSections")
        For Each workSectionsNode As XmlNode In sections
            For Each wsNode As XmlNode In workSectionsNode.ChildNodes

                ' The two outer loops repeat the clause scan once per child of the section. The
                ' first GUID match returns, so the result is that of the first matching clause.
                For Each paramChild As XmlElement In wsNode.ChildNodes
                    For Each wsField As XmlNode In wsNode.ChildNodes
                        Dim paramList As New List(Of String)
                        For Each paramChild1 As XmlElement In wsNode.ChildNodes
                            paramList.Add(paramChild1.InnerText)
                        Next


                        If wsField.Name = "Clauses" Then
                            For Each clauseNode As XmlNode In wsField.ChildNodes
                                Dim wsName As String = Nothing

                                Dim clauseList As New List(Of String)
                                For Each paramChild1 As XmlElement In clauseNode.ChildNodes
                                    clauseList.Add(paramChild1.InnerText)
                                Next

                                ' The number test comes first, so a clause whose number and text
                                ' both changed is recorded as an Update, and reloadKNFile is left
                                ' as it was.
                                If CL_GUID = clauseList(0) Then
                                    If CL_No <> clauseList(1) Then
                                        'update CL_No

                                        clausestoBeUpdated.Add(CL_GUID)
                                        clausestoBeUpdated.Add(paramList(1) & paramList(2) & "_4." & clauseList(1))
                                        clausestoBeUpdated.Add("")
                                        clausestoBeUpdated.Add("Clause")
                                        clausestoBeUpdated.Add("Update")
                                        Return True

                                    End If

                                    If CL_Text <> clauseList(2) Then
                                        'Clause text changed, keynote file needs a reload
                                        reloadKNFile = True
                                        Return True

                                    End If


                                    Return True

                                End If

                            Next

                        End If
                    Next

                Next

            Next
        Next
        Return False
    End Function
    ''' <summary>
    ''' Reloads the new export and compares the GUID only with the first child element of each work
    ''' section. Exit For stops after that child whether or not it matched, and the first match
    ''' returns True.
    ''' </summary>
    Private Function doesWSStillExit(ByVal WS_GUID As String) As Boolean

        Dim msXMLDoc As New XmlDocument
        msXMLDoc.Load(IO.Path.GetDirectoryName(SharedVars.docKNPathLoc) & "\mspecSpecexport.xml")
        Dim sections As XmlNodeList = msXMLDoc.SelectNodes("SpecDataResponse/SpecData/Specification/WorkSections")
        'MasterSpec Check After Reload
        For Each workSectionsNode As XmlNode In sections
            For Each wsNode As XmlNode In workSectionsNode.ChildNodes
                For Each paramChild As XmlElement In wsNode.ChildNodes
                    If WS_GUID = paramChild.InnerText Then
                        Return True
                    End If
                    Exit For

                Next
            Next
        Next

        Return False
    End Function

    ''' <summary>
    ''' Runs on each Loaded. After the one-time handler setup it rebuilds the tree and the cache.
    ''' Exceptions are swallowed, for example when getallKNLines fails on an empty path before any
    ''' project document is active.
    ''' </summary>
    Private Sub Page_Loaded_1(sender As Object, e As RoutedEventArgs)


        ' Loaded fires each time the pane is shown again, so the handlers are added only once.
        If pageHandlersAdded = False Then
            AddHandler SharedVars.formapp.ViewActivated, AddressOf Application_ViewActivated
            ' UnhandledException is an AppDomain-wide event, so exceptions left unhandled by any
            ' code in the Revit process reach CurrentDomainOnUnhandledException.
            AddHandler AppDomain.CurrentDomain.UnhandledException, AddressOf CurrentDomainOnUnhandledException
            pageHandlersAdded = True
        End If

        Try
            refreshKBPallette()
            allKNLines = getallKNLines()
        Catch ex As Exception


        End Try


    End Sub

    ''' <summary>
    ''' Refresh command for the current project, and the order of steps matters. Credentials are
    ''' asked for when a setting is blank. The current user lines are captured with
    ''' getExistingCustKN before refreshSpecDoc truncates the file. The refresh then uses the GUID
    ''' stored in the project, or SharedVars.failedGUID when none can be read. Lines still held
    ''' afterwards are appended under a new user header, the roots among them are added to the tree,
    ''' and the cache is reloaded.
    ''' </summary>
    Private Sub btn_ProDocName_Copy_Click(sender As Object, e As RoutedEventArgs) Handles btn_ProDocName_Copy.Click
        Try
            Dim wsGuid As String
            ' Or evaluates both sides, and the refresh goes on whatever the settings dialog
            ' returns.
            If My.Settings.sUserName = "" Or My.Settings.sPassword = "" Then

                Dim frm_stgs As New frm_settings
                frm_stgs.ShowDialog()

            End If
            getExistingCustKN()

            wsGuid = readPI
            If wsGuid Is Nothing Then

                refreshSpecDoc(SharedVars.failedGUID, False)


            Else
                refreshSpecDoc(wsGuid, False)


            End If

            If customClausesToBeKept.Count > 0 Then

                Dim listStrm As New StreamWriter(SharedVars.docKNPathLoc, True)
                listStrm.WriteLine("#User Specific Keynotes")
                listStrm.Close()
                For Each strln In customClausesToBeKept
                    ' Each line opens and closes its own appending writer. The user header was
                    ' written by the writer just before the loop.
                    Dim listStream As New StreamWriter(SharedVars.docKNPathLoc, True)
                    Dim strlnParts() As String = Strings.Split(strln, vbTab)
                    Dim knKey As String = strlnParts(0)
                    Dim knText As String = Nothing
                    Dim parentKey As String = Nothing
                    If strlnParts.Count > 1 Then
                        knText = SharedCode.txtFormater(strlnParts(1))
                        If strlnParts.Count > 2 Then parentKey = strlnParts(2)

                    End If
                    If knText = "" Then

                        Dim tmpNode As New TreeViewItem

                        tmpNode.Header = SharedCode.txtFormater(knKey)
                        Dim tmp As New List(Of String)
                        tmp.Add(knKey)
                        tmp.Add(SharedCode.txtFormater(knText))
                        tmp.Add(parentKey)
                        tmpNode.Tag = tmp
                        AddHandler tmpNode.Expanded, AddressOf cKNExpanded_click
                        AddHandler tmpNode.PreviewMouseLeftButtonDown, AddressOf clauseUserNodeMouseDown


                        UserKNNode.Items.Add(tmpNode)
                        tmpNode.Items.Add(dummyTag)


                    End If


                    ' Lines with three or more fields are rebuilt from key, text and parent,
                    ' dropping any fourth field: "A10", "Wall", "A", "x" is written as "A10", the
                    ' text, "A". Shorter lines are written unchanged.
                    listStream.WriteLine(If(strlnParts.Count > 2, knKey & vbTab & knText & vbTab & parentKey, strln))
                    listStream.Close()
                Next
            End If
            SharedCode.showKNOutOfDateDialog()
            allKNLines = getallKNLines()
        Catch ex As Exception
                    shared_Error.errorReport(ex)

        End Try
    End Sub

    ''' <summary>
    ''' Acts on the timer's flag here, on the UI thread, so the dialog and the cache reload happen
    ''' outside the timer thread. The flag is not reset here.
    ''' </summary>
    Private Sub TView_MouseEnter(sender As Object, e As MouseEventArgs) Handles TView.MouseEnter
        If SharedVars.notificationDiaShowing = False Then

            If SharedVars.KNFileOutOfDate Then

                SharedCode.showKNOutOfDateDialog()
                allKNLines = getallKNLines()

            End If
        End If

        ' Content is Nothing before any refresh, and VB's = treats Nothing as equal to "". The
        ' first mouse entry therefore builds the tree if Page_Loaded_1 did not.
        If lbl_1.Content = "" Then

            Try
                refreshKBPallette()
                allKNLines = getallKNLines()
            Catch ex As Exception

            End Try

        End If

        ' The placeholder text set by refreshKBPallette is replaced once with the document name
        ' read from project information.
        If lbl_2.Content.ToString().StartsWith("MS Doc: Not Reporting Yet.") Then
            lbl_2.Content = "MS Doc: " & readPIDocName()
        End If

    End Sub
    ''' <summary>
    ''' Collects the lines after the last user header. The list is emptied first and again at each
    ''' header, and the header itself is skipped because the add test runs first. Without any
    ''' header the list stays empty.
    ''' </summary>
    Private Sub getExistingCustKN()
        customClausesToBeKept.Clear()
        If SharedVars.docKNPathLoc <> "" Then
            Dim usrKn As Boolean = False
            Dim sr As New IO.StreamReader(SharedVars.docKNPathLoc)
            Dim strln As String

            strln = sr.ReadLine
            Do Until strln Is Nothing
                If usrKn = True Then
                    customClausesToBeKept.Add(strln)
                End If

                If strln = "#User Specific Keynotes" Then
                    usrKn = True
                    customClausesToBeKept.Clear()

                End If

                strln = sr.ReadLine
            Loop
            sr.Close()
        End If
    End Sub

    ''' <summary>
    ''' Search icon handler; it does nothing for empty text or the placeholder. In spec mode it
    ''' filters the spec tree by visibility, then points allKNLines at the user-section lines for
    ''' searchUsernode and restores the full list afterwards. Outside spec mode it searches every
    ''' line of the file.
    ''' </summary>
    Private Sub Image_MouseDown_1(sender As Object, e As MouseButtonEventArgs)

        If txtbx_search.Text <> "" Then

            If txtbx_search.Text <> "Search..." Then

                tmpTreeView = TView
                Try


                    If SharedVars.Masterspec = True Then

                        searchMSKN(masterKNNode, txtbx_search.Text)
                        masterKNNode.ExpandSubtree()

                        ' searchMSKN has just replaced the user root's content with a notice.
                        ' searchUsernode clears that notice and lists the matching user lines
                        ' instead.
                        allKNLines = getallCustomKNLines()

                        searchUsernode()
                        allKNLines = getallKNLines()
                        UserKNNode.ExpandSubtree()

                    Else

                        allKNLines = getallKNLines()
                        searchUsernode()
                        UserKNNode.ExpandSubtree()
                    End If
                Catch ex As Exception
                    shared_Error.errorReport(ex)

                End Try
            End If
        End If

    End Sub

    ''' <summary>
    ''' Case-insensitive match on the Header of each item below pnode. A miss collapses the item and
    ''' a hit makes its parent visible. The walk always continues into children, so a matching
    ''' clause shows again a section that was collapsed a moment earlier. Example: the search
    ''' "frame" collapses "09210 - Plasterboard", then its child "4.3 Framing" matches and sets that
    ''' section visible again. Nothing here resets visibility; a tree rebuild creates fresh items.
    ''' </summary>
    Private Sub searchMSKN(ByVal pnode As TreeViewItem, searchStr As String)


        For Each item As TreeViewItem In pnode.Items
            Dim tmpStrg As String = item.Header
            tmpStrg = tmpStrg.ToLower

            If tmpStrg.Contains(searchStr.ToLower) Then

                Dim parentItem As TreeViewItem = item.Parent
                parentItem.Visibility = Windows.Visibility.Visible

            Else
                item.Visibility = Windows.Visibility.Collapsed


            End If
            If item.HasItems Then
                searchMSKN(item, searchStr)
            End If

        Next

        ' These lines run at the end of every recursive call, not only at the top one.
        UserKNNode.items.clear()
        Dim tmp As New TreeViewItem
        tmp.Header = "Search not available for user keynotes yet!"
        UserKNNode.items.add(tmp)

    End Sub

    ''' <summary>
    ''' Clear-search handler: restores the placeholder and rebuilds the tree from the file, which
    ''' brings back every item hidden by searchMSKN.
    ''' </summary>
    Private Sub Image_MouseDown_2(sender As Object, e As MouseButtonEventArgs)
        txtbx_search.Text = "Search..."
        refreshKBPallette()
    End Sub

    Private Sub txtbx_search_PreviewMouseDown(sender As Object, e As MouseButtonEventArgs) Handles txtbx_search.PreviewMouseDown
        If txtbx_search.Text = "Search..." Then
            txtbx_search.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' Enter runs the same search as Image_MouseDown_1 but without its guard, so empty text or the
    ''' placeholder is searched as typed.
    ''' </summary>
    Private Sub txtbx_search_PreviewKeyDown(sender As Object, e As KeyEventArgs) Handles txtbx_search.PreviewKeyDown

        If e.Key = Key.Enter Then
            Try
                If SharedVars.Masterspec = True Then
                    searchMSKN(masterKNNode, txtbx_search.Text)
                    masterKNNode.ExpandSubtree()
                    allKNLines = getallCustomKNLines()
                    searchUsernode()
                    allKNLines = getallKNLines()
                    UserKNNode.ExpandSubtree()
                Else
                    allKNLines = getallKNLines()
                    searchUsernode()
                    UserKNNode.ExpandSubtree()
                End If
            Catch ex As Exception
                shared_Error.errorReport(ex)

            End Try
        End If


    End Sub
    ''' <summary>
    ''' Replaces the user tree with a flat list of matching lines, without expansion or menus. Lines
    ''' with fewer than two fields throw inside and are dropped by the empty catch. An empty
    ''' search matches every line.
    ''' </summary>
    Private Sub searchUsernode()


        UserKNNode.items.clear()

        For Each kn In allKNLines
            ' Matches against the whole line, keys and parent field included: "a10" finds "A10"
            ' and every line whose parent is "A10".
            If kn.ToLower.Contains(txtbx_search.Text.ToLower) Then
                Dim lineParts = strings.Split(kn, vbTab)
                Try
                    Dim tmpNode As New TreeViewItem

                    tmpNode.Header = lineParts(0) & " " & lineParts(1)
                    Dim tmp As New List(Of String)
                    tmp.Add(lineParts(0))
                    tmp.Add(lineParts(1))
                    tmp.Add(If(lineParts.Length > 2, lineParts(2), Nothing))
                    tmpNode.Tag = tmp
                    AddHandler tmpNode.PreviewMouseLeftButtonDown, AddressOf clauseUserNodeMouseDown


                    UserKNNode.Items.Add(tmpNode)
                Catch ex As Exception

                End Try
            End If
        Next

    End Sub

    Private Sub addUserKnRMCMenu()


    End Sub
    ''' <summary>
    ''' Each keynote node gets its own menu. Add and Remove act on TView.SelectedItem, which
    ''' TView_ContextMenuOpening sets to the right-clicked node.
    ''' </summary>
    Private Function BuildMenu() As ContextMenu


        Dim bMenu As New System.Windows.Controls.ContextMenu

        Dim addItem As New MenuItem
        addItem.Header = "Add Keynote"
        AddHandler addItem.Click, AddressOf addKN_Click

        Dim removeKN As New MenuItem
        removeKN.Header = "Remove Keynote"
        AddHandler removeKN.Click, AddressOf removeKN_Click

        Dim editItem As New MenuItem
        editItem.Header = "Edit Keynote"

        bMenu.Items.Add(addItem)
        bMenu.Items.Add(removeKN)
        bMenu.Items.Add(editItem)


        Return bMenu
    End Function

    ''' <summary>
    ''' Selects the item under the pointer so that the menu handlers act on it. It then cancels the
    ''' menu by setting Handled for anything in the spec tree, and for the user root when that root
    ''' has items. Both roots are recognized by their header text.
    ''' </summary>
    Private Sub TView_ContextMenuOpening(sender As Object, e As ContextMenuEventArgs) Handles TView.ContextMenuOpening
        Try


            Dim source As DependencyObject = TryCast(e.OriginalSource, DependencyObject)

            ' The original source can be an element inside the item, so the visual tree is walked
            ' up to the enclosing TreeViewItem. Outside any item the menu is left alone.
            Dim tvi As TreeViewItem = TryCast(GetDependencyObjectFromVisualTree(source,
                                                              GetType(TreeViewItem)), TreeViewItem)
            If tvi Is Nothing Then Exit Sub

            tvi.IsSelected = True
            Dim rootNode As TreeViewItem = FindRootNode(tvi)

            If rootNode.Header = "MasterKeyver2 Keynotes" Then

                e.Handled = True

            ElseIf tvi.Header = "User Keynotes" Then

                ' For the user root, FindRootNode returns the node itself, so this tests the
                ' root's own items.
                If rootNode.HasItems = True Then

                    e.Handled = True

                End If


            End If

        Catch ex As Exception
            shared_Error.errorReport(ex)

        End Try
    End Sub

    ''' <summary>
    ''' Walks visual parents from the start object until one is an instance of the given type. It
    ''' returns Nothing if the top is reached first.
    ''' </summary>
    Private Shared Function GetDependencyObjectFromVisualTree(ByVal startObject As DependencyObject, ByVal type As Type) As DependencyObject

        Dim obj As DependencyObject = startObject

        While obj IsNot Nothing
            If type.IsInstanceOfType(obj) Then
                Exit While
            End If

            obj = VisualTreeHelper.GetParent(obj)
        End While

        Return obj

    End Function

    ''' <summary>
    ''' Reads every line, headers and comments included. cKNExpanded_click matches on the third
    ''' field, so lines without tabs never match a non-empty key. An empty path makes the
    ''' StreamReader constructor throw, which callers either guard against or catch.
    ''' </summary>
    Private Function getallKNLines() As List(Of String)
        Dim allLines As New List(Of String)


        Dim sr As New IO.StreamReader(SharedVars.docKNPathLoc)
        Dim strln As String
        strln = sr.ReadLine
        Do Until strln Is Nothing
            allLines.Add(strln)
            strln = sr.ReadLine
        Loop
        sr.Close()

        Return allLines
    End Function

    ''' <summary>
    ''' Collects every line after the first user header, later headers included, unlike
    ''' getExistingCustKN, which starts over at each header. Without a header the list is empty, so
    ''' the user search finds nothing.
    ''' </summary>
    Private Function getallCustomKNLines() As List(Of String)
        Dim allLines As New List(Of String)


        Dim usrKn As Boolean = False
        Dim sr As New IO.StreamReader(SharedVars.docKNPathLoc)
        Dim strln As String

        strln = sr.ReadLine
        Do Until strln Is Nothing
            If usrKn = True Then
                allLines.Add(strln)
            End If

            If strln = "#User Specific Keynotes" Then
                usrKn = True
            End If

            strln = sr.ReadLine
        Loop
        sr.Close()

        Return allLines
    End Function
    ''' <summary>
    ''' Runs on the thread that raised the unhandled exception and shows its message and stack trace
    ''' in a Revit task dialog. Objects that are not Exceptions are ignored.
    ''' </summary>
    Private Sub CurrentDomainOnUnhandledException(ByVal sender As Object, ByVal unhandledExceptionEventArgs As UnhandledExceptionEventArgs)
        Dim exc = TryCast(unhandledExceptionEventArgs.ExceptionObject, Exception)
        If exc Is Nothing Then
            Return
        End If

        Autodesk.Revit.UI.TaskDialog.Show("exception", $"{exc.Message}{vbLf}{exc.StackTrace}")
    End Sub
End Class
