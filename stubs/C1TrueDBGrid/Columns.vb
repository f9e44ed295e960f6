' Part of the stand-in for the ComponentOne True DBGrid control (see C1TrueDBGrid.vb): data
' columns, their value lists, and the display columns each split keeps for them.
Namespace Global.C1.Win.C1TrueDBGrid

    ''' <summary>A column of data: what it holds and how it is named.</summary>
    Public Class C1DataColumn
        Public Property Caption As String = ""
        ''' <summary>The DataTable field the column shows; "" for an unbound column.</summary>
        Public Property DataField As String = ""
        Public Property DataWidth As Integer
        Public Property EditMask As String = ""
        Public Property NumberFormat As String = ""
        Public Property Tag As Object
        Public Property ButtonPicture As Image
        Public Property FooterText As String = ""
        Public ReadOnly Property ValueItems As New ValueItems
    End Class

    Public Class ValueItems
        Public Property Presentation As PresentationEnum = PresentationEnum.Normal
        ''' <summary>The cell shows the DisplayValue of the item whose Value it holds.</summary>
        Public Property Translate As Boolean
        ''' <summary>The cell accepts only the values of the list.</summary>
        Public Property Validate As Boolean
        Public ReadOnly Property Values As New List(Of ValueItem)
    End Class

    Public Class ValueItem
        Public Property Value As Object
        Public Property DisplayValue As Object
    End Class

    ''' <summary>
    ''' The data columns. Adding one gives every split a display column for it. A name finds the
    ''' column by Caption, then by DataField, without regard to case.
    ''' </summary>
    Public Class C1DataColumnCollection
        Private m_Grid As C1TrueDBGrid
        Private m_lst As New List(Of C1DataColumn)

        Friend Sub New(ByVal oGrid As C1TrueDBGrid)
            m_Grid = oGrid
        End Sub

        Public Sub Add(ByVal oCol As C1DataColumn)
            m_lst.Add(oCol)
            For i As Integer = 0 To m_Grid.Splits.Count - 1
                m_Grid.Splits(i).DisplayColumns.AddColumn(New C1DisplayColumn(m_Grid, oCol))
            Next
            m_Grid.Invalidate()
        End Sub

        Public Sub Clear()
            For i As Integer = 0 To m_Grid.Splits.Count - 1
                m_Grid.Splits(i).DisplayColumns.ClearColumns()
            Next
            m_lst.Clear()
            m_Grid.Invalidate()
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return m_lst.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal iIndex As Integer) As C1DataColumn
            Get
                Return m_lst(iIndex)
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal sName As String) As C1DataColumn
            Get
                For Each oCol As C1DataColumn In m_lst
                    If String.Compare(oCol.Caption, sName, True) = 0 Then Return oCol
                Next
                For Each oCol As C1DataColumn In m_lst
                    If String.Compare(oCol.DataField, sName, True) = 0 Then Return oCol
                Next
                Throw New ArgumentException("No column has the caption or field """ & sName & """.", "sName")
            End Get
        End Property

        ''' <summary>The position of the column, or -1.</summary>
        Public Function IndexOf(ByVal oCol As C1DataColumn) As Integer
            Return m_lst.IndexOf(oCol)
        End Function
    End Class

    ''' <summary>How one split shows one data column.</summary>
    Public Class C1DisplayColumn
        Private m_Grid As C1TrueDBGrid
        Private m_iWidth As Integer

        Public ReadOnly Property DataColumn As C1DataColumn
        Public Property Visible As Boolean = True
        Public Property Button As Boolean
        Public Property ButtonAlways As Boolean
        Public Property ButtonText As Boolean
        Public Property DropDownList As Boolean
        Public Property Locked As Boolean
        Public Property FetchStyle As Boolean
        Public Property OwnerDraw As Boolean
        Public Property AllowSizing As Boolean = True
        ''' <summary>The cells. What it does not set comes from the grid's Style.</summary>
        Public ReadOnly Property Style As Style
        ''' <summary>The heading. What it does not set comes from the grid's HeadingStyle.</summary>
        Public ReadOnly Property HeadingStyle As Style
        ''' <summary>The footer, drawn like a heading unless set.</summary>
        Public ReadOnly Property FooterStyle As Style
        Public ReadOnly Property ColumnDivider As New GridLines

        Friend Sub New(ByVal oGrid As C1TrueDBGrid, ByVal oCol As C1DataColumn)
            m_Grid = oGrid
            DataColumn = oCol
            Style = New Style(oGrid.Style)
            HeadingStyle = New Style(oGrid.HeadingStyle)
            FooterStyle = New Style(oGrid.HeadingStyle)
            ' A new column starts as wide as its caption and cells.
            AutoSize()
        End Sub

        ''' <summary>In pixels, never below 0.</summary>
        Public Property Width As Integer
            Get
                Return m_iWidth
            End Get
            Set(ByVal value As Integer)
                m_iWidth = Math.Max(0, value)
                m_Grid.Invalidate()
            End Set
        End Property

        ''' <summary>Sets Width to the widest of the caption and the cell texts, measured in the
        ''' column font.</summary>
        Public Sub AutoSize()
            Dim fnt As Font = Style.Font
            Dim iWidth As Integer = TextRenderer.MeasureText(DataColumn.Caption, fnt).Width
            For iRow As Integer = 0 To m_Grid.RowCount - 1
                iWidth = Math.Max(iWidth, TextRenderer.MeasureText(m_Grid.CellText(iRow, DataColumn), fnt).Width)
            Next
            Width = iWidth
        End Sub
    End Class

    ''' <summary>
    ''' The display columns of one split, in display order. Besides by position they are found by
    ''' their data column or by its name (as in C1DataColumnCollection).
    ''' </summary>
    Public Class C1DisplayColumnCollection
        Implements IEnumerable(Of C1DisplayColumn)

        Private m_Grid As C1TrueDBGrid
        Private m_lst As New List(Of C1DisplayColumn)

        Friend Sub New(ByVal oGrid As C1TrueDBGrid)
            m_Grid = oGrid
        End Sub

        Friend Sub AddColumn(ByVal dc As C1DisplayColumn)
            m_lst.Add(dc)
        End Sub

        Friend Sub ClearColumns()
            m_lst.Clear()
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return m_lst.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal iIndex As Integer) As C1DisplayColumn
            Get
                Return m_lst(iIndex)
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal oCol As C1DataColumn) As C1DisplayColumn
            Get
                For Each dc As C1DisplayColumn In m_lst
                    If dc.DataColumn Is oCol Then Return dc
                Next
                Throw New ArgumentException("The column is not in this split.", "oCol")
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal sName As String) As C1DisplayColumn
            Get
                Return Item(m_Grid.Columns(sName))
            End Get
        End Property

        Public Sub RemoveAt(ByVal iIndex As Integer)
            m_lst.RemoveAt(iIndex)
            m_Grid.Invalidate()
        End Sub

        Public Sub Insert(ByVal iIndex As Integer, ByVal dc As C1DisplayColumn)
            m_lst.Insert(iIndex, dc)
            m_Grid.Invalidate()
        End Sub

        ''' <summary>The display position of the column, or -1.</summary>
        Public Function IndexOf(ByVal dc As C1DisplayColumn) As Integer
            Return m_lst.IndexOf(dc)
        End Function

        Public Function GetEnumerator() As IEnumerator(Of C1DisplayColumn) Implements IEnumerable(Of C1DisplayColumn).GetEnumerator
            Return m_lst.GetEnumerator()
        End Function

        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return m_lst.GetEnumerator()
        End Function
    End Class

End Namespace
