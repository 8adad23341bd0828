' Stand-in for the DotNetBar SuperTooltip, SuperTooltipInfo and ISuperTooltipInfoProvider,
' written for this project: a provider's DisplayTooltip/HideTooltip show and hide a small
' borderless popup with the info's header, body and footer at the provider's rectangle.
Imports System.ComponentModel

Namespace DevComponents.DotNetBar

    ''' Something that tells a SuperTooltip when and where to show its tooltip.
    Public Interface ISuperTooltipInfoProvider
        ''' Screen rectangle the tooltip is shown below.
        ReadOnly Property ComponentRectangle As Rectangle
        Event DisplayTooltip As EventHandler
        Event HideTooltip As EventHandler
    End Interface

    ''' What a tooltip shows.
    Public Class SuperTooltipInfo
        ''' Creates tooltip content with header, footer, body, images and colour.
        Public Sub New(headerText As String, footerText As String, bodyText As String, bodyImage As Image, footerImage As Image, color As eTooltipColor)
            Me.HeaderText = headerText
            Me.FooterText = footerText
            Me.BodyText = bodyText
            Me.BodyImage = bodyImage
            Me.FooterImage = footerImage
            Me.Color = color
        End Sub

        ''' Creates tooltip content, also saying which parts show and its size (0, 0 = fit).
        Public Sub New(headerText As String, footerText As String, bodyText As String, bodyImage As Image, footerImage As Image, color As eTooltipColor,
                       headerVisible As Boolean, footerVisible As Boolean, customSize As Size)
            Me.New(headerText, footerText, bodyText, bodyImage, footerImage, color)
            Me.HeaderVisible = headerVisible
            Me.FooterVisible = footerVisible
            Me.CustomSize = customSize
        End Sub

        Public Property HeaderText As String = ""
        Public Property FooterText As String = ""
        Public Property BodyText As String = ""
        Public Property BodyImage As Image
        Public Property FooterImage As Image
        Public Property Color As eTooltipColor
        Public Property HeaderVisible As Boolean = True
        Public Property FooterVisible As Boolean = True
        Public Property CustomSize As Size = Size.Empty
    End Class

    ''' Shows SuperTooltipInfo for components that were given one.
    Public Class SuperTooltip
        Inherits Component
        Private ReadOnly m_infos As New Dictionary(Of Object, SuperTooltipInfo)
        Private m_popup As TooltipPopup

        ''' Raised when a link in tooltip markup is clicked (not raised by this stand-in).
        Public Event MarkupLinkClick(sender As Object, e As MarkupLinkClickEventArgs)

        Public Property DefaultTooltipSettings As SuperTooltipInfo
        Public Property LicenseKey As String = ""

        ''' Gives a component its tooltip (Nothing removes it); a provider's Display/HideTooltip then show and hide it.
        Public Sub SetSuperTooltip(component As Object, info As SuperTooltipInfo)
            If component Is Nothing Then Return
            Dim provider = TryCast(component, ISuperTooltipInfoProvider)
            If m_infos.ContainsKey(component) AndAlso provider IsNot Nothing Then
                RemoveHandler provider.DisplayTooltip, AddressOf Provider_Display
                RemoveHandler provider.HideTooltip, AddressOf Provider_Hide
            End If
            m_infos.Remove(component)
            If info Is Nothing Then Return
            m_infos(component) = info
            ' Only components that implement ISuperTooltipInfoProvider ever get their tooltip
            ' shown in this stub. For any other object, such as a plain control, the info is only
            ' stored, whereas the library's SuperTooltip shows it when the mouse rests on the
            ' control.
            If provider IsNot Nothing Then
                AddHandler provider.DisplayTooltip, AddressOf Provider_Display
                AddHandler provider.HideTooltip, AddressOf Provider_Hide
            End If
        End Sub

        ''' The tooltip given to a component, or Nothing.
        Public Function GetSuperTooltip(component As Object) As SuperTooltipInfo
            Dim info As SuperTooltipInfo = Nothing
            If component IsNot Nothing Then m_infos.TryGetValue(component, info)
            Return info
        End Function

        Private Sub Provider_Display(sender As Object, e As EventArgs)
            Dim info = GetSuperTooltip(sender)
            If info Is Nothing Then Return
            Dim r As Rectangle
            Try
                r = DirectCast(sender, ISuperTooltipInfoProvider).ComponentRectangle
            Catch ex As Exception
                Return
            End Try
            If m_popup Is Nothing OrElse m_popup.IsDisposed Then m_popup = New TooltipPopup
            m_popup.ShowInfo(info, New Point(r.Left, r.Bottom + 2))
        End Sub

        Private Sub Provider_Hide(sender As Object, e As EventArgs)
            If m_popup IsNot Nothing AndAlso Not m_popup.IsDisposed Then m_popup.Hide()
        End Sub

        Protected Overrides Sub Dispose(disposing As Boolean)
            If disposing AndAlso m_popup IsNot Nothing Then m_popup.Dispose()
            MyBase.Dispose(disposing)
        End Sub
    End Class

    ''' The borderless window a SuperTooltip shows.
    Friend Class TooltipPopup
        Inherits Form
        Private m_info As SuperTooltipInfo
        Private Const Pad As Integer = 6
        Private Const MaxWidth As Integer = 320

        Public Sub New()
            FormBorderStyle = FormBorderStyle.None
            ShowInTaskbar = False
            StartPosition = FormStartPosition.Manual
            TopMost = True
            SetStyle(ControlStyles.OptimizedDoubleBuffer Or ControlStyles.AllPaintingInWmPaint, True)
        End Sub

        Protected Overrides ReadOnly Property ShowWithoutActivation As Boolean
            Get
                Return True
            End Get
        End Property

        Public Sub ShowInfo(info As SuperTooltipInfo, at As Point)
            m_info = info
            ' In this stub, any colour but LightOrange gives the system tooltip colour, whereas
            ' the library gives each eTooltipColor its own colour scheme.
            BackColor = If(info.Color = eTooltipColor.LightOrange, Color.FromArgb(255, 240, 220), SystemColors.Info)
            Dim sz = Arrange(Nothing)
            If Not info.CustomSize.IsEmpty AndAlso info.CustomSize.Width > 0 Then sz = info.CustomSize
            Bounds = New Rectangle(at, sz)
            If Not Visible Then Show()
            Invalidate()
        End Sub

        Private Function Arrange(g As Graphics) As Size
            Dim y = Pad
            Dim w = 0
            Using bold As New Font(Font, FontStyle.Bold)
                If m_info.HeaderVisible AndAlso m_info.HeaderText <> "" Then
                    Dim s = MarkupText.Render(g, m_info.HeaderText, bold, ForeColor, New Rectangle(Pad, y, MaxWidth, 1000), True, StringAlignment.Near, StringAlignment.Near)
                    w = Math.Max(w, s.Width) : y += s.Height + 4
                End If
            End Using
            Dim x = Pad
            If m_info.BodyImage IsNot Nothing Then
                If g IsNot Nothing Then g.DrawImage(m_info.BodyImage, Pad, y, m_info.BodyImage.Width, m_info.BodyImage.Height)
                x += m_info.BodyImage.Width + 4
            End If
            If m_info.BodyText <> "" Then
                Dim s = MarkupText.Render(g, m_info.BodyText, Font, ForeColor, New Rectangle(x, y, MaxWidth, 1000), True, StringAlignment.Near, StringAlignment.Near)
                w = Math.Max(w, x - Pad + s.Width)
                y += Math.Max(s.Height, If(m_info.BodyImage Is Nothing, 0, m_info.BodyImage.Height)) + 4
            End If
            If m_info.FooterVisible AndAlso m_info.FooterText <> "" Then
                Dim s = MarkupText.Render(g, m_info.FooterText, Font, SystemColors.GrayText, New Rectangle(Pad, y, MaxWidth, 1000), True, StringAlignment.Near, StringAlignment.Near)
                w = Math.Max(w, s.Width) : y += s.Height + 4
            End If
            Return New Size(w + 2 * Pad, y + Pad - 4)
        End Function

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            MyBase.OnPaint(e)
            If m_info Is Nothing Then Return
            Arrange(e.Graphics)
            e.Graphics.DrawRectangle(SystemPens.ControlDark, 0, 0, Width - 1, Height - 1)
        End Sub
    End Class

End Namespace
