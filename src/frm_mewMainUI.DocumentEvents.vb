' Handles Revit document events for the keynote form and helps it with specification and keynote
' data. On load it subscribes to sync, dockable-frame focus and view-activation events, creates
' the external events, builds the update-report columns and starts the refresh timer. When a view
' from another project is activated, it compares the projects' stored GUIDs. It then loads that
' project's keynotes from a cached XML in the temp folder, or downloads them, and reloads the
' keynote table through a background worker. Shared state lives in SharedVars, and the
' ViewActivatedProcessing flag stops activations from overlapping. Other helpers search the cached
' specification export, walk or style AdvTree nodes, and read or append the keynote text file.
Imports System.ComponentModel
Imports System.IO
Imports System.Threading
Imports System.Windows.Automation
Imports Autodesk.Internal.InfoCenter
Imports Autodesk.Revit
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.Events
Imports Autodesk.Revit.DB.ExtensibleStorage
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.UI.Events
Imports DevComponents.AdvTree
Imports DevComponents.DotNetBar
Imports System.Data.SqlClient
Imports System.Xml
Imports System.Threading.Thread

Partial Public Class frm_mewMainUI

    ''' <summary>
    ''' Searches the cached specification export for a subclause whose first field equals CL_GUID.
    ''' It returns True on any match and False only when no subclause anywhere matches. On a match
    ''' whose expected number differs from CL_No, it adds a five-entry record to clausestoBeUpdated
    ''' and a row to updateReportDT before returning. The expected number is worksection fields 1
    ''' and 2, then "_4.", clause field 1, a space and subclause field 2. For example, "F", "10",
    ''' "20" and "a" give "F10_4.20 a".
    ''' </summary>
    Private Function doesSubClauseStillExit(CL_GUID As String, CL_No As String, CL_Text As String, leftString As String, subclause As Boolean, kParent As String) As Boolean
        ' The two Replace calls leave the instance GUID's spaces as they were, so the folder is
        ' Temp\masterKey\<GUID>.
        Dim xmlPathstr As String = My.Computer.FileSystem.SpecialDirectories.Temp & "\masterKey\" & SharedVars.RevitInstanceGUID.Replace(" ", "*")
        xmlPathstr = xmlPathstr.Replace("*", " ")
        Dim xmlDoc As New XmlDocument()
        ' This load is outside any Try, so a missing or malformed export file throws to the
        ' caller.
        xmlDoc.Load(xmlPathstr & "\mspecSpecexport.xml")


        Dim myWs As XmlNodeList = xmlDoc.SelectNodes("SpecDataResponse/SpecData/Specification/WorkSections")

        For Each worksectionnode As XmlNode In myWs

            For Each pChild As XmlNode In worksectionnode.ChildNodes

                For Each clID As XmlElement In pChild.ChildNodes
                    For Each clauseNode As XmlNode In pChild.ChildNodes
                        Dim worksectionFields As New List(Of String)
                        ' The inner text of every child of pChild is gathered by position, so
                        ' Item(1) and Item(2) later mean its second and third child elements.
                        For Each worksectionField As XmlElement In pChild.ChildNodes
                            worksectionFields.Add(worksectionField.InnerText)
                        Next

                        If clauseNode.Name = "Clauses" Then

                            For Each clauseElement As XmlNode In clauseNode.ChildNodes
                                Try
                                    Dim subclausesNode As XmlNode = Nothing
                                    Dim strOrder As String = Nothing
                                    Dim clauseFields As New List(Of String)
                                    ' After this loop subclausesNode holds the last child element,
                                    ' which is treated as the subclause container.
                                    For Each subclinfo As XmlElement In clauseElement.ChildNodes
                                        clauseFields.Add(subclinfo.InnerText)
                                        subclausesNode = subclinfo
                                    Next

                                    ' Only clauses with exactly four child elements are searched
                                    ' for subclauses; any other count is passed over without
                                    ' error.
                                    If clauseFields.Count = 4 Then
                                        For Each subclauseNode As XmlNode In subclausesNode.ChildNodes
                                            Dim subclauseFields As New List(Of String)
                                            For Each subclauseInfo As XmlElement In subclauseNode.ChildNodes
                                                subclauseFields.Add(subclauseInfo.InnerText)
                                            Next
                                            ' A subclause with no child elements throws here, and
                                            ' the Catch below skips that clause.
                                            If subclauseFields.Item(0) = CL_GUID Then
                                                If subclause = True Then
                                                    ' When subclause is True, both sides are passed
                                                    ' through txtFormater, and the formatted number is
                                                    ' what gets stored.
                                                    If SharedCode.txtFormater(CL_No) <> SharedCode.txtFormater(worksectionFields.Item(1) & worksectionFields.Item(2) & "_4." & clauseFields.Item(1) & " " & subclauseFields.Item(2)) Then
                                                        ' Each update is recorded as five consecutive
                                                        ' entries: GUID, new number, empty text, "Sub
                                                        ' Clause", "UpdateNo". Readers of clausestoBeUpdated
                                                        ' depend on this grouping of five.
                                                        SharedVars.clausestoBeUpdated.Add(CL_GUID)
                                                        SharedVars.clausestoBeUpdated.Add(SharedCode.txtFormater(worksectionFields.Item(1) & worksectionFields.Item(2) & "_4." & clauseFields.Item(1) & " " & subclauseFields.Item(2)))
                                                        SharedVars.clausestoBeUpdated.Add("")
                                                        SharedVars.clausestoBeUpdated.Add("Sub Clause")
                                                        SharedVars.clausestoBeUpdated.Add("UpdateNo")
                                                        ' Columns follow the order built in the Load
                                                        ' handler: change type, keynote type, old value, old
                                                        ' text, new value, new text.
                                                        Dim newRow As DataRow = SharedVars.updateReportDT.NewRow
                                                        newRow.Item(0) = "Update"
                                                        newRow.Item(1) = "Sub Clause"
                                                        newRow.Item(2) = CL_No
                                                        newRow.Item(3) = ""
                                                        newRow.Item(4) = SharedCode.txtFormater(worksectionFields.Item(1) & worksectionFields.Item(2) & "_4." & clauseFields.Item(1) & " " & subclauseFields.Item(2))
                                                        newRow.Item(5) = ""
                                                        SharedVars.updateReportDT.Rows.Add(newRow)
                                                        Return True
                                                    End If
                                                Else

                                                    ' With subclause False, only the comparison uses
                                                    ' txtFormater; the unformatted number is stored in
                                                    ' the list and the report.
                                                    If SharedCode.txtFormater(CL_No) <> SharedCode.txtFormater(worksectionFields.Item(1) & worksectionFields.Item(2) & "_4." & clauseFields.Item(1) & " " & subclauseFields.Item(2)) Then
                                                        SharedVars.clausestoBeUpdated.Add(CL_GUID)
                                                        SharedVars.clausestoBeUpdated.Add(worksectionFields.Item(1) & worksectionFields.Item(2) & "_4." & clauseFields.Item(1) & " " & subclauseFields.Item(2))
                                                        SharedVars.clausestoBeUpdated.Add("")
                                                        SharedVars.clausestoBeUpdated.Add("Sub Clause")
                                                        SharedVars.clausestoBeUpdated.Add("UpdateNo")
                                                        Dim newRow As DataRow = SharedVars.updateReportDT.NewRow
                                                        newRow.Item(0) = "Update"
                                                        newRow.Item(1) = "Sub Clause"
                                                        newRow.Item(2) = CL_No
                                                        newRow.Item(3) = ""
                                                        newRow.Item(4) = worksectionFields.Item(1) & worksectionFields.Item(2) & "_4." & clauseFields.Item(1) & " " & subclauseFields.Item(2)
                                                        newRow.Item(5) = ""
                                                        SharedVars.updateReportDT.Rows.Add(newRow)
                                                        Return True
                                                    End If
                                                End If
                                                ' A matching subclause whose number is unchanged
                                                ' still returns True, with nothing recorded.
                                                Return True
                                            End If
                                        Next
                                    End If
                                Catch ex As Exception
                                    ' Any failure, including a clause with fewer than three child
                                    ' elements, shows two message boxes and skips just this
                                    ' clause entry; the search goes on with the next one.
                                    MsgBox(ex.Message.ToString)
                                    MsgBox(ex.StackTrace.ToString)
                                    Continue For
                                End Try

                            Next


                        End If
                    Next
                Next
            Next
        Next
        Return False
    End Function
    ''' <summary>
    ''' Depth-first search for a node whose text is docName and whose parent's text is status. A hit
    ''' is stored in SharedVars.foundDocNode rather than returned. Exit For only leaves the current
    ''' level, so outer levels keep searching, and a later hit overwrites an earlier one. The field
    ''' is never cleared here, so when nothing matches it keeps whatever value it had before.
    ''' </summary>
    Private Sub doesProJNameExist(searchNode As Node, docName As String, status As String)

        For Each mynode As DevComponents.AdvTree.Node In searchNode.Nodes

            If mynode.Text = docName Then
                Dim parentNode As DevComponents.AdvTree.Node = mynode.Parent
                If parentNode.Text = status Then
                    SharedVars.foundDocNode = mynode
                    Exit For
                End If
            End If
            If mynode.HasChildNodes Then
                doesProJNameExist(mynode, docName, status)
            End If

        Next

    End Sub
    ''' <summary>
    ''' Maps the two known status words to display text; anything else, including Nothing, becomes
    ''' "Archived". For example, "Editing" gives "Being Edited" and "Closed" gives "Archived".
    ''' </summary>
    Private Function getStatus(status As String) As String
        Select Case status
            Case "Complete"
                Return "Completed"
            Case "Editing"
                Return "Being Edited"
            Case Else
                Return "Archived"
        End Select
    End Function

    Private Sub ExpandablePanel4_ExpandedChanged(sender As Object, e As DevComponents.DotNetBar.ExpandedChangeEventArgs)

    End Sub

    Private Sub ExpandablePanel5_ExpandedChanged(sender As Object, e As DevComponents.DotNetBar.ExpandedChangeEventArgs)

    End Sub

    Private Sub ExpandablePanel6_ExpandedChanged(sender As Object, e As DevComponents.DotNetBar.ExpandedChangeEventArgs)

    End Sub

    ''' <summary>
    ''' After a sync with central finishes, the reload is marked successful and the colour and
    ''' keynote tab are refreshed.
    ''' </summary>
    Public Function Application_DocumentSyncedWithCentral(sender As Object, args As DocumentSynchronizedWithCentralEventArgs)

        SharedVars.wasReloadSucessfull = True

        setBackColour()

        tab2Click(True, True)

    End Function

    Public Function Application_DocumentSyncingWithCentral(sender As Object, args As DocumentSynchronizingWithCentralEventArgs)

        ' The True argument asks for every kind of element ownership to be relinquished, so each
        ' sync with central also releases elements the user had borrowed or checked out.
        Dim opt As New RelinquishOptions(True)
        opt.CheckedOutElements = True
        args.Options.SetRelinquishOptions(opt)

    End Function

    ''' <summary>
    ''' Sets up the event wiring, external events and report table once when the form loads. Any
    ''' exception goes to errorReport, and the steps after the failing one are skipped.
    ''' </summary>
    Private Sub frm_mewMainUI_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load


        Try

            AddHandler SharedVars.sharedUIApp.ControlledApplication.DocumentSynchronizingWithCentral, AddressOf Application_DocumentSyncingWithCentral

            AddHandler SharedVars.sharedUIApp.ControlledApplication.DocumentSynchronizedWithCentral, AddressOf Application_DocumentSyncedWithCentral

            Bar1.UseHook = True

            handler = New ExtEvent()
            ExEvent = ExternalEvent.Create(handler)

            SharedVars.handlerPlaceKeynote = New ExtEventPlaceKeynote()
            SharedVars.ExEventPlaceKeynote = ExternalEvent.Create(SharedVars.handlerPlaceKeynote)


            Dim infoCenterItem As New ResultItem
            ' The form publishes itself in SharedVars so that code outside it can reach it.
            SharedVars.sharedFrm = Me

            AddHandler SharedVars.sharedUIApp.DockableFrameFocusChanged, AddressOf Application_DockableDiaChanged

            AddHandler SharedVars.sharedUIApp.ViewActivated, AddressOf Application_ViewActivated

            ' Rows are filled by column index elsewhere, so the order of these six columns must
            ' not change.
            SharedVars.updateReportDT.Columns.Add("Change Type")
            SharedVars.updateReportDT.Columns.Add("Keynote Type")
            SharedVars.updateReportDT.Columns.Add("Old Keynote Value")
            SharedVars.updateReportDT.Columns.Add("Old Keynote Text")
            SharedVars.updateReportDT.Columns.Add("New Keynote Value")
            SharedVars.updateReportDT.Columns.Add("New Keynote Text")

            Timer_RefreshCheck.Stop()
            ' The setting is in seconds and the interval is in milliseconds; a setting of 5 gives
            ' 5000 ms. Stopping before starting restarts the countdown.
            Timer_RefreshCheck.Interval = My.Settings.iRefreshFocus4 * 1000
            Timer_RefreshCheck.Start()

        Catch ex As Exception
            shared_Error.errorReport(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Resizes the form to the stored WPF size on every focus change. It also switches the refresh
    ''' timer between the in-focus and out-of-focus intervals.
    ''' </summary>
    Public Sub Application_DockableDiaChanged(ByVal sender As Object, ByVal args As DockableFrameFocusChangedEventArgs)

        Width = SharedVars.WPFWidth
        Height = SharedVars.WPFHeight


        Try

            If args.FocusGained Then
                If SuperTabControl1.SelectedTab.Name = "SuperTabItem2" Then
                    ' RunWorkerAsync throws if the worker is already running, so a refresh is
                    ' skipped while a previous one is still busy.
                    If BackgroundWorker2.IsBusy <> True Then
                        BackgroundWorker2.RunWorkerAsync()
                    End If
                End If

                Timer_RefreshCheck.Stop()
                Timer_RefreshCheck.Interval = My.Settings.iRefreshFocus4 * 1000
                Timer_RefreshCheck.Start()
            Else
                Timer_RefreshCheck.Stop()
                Timer_RefreshCheck.Interval = My.Settings.iRefreshOutFocus4 * 1000
                Timer_RefreshCheck.Start()
            End If

        Catch ex As Exception
            shared_Error.errorReport(ex)
            ' A failure here also resets frm_Ini.
            SharedVars.frm_Ini = False
        End Try

    End Sub

    ''' <summary>
    ''' Returns True only when the previous and current documents carry the same stored project
    ''' GUID. Any exception gives False, for example when there is no previous view. Under VB string
    ''' comparison, Nothing and an empty string compare equal. So two documents that both return no
    ''' GUID count as the same project.
    ''' </summary>
    Private Function CheckDocGUIDS(ByVal args As ViewActivatedEventArgs) As Boolean
        Try

            Dim PrevDoc As Document = args.PreviousActiveView.Document
            ' A family's activation loads nothing, so the project after one is always read again.
            If PrevDoc.IsFamilyDocument Then Return False
            Dim CurrentDoc As Document = args.CurrentActiveView.Document
            Dim strPreviousGuid As String = SharedCode.readPGUIDDataFromNamedDoc(PrevDoc)
            Dim strPCurrentGuid As String = SharedCode.readPGUIDDataFromNamedDoc(CurrentDoc)
            If strPreviousGuid <> strPCurrentGuid Then
                Return False
            End If
            Return True

        Catch
            Return False
        End Try


    End Function

    ''' <summary>
    ''' Reacts to each view activation, but only one at a time. The flag makes an activation that
    ''' arrives mid-processing be logged and dropped. Only a change to another project (different
    ''' path and different GUID) reloads keynote data and the UI. Every early Exit Sub resets the
    ''' flag itself, because no Finally block does it.
    ''' </summary>
    Public Sub Application_ViewActivated(sender As Object, args As ViewActivatedEventArgs)

        Dim CurrentDocumentpath As String
        Dim previousDocumentPath As String
        Dim reloadSucceeded As Boolean

        Try

            SharedCode.Logger("View Activated Event Fired")
            'If you are processing a view activation then ignore all other activations
            If Not SharedVars.ViewActivatedProcessing Then
                SharedVars.ViewActivatedProcessing = True
                SharedCode.Logger("View Activated Event is now Processing")

                Try


                    ' Errors in these two checks are swallowed, and processing goes on as if
                    ' neither check had matched.
                    If args.Document.IsFamilyDocument Then
                        SharedCode.Logger("Family Document found so exiting")
                        SharedVars.ViewActivatedProcessing = False
                        Exit Sub
                    End If

                    ' PrevActiveDocName holds the path of the last document handled. Switching
                    ' views inside project A sees A's path here and exits without reloading.
                    If Not PrevActiveDocName = "" Then
                        If PrevActiveDocName = args.CurrentActiveView.Document.PathName Then
                            SharedCode.Logger("Setting Previously Activated Document name and exiting.")
                            SharedVars.ViewActivatedProcessing = False
                            Exit Sub
                        End If
                    End If

                Catch ex As Exception
                End Try

                CurrentDocumentpath = ""
                previousDocumentPath = ""

                Try
                    CurrentDocumentpath = args.CurrentActiveView.Document.PathName
                    ' The path is remembered before the fallback below. An unsaved document, whose
                    ' PathName is empty, therefore leaves PrevActiveDocName empty and never takes
                    ' the early exit above.
                    PrevActiveDocName = CurrentDocumentpath
                Catch ex As Exception
                    CurrentDocumentpath = "New Doc"
                End Try
                Try
                    ' On the first activation there may be no previous view. The exception leaves
                    ' the path empty, so the paths differ and CheckDocGUIDS is reached.
                    previousDocumentPath = args.PreviousActiveView.Document.PathName
                Catch ex As Exception
                End Try
                If CurrentDocumentpath = "" Then CurrentDocumentpath = "New Doc"
                SharedCode.Logger(previousDocumentPath & "  ||  " & CurrentDocumentpath)

                If previousDocumentPath <> CurrentDocumentpath Then
                    SharedCode.Logger("Document Views are different.  MK going to get correct NextGen Document")

                    ' The keynote data is reloaded only when the stored project GUIDs of the two
                    ' documents differ, or when the previous one is a family.
                    If CheckDocGUIDS(args) = False Then

                        SharedCode.Logger("pGuids returned False")
                        ' formdoc is switched to the new document before its project GUID is read.
                        SharedVars.formdoc = args.CurrentActiveView.Document
                        Dim pGName As String = ""
                        Dim PgUIDVal As String = SharedCode.readPGUIDData(pGName)
                        ' A Nothing GUID means the project has no specification, and the Else
                        ' branch clears all keynote state.
                        If PgUIDVal IsNot Nothing Then

                            SharedCode.Logger("pGUID => " & PgUIDVal)

                            ' LabelX1 shows whatever pGName holds after readPGUIDData returns.
                            LabelX1.Text = pGName
                            Dim xmlPathstr As String = My.Computer.FileSystem.SpecialDirectories.Temp & "\masterKey\" & SharedVars.RevitInstanceGUID.Replace(" ", "*")

                            ' The cache counts as present when full_<GUID>.xml exists; the date is
                            ' read from updatedCheck-<GUID>.xml, which is downloaded with it.
                            ' Server and local dates both start from the same cached value.
                            If File.Exists(xmlPathstr & "\full_" & PgUIDVal & ".xml") Then

                                SharedCode.Logger("File Found => " & xmlPathstr & "\full_" & PgUIDVal & ".xml")

                                Dim xdoc As XElement = XElement.Load(xmlPathstr & "\updatedCheck-" & PgUIDVal & ".xml")
                                ' If DateUpdated is missing, Element returns Nothing and .Value
                                ' throws. The outer Catch then reports the error and clears the
                                ' processing flag.
                                SharedVars.mk_ServerSideDataUpdated = xdoc.Element("DateUpdated").Value
                                SharedVars.mk_LocalSideDataUpdated = xdoc.Element("DateUpdated").Value
                                SharedCode.Logger("Going to set kn_NextGenDoc")
                                SharedVars.kn_NextGenDoc = SharedCode.get_KN_NextGenDoc(PgUIDVal)
                                SharedVars.wasReloadSucessfull = True
                                SharedCode.Logger("Finished setting kn_NextGenDoc")
                            Else
                                SharedCode.Logger("Did NOT find File => " & xmlPathstr & "\full_" & PgUIDVal & ".xml")
                                ' Dates and kn_NextGenDoc are set only if both downloads succeed. A
                                ' failed download leaves no keynotes and the table out of sync, so
                                ' the previous project's keynotes are not reloaded into this one;
                                ' a project whose keynotes are read is in sync again.
                                If SharedCode.downloadNextGenProjectKN(PgUIDVal) Then
                                    SharedCode.Logger("returned from downloadNextGenProjectKN")
                                    If SharedCode.downloadNextGenProjectKNSmall(PgUIDVal, reloadSucceeded) Then
                                        Dim xdoc As XElement = XElement.Load(xmlPathstr & "\updatedCheck-" & PgUIDVal & ".xml")
                                        SharedVars.mk_ServerSideDataUpdated = xdoc.Element("DateUpdated").Value
                                        SharedVars.mk_LocalSideDataUpdated = xdoc.Element("DateUpdated").Value
                                        SharedCode.Logger("Going to set kn_NextGenDoc")
                                        SharedVars.kn_NextGenDoc = SharedCode.get_KN_NextGenDoc(PgUIDVal)
                                        SharedVars.wasReloadSucessfull = True
                                        SharedCode.Logger("Finished setting kn_NextGenDoc")
                                    Else
                                        SharedVars.kn_NextGenDoc = New List(Of cl_kn_NextGenDoc)
                                        SharedVars.wasReloadSucessfull = False
                                    End If
                                Else
                                    SharedVars.kn_NextGenDoc = New List(Of cl_kn_NextGenDoc)
                                    SharedVars.wasReloadSucessfull = False
                                End If
                            End If


                            ' The linked button is shown only for workshared documents; both
                            ' branches below apply the same rule.
                            If Not args.Document.IsWorkshared Then
                                Btn_Linked.Visible = False
                            Else
                                Btn_Linked.Visible = True
                            End If


                            ' The table reload runs on a background worker, so it may still be in
                            ' progress when tab 2 is selected and refreshed.
                            reloadrevitKNTable()
                            SuperTabControl1.SelectedTab = SuperTabItem2
                            tab2Click(False, True)
                        Else
                            SharedVars.mk_ServerSideDataUpdated = ""
                            SharedVars.mk_LocalSideDataUpdated = ""
                            ' The list is emptied in place here, whereas the failed-download paths
                            ' above replace it with a new list.
                            SharedVars.kn_NextGenDoc.Clear()
                            LabelX1.Text = "Project Unassigned to Specification"
                            AdvTree_KNTree.Nodes.Clear()
                            SuperTabControl1.SelectedTab = SuperTabItem1
                            tab1Click()

                            If Not args.Document.IsWorkshared Then
                                Btn_Linked.Visible = False
                            Else
                                Btn_Linked.Visible = True
                            End If

                        End If
                    End If
                End If

                SharedCode.Logger("View Activated Event Finished")
                ' Reached after normal processing, including when the paths matched and nothing
                ' was reloaded.
                SharedVars.ViewActivatedProcessing = False
            Else
                SharedCode.Logger("View Activated Event is still processing a previous event")
            End If
        Catch ex As Exception
            shared_Error.errorReport(ex)
            SharedVars.ViewActivatedProcessing = False
        End Try

    End Sub

    ''' <summary>
    ''' Asks BackgroundWorker1 to reload the keynote table. BGWType 2 tells the worker which job to
    ''' run. It is set only when the worker is idle, so a running job's type is never changed; a
    ''' request made while busy is dropped.
    ''' </summary>
    Private Sub reloadrevitKNTable()

        If BackgroundWorker1.IsBusy <> True Then
            BGWType = 2
            ' Start the asynchronous operation.
            BackgroundWorker1.RunWorkerAsync()
        End If

    End Sub
    ''' <summary>
    ''' Fills customClausesToBeKept with every line after the last "#User Specific Keynotes" marker
    ''' in the keynote file. The list is cleared at each marker, so only the final section survives,
    ''' and the marker line itself is never added. For example, "A", "#User Specific Keynotes", "X"
    ''' leaves just "X". With no marker, the list is left untouched.
    ''' </summary>
    Private Sub getExistingCustKN()

        Try
            ' File.Exists returns False for an empty path as well, so an empty or missing document
            ' path falls back to the backup keynote path.
            If Not IO.File.Exists(SharedVars.docKNPathLoc) Then SharedVars.docKNPathLoc = SharedVars.bakKNPath
        Catch ex As Exception
            SharedVars.docKNPathLoc = SharedVars.bakKNPath
        End Try


        If SharedVars.docKNPathLoc <> "" Then
            Dim customKn As Boolean = False


            Dim reader As System.IO.StreamReader
            reader = New System.IO.StreamReader(SharedVars.docKNPathLoc)
            Dim textLine As String = reader.ReadLine()
            While textLine IsNot Nothing
                If customKn = True Then
                    customClausesToBeKept.Add(textLine)
                End If
                If textLine = "#User Specific Keynotes" Then
                    customKn = True
                    customClausesToBeKept.Clear()
                End If
                textLine = reader.ReadLine()
            End While
            reader.Close()

        End If

    End Sub

    ''' <summary>
    ''' Reads the WS_GUID string stored through extensible storage on the active document's project
    ''' information. Any exception, such as a missing field, returns Nothing.
    ''' </summary>
    Function readPIGUID() As String
        Try

            Dim pinfo As ProjectInfo = SharedVars.formapp.ActiveUIDocument.Document.ProjectInformation
            Dim pDataSchema As Schema = SharedCode.createPDataSchema()
            Dim pEntity As Entity = pinfo.GetEntity(pDataSchema)
            Return pEntity.Get(Of String)(pDataSchema.GetField("WS_GUID"))

        Catch ex As Exception
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Returns the text after "#DortedexGUID = " on the first line that starts with it, so
    ''' "#DortedexGUID = abc" gives "abc". With no such line, the function ends without a Return and
    ''' yields Nothing; a read error also gives Nothing.
    ''' </summary>
    Function readPIGUIDStr() As String
        Try

            Dim textLine As String
            Using reader As New System.IO.StreamReader(SharedVars.docKNPathLoc)
                textLine = reader.ReadLine()
                While Not textLine Is Nothing
                    If textLine.StartsWith("#DortedexGUID = ") Then

                        Return textLine.Replace("#DortedexGUID = ", "")
                    End If
                    textLine = reader.ReadLine()
                End While
            End Using
        Catch ex As Exception
            Return Nothing
        End Try


    End Function

    Private Sub Node9_NodeDoubleClick(sender As Object, e As EventArgs)

    End Sub

    Private Sub Node9_NodeMouseDown(sender As Object, e As MouseEventArgs)

    End Sub
    ''' <summary>
    ''' Each call builds a new square-cornered style with a new Arial 10 bold font, so nodes do not
    ''' share one style object.
    ''' </summary>
    Private Function nodeStyleBold() As DevComponents.DotNetBar.ElementStyle

        Dim myStyle As New DevComponents.DotNetBar.ElementStyle

        myStyle.Class = ""
        myStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        myStyle.Name = "ElementStyleRoot"
        myStyle.Font = New System.Drawing.Font("Arial", 10, System.Drawing.FontStyle.Bold)

        Return myStyle

    End Function

    Private Sub ExpandablePanel1_MouseEnter(sender As Object, e As EventArgs)

    End Sub
    ''' <summary>
    ''' Every expansion first empties the node, so children added before, such as the dummyTag
    ''' placeholder from addKNOLD, are removed before it opens.
    ''' </summary>
    Private Sub AdvTree_KNTree_BeforeExpand(sender As Object, e As AdvTreeNodeCancelEventArgs)
        e.Node.Nodes.Clear()
    End Sub
    ''' <summary>
    ''' Adds a user keynote chosen in frm_addKN under the tree, then appends it to the keynote file.
    ''' The dialog result is "value*text*level", and Nothing means no keynote was chosen. Level "1"
    ''' puts the node under the selected node's grandparent, "2" under the selected node, and
    ''' anything else under its parent. For example, "A1*Wall*2" adds "A1 Wall" beneath the
    ''' selection. A result with fewer than three parts, or no selection, throws, and errorReport
    ''' catches it.
    ''' </summary>
    Private Sub addKNOLD()

        Try

            Dim selNode As DevComponents.AdvTree.Node = AdvTree_KNTree.SelectedNode

            Dim parentNode As DevComponents.AdvTree.Node = selNode.Parent

            Dim addKNForm As New frm_addKN
            Dim knum As String = addKNForm.addKN(allKNLines)

            If Not knum Is Nothing Then

                Dim knParts() As String = Split(knum, "*")
                Dim KeyValue As String = knParts(0)
                Dim KeyText As String = knParts(1)
                Dim knLevel As String = knParts(2)

                If knLevel = "1" Then
                    parentNode = parentNode.Parent
                ElseIf knLevel = "2" Then
                    parentNode = selNode
                End If

                Dim newKNode As New DevComponents.AdvTree.Node

                newKNode.Text = KeyValue & " " & KeyText
                newKNode.Name = "custom"
                Dim pTagList As New List(Of String)
                pTagList.Add(KeyValue)
                pTagList.Add(KeyText)
                ' The third tag entry is the first item of the new parent's tag, which links the
                ' keynote to its parent key.
                pTagList.Add(parentNode.Tag(0))
                newKNode.Tag = pTagList

                AddHandler newKNode.NodeClick, AddressOf clauseUserNodeMouseDown
                parentNode.Nodes.Add(newKNode)

                newKNode.Nodes.Add(dummyTag())

                orderSubNodes(parentNode)

                ' Open KN File
                Dim writer As StreamWriter = New StreamWriter(SharedVars.docKNPathLoc, True)
                ' The file is opened in append mode. The line holds the same three fields as the
                ' node tag, separated by tabs: value, text, parent key.
                writer.WriteLine(KeyValue + vbTab + KeyText + vbTab + parentNode.Tag(0))
                writer.Close()

                SharedCode.showKNOutOfDateDialog()
            End If

        Catch ex As Exception
            shared_Error.errorReport(ex)
        End Try

    End Sub
    ''' <summary>
    ''' Adds the Name of every descendant of pNode to listToDelete, depth-first with each parent
    ''' before its children. The list is not cleared first, so results build up across calls.
    ''' </summary>
    Private Sub getTVItoDelete(pNode As Node)

        For Each kNode As DevComponents.AdvTree.Node In pNode.Nodes
            listToDelete.Add(kNode.Name)
            If kNode.HasChildNodes = True Then
                getTVItoDelete(kNode)
            End If
        Next

    End Sub

    ''' <summary>
    ''' Expands every descendant with non-empty text. A node with empty text is not expanded, and
    ''' the search does not go below it, so its whole subtree keeps its current state.
    ''' </summary>
    Private Sub expandAllCNodes(n As DevComponents.AdvTree.Node)
        For Each childNode As DevComponents.AdvTree.Node In n.Nodes
            If childNode.Text <> "" Then
                childNode.Expanded = True
                If childNode.HasChildNodes = True Then
                    expandAllCNodes(childNode)
                End If
            End If
        Next
    End Sub

End Class
