Public Class clsTrueDbGridColumn
	Inherits C1.Win.C1TrueDBGrid.C1DataColumn

    Public Function FooterBackColor() As System.Drawing.Color
        ' Nothing assigned to a Color structure gives its default value, Color.Empty.
        Dim ColorOnFooter As System.Drawing.Color = Nothing

        Return ColorOnFooter
    End Function
End Class
