Imports System.ComponentModel
Imports System.Reflection
Imports System.Threading
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.ExternalService
Imports DevComponents.AdvTree
Imports MasterKeyver2_2022
Imports Xunit

''' <summary>
''' The main window (frm_mewMainUI, created as frm_NewUIWPF creates it) and the dialogs around it.
''' Its Load and BackgroundWorker1's DoWork name WPF types, so the tests start below them.
''' </summary>
Public Class MainWindowTests
    Implements IDisposable

    ''' <summary>
    ''' The windows a test opened, closed after it.
    ''' </summary>
    Private ReadOnly windows As New List(Of Form)

    ''' <summary>
    ''' xUnit makes a new instance for each test and disposes it afterwards, so every window
    ''' NewMainUI registered is disposed even when an assertion failed.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        For Each w In windows
            w.Dispose()
        Next
    End Sub

    ''' <summary>
    ''' The main window as frm_NewUIWPF creates it: not top level, without a border.
    ''' </summary>
    Private Function NewMainUI() As frm_mewMainUI
        ' Set before the window is created, as the pane's width and height; the host form in
        ' MainWindowShowsItsTabsTreesAndToolbar uses the same 317 by 648 client size.
        SharedVars.WPFWidth = 317
        SharedVars.WPFHeight = 648
        Dim ui As New frm_mewMainUI
        ' A top-level form cannot be added to another control's Controls, so TopLevel must be
        ' False for the window to be hosted inside a form.
        ui.TopLevel = False
        ui.FormBorderStyle = FormBorderStyle.None
        windows.Add(ui)
        Return ui
    End Function

    ''' <summary>
    ''' Calls one of the window's private members.
    ''' </summary>
    Private Shared Function CallPrivate(ui As Object, name As String, ParamArray args As Object()) As Object
        ' Only non-public instance methods are searched. An unknown name makes Invoke fail on
        ' Nothing, and an exception from the method itself arrives wrapped in a
        ' TargetInvocationException.
        Return ui.GetType().GetMethod(name, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(ui, args)
    End Function

    ''' <summary>
    ''' Runs an action that starts BackgroundWorker1 (its DoWork crosses the WPF line): the worker's
    ''' end is never delivered, so only what the action itself did is seen.
    ''' </summary>
    Friend Shared Sub WithoutWorkerEnd(action As Action)
        Dim previous = SynchronizationContext.Current
        ' BackgroundWorker captures the current SynchronizationContext when it starts and posts
        ' its completion through it. HeldContext drops that post, so RunWorkerCompleted never runs
        ' and IsBusy stays True, which several tests assert.
        SynchronizationContext.SetSynchronizationContext(New HeldContext)
        Try
            action()
        Finally
            ' This is restored in Finally so that a failing action does not leave the held context
            ' on the thread for later tests.
            SynchronizationContext.SetSynchronizationContext(previous)
        End Try
    End Sub

    Private Class HeldContext
        Inherits SynchronizationContext
        ''' <summary>
        ''' Every Post is dropped. Send is not overridden, so synchronous sends still run inline
        ''' through the base class.
        ''' </summary>
        Public Overrides Sub Post(d As SendOrPostCallback, state As Object)
        End Sub
    End Class

    ''' <summary>
    ''' Runs show, which opens a message box, closes the box and returns its text.
    ''' </summary>
    Private Shared Function MessageOf(show As Action) As String
        Dim text As String = Nothing
        ' Reads the box's private msgbox_text field by reflection, then closes the box so that the
        ' modal call inside show can return.
        AnswerModal(show, "MessageBoxForm", Sub(f)
                                                text = CStr(f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f))
                                                f.Close()
                                            End Sub)
        Return text
    End Function

    <Fact>
    Public Sub PlacementModeButtonsSetAndSaveTheMode()
        Dim ui = NewMainUI()
        ' The host button's image is kept so each click can be checked to replace it with a
        ' different one.
        Dim before = ui.SPlitBtn_Host.Image
        For Each mode In {New With {.Button = ui.SplitBtn_Material, .Mode = "Material"},
                          New With {.Button = ui.PlitBtn_User, .Mode = "User"},
                          New With {.Button = ui.SplitBtn_Element, .Mode = "Element"}}
            mode.Button.PerformClick()
            ' Reload rereads the saved settings and discards unsaved in-memory values, so the
            ' assertion passes only if the click saved the mode.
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
            ' wasReloadSucessfull chooses Btn_Linked's message: True gives the in-sync text, and
            ' False gives the text naming the owner of the workshared keynote table.
            SharedVars.wasReloadSucessfull = True
            Assert.StartsWith("MasterKey and NextGen2 are in sync", MessageOf(Sub() ui.Btn_Linked.PerformClick()))
            SharedVars.wasReloadSucessfull = False
            Assert.Contains("user – Sam Builder currently owns the central model keynote table", MessageOf(Sub() ui.Btn_Linked.PerformClick()))
        Finally
            ' This is reset in Finally because the shared flag outlives the test and other tests
            ' expect True.
            SharedVars.wasReloadSucessfull = True
        End Try
    End Sub

    <Fact>
    Public Sub AuditDialogListsElementsAndKeynotesAndChecksRows()
        ' A top keynote with parent "Root" and a clause under it; the dialog's tree shows only the
        ' top entry until that entry is expanded.
        SharedVars.kn_NextGenDoc = New List(Of cl_kn_NextGenDoc) From {
            New cl_kn_NextGenDoc With {.KeynoteNo = "4211", .KeynoteText = "Metal roofing", .KeynoteParant = "Root", .KeynoteType = "WS"},
            New cl_kn_NextGenDoc With {.KeynoteNo = "4211.1", .KeynoteText = "Roofing sheet", .KeynoteParant = "4211", .KeynoteType = "Clause"}}
        ' Cleared first because UnrelatedKNElements is shared and may still hold entries from
        ' other tests.
        SharedVars.UnrelatedKNElements.Clear()
        SharedVars.UnrelatedKNElements.Add(New cl_ExistingRevitElements With {.ElementID = New Autodesk.Revit.DB.ElementId(12), .KeynoteNo = "9.9", .ElementName = "Old wall", .Cat = "Walls"})
        Using dlg As New frm_reconcile
            dlg.mkElementsLst = New List(Of cl_ExistingRevitElements) From {
                New cl_ExistingRevitElements With {.ElementID = New Autodesk.Revit.DB.ElementId(10), .KeynoteNo = "4211.1.1", .FamilyName = "Basic Roof", .ElementName = "Roof 1", .Cat = "Roofs"}}
            dlg.Show()
            Dim rows = dlg.SuperGridControl1.PrimaryGrid.Rows.Cast(Of DevComponents.DotNetBar.SuperGrid.GridRow).ToList()
            ' The dialog's own elements come first, shown as family - name (category); the
            ' unrelated element has no family and shows as name (category).
            Assert.Equal({"Basic Roof - Roof 1 (Roofs)", "Old wall (Walls)"}, rows.Select(Function(r) CStr(r.Cells(1).Value)))
            ' The two fixed choices precede the keynotes; nodes without a number cell are compared
            ' by their text.
            Assert.Equal({"<b>REMOVE KEYNOTE</b>", "<b>LEAVE UNASSIGNED</b>", "4211"}, dlg.AdvTree_KNTree.Nodes.Select(Function(n) If(n.Cells.Count > 1, n.Cells(1).Text, n.Text)))
            dlg.AdvTree_KNTree.ClickExpandButton(dlg.AdvTree_KNTree.Nodes(2))
            Assert.Equal(" - Roofing sheet", dlg.AdvTree_KNTree.Nodes(2).Nodes(0).Cells(2).Text)

            ' Button2 checks every row and Button3 unchecks every row; Button5 then checks only
            ' the selected rows, so only the second row ends up checked.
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
        ' The shared flag is reset so that the first call opens a notice; the second call, made
        ' while that notice is open, must not open another.
        SharedVars.notificationDiaShowing = False
        SharedCode.showKNOutOfDateDialog()
        SharedCode.showKNOutOfDateDialog()
        Dim notices = Application.OpenForms.OfType(Of frm_knFileOutOfDate)().ToList()
        Assert.Single(notices)
        ' Closed with its close button, the notice shows again when the file changes next.
        notices(0).PerformCloseButtonClick()
        SharedCode.showKNOutOfDateDialog()
        notices = Application.OpenForms.OfType(Of frm_knFileOutOfDate)().ToList()
        Assert.Single(notices)
        notices(0).PerformCloseButtonClick()

        Dim connect As Boolean = False
        ' run returns True when Btn_Connect2MK2 is pressed and False when Button1 is pressed.
        AnswerModal(Sub() connect = New frm_UpgradeFromVer1Warning().run(), "frm_UpgradeFromVer1Warning", Sub(f) CType(f, frm_UpgradeFromVer1Warning).Btn_Connect2MK2.PerformClick())
        Assert.True(connect)
        AnswerModal(Sub() connect = New frm_UpgradeFromVer1Warning().run(), "frm_UpgradeFromVer1Warning", Sub(f) CType(f, frm_UpgradeFromVer1Warning).Button1.PerformClick())
        Assert.False(connect)
    End Sub

    ''' <summary>
    ''' txtFormater collapses runs of spaces to one, turns CR LF and LF into single spaces, keeps
    ''' tabs, keeps a single trailing space and maps Nothing to ""; for example "Roofing  sheet"
    ''' becomes "Roofing sheet".
    ''' </summary>
    <Theory>
    <InlineData("Project Keynotes", "Project Keynotes")>
    <InlineData("4211.1" & vbTab & "Roofing  sheet" & vbTab & "4211", "4211.1" & vbTab & "Roofing sheet" & vbTab & "4211")>
    <InlineData("Line one" & vbCrLf & "line two" & vbLf & "three", "Line one line two three")>
    <InlineData("Too   many  spaces ", "Too many spaces ")>
    <InlineData(Nothing, "")>
    Public Sub TextFormattingKeepsAKeynoteOnOneLine(text As String, expected As String)
        Assert.Equal(expected, SharedCode.txtFormater(text))
    End Sub

    <Fact>
    Public Sub AutoCloseWatcherRunsUntilStopped()
        SharedCode.autoCloseDialog(New List(Of String) From {"Keynotes|-|[MasterKey|ver|2://", "Cancel"}, True)
        ' autoCloseDialog leaves its watcher thread in SharedCode.suppressWatcher, which is read
        ' at once so it can be checked after it is stopped.
        Dim watcher = SharedCode.suppressWatcher
        ' Here it cannot see the windows (not Windows), and it keeps watching all the same.
        Thread.Sleep(300)
        ' The thread is still alive after 300 ms, so it keeps looping even when it finds no
        ' window.
        Assert.True(watcher.IsAlive)
        SharedCode.killSuppressProcess()
        ' IsAlive is checked immediately, so the thread must have ended by the time
        ' killSuppressProcess returns, and the shared field must also be cleared.
        Assert.False(watcher.IsAlive)
        Assert.Null(SharedCode.suppressWatcher)
    End Sub

    <Fact>
    Public Sub ReferenceNodesOpenTheirPages()
        Dim ui = NewMainUI()
        ' Flattens Node3's children together with their own children, two levels deep; 37 nodes
        ' are expected, and each has its own click handler named after the node.
        Dim codeNodes = ui.Node3.Nodes.Cast(Of Node).SelectMany(Function(n) {n}.Concat(n.Nodes.Cast(Of Node))).ToList()
        Assert.Equal(37, codeNodes.Count)
        For Each node In codeNodes
            ' The stack trace must name "<NodeName>_NodeClick", which proves that each node opens
            ' its page through its own handler rather than a shared one.
            Assert.Contains(".frm_mewMainUI." & node.Name & "_NodeClick", PageOpenedBy(Sub() ui.AdvTree2.ClickNode(node)))
        Next
        Assert.Contains(".frm_mewMainUI.AdvTree3_NodeClick", PageOpenedBy(Sub() ui.AdvTree3.ClickNode(ui.Node7)))
        ' The building code node shows expanded; collapsed and expanded again, it opens the code.
        ui.AdvTree2.ClickExpandButton(ui.Node4)
        ' Node4 starts expanded, so the earlier click collapses it; this second click expands it,
        ' and BeforeExpand is what opens the page.
        Assert.Contains(".frm_mewMainUI.AdvTree2_BeforeExpand", PageOpenedBy(Sub() ui.AdvTree2.ClickExpandButton(ui.Node4)))
    End Sub

    ''' <summary>
    ''' Runs the action and returns where it tried to open a web page: Mono here starts no browser,
    ''' so Process.Start fails, and its stack names the handler that called it.
    ''' </summary>
    Private Shared Function PageOpenedBy(action As Action) As String
        ' Assert.Throws accepts only exactly Win32Exception, not a subclass; the caller searches
        ' the returned stack for the handler's name.
        Dim ex = Assert.Throws(Of Win32Exception)(action)
        Assert.Contains("System.Diagnostics.Process.Start", ex.StackTrace)
        Return ex.StackTrace
    End Function

    <Fact>
    Public Sub SpecificationLibraryGroupsFiltersAndLinksOnDoubleClick()
        Dim session As New RevitSession()
        Using service = SpecServiceHost.Start()
            ' The account is set before the list is fetched, so the request carries a non-empty
            ' user name and password.
            SignIn()
            ' This fills SharedVars.NxtGenListofProjects, which stays usable after the service
            ' stops and is passed to buildProjectTree.
            SharedCode.getProjectListFromNextGen(False)
        End Using
        Dim ui = NewMainUI()
        ' The tree groups specifications by status, then project, then discipline; a status with
        ' no specifications, such as Archived, still appears with no children.
        CallPrivate(ui, "buildProjectTree", SharedVars.NxtGenListofProjects, False)
        Dim specs = ui.AdvTree_SpecList.Nodes(0)
        Assert.Equal("Being Edited(Harbour Tower(Architectural)),Completed(Riverside School(Landscape)),Archived", TreeText(specs.Nodes))
        ' The discipline node's Tag holds the specification GUID, which a double-click uses to
        ' link it.
        Assert.Equal(HarbourSpec, specs.Nodes(0).Nodes(0).Nodes(0).Tag)

        ' Filtering ignores case but keeps the text's own case inside the blue bold markup, so
        ' "river" marks "River"; groups left without matches stay, empty.
        ui.MaskedTextBoxAdv2.Text = "river"
        ui.MaskedTextBoxAdv2.PerformButtonCustomClick()
        Assert.Equal("Being Edited,Completed(<font color='blue'><b>River</b></font>side School(Landscape)),Archived", TreeText(ui.AdvTree_SpecList.Nodes(0).Nodes))
        ui.MaskedTextBoxAdv2.Text = "s"
        ui.MaskedTextBoxAdv2.PerformButtonCustomClick()
        ' Every occurrence is marked, so "s" marks three places across the project and discipline
        ' names.
        Assert.Equal("Being Edited,Completed(River<font color='blue'><b>s</b></font>ide <font color='blue'><b>S</b></font>chool(Land<font color='blue'><b>s</b></font>cape)),Archived", TreeText(ui.AdvTree_SpecList.Nodes(0).Nodes))
        ui.MaskedTextBoxAdv2.PerformButtonClearClick()
        Assert.Equal("", ui.MaskedTextBoxAdv2.Text)
        ' The tree is read again because clearing rebuilds it, and the earlier node references may
        ' belong to the old tree.
        specs = ui.AdvTree_SpecList.Nodes(0)
        Assert.Equal("Being Edited(Harbour Tower(Architectural)),Completed(Riverside School(Landscape)),Archived", TreeText(specs.Nodes))

        ' Double-clicking a specification starts linking it to the project (BackgroundWorker1).
        WithoutWorkerEnd(Sub() ui.AdvTree_SpecList.DoubleClickNode(specs.Nodes(0).Nodes(0).Nodes(0)))
        ' The worker stays busy because the held context drops its completion, which is all this
        ' test can observe of the linking.
        Assert.True(ui.BackgroundWorker1.IsBusy)
    End Sub

    <Fact>
    Public Sub WorkerEndShowsItsMessageUnderItsTitle()
        Dim ui = NewMainUI()
        Dim shown As String = Nothing
        ' The result "text|title" is split at the bar: the text becomes the message and the title
        ' becomes the box caption, giving "MasterKey Error: The server is down."; the private
        ' handler is invoked directly.
        AnswerModal(Sub() CallPrivate(ui, "BackgroundWorker1_RunWorkerCompleted", ui.BackgroundWorker1, New RunWorkerCompletedEventArgs("The server is down.|MasterKey Error", Nothing, False)),
                    "MessageBoxForm", Sub(f)
                                          shown = f.Text & ": " & CStr(f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f))
                                          f.Close()
                                      End Sub)
        Assert.Equal("MasterKey Error: The server is down.", shown)
    End Sub

    ''' <summary>
    ''' The nodes' texts, each followed by its children in brackets.
    ''' </summary>
    Private Shared Function TreeText(nodes As IEnumerable(Of Node)) As String
        ' Recursive: each node's text is followed by its children's TreeText in brackets, and
        ' sibling nodes are joined with commas.
        Return String.Join(",", nodes.Select(Function(n) n.Text & If(n.Nodes.Count = 0, "", "(" & TreeText(n.Nodes) & ")")))
    End Function

    <Fact>
    Public Sub MainWindowShowsItsTabsTreesAndToolbar()
        Dim session As New RevitSession()
        Dim ui = NewMainUI()
        ' The window grows to fit its children (AutoSize, GrowOnly), which always reach a few
        ' pixels past its size, and its SizeChanged pins it back to the pane's size. On Windows the
        ' pin wins at once. Under Mono's X11 driver the resize made inside SizeChanged is undone by
        ' the outer one still in progress, and every X configure event starts the tug again, so
        ' Application.DoEvents never returned. The window is shown as it ends up on Windows: at the
        ' pane's size.
        ui.AutoSize = False
        Dim loadFailure As Exception = Nothing
        ' An exception from Load during Show goes to Application.ThreadException while a handler
        ' is attached, so it is recorded here instead of failing Show.
        Dim onLoadFailure As ThreadExceptionEventHandler = Sub(o, e) loadFailure = e.Exception
        AddHandler Application.ThreadException, onLoadFailure
        Using host As New Form With {.ClientSize = New Size(317, 648)}
            host.Controls.Add(ui)
            host.Show()
            ui.Show()
            ' The handler is removed right after showing, so later exceptions are not mistaken for
            ' the Load failure.
            RemoveHandler Application.ThreadException, onLoadFailure
            ' Its Load names ExtEvent, which holds WPF fields: under Mono that is where it stops.
            Assert.Contains("PresentationFramework", loadFailure.Message)
            ' An empty keynote list means the keynote tab has nothing from other tests to build.
            SharedVars.kn_NextGenDoc = New List(Of cl_kn_NextGenDoc)
            ui.SuperTabItem2.PerformClick()
            ' The refresh timer is stopped so that DoEvents does not also run a refresh tick.
            ui.Timer_RefreshCheck.Stop()
            Application.DoEvents()
            Assert.True(host.Visible And ui.SuperTabControl1.Visible And ui.AdvTree_KNTree.Visible And ui.Bar1.Visible)
        End Using
    End Sub

    ''' <summary>
    ''' The sample specification's GUID; it is also the Tag of the Architectural node in the
    ''' specification tree.
    ''' </summary>
    Private Const HarbourSpec As String = "3f2a6c1e-8b1d-4e57-9a0c-1d2e3f4a5b01"

    ''' <summary>
    ''' The main window with the sample specification "Harbour Tower - Architectural" read from
    ''' the service stand-in as a refresh reads it, and its keynote tree built.
    ''' </summary>
    Private Function KeynotesWindow() As frm_mewMainUI
        Dim s As New RevitSession()
        Using service = SpecServiceHost.Start()
            SignIn()
            ' The download must succeed while the service runs; get_KN_NextGenDoc runs after the
            ' service stops, so it reads what was downloaded.
            Assert.True(SharedCode.downloadNextGenProjectKN(HarbourSpec))
        End Using
        SharedVars.kn_NextGenDoc = SharedCode.get_KN_NextGenDoc(HarbourSpec)
        ' Searching False and a successful reload make the refresh build the plain keynote tree
        ' rather than search results.
        SharedVars.Searching = False
        SharedVars.wasReloadSucessfull = True
        Dim ui = NewMainUI()
        ' Called directly, the way a refresh calls it, because the window's Load stops under Mono
        ' before the tree is built.
        ui.refreshKBPalletteNew()
        Return ui
    End Function

    Private Shared Sub SignIn()
        MasterKeyver2_2022.My.Settings.sUserName = "anna@harbour.example"
        ' Set in memory only; nothing is saved.
        MasterKeyver2_2022.My.Settings.sPassword = "pw"
    End Sub

    ''' <summary>
    ''' The nodes' numbers (Cells(1)), or their text when they have no number cell.
    ''' </summary>
    Private Shared Function Numbers(nodes As IEnumerable(Of Node)) As String()
        ' A node without a number cell gives its text, for example "Project Keynotes".
        Return nodes.Select(Function(n) If(n.Cells.Count > 1, n.Cells(1).Text, n.Text)).ToArray()
    End Function

    <Fact>
    Public Sub KeynotesTreeShowsTopKeynotesAndLoadsChildrenOnExpand()
        Dim ui = KeynotesWindow()
        Dim tree = ui.AdvTree_KNTree
        ' Only top nodes exist until expansion: two sections, a silver duplicate of 4211, and
        ' Project Keynotes.
        Assert.Equal({"4211", "4321", "<font color='silver'>4211</font>", "Project Keynotes"}, Numbers(tree.Nodes))

        tree.ClickExpandButton(tree.Nodes(0))
        Assert.Equal({"4211.1", "4211.2"}, Numbers(tree.Nodes(0).Nodes))
        Dim clause = tree.Nodes(0).Nodes(0)
        tree.ClickExpandButton(clause)
        ' The clause's children are a live keynote in blue, a deleted one struck through in
        ' silver, and an "Add Keynote" entry whose number cell is named "new".
        Assert.Equal({"<font color='blue'>4211.1.1</font>", "<font color='silver'><i><strike>4211.1.2</strike></i></font>", "<font color='blue'><u><i>Add Keynote</i></u></font>"}, Numbers(clause.Nodes))
        Assert.Equal("<font color='blue'> - Corrugated steel roofing 0.55 BMT</font>", clause.Nodes(0).Cells(2).Text)
        Assert.Equal({"<font color='silver'><i><strike> - Ridge flashing</strike></i></font>", "<font color='blue'><u>  Reinstate</u></font>"}, clause.Nodes(1).Cells.Skip(2).Select(Function(c) c.Text))
        Assert.Equal("new", clause.Nodes(2).Cells(1).Name)

        Dim tip = ui.SuperTooltip1.GetSuperTooltip(CType(clause.Nodes(1).Tag, cl_kn_NextGenDoc).superToolTipProv)
        ' The tooltip shows the keynote number as its header, the updater's name and the ISO
        ' DateLastUpdated as its footer, and the keynote text as its body.
        Assert.Equal({"4211.1.2", "Tom Walker - 2024-04-20T10:00:00.0000000", "Ridge flashing"}, {tip.HeaderText, tip.FooterText, tip.BodyText})

        tree.ClickExpandButton(tree.Nodes(3))
        Assert.Equal({"<font color='blue'>P01</font>", "<font color='blue'><u><i>Add Keynote</i></u></font>"}, Numbers(tree.Nodes(3).Nodes))
        tree.ClickExpandButton(tree.Nodes(2))
        Assert.Equal({"<font color='blue'>Duplicate – Either remove or renumber section in NG2</font>"}, Numbers(tree.Nodes(2).Nodes))
    End Sub

    <Fact>
    Public Sub SwitchingToAProjectOfAnotherSpecificationShowsItsKeynotes()
        Dim ui = KeynotesWindow()
        Dim tower = SharedVars.formdoc
        Dim school = tower.Application.OpenDocument("C:\Projects\School.rvt")
        SharedVars.formapp.ActivateView(school)
        ' Each further document is linked to its own specification while active; the Office GUID
        ' is the one the test expects to fail to download.
        shared_API_mods.setSpecGUIDtoProject("9d4b7e20-5c3a-4f18-b6e2-2a3b4c5d6e02", "Riverside School - Landscape")
        Dim office = tower.Application.OpenDocument("C:\Projects\Office.rvt")
        SharedVars.formapp.ActivateView(office)
        shared_API_mods.setSpecGUIDtoProject("9d4b7e20-5c3a-4f18-b6e2-2a3b4c5d6e09", "Quay Offices - Interiors")
        SharedVars.formapp.ActivateView(tower)
        ' Added only after setup, so the activations above do not reach the window.
        AddHandler SharedVars.sharedUIApp.ViewActivated, AddressOf ui.Application_ViewActivated
        ' Linked earlier in this session (a service call under the held context would wait out its timeout).
        Using service = SpecServiceHost.Start()
            Assert.True(SharedCode.downloadNextGenProjectKN("9d4b7e20-5c3a-4f18-b6e2-2a3b4c5d6e02"))
        End Using
        ' Activating the School project rebuilds the tree from its specification, leaving its one
        ' section and Project Keynotes.
        WithoutWorkerEnd(Sub() SharedVars.formapp.ActivateView(school))
        ui.Timer_RefreshCheck.Stop()
        Assert.Equal({"3521", "Project Keynotes"}, Numbers(ui.AdvTree_KNTree.Nodes))
        ' A specification that cannot be downloaded leaves no keynotes of the project before.
        WithoutWorkerEnd(Sub() SharedVars.formapp.ActivateView(office))
        ui.Timer_RefreshCheck.Stop()
        ' The failed download empties the tree and sets wasReloadSucessfull to False; activating
        ' School again sets it back to True.
        Assert.Equal({}, Numbers(ui.AdvTree_KNTree.Nodes))
        Assert.False(SharedVars.wasReloadSucessfull)
        WithoutWorkerEnd(Sub() SharedVars.formapp.ActivateView(school))
        ui.Timer_RefreshCheck.Stop()
        Assert.True(SharedVars.wasReloadSucessfull)
        ' A project never linked shows no specification and none of the keynotes before.
        Dim shed = tower.Application.OpenDocument("C:\Projects\Shed.rvt")
        WithoutWorkerEnd(Sub() SharedVars.formapp.ActivateView(shed))
        WithoutWorkerEnd(Sub() ui.SuperTabItem2.PerformClick())
        ui.Timer_RefreshCheck.Stop()
        Assert.Equal("Project Unassigned to Specification", ui.LabelX1.Text)
        Assert.Equal({}, Numbers(ui.AdvTree_KNTree.Nodes))
        ' Coming to it through a family, whose activation loads nothing, does the same.
        WithoutWorkerEnd(Sub() SharedVars.formapp.ActivateView(school))
        ' The family document sits between the two projects, so Shed must still be seen as
        ' unlinked after a document that loads nothing.
        WithoutWorkerEnd(Sub() SharedVars.formapp.ActivateView(tower.Application.OpenDocument("C:\Families\Door.rfa")))
        WithoutWorkerEnd(Sub() SharedVars.formapp.ActivateView(shed))
        ui.Timer_RefreshCheck.Stop()
        Assert.Equal("Project Unassigned to Specification", ui.LabelX1.Text)
    End Sub

    <Fact>
    Public Sub HoveringAKeynoteShowsItsTooltip()
        Dim ui = KeynotesWindow()
        Dim tree = ui.AdvTree_KNTree
        Dim node = tree.Nodes(1)
        ' OnMouseMove is protected, so it is invoked by reflection at a point 2 pixels inside the
        ' node's bounds, so the tree finds that node under the pointer.
        Dim onMouseMove = GetType(Control).GetMethod("OnMouseMove", BindingFlags.NonPublic Or BindingFlags.Instance)
        onMouseMove.Invoke(tree, {New MouseEventArgs(MouseButtons.None, 0, node.Bounds.X + 2, node.Bounds.Y + 2, 0)})
        Dim deadline = Now.AddSeconds(3)
        Dim popup As Form = Nothing
        ' The tooltip appears after a delay, so messages are pumped for up to 3 seconds, polling
        ' every 20 ms for a visible TooltipPopup.
        Do While popup Is Nothing And Now < deadline
            Application.DoEvents()
            Thread.Sleep(20)
            popup = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(f) f.GetType().Name = "TooltipPopup" And f.Visible)
        Loop
        Assert.NotNull(popup)
        ' OnMouseLeave must hide the popup at once; no waiting is done before the check.
        GetType(Control).GetMethod("OnMouseLeave", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(tree, {EventArgs.Empty})
        Assert.False(popup.Visible)
    End Sub

    <Fact>
    Public Sub SearchingKeynotesShowsMarkedMatchesAndClearingRestoresTheTree()
        Dim ui = KeynotesWindow()
        Dim tree = ui.AdvTree_KNTree
        ui.MaskedTextBoxAdv1.Text = "window"
        ' Searching "window" keeps only section 4321, expands the matching clause, marks the match
        ' in red bold italic and leaves that clause one child.
        ui.MaskedTextBoxAdv1.PerformButtonCustomClick()
        Assert.True(SharedVars.Searching)
        Assert.Equal({"4321"}, Numbers(tree.Nodes))
        Dim clause = tree.Nodes(0).Nodes(0)
        Assert.True(clause.Expanded)
        Assert.Equal(" - <font color='red'><b><i>Window</i></b></font> suites", clause.Cells(2).Text)
        Assert.Equal(1, clause.Nodes.Count)
        ' A rebuild while the search is shown, as a refresh makes, loads children on expand again.
        ui.refreshKBPalletteNew()
        ' After the rebuild, expanding loads children lazily again, giving the full clause list
        ' rather than the search result.
        tree.ClickExpandButton(tree.Nodes(0))
        Assert.Equal({"4211.1", "4211.2"}, Numbers(tree.Nodes(0).Nodes))

        ui.MaskedTextBoxAdv1.PerformButtonClearClick()
        Assert.False(SharedVars.Searching)
        ' Clearing turns searching off and restores the four top nodes of the plain tree.
        Assert.Equal({"4211", "4321", "<font color='silver'>4211</font>", "Project Keynotes"}, Numbers(tree.Nodes))
    End Sub

    <Fact>
    Public Sub KeynoteMenuOffersWhatTheKeynoteAllowsAndDeletesAndReinstates()
        Dim ui = KeynotesWindow()
        Dim tree = ui.AdvTree_KNTree
        tree.ClickExpandButton(tree.Nodes(0))
        Dim clause = tree.Nodes(0).Nodes(0)
        tree.ClickExpandButton(clause)
        Dim live = clause.Nodes(0)
        Dim deleted = clause.Nodes(1)

        ' Right-clicking a live keynote enables ToolStripMenuItem3 and Delete, but not Reinstate.
        tree.RightClickNode(live)
        Assert.Equal({True, True, False}, {ui.ToolStripMenuItem3.Enabled, ui.DeleteToolStripMenuItem.Enabled, ui.ReinstateToolStripMenuItem.Enabled})
        ' Delete runs under the held context because it starts the upload worker, whose completion
        ' must not run.
        WithoutWorkerEnd(Sub() ui.DeleteToolStripMenuItem.PerformClick())
        tree.RightClickNode(deleted)
        Assert.Equal({False, False, True}, {ui.ToolStripMenuItem3.Enabled, ui.DeleteToolStripMenuItem.Enabled, ui.ReinstateToolStripMenuItem.Enabled})
        ui.ReinstateToolStripMenuItem.PerformClick()
        ' Delete started the upload (BackgroundWorker1), so Reinstate found it busy; both show.
        Assert.True(ui.BackgroundWorker1.IsBusy)
        ' Delete marked the live keynote as deleted and gave it a Reinstate link; Reinstate
        ' cleared the flag on both the node and the shared list, and dropped the link cell and the
        ' strike markup.
        Assert.True(CType(live.Tag, cl_kn_NextGenDoc).KeynoteDeleted)
        Assert.Equal("<font color='blue'><u>  Reinstate</u></font>", live.Cells(3).Text)
        Assert.False(CType(deleted.Tag, cl_kn_NextGenDoc).KeynoteDeleted)
        Assert.False(SharedVars.kn_NextGenDoc.First(Function(k) k.KeynoteNo = "4211.1.2").KeynoteDeleted)
        Assert.Equal(3, deleted.Cells.Count)
        Assert.DoesNotContain("strike", deleted.Cells(2).Text)
        Assert.DoesNotContain("strike", deleted.Cells(1).Text)
        ' The menu also opens with no keynote selected.
        tree.SelectedNode = Nothing
        ' The menu is opened and closed with no selection, then Reinstate is clicked; the test
        ' passes as long as nothing throws.
        ui.CMS_KeynoteOP.Show(tree, Point.Empty)
        ui.CMS_KeynoteOP.Close()
        ui.ReinstateToolStripMenuItem.PerformClick()
    End Sub

    <Fact>
    Public Sub LinkingOverAnotherSpecificationWarnsAndCancelKeepsTheLink()
        Dim session As New RevitSession()
        SharedVars.kn_NextGenDoc = New List(Of cl_kn_NextGenDoc)
        Dim service = ExternalServiceRegistry.GetService(ExternalServices.BuiltInExternalServices.ExternalResourceService)
        SharedVars.mkServer = New ExtKNServer
        ' Removing before adding replaces any server with the same id left registered by an
        ' earlier test.
        service.RemoveServer(SharedVars.mkServer.GetServerId())
        service.AddServer(SharedVars.mkServer)
        Dim browser As New ExternalResourceBrowserData(session.Doc, SharedVars.mkServer.GetServerId(), "/", New ExternalResourceMatchOptions(ExternalResourceTypes.BuiltInExternalResourceTypes.KeynoteTable))
        browser.AddResource("Old Mill - Architectural.txt", KeynotesDatabase.CurrentVersion, New Dictionary(Of String, String) From {{"DBKey", "1"}})
        ' The table is loaded inside a transaction, so the project already holds a keynote table
        ' from another specification before linking.
        Using t As New Transaction(session.Doc, "Load")
            t.Start()
            KeynoteTable.GetKeynoteTable(session.Doc).LoadFrom(browser.GetResources()(0), New KeyBasedTreeEntriesLoadResults)
            t.Commit()
        End Using
        Dim ui = NewMainUI()
        ' One row builds the tree down to a specification node, four levels deep from the root.
        CallPrivate(ui, "buildProjectTree", New List(Of List(Of String)) From {New List(Of String) From {"g1", "Harbour Tower", "p1", "Architectural", "Editing"}}, False)

        Dim spec = ui.AdvTree_SpecList.Nodes(0).Nodes(0).Nodes(0).Nodes(0)
        ' MessageOf closes the warning without confirming it, which acts as cancel: the worker
        ' never starts, so the existing link stays.
        Assert.StartsWith("This will Orphan all previous MasterKey Keynotes.", MessageOf(Sub() ui.AdvTree_SpecList.DoubleClickNode(spec)))
        Assert.False(ui.BackgroundWorker1.IsBusy)
    End Sub

End Class
