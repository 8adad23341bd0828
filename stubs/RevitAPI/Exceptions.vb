' Stand-in for Revit's API (Autodesk.Revit.Exceptions: the exceptions the stand-in throws as
' Revit does), written for this project's tests.
Namespace Autodesk.Revit.Exceptions

    ''' <summary>The user cancelled an operation (Esc during a pick).</summary>
    Public Class OperationCanceledException
        Inherits ApplicationException
        Public Sub New(message As String)
            MyBase.New(message)
        End Sub
    End Class

    ''' <summary>The model was changed outside a transaction.</summary>
    Public Class ModificationOutsideTransactionException
        Inherits ApplicationException
        Public Sub New(message As String)
            MyBase.New(message)
        End Sub
    End Class

End Namespace
