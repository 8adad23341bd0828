' Stand-in for Revit's API (Autodesk.Revit.ApplicationServices: the application and its
' document events), written for this project's tests. Plain and in memory.
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.Events

Namespace Autodesk.Revit.ApplicationServices

    ''' <summary>The running Revit session: version, user and open documents.</summary>
    Public Class Application
        ''' <summary>The application created last; Revit has one per process.</summary>
        Friend Shared Current As Application
        ''' <summary>The open documents.</summary>
        Public ReadOnly Documents As New List(Of Document)
        Friend ReadOnly Controlled As ControlledApplication
        Friend ReadOnly Session As Autodesk.Revit.UI.UISession

        ''' <summary>Starts a session (what Revit does when it is launched).</summary>
        Public Sub New()
            Controlled = New ControlledApplication(Me)
            Session = New Autodesk.Revit.UI.UISession(Me)
            Current = Me
        End Sub

        ''' <summary>"2022".</summary>
        Public ReadOnly Property VersionNumber As String
            Get
                Return "2022"
            End Get
        End Property

        ''' <summary>"Autodesk Revit 2022", the title of Revit's main window.</summary>
        Public ReadOnly Property VersionName As String
            Get
                Return "Autodesk Revit " & VersionNumber
            End Get
        End Property

        ''' <summary>The Revit user name: the operating system's user name.</summary>
        Public ReadOnly Property Username As String
            Get
                Return Environment.UserName
            End Get
        End Property

        ''' <summary>The user opens a file (host): raises DocumentOpening and DocumentOpened; a path ending ".rfa" opens a family.</summary>
        Public Function OpenDocument(pathName As String) As Document
            Dim open = Documents.Find(Function(d) String.Equals(d.PathName, pathName, StringComparison.OrdinalIgnoreCase))
            If open IsNot Nothing Then Return open
            Controlled.OnOpening(pathName)
            Dim doc As New Document(Me, pathName)
            Documents.Add(doc)
            Controlled.OnOpened(doc)
            Return doc
        End Function

        ''' <summary>Creates a new, unsaved project and raises DocumentCreated.</summary>
        Public Function NewProjectDocument(Optional templateFileName As String = "") As Document
            Dim doc As New Document(Me, "")
            Documents.Add(doc)
            Controlled.OnCreated(doc)
            Return doc
        End Function
    End Class

    ''' <summary>The application as seen by an add-in's OnStartup: version and document events.</summary>
    Public Class ControlledApplication
        Private ReadOnly app As Application

        Friend Sub New(app As Application)
            Me.app = app
        End Sub

        ''' <summary>"2022".</summary>
        Public ReadOnly Property VersionNumber As String
            Get
                Return app.VersionNumber
            End Get
        End Property

        ''' <summary>"Autodesk Revit 2022".</summary>
        Public ReadOnly Property VersionName As String
            Get
                Return app.VersionName
            End Get
        End Property

        Public Event ApplicationInitialized As EventHandler(Of ApplicationInitializedEventArgs)
        Public Event DocumentOpening As EventHandler(Of DocumentOpeningEventArgs)
        Public Event DocumentOpened As EventHandler(Of DocumentOpenedEventArgs)
        Public Event DocumentCreated As EventHandler(Of DocumentCreatedEventArgs)
        Public Event DocumentSaved As EventHandler(Of DocumentSavedEventArgs)
        Public Event DocumentSynchronizingWithCentral As EventHandler(Of DocumentSynchronizingWithCentralEventArgs)
        Public Event DocumentSynchronizedWithCentral As EventHandler(Of DocumentSynchronizedWithCentralEventArgs)

        ''' <summary>Revit has finished starting (host): raises ApplicationInitialized with the Application as sender.</summary>
        Public Sub RaiseApplicationInitialized()
            RaiseEvent ApplicationInitialized(app, New ApplicationInitializedEventArgs())
        End Sub

        ' Revit raises its document events with the Application as sender.
        Friend Sub OnOpening(pathName As String)
            RaiseEvent DocumentOpening(app, New DocumentOpeningEventArgs(pathName))
        End Sub
        Friend Sub OnOpened(doc As Document)
            RaiseEvent DocumentOpened(app, New DocumentOpenedEventArgs(doc))
        End Sub
        Friend Sub OnCreated(doc As Document)
            RaiseEvent DocumentCreated(app, New DocumentCreatedEventArgs(doc))
        End Sub
        Friend Sub OnSaved(doc As Document)
            RaiseEvent DocumentSaved(app, New DocumentSavedEventArgs(doc))
        End Sub
        Friend Sub OnSynchronizing(args As DocumentSynchronizingWithCentralEventArgs)
            RaiseEvent DocumentSynchronizingWithCentral(app, args)
        End Sub
        Friend Sub OnSynchronized(doc As Document)
            RaiseEvent DocumentSynchronizedWithCentral(app, New DocumentSynchronizedWithCentralEventArgs(doc))
        End Sub
    End Class

End Namespace
