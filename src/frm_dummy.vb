' On load, the form's screen location is stored in SharedVars.Pos; getPos closes the form and
' returns its location.
Imports System.Windows.Forms

Public Class frm_dummy

    Private Sub frm_dummy_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        SharedVars.Pos = Me.Location

    End Sub
    Public Function getPos() As Point
        Me.Close()
        Return Me.Location
    End Function

End Class
