' Stand-in for the DotNetBar AdvTree model (Node, Cell, their collections, NodeConnector and the
' tree's event arguments), written for this project from the add-in's calls.
Imports System.ComponentModel
Imports DevComponents.DotNetBar

Namespace DevComponents.AdvTree

    ''' Look of the expand button in front of a node.
    Public Enum eExpandButtonType
        Rectangle
        Ellipse
        Triangle
    End Enum

    ''' One text part of a node; Cells(0) is the node's own text.
    Public Class Cell
        Private m_text As String = ""
        Private m_enabled As Boolean = True

        ''' Creates an empty, editable cell.
        Public Sub New()
        End Sub

        ''' The text, markup included; drawn without the tags.
        Public Property Text As String
            Get
                Return m_text
            End Get
            Set(value As String)
                m_text = If(value, "")
                If Parent IsNot Nothing Then Parent.Changed()
            End Set
        End Property

        Public Property Name As String = ""
        Public Property Tooltip As String = ""
        ''' Whether the user may edit the cell in place (the tree's CellEdit must be on too).
        Public Property Editable As Boolean = True

        ''' A disabled cell is drawn grey and cannot be edited.
        Public Property Enabled As Boolean
            Get
                Return m_enabled
            End Get
            Set(value As Boolean)
                m_enabled = value
                If Parent IsNot Nothing Then Parent.Changed()
            End Set
        End Property

        ''' The node the cell belongs to.
        Public ReadOnly Property Parent As Node
            Get
                Return m_parent
            End Get
        End Property
        Friend m_parent As Node
    End Class

    ''' The cells of a node.
    Public Class CellCollection
        Inherits System.Collections.ObjectModel.Collection(Of Cell)
        Private ReadOnly m_owner As Node

        Friend Sub New(owner As Node)
            m_owner = owner
        End Sub

        Protected Overrides Sub InsertItem(index As Integer, item As Cell)
            MyBase.InsertItem(index, item)
            item.m_parent = m_owner
            m_owner.Changed()
        End Sub

        Protected Overrides Sub RemoveItem(index As Integer)
            Me(index).m_parent = Nothing
            MyBase.RemoveItem(index)
            m_owner.Changed()
        End Sub

        Protected Overrides Sub ClearItems()
            For Each c In Me
                c.m_parent = Nothing
            Next
            MyBase.ClearItems()
            m_owner.Changed()
        End Sub
    End Class

    ''' A tree node: its own text is Cells(0); more cells follow it on the same row.
    Public Class Node
        Private m_expanded As Boolean
        Private m_style As ElementStyle
        Friend m_tree As AdvTree
        Friend m_parent As Node
        Friend m_owner As NodeCollection

        ''' Creates a node with one empty cell.
        Public Sub New()
            Cells = New CellCollection(Me)
            Nodes = New NodeCollection(Me, Nothing)
            Cells.Add(New Cell())
        End Sub

        ''' Raised (sender = this node) when the user clicks the node.
        Public Event NodeClick As EventHandler
        ''' Raised (sender = this node) when the user double-clicks the node.
        Public Event NodeDoubleClick As EventHandler
        ''' Raised (sender = this node, e = a MouseEventArgs) when a mouse button goes down on the node.
        Public Event NodeMouseDown As EventHandler

        ''' The node's own text, the same as Cells(0).Text.
        Public Property Text As String
            Get
                Return Cells(0).Text
            End Get
            Set(value As String)
                Cells(0).Text = value
            End Set
        End Property

        Public Property Name As String = ""
        Public Property Tag As Object
        Public ReadOnly Property Cells As CellCollection
        Public ReadOnly Property Nodes As NodeCollection
        ''' Shown as a plain tooltip when the mouse rests on the node.
        Public Property Tooltip As String = ""
        ''' Whether a click selects the node.
        Public Property Selectable As Boolean = True
        ''' Whether the node's cells may be edited.
        Public Property Editable As Boolean = True
        ''' Whether the user may drag the node.
        Public Property DragDropEnabled As Boolean = True
        ''' The ContextMenuStrip shown on a right click on the node, or Nothing.
        Public Property ContextMenu As Object

        ''' Font and text colour used for the node's text when set.
        Public Property Style As ElementStyle
            Get
                Return m_style
            End Get
            Set(value As ElementStyle)
                m_style = value
                Changed()
            End Set
        End Property

        ''' The parent node, Nothing for a top-level node.
        Public ReadOnly Property Parent As Node
            Get
                Return m_parent
            End Get
        End Property

        ''' The AdvTree the node is in (through its parents), or Nothing.
        Public ReadOnly Property TreeControl As AdvTree
            Get
                Dim n = Me
                While n.m_parent IsNot Nothing
                    n = n.m_parent
                End While
                Return n.m_tree
            End Get
        End Property

        Public ReadOnly Property HasChildNodes As Boolean
            Get
                Return Nodes.Count > 0
            End Get
        End Property

        ''' The texts from the top-level node down to this one, joined by the tree's PathSeparator.
        Public ReadOnly Property FullPath As String
            Get
                Dim tree = TreeControl
                Dim sep = If(tree Is Nothing, "\", tree.PathSeparator)
                Return If(m_parent Is Nothing, Text, m_parent.FullPath & sep & Text)
            End Get
        End Property

        ''' The node's row in the tree's client coordinates (empty when not shown).
        Public ReadOnly Property Bounds As Rectangle
            Get
                Dim tree = TreeControl
                Return If(tree Is Nothing, Rectangle.Empty, tree.GetNodeBounds(Me))
            End Get
        End Property

        ''' Expanded state; setting True expands as Expand() does.
        Public Property Expanded As Boolean
            Get
                Return m_expanded
            End Get
            Set(value As Boolean)
                If value Then Expand() Else Collapse()
            End Set
        End Property

        ''' Expands the node; in a tree, BeforeExpand is raised first and may cancel.
        Public Sub Expand()
            If m_expanded Then Return
            Dim tree = TreeControl
            If tree IsNot Nothing AndAlso Not tree.OnBeforeExpand(Me) Then Return
            m_expanded = True
            Changed()
        End Sub

        ''' Collapses the node.
        Public Sub Collapse()
            If Not m_expanded Then Return
            m_expanded = False
            Changed()
        End Sub

        ''' Expands this node and every node below it that has children.
        Public Sub ExpandAll()
            If HasChildNodes Then Expand()
            For Each child In Nodes.ToArray()
                child.ExpandAll()
            Next
        End Sub

        Friend Sub CollapseAllBelow()
            m_expanded = False
            For Each child In Nodes
                child.CollapseAllBelow()
            Next
        End Sub

        Friend Sub Changed()
            Dim tree = TreeControl
            If tree IsNot Nothing Then tree.NodesChanged()
        End Sub

        Friend Sub RaiseNodeClick(e As EventArgs)
            RaiseEvent NodeClick(Me, e)
        End Sub

        Friend Sub RaiseNodeDoubleClick(e As EventArgs)
            RaiseEvent NodeDoubleClick(Me, e)
        End Sub

        Friend Sub RaiseNodeMouseDown(e As EventArgs)
            RaiseEvent NodeMouseDown(Me, e)
        End Sub

        Public Overrides Function ToString() As String
            Return Text
        End Function
    End Class

    ''' The child nodes of a node, or the top-level nodes of a tree.
    Public Class NodeCollection
        Inherits System.Collections.ObjectModel.Collection(Of Node)
        Private ReadOnly m_node As Node
        Private ReadOnly m_tree As AdvTree

        Friend Sub New(ownerNode As Node, ownerTree As AdvTree)
            m_node = ownerNode
            m_tree = ownerTree
        End Sub

        ''' Adds several nodes.
        Public Sub AddRange(nodes As Node())
            For Each n In nodes
                Add(n)
            Next
        End Sub

        ''' The nodes as an array.
        Public Function ToArray() As Node()
            Return Items.ToArray()
        End Function

        ''' Sorts the nodes with the comparer (which compares two Nodes).
        Public Sub Sort(comparer As IComparer)
            DirectCast(Items, List(Of Node)).Sort(Function(a, b) comparer.Compare(a, b))
            Changed()
        End Sub

        Protected Overrides Sub InsertItem(index As Integer, item As Node)
            If item.m_owner IsNot Nothing Then
                Dim old = item.m_owner
                Dim oldIndex = old.IndexOf(item)
                old.RemoveItem(oldIndex)
                If old Is Me AndAlso oldIndex < index Then index -= 1
            End If
            MyBase.InsertItem(index, item)
            Attach(item)
            Changed()
        End Sub

        Protected Overrides Sub RemoveItem(index As Integer)
            Dim tree = Owner()
            Detach(Me(index))
            MyBase.RemoveItem(index)
            If tree IsNot Nothing Then tree.NodesChanged()
        End Sub

        Protected Overrides Sub ClearItems()
            Dim tree = Owner()
            For Each n In Me
                Detach(n)
            Next
            MyBase.ClearItems()
            If tree IsNot Nothing Then tree.NodesChanged()
        End Sub

        Private Sub Attach(n As Node)
            n.m_owner = Me
            n.m_parent = m_node
            n.m_tree = m_tree
        End Sub

        Private Sub Detach(n As Node)
            n.m_owner = Nothing
            n.m_parent = Nothing
            n.m_tree = Nothing
        End Sub

        Private Function Owner() As AdvTree
            Return If(m_tree, If(m_node Is Nothing, Nothing, m_node.TreeControl))
        End Function

        Private Sub Changed()
            Dim tree = Owner()
            If tree IsNot Nothing Then tree.NodesChanged()
        End Sub
    End Class

    ''' Lines drawn between nodes (kept as data).
    Public Class NodeConnector
        Inherits Component
        Public Property LineColor As Color = SystemColors.ControlText
    End Class

    ''' Arguments of BeforeExpand and BeforeNodeDragStart: the node, and Cancel to stop the action.
    Public Class AdvTreeNodeCancelEventArgs
        Inherits CancelEventArgs
        Public Sub New(node As Node)
            Me.Node = node
        End Sub
        Public ReadOnly Property Node As Node
    End Class

    ''' Arguments of the tree's node mouse events: the node and the mouse state.
    Public Class TreeNodeMouseEventArgs
        Inherits MouseEventArgs
        Public Sub New(node As Node, button As MouseButtons, clicks As Integer, x As Integer, y As Integer)
            MyBase.New(button, clicks, x, y, 0)
            Me.Node = node
        End Sub
        Public ReadOnly Property Node As Node
    End Class

    ''' Arguments of BeforeCellEdit and AfterCellEditComplete: the cell, and Cancel to stop the edit.
    Public Class CellEditEventArgs
        Inherits CancelEventArgs
        Public Sub New(cell As Cell)
            Me.Cell = cell
        End Sub
        Public ReadOnly Property Cell As Cell
    End Class

    ''' Arguments of BeforeNodeDrop: the node dropped.
    Public Class TreeDragDropEventArgs
        Inherits AdvTreeNodeCancelEventArgs
        Public Sub New(node As Node)
            MyBase.New(node)
        End Sub
    End Class

End Namespace
