' Stand-in for the DotNetBar Bar, BaseItem and ButtonItem, written for this project: the Bar shows
' its items on a WinForms ToolStrip (split buttons drop their sub-items down).
Imports System.ComponentModel

Namespace DevComponents.DotNetBar

    ''' An item of a Bar, a tab strip or a sub-item list.
    Public Class BaseItem
        Inherits Component
        Private m_text As String = ""
        Private m_visible As Boolean = True
        Private m_tooltip As String = ""

        ''' Creates an item.
        Public Sub New()
            SubItems = New SubItemsCollection(Me)
        End Sub

        ''' Raised when the user clicks the item.
        Public Event Click As EventHandler

        Public Property Name As String = ""
        Public Property GlobalItem As Boolean = True
        Public ReadOnly Property SubItems As SubItemsCollection

        Public Property Text As String
            Get
                Return m_text
            End Get
            Set(value As String)
                m_text = If(value, "")
                Changed()
            End Set
        End Property

        Public Property Visible As Boolean
            Get
                Return m_visible
            End Get
            Set(value As Boolean)
                m_visible = value
                Changed()
            End Set
        End Property

        Public Property Tooltip As String
            Get
                Return m_tooltip
            End Get
            Set(value As String)
                m_tooltip = If(value, "")
                Changed()
            End Set
        End Property

        ''' Clicks the item as the user does: raises Click.
        Public Overridable Sub PerformClick()
            RaiseEvent Click(Me, EventArgs.Empty)
        End Sub

        ''' Called when something shown changes; the holder redraws.
        Friend Event Updated As EventHandler

        Protected Sub Changed()
            RaiseEvent Updated(Me, EventArgs.Empty)
        End Sub
    End Class

    ''' The sub-items of an item, or the items of a Bar or tab strip.
    Public Class SubItemsCollection
        Inherits System.Collections.ObjectModel.Collection(Of BaseItem)
        Friend ReadOnly Owner As Object

        Friend Sub New(owner As Object)
            Me.Owner = owner
        End Sub

        ''' Adds several items.
        Public Sub AddRange(items As BaseItem())
            For Each i In items
                Add(i)
            Next
        End Sub

        ''' Raised when items are added or removed.
        Friend Event Updated As EventHandler

        Protected Overrides Sub InsertItem(index As Integer, item As BaseItem)
            MyBase.InsertItem(index, item)
            RaiseEvent Updated(Me, EventArgs.Empty)
        End Sub

        Protected Overrides Sub RemoveItem(index As Integer)
            MyBase.RemoveItem(index)
            RaiseEvent Updated(Me, EventArgs.Empty)
        End Sub

        Protected Overrides Sub ClearItems()
            MyBase.ClearItems()
            RaiseEvent Updated(Me, EventArgs.Empty)
        End Sub
    End Class

    ''' A button of a Bar; with SplitButton and sub-items it drops them down.
    Public Class ButtonItem
        Inherits BaseItem
        Private m_image As Image

        Public Property Image As Image
            Get
                Return m_image
            End Get
            Set(value As Image)
                m_image = value
                Changed()
            End Set
        End Property

        Public Property ImageFixedSize As Size = Size.Empty
        ''' <summary>
        ''' ColorTable is only stored here, and the button is drawn with the ToolStrip's own
        ''' colours. The library's ButtonItem uses it to choose the button's colour table.
        ''' </summary>
        Public Property ColorTable As eButtonColor
        Public Property SplitButton As Boolean
        Public Property AutoExpandOnClick As Boolean
    End Class

    ''' A strip of items (shown with a ToolStrip).
    Public Class Bar
        Inherits Control
        Implements ISupportInitialize
        Private ReadOnly m_strip As New ToolStrip With {.Dock = DockStyle.Fill, .GripStyle = ToolStripGripStyle.Hidden, .CanOverflow = False}
        Private m_init As Boolean

        ''' Creates an empty bar.
        Public Sub New()
            Items = New SubItemsCollection(Me)
            AddHandler Items.Updated, Sub(s, e) Rebuild()
            Controls.Add(m_strip)
            Size = New Size(200, 25)
        End Sub

        Public ReadOnly Property Items As SubItemsCollection
        ''' <summary>
        ''' UseHook, Style, BarType, AntiAlias, CanReorderTabs, CanUndock, DockTabStripHeight,
        ''' IsMaximized and Stretch are only stored in this stub, and none of them changes how the
        ''' bar draws or behaves. In the library's Bar, Style sets the look, for example, and
        ''' CanUndock lets the user undock the bar.
        ''' </summary>
        Public Property UseHook As Boolean
        Public Property Style As eDotNetBarStyle
        Public Property BarType As eBarType
        Public Property AntiAlias As Boolean
        Public Property CanReorderTabs As Boolean
        Public Property CanUndock As Boolean
        Public Property DockTabStripHeight As Integer
        Public Property IsMaximized As Boolean
        Public Property Stretch As Boolean

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
            m_init = True
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
            m_init = False
            Rebuild()
        End Sub

        ''' The ToolStrip item shown for an item (for a look at what is drawn).
        Private ReadOnly m_shown As New Dictionary(Of BaseItem, ToolStripItem)

        Private Sub Rebuild()
            If m_init Then Return
            For Each kv In m_shown
                RemoveHandler kv.Key.Updated, AddressOf ItemUpdated
            Next
            m_shown.Clear()
            m_strip.Items.Clear()
            For Each item In Items
                m_strip.Items.Add(MakeItem(item, True))
            Next
        End Sub

        Private Function MakeItem(item As BaseItem, top As Boolean) As ToolStripItem
            Dim btn = TryCast(item, ButtonItem)
            Dim ts As ToolStripItem
            If Not top Then
                Dim mi As New ToolStripMenuItem
                For Each s In item.SubItems
                    mi.DropDownItems.Add(MakeItem(s, False))
                Next
                ts = mi
            ElseIf item.SubItems.Count > 0 Then
                Dim sb As New ToolStripSplitButton
                For Each s In item.SubItems
                    sb.DropDownItems.Add(MakeItem(s, False))
                Next
                AddHandler sb.ButtonClick, Sub(s, e)
                                               If btn IsNot Nothing AndAlso btn.AutoExpandOnClick Then sb.ShowDropDown()
                                           End Sub
                ts = sb
            Else
                ts = New ToolStripButton
            End If
            If TypeOf ts IsNot ToolStripSplitButton Then AddHandler ts.Click, Sub(s, e) item.PerformClick()
            m_shown(item) = ts
            AddHandler item.Updated, AddressOf ItemUpdated
            ShowItem(item, ts, top)
            Return ts
        End Function

        Private Sub ItemUpdated(sender As Object, e As EventArgs)
            Dim ts As ToolStripItem = Nothing
            If m_shown.TryGetValue(DirectCast(sender, BaseItem), ts) Then ShowItem(DirectCast(sender, BaseItem), ts, ts.Owner Is m_strip)
        End Sub

        Private Sub ShowItem(item As BaseItem, ts As ToolStripItem, top As Boolean)
            Dim btn = TryCast(item, ButtonItem)
            ts.Text = item.Text
            ts.ToolTipText = item.Tooltip
            ts.Visible = item.Visible
            ts.Image = If(btn Is Nothing, Nothing, btn.Image)
            If btn IsNot Nothing AndAlso btn.Image IsNot Nothing AndAlso Not btn.ImageFixedSize.IsEmpty Then
                ts.Image = New Bitmap(btn.Image, btn.ImageFixedSize)
            End If
            ts.DisplayStyle = If(top AndAlso ts.Image IsNot Nothing, ToolStripItemDisplayStyle.Image, ToolStripItemDisplayStyle.ImageAndText)
        End Sub
    End Class

End Namespace
