' Stand-in for Revit's API (Autodesk.Revit.DB: the keynote table and the external resources it
' loads from), written for this project's tests. A table loads through the
' IExternalResourceServer registered with the external resource service under the server id
' that the resource reference names.
Imports Autodesk.Revit.DB.ExternalService

Namespace Autodesk.Revit.DB

    ''' <summary>The document's keynote table (one per document).</summary>
    Public Class KeynoteTable
        Inherits Element
        Private entries As New List(Of KeynoteEntry)
        Private resource As ExternalResourceReference

        Friend Sub New(doc As Document)
            MyBase.New(doc, Nothing, "Keynote Table")
            resource = New ExternalResourceReference(Guid.Empty, "", "", "", New Dictionary(Of String, String))
        End Sub

        ''' <summary>The document's keynote table.</summary>
        Public Shared Function GetKeynoteTable(document As Document) As KeynoteTable
            Return document.Keynotes
        End Function

        ''' <summary>The entries loaded last.</summary>
        Public Function GetKeyBasedTreeEntries() As KeynoteEntries
            Return New KeynoteEntries(entries.ToList())
        End Function

        ''' <summary>The resource loaded last; for a new document one with no server and an empty path.</summary>
        Public Function GetExternalResourceReference(resourceType As ExternalResourceType) As ExternalResourceReference
            Return resource
        End Function

        ''' <summary>Loads the entries again from the current resource.</summary>
        Public Sub Reload(results As KeyBasedTreeEntriesLoadResults)
            LoadFrom(resource, results)
        End Sub

        ''' <summary>Loads the entries through the resource's server (inside a transaction); on failure the table stays as it was and the results hold the messages.</summary>
        Public Sub LoadFrom(reference As ExternalResourceReference, results As KeyBasedTreeEntriesLoadResults)
            Doc.RequireTransaction()
            Dim service = ExternalServiceRegistry.GetService(ExternalServices.BuiltInExternalServices.ExternalResourceService)
            Dim server = TryCast(service.FindServer(reference.ServerId), IExternalResourceServer)
            If server Is Nothing Then
                results.Add("The external resource server " & reference.ServerId.ToString() & " is not available.")
                Return
            End If
            Dim content As New KeyBasedTreeEntriesLoadContent()
            Try
                server.LoadResource(Guid.NewGuid(), ExternalResourceTypes.BuiltInExternalResourceTypes.KeynoteTable, reference, New ExternalResourceLoadContext(), content)
            Catch ex As Exception
                results.Add(ex.Message)
                Return
            End Try
            If content.LoadStatus <> ExternalResourceLoadStatus.Success OrElse Not content.Built Then
                results.Add("The server did not build the entries and report success.")
                Return
            End If
            Dim keys As New HashSet(Of String)
            For Each e In content.Entries
                If Not keys.Add(e.Key) Then results.Add("Duplicate key: " & e.Key)
            Next
            For Each e In content.Entries
                If e.ParentKey <> "" AndAlso Not keys.Contains(e.ParentKey) Then results.Add("Parent key not found: " & e.ParentKey & " (key " & e.Key & ")")
            Next
            If results.GetFailureMessages().Count > 0 Then Return
            Dim oldEntries = entries
            Dim oldResource = resource
            Doc.RecordChange(Me, Sub()
                                     entries = oldEntries
                                     resource = oldResource
                                 End Sub)
            entries = content.Entries.ToList()
            resource = reference
        End Sub
    End Class

    ''' <summary>A keynote: key, parent key ("" at the top) and text.</summary>
    Public Class KeynoteEntry
        Public Sub New(key As String, keynoteText As String)
            Me.New(key, "", keynoteText)
        End Sub

        Public Sub New(key As String, parentKey As String, keynoteText As String)
            Me.Key = key
            Me.ParentKey = If(parentKey, "")
            Me.KeynoteText = keynoteText
        End Sub

        Public ReadOnly Property Key As String
        Public ReadOnly Property ParentKey As String
        Public ReadOnly Property KeynoteText As String
    End Class

    ''' <summary>The entries of a keynote table.</summary>
    Public Class KeynoteEntries
        Implements IEnumerable(Of KeynoteEntry)
        Private ReadOnly items As List(Of KeynoteEntry)

        Friend Sub New(items As List(Of KeynoteEntry))
            Me.items = items
        End Sub

        Public Function GetEnumerator() As IEnumerator(Of KeynoteEntry) Implements IEnumerable(Of KeynoteEntry).GetEnumerator
            Return items.GetEnumerator()
        End Function

        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

    ''' <summary>What a server fills while loading a resource.</summary>
    Public Class ExternalResourceLoadContent
        Friend Sub New()
        End Sub

        ''' <summary>Set by the server: Success when the resource loaded.</summary>
        Public Property LoadStatus As ExternalResourceLoadStatus = ExternalResourceLoadStatus.Uninitialized
    End Class

    Public Enum ExternalResourceLoadStatus
        Uninitialized
        Failure
        Success
        ResourceAlreadyCurrent
    End Enum

    ''' <summary>What a server fills while loading a keynote table.</summary>
    Public Class KeyBasedTreeEntriesLoadContent
        Inherits ExternalResourceLoadContent
        Friend ReadOnly Entries As New List(Of KeynoteEntry)
        Friend Built As Boolean

        ''' <summary>Adds an entry to the table being loaded.</summary>
        Public Function AddEntry(entry As KeynoteEntry) As Boolean
            Entries.Add(entry)
            Return True
        End Function

        ''' <summary>Marks the added entries as complete (after the last AddEntry).</summary>
        Public Sub BuildEntries()
            Built = True
        End Sub
    End Class

    ''' <summary>Context of a load (nothing to read here).</summary>
    Public Class ExternalResourceLoadContext
        Friend Sub New()
        End Sub
    End Class

    ''' <summary>Collects the failures of a keynote table load.</summary>
    Public Class KeyBasedTreeEntriesLoadResults
        Private ReadOnly failures As New List(Of FailureMessage)

        Public Function GetFailureMessages() As IList(Of FailureMessage)
            Return failures
        End Function

        Friend Sub Add(text As String)
            failures.Add(New FailureMessage(text))
        End Sub
    End Class

    ''' <summary>A failure reported to the user.</summary>
    Public Class FailureMessage
        Private ReadOnly text As String

        Friend Sub New(text As String)
            Me.text = text
        End Sub

        Public Function GetDescriptionText() As String
            Return text
        End Function
    End Class

    ''' <summary>A kind of external resource.</summary>
    Public Class ExternalResourceType
        Friend Sub New()
        End Sub
    End Class

    ''' <summary>The kinds of external resources Revit knows.</summary>
    Public Class ExternalResourceTypes
        Public Class BuiltInExternalResourceTypes
            ''' <summary>Keynote tables.</summary>
            Public Shared ReadOnly KeynoteTable As New ExternalResourceType()
        End Class
    End Class

    ''' <summary>Whether a resource is the current version of itself.</summary>
    Public Enum ResourceVersionStatus
        Current
        OutOfDate
    End Enum

    ''' <summary>The operations a server offers for one resource type (none are called here).</summary>
    Public Class ExternalResourceServerExtensions
        Friend Sub New()
        End Sub
    End Class

    ''' <summary>Which resources a browser lists.</summary>
    Public Class ExternalResourceMatchOptions
        Public Sub New(resourceType As ExternalResourceType)
        End Sub
    End Class

    ''' <summary>A resource offered by a server: server id, name, version and the server's own information.</summary>
    Public Class ExternalResourceReference
        Private ReadOnly name As String
        Private ReadOnly info As IDictionary(Of String, String)

        Friend Sub New(serverId As Guid, name As String, inSessionPath As String, version As String, info As IDictionary(Of String, String))
            Me.ServerId = serverId
            Me.name = name
            Me.InSessionPath = inSessionPath
            Me.Version = version
            Me.info = info
        End Sub

        ''' <summary>The id of the server that serves the resource.</summary>
        Public ReadOnly Property ServerId As Guid
        ''' <summary>The server's name, "://" and the resource's path, e.g. "MasterKey ver 2://Project - Spec.txt".</summary>
        Public ReadOnly Property InSessionPath As String
        ''' <summary>The resource's version when it was listed.</summary>
        Public ReadOnly Property Version As String

        ''' <summary>The server's own key/value information about the resource.</summary>
        Public Function GetReferenceInformation() As IDictionary(Of String, String)
            Return info
        End Function

        ''' <summary>The resource's name.</summary>
        Public Function GetResourceShortDisplayName() As String
            Return name
        End Function
    End Class

    ''' <summary>The list of resources in one folder of a server.</summary>
    Public Class ExternalResourceBrowserData
        Private ReadOnly serverId As Guid
        Private ReadOnly folderPath As String
        Private ReadOnly resources As New List(Of ExternalResourceReference)

        Public Sub New(document As Document, serverId As Guid, folderPath As String, matchOptions As ExternalResourceMatchOptions)
            Me.serverId = serverId
            Me.folderPath = folderPath
        End Sub

        ''' <summary>Lists a resource of the folder.</summary>
        Public Sub AddResource(name As String, version As String, referenceInformation As IDictionary(Of String, String))
            Dim service = ExternalServiceRegistry.GetService(ExternalServices.BuiltInExternalServices.ExternalResourceService)
            Dim server = service.FindServer(serverId)
            Dim folder = folderPath.Trim("/"c)
            Dim path = If(folder = "", name, folder & "/" & name)
            Dim serverName = If(server Is Nothing, serverId.ToString(), server.GetName())
            resources.Add(New ExternalResourceReference(serverId, name, serverName & "://" & path, version,
                                                        New Dictionary(Of String, String)(referenceInformation)))
        End Sub

        Public Function GetResources() As List(Of ExternalResourceReference)
            Return resources.ToList()
        End Function
    End Class

    ''' <summary>A server of external resources (the add-in implements it).</summary>
    Public Interface IExternalResourceServer
        Inherits IExternalServer
        Function SupportsExternalResourceType(type As ExternalResourceType) As Boolean
        ''' <summary>Lists the server's resources in browserData's folder.</summary>
        Sub SetupBrowserData(browserData As ExternalResourceBrowserData)
        Function IsResourceWellFormed(extRef As ExternalResourceReference) As Boolean
        Function AreSameResources(reference1 As IDictionary(Of String, String), reference2 As IDictionary(Of String, String)) As Boolean
        Function GetInSessionPath(err As ExternalResourceReference, savedPath As String) As String
        ''' <summary>Fills loadContent (a KeyBasedTreeEntriesLoadContent for keynote tables), calls its BuildEntries and sets its LoadStatus.</summary>
        Sub LoadResource(loadRequestId As Guid, resourceType As ExternalResourceType, resourceReference As ExternalResourceReference, loadContext As ExternalResourceLoadContext, loadContent As ExternalResourceLoadContent)
        Function GetResourceVersionStatus(extRef As ExternalResourceReference) As ResourceVersionStatus
        Function GetIconPath() As String
        Function GetShortName() As String
        Sub GetTypeSpecificServerOperations(extensions As ExternalResourceServerExtensions)
        Function GetInformationLink() As String
    End Interface

End Namespace
