' Stand-in for the DotNetBar SuperGrid (SuperGridControl, GridPanel, GridColumn, GridRow, GridCell),
' written for this project: the grid is shown with a WinForms ListView in Details view, whose
' check boxes are the rows' check boxes.
Imports System.ComponentModel

Namespace DevComponents.DotNetBar.SuperGrid

    ''' What is selected when the grid first shows.
    Public Enum RelativeSelection
        None
        Row
        Cell
    End Enum

    ''' Whether the user selects cells or whole rows.
    Public Enum SelectionGranularity
        Cell
        Row
        RowWithCellHighlight
    End Enum

    ''' How a column's width is found.
    Public Enum ColumnAutoSizeMode
        NotSet
        None
        Fill
        AllCells
    End Enum

    ''' Editor type of a column holding a drop-down tree (kept as a type name only).
    Public Class GridComboTreeEditControl
    End Class

    ''' Editor type of a column holding a combo box (kept as a type name only).
    Public Class GridComboBoxExEditControl
    End Class

    ''' Colours of the filter expression editor (kept as data).
    Public Class FilterExprColors
        Public Property SysFunction As Color = Color.Empty
    End Class

    ''' A column of the grid.
    Public Class GridColumn
        Inherits Component
        Private m_name As String = ""
        Private m_width As Integer = 100
        Private m_mode As ColumnAutoSizeMode = ColumnAutoSizeMode.NotSet

        ''' Raised when something shown changes.
        Friend Event Changed As EventHandler

        ''' The column's name, shown as its header.
        Public Property Name As String
            Get
                Return m_name
            End Get
            Set(value As String)
                m_name = If(value, "")
                RaiseEvent Changed(Me, EventArgs.Empty)
            End Set
        End Property

        Public Property Width As Integer
            Get
                Return m_width
            End Get
            Set(value As Integer)
                m_width = value
                RaiseEvent Changed(Me, EventArgs.Empty)
            End Set
        End Property

        ''' Fill shares the width left by the other columns.
        Public Property AutoSizeMode As ColumnAutoSizeMode
            Get
                Return m_mode
            End Get
            Set(value As ColumnAutoSizeMode)
                m_mode = value
                RaiseEvent Changed(Me, EventArgs.Empty)
            End Set
        End Property
        Public Property AllowEdit As Boolean = True
        Public Property [ReadOnly] As Boolean
        Public Property EditorType As Type
    End Class

    ''' One cell of a row.
    Public Class GridCell
        Private ReadOnly m_row As GridRow
        Private ReadOnly m_index As Integer
        Private m_value As Object

        Friend Sub New(row As GridRow, index As Integer, value As Object)
            m_row = row
            m_index = index
            m_value = value
        End Sub

        ''' The cell's value; the grid shows its text.
        Public Property Value As Object
            Get
                Return m_value
            End Get
            Set(value As Object)
                m_value = value
                m_row.Item.SubItems(m_index).Text = If(value Is Nothing, "", value.ToString())
            End Set
        End Property
    End Class

    ''' A row: its cells (one per column), check box and selection.
    Public Class GridRow
        Friend ReadOnly Item As New ListViewItem
        Private ReadOnly m_cells As New List(Of GridCell)

        ''' Creates a row with one cell per value, in column order.
        Public Sub New(ParamArray values As Object())
            Item.Tag = Me
            For i = 0 To values.Length - 1
                Dim text = If(values(i) Is Nothing, "", values(i).ToString())
                If i = 0 Then Item.Text = text Else Item.SubItems.Add(text)
                m_cells.Add(New GridCell(Me, i, values(i)))
            Next
        End Sub

        Public Property Tag As Object

        ''' The row's cells by column index.
        Public ReadOnly Property Cells(index As Integer) As GridCell
            Get
                While m_cells.Count <= index
                    If m_cells.Count > 0 Then Item.SubItems.Add("")
                    m_cells.Add(New GridCell(Me, m_cells.Count, Nothing))
                End While
                Return m_cells(index)
            End Get
        End Property

        ''' The row's check box (shown when the grid has CheckBoxes).
        Public Property Checked As Boolean
            Get
                Return Item.Checked
            End Get
            Set(value As Boolean)
                Item.Checked = value
            End Set
        End Property

        ''' Whether the row is selected (the user selects rows by clicking them).
        Public Property IsSelected As Boolean
            Get
                Return Item.Selected
            End Get
            Set(value As Boolean)
                Item.Selected = value
            End Set
        End Property
    End Class

    ''' The rows of a grid panel.
    Public Class GridRowCollection
        Inherits System.Collections.ObjectModel.Collection(Of GridRow)
        Friend View As ListView

        Protected Overrides Sub InsertItem(index As Integer, item As GridRow)
            MyBase.InsertItem(index, item)
            View.Items.Insert(index, item.Item)
        End Sub

        Protected Overrides Sub RemoveItem(index As Integer)
            View.Items.Remove(Me(index).Item)
            MyBase.RemoveItem(index)
        End Sub

        Protected Overrides Sub ClearItems()
            View.Items.Clear()
            MyBase.ClearItems()
        End Sub
    End Class

    ''' The columns of a grid panel.
    Public Class GridColumnCollection
        Inherits System.Collections.ObjectModel.Collection(Of GridColumn)
        Friend Event Changed As EventHandler

        Protected Overrides Sub InsertItem(index As Integer, item As GridColumn)
            MyBase.InsertItem(index, item)
            AddHandler item.Changed, AddressOf ColumnChanged
            ColumnChanged(item, EventArgs.Empty)
        End Sub

        Protected Overrides Sub RemoveItem(index As Integer)
            RemoveHandler Me(index).Changed, AddressOf ColumnChanged
            MyBase.RemoveItem(index)
            ColumnChanged(Me, EventArgs.Empty)
        End Sub

        Protected Overrides Sub ClearItems()
            For Each c In Me
                RemoveHandler c.Changed, AddressOf ColumnChanged
            Next
            MyBase.ClearItems()
            ColumnChanged(Me, EventArgs.Empty)
        End Sub

        Private Sub ColumnChanged(sender As Object, e As EventArgs)
            RaiseEvent Changed(Me, EventArgs.Empty)
        End Sub
    End Class

    ''' The grid's table: columns, rows and their options.
    Public Class GridPanel
        Private ReadOnly m_view As ListView

        Friend Sub New(view As ListView)
            m_view = view
            Rows.View = view
        End Sub

        Public ReadOnly Property Columns As New GridColumnCollection
        Public ReadOnly Property Rows As New GridRowCollection
        Public Property InitialSelection As RelativeSelection
        Public Property SelectionGranularity As SelectionGranularity = SelectionGranularity.Cell
        Public Property ShowRowHeaders As Boolean = True
        Public Property UseAlternateRowStyle As Boolean

        ''' Whether each row shows a check box.
        Public Property CheckBoxes As Boolean
            Get
                Return m_view.CheckBoxes
            End Get
            Set(value As Boolean)
                m_view.CheckBoxes = value
            End Set
        End Property
    End Class

    ''' A grid control showing its PrimaryGrid.
    Public Class SuperGridControl
        Inherits Control
        Private ReadOnly m_view As New ListView With {.Dock = DockStyle.Fill, .View = View.Details, .FullRowSelect = True,
                                                      .GridLines = True, .HideSelection = False, .MultiSelect = True}

        ''' Creates an empty grid.
        Public Sub New()
            PrimaryGrid = New GridPanel(m_view)
            AddHandler PrimaryGrid.Columns.Changed, Sub(s, e) ShowColumns()
            Controls.Add(m_view)
            Size = New Size(200, 150)
        End Sub

        Public ReadOnly Property PrimaryGrid As GridPanel
        Public ReadOnly Property FilterExprColors As New FilterExprColors
        Public Property LicenseKey As String = ""

        Private Sub ShowColumns()
            m_view.Columns.Clear()
            For Each c In PrimaryGrid.Columns
                m_view.Columns.Add(c.Name, c.Width)
            Next
            FitColumns()
        End Sub

        Private Sub FitColumns()
            If PrimaryGrid Is Nothing Then Return
            Dim cols = PrimaryGrid.Columns
            If m_view.Columns.Count <> cols.Count Then Return
            Dim fixedW = 0, fills = 0
            For Each c In cols
                If c.AutoSizeMode = ColumnAutoSizeMode.Fill Then fills += 1 Else fixedW += c.Width
            Next
            If fills = 0 Then Return
            Dim share = Math.Max(40, (m_view.ClientSize.Width - fixedW - 4) \ fills)
            For i = 0 To cols.Count - 1
                If cols(i).AutoSizeMode = ColumnAutoSizeMode.Fill Then m_view.Columns(i).Width = share
            Next
        End Sub

        Protected Overrides Sub OnLayout(levent As LayoutEventArgs)
            MyBase.OnLayout(levent)
            FitColumns()
        End Sub
    End Class

End Namespace
