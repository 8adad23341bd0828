' Stand-in for Revit's API (Autodesk.Revit.UI: the UI application, documents, external events and
' posted commands), written for this project's tests. UI state is kept on the Application, so a
' UIApplication made later with New UIApplication(app) sees the same panes, events and views.
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI.Events
Imports RevitApp = Autodesk.Revit.ApplicationServices.Application

Namespace Autodesk.Revit.UI

    ''' <summary>The UI state of a session, shared by all its UIApplication and UIControlledApplication objects.</summary>
    Friend Class UISession
        Friend ReadOnly App As RevitApp
        Friend ReadOnly Handlers As New Dictionary(Of String, [Delegate])
        Friend ReadOnly Panels As New List(Of RibbonPanel)
        Friend ReadOnly Panes As New Dictionary(Of Guid, DockablePane)
        Friend ReadOnly UIDocuments As New Dictionary(Of Document, UIDocument)
        Friend ReadOnly QueuedCommands As New List(Of PostableCommand)
        Friend ReadOnly PostedCommands As New List(Of PostableCommand)
        Friend ActiveView As View

        Friend Sub New(app As RevitApp)
            Me.App = app
        End Sub

        Friend Sub Subscribe(name As String, handler As [Delegate])
            Dim d As [Delegate] = Nothing
            Handlers.TryGetValue(name, d)
            Handlers(name) = [Delegate].Combine(d, handler)
        End Sub

        Friend Sub Unsubscribe(name As String, handler As [Delegate])
            Dim d As [Delegate] = Nothing
            If Handlers.TryGetValue(name, d) Then Handlers(name) = [Delegate].Remove(d, handler)
        End Sub

        ''' <summary>Calls each handler of the event with a UIApplication as sender; a failing handler is reported and the others still run, as in Revit.</summary>
        Friend Sub Raise(Of T As EventArgs)(name As String, args As T)
            Dim d As [Delegate] = Nothing
            If Not Handlers.TryGetValue(name, d) OrElse d Is Nothing Then Return
            For Each h As EventHandler(Of T) In d.GetInvocationList()
                Try
                    h.Invoke(New UIApplication(App), args)
                Catch ex As Exception
                    Report(name, ex)
                End Try
            Next
        End Sub

        Friend Function GetUIDocument(doc As Document) As UIDocument
            If Not UIDocuments.ContainsKey(doc) Then UIDocuments(doc) = New UIDocument(New UIApplication(App), doc)
            Return UIDocuments(doc)
        End Function

        ''' <summary>Ends an API call: a transaction left open is rolled back, as Revit does.</summary>
        Friend Sub EndApiContext()
            For Each doc In App.Documents
                If doc.OpenTransaction IsNot Nothing Then doc.OpenTransaction.RollBack()
            Next
        End Sub

        Friend Shared Sub Report(what As String, ex As Exception)
            Console.Error.WriteLine("Revit stand-in: " & what & " failed: " & ex.ToString())
        End Sub
    End Class

    ''' <summary>The Revit UI as seen by commands, events and panes.</summary>
    Public Class UIApplication
        Private ReadOnly s As UISession

        ''' <summary>The UI of the session the application belongs to.</summary>
        Public Sub New(revitApp As RevitApp)
            Application = revitApp
            s = revitApp.Session
        End Sub

        ''' <summary>The application.</summary>
        Public ReadOnly Property Application As RevitApp

        ''' <summary>The document of the active view, or Nothing before any view is active.</summary>
        Public ReadOnly Property ActiveUIDocument As UIDocument
            Get
                Return If(s.ActiveView Is Nothing, Nothing, s.GetUIDocument(s.ActiveView.Document))
            End Get
        End Property

        ''' <summary>The registered pane; throws for an id never registered.</summary>
        Public Function GetDockablePane(id As DockablePaneId) As DockablePane
            Dim pane As DockablePane = Nothing
            If Not s.Panes.TryGetValue(id.Guid, pane) Then Throw New InvalidOperationException("The dockable pane is not registered.")
            Return pane
        End Function

        ''' <summary>Queues a command; it runs at the next idle step, after the API call returns.</summary>
        Public Sub PostCommand(commandId As RevitCommandId)
            s.QueuedCommands.Add(commandId.Command)
            s.PostedCommands.Add(commandId.Command)
        End Sub

        ''' <summary>Starts a drag; here the user drops at once on the active view, so the handler runs with the active document, unless DropsOnView is False.</summary>
        Public Shared Sub DoDragDrop(data As Object, handler As IDropHandler)
            Dim app = RevitApp.Current
            If app Is Nothing OrElse Not DropsOnView Then Return
            Dim uidoc = New UIApplication(app).ActiveUIDocument
            If uidoc Is Nothing Then Return
            Try
                handler.Execute(uidoc, data)
            Catch ex As Exception
                UISession.Report("Drop handler", ex)
            End Try
            app.Session.EndApiContext()
        End Sub

        ''' <summary>False: the user releases each drag outside every view (over a pane), and nothing is dropped (for tests).</summary>
        Public Shared Property DropsOnView As Boolean = True

        ''' <summary>Every command posted so far, in order (for tests).</summary>
        Public ReadOnly Property PostedCommands As IList(Of PostableCommand)
            Get
                Return s.PostedCommands
            End Get
        End Property

        ''' <summary>Revit becomes idle (host): runs the raised external events, then the posted commands, then raises Idling.</summary>
        Public Sub Idle()
            For Each ev In ExternalEvent.TakeRaised()
                Try
                    ev.Handler.Execute(Me)
                Catch ex As Exception
                    UISession.Report("External event " & ev.Handler.GetType().Name, ex)
                End Try
                s.EndApiContext()
            Next
            Dim commands = s.QueuedCommands.ToList()
            s.QueuedCommands.Clear()
            For Each c In commands
                RunCommand(c)
            Next
            s.Raise("Idling", New IdlingEventArgs())
        End Sub

        ''' <summary>The user activates the document's view (host): raises ViewActivated with the previous and current views.</summary>
        Public Sub ActivateView(document As Document)
            Dim previous = s.ActiveView
            s.ActiveView = document.DefaultView
            s.Raise("ViewActivated", New ViewActivatedEventArgs(document.DefaultView, previous))
        End Sub

        ''' <summary>Revit is about to show one of its dialogs (host): raises DialogBoxShowing; returns the result a handler chose, or -1 when the dialog would be shown to the user.</summary>
        Public Function ShowDialogBox(dialogId As String) As Integer
            Dim args As New DialogBoxShowingEventArgs(dialogId)
            s.Raise("DialogBoxShowing", args)
            args.IsValidObject = False
            Return args.Result
        End Function

        ''' <summary>A keynote command: the user picks an element (pending picks first, then the selection) and a keynote tag is placed on it in its own transaction; with nothing to pick the command is cancelled.</summary>
        Private Sub RunCommand(command As PostableCommand)
            Dim uidoc = ActiveUIDocument
            ' Keynoting Settings opens Revit's own dialog, which the user answers; none is shown here.
            If uidoc Is Nothing OrElse command = PostableCommand.KeynotingSettings Then Return
            Dim target = uidoc.Selection.TakePick(AddressOf CanBeKeynoted)
            If target Is Nothing Then Return
            Dim keySource = If(command = PostableCommand.ElementKeynote, "Element", If(command = PostableCommand.MaterialKeynote, "Material", "User"))
            Dim doc = uidoc.Document
            Try
                Using t As New Transaction(doc, "Keynote")
                    t.Start()
                    doc.AddElement(New IndependentTag(doc, target.Id, keySource))
                    t.Commit()
                End Using
            Catch ex As Exception
                UISession.Report("Command " & command.ToString(), ex)
            End Try
        End Sub

        Private Shared Function CanBeKeynoted(e As Element) As Boolean
            Return e.Category IsNot Nothing AndAlso Not {BuiltInCategory.OST_KeynoteTags, BuiltInCategory.OST_ProjectInformation, BuiltInCategory.OST_Views}.Contains(CType(e.Category.Id.IntegerValue, BuiltInCategory))
        End Function

        Public Custom Event Idling As EventHandler(Of IdlingEventArgs)
            AddHandler(value As EventHandler(Of IdlingEventArgs))
                s.Subscribe("Idling", value)
            End AddHandler
            RemoveHandler(value As EventHandler(Of IdlingEventArgs))
                s.Unsubscribe("Idling", value)
            End RemoveHandler
            RaiseEvent(sender As Object, e As IdlingEventArgs)
            End RaiseEvent
        End Event

        Public Custom Event ViewActivated As EventHandler(Of ViewActivatedEventArgs)
            AddHandler(value As EventHandler(Of ViewActivatedEventArgs))
                s.Subscribe("ViewActivated", value)
            End AddHandler
            RemoveHandler(value As EventHandler(Of ViewActivatedEventArgs))
                s.Unsubscribe("ViewActivated", value)
            End RemoveHandler
            RaiseEvent(sender As Object, e As ViewActivatedEventArgs)
            End RaiseEvent
        End Event

        Public Custom Event DockableFrameFocusChanged As EventHandler(Of DockableFrameFocusChangedEventArgs)
            AddHandler(value As EventHandler(Of DockableFrameFocusChangedEventArgs))
                s.Subscribe("DockableFrameFocusChanged", value)
            End AddHandler
            RemoveHandler(value As EventHandler(Of DockableFrameFocusChangedEventArgs))
                s.Unsubscribe("DockableFrameFocusChanged", value)
            End RemoveHandler
            RaiseEvent(sender As Object, e As DockableFrameFocusChangedEventArgs)
            End RaiseEvent
        End Event

        Public Custom Event DockableFrameVisibilityChanged As EventHandler(Of DockableFrameVisibilityChangedEventArgs)
            AddHandler(value As EventHandler(Of DockableFrameVisibilityChangedEventArgs))
                s.Subscribe("DockableFrameVisibilityChanged", value)
            End AddHandler
            RemoveHandler(value As EventHandler(Of DockableFrameVisibilityChangedEventArgs))
                s.Unsubscribe("DockableFrameVisibilityChanged", value)
            End RemoveHandler
            RaiseEvent(sender As Object, e As DockableFrameVisibilityChangedEventArgs)
            End RaiseEvent
        End Event
    End Class

    ''' <summary>The Revit UI as seen by an add-in's OnStartup.</summary>
    Public Class UIControlledApplication
        Private ReadOnly s As UISession
        Private ReadOnly app As RevitApp

        ''' <summary>The UI handed to add-ins at start-up (host).</summary>
        Public Sub New(revitApp As RevitApp)
            app = revitApp
            s = revitApp.Session
        End Sub

        ''' <summary>The application's version and document events.</summary>
        Public ReadOnly Property ControlledApplication As ApplicationServices.ControlledApplication
            Get
                Return app.Controlled
            End Get
        End Property

        ''' <summary>Adds a panel to the add-ins tab; throws when the name is taken.</summary>
        Public Function CreateRibbonPanel(panelName As String) As RibbonPanel
            If s.Panels.Exists(Function(p) p.Name = panelName) Then Throw New ArgumentException("A ribbon panel with this name exists already.")
            Dim panel As New RibbonPanel(panelName)
            s.Panels.Add(panel)
            Return panel
        End Function

        ''' <summary>The panels created by add-ins.</summary>
        Public Function GetRibbonPanels() As List(Of RibbonPanel)
            Return s.Panels.ToList()
        End Function

        ''' <summary>Registers a pane: the provider sets it up at once; throws when the id is taken.</summary>
        Public Sub RegisterDockablePane(id As DockablePaneId, title As String, provider As IDockablePaneProvider)
            If s.Panes.ContainsKey(id.Guid) Then Throw New ArgumentException("A dockable pane with this id is already registered.")
            Dim data As New DockablePaneProviderData()
            provider.SetupDockablePane(data)
            s.Panes(id.Guid) = New DockablePane(s, id, data)
        End Sub

        Public Custom Event Idling As EventHandler(Of IdlingEventArgs)
            AddHandler(value As EventHandler(Of IdlingEventArgs))
                s.Subscribe("Idling", value)
            End AddHandler
            RemoveHandler(value As EventHandler(Of IdlingEventArgs))
                s.Unsubscribe("Idling", value)
            End RemoveHandler
            RaiseEvent(sender As Object, e As IdlingEventArgs)
            End RaiseEvent
        End Event

        Public Custom Event ViewActivated As EventHandler(Of ViewActivatedEventArgs)
            AddHandler(value As EventHandler(Of ViewActivatedEventArgs))
                s.Subscribe("ViewActivated", value)
            End AddHandler
            RemoveHandler(value As EventHandler(Of ViewActivatedEventArgs))
                s.Unsubscribe("ViewActivated", value)
            End RemoveHandler
            RaiseEvent(sender As Object, e As ViewActivatedEventArgs)
            End RaiseEvent
        End Event

        Public Custom Event DialogBoxShowing As EventHandler(Of DialogBoxShowingEventArgs)
            AddHandler(value As EventHandler(Of DialogBoxShowingEventArgs))
                s.Subscribe("DialogBoxShowing", value)
            End AddHandler
            RemoveHandler(value As EventHandler(Of DialogBoxShowingEventArgs))
                s.Unsubscribe("DialogBoxShowing", value)
            End RemoveHandler
            RaiseEvent(sender As Object, e As DialogBoxShowingEventArgs)
            End RaiseEvent
        End Event

        Public Custom Event DockableFrameFocusChanged As EventHandler(Of DockableFrameFocusChangedEventArgs)
            AddHandler(value As EventHandler(Of DockableFrameFocusChangedEventArgs))
                s.Subscribe("DockableFrameFocusChanged", value)
            End AddHandler
            RemoveHandler(value As EventHandler(Of DockableFrameFocusChangedEventArgs))
                s.Unsubscribe("DockableFrameFocusChanged", value)
            End RemoveHandler
            RaiseEvent(sender As Object, e As DockableFrameFocusChangedEventArgs)
            End RaiseEvent
        End Event
    End Class

    ''' <summary>A document as shown in the UI, with its selection.</summary>
    Public Class UIDocument
        Friend Sub New(app As UIApplication, doc As Document)
            Application = app
            Document = doc
            Selection = New Autodesk.Revit.UI.Selection.Selection(doc)
        End Sub

        Public ReadOnly Property Application As UIApplication
        Public ReadOnly Property Document As Document
        ''' <summary>The user's selection in this document.</summary>
        Public ReadOnly Property Selection As Autodesk.Revit.UI.Selection.Selection

        ''' <summary>Redraws the view (nothing to draw here).</summary>
        Public Sub RefreshActiveView()
        End Sub
    End Class

    ''' <summary>Results of commands and of OnStartup/OnShutdown.</summary>
    Public Enum Result
        Succeeded = 0
        Failed = -1
        Cancelled = 1
    End Enum

    ''' <summary>An add-in's application object, created by Revit from the manifest.</summary>
    Public Interface IExternalApplication
        Function OnStartup(application As UIControlledApplication) As Result
        Function OnShutdown(application As UIControlledApplication) As Result
    End Interface

    ''' <summary>A command run from a ribbon button.</summary>
    Public Interface IExternalCommand
        Function Execute(commandData As ExternalCommandData, ByRef message As String, elements As ElementSet) As Result
    End Interface

    ''' <summary>What a command is given.</summary>
    Public Class ExternalCommandData
        ''' <summary>The data Revit hands a command it runs (host).</summary>
        Public Sub New(application As UIApplication)
            Me.Application = application
        End Sub

        Public ReadOnly Property Application As UIApplication
    End Class

    ''' <summary>Work run by Revit at its next idle step after the event is raised.</summary>
    Public Interface IExternalEventHandler
        Sub Execute(app As UIApplication)
        Function GetName() As String
    End Interface

    ''' <summary>Handles a drop started with UIApplication.DoDragDrop.</summary>
    Public Interface IDropHandler
        Sub Execute(document As UIDocument, data As Object)
    End Interface

    ''' <summary>The answer to ExternalEvent.Raise.</summary>
    Public Enum ExternalEventRequest
        Accepted = 0
        Pending = 1
        Denied = 2
        TimedOut = 3
    End Enum

    ''' <summary>An event an add-in raises from any thread; its handler runs at the next idle step.</summary>
    Public Class ExternalEvent
        Private Shared ReadOnly raised As New List(Of ExternalEvent)
        Friend ReadOnly Handler As IExternalEventHandler

        Private Sub New(handler As IExternalEventHandler)
            Me.Handler = handler
        End Sub

        Public Shared Function Create(handler As IExternalEventHandler) As ExternalEvent
            Return New ExternalEvent(handler)
        End Function

        ''' <summary>Queues the handler; Pending when it is queued already.</summary>
        Public Function Raise() As ExternalEventRequest
            SyncLock raised
                If raised.Contains(Me) Then Return ExternalEventRequest.Pending
                raised.Add(Me)
                Return ExternalEventRequest.Accepted
            End SyncLock
        End Function

        Friend Shared Function TakeRaised() As List(Of ExternalEvent)
            SyncLock raised
                Dim list = raised.ToList()
                raised.Clear()
                Return list
            End SyncLock
        End Function
    End Class

    ''' <summary>Revit commands an add-in may post.</summary>
    Public Enum PostableCommand
        ElementKeynote = 1
        MaterialKeynote = 2
        UserKeynote = 3
        KeynotingSettings = 4
    End Enum

    ''' <summary>Identifies a Revit command.</summary>
    Public Class RevitCommandId
        Friend ReadOnly Command As PostableCommand

        Private Sub New(command As PostableCommand)
            Me.Command = command
        End Sub

        Public Shared Function LookupPostableCommandId(postableCommand As PostableCommand) As RevitCommandId
            Return New RevitCommandId(postableCommand)
        End Function
    End Class

    ''' <summary>The buttons of a task dialog.</summary>
    Public Enum TaskDialogResult
        None = 0
        Ok = 1
        Cancel = 2
        Yes = 6
        No = 7
        Close = 8
        CommandLink1 = 1001
    End Enum

    ''' <summary>The common buttons a task dialog may show.</summary>
    <Flags>
    Public Enum TaskDialogCommonButtons
        None = 0
        Ok = 1
        Yes = 2
        No = 4
        Cancel = 8
        Retry = 16
        Close = 32
    End Enum

    ''' <summary>Revit's message dialog, shown here as a WinForms message box.</summary>
    Public Class TaskDialog
        ''' <summary>When set (tests), called with the title and text instead of showing the dialog; its result is returned.</summary>
        Public Shared Property Answer As Func(Of String, String, TaskDialogResult)

        Public Shared Function Show(title As String, mainInstruction As String) As TaskDialogResult
            If Answer IsNot Nothing Then Return Answer.Invoke(title, mainInstruction)
            System.Windows.Forms.MessageBox.Show(mainInstruction, title)
            Return TaskDialogResult.Close
        End Function

        ''' <summary>Shows the dialog with Yes and No (as the buttons ask) or OK; returns the button pressed, or what the Answer hook gives.</summary>
        Public Shared Function Show(title As String, mainInstruction As String, buttons As TaskDialogCommonButtons) As TaskDialogResult
            If Answer IsNot Nothing Then Return Answer.Invoke(title, mainInstruction)
            If (buttons And TaskDialogCommonButtons.Yes) = 0 Then Return Show(title, mainInstruction)
            Dim r = System.Windows.Forms.MessageBox.Show(mainInstruction, title, System.Windows.Forms.MessageBoxButtons.YesNo)
            Return If(r = System.Windows.Forms.DialogResult.Yes, TaskDialogResult.Yes, TaskDialogResult.No)
        End Function
    End Class

End Namespace
