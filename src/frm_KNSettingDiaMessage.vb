''' <summary>
''' Asks for the keynote file of the document (first-version keynote files).
''' </summary>
Public Class frm_KNSettingDiaMessage
    Inherits System.Windows.Forms.Form

    Public Function runDialog() As Boolean
        Throw New NotImplementedException()
    End Function

End Class
