' Stand-in for the DotNetBar AdvTree control, written for this project: an owner-drawn tree of
' Nodes whose cells sit side by side on one row, with the events the add-in handles and public
' methods that perform the user's mouse actions.
Imports System.ComponentModel
Imports DevComponents.DotNetBar

Namespace DevComponents.AdvTree

    ''' Owner-drawn tree control holding Nodes.
    Public Class AdvTree
        Inherits ScrollableControl
        Implements ISupportInitialize

        Private Const Indent As Integer = 16
        Private Const CellGap As Integer = 4
        Private ReadOnly m_rows As New List(Of Node)
        Private ReadOnly m_levels As New Dictionary(Of Node, Integer)
        Private m_layoutValid As Boolean
        Private m_update As Integer
        Private m_init As Boolean
        Private m_selected As Node
        Private m_downNode As Node
        Private m_downPoint As Point
        Private m_downWasSelected As Boolean
        Private m_dragDone As Boolean
        Private m_skipClick As Boolean
        Private m_menuShown As Boolean
        Private m_editCell As Cell
        Private m_pendingEdit As Cell
        Private ReadOnly m_editor As New TextBox With {.Visible = False, .BorderStyle = BorderStyle.FixedSingle}
        Private ReadOnly m_editTimer As New Timer With {.Interval = SystemInformation.DoubleClickTime}
        Private ReadOnly m_tip As New ToolTip
        Private m_tipText As String = ""

        ''' Creates an empty tree.
        Public Sub New()
            SetStyle(ControlStyles.UserPaint Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer Or
                     ControlStyles.ResizeRedraw Or ControlStyles.Selectable Or ControlStyles.StandardClick Or ControlStyles.StandardDoubleClick, True)
            Nodes = New NodeCollection(Nothing, Me)
            BackColor = SystemColors.Window
            AutoScroll = True
            Controls.Add(m_editor)
            AddHandler m_editor.KeyDown, AddressOf Editor_KeyDown
            AddHandler m_editor.LostFocus, Sub(s, e) If m_editCell IsNot Nothing Then FinishCellEdit(m_editCell, m_editor.Text)
            AddHandler m_editTimer.Tick, Sub(s, e)
                                             m_editTimer.Stop()
                                             If m_pendingEdit IsNot Nothing Then EditCell(m_pendingEdit)
                                             m_pendingEdit = Nothing
                                         End Sub
        End Sub

        ''' Raised before a node expands (by the user or by code); Cancel keeps it collapsed.
        Public Event BeforeExpand(sender As Object, e As AdvTreeNodeCancelEventArgs)
        ''' Raised when the user clicks a node (left button), after NodeMouseDown.
        Public Event NodeClick(sender As Object, e As TreeNodeMouseEventArgs)
        ''' Raised when the user double-clicks a node.
        Public Event NodeDoubleClick(sender As Object, e As TreeNodeMouseEventArgs)
        ''' Raised when a mouse button goes down on a node, after the node is selected.
        Public Event NodeMouseDown(sender As Object, e As TreeNodeMouseEventArgs)
        ''' Raised before a node drag starts; Cancel stops it.
        Public Event BeforeNodeDragStart(sender As Object, e As AdvTreeNodeCancelEventArgs)
        ''' Raised when a node drag starts; sender is the dragged Node.
        Public Event NodeDragStart As EventHandler
        ''' Raised before a dragged node is dropped inside the tree (this stand-in does not move nodes by drag).
        Public Event BeforeNodeDrop(sender As Object, e As TreeDragDropEventArgs)
        ''' Raised before a cell's in-place editor opens; Cancel stops the edit.
        Public Event BeforeCellEdit(sender As Object, e As CellEditEventArgs)
        ''' Raised after an edited cell got its new text.
        Public Event AfterCellEditComplete(sender As Object, e As CellEditEventArgs)

        Public ReadOnly Property Nodes As NodeCollection
        Public ReadOnly Property BackgroundStyle As New ElementStyle
        Public ReadOnly Property Styles As New ElementStyleCollection
        Public Property NodeStyle As ElementStyle
        Public Property NodesConnector As NodeConnector
        Public Property ExpandButtonType As eExpandButtonType = eExpandButtonType.Rectangle
        Public Property ExpandBackColor As Color = Color.Empty
        ''' <summary>
        ''' LicenseKey is only stored here and never read. DotNetBar uses it to check the license.
        ''' </summary>
        Public Property LicenseKey As String = ""
        Public Property PathSeparator As String = "\"
        ''' Whether cells may be edited in place (click on a cell of the selected node, or F2).
        Public Property CellEdit As Boolean
        ''' Whether a double click also expands or collapses the node.
        Public Property DoubleClickTogglesNode As Boolean = True
        Public Property FormattingEnabled As Boolean

        ''' The selected node, or Nothing.
        Public Property SelectedNode As Node
            Get
                If m_selected IsNot Nothing AndAlso m_selected.TreeControl IsNot Me Then m_selected = Nothing
                Return m_selected
            End Get
            Set(value As Node)
                m_selected = value
                Invalidate()
            End Set
        End Property

        ''' The selected nodes (none or the selected node).
        Public ReadOnly Property SelectedNodes As IList(Of Node)
            Get
                ' This list never holds more than one node, because this stub has no
                ' multi-selection. DotNetBar's AdvTree can return several selected nodes when
                ' MultiSelect is on.
                Dim list As New List(Of Node)
                If SelectedNode IsNot Nothing Then list.Add(m_selected)
                Return list.AsReadOnly()
            End Get
        End Property

        ''' Starts designer initialisation: expanding raises no BeforeExpand until EndInit.
        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
            m_init = True
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
            m_init = False
            NodesChanged()
        End Sub

        ''' Stops redrawing until EndUpdate.
        Public Sub BeginUpdate()
            m_update += 1
        End Sub

        ''' Redraws after BeginUpdate.
        Public Sub EndUpdate()
            If m_update > 0 Then m_update -= 1
            NodesChanged()
        End Sub

        ''' First node, depth first, whose Name equals name (Nothing if none).
        Public Function FindNodeByName(name As String) As Node
            Return FindIn(Nodes, name)
        End Function

        Private Function FindIn(list As NodeCollection, name As String) As Node
            For Each n In list
                If n.Name = name Then Return n
                Dim found = FindIn(n.Nodes, name)
                If found IsNot Nothing Then Return found
            Next
            Return Nothing
        End Function

        ''' Expands every node that has children (BeforeExpand is raised for each).
        Public Sub ExpandAll()
            For Each n In Nodes.ToArray()
                n.ExpandAll()
            Next
        End Sub

        ''' Collapses every node.
        Public Sub CollapseAll()
            For Each n In Nodes
                n.CollapseAllBelow()
            Next
            NodesChanged()
        End Sub

        ''' The node shown at a point in client coordinates, or Nothing.
        Public Function GetNodeAt(x As Integer, y As Integer) As Node
            EnsureLayout()
            Dim row = (y - AutoScrollPosition.Y)
            If row < 0 Then Return Nothing
            row \= RowHeight
            Return If(row < m_rows.Count, m_rows(row), Nothing)
        End Function

        ' ---- user actions, performed programmatically ----

        ''' Presses the mouse button on the node: selects it (if Selectable), raises NodeMouseDown (tree, then node).
        Public Sub MouseDownNode(node As Node, Optional button As MouseButtons = MouseButtons.Left)
            DoMouseDown(node, button, node.Bounds.X, node.Bounds.Y)
        End Sub

        ''' Clicks the node with the left button: NodeMouseDown, then NodeClick (tree, then node).
        Public Sub ClickNode(node As Node)
            DoMouseDown(node, MouseButtons.Left, node.Bounds.X, node.Bounds.Y)
            DoClick(node, node.Bounds.X, node.Bounds.Y)
        End Sub

        ''' Double-clicks the node: as ClickNode, then NodeMouseDown and NodeDoubleClick; then toggles it if DoubleClickTogglesNode.
        Public Sub DoubleClickNode(node As Node)
            ClickNode(node)
            DoMouseDown(node, MouseButtons.Left, node.Bounds.X, node.Bounds.Y)
            DoDoubleClick(node, node.Bounds.X, node.Bounds.Y)
        End Sub

        ''' Right-clicks the node: NodeMouseDown with the right button, then shows the node's ContextMenu (if any).
        Public Sub RightClickNode(node As Node)
            DoMouseDown(node, MouseButtons.Right, node.Bounds.X, node.Bounds.Y)
            ShowNodeMenu(node, New Point(node.Bounds.X, node.Bounds.Bottom))
        End Sub

        ''' Clicks the node's expand button: expands it (raising BeforeExpand) or collapses it.
        Public Sub ClickExpandButton(node As Node)
            If node.Expanded Then node.Collapse() Else node.Expand()
        End Sub

        ''' Presses the mouse on the node and drags it: NodeMouseDown, BeforeNodeDragStart, then NodeDragStart unless cancelled. True when the drag started.
        Public Function StartDrag(node As Node) As Boolean
            DoMouseDown(node, MouseButtons.Left, node.Bounds.X, node.Bounds.Y)
            Return DoDrag(node)
        End Function

        ''' Opens the in-place editor on the cell (as a click on it or F2): raises BeforeCellEdit; True when editing started.
        Public Function EditCell(cell As Cell) As Boolean
            Dim node = cell.Parent
            If node Is Nothing OrElse node.TreeControl IsNot Me OrElse Not CellEdit OrElse Not node.Editable OrElse
               Not cell.Editable OrElse Not cell.Enabled Then Return False
            If m_editCell IsNot Nothing Then FinishCellEdit(m_editCell, m_editor.Text)
            Dim e As New CellEditEventArgs(cell)
            RaiseEvent BeforeCellEdit(Me, e)
            If e.Cancel Then Return False
            m_editCell = cell
            Dim r = GetCellBounds(cell)
            m_editor.Font = Font
            m_editor.Text = cell.Text
            m_editor.Bounds = New Rectangle(r.X, r.Y, Math.Max(60, ClientSize.Width - r.X), RowHeight)
            m_editor.Visible = True
            If IsHandleCreated Then m_editor.Focus()
            m_editor.SelectAll()
            Return True
        End Function

        ''' Ends the edit of the cell being edited as Enter does: the cell gets newText, then AfterCellEditComplete is raised.
        Public Sub FinishCellEdit(cell As Cell, newText As String)
            If cell Is Nothing OrElse cell IsNot m_editCell Then Return
            m_editCell = Nothing
            m_editor.Visible = False
            cell.Text = newText
            RaiseEvent AfterCellEditComplete(Me, New CellEditEventArgs(cell))
        End Sub

        ' ---- the actions themselves ----

        Private Sub DoMouseDown(node As Node, button As MouseButtons, x As Integer, y As Integer)
            If node.Selectable Then SelectedNode = node
            Dim e As New TreeNodeMouseEventArgs(node, button, 1, x, y)
            RaiseEvent NodeMouseDown(Me, e)
            node.RaiseNodeMouseDown(e)
        End Sub

        Private Sub DoClick(node As Node, x As Integer, y As Integer)
            Dim e As New TreeNodeMouseEventArgs(node, MouseButtons.Left, 1, x, y)
            RaiseEvent NodeClick(Me, e)
            node.RaiseNodeClick(e)
        End Sub

        Private Sub DoDoubleClick(node As Node, x As Integer, y As Integer)
            Dim e As New TreeNodeMouseEventArgs(node, MouseButtons.Left, 2, x, y)
            RaiseEvent NodeDoubleClick(Me, e)
            node.RaiseNodeDoubleClick(e)
            If DoubleClickTogglesNode AndAlso node.HasChildNodes Then ClickExpandButton(node)
        End Sub

        Private Function DoDrag(node As Node) As Boolean
            If Not node.DragDropEnabled Then Return False
            Dim e As New AdvTreeNodeCancelEventArgs(node)
            RaiseEvent BeforeNodeDragStart(Me, e)
            If e.Cancel Then Return False
            RaiseEvent NodeDragStart(node, EventArgs.Empty)
            Return True
        End Function

        Private Sub ShowNodeMenu(node As Node, at As Point)
            Dim menu = TryCast(node.ContextMenu, ContextMenuStrip)
            If menu Is Nothing Then Return
            m_menuShown = True
            menu.Show(Me, at)
        End Sub

        Friend Function OnBeforeExpand(node As Node) As Boolean
            If m_init Then Return True
            Dim e As New AdvTreeNodeCancelEventArgs(node)
            RaiseEvent BeforeExpand(Me, e)
            Return Not e.Cancel
        End Function

        ' ---- layout ----

        Private ReadOnly Property RowHeight As Integer
            Get
                Return Math.Max(Font.Height + 4, 18)
            End Get
        End Property

        Friend Sub NodesChanged()
            m_layoutValid = False
            If m_update = 0 Then Invalidate()
        End Sub

        Private Sub EnsureLayout()
            If m_layoutValid Then Return
            m_layoutValid = True
            m_rows.Clear()
            m_levels.Clear()
            AddRows(Nodes, 0)
            If m_editCell IsNot Nothing AndAlso (m_editCell.Parent Is Nothing OrElse Not m_levels.ContainsKey(m_editCell.Parent)) Then
                m_editCell = Nothing
                m_editor.Visible = False
            End If
            Dim h = m_rows.Count * RowHeight
            If AutoScrollMinSize.Height <> h Then AutoScrollMinSize = New Size(0, h)
        End Sub

        Private Sub AddRows(list As NodeCollection, level As Integer)
            For Each n In list
                m_rows.Add(n)
                m_levels(n) = level
                If n.Expanded Then AddRows(n.Nodes, level + 1)
            Next
        End Sub

        Friend Function GetNodeBounds(node As Node) As Rectangle
            EnsureLayout()
            Dim i = m_rows.IndexOf(node)
            If i < 0 Then Return Rectangle.Empty
            Return RowBounds(node, i)
        End Function

        Private Function RowBounds(node As Node, i As Integer) As Rectangle
            Dim x = TextLeft(node)
            Dim w = 0
            For Each c In node.Cells
                w += CellWidth(c, node)
            Next
            Return New Rectangle(x, i * RowHeight + AutoScrollPosition.Y, Math.Max(w, 1), RowHeight)
        End Function

        Private Function GetCellBounds(cell As Cell) As Rectangle
            Dim node = cell.Parent
            Dim r = GetNodeBounds(node)
            Dim x = r.X
            For Each c In node.Cells
                Dim w = CellWidth(c, node)
                If c Is cell Then Return New Rectangle(x, r.Y, Math.Max(w, 20), r.Height)
                x += w
            Next
            Return r
        End Function

        Private Function CellAt(node As Node, x As Integer) As Cell
            Dim left = TextLeft(node)
            For Each c In node.Cells
                Dim w = CellWidth(c, node)
                If x >= left AndAlso x < left + w Then Return c
                left += w
            Next
            Return Nothing
        End Function

        Private Function TextLeft(node As Node) As Integer
            Dim level = 0
            m_levels.TryGetValue(node, level)
            Return AutoScrollPosition.X + level * Indent + Indent + 2
        End Function

        Private Function NodeFont(node As Node) As Font
            If node.Style IsNot Nothing AndAlso node.Style.Font IsNot Nothing Then Return node.Style.Font
            If NodeStyle IsNot Nothing AndAlso NodeStyle.Font IsNot Nothing Then Return NodeStyle.Font
            Return Font
        End Function

        Private Function CellWidth(c As Cell, node As Node) As Integer
            If c.Text = "" Then Return 0
            Return MarkupText.Measure(c.Text, NodeFont(node)).Width + CellGap
        End Function

        ' ---- drawing ----

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            MyBase.OnPaint(e)
            EnsureLayout()
            Dim g = e.Graphics
            Dim rh = RowHeight
            Dim first = Math.Max(0, -AutoScrollPosition.Y \ rh)
            For i = first To m_rows.Count - 1
                Dim node = m_rows(i)
                Dim y = i * rh + AutoScrollPosition.Y
                If y > ClientSize.Height Then Exit For
                Dim level = m_levels(node)
                Dim gx = AutoScrollPosition.X + level * Indent
                If node.HasChildNodes Then DrawGlyph(g, New Rectangle(gx + 3, y + (rh - 9) \ 2, 9, 9), node.Expanded)
                Dim r = RowBounds(node, i)
                ' The selected row is filled with one fixed colour, whatever styles are set.
                ' DotNetBar takes the selection colours from its styles and colour tables.
                If node Is SelectedNode Then
                    Using b As New SolidBrush(Color.FromArgb(204, 232, 255))
                        g.FillRectangle(b, r)
                    End Using
                End If
                Dim nodeFnt = NodeFont(node)
                Dim textColor = ForeColor
                If NodeStyle IsNot Nothing AndAlso Not NodeStyle.TextColor.IsEmpty Then textColor = NodeStyle.TextColor
                If node.Style IsNot Nothing AndAlso Not node.Style.TextColor.IsEmpty Then textColor = node.Style.TextColor
                Dim x = r.X
                For Each c In node.Cells
                    Dim w = CellWidth(c, node)
                    If w > 0 Then MarkupText.Render(g, c.Text, nodeFnt, If(c.Enabled, textColor, SystemColors.GrayText),
                                                    New Rectangle(x, y, w, rh), False, StringAlignment.Near, StringAlignment.Center)
                    x += w
                Next
            Next
        End Sub

        Private Sub DrawGlyph(g As Graphics, r As Rectangle, expanded As Boolean)
            If ExpandButtonType = eExpandButtonType.Triangle Then
                Dim pts = If(expanded,
                    {New Point(r.Left, r.Top + 2), New Point(r.Right, r.Top + 2), New Point(r.Left + r.Width \ 2, r.Bottom - 1)},
                    {New Point(r.Left + 2, r.Top), New Point(r.Left + 2, r.Bottom), New Point(r.Right - 1, r.Top + r.Height \ 2)})
                g.FillPolygon(Brushes.DimGray, pts)
                Return
            End If
            ' ExpandButtonType and ExpandBackColor are the only look-related properties this stub
            ' paints with. BackgroundStyle, Styles and NodesConnector are stored but never drawn,
            ' while DotNetBar paints the background style and connector lines from them.
            g.FillRectangle(If(ExpandBackColor.IsEmpty, SystemBrushes.Window, New SolidBrush(ExpandBackColor)), r)
            g.DrawRectangle(Pens.Gray, r)
            Dim cy = r.Top + r.Height \ 2
            g.DrawLine(Pens.Black, r.Left + 2, cy, r.Right - 2, cy)
            If Not expanded Then g.DrawLine(Pens.Black, r.Left + r.Width \ 2, r.Top + 2, r.Left + r.Width \ 2, r.Bottom - 2)
        End Sub

        Protected Overrides Sub OnScroll(se As ScrollEventArgs)
            MyBase.OnScroll(se)
            Invalidate()
        End Sub

        Protected Overrides Sub OnMouseWheel(e As MouseEventArgs)
            MyBase.OnMouseWheel(e)
            Invalidate()
        End Sub

        ' ---- mouse and keyboard ----

        Private Function OnGlyph(node As Node, x As Integer) As Boolean
            Dim gx = AutoScrollPosition.X + m_levels(node) * Indent
            Return node.HasChildNodes AndAlso x >= gx AndAlso x < gx + Indent
        End Function

        Protected Overrides Sub OnMouseDown(e As MouseEventArgs)
            MyBase.OnMouseDown(e)
            If Not Focused Then Focus()
            m_menuShown = False
            m_downNode = GetNodeAt(e.X, e.Y)
            m_downPoint = e.Location
            m_dragDone = False
            If m_downNode Is Nothing Then Return
            If e.Button = MouseButtons.Left AndAlso OnGlyph(m_downNode, e.X) Then
                Dim n = m_downNode
                m_downNode = Nothing
                ClickExpandButton(n)
                Return
            End If
            m_downWasSelected = m_downNode Is SelectedNode
            DoMouseDown(m_downNode, e.Button, e.X, e.Y)
        End Sub

        Protected Overrides Sub OnMouseMove(e As MouseEventArgs)
            MyBase.OnMouseMove(e)
            If e.Button = MouseButtons.Left AndAlso m_downNode IsNot Nothing AndAlso Not m_dragDone AndAlso
               (Math.Abs(e.X - m_downPoint.X) > SystemInformation.DragSize.Width OrElse Math.Abs(e.Y - m_downPoint.Y) > SystemInformation.DragSize.Height) Then
                m_dragDone = True
                DoDrag(m_downNode)
            End If
            Dim node = GetNodeAt(e.X, e.Y)
            Dim tip = ""
            If node IsNot Nothing Then
                Dim c = CellAt(node, e.X)
                tip = If(c IsNot Nothing AndAlso c.Tooltip <> "", c.Tooltip, node.Tooltip)
            End If
            If tip <> m_tipText Then
                m_tipText = tip
                m_tip.SetToolTip(Me, tip)
            End If
        End Sub

        Protected Overrides Sub OnMouseUp(e As MouseEventArgs)
            MyBase.OnMouseUp(e)
            Dim node = m_downNode
            m_downNode = Nothing
            If node Is Nothing OrElse m_dragDone OrElse GetNodeAt(e.X, e.Y) IsNot node Then Return
            If e.Button = MouseButtons.Right Then
                ShowNodeMenu(node, e.Location)
            ElseIf e.Button = MouseButtons.Left Then
                If m_skipClick Then
                    m_skipClick = False
                    Return
                End If
                DoClick(node, e.X, e.Y)
                Dim c = CellAt(node, e.X)
                If CellEdit AndAlso m_downWasSelected AndAlso c IsNot Nothing Then
                    m_pendingEdit = c
                    m_editTimer.Start()
                End If
            End If
        End Sub

        Protected Overrides Sub OnMouseDoubleClick(e As MouseEventArgs)
            MyBase.OnMouseDoubleClick(e)
            m_editTimer.Stop()
            m_pendingEdit = Nothing
            Dim node = GetNodeAt(e.X, e.Y)
            If node Is Nothing OrElse e.Button <> MouseButtons.Left OrElse OnGlyph(node, e.X) Then Return
            m_skipClick = True
            DoDoubleClick(node, e.X, e.Y)
        End Sub

        Protected Overrides Sub OnMouseLeave(e As EventArgs)
            MyBase.OnMouseLeave(e)
            m_tipText = ""
            m_tip.SetToolTip(Me, "")
        End Sub

        Protected Overrides Sub OnKeyDown(e As KeyEventArgs)
            MyBase.OnKeyDown(e)
            ' F2 is the only key this stub handles. Arrow keys do not move the selection or expand
            ' nodes as they do in DotNetBar's AdvTree.
            If e.KeyCode = Keys.F2 AndAlso SelectedNode IsNot Nothing Then
                For Each c In SelectedNode.Cells
                    If c.Text <> "" AndAlso c.Editable AndAlso c.Enabled Then
                        EditCell(c)
                        Exit For
                    End If
                Next
            End If
        End Sub

        Private Sub Editor_KeyDown(sender As Object, e As KeyEventArgs)
            If m_editCell Is Nothing Then Return
            If e.KeyCode = Keys.Enter Then
                e.SuppressKeyPress = True
                FinishCellEdit(m_editCell, m_editor.Text)
                Focus()
            ElseIf e.KeyCode = Keys.Escape Then
                e.SuppressKeyPress = True
                m_editCell = Nothing
                m_editor.Visible = False
                Focus()
            End If
        End Sub

        Protected Overrides Sub WndProc(ByRef m As Message)
            Const WM_CONTEXTMENU = &H7B
            If m.Msg = WM_CONTEXTMENU AndAlso m_menuShown Then
                m_menuShown = False
                Return
            End If
            MyBase.WndProc(m)
        End Sub

        Protected Overrides Sub Dispose(disposing As Boolean)
            If disposing Then
                m_editTimer.Dispose()
                m_tip.Dispose()
            End If
            MyBase.Dispose(disposing)
        End Sub
    End Class

End Namespace
