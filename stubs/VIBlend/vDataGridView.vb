' Stands in for the vDataGridView control of the commercial VIBlend WinForms suite (outside code
' that can't be had here): an owner-drawn grid that binds the records of a collection, groups them
' under one row per value of the grouping field, lets rows be selected, expanded, collapsed and
' coloured, and edits the cells of a column that has a TextBoxEditor.
Namespace VIBlend.WinForms.DataGridView

    Public Class vDataGridView
        Inherits ScrollableControl

        Public Event CellMouseDown(ByVal sender As Object, ByVal args As CellMouseEventArgs)

        Public ReadOnly Property BoundFields As New List(Of BoundField)
        Public ReadOnly Property GroupingColumns As New List(Of BoundField)
        Public Property GroupingEnabled As Boolean
        Public Property DataSource As Object
        Public Property EnableToolTips As Boolean
        Public ReadOnly Property RowsHierarchy As Hierarchy
        Public ReadOnly Property ColumnsHierarchy As Hierarchy

        Private ReadOnly mRecords As New List(Of Object)      ' the DataSource items of the last DataBind
        Private ReadOnly mEdit As New TextBox With {.Visible = False, .BorderStyle = BorderStyle.FixedSingle}
        Private mEditor As TextBoxEditor                        ' set while a cell is being edited
        Private ReadOnly mTip As New ToolTip
        Private mTipText As String = ""

        Public Sub New()
            RowsHierarchy = New Hierarchy(Me)
            ColumnsHierarchy = New Hierarchy(Me)
            SetStyle(ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.ResizeRedraw Or ControlStyles.Selectable, True)
            AutoScroll = True
            BackColor = SystemColors.Window
            Me.Controls.Add(mEdit)
            AddHandler mEdit.KeyDown, AddressOf Edit_KeyDown
            AddHandler mEdit.Leave, Sub() EndEdit(True)
        End Sub

        ''' <summary>
        ''' Builds the columns (grouping columns first, then one per BoundField) and the rows: a group
        ''' row per distinct value of the grouping field (caption = that value, collapsed) holding a
        ''' row per record with the values of the bound properties. An empty source gives no columns.
        ''' </summary>
        Public Sub DataBind()
            EndEdit(False)
            RowsHierarchy.Reset()
            ColumnsHierarchy.Reset()
            mRecords.Clear()
            If DataSource IsNot Nothing Then
                For Each rec As Object In CType(DataSource, IEnumerable)
                    mRecords.Add(rec)
                Next
            End If
            If mRecords.Count > 0 Then
                Dim groups As List(Of BoundField) = If(GroupingEnabled, GroupingColumns, New List(Of BoundField))
                For Each f As BoundField In groups.Concat(BoundFields)
                    ColumnsHierarchy.Items.Add(New HierarchyItem(f.Text, -1, ColumnsHierarchy.Items.Count) With {.Field = f, .Width = HeaderWidth(f.Text)})
                Next
                For i As Integer = 0 To mRecords.Count - 1
                    Dim items As List(Of HierarchyItem) = RowsHierarchy.Items
                    For Each g As BoundField In groups
                        Dim key As String = Convert.ToString(ValueOf(mRecords(i), g))
                        Dim grp As HierarchyItem = items.Find(Function(x) x.BoundFieldIndex < 0 AndAlso x.Caption = key)
                        If grp Is Nothing Then grp = NewRow(items, key, -1)
                        items = grp.Items
                    Next
                    Dim row As HierarchyItem = NewRow(items, "", i)
                    For c As Integer = groups.Count To ColumnsHierarchy.Items.Count - 1
                        row.Cells(c).Value = ValueOf(mRecords(i), ColumnsHierarchy.Items(c).Field)
                    Next
                Next
            End If
            Invalidate()
        End Sub

        ' Empties the grid: fields, grouping, source, columns and rows.
        Public Sub Clear()
            BoundFields.Clear()
            GroupingColumns.Clear()
            DataSource = Nothing
            DataBind()
        End Sub

        Private Function NewRow(ByVal items As List(Of HierarchyItem), ByVal caption As String, ByVal index As Integer) As HierarchyItem
            Dim row As New HierarchyItem(caption, index, items.Count)
            For c As Integer = 0 To ColumnsHierarchy.Items.Count - 1
                row.Cells.Add(New GridCell(row, c))
            Next
            items.Add(row)
            Return row
        End Function

        ' An unbound field (empty property name) has no value.
        Private Function ValueOf(ByVal rec As Object, ByVal f As BoundField) As Object
            If f.DataField = "" Then Return Nothing
            Return CallByName(rec, f.DataField, CallType.Get)
        End Function

        Friend Function HeaderWidth(ByVal text As String) As Integer
            Return TextRenderer.MeasureText(text, Font).Width + 10
        End Function

        Private ReadOnly Property RowHeight As Integer
            Get
                Return Font.Height + 6
            End Get
        End Property

        ' Rows on screen from top to bottom: each item, then its items when it is expanded.
        Private Function VisibleRows(Optional ByVal items As List(Of HierarchyItem) = Nothing, Optional ByVal list As List(Of HierarchyItem) = Nothing) As List(Of HierarchyItem)
            If list Is Nothing Then list = New List(Of HierarchyItem)
            For Each item As HierarchyItem In If(items, RowsHierarchy.Items)
                list.Add(item)
                If item.Expanded Then VisibleRows(item.Items, list)
            Next
            Return list
        End Function

        ' Left edge of column c on screen (hidden columns take no room).
        Private Function ColumnX(ByVal c As Integer) As Integer
            Return AutoScrollPosition.X + ColumnsHierarchy.Items.Take(c).Where(Function(x) Not x.Hidden).Sum(Function(x) x.Width)
        End Function

        ' The row under point p (Nothing on the header or below the rows) and its column in col (-1 if none).
        Private Function HitTest(ByVal p As Point, ByRef col As Integer) As HierarchyItem
            col = -1
            For c As Integer = 0 To ColumnsHierarchy.Items.Count - 1
                If Not ColumnsHierarchy.Items(c).Hidden AndAlso p.X >= ColumnX(c) AndAlso p.X < ColumnX(c) + ColumnsHierarchy.Items(c).Width Then col = c
            Next
            Dim rows As List(Of HierarchyItem) = VisibleRows()
            Dim r As Integer = (p.Y - AutoScrollPosition.Y - RowHeight) \ RowHeight
            If p.Y < RowHeight OrElse r >= rows.Count Then Return Nothing
            Return rows(r)
        End Function

        ' The expander box of a group row sits at the left of its row.
        Private Function OnExpander(ByVal row As HierarchyItem, ByVal x As Integer) As Boolean
            Return row.Items.Count > 0 AndAlso x - AutoScrollPosition.X < 16
        End Function

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            Dim g As Graphics = e.Graphics, h As Integer = RowHeight, rows As List(Of HierarchyItem) = VisibleRows()
            Dim total As Integer = ColumnX(ColumnsHierarchy.Items.Count) - AutoScrollPosition.X
            Dim need As New Size(total, h * (rows.Count + 1))
            If AutoScrollMinSize <> need Then AutoScrollMinSize = need
            Dim sf As New StringFormat(StringFormatFlags.NoWrap) With {.Trimming = StringTrimming.EllipsisCharacter, .LineAlignment = StringAlignment.Center}
            Dim x0 As Integer = AutoScrollPosition.X
            For r As Integer = 0 To rows.Count - 1
                Dim y As Integer = h * (r + 1) + AutoScrollPosition.Y, row As HierarchyItem = rows(r)
                If y + h <= h OrElse y > ClientSize.Height Then Continue For
                Dim sel As Boolean = RowsHierarchy.Selected.Contains(row)
                If sel Then
                    g.FillRectangle(SystemBrushes.Highlight, x0, y, total, h)
                ElseIf row.CellsStyle IsNot Nothing Then
                    row.CellsStyle.FillStyle.Fill(g, New Rectangle(x0, y, total, h))
                ElseIf row.BoundFieldIndex < 0 Then
                    g.FillRectangle(SystemBrushes.ControlLight, x0, y, total, h)
                End If
                Using t As New SolidBrush(If(sel, SystemColors.HighlightText, ForeColor))
                    If row.BoundFieldIndex < 0 Then
                        If row.Items.Count > 0 Then
                            g.DrawRectangle(Pens.Gray, x0 + 3, y + h \ 2 - 4, 8, 8)
                            g.DrawLine(Pens.Black, x0 + 5, y + h \ 2, x0 + 9, y + h \ 2)
                            If Not row.Expanded Then g.DrawLine(Pens.Black, x0 + 7, y + h \ 2 - 2, x0 + 7, y + h \ 2 + 2)
                        End If
                        g.DrawString(row.Caption, Font, t, New RectangleF(x0 + 16, y, Math.Max(total - 16, 0), h), sf)
                    Else
                        For c As Integer = 0 To ColumnsHierarchy.Items.Count - 1
                            If ColumnsHierarchy.Items(c).Hidden Then Continue For
                            Dim x As Integer = ColumnX(c), w As Integer = ColumnsHierarchy.Items(c).Width
                            g.DrawString(Convert.ToString(row.Cells(c).Value), Font, t, New RectangleF(x + 2, y, Math.Max(w - 4, 0), h), sf)
                            g.DrawLine(Pens.Gainsboro, x + w - 1, y, x + w - 1, y + h - 1)
                        Next
                    End If
                    g.DrawLine(Pens.Gainsboro, x0, y + h - 1, x0 + total, y + h - 1)
                End Using
            Next
            ' Header row, kept at the top while the rows scroll.
            g.FillRectangle(SystemBrushes.Control, 0, 0, ClientSize.Width, h)
            For c As Integer = 0 To ColumnsHierarchy.Items.Count - 1
                If ColumnsHierarchy.Items(c).Hidden Then Continue For
                Dim x As Integer = ColumnX(c), w As Integer = ColumnsHierarchy.Items(c).Width
                g.DrawString(ColumnsHierarchy.Items(c).Caption, Font, SystemBrushes.ControlText, New RectangleF(x + 2, 0, Math.Max(w - 4, 0), h), sf)
                g.DrawLine(SystemPens.ControlDark, x + w - 1, 0, x + w - 1, h - 1)
            Next
            g.DrawLine(SystemPens.ControlDark, 0, h - 1, ClientSize.Width, h - 1)
            sf.Dispose()
            MyBase.OnPaint(e)
        End Sub

        ' Left button selects the row under the mouse; the expander box opens or closes a group.
        Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
            EndEdit(True)
            Focus()
            Dim col As Integer, row As HierarchyItem = HitTest(e.Location, col)
            If row IsNot Nothing Then
                If e.Button = MouseButtons.Left AndAlso OnExpander(row, e.X) Then row.Expanded = Not row.Expanded
                If e.Button = MouseButtons.Left Then
                    RowsHierarchy.ClearSelection()
                    RowsHierarchy.SelectItem(row)
                End If
                If col >= 0 Then
                    RaiseEvent CellMouseDown(Me, New CellMouseEventArgs(e.Button, row.Cells(col)))
                    If e.Button = MouseButtons.Left Then BeginEdit(row, col, EditorActivationFlags.MouseClick)
                End If
            End If
            MyBase.OnMouseDown(e)
        End Sub

        ' Double click opens or closes a group row, or edits a cell whose editor opens that way.
        Protected Overrides Sub OnMouseDoubleClick(ByVal e As MouseEventArgs)
            Dim col As Integer, row As HierarchyItem = HitTest(e.Location, col)
            If row IsNot Nothing AndAlso e.Button = MouseButtons.Left Then
                If row.Items.Count > 0 AndAlso Not OnExpander(row, e.X) Then
                    row.Expanded = Not row.Expanded
                    Invalidate()
                ElseIf col >= 0 Then
                    BeginEdit(row, col, EditorActivationFlags.MouseDoubleClick)
                End If
            End If
            MyBase.OnMouseDoubleClick(e)
        End Sub

        Protected Overrides Sub OnMouseMove(ByVal e As MouseEventArgs)
            If EnableToolTips Then
                Dim col As Integer, row As HierarchyItem = HitTest(e.Location, col), text As String = ""
                If row IsNot Nothing Then text = If(row.BoundFieldIndex < 0, row.Caption, If(col >= 0, Convert.ToString(row.Cells(col).Value), ""))
                If text <> mTipText Then
                    mTipText = text
                    mTip.SetToolTip(Me, text)
                End If
            End If
            MyBase.OnMouseMove(e)
        End Sub

        Protected Overrides Sub OnScroll(ByVal se As ScrollEventArgs)
            EndEdit(True)
            MyBase.OnScroll(se)
            Invalidate()
        End Sub

        ' Opens the column's TextBoxEditor over a record's cell when the editor opens on this action.
        Private Sub BeginEdit(ByVal row As HierarchyItem, ByVal col As Integer, ByVal how As EditorActivationFlags)
            Dim ed As TextBoxEditor = TryCast(ColumnsHierarchy.Items(col).CellsEditor, TextBoxEditor)
            If ed Is Nothing OrElse row.BoundFieldIndex < 0 OrElse (ed.ActivationFlags And how) = 0 Then Return
            mEditor = ed
            ed.EditCell = row.Cells(col)
            mEdit.Bounds = New Rectangle(ColumnX(col), RowHeight * (VisibleRows().IndexOf(row) + 1) + AutoScrollPosition.Y, ColumnsHierarchy.Items(col).Width, RowHeight)
            mEdit.Text = Convert.ToString(ed.EditCell.Value)
            mEdit.Visible = True
            mEdit.Focus()
            mEdit.SelectAll()
        End Sub

        ' Commit writes the text to the record's bound property and shows what the record then holds.
        Private Sub EndEdit(ByVal commit As Boolean)
            Dim ed As TextBoxEditor = mEditor
            If ed Is Nothing Then Return
            mEditor = Nothing
            Dim cell As GridCell = ed.EditCell, f As BoundField = ColumnsHierarchy.Items(cell.ColumnIndex).Field
            If commit AndAlso f.DataField <> "" Then
                Dim rec As Object = mRecords(cell.RowItem.BoundFieldIndex)
                CallByName(rec, f.DataField, CallType.Let, mEdit.Text)
                cell.Value = ValueOf(rec, f)
            End If
            ed.EditCell = Nothing
            mEdit.Visible = False
            Invalidate()
        End Sub

        Private Sub Edit_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)
            If e.KeyCode = Keys.Enter OrElse e.KeyCode = Keys.Escape Then
                e.SuppressKeyPress = True
                EndEdit(e.KeyCode = Keys.Enter)
                Focus()
            End If
        End Sub

    End Class

End Namespace
