Imports System.Reflection
Imports System.Xml
Imports Autodesk.Revit.UI
Imports DevComponents.AdvTree
Imports MasterKeyver2_2022
Imports Xunit
Imports Settings = MasterKeyver2_2022.My.MySettings

''' <summary>
''' The add-in's calls to the specification service, against the stand-in (stubs/SpecService).
''' </summary>
Public Class ServiceTests
    ''' <summary>
    ''' GUIDs of the two specifications the signed-in account can see.
    ''' </summary>
    Const SpecA As String = "3f2a6c1e-8b1d-4e57-9a0c-1d2e3f4a5b01"
    Const SpecB As String = "9d4b7e20-5c3a-4f18-b6e2-2a3b4c5d6e02"
    Const Anna As String = "7c9e6679-7425-40de-944b-e07fc1f90ae7"

    ''' <summary>
    ''' Credentials go into the add-in's saved settings, from which the service calls read them.
    ''' </summary>
    Private Shared Sub SignIn(user As String, password As String)
        Settings.Default.sUserName = user
        Settings.Default.sPassword = password
    End Sub

    ''' <summary>
    ''' Runs work on a worker thread, as the main window's BackgroundWorkers run it.
    ''' </summary>
    Private Shared Sub OnWorker(work As Action)
        ' Task.Run gives a thread with no synchronization context; GetAwaiter().GetResult() blocks
        ' the test and rethrows the worker's own exception rather than an AggregateException.
        Threading.Tasks.Task.Run(work).GetAwaiter().GetResult()
    End Sub

    <Fact>
    Public Sub LicenceCheckEndsUnregistered()
        Dim session As New RevitSession()
        SignIn("anna@example.com", "secret")
        Dim svc = SpecServiceHost.Start()
        SharedVars.Registered = True
        SharedVars.mk_UserGUID = ""
        ' With the service reachable the check signs in, fills the user GUID and, finding no
        ' licence, clears Registered without showing a dialog.
        Assert.Empty(TaskDialogsShown(Sub() SharedCode.checkLic(1)))
        Assert.False(SharedVars.Registered)
        Assert.NotEqual("", SharedVars.mk_UserGUID)
        ' showErrorDialog reports the missing licence in one task dialog and returns False.
        Dim refused = TaskDialogsShown(Sub() Assert.False(SharedCode.showErrorDialog(1)))
        Assert.Contains("no MasterKey licence", Assert.Single(refused))

        ' With the service stopped, mode 1 shows one dialog and mode 2 shows none; both still
        ' clear Registered.
        svc.Dispose()
        SharedVars.Registered = True
        Assert.Single(TaskDialogsShown(Sub() SharedCode.checkLic(1)))
        Assert.False(SharedVars.Registered)
        SharedVars.Registered = True
        Assert.Empty(TaskDialogsShown(Sub() SharedCode.checkLic(2)))
        Assert.False(SharedVars.Registered)
    End Sub

    <Fact>
    Public Sub ListsTheAccountsSpecifications()
        Dim session As New RevitSession()
        SignIn("anna@example.com", "secret")
        Using svc = SpecServiceHost.Start()
            ' Each entry is a string array of five fields in the order shown, led by the
            ' specification GUID; the same list object is stored in NxtGenListofProjects.
            Dim specs = SharedCode.getProjectListFromNextGen(True)
            Assert.Equal({SpecA, "Harbour Tower", "a1b2c3d4-0001-4000-8000-000000000001", "Architectural", "Editing"}, specs(0))
            Assert.Equal({SpecB, "Riverside School", "a1b2c3d4-0002-4000-8000-000000000002", "Landscape", "Complete"}, specs(1))
            Assert.Equal(2, specs.Count)
            Assert.Same(specs, SharedVars.NxtGenListofProjects)
        End Using
    End Sub

    <Fact>
    Public Sub DownloadsTheSpecificationsKeynotes()
        Dim session As New RevitSession()
        SignIn("anna@example.com", "secret")
        Using svc = SpecServiceHost.Start()
            ' The download stores the keynotes that get_KN_NextGenDoc then reads back by
            ' specification GUID.
            Assert.True(SharedCode.downloadNextGenProjectKN(SpecA))
            Dim kns = SharedCode.get_KN_NextGenDoc(SpecA)
            ' Each keynote flattens to type, number, parent, status and deleted flag, so the whole
            ' list is compared in one assertion.
            Dim Line = Function(k As cl_kn_NextGenDoc) String.Join("|", k.KeynoteType, k.KeynoteNo, k.KeynoteParant, k.KeynoteStatus, k.KeynoteDeleted)
            ' Custom keynote numbers and texts pass through txtFormater, so expected values are
            ' formatted the same way.
            Dim fmt = Function(s As String) SharedCode.txtFormater(s)
            Dim root = fmt("Project Keynotes")
            ' Order follows the service data: each work section, its clauses and their custom
            ' keynotes; 4211.1.2 is deleted, the repeated 4211 carries DuplicateWS, and the
            ' project root with its keynote comes last.
            Assert.Equal({"WS|4211|Root||False", "Clause|4211.1|4211||False",
                          "CBICustom|" & fmt("4211.1.1") & "|4211.1||False", "CBICustom|" & fmt("4211.1.2") & "|4211.1||True",
                          "Clause|4211.2|4211||False", "CBICustom|" & fmt("4211.2.1") & "|4211.2||False",
                          "WS|4321|Root||False", "Clause|4321.1|4321||False", "CBICustom|" & fmt("4321.1.1") & "|4321.1||False",
                          "WS|4211|Root|DuplicateWS|False",
                          "UserRoot|" & root & "|Root||False", "UserCustom|P01|" & root & "||False"},
                         kns.Select(Line).ToArray)
            Dim kn = kns(2)
            ' kns(2) is keynote 4211.1.1; PersonModified turns its updater GUID into a display
            ' name.
            Assert.Equal({"d1e2f3a4-4211-4101-8000-000000000001", fmt("Corrugated steel roofing 0.55 BMT"), "2024-04-12T14:05:00.0000000", "Anna Reid"},
                         {kn.KeynoteGUID, kn.KeynoteText, kn.dateModified, SharedCode.PersonModified(kn.PersonModifiedGUID)})
            ' The deleted keynote kns(3) was last changed by a different person.
            Assert.Equal("Tom Walker", SharedCode.PersonModified(kns(3).PersonModifiedGUID))
        End Using
    End Sub

    ''' <summary>
    ''' The main window's server poll (BackgroundWorker2_DoWork) on a project linked to SpecA.
    ''' </summary>
    <Fact>
    Public Sub PollNoticesAChangeOnTheServer()
        Dim session As New RevitSession()
        SignIn("anna@example.com", "secret")
        Using svc = SpecServiceHost.Start()
            ' The project data schema is created before the project is linked to SpecA.
            SharedCode.createPDataSchema()
            shared_API_mods.setSpecGUIDtoProject(SpecA, "Harbour Tower - Architectural")
            Dim keep As Boolean
            Assert.True(SharedCode.downloadNextGenProjectKN(SpecA))
            ' The small download succeeds and sets keep to True.
            Assert.True(SharedCode.downloadNextGenProjectKNSmall(SpecA, keep))
            Assert.True(keep)
            ' The local timestamp is set so the first poll finds the server unchanged.
            SharedVars.mk_LocalSideDataUpdated = "2024-05-01T09:30:00.0000000"
            SharedVars.kn_NextGenDoc = SharedCode.get_KN_NextGenDoc(SpecA)
            Dim before = SharedVars.kn_NextGenDoc
            Dim form As New frm_mewMainUI()
            ' The poll is a private handler, so it is called through reflection with a fresh
            ' DoWorkEventArgs, on a worker thread as its BackgroundWorker runs it.
            Dim poll = Sub() OnWorker(Sub() GetType(frm_mewMainUI).GetMethod("BackgroundWorker2_DoWork", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(form, {Nothing, New ComponentModel.DoWorkEventArgs(Nothing)}))
            poll()
            ' Nothing changed on the server, so the keynote list is still the same object.
            Assert.Same(before, SharedVars.kn_NextGenDoc)

            ' Someone else changes the specification on the server.
            Dim file = IO.Path.Combine(svc.DataFolder, SpecA & ".xml")
            Dim spec = XDocument.Load(file)
            spec.Root.Element("WorkSections").Element("WorkSection").Element("WorkSectionTitle").Value = "Roofing"
            spec.Root.Element("DateUpdated").Value = "2024-06-02T10:00:00.0000000"
            spec.Save(file)
            ' A full copy that cannot be saved is not taken as the new version.
            Dim full = IO.Path.Combine(IO.Path.GetTempPath(), "masterKey", SharedVars.RevitInstanceGUID.Replace(" ", "*"), "full_" & SpecA & ".xml")
            IO.File.Delete(full)
            IO.Directory.CreateDirectory(full)
            poll()
            IO.Directory.Delete(full)
            ' The failed save leaves the server timestamp equal to the local one, so the next poll
            ' tries again.
            Assert.Equal(SharedVars.mk_LocalSideDataUpdated, SharedVars.mk_ServerSideDataUpdated)
            poll()
            ' With the path free, the poll takes the new timestamp and swaps in a new list whose
            ' first entry is the renamed work section.
            Assert.Equal("2024-06-02T10:00:00.0000000", SharedVars.mk_ServerSideDataUpdated)
            Assert.NotSame(before, SharedVars.kn_NextGenDoc)
            Assert.Equal(SharedCode.txtFormater("Roofing"), SharedVars.kn_NextGenDoc(0).KeynoteText)
        End Using
    End Sub

    ''' <summary>
    ''' The main window's ViewActivated back to a document just linked: linking downloads the
    ''' specification (downloadNextGenProjectKN) and no poll has run yet.
    ''' </summary>
    <Fact>
    Public Sub SwitchingBackToAJustLinkedDocumentShowsItsKeynotes()
        Dim session As New RevitSession()
        SignIn("anna@example.com", "secret")
        Using svc = SpecServiceHost.Start()
            ' Linking and downloading happen while the service runs; it is stopped before the
            ' switch, so the tree is built from the data already downloaded.
            shared_API_mods.setSpecGUIDtoProject(SpecA, "Harbour Tower - Architectural")
            Assert.True(SharedCode.downloadNextGenProjectKN(SpecA))
        End Using
        ' Another document is made active first, so activating Doc again raises ViewActivated.
        session.UIApp.ActivateView(session.App.OpenDocument("C:\Projects\School.rvt"))
        Using form As New frm_mewMainUI()
            AddHandler session.UICApp.ViewActivated, AddressOf form.Application_ViewActivated
            MainWindowTests.WithoutWorkerEnd(Sub() session.UIApp.ActivateView(session.Doc))
            ' The refresh timer is stopped so it cannot fire during the assertions.
            form.Timer_RefreshCheck.Stop()
            Assert.Same(form.SuperTabItem2, form.SuperTabControl1.SelectedTab)
            ' The tree's number cells list the sections, the duplicate 4211 in silver font markup,
            ' and the project root last.
            Assert.Equal({"4211", "4321", "<font color='silver'>4211</font>", "Project Keynotes"}, form.AdvTree_KNTree.Nodes.Select(Function(n) n.Cells(1).Text))
        End Using
    End Sub

    ''' <summary>
    ''' The main window's upload (BackgroundWorker1, BGWType 3): createCBICustomXMLData writes the
    ''' edited keynote, uploadloadCBIKNInfo sends it; the answer is read at the paths the window
    ''' reads it.
    ''' </summary>
    <Fact>
    Public Sub UploadsKeynoteChanges()
        Dim session As New RevitSession()
        SignIn("anna@example.com", "secret")
        Using svc = SpecServiceHost.Start()
            Assert.True(SharedCode.downloadNextGenProjectKN(SpecA))
            Dim kns = SharedCode.get_KN_NextGenDoc(SpecA)
            Dim form As New frm_mewMainUI()
            Dim t = GetType(frm_mewMainUI)
            Dim flags = BindingFlags.NonPublic Or BindingFlags.Instance
            ' Builds a node as the main window's tree holds it: name and tag from the keynote,
            ' cell 1 the number, cell 2 " - " and the text, attached to the parent when one is
            ' given.
            Dim NewNode = Function(parent As Node, kn As cl_kn_NextGenDoc)
                              Dim n As New Node With {.Name = kn.KeynoteNo, .Tag = kn}
                              n.Cells.Add(New Cell With {.Text = kn.KeynoteNo})
                              n.Cells.Add(New Cell With {.Text = " - " & kn.KeynoteText})
                              If parent IsNot Nothing Then parent.Nodes.Add(n)
                              Return n
                          End Function
            ' Sets the private editedCellGUID (empty for a new keynote, its GUID for an edit),
            ' writes and sends the upload on a worker thread, then loads the reply and checks its
            ' DateUpdated is not the old value.
            Dim Upload = Function(n As Node, cellGUID As String)
                             t.GetField("editedCellGUID", flags).SetValue(form, cellGUID)
                             OnWorker(Sub()
                                          Assert.True(t.GetMethod("createCBICustomXMLData", flags).Invoke(form, {n.Cells(2), SpecA, Nothing}))
                                          Assert.True(SharedCode.uploadloadCBIKNInfo())
                                      End Sub)
                             Dim reply As New XmlDocument
                             reply.Load(RevitSession.TempFolder & "\CBIKeyNoteReturn.xml")
                             Assert.NotEqual("2024-05-01T09:30:00.0000000", reply.SelectSingleNode("/SynchKeynotesUpResponse/SynchKeynotesUp/Specification/DateUpdated").InnerText)
                             Return reply
                         End Function
            ' Finds a keynote by GUID under the clause of 4211.1 and joins its number, text,
            ' deleted flag and updater GUID.
            Dim ClauseKeynote = Function(reply As XmlDocument, knGUID As String)
                                    Dim kn = reply.SelectSingleNode("/SynchKeynotesUpResponse/SynchKeynotesUp/Specification/WorkSections/WorkSection/Clauses/Clause[ClauseGUID='c0a1b2c3-4211-4001-8000-000000000001']/Keynotes/Keynote[KeynoteGUID='" & knGUID & "']")
                                    Return String.Join("|", kn.SelectSingleNode("KeynoteID_Masterspec").InnerText, kn.SelectSingleNode("KeynoteText").InnerText, kn.SelectSingleNode("IsDeleted").InnerText, kn.SelectSingleNode("PeopleGUID_UpdatedBy").InnerText)
                                End Function
            ' The IsActive element of the upload file the window wrote.
            Dim SentIsActive = Function()
                                   Dim sent As New XmlDocument
                                   sent.Load(RevitSession.TempFolder & "\CBIkeyNoteUpload.xml")
                                   Return sent.SelectSingleNode("//Keynote/IsActive").InnerText
                               End Function
            Dim user = SharedVars.mk_UserGUID
            Dim wsNode = NewNode(Nothing, kns(0))
            Dim clauseNode = NewNode(wsNode, kns(1))
            Dim knNode = NewNode(clauseNode, kns(2))
            Dim guid2 = kns(2).KeynoteGUID

            ' A new clause keynote: the service numbers it.
            Dim added = NewNode(clauseNode, New cl_kn_NextGenDoc With {.KeynoteText = "Box gutter"})
            Dim answer = Upload(added, "")
            ' Looked up by text, as its GUID is assigned by the service.
            Dim addedKN = answer.SelectSingleNode("//Clause[ClauseGUID='c0a1b2c3-4211-4001-8000-000000000001']/Keynotes/Keynote[KeynoteText='Box gutter']")
            Assert.Equal("4211.1.3|Box gutter|false|" & user, ClauseKeynote(answer, addedKN.SelectSingleNode("KeynoteGUID").InnerText))

            ' Edits go through the same upload with the keynote's GUID; a text change, a delete
            ' and a restore each come back with the signed-in user's GUID.
            kns(2).KeynoteText = "Corrugated steel roofing 0.48 BMT"
            Assert.Equal("4211.1.1|Corrugated steel roofing 0.48 BMT|false|" & user, ClauseKeynote(Upload(knNode, guid2), guid2))
            kns(2).KeynoteDeleted = True
            Assert.Equal("4211.1.1|Corrugated steel roofing 0.48 BMT|true|" & user, ClauseKeynote(Upload(knNode, guid2), guid2))
            ' A deleted keynote is sent with IsActive false, a restored one with true.
            Assert.Equal("false", SentIsActive())
            kns(2).KeynoteDeleted = False
            Assert.Equal("4211.1.1|Corrugated steel roofing 0.48 BMT|false|" & user, ClauseKeynote(Upload(knNode, guid2), guid2))
            Assert.Equal("true", SentIsActive())

            ' A project keynote, under the "Project Keynotes" root.
            Dim rootNode = NewNode(Nothing, kns(10))
            ' A project keynote brings its own number, type and GUID and comes back under
            ' Keynotes_Custom.
            Dim projectKN = NewNode(rootNode, New cl_kn_NextGenDoc With {.KeynoteNo = "P02", .KeynoteText = "Boundary fence", .KeynoteType = "UserCustom", .KeynoteGUID = System.Guid.NewGuid.ToString})
            answer = Upload(projectKN, "")
            Dim custom = answer.SelectSingleNode("/SynchKeynotesUpResponse/SynchKeynotesUp/Keynotes_Custom/Keynote_Custom[KeynoteID_Custom='P02']")
            Assert.Equal("Boundary fence|false|" & user, String.Join("|", New String() {"KeynoteText_Custom", "IsDeleted_Custom", "PeopleGUID_UpdatedBy_Custom"}.Select(Function(e) custom.SelectSingleNode(e).InnerText)))
            Assert.NotEqual("", custom.SelectSingleNode("DateLastUpdated_Custom").InnerText)

            ' The service keeps the changes.
            Assert.True(SharedCode.downloadNextGenProjectKN(SpecA))
            ' A fresh download shows the service kept both the numbered clause keynote and the
            ' project keynote, whose person resolves to the account's user name.
            kns = SharedCode.get_KN_NextGenDoc(SpecA)
            Assert.Contains(kns, Function(k) k.KeynoteNo = SharedCode.txtFormater("4211.1.3") And k.KeynoteParant = "4211.1")
            Assert.Contains(kns, Function(k) k.KeynoteNo = "P02" And k.KeynoteType = "UserCustom" And SharedCode.PersonModified(k.PersonModifiedGUID) = "anna@example.com")
        End Using
    End Sub

    <Fact>
    Public Sub SettingsDialogSavesTheAccount()
        Dim session As New RevitSession()
        SignIn("", "")
        Using f As New frm_settings()
            f.Show()
            ' Controls are found by name anywhere in the dialog's control tree.
            Dim Field = Function(name As String) f.Controls.Find(name, True)(0)
            Field("txt_UserName").Text = "tom@example.com"
            Field("txt_Password").Text = "pa55"
            DirectCast(Field("num_RefreshFocus"), NumericUpDown).Value = 45
            DirectCast(Field("btn_Save"), Button).PerformClick()
            ' Save stores the user name, password and refresh interval in the settings.
            Assert.Equal({"tom@example.com", "pa55", "45"}, {Settings.Default.sUserName, Settings.Default.sPassword, Settings.Default.iRefreshFocus4.ToString})
        End Using

        ' An empty user name or password is refused.
        For Each account In {({"  ", "pa55"}), ({"sam@example.com", ""})}
            ' A user name of spaces only, or an empty password, leaves the dialog open and the
            ' saved user name unchanged.
            Using f As New frm_settings()
                f.Show()
                f.Controls.Find("txt_UserName", True)(0).Text = account(0)
                f.Controls.Find("txt_Password", True)(0).Text = account(1)
                DirectCast(f.Controls.Find("btn_Save", True)(0), Button).PerformClick()
                Assert.True(f.Visible)
                Assert.Equal("tom@example.com", Settings.Default.sUserName)
            End Using
        Next
    End Sub

    <Fact>
    Public Sub EmptyAccountIsRefused()
        Dim session As New RevitSession()
        SignIn("anna@example.com", "")
        ' Cleared so the Nothing below comes from this call and not from a list kept earlier.
        SharedVars.NxtGenListofProjects = Nothing
        Using svc = SpecServiceHost.Start()
            ' With an empty password every call fails: no list, no downloads, keep False, and the
            ' licence check shows one sign-in refusal.
            Assert.Null(SharedCode.getProjectListFromNextGen(True))
            Assert.False(SharedCode.downloadNextGenProjectKN(SpecA))
            Dim keep As Boolean
            Assert.False(SharedCode.downloadNextGenProjectKNSmall(SpecA, keep))
            Assert.False(keep)
            Assert.Contains("Sign-in refused", Assert.Single(TaskDialogsShown(Sub() SharedCode.checkLic(1))))
        End Using
    End Sub

    <Fact>
    Public Sub UnknownSpecificationIsNotFound()
        Dim session As New RevitSession()
        SignIn("anna@example.com", "secret")
        ' A fresh GUID the service does not hold.
        Dim unknown = Guid.NewGuid.ToString
        Using svc = SpecServiceHost.Start()
            Assert.False(SharedCode.downloadNextGenProjectKN(unknown))
            Assert.Empty(SharedCode.get_KN_NextGenDoc(unknown))
            ' keep starts True to show the failed call sets it False.
            Dim keep As Boolean = True
            Assert.False(SharedCode.downloadNextGenProjectKNSmall(unknown, keep))
            Assert.False(keep)
        End Using
    End Sub

    <Fact>
    Public Sub ServiceDown()
        Dim session As New RevitSession()
        SignIn("anna@example.com", "secret")
        Dim svc = SpecServiceHost.Start()
        ' IsConnectionAvailable follows whether the service is up.
        Assert.True(SharedCode.IsConnectionAvailable())
        Dim specs = SharedCode.getProjectListFromNextGen(False)
        svc.Dispose()
        Assert.False(SharedCode.IsConnectionAvailable())
        ' Offline, the listing returns the list fetched before, the same object.
        Assert.Same(specs, SharedCode.getProjectListFromNextGen(False))
        Assert.False(SharedCode.downloadNextGenProjectKN(SpecA))
        Dim keep As Boolean
        ' When the service cannot be reached the small download sets keep True, unlike a refused
        ' sign-in or an unknown specification.
        Assert.False(SharedCode.downloadNextGenProjectKNSmall(SpecA, keep))
        Assert.True(keep)
    End Sub

    ''' <summary>
    ''' An activation file line as ExtApp.checkRego reads it: the password decrypted with the key
    ''' "MasterKey".
    ''' </summary>
    <Fact>
    Public Sub ActivationPasswordDecrypts()
        ' An activation line splits on "|" into three fields; the third is the encrypted password.
        Dim strArr() As String = Split("DefaultUser|anna@example.com|mU+V9fSJZ0JqNnB1NvSl0A==", "|")
        Assert.Equal("s3cret!", New EncryptStr("MasterKey").DecryptData(strArr(2)))
    End Sub
End Class
