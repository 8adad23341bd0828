Imports System.IO
Imports System.Reflection
Imports System.Windows.Media.Imaging
Imports Autodesk.Revit
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.UI.Events

Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.Events
Imports Autodesk.Revit.DB.ExternalService
Imports Autodesk.Revit.Attributes

Imports System.Timers



''' <summary>
''' Revit creates this application once per session and calls OnStartup and OnShutdown on it.
''' OnStartup does its work in a fixed order, and a finding of no service connection ends it before
''' any ribbon, pane, updater, resource server or event handler is set up. State that other code
''' reads is kept in SharedVars rather than in fields, including the session GUID, the pane id, the
''' resource server and the UIApplication.
''' </summary>
<Transaction(TransactionMode.Manual)> _
<Regeneration(RegenerationOption.Manual)> _
Public Class ExtApp
    Implements IExternalApplication

    ''' <summary>
    ''' Filled from Application.VersionName once Revit reports that it has finished initializing.
    ''' </summary>
    Private revitversionName As String

    ''' <summary>
    ''' Fills SharedVars.NxtGenListofProjects and mk_UserGUID at startup. The returned list is
    ''' discarded, and if the call fails the list keeps its earlier value.
    ''' </summary>
    Private Sub getMKProjectsXML()
        SharedCode.getProjectListFromNextGen(False)

    End Sub

    ''' <summary>
    ''' Creates the journal folder if needed and removes journals older than a week. It then points
    ''' SharedVars.journalFile at today's file and appends a start header to it, so
    ''' SharedVars.revitVer must already be set.
    ''' </summary>
    Private Sub setupJournal()
        If System.IO.Directory.Exists(System.Environment.GetFolderPath(System.Environment.SpecialFolder.ApplicationData) + "\MasterKey\Journals") = False Then
            System.IO.Directory.CreateDirectory(System.Environment.GetFolderPath(System.Environment.SpecialFolder.ApplicationData) + "\MasterKey\Journals")
        End If

        ' Midnight seven days ago. For example, on 10 March any journal last written before 3
        ' March 00:00 counts as old.
        Dim deleteBefore As Date = Date.Today.AddDays(-7)

        Dim oldJournalDirectory = New System.IO.DirectoryInfo(System.Environment.GetFolderPath(System.Environment.SpecialFolder.ApplicationData) + "\MasterKey\Journals")

        Dim itemsToDelete As New List(Of String)
        For Each f As System.IO.FileInfo In oldJournalDirectory.GetFiles
            Dim fname As String
            fname = System.IO.Path.GetFileName(f.FullName)
            ' The name is stripped down to the day number. "Journal_38.txt" becomes "38", which
            ' parses, while "notes.txt" becomes "notes", which does not, so that file is kept.
            fname = fname.Replace(".txt", "")
            fname = fname.Replace("Journal_", "")
            Dim dayNumber As Integer
            ' Only journals are deleted; another file in the folder must not stop the add-in starting.
            If Integer.TryParse(fname, dayNumber) AndAlso f.LastWriteTime < deleteBefore Then
                itemsToDelete.Add(f.FullName)
            End If
        Next
        ' One Try covers the whole loop. The first file that cannot be deleted, for example one
        ' that is open, ends the clean-up for the files after it, and startup carries on.
        Try
            For Each item In itemsToDelete
                System.IO.File.Delete(item)
            Next
        Catch ex As Exception

        End Try

        ' The name holds the day of the year, so 1 February gives Journal_32.txt. The writer below
        ' opens it in append mode, so sessions on the same day share one file.
        SharedVars.journalFile = System.Environment.GetFolderPath(System.Environment.SpecialFolder.ApplicationData) + "\MasterKey\Journals\Journal_" + Date.Today.DayOfYear.ToString + ".txt"
        Dim sw As System.IO.StreamWriter = New System.IO.StreamWriter(System.Environment.GetFolderPath(System.Environment.SpecialFolder.ApplicationData) + "\MasterKey\Journals\Journal_" + Date.Today.DayOfYear.ToString + ".txt", True)
        sw.WriteLine("Starting Revit " + SharedVars.revitVer)
        sw.WriteLine("=================================")
        sw.WriteLine("Masterkey version Number => " + System.Reflection.Assembly.GetExecutingAssembly.GetName.Version.ToString)
        sw.WriteLine("")
        sw.WriteLine("")
        sw.Close()
    End Sub


    ''' <summary>
    ''' Revit passes the Application as sender. The UIApplication built from it goes in
    ''' SharedVars.formapp, and DocumentOpened later uses it to find the dockable pane. A schema
    ''' error is shown in two message boxes and goes no further.
    ''' </summary>
    Private Sub ControlledApplication_ApplicationInitialized(sender As Object, e As Autodesk.Revit.DB.Events.ApplicationInitializedEventArgs)
        Dim m_app As Autodesk.Revit.ApplicationServices.Application = TryCast(sender, Autodesk.Revit.ApplicationServices.Application)
        SharedVars.formapp = New Autodesk.Revit.UI.UIApplication(m_app)
        AddHandler SharedVars.formapp.DockableFrameFocusChanged, AddressOf Me.DockableFrameFocusChanged
        AddHandler SharedVars.formapp.DockableFrameVisibilityChanged, AddressOf Me.DockableFrameVisibilityChanged
        Try
            Me.revitversionName = m_app.VersionName
            SharedCode.createPDataSchema()
            SharedCode.createDataSchema()
        Catch ex As Exception
            MsgBox(ex.Message.ToString)
            MsgBox(ex.StackTrace.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' OnStartup declares a local variable with the same name, which hides this field inside that
    ''' method.
    ''' </summary>
    Dim frm As New frm_Main


    ''' <summary>
    ''' Runs only when no user name has been saved. An activation.txt in the common application data
    ''' folder can supply the account, and without one the settings dialog opens modally during
    ''' startup. With a saved name, only the licence is checked.
    ''' </summary>
    Private Sub checkRego()
        If My.Settings.sUserName = "" Then
            If System.IO.File.Exists(System.Environment.GetFolderPath(System.Environment.SpecialFolder.CommonApplicationData) + "\Masterkey\activation.txt") Then
                'This will trigger verificaiton
                Dim sr As System.IO.StreamReader = New System.IO.StreamReader(System.Environment.GetFolderPath(System.Environment.SpecialFolder.CommonApplicationData) + "\Masterkey\activation.txt")
                Dim defaultStr = ""
                Dim userStr = ""
                While sr.Peek <> -1
                    Dim lineStr = sr.ReadLine
                    ' VB's Split returns one empty element for an empty line, so a blank line
                    ' fails both tests instead of throwing.
                    Dim strArr() As String = Split(lineStr, "|")

                    If strArr(0) = "DefaultUser" Then
                        defaultStr = lineStr
                    ElseIf strArr(0).ToLower = Environment.UserName.ToLower Then
                        userStr = lineStr
                    End If

                End While
                sr.Close()
                If userStr <> "" Then
                    SetenvironmentUser(userStr)
                    SharedCode.checkLic(1)
                ElseIf defaultStr <> "" Then
                    SetenvironmentUser(defaultStr)
                    SharedCode.checkLic(1)
                Else
                    'Rego details are empty
                    Dim settingsF As New frm_settings
                    settingsF.ShowDialog()
                End If
            Else
                Dim settingsF As New frm_settings
                settingsF.ShowDialog()
            End If
        Else
            SharedCode.checkLic(1)
        End If
    End Sub

    ''' <summary>
    ''' Expects at least three '|' fields: a label, the user name and the encrypted password. Saving
    ''' the settings means later startups skip the activation file.
    ''' </summary>
    Private Sub SetenvironmentUser(User As String)
        Dim strArr() As String = Split(User, "|")

        My.Settings.sUserName = strArr(1)
        Dim crytp As EncryptStr = New EncryptStr("MasterKey")
        My.Settings.sPassword = crytp.DecryptData(strArr(2))
        My.Settings.Save()
    End Sub


    Public Function OnStartup(uiApp As UIControlledApplication) As Autodesk.Revit.UI.Result _
        Implements IExternalApplication.OnStartup

        ' A new GUID for each session names the session's temp folder. OnShutdown and SharedCode
        ' build the same path from it. Their Replace(" ", "*") changes nothing, because a GUID
        ' string contains no spaces.
        SharedVars.RevitInstanceGUID = Guid.NewGuid.ToString
        ' setupJournal writes this value into its header, and setupRibbon uses it to build class
        ' and resource names, so it has to be set first.
        SharedVars.revitVer = uiApp.ControlledApplication.VersionNumber

        setupJournal()

        SharedCode.Logger("Start IsCOnnection Avaiable")
        ' The check waits up to three seconds for a TCP connection. If it fails, Succeeded is
        ' returned with nothing else registered, so no ribbon or handlers appear.
        If SharedCode.IsConnectionAvailable = False Then
            Return Result.Succeeded
        Else
            SharedCode.Logger("IsCOnnection Avaiable = True")
        End If

        ' Revit raises this event only after every add-in has started, which is why the
        ' UIApplication-dependent setup waits for it.
        AddHandler uiApp.ControlledApplication.ApplicationInitialized, AddressOf Me.ControlledApplication_ApplicationInitialized

        ' Downloaded specifications and upload files live in this folder, so it must exist before
        ' SharedCode reads or writes there.
        Dim userTemp As String = My.Computer.FileSystem.SpecialDirectories.Temp & "\masterKey\" & SharedVars.RevitInstanceGUID
        Dim userdirInfo As DirectoryInfo
        If Not Directory.Exists(userTemp) Then
            userdirInfo = Directory.CreateDirectory(userTemp)
        End If


        SharedCode.createVerInfo(uiApp.ControlledApplication)

        Try
            ' Clears the previous session's debug log. If the mKEY folder does not exist yet, the
            ' exception is ignored and the folder is created below.
            System.IO.File.Delete(System.Environment.GetFolderPath(System.Environment.SpecialFolder.ApplicationData) + "\mKEY\MKNdebug.txt")
        Catch ex As Exception

        End Try


        If System.IO.Directory.Exists(System.Environment.GetFolderPath(System.Environment.SpecialFolder.ApplicationData) + "\mKEY") = False Then
            System.IO.Directory.CreateDirectory(System.Environment.GetFolderPath(System.Environment.SpecialFolder.ApplicationData) + "\mKEY")
        End If


        ' May show a modal settings dialog, and when credentials are present it checks the licence
        ' with mode 1, which reports failures to the user.
        checkRego()


        ' Opened in append mode and closed at once; OnShutdown reopens the file to add its closing
        ' lines.
        SharedVars.debugSW = New System.IO.StreamWriter(System.Environment.GetFolderPath(System.Environment.SpecialFolder.ApplicationData) + "\mKEY\MKNdebug.txt", True)
        SharedVars.debugSW.WriteLine(My.Computer.Clock.LocalTime.TimeOfDay.ToString)
        SharedVars.debugSW.WriteLine("==============================================")
        SharedVars.debugSW.WriteLine()
        SharedVars.debugSW.WriteLine(Assembly.GetExecutingAssembly.GetName.Version.ToString + " - MK2016")
        SharedVars.debugSW.WriteLine()
        SharedVars.debugSW.WriteLine(Assembly.GetExecutingAssembly.Location.ToString)
        SharedVars.debugSW.WriteLine("==============================================")
        SharedVars.debugSW.WriteLine()
        SharedVars.debugSW.Close()

        Try
            SharedCode.Logger("Start GetXML Projects")
            getMKProjectsXML()
            SharedCode.Logger("Finished GetXML Projects")
        Catch ex As Exception

        End Try


        SharedCode.Logger("Setting Up Ribbon")
        ' The ribbon needs SharedVars.revitVer. It also checks the licence a second time when
        ' credentials are saved.
        setupRibbon(uiApp)
        SharedCode.Logger("Finished Setting Up Ribbon")

        SharedVars.sharedUIApp = uiApp

        SharedCode.Logger("Setting up Updaters")

        setupUpdater.setUpUpdater()

        Dim upd As New KNParmUpdater
        SharedVars.updaterId = upd.GetUpdaterId
        ' The updater, its optional flag and its triggers are set only on the first registration
        ' within the Revit process.
        If UpdaterRegistry.IsUpdaterRegistered(SharedVars.updaterId) = False Then
            UpdaterRegistry.RegisterUpdater(upd, True)
            UpdaterRegistry.SetIsUpdaterOptional(SharedVars.updaterId, True)
            SharedCode.setUpdaterTriggers()
        End If

        Dim frm As New frm_NewUIWPF

        ' ExtCmd_Show, DocumentOpened and DocumentCreated look the pane up again by this same id.
        SharedVars.docPaneID = New DockablePaneId(New Guid(SharedVars.SharedGUID))
        uiApp.RegisterDockablePane(SharedVars.docPaneID, "MasterKey", frm)

        ' Without the external resource service, startup reports Failed even though the ribbon and
        ' updater are already in place.
        Dim service As ExternalService = ExternalServiceRegistry.GetService(ExternalServices.BuiltInExternalServices.ExternalResourceService)
        If service Is Nothing Then
            Return Autodesk.Revit.UI.Result.Failed
        End If

        ' Kept in SharedVars so that DocumentOpening can remove this server by its id and
        ' DocumentOpened can add the same instance back.
        SharedVars.mkServer = New ExtKNServer
        service.AddServer(SharedVars.mkServer)

        SharedCode.Logger("Finshed setting up Updaters")

        SharedCode.Logger("Setting up Handlers")
        AddHandler uiApp.ControlledApplication.DocumentOpening, AddressOf Me.Application_DocumentOpening
        AddHandler uiApp.ControlledApplication.DocumentOpened, AddressOf Me.Application_DocumentOpened
        AddHandler uiApp.ControlledApplication.DocumentCreated, AddressOf Me.Application_DocumentCreated
        AddHandler uiApp.ControlledApplication.DocumentSaved, AddressOf Me.Application_DocumentSaved
        AddHandler uiApp.ViewActivated, AddressOf Me.ViewActivated
        AddHandler uiApp.DialogBoxShowing, AddressOf AppDialogShowing
        SharedCode.Logger("Finshed Setting up Handlers")

        ' Ticks every 100 ms once ViewActivated starts it. No Elapsed handler is attached here.
        SharedVars.SharedTimer = New System.Timers.Timer
        SharedVars.SharedTimer.Interval = 100

        SharedCode.Logger("Finshed loading Masterkey")

        Return Result.Succeeded
    End Function

    ''' <summary>
    ''' Answers two Revit dialogs without the user by matching the start of their id. Each has its
    ''' own Try, so a failure on the first does not stop the second. OverrideResult returns whether
    ''' Revit accepted the answer, and that result is logged.
    ''' </summary>
    Private Sub AppDialogShowing(sender As Object, args As Autodesk.Revit.UI.Events.DialogBoxShowingEventArgs)
        Try
            If args.IsValidObject Then
                SharedCode.Logger("=========================================================")
                SharedCode.Logger("Dialog Showing -> " + args.DialogId.ToString)

                'Close Link load windows automatically
                Try

                    If args.DialogId.ToString.StartsWith("TaskDialog_External_Resource_Missing_Addins") Then
                        Dim result As Boolean
                        result = args.OverrideResult(TaskDialogResult.Ok)
                        SharedCode.Logger("Dialog was closed => " + result.ToString)
                    End If
                Catch ex As Exception
                    SharedCode.Logger("Dialog closing failed")
                    SharedCode.Logger(ex.Message.ToString)
                End Try

                Try
                    If args.DialogId.ToString.StartsWith("TaskDialog_Update_Resource") Then
                        Dim result As Boolean
                        ' CommandLink1 chooses the dialog's first command link.
                        result = args.OverrideResult(TaskDialogResult.CommandLink1)
                        SharedCode.Logger("Dialog TaskDialog_Update_Resource was closed => " + result.ToString)
                    End If
                Catch ex As Exception
                    SharedCode.Logger("Dialog closing failed")
                    SharedCode.Logger(ex.Message.ToString)
                End Try
            End If

        Catch ex As Exception
            SharedCode.Logger(ex.Message.ToString + vbCrLf + ex.StackTrace.ToString)
        End Try

        SharedCode.Logger("Dialog Showing Event Finished")
        SharedCode.Logger("=========================================================")
    End Sub

    Public Function Application_DocumentSyncedWithCentral(sender As Object, args As DocumentSynchronizedWithCentralEventArgs)
        SharedVars.syncedWithCentral = True
    End Function


    Public Function Application_DocumentPrinting(sender As Object, args As Autodesk.Revit.DB.Events.DocumentPrintingEventArgs)
        SharedCode.Logger("Doc Printing")
    End Function

    Public Function Application_DocumentPrinted(sender As Object, args As Autodesk.Revit.DB.Events.DocumentPrintedEventArgs)
        SharedCode.Logger("Doc Printed")
    End Function

    Public Sub DockableFrameFocusChanged(sender As Object, args As DockableFrameFocusChangedEventArgs)
    End Sub

    Public Function DockableFrameVisibilityChanged(sender As Object, args As DockableFrameVisibilityChangedEventArgs)
    End Function

    ''' <summary>
    ''' Stores the new view's document for other code. The refresh flag and the timer are set only
    ''' when the first view opens or the document path changes, so two views of one project do not
    ''' trigger a reload. Two unsaved documents both have an empty PathName, so switching between
    ''' them does not trigger one either. Errors are ignored.
    ''' </summary>
    Public Function ViewActivated(sender As Object, args As ViewActivatedEventArgs)

        Try
            SharedVars.formdoc = args.CurrentActiveView.Document

            If args.PreviousActiveView Is Nothing OrElse args.CurrentActiveView.Document.PathName <> args.PreviousActiveView.Document.PathName Then
                SharedVars.SharedTimer.Start()
                SharedVars.sharedRefresh = True
            End If
        Catch ex As Exception
        End Try

    End Function

    ''' <summary>
    ''' Order matters: the helper process is stopped, the session's temp folder is deleted with its
    ''' contents, and then the debug log is closed off. Any exception skips the remaining steps and
    ''' returns Failed.
    ''' </summary>
    Public Function OnShutdown(uiApp As UIControlledApplication) As Autodesk.Revit.UI.Result _
        Implements IExternalApplication.OnShutdown

        Try
            SharedCode.killSuppressProcess()
            Dim userTemp As String = My.Computer.FileSystem.SpecialDirectories.Temp & "\masterKey\" & SharedVars.RevitInstanceGUID.Replace(" ", "*")
            Directory.Delete(userTemp, True)

            SharedVars.debugSW = New System.IO.StreamWriter(System.Environment.GetFolderPath(System.Environment.SpecialFolder.ApplicationData) + "\mKEY\MKNdebug.txt", True)
            SharedVars.debugSW.WriteLine(My.Computer.Clock.LocalTime.TimeOfDay.ToString)
            SharedVars.debugSW.WriteLine("==============================================")
            SharedVars.debugSW.WriteLine()
            SharedVars.debugSW.WriteLine("Revit Session Closed")
            SharedVars.debugSW.WriteLine("==============================================")
            SharedVars.debugSW.Close()

            Return Result.Succeeded
        Catch
            Return Result.Failed
        End Try

    End Function

    ''' <summary>
    ''' The resource server is removed while a document opens, and DocumentOpened adds it back.
    ''' These handlers are Functions without a return type; AddHandler drops their return values, so
    ''' the values returned never reach Revit.
    ''' </summary>
    Public Function Application_DocumentOpening(sender As Object, args As DocumentOpeningEventArgs)
        SharedVars.DocOpening = True
        Try
            Dim service As ExternalService = ExternalServiceRegistry.GetService(ExternalServices.BuiltInExternalServices.ExternalResourceService)
            If (service Is Nothing) Then
                Return Autodesk.Revit.DB.ExternalDBApplicationResult.Failed
            End If
            service.RemoveServer(SharedVars.mkServer.GetServerId())
        Catch

        End Try

        Dim ignoredDialougHeader As New List(Of String)
        ignoredDialougHeader.Add("Missing")
        ignoredDialougHeader.Add("frmClose")
        SharedVars.isDocOpening = True
    End Function

    ''' <summary>
    ''' Re-adds the server, then hides the pane when the user name or password is missing.
    ''' SharedVars.formapp must already be set by ApplicationInitialized.
    ''' </summary>
    Public Function Application_DocumentOpened(sender As Object, args As DocumentOpenedEventArgs)
        Try
            ' A failed or cancelled open brings no document; the server removed at opening is
            ' still added back below.
            SharedCode.Logger("Doc Opened => " + If(args.Document Is Nothing, "", args.Document.PathName))

            Dim m_app As Autodesk.Revit.ApplicationServices.Application = TryCast(sender, Autodesk.Revit.ApplicationServices.Application)
            Try
                Dim service As ExternalService = ExternalServiceRegistry.GetService(ExternalServices.BuiltInExternalServices.ExternalResourceService)
                If (service Is Nothing) Then
                    Return Autodesk.Revit.DB.ExternalDBApplicationResult.Failed
                End If
                service.AddServer(SharedVars.mkServer)
            Catch ex As Exception
                SharedCode.Logger(ex.Message.ToString + vbCrLf + ex.StackTrace.ToString)
            End Try


            If My.Settings.sUserName = "" Or My.Settings.sPassword = "" Then
                Dim p As DockablePane = SharedVars.formapp.GetDockablePane(SharedVars.docPaneID)
                p.Hide()
            End If

            Return Result.Succeeded
        Catch ex As Exception
            SharedCode.Logger(ex.Message.ToString + vbCrLf + ex.StackTrace.ToString)
            Return Result.Succeeded
        End Try
    End Function

    Public Function Application_DocumentSaved(sender As Object, args As DocumentSavedEventArgs)
        SharedVars.docNeedsSaved = False
    End Function

    ''' <summary>
    ''' Rebuilds SharedVars.formapp from the sender, then hides the pane when credentials are
    ''' missing, just as DocumentOpened does.
    ''' </summary>
    Public Function Application_DocumentCreated(sender As Object, args As DocumentCreatedEventArgs)

        Try


            Dim m_app As Autodesk.Revit.ApplicationServices.Application = TryCast(sender, Autodesk.Revit.ApplicationServices.Application)

            SharedVars.formapp = New Autodesk.Revit.UI.UIApplication(m_app)

            If My.Settings.sUserName = "" Or My.Settings.sPassword = "" Then
                Dim p As DockablePane = SharedVars.formapp.GetDockablePane(SharedVars.docPaneID)
                p.Hide()
            End If

            Return Result.Succeeded
        Catch ex As Exception
            Return Result.Failed
        End Try
    End Function

    Private Sub setupRibbon(uiApp As UIControlledApplication)
        Dim thisAssmPath As String = System.Reflection.Assembly.GetExecutingAssembly().Location

        SharedVars.revitVer = uiApp.ControlledApplication.VersionNumber

        ' With no credentials, Registered is set to True, so the first click on the pane button
        ' goes through ExtCmd_Show's settings branch.
        If My.Settings.sUserName = "" Or My.Settings.sPassword = "" Then
            SharedVars.Registered = True
        Else
            SharedCode.checkLic(1)
        End If


        Dim RibbonPanel As RibbonPanel = uiApp.CreateRibbonPanel("MasterKey")

        ' Class and resource names carry the version's root namespace. For example, revitVer
        ' "2022" gives "MasterKeyver2_2022.ExtCmd_Show" and
        ' "MasterKeyver2_2022.MasterKey-IconL.png".
        Dim prjBtnData1 As New PushButtonData("MasterKey", "MasterKey", thisAssmPath, "MasterKeyver2_" + SharedVars.revitVer + ".ExtCmd_Show")
        Dim prjBtn1 As PushButton = RibbonPanel.AddItem(prjBtnData1)
        prjBtn1.LargeImage = BmpImageSource("MasterKeyver2_" + SharedVars.revitVer + ".MasterKey-IconL.png")
        prjBtn1.Image = BmpImageSource("MasterKeyver2_" + SharedVars.revitVer + ".MasterKey-IconS.png")
        prjBtn1.ToolTip = "Show/Hide MasterKey"

        Dim settingsBtnData As New PushButtonData("Settings", "Settings", thisAssmPath, "MasterKeyver2_" + SharedVars.revitVer + ".settings")
        Dim btnSettings As PushButton = RibbonPanel.AddItem(settingsBtnData)
        btnSettings.LargeImage = BmpImageSource("MasterKeyver2_" + SharedVars.revitVer + ".settings.png")
        btnSettings.ToolTip = "Settings Dialoge"


    End Sub


    ''' <summary>
    ''' Decodes an embedded PNG and returns its first frame. A name that is not in the assembly
    ''' gives no stream, and the decoder then throws.
    ''' </summary>
    Private Function BmpImageSource(ByVal embeddedPath As String) As System.Windows.Media.ImageSource
        Dim stream As Stream = Me.GetType().Assembly.GetManifestResourceStream(embeddedPath)
        Dim decoder As New PngBitmapDecoder(stream, BitmapCreateOptions.PreservePixelFormat, BitmapCacheOption.Default)
        Return decoder.Frames(0)
    End Function
End Class


''' <summary>
''' The ribbon command toggles the dockable pane. When the account is unregistered, it tells the
''' user and hides the pane. JournalingMode.NoCommandData keeps command data out of Revit's journal.
''' </summary>
<Transaction(TransactionMode.Manual), Regeneration(RegenerationOption.Manual), Journaling(JournalingMode.NoCommandData)> _
Public Class ExtCmd_Show
    Implements IExternalCommand

    ''' <summary>
    ''' Win32 IsWindowVisible on the pane's stored window handle; an invalid or zero handle reads as
    ''' not visible, so the pane is shown.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport("user32.dll", EntryPoint:="IsWindowVisible", CharSet:=System.Runtime.InteropServices.CharSet.Auto)> _
    Public Shared Function IsWindowVisible(ByVal hWnd As IntPtr) As Boolean
    End Function

    Public Function Execute(commandData As ExternalCommandData, ByRef message As String, elements As ElementSet) As Result Implements IExternalCommand.Execute

        Dim pane As DockablePane = commandData.Application.GetDockablePane(SharedVars.docPaneID)

        Try
            If SharedVars.Registered Then
                ' Missing credentials open the settings dialog and recheck the licence. The pane
                ' is hidden first, and the second Registered test decides whether it is toggled.
                If My.Settings.sUserName = "" Or My.Settings.sPassword = "" Then
                    Dim f As New frm_settings
                    f.ShowDialog()
                    SharedCode.checkLic(1)
                    pane.Hide()
                End If
                If SharedVars.Registered Then
                    If IsWindowVisible(SharedVars.windowHwnd) Then
                        pane.Hide()
                    Else
                        pane.Show()
                    End If
                End If
            Else
                ' showErrorDialog returns SharedVars.Registered, which was False when this branch
                ' was entered, so the pane is normally hidden.
                If SharedCode.showErrorDialog(1) = False Then
                    pane.Hide()
                Else
                    If IsWindowVisible(SharedVars.windowHwnd) Then
                        pane.Hide()
                    Else
                        pane.Show()
                    End If
                End If
            End If
            Return Autodesk.Revit.UI.Result.Succeeded
        Catch ex As Exception
            ' Any error is reported and returned as Cancelled, and the pane stays in whatever
            ' state it was left.
            shared_Error.errorReport(ex)
            Return Autodesk.Revit.UI.Result.Cancelled
        End Try

    End Function

End Class
