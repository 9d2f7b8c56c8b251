' Stand-in for DevComponents DotNetBar's AdvTree control (the vendor library can't be had here): a
' small tree grid written from what the iGrid add-in uses. One row per visible node: top-level nodes
' are full-width group rows, their children show below an expanded group in the tree's columns.
Imports DevComponents.DotNetBar

Namespace DevComponents.AdvTree

    Public Enum eSelectionStyle
        HighlightCells
        FullRowSelect
        NodeMarker
    End Enum

    Public Class AdvTreeNodeEventArgs
        Inherits EventArgs
        Public ReadOnly Property Node As Node
        Public Sub New(node As Node)
            Me.Node = node
        End Sub
    End Class

    Public Class AdvTreeCellEventArgs
        Inherits EventArgs
        Public ReadOnly Property Cell As Cell
        Public Sub New(cell As Cell)
            Me.Cell = cell
        End Sub
    End Class

    ''' <summary>
    ''' This stub's event arguments carry no Cancel, so a CellEditEnding handler cannot reject an
    ''' edit, and EndEdit always applies the new text afterwards. This differs from DotNetBar, where
    ''' the handler can set Cancel to keep the old text.
    ''' </summary>
    Public Class CellEditEventArgs
        Inherits EventArgs
        Public ReadOnly Property Cell As Cell
        Public ReadOnly Property NewText As String
        Public Sub New(cell As Cell, newText As String)
            Me.Cell = cell
            Me.NewText = newText
        End Sub
    End Class

    Public Class TreeNodeMouseEventArgs
        Inherits EventArgs
        Public ReadOnly Property Node As Node
        Public ReadOnly Property Button As MouseButtons
        Public Sub New(node As Node, button As MouseButtons)
            Me.Node = node
            Me.Button = button
        End Sub
    End Class

    Public Class ColumnWidth
        Public Property Absolute As Integer
    End Class

    ''' <summary>A grid column. StretchToFill columns share the width the others leave.</summary>
    Public Class ColumnHeader
        Public Property Name As String
        Public Property StretchToFill As Boolean
        Public ReadOnly Property Width As New ColumnWidth
    End Class

    Public Class ColumnHeaderCollection
        Inherits Collection(Of ColumnHeader)
    End Class

    ''' <summary>A cell of a node's row. A HostedControl is shown in the cell instead of its text.</summary>
    Public Class Cell
        Friend m_Parent As Node
        Private m_Text As String = ""
        Private m_Hosted As Control

        Public Property Editable As Boolean = True
        Public Property Selectable As Boolean = True

        Public ReadOnly Property Parent As Node
            Get
                Return m_Parent
            End Get
        End Property

        Public Property Text As String
            Get
                Return m_Text
            End Get
            Set(value As String)
                m_Text = If(value, "")
                m_Parent?.Changed()
            End Set
        End Property

        ''' <summary>Setting another control (or Nothing) takes the previous one out of the tree.</summary>
        Public Property HostedControl As Control
            Get
                Return m_Hosted
            End Get
            Set(value As Control)
                If m_Hosted IsNot Nothing AndAlso m_Hosted IsNot value AndAlso TypeOf m_Hosted.Parent Is AdvTree Then
                    m_Hosted.Parent.Controls.Remove(m_Hosted)
                End If
                m_Hosted = value
                m_Parent?.Changed()
            End Set
        End Property
    End Class

    Public Class CellCollection
        Inherits Collection(Of Cell)
        Private ReadOnly owner As Node

        Friend Sub New(owner As Node)
            Me.owner = owner
        End Sub

        Protected Overrides Sub InsertItem(index As Integer, item As Cell)
            item.m_Parent = owner
            MyBase.InsertItem(index, item)
            owner.Changed()
        End Sub
    End Class

    ''' <summary>A node: Cells(0) holds its Text, further cells fill the next columns.</summary>
    Public Class Node
        Friend Owner As NodeCollection
        Private m_Expanded As Boolean

        Public ReadOnly Property Cells As CellCollection
        Public ReadOnly Property Nodes As NodeCollection
        Public Property Tag As Object
        Public Property Name As String
        Public Property DataKeyString As String
        Public Property Selectable As Boolean = True
        Public Property Style As ElementStyle
        Public Property FullRowBackground As Boolean

        Public Sub New()
            Cells = New CellCollection(Me)
            Nodes = New NodeCollection(Me, Nothing)
            Cells.Add(New Cell)
        End Sub

        Public Sub New(text As String)
            Me.New()
            Me.Text = text
        End Sub

        Public Property Text As String
            Get
                Return Cells(0).Text
            End Get
            Set(value As String)
                Cells(0).Text = value
            End Set
        End Property

        ''' <summary>Whether the node's own text cell, Cells(0), can be edited.</summary>
        Public Property Editable As Boolean
            Get
                Return Cells(0).Editable
            End Get
            Set(value As Boolean)
                Cells(0).Editable = value
            End Set
        End Property

        ''' <summary>The parent node; Nothing at the top level and when the node is in no collection.</summary>
        Public ReadOnly Property Parent As Node
            Get
                Return Owner?.ParentNode
            End Get
        End Property

        Public ReadOnly Property HasChildNodes As Boolean
            Get
                Return Nodes.Count > 0
            End Get
        End Property

        ''' <summary>Setting it (so also Expand, Collapse) raises AfterExpand/AfterCollapse in a tree.</summary>
        Public Property Expanded As Boolean
            Get
                Return m_Expanded
            End Get
            Set(value As Boolean)
                m_Expanded = value
                TreeControl?.OnExpandedChanged(Me)
            End Set
        End Property

        Public Sub Expand()
            Expanded = True
        End Sub

        Public Sub Collapse()
            Expanded = False
        End Sub

        Public Sub Remove()
            Owner?.Remove(Me)
        End Sub

        Friend ReadOnly Property TreeControl As AdvTree
            Get
                Return Owner?.TreeControl
            End Get
        End Property

        Friend Sub Changed()
            TreeControl?.Relayout()
        End Sub
    End Class

    ''' <summary>The child nodes of a node, or the top-level nodes of a tree.</summary>
    Public Class NodeCollection
        Inherits Collection(Of Node)
        Friend ReadOnly ParentNode As Node
        Private ReadOnly tree As AdvTree

        Friend Sub New(parentNode As Node, tree As AdvTree)
            Me.ParentNode = parentNode
            Me.tree = tree
        End Sub

        Friend ReadOnly Property TreeControl As AdvTree
            Get
                Return If(tree, ParentNode?.TreeControl)
            End Get
        End Property

        Public Sub AddRange(nodes As Node())
            For Each n In nodes
                Add(n)
            Next
        End Sub

        ''' <summary>The nodes whose Name is key, with searchAllChildren also those further down.</summary>
        Public Function Find(key As String, searchAllChildren As Boolean) As Node()
            Dim found As New List(Of Node)
            For Each n In Me
                If n.Name = key Then found.Add(n)
                If searchAllChildren Then found.AddRange(n.Nodes.Find(key, True))
            Next
            Return found.ToArray()
        End Function

        ''' <summary>Sorts the nodes by Text, ignoring case.</summary>
        Public Sub Sort()
            CType(Items, List(Of Node)).Sort(Function(a, b) String.Compare(a.Text, b.Text, StringComparison.CurrentCultureIgnoreCase))
            Changed()
        End Sub

        Protected Overrides Sub InsertItem(index As Integer, item As Node)
            If item.Owner IsNot Nothing Then
                If item.Owner Is Me AndAlso IndexOf(item) < index Then index -= 1
                item.Remove()
            End If
            item.Owner = Me
            MyBase.InsertItem(index, item)
            Changed()
        End Sub

        Protected Overrides Sub RemoveItem(index As Integer)
            Me(index).Owner = Nothing
            MyBase.RemoveItem(index)
            Changed()
        End Sub

        Protected Overrides Sub ClearItems()
            For Each n In Me
                n.Owner = Nothing
            Next
            MyBase.ClearItems()
            Changed()
        End Sub

        Private Sub Changed()
            TreeControl?.Relayout()
        End Sub
    End Class

    ''' <summary>
    ''' The tree grid. Any mouse button on a row raises NodeMouseDown (groups are not toggled here);
    ''' a left click selects the row and raises CellSelected. With CellEdit, an editable cell is
    ''' edited in place after a click on the selected cell (so also a double click) or F2.
    ''' </summary>
    Public Class AdvTree
        Inherits Control
        Implements ISupportInitialize

        Private Class Row
            Public Node As Node, Level, Top, Height As Integer
        End Class

        Private ReadOnly rows As New List(Of Row)
        Private ReadOnly vbar As New VScrollBar With {.Dock = DockStyle.Right, .Visible = False}
        Private editor As TextBox
        Private editCell, selCell, editOnUp As Cell
        Private updateCount As Integer

        Public Event AfterExpand(sender As Object, e As AdvTreeNodeEventArgs)
        Public Event AfterCollapse(sender As Object, e As AdvTreeNodeEventArgs)
        Public Event CellSelected(sender As Object, e As AdvTreeCellEventArgs)
        Public Event CellEditEnding(sender As Object, e As CellEditEventArgs)
        Public Event NodeMouseDown(sender As Object, e As TreeNodeMouseEventArgs)

        Public ReadOnly Property Nodes As NodeCollection
        Public ReadOnly Property Columns As New ColumnHeaderCollection
        Public ReadOnly Property Styles As New List(Of ElementStyle)
        Public ReadOnly Property BackgroundStyle As New ElementStyle ' its Border* give the frame
        Public Property NodeStyle As ElementStyle ' for nodes without a Style
        Public Property CellEdit As Boolean
        Public Property FullRowSelect As Boolean
        Public Property SelectionBoxStyle As eSelectionStyle = eSelectionStyle.NodeMarker
        Public Property GridLinesColor As Color = Color.LightGray
        Public Property GridRowLines As Boolean
        Public Property ExpandButtonSize As Size ' adds to the child indent; no buttons are drawn
        Public Property NodeHorizontalSpacing As Integer
        Public Property NodeSpacing As Integer
        ' Recorded only: no drag and drop, column resizing, header row, paths, tiles or licensing here.
        Public Property GridColumnLineResizeEnabled As Boolean
        Public Property AllowExternalDrop As Boolean
        Public Property DragDropEnabled As Boolean
        Public Property DragDropNodeCopyEnabled As Boolean
        Public Property ColumnsVisible As Boolean = True
        Public Property PathSeparator As String = "\"
        Public Property TileSize As Size
        Public Property LicenseKey As String

        Public Sub New()
            Nodes = New NodeCollection(Nothing, Me)
            SetStyle(ControlStyles.UserPaint Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer Or
                     ControlStyles.ResizeRedraw Or ControlStyles.Selectable, True)
            AddHandler vbar.ValueChanged, Sub() PlaceControls()
            Controls.Add(vbar)
        End Sub

        ''' <summary>No relayout or repaint until the matching EndUpdate.</summary>
        Public Sub BeginUpdate()
            updateCount += 1
        End Sub

        Public Sub EndUpdate()
            If updateCount > 0 Then updateCount -= 1
            Relayout()
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
            BeginUpdate()
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
            EndUpdate()
        End Sub

        Friend Sub OnExpandedChanged(node As Node)
            Relayout()
            If node.Expanded Then
                RaiseEvent AfterExpand(Me, New AdvTreeNodeEventArgs(node))
            Else
                RaiseEvent AfterCollapse(Me, New AdvTreeNodeEventArgs(node))
            End If
        End Sub

#Region "Layout"
        ''' <summary>Rebuilds the list of visible rows, the scroll bar and the hosted controls.</summary>
        Friend Sub Relayout()
            If updateCount > 0 OrElse rows Is Nothing Then Return ' Nothing while the base constructor runs
            Dim b = BackgroundStyle
            Dim pad As New Padding(Math.Sign(b.BorderLeft), Math.Sign(b.BorderTop), Math.Sign(b.BorderRight), Math.Sign(b.BorderBottom))
            If Padding <> pad Then Padding = pad ' room for the frame
            rows.Clear()
            Dim y = 0
            AddRows(Nodes, 0, y)
            If selCell IsNot Nothing AndAlso RowOf(selCell) Is Nothing Then selCell = Nothing
            If editCell IsNot Nothing AndAlso RowOf(editCell) Is Nothing Then EndEdit(False)
            Dim view = ClientSize.Height - Padding.Vertical
            vbar.Visible = y > view
            If vbar.Visible Then
                vbar.Maximum = y - 1
                vbar.LargeChange = Math.Max(view, 1)
                vbar.SmallChange = RowHeight()
                If vbar.Value > y - view Then vbar.Value = y - view
            Else
                vbar.Value = 0
            End If
            PlaceControls()
        End Sub

        Private Sub AddRows(nodes As NodeCollection, level As Integer, ByRef y As Integer)
            For Each n In nodes
                Dim h = RowHeight()
                For Each c In n.Cells
                    If c.HostedControl IsNot Nothing Then h = Math.Max(h, c.HostedControl.Height + 1)
                Next
                rows.Add(New Row With {.Node = n, .Level = level, .Top = y, .Height = h})
                y += h
                If n.Expanded Then AddRows(n.Nodes, level + 1, y)
            Next
        End Sub

        Private Function RowHeight() As Integer
            Return Font.Height + 6 + NodeSpacing
        End Function

        Private Function RowOf(cell As Cell) As Row
            Return rows.Find(Function(r) r.Node Is cell.Parent)
        End Function

        ''' <summary>The area rows are drawn in: inside the frame, left of the scroll bar.</summary>
        Private Function Content() As Rectangle
            Dim r As New Rectangle(Padding.Left, Padding.Top, ClientSize.Width - Padding.Horizontal, ClientSize.Height - Padding.Vertical)
            If vbar.Visible Then r.Width -= vbar.Width
            Return r
        End Function

        ''' <summary>Left edges of the columns plus the right edge of the last one.</summary>
        Private Function ColumnEdges() As Integer()
            Dim c = Content()
            Dim n = Math.Max(Columns.Count, 1)
            Dim edges(n) As Integer, fixedWidth, weight As Integer
            edges(0) = c.Left
            For Each col In Columns
                If col.StretchToFill Then weight += Math.Max(col.Width.Absolute, 1) Else fixedWidth += col.Width.Absolute
            Next
            For i = 0 To n - 1
                Dim w = c.Width
                If i < Columns.Count Then
                    Dim col = Columns(i)
                    w = If(col.StretchToFill, Math.Max(c.Width - fixedWidth, 0) * Math.Max(col.Width.Absolute, 1) \ weight, col.Width.Absolute)
                End If
                edges(i + 1) = edges(i) + w
            Next
            Return edges
        End Function

        ''' <summary>Cell i of a row lies in column i; the row's last cell reaches the right edge.</summary>
        Private Function CellBounds(r As Row, i As Integer) As Rectangle
            Dim c = Content(), e = ColumnEdges()
            Dim x1 = e(Math.Min(i, e.Length - 1))
            Dim x2 = If(i >= r.Node.Cells.Count - 1 OrElse i + 1 >= e.Length, c.Right, e(i + 1))
            Return New Rectangle(x1, c.Top + r.Top - vbar.Value, Math.Max(x2 - x1, 0), r.Height)
        End Function

        ''' <summary>Shows hosted controls (and the editor) in their cells while their rows are in view.</summary>
        Private Sub PlaceControls()
            If updateCount > 0 Then Return
            Dim view = Content()
            Dim placed As New List(Of Control) From {vbar}
            For Each r In rows
                For i = 0 To r.Node.Cells.Count - 1
                    Dim cell = r.Node.Cells(i)
                    Dim ctl = If(cell Is editCell, editor, cell.HostedControl)
                    Dim b = CellBounds(r, i)
                    If ctl Is Nothing OrElse Not b.IntersectsWith(view) Then Continue For
                    If ctl.Parent IsNot Me Then Controls.Add(ctl)
                    ctl.SetBounds(b.X + 1, b.Y + 1, b.Width - 1, b.Height - 1)
                    ctl.Visible = True
                    placed.Add(ctl)
                Next
            Next
            For Each ctl As Control In Controls
                If Not placed.Contains(ctl) Then ctl.Visible = False
            Next
            Invalidate()
        End Sub

        Protected Overrides Sub OnSizeChanged(e As EventArgs)
            MyBase.OnSizeChanged(e)
            Relayout()
        End Sub

        Protected Overrides Sub OnFontChanged(e As EventArgs)
            MyBase.OnFontChanged(e)
            Relayout()
        End Sub
#End Region

#Region "Painting"
        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            Dim g = e.Graphics
            ' The frame colour is fixed here, and BackgroundStyle only decides whether each side
            ' is drawn. In DotNetBar, the style's own BorderColor gives the frame its colour.
            g.Clear(SystemColors.ControlDark) ' shows as the frame in the Padding left for it
            Dim view = Content()
            Using b As New SolidBrush(BackColor)
                g.FillRectangle(b, view)
            End Using
            g.SetClip(view)
            Using grid As New Pen(GridLinesColor)
                For Each r In rows
                    Dim rowRect As New Rectangle(view.Left, view.Top + r.Top - vbar.Value, view.Width, r.Height)
                    If rowRect.IntersectsWith(view) Then PaintRow(g, r, rowRect, grid)
                Next
            End Using
            g.ResetClip()
            MyBase.OnPaint(e)
        End Sub

        Private Sub PaintRow(g As Graphics, r As Row, rowRect As Rectangle, grid As Pen)
            Dim n = r.Node
            Dim st = If(n.Style, NodeStyle)
            Dim fore = If(st Is Nothing OrElse st.TextColor.IsEmpty, ForeColor, st.TextColor)
            If st IsNot Nothing AndAlso Not st.BackColor.IsEmpty Then
                Dim back = If(n.FullRowBackground OrElse r.Level = 0, rowRect, CellBounds(r, 0))
                Using b = If(st.BackColor2.IsEmpty, CType(New SolidBrush(st.BackColor), Brush),
                             New LinearGradientBrush(back, st.BackColor, st.BackColor2, st.BackColorGradientAngle))
                    g.FillRectangle(b, back)
                End Using
            End If
            Dim fullRow = FullRowSelect OrElse SelectionBoxStyle = eSelectionStyle.FullRowSelect
            If selCell IsNot Nothing AndAlso selCell.Parent Is n Then
                g.FillRectangle(SystemBrushes.Highlight, If(fullRow, rowRect, CellBounds(r, n.Cells.IndexOf(selCell))))
            End If
            For i = 0 To n.Cells.Count - 1
                Dim c = n.Cells(i)
                Dim b = CellBounds(r, i)
                If i > 0 Then g.DrawLine(grid, b.Left, b.Top, b.Left, b.Bottom - 1)
                If c.HostedControl IsNot Nothing OrElse c Is editCell Then Continue For
                Dim indent = 3 + NodeHorizontalSpacing + If(i = 0, r.Level * (8 + ExpandButtonSize.Width), 0)
                Dim selected = selCell IsNot Nothing AndAlso selCell.Parent Is n AndAlso (fullRow OrElse c Is selCell)
                TextRenderer.DrawText(g, c.Text, Font, New Rectangle(b.X + indent, b.Y, b.Width - indent - 2, b.Height),
                    If(selected, SystemColors.HighlightText, fore),
                    TextFormatFlags.VerticalCenter Or TextFormatFlags.SingleLine Or TextFormatFlags.EndEllipsis Or TextFormatFlags.NoPrefix)
            Next
            If GridRowLines Then g.DrawLine(grid, rowRect.Left, rowRect.Bottom - 1, rowRect.Right, rowRect.Bottom - 1)
        End Sub
#End Region

#Region "Mouse and keyboard"
        Private Function RowAt(y As Integer) As Row
            Dim ry = y - Content().Top + vbar.Value
            Return rows.Find(Function(r) ry >= r.Top AndAlso ry < r.Top + r.Height)
        End Function

        Private Function CellAt(r As Row, x As Integer) As Cell
            For i = r.Node.Cells.Count - 1 To 1 Step -1
                If x >= CellBounds(r, i).Left Then Return r.Node.Cells(i)
            Next
            Return r.Node.Cells(0)
        End Function

        Protected Overrides Sub OnMouseDown(e As MouseEventArgs)
            MyBase.OnMouseDown(e)
            Focus()
            Dim r = RowAt(e.Y)
            If r Is Nothing Then Return
            Dim cell = CellAt(r, e.X)
            RaiseEvent NodeMouseDown(Me, New TreeNodeMouseEventArgs(r.Node, e.Button))
            ' The handler may have changed the tree, so the node must still be shown.
            If e.Button <> MouseButtons.Left OrElse Not r.Node.Selectable OrElse RowOf(cell) Is Nothing Then Return
            If Not cell.Selectable Then cell = r.Node.Cells(0)
            If cell Is selCell Then
                editOnUp = cell
            Else
                selCell = cell
                Invalidate()
                RaiseEvent CellSelected(Me, New AdvTreeCellEventArgs(cell))
            End If
        End Sub

        Protected Overrides Sub OnMouseUp(e As MouseEventArgs)
            MyBase.OnMouseUp(e)
            Dim cell = editOnUp
            editOnUp = Nothing
            If cell IsNot Nothing Then BeginEdit(cell)
        End Sub

        Protected Overrides Sub OnMouseWheel(e As MouseEventArgs)
            MyBase.OnMouseWheel(e)
            If vbar.Visible Then
                Dim v = vbar.Value - Math.Sign(e.Delta) * 3 * RowHeight()
                vbar.Value = Math.Max(0, Math.Min(vbar.Maximum - vbar.LargeChange + 1, v))
            End If
        End Sub

        Protected Overrides Sub OnKeyDown(e As KeyEventArgs)
            MyBase.OnKeyDown(e)
            If e.KeyCode = Keys.F2 AndAlso selCell IsNot Nothing Then BeginEdit(selCell)
        End Sub
#End Region

#Region "Editing"
        Private Sub BeginEdit(cell As Cell)
            If cell Is editCell OrElse Not CellEdit OrElse Not cell.Editable Then Return
            If cell.HostedControl IsNot Nothing OrElse RowOf(cell) Is Nothing Then Return
            EndEdit(True)
            If editor Is Nothing Then
                editor = New TextBox With {.BorderStyle = BorderStyle.FixedSingle, .Visible = False}
                AddHandler editor.KeyDown, AddressOf EditorKeyDown
                AddHandler editor.LostFocus, Sub() EndEdit(True)
            End If
            editCell = cell
            editor.Font = Font
            editor.Text = cell.Text
            PlaceControls()
            editor.Focus()
            editor.SelectAll()
        End Sub

        ''' <summary>Closes the editor; on commit raises CellEditEnding, then shows the new text.</summary>
        Private Sub EndEdit(commit As Boolean)
            Dim cell = editCell
            If cell Is Nothing Then Return
            editCell = Nothing
            Dim newText = editor.Text
            editor.Visible = False
            If commit Then
                RaiseEvent CellEditEnding(Me, New CellEditEventArgs(cell, newText))
                cell.Text = newText
            End If
            Invalidate()
        End Sub

        Private Sub EditorKeyDown(sender As Object, e As KeyEventArgs)
            If e.KeyCode = Keys.Enter OrElse e.KeyCode = Keys.Escape Then
                e.SuppressKeyPress = True
                EndEdit(e.KeyCode = Keys.Enter)
                Focus()
            End If
        End Sub
#End Region

    End Class

End Namespace
