Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.ExternalService
Imports Autodesk.Revit.UI
Imports DevComponents.AdvTree
Imports MasterKeyver2_2022
Imports Xunit

''' <summary>
''' The add-in's work inside Revit: placing keynotes, the updaters, the keynote table served from
''' the specification, and the link data on the project and its elements.
''' </summary>
Public Class RevitSideTests

    ''' <summary>
    ''' A session with the updaters registered as ExtApp.OnStartup registers them, and a
    ''' specification's keynotes in kn_NextGenDoc (a deleted clause and a duplicate work section among them).
    ''' </summary>
    Private Shared Function Start() As RevitSession
        ' The session is built first so SharedVars already holds the application, the UI
        ' application and the open document when the updater is set up and registered below.
        Dim s As New RevitSession()
        setupUpdater.setUpUpdater()
        Dim upd As New KNParmUpdater
        SharedVars.updaterId = upd.GetUpdaterId
        ' UpdaterRegistry is reached through shared calls and outlives one session, so
        ' registering, marking the updater optional and setting its triggers happen together only
        ' when this id is not yet registered; a second Start in the same process skips all three.
        If UpdaterRegistry.IsUpdaterRegistered(SharedVars.updaterId) = False Then
            UpdaterRegistry.RegisterUpdater(upd, True)
            UpdaterRegistry.SetIsUpdaterOptional(SharedVars.updaterId, True)
            SharedCode.setUpdaterTriggers()
        End If
        ' Clearing the dropped node means no keynote left waiting by an earlier test's drop can be
        ' written onto a tag created in this one.
        SharedVars.SharedDroppedNode = Nothing
        ' Four keynotes: work section 04 under Root, clauses 04.10 and 04.20 under it, and a
        ' second 04 under Root with its own GUID, which is made the duplicate just below.
        SharedVars.kn_NextGenDoc = New List(Of cl_kn_NextGenDoc) From {
            KN("04", "Root", "g-04"), KN("04.10", "04", "g-0410"), KN("04.20", "04", "g-0420"), KN("04", "Root", "g-04b")}
        ' Index 2 is clause 04.20, marked deleted; index 3 is the second 04, given the DuplicateWS
        ' status, so lookups by number still find the first 04.
        SharedVars.kn_NextGenDoc(2).KeynoteDeleted = True
        SharedVars.kn_NextGenDoc(3).KeynoteStatus = "DuplicateWS"
        Return s
    End Function

    ''' <summary>
    ''' Derives the text from the number, e.g. KN("04.10", "04", "g-0410") gives text "Text 04.10",
    ''' which is what the assertions compare against.
    ''' </summary>
    Private Shared Function KN(no As String, parent As String, guid As String) As cl_kn_NextGenDoc
        Return New cl_kn_NextGenDoc With {.KeynoteNo = no, .KeynoteParant = parent, .KeynoteGUID = guid, .KeynoteText = "Text " & no}
    End Function

    ''' <summary>
    ''' A keynote node of the main window's tree (Name = KeynoteNo, Tag = the keynote).
    ''' </summary>
    Private Shared Function KNNode(no As String) As Node
        ' First throws when no keynote has that number, so only numbers put in by Start can be
        ' asked for; for "04" it returns the first entry, not the duplicate.
        Return New Node With {.Name = no, .Text = no, .Tag = SharedVars.kn_NextGenDoc.First(Function(k) k.KeynoteNo = no)}
    End Function

    ''' <summary>
    ''' Wraps the work in one committed transaction; the tests' element changes go through here so
    ''' the registered updater runs on the commit.
    ''' </summary>
    Private Shared Sub InTransaction(doc As Document, work As Action)
        Using t As New Transaction(doc, "Host")
            t.Start()
            work()
            t.Commit()
        End Using
    End Sub

    ''' <summary>
    ''' CreateElement runs inside the lambda so the element is made within the transaction, and the
    ''' captured variable carries it back out.
    ''' </summary>
    Private Shared Function Create(doc As Document, category As BuiltInCategory, Optional name As String = "") As Element
        Dim el As Element = Nothing
        InTransaction(doc, Sub() el = doc.CreateElement(category, name))
        Return el
    End Function

    ''' <summary>
    ''' Collects every keynote tag in the document, so a Single on the result asserts that exactly
    ''' one tag was placed.
    ''' </summary>
    Private Shared Function Tags(doc As Document) As IList(Of Element)
        Return New FilteredElementCollector(doc).OfCategory(BuiltInCategory.OST_KeynoteTags).ToElements()
    End Function

    <Theory>
    <InlineData("Element", PostableCommand.ElementKeynote)>
    <InlineData("Material", PostableCommand.MaterialKeynote)>
    <InlineData("User", PostableCommand.UserKeynote)>
    Public Sub Dropping_a_keynote_posts_the_mode_command_and_the_placed_tag_gets_its_number(mode As String, command As PostableCommand)
        ' Each row pairs the mode setting with the Revit command the drop must post; the queued
        ' wall pick answers that command and the idle lets placement finish.
        Dim s = Start()
        Dim wall = Create(s.Doc, BuiltInCategory.OST_Walls)
        MasterKeyver2_2022.My.Settings.sIsElementMode = mode
        Dim node = KNNode("04.10")
        UIApplication.DoDragDrop(node, New IDropEvent With {.selNode = node})
        ' The pick is queued after the drop, so it is consumed by the tag command the drop posted
        ' rather than by the drop itself.
        s.UIApp.ActiveUIDocument.Selection.PendingPicks.Add(wall.Id)
        s.UIApp.Idle()

        ' The last posted command shows which keynote tool the mode chose, e.g. "Material" gives
        ' MaterialKeynote.
        Assert.Equal(command, s.UIApp.PostedCommands.Last())
        Assert.Equal("04.10", Tags(s.Doc).Single().Parameter(BuiltInParameter.KEYNOTE_NUMBER).AsString())
    End Sub

    <Fact>
    Public Sub A_keynote_drop_whose_command_is_cancelled_or_a_drag_released_off_the_views_leaves_no_keynote_for_a_later_tag()
        Dim s = Start()
        MasterKeyver2_2022.My.Settings.sIsElementMode = "Element"
        Dim node = KNNode("04.10")
        ' A drag from the main window's tree released over the pane drops nothing.
        Using ui As New frm_mewMainUI
            ui.AdvTree_KNTree.Nodes.Add(node)
            ' DropsOnView is a shared flag, so it is turned off only around StartDrag, making the
            ' release land nowhere, and turned back on before the form is disposed.
            UIApplication.DropsOnView = False
            ui.AdvTree_KNTree.StartDrag(node)
            UIApplication.DropsOnView = True
        End Using
        ' A tag created by hand afterwards must carry an empty number, proving the aborted drag
        ' left no pending keynote.
        Assert.Equal("", Create(s.Doc, BuiltInCategory.OST_KeynoteTags).Parameter(BuiltInParameter.KEYNOTE_NUMBER).AsString())

        ' A real drop whose posted command is never answered by a pick.
        UIApplication.DoDragDrop(node, New IDropEvent With {.selNode = node})
        s.UIApp.Idle()
        ' The first idle at least 2 seconds after the drop ends it.
        Threading.Thread.Sleep(2500)
        ' Pending window messages are processed before the second idle, the one expected to end
        ' the drop.
        Application.DoEvents()
        s.UIApp.Idle()

        ' After the drop has lapsed, a new tag again comes out with an empty number.
        Assert.Equal("", Create(s.Doc, BuiltInCategory.OST_KeynoteTags).Parameter(BuiltInParameter.KEYNOTE_NUMBER).AsString())
    End Sub

    <Fact>
    Public Sub Dropping_in_edit_mode_writes_the_keynote_onto_the_picked_tag()
        Dim s = Start()
        ' An existing tag is the target; in edit mode the drop changes this tag instead of placing
        ' a new one.
        Dim tag = Create(s.Doc, BuiltInCategory.OST_KeynoteTags)
        Dim node = KNNode("04.10")
        ' The pick is queued before the drop and no idle follows, so the edit-mode drop consumes
        ' the pick itself.
        s.UIApp.ActiveUIDocument.Selection.PendingPicks.Add(tag.Id)
        UIApplication.DoDragDrop(node, New IDropEvent With {.selNode = node, .editMode = True})

        ' All three instance keynote parameters of the picked tag receive the number.
        For Each bip In {BuiltInParameter.KEYNOTE_TEXT, BuiltInParameter.KEYNOTE_NUMBER, BuiltInParameter.KEYNOTE_PARAM}
            Assert.Equal("04.10", tag.Parameter(bip).AsString())
        Next
        ' A tag the user places afterwards with Revit's own tool keeps its own keynote.
        Assert.Equal("", Create(s.Doc, BuiltInCategory.OST_KeynoteTags).Parameter(BuiltInParameter.KEYNOTE_NUMBER).AsString())
    End Sub

    <Fact>
    Public Sub Dropping_the_tag_family_node_loads_the_family()
        Dim s = Start()
        ' An empty family file is written beside the add-in's assembly under the name the node
        ' below carries.
        IO.File.WriteAllText(IO.Path.Combine(IO.Path.GetDirectoryName(GetType(IDropEvent).Assembly.Location), "Dortedex_KN_Tag.RFA"), "")
        ' The family node is a Node with only Text set and no keynote; the drop shows a message
        ' box that is answered OK so the load goes on.
        AnswerModal(Sub() UIApplication.DoDragDrop(Nothing, New IDropEvent With {.selNode = New Node With {.Text = "Dortedex_KN_Tag.RFA"}}),
                    "MessageBoxForm", Sub(f) f.DialogResult = DialogResult.OK)

        ' The loaded family is named by its file name without the extension.
        Assert.Contains(New FilteredElementCollector(s.Doc).ToElements(), Function(e) e.Name = "Dortedex_KN_Tag")
    End Sub

    <Fact>
    Public Sub Double_click_in_edit_mode_writes_the_keynote_into_the_picked_tags_type()
        Dim s = Start()
        Dim tag = Create(s.Doc, BuiltInCategory.OST_KeynoteTags)
        ' The handler and its event are stored in SharedVars as the add-in holds them; node and
        ' edit mode go onto the handler before Raise, and the handler runs on the idle, after the
        ' pick is queued.
        SharedVars.handlerPlaceKeynote = New ExtEventPlaceKeynote
        SharedVars.ExEventPlaceKeynote = ExternalEvent.Create(SharedVars.handlerPlaceKeynote)
        SharedVars.handlerPlaceKeynote.selNode = KNNode("04.10")
        SharedVars.handlerPlaceKeynote.editMode = True
        SharedVars.ExEventPlaceKeynote.Raise()
        s.UIApp.ActiveUIDocument.Selection.PendingPicks.Add(tag.Id)
        s.UIApp.Idle()

        ' The double-click path writes the type-level keynote, Uniformat and OmniClass parameters,
        ' whereas the edit-mode drop above writes the instance ones.
        For Each bip In {BuiltInParameter.TYPE_KEYNOTE_TEXT, BuiltInParameter.TYPE_UNIFORMAT_CODE, BuiltInParameter.TYPE_OMNICLASS_CODE}
            Assert.Equal("04.10", tag.Parameter(bip).AsString())
        Next
    End Sub

    <Fact>
    Public Sub A_modified_element_gets_the_link_data_of_its_keynote_while_orphaned_removed_and_duplicate_ones_keep_theirs_as_all_do_with_no_specification_loaded()
        Dim s = Start()
        ' Walls are named W0 to W3 so the results can be looked up by name.
        Dim walls = {Create(s.Doc, BuiltInCategory.OST_Walls, "W0"), Create(s.Doc, BuiltInCategory.OST_Walls, "W1"), Create(s.Doc, BuiltInCategory.OST_Walls, "W2"), Create(s.Doc, BuiltInCategory.OST_Walls, "W3")}
        InTransaction(s.Doc, Sub()
                                 ' W0 gets only a keynote number; its link data is filled in when
                                 ' the transaction commits, from the 04.10 entry of kn_NextGenDoc.
                                 walls(0).Parameter(BuiltInParameter.ALL_MODEL_KEYNOTE_PARAM).Set("04.10")
                                 ' As ExtEvent marks elements whose keynote left the specification.
                                 writeElementGUIDData("Orphaned", "g-old", walls(1), "Orphaned", "Orphaned")
                                 walls(1).Parameter(BuiltInParameter.ALL_MODEL_KEYNOTE_PARAM).Set("Orphaned")
                                 ' W2 is linked to the deleted clause 04.20 and shown as Removed.
                                 writeElementGUIDData("04", "g-0420", walls(2), "Removed", "Text 04.20")
                                 walls(2).Parameter(BuiltInParameter.ALL_MODEL_KEYNOTE_PARAM).Set("Removed")
                                 ' As reconcileElements marks an element of a duplicate work section.
                                 walls(3).Parameter(BuiltInParameter.ALL_MODEL_KEYNOTE_PARAM).Set("Duplicate WS")
                                 ' W3 is linked to the duplicate 04 entry, whose GUID is g-04b.
                                 writeElementGUIDData("Root", "g-04b", walls(3), "Duplicate WS", "Text 04")
                             End Sub)

        ' Each element maps to its number and clause GUID joined by a space, e.g. W0 to "04.10
        ' g-0410", so one comparison checks both.
        Dim found = getExistingMKRevitElements().ToDictionary(Function(m) m.ElementName, Function(m) m.KeynoteNo & " " & m.KeynoteClauseGUID)
        Assert.Equal("04.10 g-0410", found("W0"))
        ' The Orphaned, Removed and Duplicate WS walls keep the GUIDs written for them although
        ' the same commit ran the updater over them.
        Assert.Equal("Orphaned g-old", found("W1"))
        Assert.Equal("Removed g-0420", found("W2"))
        Assert.Equal("Duplicate WS g-04b", found("W3"))

        ' A failed download leaves no specification keynotes; a later edit keeps the element's link.
        SharedVars.kn_NextGenDoc = New List(Of cl_kn_NextGenDoc)
        ' Editing another parameter of W0 commits a change while kn_NextGenDoc is empty; the
        ' existing link must survive it.
        InTransaction(s.Doc, Sub() walls(0).Parameter(BuiltInParameter.ALL_MODEL_KEYNOTE_TEXT).Set("x"))
        Dim w0 = getExistingMKRevitElements().Single(Function(m) m.ElementName = "W0")
        Assert.Equal("04.10 g-0410", w0.KeynoteNo & " " & w0.KeynoteClauseGUID)
    End Sub

    <Fact>
    Public Sub The_server_loads_the_keynote_table_from_the_specification_and_refuses_a_bad_key()
        Dim s = Start()
        ' The server is removed before it is added so a second run in the same process does not
        ' add the same server id twice.
        Dim service = ExternalServiceRegistry.GetService(ExternalServices.BuiltInExternalServices.ExternalResourceService)
        SharedVars.mkServer = New ExtKNServer
        service.RemoveServer(SharedVars.mkServer.GetServerId())
        service.AddServer(SharedVars.mkServer)
        Dim browser As New ExternalResourceBrowserData(s.Doc, SharedVars.mkServer.GetServerId(), "/", New ExternalResourceMatchOptions(ExternalResourceTypes.BuiltInExternalResourceTypes.KeynoteTable))
        ' The two resources differ only in DBKey: "1" loads cleanly, "0" is the bad key and yields
        ' exactly one failure message.
        browser.AddResource("Tower - Spec.txt", KeynotesDatabase.CurrentVersion, New Dictionary(Of String, String) From {{"DBKey", "1"}})
        browser.AddResource("Bad.txt", KeynotesDatabase.CurrentVersion, New Dictionary(Of String, String) From {{"DBKey", "0"}})
        Dim results As New KeyBasedTreeEntriesLoadResults
        Dim badResults As New KeyBasedTreeEntriesLoadResults
        InTransaction(s.Doc, Sub()
                                 ' Both loads share one transaction; the failing second load does
                                 ' not undo the entries of the first.
                                 KeynoteTable.GetKeynoteTable(s.Doc).LoadFrom(browser.GetResources()(0), results)
                                 KeynoteTable.GetKeynoteTable(s.Doc).LoadFrom(browser.GetResources()(1), badResults)
                             End Sub)

        Assert.Empty(results.GetFailureMessages())
        Assert.Single(badResults.GetFailureMessages())
        ' Only 04 and 04.10 reach the table: 04.20 is deleted and the second 04 is the duplicate
        ' work section, so both are left out.
        Assert.Equal({"Root 04 Text 04", "04 04.10 Text 04.10"}, SharedCode.get_KN_CurrentDoc().Select(Function(k) k.KeynoteParant & " " & k.KeynoteNo & " " & k.KeynoteText))
        Assert.StartsWith("MasterKey ver 2://", KeynoteTable.GetKeynoteTable(s.Doc).GetExternalResourceReference(ExternalResourceTypes.BuiltInExternalResourceTypes.KeynoteTable).InSessionPath)
    End Sub

    <Fact>
    Public Sub The_listed_keynote_table_is_current_until_the_specification_changes_on_the_server()
        Dim s = Start()
        ' The linked specification's name is what the server lists, with ".txt" appended.
        setSpecGUIDtoProject("spec-1", "Tower - Spec")
        ' Version status is judged against mk_ServerSideDataUpdated: the same value reads Current,
        ' a later one OutOfDate.
        SharedVars.mk_ServerSideDataUpdated = "2026-12-01T10:00:00"
        Dim server As New ExtKNServer
        Dim browser As New ExternalResourceBrowserData(s.Doc, server.GetServerId(), "/", New ExternalResourceMatchOptions(ExternalResourceTypes.BuiltInExternalResourceTypes.KeynoteTable))
        server.SetupBrowserData(browser)
        Dim listed = browser.GetResources().Single()
        Assert.Equal("Tower - Spec.txt", listed.GetResourceShortDisplayName())
        Assert.Equal(ResourceVersionStatus.Current, server.GetResourceVersionStatus(listed))
        SharedVars.mk_ServerSideDataUpdated = "2026-12-02T09:00:00"
        Assert.Equal(ResourceVersionStatus.OutOfDate, server.GetResourceVersionStatus(listed))
        ' Reset so later tests start with no server timestamp.
        SharedVars.mk_ServerSideDataUpdated = ""
    End Sub

    <Fact>
    Public Sub Linking_a_specification_is_read_back_and_marked_elements_are_found()
        Dim s = Start()
        setSpecGUIDtoProject("spec-1", "Tower - Spec")
        Dim docName = ""
        ' readPGUIDData returns the linked specification GUID and fills docName through its ByRef
        ' argument.
        Assert.Equal("spec-1", SharedCode.readPGUIDData(docName))
        Assert.Equal("Tower - Spec", docName)

        Dim wall = Create(s.Doc, BuiltInCategory.OST_Walls, "Basic Wall")
        ' The door carries no link data, so Single below also shows unmarked elements are skipped.
        Create(s.Doc, BuiltInCategory.OST_Doors, "Door")
        InTransaction(s.Doc, Sub()
                                 wall.Parameter(BuiltInParameter.ALL_MODEL_KEYNOTE_PARAM).Set("04.10")
                                 writeElementGUIDData("04", "g-0410", wall, "04.10", "Text 04.10")
                             End Sub)
        Dim mk = getExistingMKRevitElements().Single()
        Assert.Equal(wall.Id, mk.ElementID)
        ' The owner is reported as the session's user name, the element name as given at creation
        ' and Cat as the category name.
        Assert.Equal({"04.10", "g-0410", s.App.Username, "Basic Wall", "Walls"}, {mk.KeynoteNo, mk.KeynoteClauseGUID, mk.OwnerName, mk.ElementName, mk.Cat})
    End Sub

    <Theory>
    <InlineData(DialogResult.Yes, "04.10", "04.10")>
    <InlineData(DialogResult.No, "05.20", "")>
    Public Sub A_new_tag_holding_another_keynote_takes_the_dropped_one_only_after_Yes(answer As DialogResult, text As String, param As String)
        Dim s = Start()
        ' A dropped node waiting to be placed, as after a drop whose tag is still to be created.
        SharedVars.SharedDroppedNode = KNNode("04.10")
        Dim tag As Element = Nothing
        ' A pasted tag arrives with the keynote it showed.
        AnswerModal(Sub() InTransaction(s.Doc, Sub()
                                                   tag = s.Doc.CreateElement(BuiltInCategory.OST_KeynoteTags)
                                                   tag.Parameter(BuiltInParameter.KEYNOTE_TEXT).Set("05.20")
                                               End Sub),
                    "MessageBoxForm", Sub(f) f.DialogResult = answer)

        ' Yes gives text and parameter 04.10; No keeps the text 05.20 and leaves the parameter
        ' empty.
        Assert.Equal(text, tag.Parameter(BuiltInParameter.KEYNOTE_TEXT).AsString())
        Assert.Equal(param, tag.Parameter(BuiltInParameter.KEYNOTE_PARAM).AsString())
        ' Either answer ends the drop: a tag added later keeps its own (empty) keynote.
        Assert.Equal("", Create(s.Doc, BuiltInCategory.OST_KeynoteTags).Parameter(BuiltInParameter.KEYNOTE_TEXT).AsString())
    End Sub

    <Fact>
    Public Sub Project_information_and_elements_held_by_another_user_are_refused()
        Dim s = Start()
        ' Element ownership is only checked once the document is workshared.
        s.Doc.IsWorkshared = True
        Dim walls = {Create(s.Doc, BuiltInCategory.OST_Walls, "W0"), Create(s.Doc, BuiltInCategory.OST_Walls, "W1")}
        InTransaction(s.Doc, Sub()
                                 For Each w In walls
                                     w.Parameter(BuiltInParameter.ALL_MODEL_KEYNOTE_PARAM).Set("04.10")
                                 Next
                             End Sub)
        ' Each refused check shows one task dialog, which is why exactly two are counted at the
        ' end.
        Dim told = TaskDialogsShown(Sub()
                                        Assert.True(doYouHavePermissiontoEditPInfo())
                                        ' Project information owned by another user makes the
                                        ' check return False.
                                        s.Doc.SetElementOwner(s.Doc.ProjectInformation.Id, "alice")
                                        Assert.False(doYouHavePermissiontoEditPInfo())

                                        ' The element check reads the cached
                                        ' SharedVars.RevitMKElements, so the list is rebuilt after
                                        ' an owner changes.
                                        SharedVars.RevitMKElements = getExistingMKRevitElements()
                                        Assert.True(doYouHavePermissiontoEditRevitElements())
                                        s.Doc.SetElementOwner(walls(1).Id, "alice")
                                        SharedVars.RevitMKElements = getExistingMKRevitElements()
                                        Assert.Equal({s.App.Username, "alice"}, SharedVars.RevitMKElements.OrderBy(Function(m) m.ElementName).Select(Function(m) m.OwnerName))
                                        Assert.False(doYouHavePermissiontoEditRevitElements())
                                    End Sub)
        Assert.Equal(2, told.Count)
    End Sub

    <Fact>
    Public Sub A_document_without_link_data_has_no_specification_and_no_linked_elements()
        Dim s = Start()
        Dim wall = Create(s.Doc, BuiltInCategory.OST_Walls)
        ' A keynote that is not in the specification: the updater marks the element "custom".
        InTransaction(s.Doc, Sub() wall.Parameter(BuiltInParameter.ALL_MODEL_KEYNOTE_PARAM).Set("99.99"))
        ' Pre-set so the test can see that readPGUIDData leaves it unchanged when the project has
        ' no link data.
        Dim docName = "none"

        Assert.Null(SharedCode.readPGUIDData(docName))
        Assert.Equal("none", docName)
        Assert.Null(SharedCode.readPIDOcNameStr())
        ' The custom-marked wall is not reported as a linked element.
        Assert.Empty(getExistingMKRevitElements())
    End Sub

End Class
