' Handles the keynote tree's context menu, hover tooltips, link-status message and manual reload
' for the main form, and adds two IComparer classes for sorting. Reinstating a keynote strips the
' strike-through markup from the node, swaps its Tag for an undeleted copy and hands the edited
' cell to BackgroundWorker1 with BGWType 3. Hovering over a node starts tooltipDisplayDelay, and
' its Tick shows the tooltip provider held in the node's Tag. m_LastMouseOverNode records which
' tooltip to hide next. The manual reload raises the external event, downloads keynotes for the
' stored project GUID, rebuilds the palette around the expanded nodes, and then reloads the Revit
' keynote table.
Imports DevComponents.AdvTree
Imports Autodesk.Revit.DB.Plumbing
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.Events
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.UI.Events
Imports System.IO.File
Imports System.IO.Path
Imports System.Threading
Imports System.Windows.Forms
Imports DevComponents.DotNetBar
Imports System.Collections.Generic
Imports System.Data.OleDb
Imports System.ComponentModel

Imports System.Runtime.CompilerServices
Imports Autodesk.Revit.DB.ExternalService
Imports Autodesk.Revit.DB.Visual
Imports System.Runtime.InteropServices
Imports System.Text.RegularExpressions
Imports DevComponents.DotNetBar.SuperGrid


Partial Public Class frm_mewMainUI

    ''' <summary>
    ''' Reinstates a keynote marked deleted. It needs a connection, removes the strike-through
    ''' markup from cells 1 and 2, and drops the fourth cell, which CMS_KeynoteOP_Opening reads as
    ''' the deleted state.
    ''' </summary>
    Private Sub ReinstateToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ReinstateToolStripMenuItem.Click
        ' When the cached flag says offline, the connection is tested again. Success restores the
        ' flag and restarts Timer_RefreshCheck. Failure ends the handler before the node is
        ' touched.
        If internetConnectionAvaiable = False Then
            If IsConnectionAvailable() = False Then
                Exit Sub
            Else
                internetConnectionAvaiable = True
                Timer_RefreshCheck.Start()
            End If
        End If

        Dim selNode As DevComponents.AdvTree.Node = AdvTree_KNTree.SelectedNode
        If selNode Is Nothing Then Exit Sub

        ' Only these exact markup strings are removed. Cell 2's opening tag includes a " - "
        ' separator that cell 1's tag lacks, so each cell needs its own Replace pair.
        selNode.Cells(2).Text = selNode.Cells(2).Text.Replace("<font color='silver'><i><strike> - ", "")
        selNode.Cells(2).Text = selNode.Cells(2).Text.Replace("</strike></i></font>", "")
        selNode.Cells(1).Text = selNode.Cells(1).Text.Replace("<font color='silver'><i><strike>", "")
        selNode.Cells(1).Text = selNode.Cells(1).Text.Replace("</strike></i></font>", "")


        ' The old Tag is not changed. A new object is built, and only these six values are copied
        ' into it, with KeynoteDeleted forced to False.
        Dim oldKeyInfo As cl_kn_NextGenDoc = selNode.Tag
        Dim newkeyInfo As New cl_kn_NextGenDoc With {
                .KeynoteDeleted = False,
                .KeynoteGUID = oldKeyInfo.KeynoteGUID,
                .KeynoteNo = oldKeyInfo.KeynoteNo,
                .KeynoteParant = oldKeyInfo.KeynoteParant,
                .KeynoteText = oldKeyInfo.KeynoteText,
                .KeynoteType = oldKeyInfo.KeynoteType
                }

        selNode.Tag = newkeyInfo

        ' The deleted state is cleared first, and then cell 3 is removed. This leaves three cells,
        ' which the context menu treats as a live keynote.
        setNodeInfoDeleted(selNode, False)
        selNode.Cells.Remove(selNode.Cells(3))
        ' The worker is started only when it is idle; a running job keeps its cell, GUID and type.
        If Not BackgroundWorker1.IsBusy Then
            ' editedCell, editedCellGUID and BGWType are shared fields that the background job
            ' reads. They are set just before RunWorkerAsync, so they describe this request.
            editedCell = selNode.Cells(2)
            editedCellGUID = newkeyInfo.KeynoteGUID
            BGWType = 3
            BackgroundWorker1.RunWorkerAsync()
        End If

    End Sub

    Private Sub ToolStripMenuItem4_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItem4.Click
        ' The project list is reloaded with getProjectListFromNextGen(False) before tab1Click
        ' runs.
        Call getProjectListFromNextGen(False)
        Call tab1Click()

    End Sub

    ''' <summary>
    ''' Sets which menu items are enabled, based on the selected node's cells. The menu is never
    ''' cancelled. With no selection, the items keep their previous state.
    ''' </summary>
    Private Sub CMS_KeynoteOP_Opening(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles CMS_KeynoteOP.Opening

        Dim selNode As DevComponents.AdvTree.Node = AdvTree_KNTree.SelectedNode
        If selNode Is Nothing Then Exit Sub

        Try

            ' When cell 1 starts with this font colour, all three items are disabled and the
            ' handler ends, skipping the cell-count rule. If reading the cell throws, the error is
            ' swallowed and the count rule decides.
            If selNode.Cells(1).Text.StartsWith("<font color=""#FC973D") Then
                ReinstateToolStripMenuItem.Enabled = False
                DeleteToolStripMenuItem.Enabled = False
                ToolStripMenuItem3.Enabled = False
                Exit Sub
            End If

        Catch ex As Exception

        End Try


        ' Three cells means a live keynote, so Delete and ToolStripMenuItem3 are enabled. Any
        ' other count, such as the four cells of a deleted node, enables only Reinstate.
        If selNode.Cells.Count = 3 Then
            ReinstateToolStripMenuItem.Enabled = False
            DeleteToolStripMenuItem.Enabled = True
            ToolStripMenuItem3.Enabled = True
        Else
            ReinstateToolStripMenuItem.Enabled = True
            DeleteToolStripMenuItem.Enabled = False
            ToolStripMenuItem3.Enabled = False
        End If
    End Sub

    Private Sub Btn_Linked_Click(sender As Object, e As EventArgs) Handles Btn_Linked.Click
        Dim myMessage As DialogResult

        ' This flag is set True by the manual reload in ButtonItem2_Click_1 when its download succeeds.
        If wasReloadSucessfull Then

            myMessage = MessageBox.Show("MasterKey and NextGen2 are in sync and linked sucessfully with each other.",
            "MasterKey Status.", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Else

            ''need to check if a user has worksharing ownership 'KeynoteTable' then inform user who owns it

            Dim ktbl As KeynoteTable = KeynoteTable.GetKeynoteTable(get_cDoc())
            Dim userName As String = ""
            ' Fills userName with the user who holds the keynote table element; the message below
            ' names that user only when the status says another user holds it.
            Dim status As CheckoutStatus = WorksharingUtils.GetCheckoutStatus(formapp.ActiveUIDocument.Document, ktbl.Id, userName)

            ' The owner sentence is added only for OwnedByOtherUser. For any other status the If
            ' yields an empty string, and the text runs straight from the first paragraph to the
            ' save advice.
            Dim outOfSyncMessage As String = "The MasterKey Addin and NextGen2 server are currently out of synchronisation and you may note that parts of the Revit and MasterKey keynotes do not current match." +
                vbCrLf + vbCrLf +
                If(status = CheckoutStatus.OwnedByOtherUser, "This is because user – " + userName + " currently owns the central model keynote table and other team members cannot write to it until it is released." +
                vbCrLf + vbCrLf, "") +
                "However, MasterKey continues to allow you to add, edit and place keynotes as it will save your changes and then update them to the project models and drawing views when you complete a save to central." +
                vbCrLf + vbCrLf +
                "Please save to central at regular intervals to safeguard your work."

            myMessage = MessageBox.Show(outOfSyncMessage,
            "MasterKey Status.", MessageBoxButtons.OK, MessageBoxIcon.Information)

        End If
    End Sub

    Private Sub AdvTree_KNTree_MouseMove(sender As Object, e As MouseEventArgs) Handles AdvTree_KNTree.MouseMove
        Try
            Dim node As DevComponents.AdvTree.Node = AdvTree_KNTree.GetNodeAt(e.X, e.Y)

            ' Moving within the same node returns here, so the delay is not restarted on every
            ' mouse move. Moving onto empty space hides the tooltip and leaves m_LastMouseOverNode
            ' as Nothing, so a pending tick shows nothing.
            If node Is m_LastMouseOverNode Then Return
            HideNodeTooltip()

            If node IsNot Nothing Then
                m_LastMouseOverNode = node
                ' The tooltip appears only after the timer interval, in tooltipDisplayDelay_Tick,
                ' not here.
                tooltipDisplayDelay.Start()
            End If
        Catch ex As Exception

        End Try


    End Sub

    ''' <summary>
    ''' The tooltip provider lives on the node's Tag. Clearing m_LastMouseOverNode makes the next
    ''' hovered node count as new. If the Tag is not a cl_kn_NextGenDoc, the exception is swallowed
    ''' and the field stays set.
    ''' </summary>
    Private Sub HideNodeTooltip()
        Try
            If m_LastMouseOverNode IsNot Nothing Then
                Dim keyInfo As cl_kn_NextGenDoc = m_LastMouseOverNode.Tag
                keyInfo.superToolTipProv.Hide()
                m_LastMouseOverNode = Nothing
            End If
        Catch ex As Exception

        End Try

    End Sub

    Private Sub tooltipDisplayDelay_Tick(sender As Object, e As EventArgs) Handles tooltipDisplayDelay.Tick

        ' The timer is stopped first, so each hover shows its tooltip once instead of on every
        ' interval.
        tooltipDisplayDelay.Stop()
        Try
            If m_LastMouseOverNode IsNot Nothing Then ShowNodeTooltip(m_LastMouseOverNode)
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Shows the provider stored on the node's Tag and records the node, so that HideNodeTooltip
    ''' later hides this same tooltip. Any exception is ignored.
    ''' </summary>
    Private Sub ShowNodeTooltip(ByVal node As DevComponents.AdvTree.Node)
        Try
            If node Is Nothing Then Return
            Dim keyInfo As cl_kn_NextGenDoc = node.Tag

            keyInfo.superToolTipProv.Show()
            m_LastMouseOverNode = node

        Catch ex As Exception
        End Try

    End Sub

    Private Sub AdvTree_KNTree_MouseLeave(sender As Object, e As EventArgs) Handles AdvTree_KNTree.MouseLeave
        'Hide the tooltip when mouse leaves the tree
        HideNodeTooltip()
        ' HideNodeTooltip has already cleared the node, so a later tick would show nothing.
        ' Stopping the timer avoids the tick altogether.
        tooltipDisplayDelay.Stop()
    End Sub

    Private Sub SuperTooltip1_MarkupLinkClick(sender As Object, e As DevComponents.DotNetBar.MarkupLinkClickEventArgs) Handles SuperTooltip1.MarkupLinkClick
        MsgBox("Clicked")
    End Sub

    Private Sub Node2_NodeClick(sender As System.Object, e As System.EventArgs) Handles Node2.NodeClick
        ' Node2 and Node39 to Node42 each pass a fixed web address to Process.Start, which opens
        ' it with the system's default handler.
        System.Diagnostics.Process.Start("https://www.building.govt.nz/building-code-compliance/c-protection-from-fire/c2-prevention-of-fire-occurring/")
    End Sub


    Private Sub Node39_NodeClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Node39.NodeClick
        System.Diagnostics.Process.Start("https://www.building.govt.nz/building-code-compliance/c-protection-from-fire/c3-fire-affecting-areas-beyond-the-source/")
    End Sub

    Private Sub Node40_NodeClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Node40.NodeClick
        System.Diagnostics.Process.Start("https://www.building.govt.nz/building-code-compliance/c-protection-from-fire/c4-movement-to-a-place-of-safety/")
    End Sub


    Private Sub Node41_NodeClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Node41.NodeClick
        System.Diagnostics.Process.Start("https://www.building.govt.nz/building-code-compliance/c-protection-from-fire/c5-access-and-safety-for-firefighting-operations/")
    End Sub

    Private Sub Node42_NodeClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Node42.NodeClick
        System.Diagnostics.Process.Start("https://www.building.govt.nz/building-code-compliance/c-protection-from-fire/c6-structural-stability/")
    End Sub


    ''' <summary>
    ''' Manual reload. It sets NewReconcileClicked, which is cleared again below if the download
    ''' fails.
    ''' </summary>
    Private Sub ButtonItem2_Click_1(sender As System.Object, e As System.EventArgs) Handles ButtonItem2.Click

        NewReconcileClicked = True
        Logger("New Reconcile button clicked.")
        isRevitIdol = False
        handler.bttonClick = "isRevitIdol"
        ' Raise only queues the request, and Revit runs the handler later. handler.bttonClick
        ' tells the handler which request this is, and the code below carries on without waiting.
        ExEvent.Raise()


        getProjectListFromNextGen(False)
        manRefreshBtnClick = True
        ' The flag is reset first, so Btn_Linked_Click reports out of sync unless this download
        ' succeeds.
        wasReloadSucessfull = False
        Dim projGUID As String
        Dim pgName As String = ""
        ' readPGUIDData returns the project GUID and fills pgName by reference. A Nothing GUID
        ' skips the download.
        projGUID = readPGUIDData(pgName)
        Logger("Project guid => " + projGUID)
        If projGUID IsNot Nothing Then
            'download project data
            If downloadNextGenProjectKN(projGUID) Then
                'if it doenst crash
                Logger("Downloaded Project")
                wasReloadSucessfull = True
                ' The keynote collection is cleared and replaced only after a successful download,
                ' so a failed download keeps the previous keynotes.
                kn_NextGenDoc.Clear()

                kn_NextGenDoc = get_KN_NextGenDoc(projGUID)

            End If
        End If
        ' With no download the job below doesn't reconcile, so no later reconcile takes this click.
        If Not wasReloadSucessfull Then NewReconcileClicked = False
        ' The expanded nodes are captured before refreshKBPalletteNew and passed to
        ' refreshCurrentlyExpandedNodes after it. These steps run whether or not the download
        ' succeeded.
        getExpandedNodes()
        Logger("Finished getting expanded nodes.")
        refreshKBPalletteNew()
        Logger("Finished refresh KB Pallette.")
        refreshCurrentlyExpandedNodes()
        reloadrevitKNTable()

    End Sub

End Class

''' <summary>
''' Orders tree nodes by their Text using the culture-sensitive String.Compare. Both arguments must
''' be Node, or DirectCast throws.
''' </summary>
Public Class NodeSorter
    Implements IComparer
    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
        Dim tx As DevComponents.AdvTree.Node = DirectCast(x, DevComponents.AdvTree.Node)
        Dim ty As DevComponents.AdvTree.Node = DirectCast(y, DevComponents.AdvTree.Node)

        Return String.Compare(tx.Text, ty.Text)
    End Function
End Class


''' <summary>
''' Compares strings chunk by chunk, so runs of digits compare by value. For example, "A2" sorts
''' before "A10", which a plain string compare would reverse.
''' </summary>
Public Class AlphanumComparator
    Implements IComparer

    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare

        Dim s1 As String = CType(x, String)

        ' In VB, comparing a string with Nothing is true for both Nothing and an empty string.
        ' Either of these compares equal to anything.
        If s1 = Nothing Then
            Return 0
        End If

        Dim s2 As String = CType(y, String)

        If s2 = Nothing Then
            Return 0
        End If

        Dim len1 As Integer = s1.Length
        Dim len2 As Integer = s2.Length
        Dim marker1 As Integer = 0
        Dim marker2 As Integer = 0

        ' Walk through two the strings with two markers.
        While (marker1 < len1) And (marker2 < len2)
            Dim ch1 As Char = s1(marker1)
            Dim ch2 As Char = s2(marker2)

            ' Some buffers we can build up characters in for each chunk.
            Dim space1(len1) As Char
            Dim loc1 As Integer = 0
            Dim space2(len2) As Char
            Dim loc2 As Integer = 0

            ' Walk through all following characters that are digits or
            ' characters in BOTH strings starting at the appropriate marker.
            ' Collect char arrays.
            Do
                ' The first character always starts the chunk. Later characters join it while
                ' their digit-ness matches the first character's, so "ab12" splits into "ab", then
                ' "12".
                space1(loc1) = ch1
                loc1 += 1
                marker1 += 1

                If marker1 < len1 Then
                    ch1 = s1(marker1)
                Else
                    ' At the end of the string, marker1 equals len1, which also ends the outer
                    ' While. Otherwise ch1 is left on the next chunk's first character.
                    Exit Do
                End If
            Loop While Char.IsDigit(ch1) = Char.IsDigit(space1(0))

            Do
                space2(loc2) = ch2
                loc2 += 1
                marker2 += 1

                If marker2 < len2 Then
                    ch2 = s2(marker2)
                Else
                    Exit Do
                End If
            Loop While Char.IsDigit(ch2) = Char.IsDigit(space2(0))

            ' If we have collected numbers, compare them numerically.
            ' Otherwise, if we have strings, compare them alphabetically.
            Dim str1 As New String(space1)
            Dim str2 As New String(space2)

            Dim result As Integer

            ' Numbers are compared only when both chunks start with a digit. A digit run above
            ' Integer.MaxValue makes Integer.Parse throw. Mixed chunks fall back to the
            ' culture-sensitive String.CompareTo.
            If Char.IsDigit(space1(0)) And Char.IsDigit(space2(0)) Then
                Dim thisNumericChunk As Integer = Integer.Parse(str1)
                Dim thatNumericChunk As Integer = Integer.Parse(str2)
                result = thisNumericChunk.CompareTo(thatNumericChunk)
            Else
                result = str1.CompareTo(str2)
            End If

            If result <> 0 Then
                Return result
            End If
        End While

        ' When no chunk differs, the shorter string sorts first, for example lengths 2 and 3 give
        ' -1.
        Return len1 - len2
    End Function

End Class
