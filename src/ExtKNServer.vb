Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.ExternalService

''' <summary>
''' The external resource server that serves the linked specification's keynotes to Revit's
''' keynote table, through KeynotesDatabase.
''' </summary>
Public Class ExtKNServer
    Implements IExternalResourceServer

    Public Function GetServerId() As Guid Implements IExternalServer.GetServerId
        Return New Guid("c0de18ec-d48b-4db5-9403-c3362db09fe9")
    End Function

    ''' <summary>
    ''' The name in the keynote table's path ("MasterKey ver 2://...").
    ''' </summary>
    Public Function GetName() As String Implements IExternalServer.GetName
        Return "MasterKey ver 2"
    End Function

    ''' <summary>
    ''' Loads the keynotes of the resource's "DBKey" into the keynote table's load content.
    ''' </summary>
    Public Sub LoadResource(ByVal loadRequestId As Guid, ByVal resourceType As ExternalResourceType, ByVal resourceReference As ExternalResourceReference, ByVal loadContext As ExternalResourceLoadContext, ByVal loadContent As ExternalResourceLoadContent) Implements IExternalResourceServer.LoadResource
        Dim kdrlc As KeyBasedTreeEntriesLoadContent = CType(loadContent, KeyBasedTreeEntriesLoadContent)
        Dim key As String = resourceReference.GetReferenceInformation()("DBKey")
        SharedCode.Logger("Loading keynotes, version " + KeynotesDatabase.CurrentVersion)
        KeynotesDatabase.LoadKeynoteEntries(key, kdrlc)
    End Sub

End Class
