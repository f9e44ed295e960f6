' Stand-in for the ComponentOne True DBGrid control (C1.Win.C1TrueDBGrid), which no package
' registry serves. It holds only the members that TdbGridNet and ValreVia call, written from those
' callers: a plain Windows Forms control that keeps data columns, splits with their display
' columns, styles and rows (bound to a DataTable or unbound), and paints the headings and the cell
' texts in display order. The other files in this folder hold the rest of it.
Namespace Global.C1.Win.C1TrueDBGrid

    Public Enum AlignHorzEnum
        Near
        Center
        Far
    End Enum

    Public Enum PresentationEnum
        Normal
        CheckBox
        ComboBox
        RadioButton
        SortedComboBox
    End Enum

    Public Enum MarqueeEnum
        HighlightRow
    End Enum

    ''' <summary>
    ''' The line of a row or column divider. The project passes it as a number (0 no line, 1 a
    ''' line).
    ''' </summary>
    Public Enum LineStyleEnum
        None = 0
        [Single] = 1
    End Enum

    Public Class C1TrueDBGrid
        Inherits Control

        Private m_DataSource As Object
        ''' <summary>
        ''' Values of the cells that no DataTable field holds (all cells of an unbound grid), one
        ''' dictionary per row, keyed by data column.
        ''' </summary>
        Private m_lstUnbound As New List(Of Dictionary(Of C1DataColumn, Object))
        Private m_iRowHeight As Integer = 0

        Public Property AlternatingRows As Boolean
        Public Property ExtendRightColumn As Boolean
        Public Property AllowColSelect As Boolean
        Public Property RecordSelectors As Boolean
        Public Property AllowRowSelect As Boolean
        Public Property AllowSort As Boolean
        Public Property AllowAddNew As Boolean
        Public Property AllowUpdate As Boolean
        Public Property MarqueeStyle As MarqueeEnum
        Public Property BorderStyle As BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Public Property ColumnFooters As Boolean
        ''' <summary>The current row.</summary>
        Public Property Row As Integer
        Public ReadOnly Property SelectedRows As New List(Of Integer)
        Public ReadOnly Property RowDivider As New GridLines
        Public ReadOnly Property Style As Style
        Public ReadOnly Property HeadingStyle As Style
        Public ReadOnly Property CaptionStyle As Style
        Public ReadOnly Property EvenRowStyle As Style
        Public ReadOnly Property OddRowStyle As Style
        Public ReadOnly Property HScrollBar As GridScrollBar
        Public ReadOnly Property VScrollBar As GridScrollBar
        Public ReadOnly Property Columns As C1DataColumnCollection
        Public ReadOnly Property Splits As GridSplitCollection
        Public ReadOnly Property Rows As GridRowCollection

        Public Sub New()
            DoubleBuffered = True
            ResizeRedraw = True
            ' Column styles take what they do not set from these, and these from Style.
            Style = New Style(Nothing, Me)
            HeadingStyle = New Style(Style)
            HeadingStyle.BackColor = SystemColors.Control
            CaptionStyle = New Style(HeadingStyle)
            EvenRowStyle = New Style(Style)
            OddRowStyle = New Style(Style)
            HScrollBar = New GridScrollBar(Me, False)
            VScrollBar = New GridScrollBar(Me, True)
            Columns = New C1DataColumnCollection(Me)
            Rows = New GridRowCollection(Me)
            ' A grid starts with one split.
            Splits = New GridSplitCollection(Me)
        End Sub

        ''' <summary>
        ''' A DataTable: each column shows the field named by its DataField. Anything else leaves
        ''' the grid unbound. Assigning it drops the unbound rows.
        ''' </summary>
        Public Property DataSource As Object
            Get
                Return m_DataSource
            End Get
            Set(ByVal value As Object)
                m_DataSource = value
                m_lstUnbound.Clear()
                Invalidate()
            End Set
        End Property

        ''' <summary>Binds the grid again to its DataSource, dropping the unbound rows.</summary>
        Public Sub SetDataBinding()
            m_lstUnbound.Clear()
            Invalidate()
        End Sub

        ''' <summary>
        ''' Shows the data again. Without bHoldFields the columns are rebuilt, one per field of
        ''' the DataTable.
        ''' </summary>
        Public Sub Rebind(ByVal bHoldFields As Boolean)
            If Not bHoldFields Then
                Columns.Clear()
                Dim tb As DataTable = TryCast(m_DataSource, DataTable)
                If tb IsNot Nothing Then
                    For Each dtCol As DataColumn In tb.Columns
                        Dim oCol As New C1DataColumn
                        oCol.Caption = dtCol.ColumnName
                        oCol.DataField = dtCol.ColumnName
                        Columns.Add(oCol)
                    Next
                End If
            End If
            Invalidate()
        End Sub

        ''' <summary>Appends iRows empty rows (new rows of the DataTable when bound).</summary>
        Public Sub AddRows(ByVal iRows As Integer)
            Dim tb As DataTable = TryCast(m_DataSource, DataTable)
            For i As Integer = 1 To iRows
                If tb IsNot Nothing Then
                    tb.Rows.Add(tb.NewRow())
                Else
                    m_lstUnbound.Add(New Dictionary(Of C1DataColumn, Object))
                End If
            Next
            Invalidate()
        End Sub

        Public ReadOnly Property RowCount As Integer
            Get
                Dim tb As DataTable = TryCast(m_DataSource, DataTable)
                If tb IsNot Nothing Then Return tb.Rows.Count
                Return m_lstUnbound.Count
            End Get
        End Property

        Public Property RowHeight As Integer
            Get
                ' Until it is set, a row is one line of the grid font high.
                If m_iRowHeight > 0 Then Return m_iRowHeight
                Return TextRenderer.MeasureText("L", Font).Height
            End Get
            Set(ByVal value As Integer)
                m_iRowHeight = value
                Invalidate()
            End Set
        End Property

        ''' <summary>Adds a split at iIndex, showing every data column.</summary>
        Public Sub InsertHorizontalSplit(ByVal iIndex As Integer)
            Splits.Insert(iIndex)
            Invalidate()
        End Sub

        ''' <summary>The value of a cell; an empty or null cell gives "".</summary>
        Friend Function GetCell(ByVal iRow As Integer, ByVal oCol As C1DataColumn) As Object
            Dim o As Object = Nothing
            If bBoundField(oCol) Then
                o = CType(m_DataSource, DataTable).Rows(iRow)(oCol.DataField)
            ElseIf iRow < m_lstUnbound.Count Then
                m_lstUnbound(iRow).TryGetValue(oCol, o)
            End If
            If o Is Nothing OrElse IsDBNull(o) Then Return ""
            Return o
        End Function

        Friend Sub SetCell(ByVal iRow As Integer, ByVal oCol As C1DataColumn, ByVal value As Object)
            If bBoundField(oCol) Then
                CType(m_DataSource, DataTable).Rows(iRow)(oCol.DataField) = If(value Is Nothing, DBNull.Value, value)
            Else
                ' In a bound grid the unbound columns get their row store as they are written.
                Do While m_lstUnbound.Count <= iRow
                    m_lstUnbound.Add(New Dictionary(Of C1DataColumn, Object))
                Loop
                m_lstUnbound(iRow)(oCol) = value
            End If
            Invalidate()
        End Sub

        Private Function bBoundField(ByVal oCol As C1DataColumn) As Boolean
            Dim tb As DataTable = TryCast(m_DataSource, DataTable)
            Return tb IsNot Nothing AndAlso oCol.DataField <> "" AndAlso tb.Columns.Contains(oCol.DataField)
        End Function

        ''' <summary>The text a cell shows: its value, or the DisplayValue of its ValueItem when the
        ''' column translates.</summary>
        Friend Function CellText(ByVal iRow As Integer, ByVal oCol As C1DataColumn) As String
            Dim sValue As String = Convert.ToString(GetCell(iRow, oCol))
            If oCol.ValueItems.Translate Then
                For Each oItem As ValueItem In oCol.ValueItems.Values
                    If Convert.ToString(oItem.Value) = sValue Then Return Convert.ToString(oItem.DisplayValue)
                Next
            End If
            Return sValue
        End Function

        ''' <summary>The width of the visible columns of a split.</summary>
        Friend Function iSplitWidth(ByVal iSplit As Integer) As Integer
            Dim iWidth As Integer = 0
            For Each dc As C1DisplayColumn In Splits(iSplit).DisplayColumns
                If dc.Visible Then iWidth += dc.Width
            Next
            Return iWidth
        End Function

        Private Function iCaptionHeight() As Integer
            For i As Integer = 0 To Splits.Count - 1
                If Splits(i).Caption <> "" Then Return TextRenderer.MeasureText("L", CaptionStyle.Font).Height
            Next
            Return 0
        End Function

        Private Function iHeadingHeight() As Integer
            Dim iHeight As Integer = 0
            For i As Integer = 0 To Splits.Count - 1
                iHeight = Math.Max(iHeight, Splits(i).ColumnCaptionHeight)
            Next
            Return iHeight
        End Function

        Private Function iFooterHeight() As Integer
            If ColumnFooters Then Return RowHeight
            Return 0
        End Function

        ''' <summary>The height of split captions, headings, all rows and footers.</summary>
        Friend Function iContentHeight() As Integer
            Return iCaptionHeight() + iHeadingHeight() + RowCount * RowHeight + iFooterHeight()
        End Function

        ''' <summary>
        ''' Splits side by side, each with its visible columns in display order: heading, the rows
        ''' that fit, and the footer at the bottom.
        ''' </summary>
        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            MyBase.OnPaint(e)
            Dim g As Graphics = e.Graphics
            Dim iCaption As Integer = iCaptionHeight()
            Dim iHeading As Integer = iHeadingHeight()
            Dim iFooter As Integer = iFooterHeight()
            Dim x As Integer = 0
            g.Clear(Style.BackColor)
            For s As Integer = 0 To Splits.Count - 1
                Dim iSplitX As Integer = x
                For Each dc As C1DisplayColumn In Splits(s).DisplayColumns
                    If dc.Visible Then
                        Dim y As Integer = iCaption
                        DrawCell(g, dc.DataColumn.Caption, New Rectangle(x, y, dc.Width, iHeading), dc.HeadingStyle, dc.HeadingStyle.BackColor, dc.ColumnDivider, RowDivider)
                        y += iHeading
                        For r As Integer = 0 To RowCount - 1
                            If y >= ClientSize.Height - iFooter Then Exit For
                            DrawCell(g, CellText(r, dc.DataColumn), New Rectangle(x, y, dc.Width, RowHeight), dc.Style, clrRowBack(r, dc), dc.ColumnDivider, RowDivider)
                            y += RowHeight
                        Next
                        If ColumnFooters Then
                            DrawCell(g, dc.DataColumn.FooterText, New Rectangle(x, ClientSize.Height - iFooter, dc.Width, iFooter), dc.FooterStyle, dc.FooterStyle.BackColor, dc.ColumnDivider, Nothing)
                        End If
                        x += dc.Width
                    End If
                Next
                If iCaption > 0 Then
                    DrawCell(g, Splits(s).Caption, New Rectangle(iSplitX, 0, x - iSplitX, iCaption), CaptionStyle, CaptionStyle.BackColor, Nothing, Nothing)
                End If
            Next
            Select Case BorderStyle
                Case System.Windows.Forms.BorderStyle.FixedSingle
                    ControlPaint.DrawBorder(g, ClientRectangle, SystemColors.WindowFrame, ButtonBorderStyle.Solid)
                Case System.Windows.Forms.BorderStyle.Fixed3D
                    ControlPaint.DrawBorder3D(g, ClientRectangle, Border3DStyle.Sunken)
            End Select
        End Sub

        ''' <summary>A column's own back colour wins; otherwise alternating rows take the even or
        ''' odd row style.</summary>
        Private Function clrRowBack(ByVal iRow As Integer, ByVal dc As C1DisplayColumn) As Color
            If dc.Style.bHasBackColor OrElse Not AlternatingRows Then Return dc.Style.BackColor
            If iRow Mod 2 = 0 Then Return EvenRowStyle.BackColor
            Return OddRowStyle.BackColor
        End Function

        Private Sub DrawCell(ByVal g As Graphics, ByVal sText As String, ByVal rc As Rectangle, ByVal oStyle As Style, ByVal clrBack As Color, ByVal oRight As GridLines, ByVal oBottom As GridLines)
            Using br As New SolidBrush(clrBack)
                g.FillRectangle(br, rc)
            End Using
            Dim flags As TextFormatFlags = TextFormatFlags.VerticalCenter Or TextFormatFlags.NoPrefix Or TextFormatFlags.EndEllipsis
            Select Case oStyle.HorizontalAlignment
                Case AlignHorzEnum.Center
                    flags = flags Or TextFormatFlags.HorizontalCenter
                Case AlignHorzEnum.Far
                    flags = flags Or TextFormatFlags.Right
            End Select
            If oStyle.WrapText Then flags = flags Or TextFormatFlags.WordBreak Else flags = flags Or TextFormatFlags.SingleLine
            TextRenderer.DrawText(g, sText, oStyle.Font, rc, oStyle.ForeColor, flags)
            If oRight IsNot Nothing AndAlso oRight.Style <> LineStyleEnum.None Then
                Using p As New Pen(oRight.Color)
                    g.DrawLine(p, rc.Right - 1, rc.Top, rc.Right - 1, rc.Bottom - 1)
                End Using
            End If
            If oBottom IsNot Nothing AndAlso oBottom.Style <> LineStyleEnum.None Then
                Using p As New Pen(oBottom.Color)
                    g.DrawLine(p, rc.Left, rc.Bottom - 1, rc.Right - 1, rc.Bottom - 1)
                End Using
            End If
        End Sub
    End Class

    ''' <summary>Rows by index; each row gives its cells by data-column index.</summary>
    Public Class GridRowCollection
        Private m_Grid As C1TrueDBGrid

        Friend Sub New(ByVal oGrid As C1TrueDBGrid)
            m_Grid = oGrid
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return m_Grid.RowCount
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal iRow As Integer) As GridRow
            Get
                If iRow < 0 OrElse iRow >= Count Then Throw New ArgumentOutOfRangeException("iRow", iRow, "The grid has " & Count & " rows.")
                Return New GridRow(m_Grid, iRow)
            End Get
        End Property
    End Class

    Public Class GridRow
        Private m_Grid As C1TrueDBGrid
        Private m_iRow As Integer

        Friend Sub New(ByVal oGrid As C1TrueDBGrid, ByVal iRow As Integer)
            m_Grid = oGrid
            m_iRow = iRow
        End Sub

        ''' <summary>The cell of data column iCol; an empty cell reads "".</summary>
        Default Public Property Item(ByVal iCol As Integer) As Object
            Get
                Return m_Grid.GetCell(m_iRow, m_Grid.Columns(iCol))
            End Get
            Set(ByVal value As Object)
                m_Grid.SetCell(m_iRow, m_Grid.Columns(iCol), value)
            End Set
        End Property
    End Class

    ''' <summary>
    ''' The grid draws no scroll bars; these tell whether one would be needed. The horizontal one is
    ''' needed while the visible columns of split 0 are wider than the grid, the vertical one while
    ''' captions, headings, rows and footers are taller than it.
    ''' </summary>
    Public Class GridScrollBar
        Private m_Grid As C1TrueDBGrid
        Private m_bVertical As Boolean

        Friend Sub New(ByVal oGrid As C1TrueDBGrid, ByVal bVertical As Boolean)
            m_Grid = oGrid
            m_bVertical = bVertical
        End Sub

        Public ReadOnly Property Visible As Boolean
            Get
                If m_bVertical Then Return m_Grid.iContentHeight() > m_Grid.ClientSize.Height
                Return m_Grid.iSplitWidth(0) > m_Grid.Width
            End Get
        End Property

        ''' <summary>The thickness of the vertical bar; the length of the horizontal one.</summary>
        Public ReadOnly Property Width As Integer
            Get
                If m_bVertical Then Return SystemInformation.VerticalScrollBarWidth
                Return m_Grid.ClientSize.Width
            End Get
        End Property
    End Class

End Namespace
