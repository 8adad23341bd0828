''' <summary>
''' SharedCode's calls to the specification service (MKSvr.SpecDocExportClient) and the licence.
''' </summary>
Partial Public Module SharedCode

    Public Function IsConnectionAvailable() As Boolean
        Throw New NotImplementedException()
    End Function

    Public Function getProjectListFromNextGen(ByVal forceRefresh As Boolean) As List(Of List(Of String))
        Throw New NotImplementedException()
    End Function

    Public Function downloadNextGenProjectKN(ByVal specGUID As String) As Boolean
        Throw New NotImplementedException()
    End Function

    Public Function downloadNextGenProjectKNSmall(ByVal specGUID As String, ByRef keepChecking As Boolean) As Boolean
        Throw New NotImplementedException()
    End Function

    Public Function get_KN_NextGenDoc(ByVal specGUID As String) As List(Of cl_kn_NextGenDoc)
        Throw New NotImplementedException()
    End Function

    Public Function uploadloadCBIKNInfo() As Boolean
        Throw New NotImplementedException()
    End Function

    Public Function PersonModified(ByVal personGUID As String) As String
        Throw New NotImplementedException()
    End Function

    Public Sub checkLic(ByVal mode As Integer)
        Throw New NotImplementedException()
    End Sub

    Public Function showErrorDialog(ByVal mode As Integer) As Boolean
        Throw New NotImplementedException()
    End Function

End Module
