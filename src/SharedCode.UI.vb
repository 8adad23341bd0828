''' <summary>
''' SharedCode's helpers for the add-in's windows and Revit's dialogs.
''' </summary>
Partial Public Module SharedCode

    Public Function txtFormater(ByVal txt As String) As String
        Throw New NotImplementedException()
    End Function

    Public Function TD_DeleteKNQuestion() As Boolean
        Throw New NotImplementedException()
    End Function

    Public Function TD_MergeQuestion() As Boolean
        Throw New NotImplementedException()
    End Function

    Public Sub showKNOutOfDateDialog()
        Throw New NotImplementedException()
    End Sub

    Public Sub autoCloseDialog(ByVal items As List(Of String), ByVal keepWatching As Boolean)
        Throw New NotImplementedException()
    End Sub

    Public Sub killSuppressProcess()
        Throw New NotImplementedException()
    End Sub

End Module
