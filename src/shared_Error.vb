''' <summary>
''' Error reporting for the add-in's windows and events.
''' </summary>
Public Module shared_Error

    ''' <summary>
    ''' Writes the error with its stack trace to the day's journal and to the debug file
    ''' (%AppData%\mKEY\MKNdebug.txt), so that one failure never stops Revit.
    ''' </summary>
    Public Sub errorReport(ByVal ex As Exception)
        Try
            SharedCode.Logger("ERROR => " + ex.Message + vbCrLf + ex.StackTrace)
            Dim debugDir As String = System.Environment.GetFolderPath(System.Environment.SpecialFolder.ApplicationData) + "\mKEY"
            If System.IO.Directory.Exists(debugDir) Then
                Using sw As New System.IO.StreamWriter(debugDir + "\MKNdebug.txt", True)
                    sw.WriteLine(Now.ToString + " " + ex.ToString)
                End Using
            End If
        Catch
        End Try
    End Sub

End Module
