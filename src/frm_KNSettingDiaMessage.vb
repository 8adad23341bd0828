''' <summary>
''' Asks for the keynote file of the document (first-version keynote files): the user picks where
''' it is saved, and SharedVars.docKNPathLoc takes that path.
''' </summary>
Public Class frm_KNSettingDiaMessage
    Inherits System.Windows.Forms.Form

    Private ReadOnly Label1 As New Label With {.Location = New Point(12, 12), .Size = New Size(360, 40),
        .Text = "This document has no MasterKey keynote file yet. Select where its keynote file is to be saved."}
    Private WithEvents Btn_Select As New Button With {.Location = New Point(176, 60), .Size = New Size(120, 26), .Text = "Select Keynote File..."}
    Private ReadOnly Btn_Cancel As New Button With {.Location = New Point(302, 60), .Size = New Size(70, 26), .Text = "Cancel", .DialogResult = DialogResult.Cancel}

    Public Sub New()
        Text = "MasterKey Keynote File"
        ClientSize = New Size(384, 98)
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        StartPosition = FormStartPosition.CenterScreen
        CancelButton = Btn_Cancel
        Controls.AddRange({Label1, Btn_Select, Btn_Cancel})
    End Sub

    ''' <summary>
    ''' Shows the dialog; True once a keynote file path was chosen (in SharedVars.docKNPathLoc).
    ''' </summary>
    Public Function runDialog() As Boolean
        Return ShowDialog() = DialogResult.OK
    End Function

    Private Sub Btn_Select_Click(sender As Object, e As EventArgs) Handles Btn_Select.Click
        Using sfd As New SaveFileDialog
            sfd.Filter = "Txt Files (*.txt)|*.txt"
            sfd.Title = "Select Path and name of the Keynote File."
            If sfd.ShowDialog(Me) = DialogResult.OK Then
                SharedVars.docKNPathLoc = sfd.FileName
                DialogResult = DialogResult.OK
            End If
        End Using
    End Sub

End Class
