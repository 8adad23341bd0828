' Stand-in for the DotNetBar LabelX, ExpandablePanel, MaskedTextBoxAdv and ProgressBarX controls,
' written for this project on plain WinForms controls.
Imports System.ComponentModel

Namespace DevComponents.DotNetBar

    ''' A label whose Text may hold markup (shown without the tags), with an optional image.
    Public Class LabelX
        Inherits Control
        Private m_image As Image

        ''' Creates a label.
        Public Sub New()
            SetStyle(ControlStyles.UserPaint Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer Or
                     ControlStyles.ResizeRedraw Or ControlStyles.SupportsTransparentBackColor, True)
            SetStyle(ControlStyles.Selectable, False)
            Size = New Size(75, 23)
        End Sub

        ''' <summary>
        ''' The painting below never uses this style, so its back colour and border are not drawn.
        ''' The library's LabelX paints its BackgroundStyle behind the text.
        ''' </summary>
        Public ReadOnly Property BackgroundStyle As New ElementStyle
        Public Property ImagePosition As eImagePosition = eImagePosition.Left
        Public Property TextAlignment As StringAlignment = StringAlignment.Near
        Public Property TextLineAlignment As StringAlignment = StringAlignment.Center
        Public Property WordWrap As Boolean

        Public Property Image As Image
            Get
                Return m_image
            End Get
            Set(value As Image)
                m_image = value
                Invalidate()
            End Set
        End Property

        Protected Overrides Sub OnTextChanged(e As EventArgs)
            MyBase.OnTextChanged(e)
            Invalidate()
        End Sub

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            MyBase.OnPaint(e)
            Dim r = ClientRectangle
            If m_image IsNot Nothing Then
                Dim iw = Math.Min(m_image.Width, r.Width)
                Dim ih = Math.Min(m_image.Height, r.Height)
                Dim ir As Rectangle
                Select Case ImagePosition
                    Case eImagePosition.Right
                        ir = New Rectangle(r.Right - iw, r.Y + (r.Height - ih) \ 2, iw, ih)
                        r.Width -= iw + 2
                    Case eImagePosition.Top
                        ir = New Rectangle(r.X + (r.Width - iw) \ 2, r.Y, iw, ih)
                        r = New Rectangle(r.X, r.Y + ih, r.Width, r.Height - ih)
                    Case eImagePosition.Bottom
                        ir = New Rectangle(r.X + (r.Width - iw) \ 2, r.Bottom - ih, iw, ih)
                        r.Height -= ih
                    Case Else
                        ir = New Rectangle(r.X, r.Y + (r.Height - ih) \ 2, iw, ih)
                        r = New Rectangle(r.X + iw + 2, r.Y, r.Width - iw - 2, r.Height)
                End Select
                e.Graphics.DrawImage(m_image, ir)
            End If
            MarkupText.Render(e.Graphics, Text, Font, ForeColor, r, WordWrap, TextAlignment, TextLineAlignment)
        End Sub
    End Class

    ''' A small flat button drawing its image, or a cross, itself (tiny WinForms buttons lose their text under Mono).
    Friend Class GlyphButton
        Inherits Control
        Private m_image As Image

        Public Sub New()
            SetStyle(ControlStyles.UserPaint Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.ResizeRedraw Or ControlStyles.SupportsTransparentBackColor, True)
            SetStyle(ControlStyles.Selectable, False)
            Size = New Size(20, 20)
            Cursor = Cursors.Hand
        End Sub

        ''' Draws a cross when True and there is no image.
        Public Property Cross As Boolean

        Public Property Image As Image
            Get
                Return m_image
            End Get
            Set(value As Image)
                m_image = value
                Invalidate()
            End Set
        End Property

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            MyBase.OnPaint(e)
            Dim g = e.Graphics
            Dim r = ClientRectangle
            If m_image IsNot Nothing Then
                Dim w = Math.Min(m_image.Width, r.Width - 2), h = Math.Min(m_image.Height, r.Height - 2)
                g.DrawImage(m_image, (r.Width - w) \ 2, (r.Height - h) \ 2, w, h)
            ElseIf Cross Then
                Dim c = r.Width \ 2, d = Math.Max(3, Math.Min(r.Width, r.Height) \ 4)
                Using p As New Pen(ForeColor, 2)
                    g.DrawLine(p, c - d, r.Height \ 2 - d, c + d, r.Height \ 2 + d)
                    g.DrawLine(p, c - d, r.Height \ 2 + d, c + d, r.Height \ 2 - d)
                End Using
            End If
        End Sub
    End Class

    ''' A colour given directly or by a colour-scheme part.
    Public Class StyleColor
        Public Property Color As Color = Color.Empty
        Public Property ColorSchemePart As eColorSchemePart
    End Class

    ''' Look of an ExpandablePanel or of its title (kept as data).
    Public Class PanelItemStyle
        Public ReadOnly Property BackColor1 As New StyleColor
        Public ReadOnly Property BackColor2 As New StyleColor
        Public ReadOnly Property BorderColor As New StyleColor
        Public ReadOnly Property ForeColor As New StyleColor
        Public Property Border As eBorderType
        Public Property GradientAngle As Integer
        Public Property Alignment As StringAlignment
        Public Property Font As Font
    End Class

    ''' A panel with a title that can be collapsed (used only by unwired code of the add-in).
    Public Class ExpandablePanel
        Inherits Panel
        ''' <summary>
        ''' Setting Expanded to False leaves the panel's size unchanged in this stub, and no title
        ''' bar is drawn. The library's ExpandablePanel shrinks to its title when collapsed.
        ''' </summary>
        Public Property Expanded As Boolean = True
        Public Property ExpandButtonVisible As Boolean = True
        Public Property TitleHeight As Integer = 26
        Public ReadOnly Property Style As New PanelItemStyle
        Public ReadOnly Property StyleMouseDown As New PanelItemStyle
        Public ReadOnly Property TitleStyle As New PanelItemStyle
    End Class

    ''' Arguments of an ExpandablePanel's expanded-state change.
    Public Class ExpandedChangeEventArgs
        Inherits EventArgs
        Public Sub New(source As eEventSource, newExpandedValue As Boolean)
            EventSource = source
            Me.NewExpandedValue = newExpandedValue
        End Sub
        Public ReadOnly Property EventSource As eEventSource
        Public ReadOnly Property NewExpandedValue As Boolean
        Public Property Cancel As Boolean
    End Class

End Namespace

Namespace DevComponents.DotNetBar.Controls

    ''' Settings of a button inside a MaskedTextBoxAdv; they apply to the button shown.
    Public Class InputButtonSettings
        Friend ReadOnly Button As New DevComponents.DotNetBar.GlyphButton With {.Dock = DockStyle.Right, .Width = 20, .Visible = False, .BackColor = SystemColors.Window}
        Private m_visible As Boolean

        Public Property Visible As Boolean
            Get
                Return m_visible
            End Get
            Set(value As Boolean)
                m_visible = value
                Button.Visible = value
            End Set
        End Property

        Public Property Image As Image
            Get
                Return Button.Image
            End Get
            Set(value As Image)
                Button.Image = value
            End Set
        End Property

        ''' Key combination (a Keys value) that clicks the button while the text box has focus.
        Public Property Shortcut As DevComponents.DotNetBar.eShortcut
    End Class

    ''' A text box with a custom button and a clear button at its right.
    Public Class MaskedTextBoxAdv
        Inherits Control
        ''' <summary>
        ''' This is a plain TextBox with no Mask, so any text can be typed. The library's
        ''' MaskedTextBoxAdv applies a mask to the input.
        ''' </summary>
        Private ReadOnly m_box As New TextBox With {.Dock = DockStyle.Fill, .BorderStyle = BorderStyle.FixedSingle}

        ''' Creates the text box and its two buttons.
        Public Sub New()
            ButtonClear.Button.Cross = True
            Controls.Add(m_box)
            Controls.Add(ButtonCustom.Button)
            Controls.Add(ButtonClear.Button)
            Size = New Size(120, 20)
            AddHandler m_box.TextChanged, Sub(s, e) OnTextChanged(e)
            AddHandler m_box.KeyDown, AddressOf Box_KeyDown
            AddHandler ButtonCustom.Button.Click, Sub(s, e) PerformButtonCustomClick()
            AddHandler ButtonClear.Button.Click, Sub(s, e) PerformButtonClearClick()
        End Sub

        ''' Raised when the user clicks the custom button.
        Public Event ButtonCustomClick As EventHandler
        ''' Raised when the user clicks the clear button; unless cancelled, the text is then emptied.
        Public Event ButtonClearClick As CancelEventHandler

        Public ReadOnly Property ButtonCustom As New InputButtonSettings
        Public ReadOnly Property ButtonClear As New InputButtonSettings
        Public ReadOnly Property BackgroundStyle As New ElementStyle
        Public Property Style As DevComponents.DotNetBar.eDotNetBarStyle

        ''' The text typed in the box.
        Public Overrides Property Text As String
            Get
                Return m_box.Text
            End Get
            Set(value As String)
                m_box.Text = value
            End Set
        End Property

        ''' Clicks the custom button as the user does: raises ButtonCustomClick.
        Public Sub PerformButtonCustomClick()
            RaiseEvent ButtonCustomClick(Me, EventArgs.Empty)
        End Sub

        ''' Clicks the clear button as the user does: raises ButtonClearClick, then empties the text unless cancelled.
        Public Sub PerformButtonClearClick()
            Dim e As New CancelEventArgs()
            RaiseEvent ButtonClearClick(Me, e)
            If Not e.Cancel Then m_box.Text = ""
        End Sub

        Private Sub Box_KeyDown(sender As Object, e As KeyEventArgs)
            If ButtonCustom.Visible AndAlso ButtonCustom.Shortcut <> 0 AndAlso CInt(e.KeyData) = CInt(ButtonCustom.Shortcut) Then
                e.SuppressKeyPress = True
                PerformButtonCustomClick()
            ElseIf ButtonClear.Visible AndAlso ButtonClear.Shortcut <> 0 AndAlso CInt(e.KeyData) = CInt(ButtonClear.Shortcut) Then
                e.SuppressKeyPress = True
                PerformButtonClearClick()
            End If
        End Sub

        Protected Overrides Sub OnGotFocus(e As EventArgs)
            MyBase.OnGotFocus(e)
            m_box.Focus()
        End Sub
    End Class

    ''' A progress bar that shows a text over the bar; Marquee makes a block run along it.
    Public Class ProgressBarX
        Inherits Control
        Private m_value As Integer
        Private m_type As DevComponents.DotNetBar.eProgressItemType
        Private m_marquee As Integer
        Private ReadOnly m_timer As New Timer With {.Interval = 60}

        ''' Creates the bar.
        Public Sub New()
            SetStyle(ControlStyles.UserPaint Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.ResizeRedraw, True)
            Size = New Size(100, 20)
            AddHandler m_timer.Tick, Sub(s, e)
                                         m_marquee = (m_marquee + 4) Mod Math.Max(1, Width + Width \ 4)
                                         Invalidate()
                                     End Sub
        End Sub

        Public ReadOnly Property BackgroundStyle As New DevComponents.DotNetBar.ElementStyle
        Public Property ChunkColor As Color = Color.LimeGreen
        ''' <summary>
        ''' ChunkColor2 is stored but never drawn, because the chunk is filled with ChunkColor
        ''' alone. The library blends the two colours into a gradient.
        ''' </summary>
        Public Property ChunkColor2 As Color = Color.Empty
        Public Property TextVisible As Boolean

        Public Property Value As Integer
            Get
                Return m_value
            End Get
            Set(value As Integer)
                ' The range is fixed at 0 to 100 here, so a value of 150 is stored as 100 and a
                ' value of -5 as 0. The library's ProgressBarX has Minimum and Maximum properties
                ' that set the range.
                m_value = Math.Max(0, Math.Min(100, value))
                Invalidate()
            End Set
        End Property

        ''' Standard shows Value; Marquee animates a running block.
        Public Property ProgressType As DevComponents.DotNetBar.eProgressItemType
            Get
                Return m_type
            End Get
            Set(value As DevComponents.DotNetBar.eProgressItemType)
                m_type = value
                m_timer.Enabled = value = DevComponents.DotNetBar.eProgressItemType.Marquee
                Invalidate()
            End Set
        End Property

        Protected Overrides Sub OnTextChanged(e As EventArgs)
            MyBase.OnTextChanged(e)
            Invalidate()
        End Sub

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            MyBase.OnPaint(e)
            Dim g = e.Graphics
            Dim r = ClientRectangle
            Dim back = If(BackgroundStyle.BackColor.IsEmpty, BackColor, BackgroundStyle.BackColor)
            Using b As New SolidBrush(back)
                g.FillRectangle(b, r)
            End Using
            Dim chunk As Rectangle
            If m_type = DevComponents.DotNetBar.eProgressItemType.Marquee Then
                chunk = New Rectangle(m_marquee - r.Width \ 4, 0, r.Width \ 4, r.Height)
            Else
                chunk = New Rectangle(0, 0, r.Width * m_value \ 100, r.Height)
            End If
            Using b As New SolidBrush(ChunkColor)
                g.FillRectangle(b, chunk)
            End Using
            g.DrawRectangle(SystemPens.ControlDark, 0, 0, r.Width - 1, r.Height - 1)
            If TextVisible Then
                DevComponents.DotNetBar.MarkupText.Render(g, Text, Font, ForeColor, r, False, StringAlignment.Center, StringAlignment.Center)
            End If
        End Sub

        Protected Overrides Sub Dispose(disposing As Boolean)
            If disposing Then m_timer.Dispose()
            MyBase.Dispose(disposing)
        End Sub
    End Class

End Namespace
