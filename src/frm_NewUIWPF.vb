Imports System.Windows
Imports System.Windows.Forms.Integration
Imports Autodesk.Revit.UI

''' <summary>
''' The add-in's dockable pane: a WPF page that hosts the main window (frm_mewMainUI) and keeps
''' SharedVars.WPFWidth/WPFHeight, which pin the main window's size, equal to its own size.
''' </summary>
Public Class frm_NewUIWPF
    Inherits System.Windows.Controls.Page
    Implements IDockablePaneProvider

    Private ReadOnly host As New WindowsFormsHost
    Private ReadOnly mainUI As New frm_mewMainUI

    Public Sub New()
        Try
            mainUI.TopLevel = False
            mainUI.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
            host.Child = mainUI
            Content = host
            ' ExtCmd_Show tells whether the pane is showing from this window.
            SharedVars.windowHwnd = mainUI.Handle
            mainUI.Show()
            AddHandler SizeChanged, AddressOf Page_SizeChanged
        Catch ex As Exception
            shared_Error.errorReport(ex)
        End Try
    End Sub

    Private Sub Page_SizeChanged(sender As Object, e As SizeChangedEventArgs)
        SharedVars.WPFWidth = CInt(e.NewSize.Width)
        SharedVars.WPFHeight = CInt(e.NewSize.Height)
        mainUI.Width = SharedVars.WPFWidth
        mainUI.Height = SharedVars.WPFHeight
    End Sub

    ''' <summary>
    ''' Revit calls this when registering the pane: the page is the pane's content, docked at the
    ''' bottom or floating at 10,10 to 710,710, and the external event the windows raise for Revit
    ''' work is created here.
    ''' </summary>
    Public Sub SetupDockablePane(data As DockablePaneProviderData) Implements IDockablePaneProvider.SetupDockablePane
        Try
            data.FrameworkElement = Me
            data.InitialState.DockPosition = DockPosition.Bottom
            data.InitialState.SetFloatingRectangle(New Autodesk.Revit.DB.Rectangle(10, 10, 710, 710))
            SharedVars.handler = New ExtEvent
            SharedVars.ExEvent = ExternalEvent.Create(SharedVars.handler)
        Catch ex As Exception
            shared_Error.errorReport(ex)
        End Try
    End Sub

End Class
