''' <summary>
''' The add-in's dockable pane: a WPF page that hosts the main window.
''' </summary>
Public Class frm_NewUIWPF
    Inherits System.Windows.Controls.Page
End Class
