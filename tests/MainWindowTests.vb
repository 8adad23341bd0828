Imports System.ComponentModel
Imports System.Reflection
Imports System.Threading
Imports DevComponents.AdvTree
Imports MasterKeyver2_2022
Imports Xunit

''' <summary>
''' The main window (frm_mewMainUI, created as frm_NewUIWPF creates it) and the dialogs around it.
''' Its Load and BackgroundWorker1's DoWork name WPF types, so the tests start below them.
''' </summary>
Public Class MainWindowTests

    ''' <summary>
    ''' The main window as frm_NewUIWPF creates it: not top level, without a border.
    ''' </summary>
    Private Shared Function NewMainUI() As frm_mewMainUI
        SharedVars.WPFWidth = 317
        SharedVars.WPFHeight = 648
        Dim ui As New frm_mewMainUI
        ui.TopLevel = False
        ui.FormBorderStyle = FormBorderStyle.None
        Return ui
    End Function

    ''' <summary>
    ''' Calls one of the window's private members.
    ''' </summary>
    Private Shared Function CallPrivate(ui As Object, name As String, ParamArray args As Object()) As Object
        Return ui.GetType().GetMethod(name, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(ui, args)
    End Function

    ''' <summary>
    ''' Runs an action that starts BackgroundWorker1 (its DoWork crosses the WPF line): the worker's
    ''' end is never delivered, so only what the action itself did is seen.
    ''' </summary>
    Private Shared Sub WithoutWorkerEnd(action As Action)
        SynchronizationContext.SetSynchronizationContext(New HeldContext)
        action()
    End Sub

    Private Class HeldContext
        Inherits SynchronizationContext
        Public Overrides Sub Post(d As SendOrPostCallback, state As Object)
        End Sub
    End Class

    ''' <summary>
    ''' Runs show, which opens a modal window; when the window of type T is open, answer acts in it
    ''' as the user does.
    ''' </summary>
    Private Shared Sub Answer(show As Action, typeName As String, answer As Action(Of Form))
        Dim t As New Windows.Forms.Timer With {.Interval = 100}
        AddHandler t.Tick, Sub()
                               Dim f = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(o) o.GetType().Name = typeName)
                               If f IsNot Nothing Then
                                   t.Stop()
                                   answer(f)
                               End If
                           End Sub
        t.Start()
        Try
            show()
        Finally
            t.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Runs show, which opens a message box, closes the box and returns its text.
    ''' </summary>
    Private Shared Function MessageOf(show As Action) As String
        Dim text As String = Nothing
        Answer(show, "MessageBoxForm", Sub(f)
                                           text = CStr(f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f))
                                           f.Close()
                                       End Sub)
        Return text
    End Function

    <Fact>
    Public Sub PlacementModeButtonsSetAndSaveTheMode()
        Dim ui = NewMainUI()
        Dim before = ui.SPlitBtn_Host.Image
        For Each mode In {New With {.Button = ui.SplitBtn_Material, .Mode = "Material"},
                          New With {.Button = ui.PlitBtn_User, .Mode = "User"},
                          New With {.Button = ui.SplitBtn_Element, .Mode = "Element"}}
            mode.Button.PerformClick()
            MasterKeyver2_2022.My.Settings.Reload()
            Assert.Equal(mode.Mode, MasterKeyver2_2022.My.Settings.sIsElementMode)
            Assert.Equal(mode.Mode & " Keynote Mode", ui.SPlitBtn_Host.Tooltip)
            Assert.NotSame(before, ui.SPlitBtn_Host.Image)
            before = ui.SPlitBtn_Host.Image
        Next
    End Sub

    <Fact>
    Public Sub StatusMessageTellsInSyncOrWhoHoldsTheKeynoteTable()
        Dim s As New RevitSession()
        s.Doc.IsWorkshared = True
        s.Doc.SetElementOwner(Autodesk.Revit.DB.KeynoteTable.GetKeynoteTable(s.Doc).Id, "Sam Builder")
        Dim ui = NewMainUI()
        Try
            SharedVars.wasReloadSucessfull = True
            Assert.StartsWith("MasterKey and NextGen2 are in sync", MessageOf(Sub() ui.Btn_Linked.PerformClick()))
            SharedVars.wasReloadSucessfull = False
            Assert.Contains("user – Sam Builder currently owns the central model keynote table", MessageOf(Sub() ui.Btn_Linked.PerformClick()))
        Finally
            SharedVars.wasReloadSucessfull = True
        End Try
    End Sub

    <Fact>
    Public Sub AuditDialogListsElementsAndKeynotesAndChecksRows()
        SharedVars.kn_NextGenDoc = New List(Of cl_kn_NextGenDoc) From {
            New cl_kn_NextGenDoc With {.KeynoteNo = "4211", .KeynoteText = "Metal roofing", .KeynoteParant = "Root", .KeynoteType = "WS"},
            New cl_kn_NextGenDoc With {.KeynoteNo = "4211.1", .KeynoteText = "Roofing sheet", .KeynoteParant = "4211", .KeynoteType = "Clause"}}
        SharedVars.UnrelatedKNElements.Clear()
        SharedVars.UnrelatedKNElements.Add(New cl_ExistingRevitElements With {.ElementID = New Autodesk.Revit.DB.ElementId(12), .KeynoteNo = "9.9", .ElementName = "Old wall", .Cat = "Walls"})
        Using dlg As New frm_reconcile
            dlg.mkElementsLst = New List(Of cl_ExistingRevitElements) From {
                New cl_ExistingRevitElements With {.ElementID = New Autodesk.Revit.DB.ElementId(10), .KeynoteNo = "4211.1.1", .FamilyName = "Basic Roof", .ElementName = "Roof 1", .Cat = "Roofs"}}
            dlg.Show()
            Dim rows = dlg.SuperGridControl1.PrimaryGrid.Rows.Cast(Of DevComponents.DotNetBar.SuperGrid.GridRow).ToList()
            Assert.Equal({"Basic Roof - Roof 1 (Roofs)", "Old wall (Walls)"}, rows.Select(Function(r) CStr(r.Cells(1).Value)))
            Assert.Equal({"<b>REMOVE KEYNOTE</b>", "<b>LEAVE UNASSIGNED</b>", "4211"}, dlg.AdvTree_KNTree.Nodes.Select(Function(n) If(n.Cells.Count > 1, n.Cells(1).Text, n.Text)))
            dlg.AdvTree_KNTree.ClickExpandButton(dlg.AdvTree_KNTree.Nodes(2))
            Assert.Equal(" - Roofing sheet", dlg.AdvTree_KNTree.Nodes(2).Nodes(0).Cells(2).Text)

            dlg.Button2.PerformClick()
            Assert.All(rows, Sub(r) Assert.True(r.Checked))
            dlg.Button3.PerformClick()
            Assert.All(rows, Sub(r) Assert.False(r.Checked))
            rows(1).IsSelected = True
            dlg.Button5.PerformClick()
            Assert.Equal({False, True}, rows.Select(Function(r) r.Checked))
        End Using
    End Sub

    <Fact>
    Public Sub KeynoteFileNoticeShowsOnceAndUpgradeWarningAnswers()
        SharedVars.notificationDiaShowing = False
        SharedCode.showKNOutOfDateDialog()
        SharedCode.showKNOutOfDateDialog()
        Dim notices = Application.OpenForms.OfType(Of frm_knFileOutOfDate)().ToList()
        Assert.Single(notices)
        notices(0).PerformCloseButtonClick()
        SharedVars.notificationDiaShowing = False

        Dim connect As Boolean = False
        Answer(Sub() connect = New frm_UpgradeFromVer1Warning().run(), "frm_UpgradeFromVer1Warning", Sub(f) CType(f, frm_UpgradeFromVer1Warning).Btn_Connect2MK2.PerformClick())
        Assert.True(connect)
        Answer(Sub() connect = New frm_UpgradeFromVer1Warning().run(), "frm_UpgradeFromVer1Warning", Sub(f) CType(f, frm_UpgradeFromVer1Warning).Button1.PerformClick())
        Assert.False(connect)
    End Sub

    <Theory>
    <InlineData("Project Keynotes", "Project Keynotes")>
    <InlineData("Roofing" & vbTab & "sheet", "Roofing sheet")>
    <InlineData("Line one" & vbCrLf & "line two" & vbLf & "three", "Line one line two three")>
    <InlineData("Too   many  spaces ", "Too many spaces ")>
    <InlineData(Nothing, "")>
    Public Sub TextFormattingKeepsAKeynoteOnOneLine(text As String, expected As String)
        Assert.Equal(expected, SharedCode.txtFormater(text))
    End Sub

    <Fact>
    Public Sub AutoCloseWatcherRunsUntilStopped()
        SharedCode.autoCloseDialog(New List(Of String) From {"Keynotes|-|[MasterKey|ver|2://", "Cancel"}, True)
        Dim watcher = SharedCode.suppressWatcher
        ' Here it cannot see the windows (not Windows), and it keeps watching all the same.
        Thread.Sleep(300)
        Assert.True(watcher.IsAlive)
        SharedCode.killSuppressProcess()
        Assert.False(watcher.IsAlive)
        Assert.Null(SharedCode.suppressWatcher)
    End Sub

    <Fact>
    Public Sub ReferenceNodesOpenTheirPages()
        Dim ui = NewMainUI()
        Dim codeNodes = ui.Node3.Nodes.Cast(Of Node).SelectMany(Function(n) {n}.Concat(n.Nodes.Cast(Of Node))).ToList()
        Assert.Equal(37, codeNodes.Count)
        For Each node In codeNodes
            Assert.Contains(".frm_mewMainUI." & node.Name & "_NodeClick", PageOpenedBy(Sub() ui.AdvTree2.ClickNode(node)))
        Next
        Assert.Contains(".frm_mewMainUI.AdvTree3_NodeClick", PageOpenedBy(Sub() ui.AdvTree3.ClickNode(ui.Node7)))
        ' The building code node shows expanded; collapsed and expanded again, it opens the code.
        ui.AdvTree2.ClickExpandButton(ui.Node4)
        Assert.Contains(".frm_mewMainUI.AdvTree2_BeforeExpand", PageOpenedBy(Sub() ui.AdvTree2.ClickExpandButton(ui.Node4)))
    End Sub

    ''' <summary>
    ''' Runs the action and returns where it tried to open a web page: Mono here starts no browser,
    ''' so Process.Start fails, and its stack names the handler that called it.
    ''' </summary>
    Private Shared Function PageOpenedBy(action As Action) As String
        Dim ex = Assert.Throws(Of Win32Exception)(action)
        Assert.Contains("System.Diagnostics.Process.Start", ex.StackTrace)
        Return ex.StackTrace
    End Function

    <Fact>
    Public Sub SpecificationLibraryGroupsFiltersAndClears()
        SharedVars.NxtGenListofProjects = New List(Of List(Of String)) From {
            New List(Of String) From {"g1", "Harbour Tower", "p1", "Architectural", "Editing"},
            New List(Of String) From {"g2", "Harbour Tower", "p1", "Structure", "Editing"},
            New List(Of String) From {"g3", "Riverside School", "p2", "Landscape", "Complete"},
            New List(Of String) From {"g4", "Old Mill", "p3", "Architectural", "Closed"}}
        Dim ui = NewMainUI()
        CallPrivate(ui, "buildProjectTree", SharedVars.NxtGenListofProjects, False)
        Assert.Equal("Being Edited(Harbour Tower(Architectural,Structure)),Completed(Riverside School(Landscape)),Archived(Old Mill(Architectural))", TreeText(ui.AdvTree_SpecList.Nodes(0).Nodes))
        Assert.Equal("g2", ui.AdvTree_SpecList.Nodes(0).Nodes(0).Nodes(0).Nodes(1).Tag)

        ui.MaskedTextBoxAdv2.Text = "river"
        ui.MaskedTextBoxAdv2.PerformButtonCustomClick()
        Assert.Equal("Being Edited,Completed(<font color='blue'><b>River</b></font>side School(Landscape)),Archived", TreeText(ui.AdvTree_SpecList.Nodes(0).Nodes))

        ui.MaskedTextBoxAdv2.PerformButtonClearClick()
        Assert.Equal("", ui.MaskedTextBoxAdv2.Text)
        Assert.Equal(3, ui.AdvTree_SpecList.Nodes(0).Nodes.Sum(Function(n) n.Nodes.Count))
    End Sub

    ''' <summary>
    ''' The nodes' texts, each followed by its children in brackets.
    ''' </summary>
    Private Shared Function TreeText(nodes As IEnumerable(Of Node)) As String
        Return String.Join(",", nodes.Select(Function(n) n.Text & If(n.Nodes.Count = 0, "", "(" & TreeText(n.Nodes) & ")")))
    End Function

    <Fact>
    Public Sub MainWindowShowsItsTabsTreesAndToolbar()
        Dim ui = NewMainUI()
        Dim loadFailure As Exception = Nothing
        Dim onLoadFailure As ThreadExceptionEventHandler = Sub(o, e) loadFailure = e.Exception
        AddHandler Application.ThreadException, onLoadFailure
        Using host As New Form With {.ClientSize = New Size(317, 648)}
            host.Controls.Add(ui)
            host.Show()
            ui.Show()
            RemoveHandler Application.ThreadException, onLoadFailure
            ' Its Load names ExtEvent, which holds WPF fields: under Mono that is where it stops.
            Assert.Contains("PresentationFramework", loadFailure.Message)
            ui.Bar1.Visible = True
            Application.DoEvents()
            Assert.True(host.Visible And ui.SuperTabControl1.Visible And ui.AdvTree_SpecList.Visible And ui.Bar1.Visible)
        End Using
    End Sub

End Class
