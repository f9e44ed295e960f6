Public Class clsGridCellStyle
    ''' <summary>
    ''' Indices start at -1, outside any grid index, and colours and font stay Nothing until set, so
    ''' an unset value is never mistaken for a real one.
    ''' </summary>
    Public iColIndex As Short = -1
    Public iRowIndex As Short = -1
    Public ForeColor As Color? = Nothing
    Public BackColor As Color? = Nothing
    Public Font As Font = Nothing
    ''' <summary>The cell's text and its column's NumberFormat, in lower case, when the style was set.</summary>
    Public oCurrentText As Object = Nothing
    Public oFormat As Object = Nothing
End Class
