' Part of the stand-in for the ComponentOne True DBGrid control (see C1TrueDBGrid.vb): the
' splits, side-by-side views that each show every data column.
Namespace Global.C1.Win.C1TrueDBGrid

    Public Class GridSplit
        Private m_Grid As C1TrueDBGrid
        Private m_iColumnCaptionHeight As Integer = 0

        Public Property Caption As String = ""
        ''' <summary>A number the caller keeps for the split (ValreVia counts its columns in it).</summary>
        Public Property SplitSize As Integer
        Public ReadOnly Property DisplayColumns As C1DisplayColumnCollection

        Friend Sub New(ByVal oGrid As C1TrueDBGrid)
            m_Grid = oGrid
            DisplayColumns = New C1DisplayColumnCollection(oGrid)
            For i As Integer = 0 To oGrid.Columns.Count - 1
                DisplayColumns.AddColumn(New C1DisplayColumn(oGrid, oGrid.Columns(i)))
            Next
        End Sub

        ''' <summary>The height of the headings; until set, one line of the heading font.</summary>
        Public Property ColumnCaptionHeight As Integer
            Get
                If m_iColumnCaptionHeight > 0 Then Return m_iColumnCaptionHeight
                Return TextRenderer.MeasureText("L", m_Grid.HeadingStyle.Font).Height
            End Get
            Set(ByVal value As Integer)
                m_iColumnCaptionHeight = value
                m_Grid.Invalidate()
            End Set
        End Property
    End Class

    ''' <summary>The splits, left to right. A grid always has at least one.</summary>
    Public Class GridSplitCollection
        Private m_Grid As C1TrueDBGrid
        Private m_lst As New List(Of GridSplit)

        Friend Sub New(ByVal oGrid As C1TrueDBGrid)
            m_Grid = oGrid
            m_lst.Add(New GridSplit(oGrid))
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return m_lst.Count
            End Get
        End Property

        ''' <summary>The splits sit side by side in one row, so there are as many split columns as
        ''' splits.</summary>
        Public ReadOnly Property ColCount As Integer
            Get
                Return m_lst.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal iIndex As Integer) As GridSplit
            Get
                Return m_lst(iIndex)
            End Get
        End Property

        ''' <summary>Removes every split but the first, which keeps its caption and columns.</summary>
        Public Sub Clear()
            m_lst.RemoveRange(1, m_lst.Count - 1)
            m_Grid.Invalidate()
        End Sub

        Friend Sub Insert(ByVal iIndex As Integer)
            m_lst.Insert(iIndex, New GridSplit(m_Grid))
        End Sub
    End Class

End Namespace
