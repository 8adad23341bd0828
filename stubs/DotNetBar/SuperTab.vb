' Stand-in for the DotNetBar SuperTabControl, SuperTabControlPanel, SuperTabItem and their
' Rendering colour tables, written for this project: tabs drawn as buttons on one side, each
' tab's panel shown when the tab is selected.
Imports System.ComponentModel

Namespace DevComponents.DotNetBar

    ''' A tab of a SuperTabControl; its AttachedControl is the panel shown when selected.
    Public Class SuperTabItem
        Inherits BaseItem
        Friend m_owner As SuperTabControl

        Public Property AttachedControl As Control
        Public Property TabColor As Rendering.SuperTabItemColorTable

        ''' Clicks the tab as the user does: selects it (its panel shows), then raises Click.
        Public Overrides Sub PerformClick()
            If m_owner IsNot Nothing Then m_owner.SelectedTab = Me
            MyBase.PerformClick()
        End Sub
    End Class

    ''' The panel holding a tab's controls.
    Public Class SuperTabControlPanel
        Inherits Panel
        Public Property TabItem As SuperTabItem
    End Class

    ''' The close and menu boxes of a tab strip (kept as data).
    Public Class SuperTabStripControlBox
        Inherits BaseItem
        Public ReadOnly Property CloseBox As New BaseItem
        Public ReadOnly Property MenuBox As New BaseItem
    End Class

    ''' Tab control whose tabs are drawn as buttons along one side.
    Public Class SuperTabControl
        Inherits Control
        Implements ISupportInitialize
        Private m_index As Integer = -1
        Private m_init As Boolean

        ''' Creates an empty tab control.
        Public Sub New()
            SetStyle(ControlStyles.UserPaint Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.ResizeRedraw, True)
            Tabs = New SubItemsCollection(Me)
            AddHandler Tabs.Updated, Sub(s, e) TabsChanged()
        End Sub

        Public ReadOnly Property Tabs As SubItemsCollection
        Public ReadOnly Property ControlBox As New SuperTabStripControlBox
        Public Property TabAlignment As eTabStripAlignment = eTabStripAlignment.Top
        ''' <summary>
        ''' TabStyle is only stored: in this stub every style draws the same flat buttons, whereas
        ''' the library's SuperTabControl draws its tabs in the chosen style.
        ''' </summary>
        Public Property TabStyle As eSuperTabStyle
        Public Property TabStripColor As Rendering.SuperTabColorTable
        Public Property TabFont As Font
        Public Property SelectedTabFont As Font
        Public Property HorizontalText As Boolean = True
        Public Property RotateVerticalText As Boolean
        ''' <summary>
        ''' ReorderTabsEnabled is only stored: in this stub tabs cannot be dragged to a new place,
        ''' unlike the library control, which lets the user reorder tabs by dragging when this is
        ''' true.
        ''' </summary>
        Public Property ReorderTabsEnabled As Boolean = True
        Public Property TabHorizontalSpacing As Integer = 5
        Public Property TabVerticalSpacing As Integer = 4

        ''' The selected tab; setting it shows the tab's panel (no event is raised).
        Public Property SelectedTab As SuperTabItem
            Get
                Return If(m_index >= 0 AndAlso m_index < Tabs.Count, TryCast(Tabs(m_index), SuperTabItem), Nothing)
            End Get
            Set(value As SuperTabItem)
                SelectedTabIndex = Tabs.IndexOf(value)
            End Set
        End Property

        ''' Index of the selected tab (-1 when none).
        Public Property SelectedTabIndex As Integer
            Get
                Return If(m_index < Tabs.Count, m_index, -1)
            End Get
            Set(value As Integer)
                m_index = value
                ShowPanels()
            End Set
        End Property

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
            m_init = True
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
            m_init = False
            TabsChanged()
        End Sub

        Private Sub TabsChanged()
            For Each t In Tabs
                Dim st = TryCast(t, SuperTabItem)
                If st IsNot Nothing Then st.m_owner = Me
            Next
            If m_index < 0 AndAlso Tabs.Count > 0 Then m_index = 0
            ShowPanels()
        End Sub

        Private Sub ShowPanels()
            If m_init Then Return
            Dim sel = SelectedTab
            For Each t In Tabs
                Dim st = TryCast(t, SuperTabItem)
                If st IsNot Nothing AndAlso st.AttachedControl IsNot Nothing Then
                    st.AttachedControl.Visible = st Is sel
                    If st Is sel Then st.AttachedControl.BringToFront()
                End If
            Next
            PerformLayout()
            Invalidate()
        End Sub

        ''' Tabs on the left (as the add-in has them); any other alignment puts them on top.
        Private ReadOnly Property Vertical As Boolean
            Get
                Return TabAlignment = eTabStripAlignment.Left
            End Get
        End Property

        Private ReadOnly Property StripSize As Integer
            Get
                Return If(TabFont, Font).Height + 2 * TabVerticalSpacing + 2
            End Get
        End Property

        ''' The area left for the panels (beside the tab strip).
        Public Overrides ReadOnly Property DisplayRectangle As Rectangle
            Get
                Dim r = ClientRectangle
                Dim s = StripSize
                If Vertical Then Return New Rectangle(r.X + s, r.Y, Math.Max(0, r.Width - s), r.Height)
                Return New Rectangle(r.X, r.Y + s, r.Width, Math.Max(0, r.Height - s))
            End Get
        End Property

        Private Function TabBounds() As List(Of Rectangle)
            Dim list As New List(Of Rectangle)
            Dim s = StripSize
            Dim pos = 0
            For Each t In Tabs
                Dim len = If(t.Visible, TextRenderer.MeasureText(t.Text, If(SelectedTabFont, If(TabFont, Font))).Width + 2 * TabHorizontalSpacing, 0)
                list.Add(If(Vertical, New Rectangle(0, pos, s, len), New Rectangle(pos, 0, len, s)))
                pos += len
            Next
            Return list
        End Function

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            MyBase.OnPaint(e)
            Dim g = e.Graphics
            Dim strip = TabStripBack()
            Dim bounds = TabBounds()
            Dim sel = SelectedTab
            For i = 0 To Tabs.Count - 1
                Dim t = Tabs(i)
                If Not t.Visible Then Continue For
                Dim r = bounds(i)
                Dim selected = t Is sel
                Using b As New SolidBrush(TabBack(TryCast(t, SuperTabItem), selected, strip))
                    g.FillRectangle(b, r)
                End Using
                g.DrawRectangle(SystemPens.ControlDark, r.X, r.Y, r.Width - 1, r.Height - 1)
                Dim f = If(selected, If(SelectedTabFont, If(TabFont, Font)), If(TabFont, Font))
                Dim state = g.Save()
                If Vertical AndAlso Not HorizontalText Then
                    g.TranslateTransform(r.X + r.Width / 2.0F, r.Y + r.Height / 2.0F)
                    g.RotateTransform(If(RotateVerticalText, -90, 90))
                    Dim sz = g.MeasureString(t.Text, f)
                    g.DrawString(t.Text, f, SystemBrushes.ControlText, -sz.Width / 2, -sz.Height / 2)
                Else
                    TextRenderer.DrawText(g, t.Text, f, r, SystemColors.ControlText, TextFormatFlags.HorizontalCenter Or TextFormatFlags.VerticalCenter)
                End If
                g.Restore(state)
            Next
        End Sub

        Protected Overrides Sub OnPaintBackground(e As PaintEventArgs)
            MyBase.OnPaintBackground(e)
            Using b As New SolidBrush(TabStripBack())
                e.Graphics.FillRectangle(b, 0, 0, If(Vertical, StripSize, Width), If(Vertical, Height, StripSize))
            End Using
        End Sub

        Private Function TabStripBack() As Color
            If TabStripColor IsNot Nothing AndAlso TabStripColor.Background IsNot Nothing Then
                Dim c = TabStripColor.Background.Colors
                If c IsNot Nothing AndAlso c.Length > 0 Then Return c(0)
            End If
            Return SystemColors.Control
        End Function

        Private Shared Function TabBack(t As SuperTabItem, selected As Boolean, fallback As Color) As Color
            Try
                ' Only the first colour of the Normal or Selected gradient fills a tab, and
                ' SelectedMouseOver is never used. The library control paints the whole gradient
                ' and changes a tab's colours when the mouse is over it.
                Dim state = If(selected, t.TabColor.Default.Selected, t.TabColor.Default.Normal)
                Return state.Background.Colors(0)
            Catch ex As Exception
                Return If(selected, SystemColors.Window, fallback)
            End Try
        End Function

        Protected Overrides Sub OnMouseDown(e As MouseEventArgs)
            MyBase.OnMouseDown(e)
            Dim bounds = TabBounds()
            For i = 0 To Tabs.Count - 1
                If Tabs(i).Visible AndAlso bounds(i).Contains(e.Location) Then
                    Tabs(i).PerformClick()
                    Exit For
                End If
            Next
        End Sub
    End Class

End Namespace

Namespace DevComponents.DotNetBar.Rendering

    ''' Colours of a tab strip.
    Public Class SuperTabColorTable
        Public Property Background As SuperTabLinearGradientColorTable
    End Class

    ''' A gradient given by its colours.
    Public Class SuperTabLinearGradientColorTable
        Public Property Colors As Color()
    End Class

    ''' Colours of one tab.
    Public Class SuperTabItemColorTable
        Public Property [Default] As SuperTabColorStates
    End Class

    ''' Colours of a tab in its states.
    Public Class SuperTabColorStates
        Public Property Normal As SuperTabItemStateColorTable
        Public Property Selected As SuperTabItemStateColorTable
        Public Property SelectedMouseOver As SuperTabItemStateColorTable
    End Class

    ''' Colours of a tab in one state.
    Public Class SuperTabItemStateColorTable
        Public Property Background As SuperTabLinearGradientColorTable
        Public Property InnerBorder As Color = Color.Empty
    End Class

End Namespace
