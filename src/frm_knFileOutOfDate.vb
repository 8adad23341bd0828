''' <summary>
''' Dialog that clears the shared notificationDiaShowing flag when it closes. Its button looks up
''' the KN file path from the current document's path, records that file's write time and clears
''' KNFileOutOfDate, then sets the handler command to "PostCommand", raises ExEvent and closes.
''' </summary>
Public Class frm_knFileOutOfDate
    Private Sub frm_knFileOutOfDate_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        SharedVars.notificationDiaShowing = False
    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        SharedVars.notificationDiaShowing = False
        Try
            SharedVars.docKNPathLoc = SharedCode.getKNFilePath(SharedVars.formdoc.PathName)
            ' An empty path leaves the stored time and the out-of-date flag unchanged.
            If Not SharedVars.docKNPathLoc = "" Then
                ' Only the time of day is kept, not the date.
                SharedVars.docKNTime = System.IO.File.GetLastWriteTime(SharedVars.docKNPathLoc).ToLongTimeString
                SharedVars.KNFileOutOfDate = False
            End If
        Catch ex As Exception

        End Try

        SharedVars.handler.bttonClick = "PostCommand"
        SharedVars.ExEvent.Raise()
        Me.Close()
    End Sub

    Private Sub frm_knFileOutOfDate_CloseButtonClick(sender As Object, e As EventArgs) Handles Me.CloseButtonClick
        ' Close raises FormClosed, which resets notificationDiaShowing.
        Me.Close()
    End Sub
End Class
