Imports Autodesk.Revit.DB
Imports Autodesk.Revit.ApplicationServices

''' <summary>
''' Functions shared by the add-in's application class, external events, updaters and windows:
''' the journal, the active document and the link data kept in the model.
''' </summary>
Partial Public Module SharedCode

    ''' <summary>
    ''' Appends a time-stamped line to the day's journal (SharedVars.journalFile).
    ''' </summary>
    Public Sub Logger(ByVal message As String)
        Try
            If SharedVars.journalFile = "" Then Exit Sub
            SyncLock SharedVars.journalFile
                Using sw As New System.IO.StreamWriter(SharedVars.journalFile, True)
                    sw.WriteLine(Now.ToString("HH:mm:ss.fff") + " " + message)
                End Using
            End SyncLock
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' The document of the active view.
    ''' </summary>
    Public Function get_cDoc() As Document
        Return SharedVars.formapp.ActiveUIDocument.Document
    End Function

    ''' <summary>
    ''' The document of the active view.
    ''' </summary>
    Public Function cDoc() As Document
        Return get_cDoc()
    End Function

    Public Function createPDataSchema() As ExtensibleStorage.Schema
        Throw New NotImplementedException()
    End Function

    Public Function createDataSchema() As ExtensibleStorage.Schema
        Throw New NotImplementedException()
    End Function

    ''' <summary>
    ''' Gathers the user statistics the service calls send: brand, add-in version, Revit and OS.
    ''' </summary>
    Public Sub createVerInfo(ByVal app As ControlledApplication)
        SharedVars.UserStat_MasterKeyBrand = "MasterKey"
        SharedVars.UserStat_MasterKeyVersion = System.Reflection.Assembly.GetExecutingAssembly.GetName.Version.ToString
        SharedVars.UserStat_CADDesc = app.VersionName
        SharedVars.UserStat_OS = Environment.OSVersion.ToString
    End Sub

    Public Sub setUpdaterTriggers()
        Throw New NotImplementedException()
    End Sub

    Public Function get_KN_CurrentDoc() As List(Of cl_kn_NextGenDoc)
        Throw New NotImplementedException()
    End Function

    Public Function readPGUIDData(ByRef docName As String) As String
        Throw New NotImplementedException()
    End Function

    Public Function readPGUIDDataFromNamedDoc(ByVal doc As Document) As String
        Throw New NotImplementedException()
    End Function

    Public Function readPIDOcNameStr() As String
        Throw New NotImplementedException()
    End Function

    Public Function getKNFilePath(ByVal docPathName As String) As String
        Throw New NotImplementedException()
    End Function

End Module
