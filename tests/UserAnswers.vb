Imports Autodesk.Revit.UI

''' <summary>
''' The user's answers to the add-in's modal windows and Revit's task dialogs.
''' </summary>
Public Module UserAnswers

    ''' <summary>
    ''' Runs show, which opens a modal window; once the window of that type is open, answer acts in
    ''' it as the user does (a WinForms timer ticking in the modal loop).
    ''' </summary>
    Public Sub AnswerModal(show As Action, typeName As String, answer As Action(Of Form))
        Dim t As New Timer With {.Interval = 100}
        AddHandler t.Tick, Sub()
                               Dim f = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(o) o.GetType().Name = typeName)
                               If f IsNot Nothing Then
                                   t.Stop()
                                   answer(f)
                               End If
                           End Sub
        t.Start()
        Try
            show()
        Finally
            t.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Runs work with Revit's task dialogs answered; returns the texts shown.
    ''' </summary>
    Public Function TaskDialogsShown(work As Action) As List(Of String)
        Dim shown As New List(Of String)
        TaskDialog.Answer = Function(title, text)
                                shown.Add(text)
                                Return TaskDialogResult.Close
                            End Function
        Try
            work()
        Finally
            TaskDialog.Answer = Nothing
        End Try
        Return shown
    End Function

End Module
