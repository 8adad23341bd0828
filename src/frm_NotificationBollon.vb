''' <summary>
''' A small balloon that shows a tick or a cross image (its BackgroundImage).
''' </summary>
Public Class frm_NotificationBollon
    Inherits DevComponents.DotNetBar.Balloon

    Public Sub New()
        ClientSize = New Size(32, 32)
        BackgroundImageLayout = ImageLayout.Zoom
    End Sub

End Class
