Imports Autodesk.Revit.UI
Imports Autodesk.Revit.DB
Imports DevComponents
Imports DevComponents.AdvTree
Imports DevComponents.DotNetBar
Imports System.Xml
Imports System.IO
Imports System.Xml.XPath

Partial Public Class frm_mewMainUI


    ''' <summary>
    ''' The list is built only while AdvTree_SpecList is empty. Any node left in the tree, including
    ''' the failure message set further down, makes later calls return without contacting the
    ''' server.
    ''' </summary>
    Private Sub getSpecsList(forceRefresh As Boolean)
        If AdvTree_SpecList.Nodes.Count = 0 Then

            ' This placeholder is the only node shown while the connector runs. It is cleared on
            ' success and reworded on failure.
            Dim specStatusNode As Node
            specStatusNode = New Node
            specStatusNode.Text = "Please wait while connecting to server..."
            specStatusNode.Selectable = False
            specStatusNode.Editable = False
            AdvTree_SpecList.Nodes.Add(specStatusNode)
            Try
                Dim localDocNew As Boolean = False
                '---------- Get Document List -----------
                If My.Settings.sUserName = "" Or My.Settings.sPassword = "" Then
                    '-------------------No username or password.  ask for it-----------
                    Dim settingsWin As New frm_settings
                    settingsWin.ShowDialog()
                End If
                'see if docKNPathLoc is legit
                Try
                    ' A missing file, or a path that makes File.Exists throw, resets docKNPathLoc
                    ' to empty so that the next block asks for a location.
                    If IO.File.Exists(docKNPathLoc) Then
                    Else
                        docKNPathLoc = ""
                    End If
                Catch ex As Exception
                    docKNPathLoc = ""
                End Try

                If docKNPathLoc = "" Then
                    '------------- No doc location.  ask for it------------------
                    Dim KNDia As New frm_KNSettingDiaMessage
                    ' If the dialog is declined, the placeholder is removed and the method
                    ' returns. The tree is then empty, so the next call starts over.
                    If KNDia.runDialog = False Then
                        AdvTree_SpecList.Nodes.Clear()
                        Exit Sub
                    End If

                    newKNSet = True
                    '-----------Clear filearray of KNP-------------
                    Dim sw As New StreamWriter(docKNPathLoc, False)
                    sw.Close()
                    ' This flag is read at the end of the method, after the tree has been built,
                    ' to raise the external event.
                    localDocNew = True
                End If
                'get document list from server
                'Exitcode 0 = good
                Dim connectorFolder As String = "C:\Program Files\Dortedex\Masterkey\" & revitVer
                Dim knFolder As String = IO.Path.GetDirectoryName(docKNPathLoc)
                ' The connector's arguments are joined with single spaces, so spaces in the folder
                ' are replaced with "*". This keeps the folder as one token. For example, "C:\My
                ' Jobs" is passed as "C:\My*Jobs".
                Dim knFolderArg As String = knFolder.Replace(" ", "*")
                ' The argument order is fixed: the word "Doc", then the user name, the password
                ' and the encoded keynote folder.
                Dim sendString As String = "Doc" & " " & My.Settings.sUserName & " " & My.Settings.sPassword & " " & knFolderArg
                Dim connectorStartInfo As New ProcessStartInfo(connectorFolder & "\MSpecConnectorv2.exe", sendString)
                connectorStartInfo.UseShellExecute = False
                connectorStartInfo.CreateNoWindow = True
                Dim exitCode As Integer
                ' WaitForExit blocks the calling thread until the connector finishes. The tree is
                ' not updated in the meantime.
                Using connectorProcess As New Process()
                    connectorProcess.StartInfo = connectorStartInfo
                    connectorProcess.Start()
                    connectorProcess.WaitForExit()
                    exitCode = connectorProcess.ExitCode
                End Using

                Dim docNode As New Node
                ' An exit code of 0 means the connector wrote mspecDocexport.xml into the keynote
                ' file's folder. That file is read next.
                If exitCode = 0 Then
                    AdvTree_SpecList.Nodes.Clear()

                    Dim docFile As New Xml.XmlDocument
                    docFile.Load(IO.Path.GetDirectoryName(docKNPathLoc) & "\mspecDocexport.xml")

                    Dim docXMLList As XmlNodeList = docFile.SelectNodes("SpecDataResponse")

                    docNode.Text = "Specifications (Double click to select and Link Specification.)"
                    docNode.Selectable = False
                    docNode.Editable = False
                    docNode.ContextMenu = ContextMenuStrip1
                    docNode.Style = nodeStyleBold()
                    AdvTree_SpecList.Nodes.Add(docNode)

                    Dim docNodeBeing As New Node
                    docNodeBeing.Text = "Being Edited"
                    docNodeBeing.Selectable = False
                    docNodeBeing.Editable = False
                    docNodeBeing.Style = nodeStyleBold()
                    docNodeBeing.ContextMenu = ContextMenuStrip1
                    docNode.Nodes.Add(docNodeBeing)

                    Dim docNodeComplete As New Node
                    docNodeComplete.Text = "Completed"
                    docNodeComplete.Selectable = False
                    docNodeComplete.Editable = False
                    docNodeComplete.Style = nodeStyleBold()
                    docNodeComplete.ContextMenu = ContextMenuStrip1
                    docNode.Nodes.Add(docNodeComplete)

                    Dim docNodeArch As New Node
                    docNodeArch.Text = "Archived"
                    docNodeArch.Selectable = False
                    docNodeArch.Editable = False
                    docNodeArch.Style = nodeStyleBold()
                    docNodeArch.ContextMenu = ContextMenuStrip1
                    docNode.Nodes.Add(docNodeArch)

                    ' Only children named "SpecData" are read. Each of their child records becomes
                    ' one specification node.
                    For Each getDocS As XmlNode In docXMLList
                        For Each docCont As XmlNode In getDocS.ChildNodes
                            If docCont.Name = "SpecData" Then
                                For Each retRec As XmlNode In docCont.ChildNodes
                                    Dim retL As New List(Of String)

                                    ' Every field must be an element. Any other node type fails
                                    ' the cast, and errorReport then handles the exception.
                                    For Each Rrec As XmlElement In retRec.ChildNodes
                                        retL.Add(Rrec.InnerText)
                                    Next

                                    ' Record fields are read by position: 0 is the tag stored on
                                    ' the spec node, 1 is the project name, 3 is the spec node
                                    ' text and 4 is the status. A record with fewer than five
                                    ' elements throws.
                                    Dim projectName As String
                                    projectName = retL.Item(1)

                                    Dim specNode As New Node
                                    specNode.ContextMenu = ContextMenuStrip1
                                    ' foundDocNode is cleared first, so the test below sees only
                                    ' what doesProJNameExist sets for this record.
                                    foundDocNode = Nothing
                                    docNode.ContextMenu = ContextMenuStrip1
                                    doesProJNameExist(docNode, projectName, getStatus(retL(4)))
                                    ' When a node for the project already exists, the spec is
                                    ' added under it. Otherwise a new project node is created
                                    ' under a status group.
                                    If foundDocNode IsNot Nothing Then
                                        specNode.Text = retL(3)
                                        specNode.Tag = retL(0)
                                        AddHandler specNode.NodeDoubleClick, AddressOf docNodeClick
                                        foundDocNode.Nodes.Add(specNode)
                                    Else
                                        Dim projectNode As New Node
                                        projectNode.ContextMenu = ContextMenuStrip1
                                        projectNode.Text = retL(1)
                                        ' "Complete" goes under Completed and "Editing" goes under
                                        ' Being Edited. Any other status, including an empty one,
                                        ' goes under Archived.
                                        If retL(4) = "Complete" Then
                                            docNodeComplete.Nodes.Add(projectNode)
                                        ElseIf retL(4) = "Editing" Then
                                            docNodeBeing.Nodes.Add(projectNode)
                                        Else
                                            docNodeArch.Nodes.Add(projectNode)
                                        End If
                                        specNode.Text = retL(3)
                                        specNode.Tag = retL(0)
                                        AddHandler specNode.NodeDoubleClick, AddressOf docNodeClick
                                        projectNode.Nodes.Add(specNode)
                                    End If
                                Next
                            End If
                        Next
                    Next

                    ' Everything is expanded first, and then Completed and Archived are collapsed
                    ' again, so only Being Edited opens fully.
                    If docNode.HasChildNodes = True Then
                        docNode.ExpandAll()
                        docNodeComplete.Expanded = False
                        docNodeArch.Expanded = False
                    End If
                Else
                    If Not IsConnectionAvailable() Then
                    End If
                    ' The placeholder stays in the tree with this text. Because the tree is no
                    ' longer empty, later calls do not retry.
                    specStatusNode.Text = "Unable to connect to server..."
                End If

                ' This runs only when a new empty keynote file was created above.
                ' handler.bttonClick is set before ExEvent.Raise so the event knows which action
                ' to perform.
                If localDocNew = True Then
                    handler.bttonClick = "PostCommand"
                    ExEvent.Raise()
                End If
            Catch ex As Exception
                errorReport(ex)
            End Try
        End If
    End Sub

    Private Sub docNodeClick(sender As System.Object, e As System.EventArgs)

        ' The node comes from the tree's current selection, not from sender. The double-clicked
        ' spec node must therefore already be selected.
        Dim selNode As Node = AdvTree_SpecList.SelectedNode
        Dim selNodeP As Node = selNode.Parent
        Dim selDocnm As String
        ' The display name joins the parent project text and the spec text. For project "Tower"
        ' and spec "Fitout", this gives "Tower - Fitout".
        selDocnm = selNodeP.Text & " - " & selNode.Text

        ' Without edit permission, the method returns before the keynote table is read.
        If doYouHavePermissiontoEditPInfo() = False Then
            Exit Sub
        End If

        Dim keynoteTbl As KeynoteTable
        keynoteTbl = KeynoteTable.GetKeynoteTable(formapp.ActiveUIDocument.Document)

        Dim extref As Autodesk.Revit.DB.ExternalResourceReference
        extref = keynoteTbl.GetExternalResourceReference(ExternalResourceTypes.BuiltInExternalResourceTypes.KeynoteTable)
        If extref.InSessionPath.StartsWith("MasterKey ver 2://") Then
            Dim keyCurNT As String = extref.GetResourceShortDisplayName().Replace(".txt", "")
            If keyCurNT <> selDocnm Then
                Dim reply As DialogResult = MessageBox.Show("This will Orphan all previous MasterKey Keynotes.  Are you sure you want to contine?", "Change Dortedex Specification.", MessageBoxButtons.OKCancel, MessageBoxIcon.Warning)
                If reply = DialogResult.Cancel Then
                    Exit Sub
                End If
            End If
        ElseIf extref.InSessionPath.StartsWith("MasterKey 20") Then
            Dim v1W As New frm_UpgradeFromVer1Warning
            If v1W.run = False Then
                Exit Sub
            End If
        End If

        ' The linking work runs on BackgroundWorker1, with BGWType set to 1 to select it. A
        ' double-click while the worker is busy is ignored.
        If Not BackgroundWorker1.IsBusy Then
            BGWType = 1
            BackgroundWorker1.RunWorkerAsync()
        End If

    End Sub

    ''' <summary>
    ''' The result is True only when more than one keynote in kn_NextGenDoc has an ID equal to knP.
    ''' A single match, or none, returns False.
    ''' </summary>
    Private Function doesKNHaveChildNodes(ByVal knP As String) As Boolean
        Dim doesTNHCN = From vr In kn_NextGenDoc
                    Where vr.ID = knP
                    Select vr

        If doesTNHCN.Count > 1 Then
            Return True
        End If

        Return False
    End Function

    ''' <summary>
    ''' The node's cells are recoloured according to its keynote. The status text is returned
    ''' through the ByRef parameter, which is written only in some branches; other paths leave the
    ''' caller's value unchanged. n.Tag must hold a cl_kn_NextGenDoc.
    ''' </summary>
    Private Sub formatNodeTxt(ByVal n As Node, ByRef status As String)
        Dim nodeKN As cl_kn_NextGenDoc = CType(n.Tag, cl_kn_NextGenDoc)
        Dim KNtype As String

        ' When wasReloadSucessfull is False, the keynote is checked against the active document's
        ' keynote table. When it is True, the keynote's own flags are used without reading Revit.
        If wasReloadSucessfull = False Then
            Dim doc As Document = get_cDoc()
            Dim keynoteTbl As KeynoteTable = KeynoteTable.GetKeynoteTable(doc)
            Dim keynotes As KeynoteEntries = keynoteTbl.GetKeyBasedTreeEntries()
            ' Revit entries are matched by Key against the keynote's ID. The matches are used in
            ' the branches below.
            Dim matchingEntries = From vr As KeynoteEntry In keynotes
                        Where vr.Key = nodeKN.ID
                        Select vr
            ' With no matching entry, a deleted keynote is struck through and offered a Reinstate
            ' cell. Otherwise it is shown in orange and reported as "Out of Sync".
            If matchingEntries.Count = 0 Then
                If nodeKN.KeynoteDeleted = True Then
                    Try
                        ' Replacing the whole text with itself wrapped in markup has the effect of
                        ' wrapping it. If the cell text is empty, String.Replace throws, the Try
                        ' absorbs it, and the cell stays unformatted.
                        n.Cells(1).Text = n.Cells(1).Text.Replace(n.Cells(1).Text, "<font color='silver'><i><strike>" + n.Cells(1).Text + "</strike></i></font>")
                        Try
                            n.Cells(2).Text = n.Cells(2).Text.Replace(n.Cells(2).Text, "<font color='silver'><i><strike>" + n.Cells(2).Text + "</strike></i></font>")
                        Catch ex As Exception

                        End Try
                    Catch ex As Exception

                    End Try
                    ' This runs outside the Try blocks, so a node without a third cell throws
                    ' here.
                    n.Cells(2).Enabled = False
                    n.DragDropEnabled = False

                    Dim reinstateCell As New DevComponents.AdvTree.Cell
                    reinstateCell.Text = "<font color='blue'><u>  Reinstate</u></font>"
                    reinstateCell.Enabled = True
                    ' The added cell becomes the Reinstate link, and CMS_KeynoteOP becomes the
                    ' node's menu.
                    n.Cells.Add(reinstateCell)
                    n.ContextMenu = CMS_KeynoteOP
                    Exit Sub
                Else
                    n.Cells(1).Text = n.Cells(1).Text.Replace(n.Cells(1).Text, "<font color=""#FC973D"">" + n.Cells(1).Text + "</font>")
                    Try
                        n.Cells(2).Text = n.Cells(2).Text.Replace(n.Cells(2).Text, "<font color=""#FC973D"">" + n.Cells(2).Text + "</font>")
                    Catch ex As Exception

                    End Try
                    status = "Out of Sync"
                    Exit Sub
                End If
            Else
                ' Each matching entry is checked in turn. The status left at the end comes from
                ' the last entry whose branch sets it.
                For Each revitEntry As Autodesk.Revit.DB.KeynoteEntry In matchingEntries
                    ' A text difference between Revit and the stored keynote marks the node orange
                    ' and "Out of Sync", whatever its other flags are.
                    If revitEntry.KeynoteText <> nodeKN.KeynoteText Then
                        n.Cells(1).Text = n.Cells(1).Text.Replace(n.Cells(1).Text, "<font color=""#FC973D"">" + n.Cells(1).Text + "</font>")
                        Try
                            n.Cells(2).Text = n.Cells(2).Text.Replace(n.Cells(2).Text, "<font color=""#FC973D"">" + n.Cells(2).Text + "</font>")
                        Catch ex As Exception

                        End Try
                        status = "Out of Sync"
                    Else
                        ' A duplicate work section with matching text is greyed, including the
                        ' node's own text, and leaves status untouched.
                        If nodeKN.KeynoteStatus = "DuplicateWS" Then
                            Try
                                n.Text = n.Text.Replace(n.Text, "<font color='silver'>" + n.Text + "</font>")
                            Catch ex As Exception

                            End Try
                            Try
                                n.Cells(1).Text = n.Cells(1).Text.Replace(n.Cells(1).Text, "<font color='silver'>" + n.Cells(1).Text + "</font>")
                            Catch ex As Exception

                            End Try
                            Try
                                n.Cells(2).Text = n.Cells(2).Text.Replace(n.Cells(2).Text, "<font color='silver'>" + n.Cells(2).Text + "</font>")
                            Catch ex As Exception

                            End Try
                            Exit Sub
                        Else
                            ' The type is read only here, once the text is known to match and the
                            ' keynote is not a duplicate.
                            KNtype = nodeKN.KeynoteType()
                            If nodeKN.KeynoteDeleted = True Then
                                Try
                                    n.Cells(1).Text = n.Cells(1).Text.Replace(n.Cells(1).Text, "<font color='silver'><i><strike>" + n.Cells(1).Text + "</strike></i></font>")
                                    Try
                                        n.Cells(2).Text = n.Cells(2).Text.Replace(n.Cells(2).Text, "<font color='silver'><i><strike>" + n.Cells(2).Text + "</strike></i></font>")
                                    Catch ex As Exception

                                    End Try
                                Catch ex As Exception

                                End Try
                                n.Cells(2).Enabled = False
                                n.DragDropEnabled = False

                                Dim reinstateCell As New DevComponents.AdvTree.Cell
                                reinstateCell.Text = "<font color='blue'><u>  Reinstate</u></font>"
                                reinstateCell.Enabled = True
                                n.Cells.Add(reinstateCell)
                                n.ContextMenu = CMS_KeynoteOP
                                status = "Keynote Deleted"
                                Exit Sub
                            ElseIf KNtype = "CBICustom" Or KNtype = "UserCustom" Then
                                Try
                                    ' Each "&" is doubled before the font markup is added, so
                                    ' "A&B" becomes "A&&B".
                                    n.Cells(1).Text = n.Cells(1).Text.Replace("&", "&&")
                                    Try
                                        n.Cells(2).Text = n.Cells(2).Text.Replace("&", "&&")
                                    Catch ex As Exception

                                    End Try
                                Catch ex As Exception

                                End Try
                                Try
                                    n.Cells(1).Text = n.Cells(1).Text.Replace(n.Cells(1).Text, "<font color='blue'>" + n.Cells(1).Text + "</font>")
                                    Try
                                        n.Cells(2).Text = n.Cells(2).Text.Replace(n.Cells(2).Text, "<font color='blue'>" + n.Cells(2).Text + "</font>")
                                    Catch ex As Exception

                                    End Try
                                    n.ContextMenu = CMS_KeynoteOP
                                Catch ex As Exception

                                End Try
                                status = "In Sync"
                            End If
                        End If
                    End If
                Next
            End If
        Else
            ' After a successful reload, duplicates are greyed and the method returns. The deleted
            ' and custom styling below never sets status.
            Try
                If nodeKN.KeynoteStatus = "DuplicateWS" Then
                    Try
                        n.Text = n.Text.Replace(n.Text, "<font color='silver'>" + n.Text + "</font>")
                    Catch ex As Exception

                    End Try
                    Try
                        n.Cells(1).Text = n.Cells(1).Text.Replace(n.Cells(1).Text, "<font color='silver'>" + n.Cells(1).Text + "</font>")
                    Catch ex As Exception

                    End Try
                    Try
                        n.Cells(2).Text = n.Cells(2).Text.Replace(n.Cells(2).Text, "<font color='silver'>" + n.Cells(2).Text + "</font>")
                    Catch ex As Exception

                    End Try
                    Exit Sub
                End If
            Catch exDW As Exception

            End Try
            KNtype = nodeKN.KeynoteType()
            ' This styling matches the unreloaded deleted case but sets no status, so the caller's
            ' value stays as it was.
            If nodeKN.KeynoteDeleted = True Then
                Try
                    n.Cells(1).Text = n.Cells(1).Text.Replace(n.Cells(1).Text, "<font color='silver'><i><strike>" + n.Cells(1).Text + "</strike></i></font>")
                    Try
                        n.Cells(2).Text = n.Cells(2).Text.Replace(n.Cells(2).Text, "<font color='silver'><i><strike>" + n.Cells(2).Text + "</strike></i></font>")
                    Catch ex As Exception

                    End Try
                Catch ex As Exception

                End Try
                n.Cells(2).Enabled = False
                n.DragDropEnabled = False

                Dim reinstateCell As New DevComponents.AdvTree.Cell
                reinstateCell.Text = "<font color='blue'><u>  Reinstate</u></font>"
                reinstateCell.Enabled = True
                n.Cells.Add(reinstateCell)
                n.ContextMenu = CMS_KeynoteOP

            ElseIf KNtype = "CBICustom" Or KNtype = "UserCustom" Then
                Try
                    n.Cells(1).Text = n.Cells(1).Text.Replace("&", "&&")
                    Try
                        n.Cells(2).Text = n.Cells(2).Text.Replace("&", "&&")
                    Catch ex As Exception

                    End Try
                Catch ex As Exception

                End Try
                Try
                    n.Cells(1).Text = n.Cells(1).Text.Replace(n.Cells(1).Text, "<font color='blue'>" + n.Cells(1).Text + "</font>")
                    Try
                        n.Cells(2).Text = n.Cells(2).Text.Replace(n.Cells(2).Text, "<font color='blue'>" + n.Cells(2).Text + "</font>")
                    Catch ex As Exception

                    End Try
                    n.ContextMenu = CMS_KeynoteOP
                Catch ex As Exception

                End Try

            End If
        End If
    End Sub
End Class
