''' <summary>
''' Adds a footer back colour to the grid's data column, and it always returns Color.Empty.
''' </summary>
Public Class clsTrueDbGridColumn
	Inherits C1.Win.C1TrueDBGrid.C1DataColumn

    Public Function FooterBackColor() As System.Drawing.Color
        Return System.Drawing.Color.Empty
    End Function
End Class
