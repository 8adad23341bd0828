''' <summary>
''' The account and user settings dialog.
''' </summary>
Public Class frm_settings
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Shows the dialog; True when the settings were saved.
    ''' </summary>
    Public Function run() As Boolean
        Throw New NotImplementedException()
    End Function

End Class
