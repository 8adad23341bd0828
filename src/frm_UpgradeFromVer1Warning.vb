' A modal choice dialog. run shows the form and returns True only after the connect button is
' pressed; the other button or closing the window returns False. The backup button exports the
' current document's keynote table to a text file and opens it.
Imports System.IO
Imports System.Windows.Forms
Imports Autodesk.Revit.DB
Imports Microsoft.Win32

Public Class frm_UpgradeFromVer1Warning

    Private Sub frm_UpgradeFromVer1Warning_Load(sender As Object, e As EventArgs) Handles MyBase.Load

    End Sub
    Dim returnRes As Boolean = False

    Public Function run() As Boolean

        Me.ShowDialog()
        Return returnRes
    End Function

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        returnRes = False
        Me.Close()
    End Sub

    Private Sub Btn_Connect2MK2_Click(sender As Object, e As EventArgs) Handles Btn_Connect2MK2.Click
        returnRes = True
        Me.Close()

    End Sub

    Private Sub Btn_Backup_Click(sender As Object, e As EventArgs) Handles Btn_Backup.Click
        Dim dialog As Microsoft.Win32.SaveFileDialog = New Microsoft.Win32.SaveFileDialog()
        dialog.Filter = "Txt Files (*.txt)|*.txt"
        dialog.Title = "Select Path and name to Export Keynote File."
        ' The WPF dialog returns a nullable Boolean. Cancelling returns without writing anything.
        Dim bResult As Boolean = dialog.ShowDialog().Value
        Dim filepath As String = Nothing

        Dim ExportFile As String = Nothing
        If bResult Then
            ExportFile = dialog.FileName
            ' Adds the extension when it is missing; e.g. "notes" becomes "notes.txt", while
            ' "Notes.TXT" is kept as it is.
            If Not ExportFile.ToLower.EndsWith(".txt") Then
                ExportFile = ExportFile & ".txt"
            End If
        Else
            Return
        End If


        ' False makes the writer overwrite an existing file rather than append to it.
        Dim outFile As StreamWriter = New StreamWriter(ExportFile, False)

        Dim knTable As KeynoteTable = KeynoteTable.GetKeynoteTable(SharedCode.get_cDoc())
        Dim knEntries As KeynoteEntries = knTable.GetKeyBasedTreeEntries()


        For Each kn As KeynoteEntry In knEntries
            ' One tab-separated line per entry: key, text, then parent key.
            outFile.WriteLine(kn.Key & vbTab & kn.KeynoteText & vbTab & kn.ParentKey)
        Next

        outFile.Close()
        ' Opens the exported file with the program the system associates with .txt files.
        System.Diagnostics.Process.Start(ExportFile)

    End Sub
End Class
