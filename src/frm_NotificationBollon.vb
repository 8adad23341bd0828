''' <summary>
''' A small balloon that shows a tick or a cross image.
''' </summary>
Public Class frm_NotificationBollon
    Inherits DevComponents.DotNetBar.Balloon
End Class
