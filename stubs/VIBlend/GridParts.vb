' Stands in for the parts of the commercial VIBlend vDataGridView (outside code that can't be had
' here): its rows and columns hierarchies, their items and cells, bound fields, cell editors, mouse
' event arguments and the row colours.
Imports VIBlend.Utilities
Imports VIBlend.WinForms.Utilities

Namespace VIBlend.WinForms.DataGridView

    ' The rows or the columns of a grid.
    Public Class Hierarchy
        Private ReadOnly mGrid As vDataGridView
        Private mFixed As Boolean
        Friend ReadOnly Selected As New List(Of HierarchyItem)

        Public ReadOnly Property Items As New List(Of HierarchyItem)
        Public Property AllowDragDrop As Boolean                ' nothing is dragged in this stand-in

        Friend Sub New(ByVal grid As vDataGridView)
            mGrid = grid
        End Sub

        Friend Sub Reset()
            Items.Clear()
            Selected.Clear()
        End Sub

        Public ReadOnly Property SelectedItems As HierarchyItem()
            Get
                Return Selected.ToArray()
            End Get
        End Property

        Public Sub SelectItem(ByVal item As HierarchyItem)
            If Not Selected.Contains(item) Then Selected.Add(item)
            mGrid.Invalidate()
        End Sub

        Public Sub ClearSelection()
            Selected.Clear()
            mGrid.Invalidate()
        End Sub

        Public Sub ExpandAllItems()
            SetExpanded(Items, True)
        End Sub

        Public Sub CollapseAllItems()
            SetExpanded(Items, False)
        End Sub

        Private Sub SetExpanded(ByVal list As List(Of HierarchyItem), ByVal value As Boolean)
            For Each item As HierarchyItem In list
                item.Expanded = value
                SetExpanded(item.Items, value)
            Next
            mGrid.Invalidate()
        End Sub

        ' All items at every level.
        Public ReadOnly Property TotalItemsCount As Integer
            Get
                Return CountAll(Items)
            End Get
        End Property

        Private Shared Function CountAll(ByVal list As List(Of HierarchyItem)) As Integer
            Return list.Count + list.Sum(Function(x) CountAll(x.Items))
        End Function

        ' Fixing the columns sizes each one to its header text.
        Public Property Fixed As Boolean
            Get
                Return mFixed
            End Get
            Set(ByVal value As Boolean)
                mFixed = value
                If value AndAlso Me Is mGrid.ColumnsHierarchy Then
                    For Each item As HierarchyItem In Items
                        item.Width = mGrid.HeaderWidth(item.Caption)
                    Next
                End If
            End Set
        End Property
    End Class

    ' A row (group row or record row) or a column.
    Public Class HierarchyItem
        Public ReadOnly Property Items As New List(Of HierarchyItem)
        Public ReadOnly Property Cells As New List(Of GridCell)
        Public ReadOnly Property Caption As String
        Public ReadOnly Property BoundFieldIndex As Integer     ' record index in the DataSource from 0; -1 on group rows and columns
        Public ReadOnly Property ItemIndex As Integer           ' place among the items of its parent
        Public Property CellsStyle As GridCellStyle
        Public Property Width As Integer
        Public Property Hidden As Boolean
        Public Property CellsEditor As GridCellEditor
        Friend Expanded As Boolean
        Friend Field As BoundField                              ' columns: the field they show

        Friend Sub New(ByVal caption As String, ByVal boundFieldIndex As Integer, ByVal itemIndex As Integer)
            Me.Caption = caption
            Me.BoundFieldIndex = boundFieldIndex
            Me.ItemIndex = itemIndex
        End Sub
    End Class

    Public Class GridCell
        Public ReadOnly Property RowItem As HierarchyItem
        Public Property Value As Object
        Friend ReadOnly ColumnIndex As Integer

        Friend Sub New(ByVal row As HierarchyItem, ByVal col As Integer)
            RowItem = row
            ColumnIndex = col
        End Sub
    End Class

    ' A column header and the property of the records it shows.
    Public Class BoundField
        Friend ReadOnly Text As String
        Friend ReadOnly DataField As String

        Public Sub New(ByVal text As String, ByVal dataField As String)
            Me.Text = text
            Me.DataField = dataField
        End Sub
    End Class

    Public Class CellMouseEventArgs
        Inherits EventArgs
        Public ReadOnly Property Button As MouseButtons
        Public ReadOnly Property Cell As GridCell

        Friend Sub New(ByVal button As MouseButtons, ByVal cell As GridCell)
            Me.Button = button
            Me.Cell = cell
        End Sub
    End Class

    ' A cell editor: EditCell is the cell being edited.
    Public Class GridCellEditor
        Public Property EditCell As GridCell
    End Class

    Public Class TextBoxEditor
        Inherits GridCellEditor
        Public Property ActivationFlags As EditorActivationFlags = EditorActivationFlags.MouseDoubleClick
    End Class

    Public Class CheckBoxEditor
        Inherits GridCellEditor
    End Class

    <Flags> Public Enum EditorActivationFlags
        MouseClick = 1
        MouseDoubleClick = 2
    End Enum

    ' One look for every theme here; each call gives a theme with its own cell style.
    Public Class GridTheme
        Public ReadOnly Property GridCellStyle As New GridCellStyle

        Public Shared Function GetDefaultTheme(ByVal theme As VIBLEND_THEME) As GridTheme
            Return New GridTheme
        End Function
    End Class

    ' The look of a row's cells: its background.
    Public Class GridCellStyle
        Public Property FillStyle As FillStyle = New FillStyleSolid(SystemColors.Window)
    End Class

End Namespace
