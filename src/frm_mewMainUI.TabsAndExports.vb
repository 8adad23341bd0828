' Keeps the main keynote form in step with Revit: it rebuilds the keynote tree after a search or a
' clear, lays out and refreshes each tab when it is chosen, and writes the live keynote list to a
' tab-delimited file. Work that must touch the Revit model goes through shared state. The form
' sets SharedVars fields or handler properties, then raises an external event, and either polls
' SharedVars.SharedBol or uses a timer to pick up the result. Every tab handler places the tab
' control with the same scaling based on LabelX1's height, then calls ResizeControls to fill the
' space below it.
Imports System
Imports System.IO
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Drawing
Imports System.Windows.Forms
Imports DevComponents.DotNetBar
Imports DevComponents.DotNetBar.Metro
Imports DevComponents.DotNetBar.SuperGrid
Imports DevComponents.AdvTree
Imports DevComponents.DotNetBar.Controls
Imports MasterKeyver2_2022.SharedCode
Imports MasterKeyver2_2022.shared_API_mods
Imports MasterKeyver2_2022.SharedVars
Imports MasterKeyver2_2022.SharedClass

Imports System.ServiceModel

Imports Autodesk.Revit
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.Attributes
Imports Autodesk.Revit.Creation
Imports Autodesk.Revit.DB.ExternalService
Imports Autodesk.Revit.DB.ExtensibleStorage
Imports Autodesk.Revit.DB.Events


Partial Public Class frm_mewMainUI

#Region "Declarations"


#End Region

#Region "Tree rebuild on search"

    ''' <summary>
    ''' Builds a hierarchy depth-first. Each search node whose keynote's KeynoteParant equals n's
    ''' name is attached under n, then every child of n is visited the same way. For example, if
    ''' searchNodes holds A (parent "Root") and B (parent A), a call on a node named "Root" attaches
    ''' A, and the recursion on A attaches B. A search node whose parent name matches no node
    ''' reached this way is never attached.
    ''' </summary>
    Private Sub getChildNodes(n As Object)


        For Each sn As Node In searchNodes

            Dim Knote As cl_kn_NextGenDoc


            ' Each search node's Tag must hold a cl_kn_NextGenDoc, since its parent name is read
            ' from it.
            Knote = sn.Tag

            If Knote.KeynoteParant = n.name Then


                ' Matches are tinted only while there is search text, so a rebuild with an empty
                ' box leaves nodes in their normal colour.
                If MaskedTextBoxAdv1.Text <> "" Then

                    colourSearchNode(sn, False)

                End If

                n.nodes.add(sn)
            End If

        Next


        ' This also walks children that n already had before this call, not only the ones just
        ' added.
        For Each sn As Node In n.nodes


            getChildNodes(sn)


        Next

    End Sub


#End Region

#Region "Rebuild Trees"

    ''' <summary>
    ''' Each call returns a new style object with grey text, so changing one node's style does not
    ''' affect another's.
    ''' </summary>
    Private Function nodeStyleHighligted() As ElementStyle

        Dim estyle = New ElementStyle

        estyle.Class = ""

        estyle.CornerType = eCornerType.Square

        estyle.Name = "ElementStyleRoot"

        estyle.TextColor = System.Drawing.SystemColors.GrayText

        Return estyle

    End Function

    ''' <summary>
    ''' True when the keynote tree holds a node whose name equals the string stored in n's Tag.
    ''' </summary>
    Private Function doesPNode(n As Node) As Boolean

        Dim pn As Node = AdvTree_KNTree.FindNodeByName(CStr(n.Tag))

        If pn Is Nothing Then
            Return False
        Else
            Return True
        End If

    End Function

    ''' <summary>
    ''' Clearing the search resets the tree to three bold top-level groups: the master keynotes, the
    ''' project keynotes and the tag family.
    ''' </summary>
    Private Sub MaskedTextBoxAdv1_ButtonClearClick(sender As Object, e As ComponentModel.CancelEventArgs)

        MaskedTextBoxAdv1.Text = ""

        AdvTree_KNTree.Nodes.Clear()

        Dim specRootNode As New Node
        specRootNode.Text = "Dortedex Keynotes"

        specRootNode.Style = nodeStyleBold

        specRootNode.ContextMenu = CMS_MSRMCMenu


        AdvTree_KNTree.Nodes.Add(specRootNode)

        ' The masterKNNode and UserKNNode fields keep the group nodes, so other code can reach
        ' them without searching the tree.
        masterKNNode = specRootNode

        ' An empty child makes the group show an expand marker, so the BeforeExpand handler runs
        ' when the user opens it.
        Dim specPlaceholder As New Node
        specRootNode.Nodes.Add(specPlaceholder)

        Dim projectNode As New Node
        projectNode.Text = txtFormater("Project Keynotes")

        projectNode.Style = nodeStyleBold

        projectNode.ContextMenu = CMS_LoadCustomKeynotes

        UserKNNode = projectNode

        AdvTree_KNTree.Nodes.Add(UserKNNode)

        Dim projectPlaceholder As New Node
        UserKNNode.nodes.add(projectPlaceholder)


        Dim tagGroupNode As New Node
        tagGroupNode.Text = "Dortedex Keynote Tag"

        tagGroupNode.Style = nodeStyleBold

        AdvTree_KNTree.Nodes.Add(tagGroupNode)

        Dim tagFamilyNode As New Node
        tagFamilyNode.Text = "Dortedex_KN_Tag.RFA"
        tagFamilyNode.Tooltip = "Drag and Drop to load and insert Sample Keynote Tag."

        ' Pressing the mouse on the tag family node calls KNTagNodeMouseDown, which supports the
        ' drag-and-drop named in the tooltip.
        AddHandler tagFamilyNode.NodeMouseDown, AddressOf KNTagNodeMouseDown
        tagGroupNode.Nodes.Add(tagFamilyNode)


        AdvTree_KNTree.CollapseAll()

        ' Removing the handler before adding it keeps exactly one subscription, however many times
        ' the clear button is pressed.
        RemoveHandler AdvTree_KNTree.BeforeExpand, AddressOf KN_Tree_BeforeExpand
        AddHandler AdvTree_KNTree.BeforeExpand, AddressOf KN_Tree_BeforeExpand

    End Sub

#End Region

#Region "Timers to clear search field"

    ''' <summary>
    ''' Debounces the search. From the third character on, each keystroke restarts Tmr_Search, so it
    ''' fires only after typing pauses. Dropping back to two characters or fewer cancels a pending
    ''' search, for example when "abc" is edited back to "ab".
    ''' </summary>
    Private Sub MaskedTextBoxAdv1_TextChanged(sender As Object, e As EventArgs)

        If MaskedTextBoxAdv1.Text.Length > 2 Then
            Tmr_Search.Stop()
            Tmr_Search.Start()
        Else
            Tmr_Search.Stop()
        End If

    End Sub

#End Region


#Region "Ribbon Controls"


    Private Sub ButtonItem3_Click(sender As Object, e As EventArgs)

        Dim settingsForm As New frm_settings
        settingsForm.ShowDialog()

        Return

    End Sub

    Private Sub ButtonItem2_Click(sender As Object, e As EventArgs)

        ' When showErrorDialog(1) returns false, the dockable pane is hidden and nothing else
        ' runs.
        If Not showErrorDialog(1) Then

            formapp.GetDockablePane(SharedVars.docPaneID).Hide()

            Exit Sub

        End If

        Dim n As Node

        Try

            If AdvTree_KNTree.SelectedNodes.Count = 0 Then

                Exit Sub

            End If

        Catch ex As Exception

        End Try

        n = AdvTree_KNTree.SelectedNode

        If Not n Is Nothing Then

            If n.FullPath.ToLower.StartsWith("project keynotes") Then

            End If

        End If

    End Sub

#End Region

#Region "Keynote Label Refresh"


    ''' <summary>
    ''' Works as a one-shot timer. Once SharedBol is set it stops itself, then shows the name of the
    ''' project's keynote table resource. Every ".txt" is removed from that name, so "Office.txt" is
    ''' shown as "Office".
    ''' </summary>
    Private Sub Timer_EKNRefresh_Tick(sender As Object, e As EventArgs) Handles Timer_EKNRefresh.Tick

        If SharedVars.SharedBol Then

            Timer_EKNRefresh.Stop()

            Dim KT As KeynoteTable = KeynoteTable.GetKeynoteTable(SharedVars.formdoc)

            Dim KTP As ExternalResourceReference = KT.GetExternalResourceReference(ExternalResourceTypes.BuiltInExternalResourceTypes.KeynoteTable)

            Me.LabelX1.Text = KTP.GetResourceShortDisplayName.Replace(".txt", "")
        End If

    End Sub

#End Region

#Region "Form and tree events"

    ''' <summary>
    ''' Cancelling every expand keeps this tree's nodes collapsed.
    ''' </summary>
    Private Sub AdvTree3_BeforeExpand_1(sender As Object, e As DevComponents.AdvTree.AdvTreeNodeCancelEventArgs)

        e.Cancel = True

    End Sub

    Private Sub frm_mewMainUI_MaximizedBoundsChanged(sender As Object, e As EventArgs) Handles Me.MaximizedBoundsChanged

    End Sub

    ''' <summary>
    ''' For any Revit version other than "2019", each resize snaps the form back to the width and
    ''' height stored in SharedVars. Setting them again from the nested SizeChanged event writes the
    ''' same values, so the change settles.
    ''' </summary>
    Private Sub frm_mewMainUI_SizeChanged(sender As Object, e As EventArgs) Handles Me.SizeChanged

        Try

            If SharedVars.revitVer <> "2019" Then

                Me.Width = SharedVars.WPFWidth
                Me.Height = SharedVars.WPFHeight

            End If

        Catch ex As Exception

            Logger(ex.Message.ToString & vbCrLf & ex.StackTrace.ToString)

        End Try

    End Sub

    Private Sub SPlitBtn_Host_Refresh_Click(sender As Object, e As EventArgs)

    End Sub

    Private Sub SPlitBtn_Host_LostFocus(sender As Object, e As EventArgs)

        MsgBox("Lost focus")

    End Sub

    ''' <summary>
    ''' A Ctrl double-click places the selected keynote, and a Shift double-click places it in edit
    ''' mode. Both hand the node's name, its Tag and its parent's Tag through SharedVars, then raise
    ''' the placement external event. If both keys are held, both blocks run in turn.
    ''' </summary>
    Private Sub AdvTree_KNTree_NodeDoubleClick(sender As Object, e As DevComponents.AdvTree.TreeNodeMouseEventArgs)

        If My.Computer.Keyboard.CtrlKeyDown Then

            Dim tree As DevComponents.AdvTree.AdvTree = CType(sender, DevComponents.AdvTree.AdvTree)
            Dim selNode As Node = tree.SelectedNode
            ' A double-clicked top-level node has no parent, so it sends no parent Tag.
            Dim pNode As Node = selNode.Parent

            SharedVars.SharedDroppedKeyValue = selNode.Name
            SharedVars.SharedDroppedGUIDValue = CStr(selNode.Tag)
            SharedVars.SharedDroppedWS_GUIDValue = If(pNode Is Nothing, Nothing, CStr(pNode.Tag))

            SharedVars.handlerPlaceKeynote.selNode = selNode
            SharedVars.handlerPlaceKeynote.pNode = pNode
            SharedVars.handlerPlaceKeynote.editMode = False

            SharedVars.ExEventPlaceKeynote.Raise()

        End If

        If My.Computer.Keyboard.ShiftKeyDown Then

            Dim tree As DevComponents.AdvTree.AdvTree = CType(sender, DevComponents.AdvTree.AdvTree)
            Dim selNode As Node = tree.SelectedNode
            Dim pNode As Node = selNode.Parent

            SharedVars.SharedDroppedKeyValue = selNode.Name
            SharedVars.SharedDroppedGUIDValue = CStr(selNode.Tag)
            SharedVars.SharedDroppedWS_GUIDValue = If(pNode Is Nothing, Nothing, CStr(pNode.Tag))

            SharedVars.handlerPlaceKeynote.selNode = selNode
            SharedVars.handlerPlaceKeynote.pNode = pNode
            SharedVars.handlerPlaceKeynote.editMode = True

            SharedVars.ExEventPlaceKeynote.Raise()

        End If

    End Sub

#End Region

#Region "Export Keynotes"

    ''' <summary>
    ''' Writes one line per live keynote: number, tab, text, then a tab and the parent when the
    ''' parent is not "Root". Rows whose status is "DuplicateWS" and deleted rows are skipped. A
    ''' keynote "A1" with text "Wall" under parent "A" gives "A1&lt;tab&gt;Wall&lt;tab&gt;A".
    ''' </summary>
    Private Sub SplitButtonExportText_Click(sender As Object, e As EventArgs) Handles SplitButtonExportText.Click

        Dim sfd As New Microsoft.Win32.SaveFileDialog
        sfd.Filter = "Txt Files (*.txt)|*.txt"
        sfd.Title = "Select Path and name to Export Keynote File."

        ' This is the WPF dialog, whose ShowDialog returns a nullable Boolean, so .Value reads the
        ' user's choice.
        Dim result As Boolean = sfd.ShowDialog().Value

        Dim filePath As String = Nothing

        If result Then

            filePath = sfd.FileName

            ' The check ignores case, so "Notes.TXT" is kept as it is and "Notes" becomes
            ' "Notes.txt".
            If Not filePath.ToLower.EndsWith(".txt") Then
                filePath &= ".txt"
            End If

        Else

            Return

        End If

        ' A file held open elsewhere, such as the last export still open in Excel, is reported.
        Try
            ' Passing False to the writer overwrites any existing file instead of appending to it.
            Dim sw As New System.IO.StreamWriter(filePath, False)

            For Each kn As cl_kn_NextGenDoc In SharedVars.kn_NextGenDoc

                If kn.KeynoteStatus <> "DuplicateWS" Then

                    If Not kn.KeynoteDeleted Then

                        If kn.KeynoteParant = "Root" Then
                            sw.WriteLine(kn.KeynoteNo & vbTab & kn.KeynoteText)
                        Else
                            sw.WriteLine(kn.KeynoteNo & vbTab & kn.KeynoteText & vbTab & kn.KeynoteParant)
                        End If

                    End If

                End If

            Next

            ' The writer is closed before the file is opened in the default program, so all lines
            ' are flushed and the file is released first.
            sw.Close()

            Process.Start(filePath)
        Catch ex As Exception
            shared_Error.errorReport(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Writes exactly the same tab-delimited text as the text export, only under an ".xls" name,
    ''' which lets a spreadsheet program open it.
    ''' </summary>
    Private Sub SplitButtonExportExcel_Click(sender As Object, e As EventArgs) Handles SplitButtonExportExcel.Click

        Dim sfd As New Microsoft.Win32.SaveFileDialog
        sfd.Filter = "Excel Files (*.xls)|*.xls"
        sfd.Title = "Select Path and name to Export Keynote File."

        Dim result As Boolean = sfd.ShowDialog().Value

        Dim filePath As String = Nothing

        If result Then

            filePath = sfd.FileName

            If Not filePath.ToLower.EndsWith(".xls") Then
                filePath &= ".xls"
            End If

        Else

            Return

        End If

        Try
            Dim sw As New System.IO.StreamWriter(filePath, False)

            For Each kn As cl_kn_NextGenDoc In SharedVars.kn_NextGenDoc

                If kn.KeynoteStatus <> "DuplicateWS" Then

                    If Not kn.KeynoteDeleted Then

                        If kn.KeynoteParant = "Root" Then
                            sw.WriteLine(kn.KeynoteNo & vbTab & kn.KeynoteText)
                        Else
                            sw.WriteLine(kn.KeynoteNo & vbTab & kn.KeynoteText & vbTab & kn.KeynoteParant)
                        End If

                    End If

                End If

            Next

            sw.Close()

            Process.Start(filePath)
        Catch ex As Exception
            shared_Error.errorReport(ex)
        End Try

    End Sub

#End Region


#Region "Reload KT and elements"

    ''' <summary>
    ''' Runs a two-step reload through the external event. First it asks for "getMKElements" and
    ''' waits, checking SharedBol every 100 ms until it is cleared. This loop has no time limit and
    ''' blocks the calling thread. Only if that step reports wasReloadSucessfull does it ask for
    ''' "reloadResource", and it does not wait for that second step to finish.
    ''' </summary>
    Private Sub reloadKNTable()

        Logger("In reload KN table")

        progressMessageTxt = "Checking exisiting Elements in Revit."

        ' Progress is reported through BackgroundWorker1, so the message set just above reaches
        ' the form through the worker's progress event.
        BackgroundWorker1.ReportProgress(0)

        SharedVars.SharedBol = True

        handler.bttonClick = "getMKElements"

        ExEvent.Raise()

        Dim ts As Integer = 0

        While SharedVars.SharedBol

            System.Threading.Thread.Sleep(100)

            ts += 1

        End While

        Logger("Past getMKElements")

        Logger("wasReloadSucessfull = " & SharedVars.wasReloadSucessfull.ToString)

        If SharedVars.wasReloadSucessfull Then

            ' During a document open, the suppressor process is stopped and autoCloseDialog is
            ' given two button captions. The first is the Revit version name with each space
            ' turned into "|", so "Autodesk Revit 2022" becomes "Autodesk|Revit|2022".
            If SharedVars.isDocOpening Then

                killSuppressProcess()

                SharedVars.isDocOpening = False

                Dim btnList As New List(Of String)

                Dim versionName = SharedCode.get_cDoc.Application.VersionName

                versionName = versionName.Replace(" ", "|")

                btnList.Add(versionName)

                btnList.Add("&Cancel")

                autoCloseDialog(btnList, True)

            End If

            Logger("past kill suppressor")

            progressMessageTxt = "Reloading Revit Keynote Table."

            BackgroundWorker1.ReportProgress(0)

            SharedVars.SharedBol = True

            handler.bttonClick = "reloadResource"

            ExEvent.Raise()

            Logger("Finished loop reload & reconcile")

        End If

        Logger("finished reconciling elements.")

        ' Me.Invoke runs setBackColour on the form's own thread, because this method runs on the
        ' worker's thread.
        Me.Invoke(Sub() setBackColour())

    End Sub

#End Region

#Region "Tab Changes"
    Private Sub SuperTabItem1_Click(sender As Object, e As EventArgs) Handles SuperTabItem1.Click

        tab1Click()

    End Sub

    ''' <summary>
    ''' Hides Bar1 and places the tab control at y = 28 scaled by LabelX1's height over 28. A 42 px
    ''' label gives a factor of 1.5, so y = 42. It then starts background job 0, unless no user name
    ''' is set and the settings form returns false, or the worker is already busy.
    ''' </summary>
    Private Sub tab1Click()

        Timer_RefreshCheck.Stop()

        Bar1.Visible = False

        Dim locationModifier As Double

        locationModifier = Me.LabelX1.Size.Height / 28

        Me.SuperTabControl1.Location = New System.Drawing.Point(2, 28 * locationModifier)

        ResizeControls()

        ' Both branches do the same thing: they show the specification document name whenever
        ' readPGUIDData finds a GUID, and otherwise leave the label unchanged.
        If Me.LabelX1.Text = "Project Unassigned to Specification" Then
            Dim specDocName = ""
            Dim specGUID = readPGUIDData(specDocName)

            If specGUID IsNot Nothing Then

                Me.LabelX1.Text = specDocName

            End If

        Else


            Dim specDocName = ""
            Dim specGUID = readPGUIDData(specDocName)

            If specGUID IsNot Nothing Then

                Me.LabelX1.Text = specDocName

            End If
        End If


        If My.Settings.sUserName = "" Then
            Dim settingsForm As New frm_settings

            If Not settingsForm.run Then
                Return
            End If

        End If

        If BackgroundWorker1.IsBusy = False Then
            BGWType = 0
            BackgroundWorker1.RunWorkerAsync()
        End If

    End Sub

    Private Sub SuperTabItem2_Click(sender As Object, e As EventArgs) Handles SuperTabItem2.Click

        tab2Click(False, False)

    End Sub

    ''' <summary>
    ''' Shows Bar1, so the tab control sits lower, at 56 times the label-height factor. It restarts
    ''' Timer_RefreshCheck, which the other tab handlers stop.
    ''' </summary>
    Private Sub tab2Click(expand As Boolean, forceRefresh As Boolean)

        Timer_RefreshCheck.Stop()
        Timer_RefreshCheck.Start()

        Bar1.Visible = True

        Dim locationModifier As Double
        locationModifier = Me.LabelX1.Size.Height / 28
        Me.SuperTabControl1.Location = New System.Drawing.Point(2, 56 * locationModifier)

        ResizeControls()

        Dim specDocName = ""
        Dim specGUID = readPGUIDData(specDocName)

        If specGUID IsNot Nothing Then

            Me.LabelX1.Text = specDocName

        End If

        ' When expand is set, the expanded nodes are recorded before the tree is cleared. This
        ' forces a rebuild, after which refreshCurrentlyExpandedNodes reopens them.
        If expand Then

            getExpandedNodes()

            AdvTree_KNTree.Nodes.Clear()

        End If

        ' An empty tree is always rebuilt. A populated tree is rebuilt only when forceRefresh is
        ' true.
        If AdvTree_KNTree.Nodes.Count = 0 Then

            Try

                refreshKBPalletteNew()
                If expand Then

                    refreshCurrentlyExpandedNodes()

                End If

            Catch ex As Exception

                shared_Error.errorReport(ex)

            End Try

        Else

            If forceRefresh Then

                refreshKBPalletteNew()

            End If

        End If

    End Sub

    ''' <summary>
    ''' Hovering over the label re-reads the specification name, so the label catches up if the
    ''' project was assigned after it was last drawn.
    ''' </summary>
    Private Sub LabelX1_MouseEnter(sender As Object, e As EventArgs) Handles LabelX1.MouseEnter


        If Me.LabelX1.Text = "Project Unassigned to Specification" Then
            Dim specDocName = ""
            Dim specGUID = readPGUIDData(specDocName)

            If specGUID IsNot Nothing Then
                Dim specDocName2 = ""
                Dim specGUID2 = readPGUIDData(specDocName2)

                Me.LabelX1.Text = specDocName2

            End If

        Else


            Dim specDocName = ""
            Dim specGUID = readPGUIDData(specDocName)

            If specGUID IsNot Nothing Then
                Dim specDocName2 = ""
                Dim specGUID2 = readPGUIDData(specDocName2)

                Me.LabelX1.Text = specDocName2

            End If

        End If


    End Sub


    Private Sub LabelX1_SizeChanged(sender As Object, e As EventArgs) Handles LabelX1.SizeChanged

        ResizeControls()

    End Sub

    Private Sub SuperTabItem3_Click(sender As Object, e As EventArgs) Handles SuperTabItem3.Click

        Bar1.Visible = False

        Dim locationModifier As Double
        locationModifier = Me.LabelX1.Size.Height / 28
        Me.SuperTabControl1.Location = New System.Drawing.Point(2, 28 * locationModifier)

        ResizeControls()

    End Sub

    Private Sub SuperTabItem4_Click(sender As Object, e As EventArgs) Handles SuperTabItem4.Click

        Bar1.Visible = False

        Dim locationModifier As Double
        locationModifier = Me.LabelX1.Size.Height / 28
        Me.SuperTabControl1.Location = New System.Drawing.Point(2, 28 * locationModifier)

        ResizeControls()

    End Sub

    Private Sub SuperTabItem5_Click(sender As Object, e As EventArgs) Handles SuperTabItem5.Click

        Bar1.Visible = False

        Dim locationModifier As Double
        locationModifier = Me.LabelX1.Size.Height / 28
        Me.SuperTabControl1.Location = New System.Drawing.Point(2, 28 * locationModifier)

        ResizeControls()

    End Sub

    Private Sub BottomPLaceholder_SizeChanged(sender As Object, e As EventArgs) Handles BottomPLaceholder.SizeChanged

        ResizeControls()

    End Sub

    Private Sub BottomPLaceholder_LocationChanged(sender As Object, e As EventArgs) Handles BottomPLaceholder.LocationChanged

        ResizeControls()

    End Sub

    ''' <summary>
    ''' Places the progress bar 8 px above BottomPLaceholder and stretches the tab control down to 6
    ''' px above the bar. With the placeholder at Y 500 and the tab control at Y 28, the bar sits at
    ''' Y 492 and the tab control is 492 − 6 − 28 = 458 px tall.
    ''' </summary>
    Public Sub ResizeControls()

        ProgressBarX1.Location = New System.Drawing.Point(Me.BottomPLaceholder.Location.X + 2, Me.BottomPLaceholder.Location.Y - 8)
        ProgressBarX1.Width = Me.AdvTree_SpecList.Width

        SuperTabControl1.Height = ProgressBarX1.Location.Y - 6 - SuperTabControl1.Location.Y
        SuperTabControl1.Width = LabelX1.Width - 4

    End Sub

#End Region

#Region "Revit Sync status log."

    ''' <summary>
    ''' Clicking the progress bar explains the state recorded in wasReloadSucessfull. When out of
    ''' sync, the message adds who owns the keynote table, but only if worksharing reports it as
    ''' owned by another user.
    ''' </summary>
    Private Sub ProgressBarX1_MouseClick(sender As Object, e As MouseEventArgs) Handles ProgressBarX1.MouseClick
        If wasReloadSucessfull Then
            Dim mg = MessageBox.Show("MasterKey and NextGen2 are in sync and linked sucessfully with each other.", "MasterKey Status.", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Else
            Dim KT As KeynoteTable = KeynoteTable.GetKeynoteTable(SharedCode.get_cDoc())
            Dim usrName = ""
            ' GetCheckoutStatus fills usrName with the user who holds the keynote table, and that
            ' name is shown below when the status says another user holds it.
            Dim checkoutState As CheckoutStatus = WorksharingUtils.GetCheckoutStatus(formapp.ActiveUIDocument.Document, KT.Id, usrName)

            Dim msg1 = "The MasterKey Addin and NextGen2 server are currently out of synchronisation and you may note that parts of the Revit and MasterKey keynotes do not current match." & vbCrLf & vbCrLf &
            If(checkoutState = CheckoutStatus.OwnedByOtherUser, "This is because user – " & usrName & " currently owns the central model keynote table and other team members cannot write to it until it is released." & vbCrLf & vbCrLf, "") &
            "However, MasterKey continues to allow you to add, edit and place keynotes as it will save your changes and then update them to the project models and drawing views when you complete a save to central." & vbCrLf & vbCrLf &
            "Please save to central at regular intervals to safeguard your work."

            Dim mg = MessageBox.Show(msg1, "MasterKey Status.", MessageBoxButtons.OK, MessageBoxIcon.Information)

        End If
    End Sub

#End Region


End Class
