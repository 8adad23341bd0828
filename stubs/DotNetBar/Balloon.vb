' Stand-in for the DotNetBar Balloon, written for this project: a borderless WinForms form with a
' close button, drawn with its two back colours and border, that can close itself after a time.
Imports System.ComponentModel

Namespace DevComponents.DotNetBar

    ''' A borderless alert window shown at its Location.
    Public Class Balloon
        Inherits Form
        Private ReadOnly m_close As New GlyphButton With {.Cross = True, .Size = New Size(18, 18), .BackColor = Color.Transparent}
        Private ReadOnly m_timer As New Timer

        ''' Creates the balloon with its close button.
        Public Sub New()
            FormBorderStyle = FormBorderStyle.None
            ShowInTaskbar = False
            StartPosition = FormStartPosition.Manual
            TopMost = True
            SetStyle(ControlStyles.ResizeRedraw, True)
            m_close.Location = New Point(ClientSize.Width - m_close.Width - 2, 2)
            Controls.Add(m_close)
            AddHandler m_close.Click, Sub(s, e) PerformCloseButtonClick()
            AddHandler m_timer.Tick, Sub(s, e)
                                         m_timer.Stop()
                                         If Not IsDisposed Then Close()
                                     End Sub
        End Sub

        ''' Raised when the user clicks the close button.
        Public Event CloseButtonClick As EventHandler

        ''' Whether the balloon closes itself AutoCloseTimeOut seconds after it is shown.
        Public Property AutoClose As Boolean
        ''' Seconds before an AutoClose balloon closes.
        Public Property AutoCloseTimeOut As Integer
        Public Property AlertAnimation As eAlertAnimation
        Public Property AlertAnimationDuration As Integer
        Public Property BackColor2 As Color = Color.Empty
        Public Property BorderColor As Color = Color.Empty
        Public Property Style As eBallonStyle

        ''' Shows the balloon at its Location (the argument says whether it takes the focus); starts the auto-close time.
        Public Overloads Sub Show(balloonFocus As Boolean)
            StartPosition = FormStartPosition.Manual
            m_showFocus = balloonFocus
            Show()
            m_close.BringToFront()
            If AutoClose AndAlso AutoCloseTimeOut > 0 Then
                m_timer.Interval = AutoCloseTimeOut * 1000
                m_timer.Start()
            End If
        End Sub
        Private m_showFocus As Boolean = True

        Protected Overrides ReadOnly Property ShowWithoutActivation As Boolean
            Get
                Return Not m_showFocus
            End Get
        End Property

        ''' Clicks the close button as the user does: raises CloseButtonClick, then closes the balloon if the handlers left it open.
        Public Sub PerformCloseButtonClick()
            RaiseEvent CloseButtonClick(Me, EventArgs.Empty)
            If Not IsDisposed AndAlso Visible Then Close()
        End Sub

        Protected Overrides Sub OnLayout(levent As LayoutEventArgs)
            MyBase.OnLayout(levent)
            m_close.Location = New Point(ClientSize.Width - m_close.Width - 2, 2)
        End Sub

        Protected Overrides Sub OnPaintBackground(e As PaintEventArgs)
            Dim r = ClientRectangle
            If r.Width <= 0 OrElse r.Height <= 0 Then Return
            If BackgroundImage IsNot Nothing OrElse BackColor2.IsEmpty Then
                MyBase.OnPaintBackground(e)
            Else
                Using b As New Drawing2D.LinearGradientBrush(r, BackColor, BackColor2, 90.0F)
                    e.Graphics.FillRectangle(b, r)
                End Using
            End If
            If Not BorderColor.IsEmpty Then
                Using p As New Pen(BorderColor)
                    e.Graphics.DrawRectangle(p, 0, 0, r.Width - 1, r.Height - 1)
                End Using
            End If
        End Sub

        Protected Overrides Sub Dispose(disposing As Boolean)
            If disposing Then m_timer.Dispose()
            MyBase.Dispose(disposing)
        End Sub
    End Class

End Namespace
