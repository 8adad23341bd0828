' Stand-in for Revit's API (Autodesk.Revit.DB.ExternalService: the external resource service and
' its servers), written for this project's tests.
Namespace Autodesk.Revit.DB.ExternalService

    ''' <summary>A server registered with an external service (the add-in implements it).</summary>
    Public Interface IExternalServer
        Function GetServerId() As Guid
        ''' <summary>The id of the service the server belongs to.</summary>
        Function GetServiceId() As ExternalServiceId
        ''' <summary>The name shown to the user and used in in-session paths.</summary>
        Function GetName() As String
        Function GetVendorId() As String
        Function GetDescription() As String
    End Interface

    ''' <summary>Identifies an external service.</summary>
    Public Class ExternalServiceId
        Friend Sub New()
        End Sub
    End Class

    ''' <summary>The services Revit offers.</summary>
    Public Class ExternalServices
        Public Class BuiltInExternalServices
            ''' <summary>The service that serves external resources such as keynote tables.</summary>
            Public Shared ReadOnly ExternalResourceService As New ExternalServiceId()
        End Class
    End Class

    ''' <summary>An external service with its registered servers.</summary>
    Public Class ExternalService
        Private ReadOnly servers As New List(Of IExternalServer)

        Friend Sub New()
        End Sub

        ''' <summary>Registers a server; throws when a server with its id is registered already.</summary>
        Public Sub AddServer(server As IExternalServer)
            SyncLock servers
                If FindServer(server.GetServerId()) IsNot Nothing Then Throw New ArgumentException("A server with this id is already registered.")
                servers.Add(server)
            End SyncLock
        End Sub

        ''' <summary>Unregisters the server with this id, if any.</summary>
        Public Sub RemoveServer(serverId As Guid)
            SyncLock servers
                servers.RemoveAll(Function(s) s.GetServerId() = serverId)
            End SyncLock
        End Sub

        Friend Function FindServer(serverId As Guid) As IExternalServer
            SyncLock servers
                Return servers.Find(Function(s) s.GetServerId() = serverId)
            End SyncLock
        End Function
    End Class

    ''' <summary>Finds Revit's external services.</summary>
    Public NotInheritable Class ExternalServiceRegistry
        Private Shared ReadOnly resourceService As New ExternalService()

        Private Sub New()
        End Sub

        ''' <summary>The service with this id, or Nothing.</summary>
        Public Shared Function GetService(serviceId As ExternalServiceId) As ExternalService
            Return If(serviceId Is ExternalServices.BuiltInExternalServices.ExternalResourceService, resourceService, Nothing)
        End Function
    End Class

End Namespace
