Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.ExternalService

''' <summary>
''' The external resource server that serves the linked specification's keynotes to Revit's
''' keynote table, through KeynotesDatabase.
''' </summary>
Public Class ExtKNServer
    Implements IExternalResourceServer

    ''' <summary>
    ''' A fixed id. DocumentOpening removes this server by its id, and resource references name
    ''' their server by id, so the value has to stay the same from session to session.
    ''' </summary>
    Public Function GetServerId() As Guid Implements IExternalServer.GetServerId
        Return New Guid("c0de18ec-d48b-4db5-9403-c3362db09fe9")
    End Function

    ''' <summary>
    ''' The name in the keynote table's path ("MasterKey ver 2://...").
    ''' </summary>
    Public Function GetName() As String Implements IExternalServer.GetName
        ' Also returned as the short name.
        Return "MasterKey ver 2"
    End Function

    Public Function GetServiceId() As ExternalServiceId Implements IExternalServer.GetServiceId
        Return ExternalServices.BuiltInExternalServices.ExternalResourceService
    End Function

    Public Function GetVendorId() As String Implements IExternalServer.GetVendorId
        Return "MKEY"
    End Function

    Public Function GetDescription() As String Implements IExternalServer.GetDescription
        Return "MasterKey specification keynotes"
    End Function

    Public Function GetShortName() As String Implements IExternalResourceServer.GetShortName
        Return GetName()
    End Function

    Public Function GetIconPath() As String Implements IExternalResourceServer.GetIconPath
        Return ""
    End Function

    Public Function GetInformationLink() As String Implements IExternalResourceServer.GetInformationLink
        Return ""
    End Function

    ''' <summary>
    ''' Only keynote tables are served, so LoadResource always receives keynote load content.
    ''' </summary>
    Public Function SupportsExternalResourceType(ByVal type As ExternalResourceType) As Boolean Implements IExternalResourceServer.SupportsExternalResourceType
        Return type Is ExternalResourceTypes.BuiltInExternalResourceTypes.KeynoteTable
    End Function

    ''' <summary>
    ''' Lists the linked specification's keynote table, as ExtEvent.loadLinkedResource adds it.
    ''' </summary>
    Public Sub SetupBrowserData(ByVal browserData As ExternalResourceBrowserData) Implements IExternalResourceServer.SetupBrowserData
        ' readPGUIDData fills docName by reference. The single entry listed is "<docName>.txt",
        ' with DBKey "1" and the current version, so an empty name lists ".txt".
        Dim docName As String = ""
        SharedCode.readPGUIDData(docName)
        Dim info As New Dictionary(Of String, String)
        info("DBKey") = "1"
        browserData.AddResource(docName + ".txt", KeynotesDatabase.CurrentVersion, info)
    End Sub

    Public Function IsResourceWellFormed(ByVal extRef As ExternalResourceReference) As Boolean Implements IExternalResourceServer.IsResourceWellFormed
        Return KeynotesDatabase.IsValidDBKey(extRef.GetReferenceInformation()("DBKey"))
    End Function

    Public Function AreSameResources(ByVal reference1 As IDictionary(Of String, String), ByVal reference2 As IDictionary(Of String, String)) As Boolean Implements IExternalResourceServer.AreSameResources
        ' Two references count as the same resource when their DBKey values match; paths are not
        ' compared.
        Return reference1("DBKey") = reference2("DBKey")
    End Function

    ''' <summary>
    ''' The saved path is used unchanged within the session.
    ''' </summary>
    Public Function GetInSessionPath(ByVal err As ExternalResourceReference, ByVal savedPath As String) As String Implements IExternalResourceServer.GetInSessionPath
        Return savedPath
    End Function

    ''' <summary>
    ''' Current when the reference's version is KeynotesDatabase.CurrentVersion.
    ''' </summary>
    Public Function GetResourceVersionStatus(ByVal extRef As ExternalResourceReference) As ResourceVersionStatus Implements IExternalResourceServer.GetResourceVersionStatus
        ' Any version other than the current one, older or not, is reported as OutOfDate.
        If extRef.Version = KeynotesDatabase.CurrentVersion Then Return ResourceVersionStatus.Current
        Return ResourceVersionStatus.OutOfDate
    End Function

    Public Sub GetTypeSpecificServerOperations(ByVal extensions As ExternalResourceServerExtensions) Implements IExternalResourceServer.GetTypeSpecificServerOperations
    End Sub

    ''' <summary>
    ''' Loads the keynotes of the resource's "DBKey" into the keynote table's load content.
    ''' </summary>
    Public Sub LoadResource(ByVal loadRequestId As Guid, ByVal resourceType As ExternalResourceType, ByVal resourceReference As ExternalResourceReference, ByVal loadContext As ExternalResourceLoadContext, ByVal loadContent As ExternalResourceLoadContent) Implements IExternalResourceServer.LoadResource
        ' The cast holds because SupportsExternalResourceType accepts keynote tables only.
        Dim entriesContent As KeyBasedTreeEntriesLoadContent = CType(loadContent, KeyBasedTreeEntriesLoadContent)
        Dim key As String = resourceReference.GetReferenceInformation()("DBKey")
        SharedCode.Logger("Loading keynotes, version " + KeynotesDatabase.CurrentVersion)
        KeynotesDatabase.LoadKeynoteEntries(key, entriesContent)
        ' Entries are built only after all of them have been loaded. If LoadKeynoteEntries throws,
        ' the Success status below is never set.
        entriesContent.BuildEntries()
        entriesContent.LoadStatus = ExternalResourceLoadStatus.Success
    End Sub

End Class
