''' <summary>
''' Colori e stili dei divisori della griglia, applicati da clsTdbGridNet.ColoriGriglia.
''' </summary>
Public Class clsGrdSettings
    Public OddRowBackColor As Color
    Public EvenRowBackColor As Color
    Public TextColor As Color
    Public RowDividerStyle As C1.Win.C1TrueDBGrid.LineStyleEnum
    Public RowDividerColor As Color
    Public ColumnDividerStyle As C1.Win.C1TrueDBGrid.LineStyleEnum
    Public ColumnDividerColor As Color
    Public CaptionBackColor As Color
    Public CaptionTextColor As Color
End Class
