Imports System.ServiceModel
Imports Autodesk.Revit.UI

''' <summary>
''' SharedCode's calls to the specification service (MKSvr.SpecDocExportClient) and the licence.
''' </summary>
Partial Public Module SharedCode

    ''' <summary>
    ''' Names of the people of the last specification read, by person GUID (PersonModified).
    ''' </summary>
    Private NextGenPeople As New Dictionary(Of String, String)

    ''' <summary>
    ''' The service client, built from My.Settings.sServiceAddress: a Revit add-in has no .config
    ''' of its own. The quotas let a whole specification through.
    ''' </summary>
    Private Function NextGenClient() As MKSvr.SpecDocExportClient
        Dim binding As New BasicHttpBinding
        binding.MaxReceivedMessageSize = Integer.MaxValue
        binding.ReaderQuotas = System.Xml.XmlDictionaryReaderQuotas.Max
        Return New MKSvr.SpecDocExportClient(binding, New EndpointAddress(My.Settings.sServiceAddress))
    End Function

    ''' <summary>
    ''' This Revit session's folder under %TEMP%\masterKey, as the main window names it.
    ''' </summary>
    Private Function NextGenTempFolder() As String
        Return My.Computer.FileSystem.SpecialDirectories.Temp & "\masterKey\" & SharedVars.RevitInstanceGUID.Replace(" ", "*")
    End Function

    ''' <summary>
    ''' The service's list of the account's specifications (only specGUID's when it is given),
    ''' with the account's PeopleGUID and licence.
    ''' </summary>
    Private Function getNextGenSpecList(ByVal specGUID As String) As XElement
        Dim client As MKSvr.SpecDocExportClient = NextGenClient()
        Dim specList As XElement = client.GetSpecDocList(My.Settings.sUserName, My.Settings.sPassword, specGUID, SharedVars.UserStat_MasterKeyBrand, SharedVars.UserStat_MasterKeyVersion, SharedVars.UserStat_CADDesc, SharedVars.UserStat_OS)
        client.Close()
        Return specList
    End Function

    ''' <summary>
    ''' True when the specification service answers on its address.
    ''' </summary>
    Public Function IsConnectionAvailable() As Boolean
        Try
            Dim svc As New Uri(My.Settings.sServiceAddress)
            Using tcp As New System.Net.Sockets.TcpClient
                If tcp.ConnectAsync(svc.Host, svc.Port).Wait(3000) Then
                    Return tcp.Connected
                End If
            End Using
        Catch ex As Exception
            Logger("NextGen server not reachable => " & ex.Message)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' The account's specifications, each (0) spec GUID, (1) project, (2) project GUID, (3)
    ''' specification, (4) status; kept in NxtGenListofProjects. Every call asks the service; when
    ''' it fails the list kept before is returned (Nothing when none was had yet).
    ''' </summary>
    Public Function getProjectListFromNextGen(ByVal forceRefresh As Boolean) As List(Of List(Of String))
        Try
            Dim specList As XElement = getNextGenSpecList("")
            SharedVars.mk_UserGUID = specList.Element("PeopleGUID").Value
            Dim projects As New List(Of List(Of String))
            For Each spec As XElement In specList.Element("SpecData").Elements("Spec")
                projects.Add(New List(Of String) From {spec.Element("SpecGUID").Value, spec.Element("ProjectName").Value, spec.Element("ProjectGUID").Value, spec.Element("SpecName").Value, spec.Element("Status").Value})
            Next
            SharedVars.NxtGenListofProjects = projects
            Logger("Specifications from NextGen => " & projects.Count.ToString)
        Catch ex As Exception
            Logger("Could not get the specifications from NextGen => " & ex.Message)
        End Try
        Return SharedVars.NxtGenListofProjects
    End Function

    ''' <summary>
    ''' Downloads the whole specification to full_&lt;specGUID&gt;.xml in the session's temp folder,
    ''' and its DateUpdated to updatedCheck-&lt;specGUID&gt;.xml.
    ''' </summary>
    Public Function downloadNextGenProjectKN(ByVal specGUID As String) As Boolean
        Try
            Dim client As MKSvr.SpecDocExportClient = NextGenClient()
            Dim spec As XElement = client.GetSpecDoc2(My.Settings.sUserName, My.Settings.sPassword, specGUID, SharedVars.UserStat_MasterKeyBrand, SharedVars.UserStat_MasterKeyVersion)
            client.Close()
            spec.Save(NextGenTempFolder() & "\full_" & specGUID & ".xml")
            saveUpdatedCheck(specGUID, spec)
            Return True
        Catch ex As Exception
            Logger("Download of specification " & specGUID & " failed => " & ex.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Writes the specification's DateUpdated on the server to updatedCheck-&lt;specGUID&gt;.xml.
    ''' keepChecking turns False when the specification is gone or the service refuses the call.
    ''' </summary>
    Public Function downloadNextGenProjectKNSmall(ByVal specGUID As String, ByRef keepChecking As Boolean) As Boolean
        keepChecking = True
        Try
            Dim specList As XElement = getNextGenSpecList(specGUID)
            Dim spec As XElement = specList.Element("SpecData").Elements("Spec").FirstOrDefault(Function(s) s.Element("SpecGUID").Value = specGUID)
            If spec Is Nothing Then
                Logger("Specification " & specGUID & " is no longer on NextGen")
                keepChecking = False
                Return False
            End If
            saveUpdatedCheck(specGUID, spec)
            Return True
        Catch ex As FaultException
            Logger("NextGen refused the update check => " & ex.Message)
            keepChecking = False
            Return False
        Catch ex As Exception
            Logger("Update check failed => " & ex.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Writes the specification's DateUpdated to updatedCheck-&lt;specGUID&gt;.xml.
    ''' </summary>
    Private Sub saveUpdatedCheck(ByVal specGUID As String, ByVal spec As XElement)
        Dim updatedCheck As New XElement("updatedCheck", New XElement("DateUpdated", spec.Element("DateUpdated").Value))
        updatedCheck.Save(NextGenTempFolder() & "\updatedCheck-" & specGUID & ".xml")
    End Sub

    ''' <summary>
    ''' Reads full_&lt;specGUID&gt;.xml into the keynote list the main window's tree is built from:
    ''' work sections ("WS", at "Root"), their clauses ("Clause"), the clause keynotes ("CBICustom"),
    ''' the project root ("UserRoot", at "Root") and the project keynotes ("UserCustom"). Parents
    ''' are given by their KeynoteNo. A work section met a second time is "DuplicateWS", without
    ''' its clauses again.
    ''' </summary>
    Public Function get_KN_NextGenDoc(ByVal specGUID As String) As List(Of cl_kn_NextGenDoc)
        Dim knList As New List(Of cl_kn_NextGenDoc)
        Try
            Dim spec As XElement = XElement.Load(NextGenTempFolder() & "\full_" & specGUID & ".xml")
            readNextGenPeople(spec)
            Dim wsSeen As New List(Of String)
            For Each ws As XElement In spec.Element("WorkSections").Elements("WorkSection")
                Dim wsKN As New cl_kn_NextGenDoc
                wsKN.KeynoteNo = ws.Element("WorkSectionNo").Value
                wsKN.ID = wsKN.KeynoteNo
                wsKN.KeynoteText = txtFormater(ws.Element("WorkSectionTitle").Value)
                wsKN.KeynoteParant = "Root"
                wsKN.KeynoteGUID = ws.Element("WorkSectionGUID").Value
                wsKN.KeynoteType = "WS"
                knList.Add(wsKN)
                If wsSeen.Contains(wsKN.KeynoteGUID) Then
                    wsKN.KeynoteStatus = "DuplicateWS"
                    Continue For
                End If
                wsSeen.Add(wsKN.KeynoteGUID)
                For Each cl As XElement In ws.Element("Clauses").Elements("Clause")
                    Dim clKN As New cl_kn_NextGenDoc
                    clKN.KeynoteNo = cl.Element("ClauseNo").Value
                    clKN.ID = clKN.KeynoteNo
                    clKN.KeynoteText = txtFormater(cl.Element("ClauseTitle").Value)
                    clKN.KeynoteParant = wsKN.KeynoteNo
                    clKN.KeynoteGUID = cl.Element("ClauseGUID").Value
                    clKN.KeynoteType = "Clause"
                    knList.Add(clKN)
                    For Each kn As XElement In cl.Element("Keynotes").Elements("Keynote")
                        Dim keyN As New cl_kn_NextGenDoc
                        keyN.KeynoteNo = txtFormater(kn.Element("KeynoteID_Masterspec").Value)
                        keyN.ID = keyN.KeynoteNo
                        keyN.KeynoteText = txtFormater(kn.Element("KeynoteText").Value)
                        keyN.KeynoteParant = clKN.KeynoteNo
                        keyN.KeynoteGUID = kn.Element("KeynoteGUID").Value
                        keyN.KeynoteType = "CBICustom"
                        keyN.KeynoteDeleted = CBool(kn.Element("IsDeleted").Value)
                        keyN.PersonModifiedGUID = kn.Element("PeopleGUID_UpdatedBy").Value
                        keyN.dateModified = kn.Element("DateLastUpdated").Value
                        knList.Add(keyN)
                    Next
                Next
            Next

            Dim rootKN As New cl_kn_NextGenDoc
            rootKN.KeynoteNo = txtFormater("Project Keynotes")
            ' The main window edits keynotes only under a parent with text.
            rootKN.KeynoteText = "Keynotes added for this project"
            rootKN.ID = rootKN.KeynoteNo
            rootKN.KeynoteParant = "Root"
            rootKN.KeynoteGUID = specGUID
            rootKN.KeynoteType = "UserRoot"
            knList.Add(rootKN)
            For Each kn As XElement In spec.Element("Keynotes_Custom").Elements("Keynote_Custom")
                Dim keyN As New cl_kn_NextGenDoc
                keyN.KeynoteNo = kn.Element("KeynoteID_Custom").Value.ToUpper
                keyN.ID = keyN.KeynoteNo
                keyN.KeynoteText = txtFormater(kn.Element("KeynoteText_Custom").Value)
                keyN.KeynoteParant = rootKN.KeynoteNo
                keyN.KeynoteGUID = kn.Element("KeynoteGUID_Custom").Value
                keyN.KeynoteType = "UserCustom"
                keyN.KeynoteDeleted = CBool(kn.Element("IsDeleted_Custom").Value)
                keyN.PersonModifiedGUID = kn.Element("PeopleGUID_UpdatedBy_Custom").Value
                keyN.dateModified = kn.Element("DateLastUpdated_Custom").Value
                knList.Add(keyN)
            Next
        Catch ex As Exception
            errorReport(ex)
        End Try
        Return knList
    End Function

    ''' <summary>
    ''' Keeps the names of the specification's people for PersonModified.
    ''' </summary>
    Private Sub readNextGenPeople(ByVal spec As XElement)
        For Each person As XElement In spec.Element("People").Elements("Person")
            NextGenPeople(person.Element("PeopleGUID").Value) = person.Element("Name").Value
        Next
    End Sub

    ''' <summary>
    ''' Sends the keynote of CBIkeyNoteUpload.xml (written by the main window) to the service and
    ''' writes its answer to CBIKeyNoteReturn.xml. The upload's IsActive element is False for a
    ''' deleted keynote. A keynote without a work section is a project keynote.
    ''' </summary>
    Public Function uploadloadCBIKNInfo() As Boolean
        Try
            Dim upload As XElement = XElement.Load(NextGenTempFolder() & "\CBIkeyNoteUpload.xml")
            Dim ws As XElement = upload.Element("WorkSections").Element("WorkSection")
            Dim cl As XElement = ws.Element("Clauses").Element("Clause")
            Dim kn As XElement = cl.Element("Keynotes").Element("Keynote")
            Dim isDeleted As Boolean = Not CBool(kn.Element("IsActive").Value)
            Dim client As MKSvr.SpecDocExportClient = NextGenClient()
            Dim answer As XElement = client.SynchKeynoteUp(My.Settings.sUserName, My.Settings.sPassword, 1, ws.Element("WorkSectionGUID").Value <> "", SharedVars.UserStat_MasterKeyBrand, SharedVars.UserStat_MasterKeyVersion,
                                                           upload.Element("SpecGUID").Value, ws.Element("WorkSectionGUID").Value, cl.Element("ClauseGUID").Value,
                                                           kn.Element("KeynoteGUID").Value, kn.Element("KeynoteID").Value, kn.Element("KeynoteText").Value,
                                                           kn.Element("PeopleGUID_UpdatedBy_Client").Value, isDeleted, Not isDeleted)
            client.Close()
            answer.Save(NextGenTempFolder() & "\CBIKeyNoteReturn.xml")
            readNextGenPeople(answer.Element("SynchKeynotesUp").Element("Specification"))
            Logger("Keynote uploaded => " & kn.Element("KeynoteGUID").Value)
            Return True
        Catch ex As Exception
            errorReport(ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The name of the person with this GUID in the specification read last; "" when unknown.
    ''' </summary>
    Public Function PersonModified(ByVal personGUID As String) As String
        If personGUID IsNot Nothing AndAlso NextGenPeople.ContainsKey(personGUID) Then
            Return NextGenPeople(personGUID)
        End If
        Return ""
    End Function

    ''' <summary>
    ''' Asks the service whether the saved account holds a licence and sets SharedVars.Registered
    ''' from its answer; a failed call leaves it False. Mode 1 tells the user when the account
    ''' could not be checked; mode 2 (inside an updater) shows nothing.
    ''' </summary>
    Public Sub checkLic(ByVal mode As Integer)
        SharedVars.Registered = False
        Try
            Dim specList As XElement = getNextGenSpecList("")
            SharedVars.mk_UserGUID = specList.Element("PeopleGUID").Value
            SharedVars.Registered = CBool(specList.Element("Licensed").Value)
            Logger("Licence check => " & SharedVars.Registered.ToString)
        Catch ex As Exception
            Logger("Licence check failed => " & ex.Message)
            If mode = 1 Then
                TaskDialog.Show("MasterKey", "MasterKey could not check the licence of the account '" & My.Settings.sUserName & "':" & vbCrLf & ex.Message)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Tells the user that the account holds no MasterKey licence; returns SharedVars.Registered.
    ''' </summary>
    Public Function showErrorDialog(ByVal mode As Integer) As Boolean
        Try
            TaskDialog.Show("MasterKey", "The account '" & My.Settings.sUserName & "' holds no MasterKey licence." & vbCrLf & "Check the account in MasterKey's Settings.")
        Catch ex As Exception
            shared_Error.errorReport(ex)
        End Try
        Return SharedVars.Registered
    End Function

End Module
