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
    ''' The schema of the link data on ProjectInformation: the linked specification's GUID
    ''' (WS_GUID) and its "Project - Spec" name (WS_DocName). Found in the session, or created.
    ''' </summary>
    Public Function createPDataSchema() As ExtensibleStorage.Schema
        Return findOrCreateSchema(New Guid("3c9e6f0a-81d2-4b57-a4e8-5d2f7b91c6a3"), "MasterKeyProjectData", "WS_GUID", "WS_DocName")
    End Function

    ''' <summary>
    ''' The schema of the link data on keynoted elements (shared_API_mods.writeElementGUIDData):
    ''' the keynote's parent, GUID, number and text. Found in the session, or created.
    ''' </summary>
    Public Function createDataSchema() As ExtensibleStorage.Schema
        Return findOrCreateSchema(New Guid("b7415d2e-6a0c-4f93-8e1b-29c4d8a0f5e7"), "MasterKeyElementData", "KeynoteParant", "KeynoteGUID", "KeynoteNo", "KeynoteText")
    End Function

    ''' <summary>
    ''' The schema with this GUID in the session, or a new one of that name with these String fields.
    ''' </summary>
    Private Function findOrCreateSchema(ByVal schemaGUID As Guid, ByVal schemaName As String, ByVal ParamArray fieldNames() As String) As ExtensibleStorage.Schema
        Dim schema As ExtensibleStorage.Schema = ExtensibleStorage.Schema.Lookup(schemaGUID)
        If schema Is Nothing Then
            Dim sb As New ExtensibleStorage.SchemaBuilder(schemaGUID)
            sb.SetSchemaName(schemaName)
            For Each fieldName As String In fieldNames
                sb.AddSimpleField(fieldName, GetType(String))
            Next
            schema = sb.Finish()
        End If
        Return schema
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

    ''' <summary>
    ''' KNParmUpdater (SharedVars.updaterId) runs when any element of the model is modified.
    ''' </summary>
    Public Sub setUpdaterTriggers()
        UpdaterRegistry.AddTrigger(SharedVars.updaterId, New ElementIsElementTypeFilter(True), Element.GetChangeTypeAny())
    End Sub

    ''' <summary>
    ''' The keynotes of the active document's keynote table; top-level entries get the parent "Root".
    ''' </summary>
    Public Function get_KN_CurrentDoc() As List(Of cl_kn_NextGenDoc)
        Dim knLst As New List(Of cl_kn_NextGenDoc)
        For Each kEntry As KeynoteEntry In KeynoteTable.GetKeynoteTable(get_cDoc()).GetKeyBasedTreeEntries()
            Dim kn As New cl_kn_NextGenDoc
            kn.KeynoteNo = kEntry.Key
            kn.KeynoteText = kEntry.KeynoteText
            kn.KeynoteParant = If(kEntry.ParentKey = "", "Root", kEntry.ParentKey)
            knLst.Add(kn)
        Next
        Logger("Keynotes in the current document => " + knLst.Count.ToString)
        Return knLst
    End Function

    ''' <summary>
    ''' The GUID of the specification linked to the active document (Nothing when none), and its
    ''' "Project - Spec" name into docName.
    ''' </summary>
    Public Function readPGUIDData(ByRef docName As String) As String
        Dim pguid As String = readPGUIDDataFromNamedDoc(get_cDoc())
        If pguid IsNot Nothing Then docName = readPIDOcNameStr()
        Return pguid
    End Function

    ''' <summary>
    ''' The GUID of the specification linked to the document; Nothing when it holds no link data.
    ''' </summary>
    Public Function readPGUIDDataFromNamedDoc(ByVal doc As Document) As String
        Return readPDataField(doc, "WS_GUID")
    End Function

    ''' <summary>
    ''' The "Project - Spec" name of the specification linked to the active document; Nothing when none.
    ''' </summary>
    Public Function readPIDOcNameStr() As String
        Return readPDataField(get_cDoc(), "WS_DocName")
    End Function

    ''' <summary>
    ''' One field of the link data on the document's ProjectInformation; Nothing when it holds none.
    ''' </summary>
    Private Function readPDataField(ByVal doc As Document, ByVal fieldName As String) As String
        Try
            Dim schema As ExtensibleStorage.Schema = createPDataSchema()
            Dim entity As ExtensibleStorage.Entity = doc.ProjectInformation.GetEntity(schema)
            Return entity.Get(Of String)(schema.GetField(fieldName))
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' The keynote file of the open document with this path: the file its keynote table is loaded
    ''' from, or "" when the table does not come from a file.
    ''' </summary>
    Public Function getKNFilePath(ByVal docPathName As String) As String
        For Each doc As Document In SharedVars.formapp.Application.Documents
            If doc.PathName = docPathName Then
                Dim extref As ExternalResourceReference = KeynoteTable.GetKeynoteTable(doc).GetExternalResourceReference(ExternalResourceTypes.BuiltInExternalResourceTypes.KeynoteTable)
                If System.IO.File.Exists(extref.InSessionPath) Then Return extref.InSessionPath
            End If
        Next
        Return ""
    End Function

End Module
