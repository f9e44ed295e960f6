' Builds the NPOI HSSF cell styles used to write a grid's cells into an Excel workbook, and drives
' a progress window that runs on its own thread. CreateDefaultCellStyles fills m_lstCellStyle with
' bordered, filled styles. For each cell, FindCellStyle rewrites slot 0 of that list as a scratch
' style: borders come from the cell's position, fill from row parity, alignment from the grid
' column, format from XlsDataFormat, and colours and font from an optional grid cell style. It
' then returns the index of an equal style in the list, or adds one, so each distinct look gets
' one workbook style. ShowMessage must run before the other message methods, which pass their work
' to the window's own thread.
Imports TdbGridNet
Imports NPOI.HSSF.UserModel
Imports NPOI.SS.UserModel
Imports C1.Win.C1TrueDBGrid
Partial Public Class clsPrinter
#Region "Members"
#End Region
#Region "POI"
    ''' <summary>
    ''' Creates one shared font and appends 18 styles to m_lstCellStyle. All 18 have thin borders
    ''' and wrapped text. They differ in which sides get COLORDIVIDER and in their fill colour. If
    ''' the list starts empty, the first style created here lands in slot 0, which FindCellStyle
    ''' rewrites on every call.
    ''' </summary>
    Private Sub CreateDefaultCellStyles(ByRef xlsWorkBook As HSSFWorkbook)
        Dim xlsFont As IFont
        xlsFont = xlsWorkBook.CreateFont()
        ' The index of this font is kept so FindCellStyle can fall back to it whenever a cell has
        ' no foreground colour of its own.
        m_iBasicFont = xlsFont.Index
        For iX As Short = 1 To 18
            m_lstCellStyle.Add(xlsWorkBook.CreateCellStyle)
            ' Styles 1 to 8 and 17 get the even-row fill; styles 9 to 16 and 18 get the odd-row
            ' fill, so 9 to 16 repeat the border patterns of 1 to 8 on the other fill.
            If iX = 7 Or iX = 8 Or iX = 6 Or iX = 1 Or iX = 17 Or iX = 5 Or iX = 3 Or iX = 2 Or iX = 4 Then
                m_lstCellStyle(m_lstCellStyle.Count - 1).FillForegroundColor = xlsWorkBook.GetCustomPalette().GetColor(COLOREVEN).Indexed
                m_lstCellStyle(m_lstCellStyle.Count - 1).FillPattern = NPOI.SS.UserModel.FillPattern.SolidForeground
            Else
                m_lstCellStyle(m_lstCellStyle.Count - 1).FillForegroundColor = xlsWorkBook.GetCustomPalette().GetColor(COLORODD).Indexed
                m_lstCellStyle(m_lstCellStyle.Count - 1).FillPattern = NPOI.SS.UserModel.FillPattern.SolidForeground
            End If

            m_lstCellStyle(m_lstCellStyle.Count - 1).BorderBottom = NPOI.SS.UserModel.BorderStyle.Thin
            m_lstCellStyle(m_lstCellStyle.Count - 1).BorderRight = NPOI.SS.UserModel.BorderStyle.Thin
            m_lstCellStyle(m_lstCellStyle.Count - 1).BorderLeft = NPOI.SS.UserModel.BorderStyle.Thin
            m_lstCellStyle(m_lstCellStyle.Count - 1).BorderTop = NPOI.SS.UserModel.BorderStyle.Thin
            m_lstCellStyle(m_lstCellStyle.Count - 1).WrapText = True

            ' Each case sets COLORDIVIDER only on some sides. For example, style 2 colours bottom
            ' and right, style 6 colours left and top, and styles 17 and 18 colour all four sides.
            ' The sides not listed keep the colour the new style was created with.
            Select Case iX
                Case 1
                    m_lstCellStyle(m_lstCellStyle.Count - 1).BottomBorderColor = COLORDIVIDER
                    m_lstCellStyle(m_lstCellStyle.Count - 1).RightBorderColor = COLORDIVIDER
                    m_lstCellStyle(m_lstCellStyle.Count - 1).TopBorderColor = COLORDIVIDER
                Case 2
                    m_lstCellStyle(m_lstCellStyle.Count - 1).BottomBorderColor = COLORDIVIDER
                    m_lstCellStyle(m_lstCellStyle.Count - 1).RightBorderColor = COLORDIVIDER
                Case 3
                    m_lstCellStyle(m_lstCellStyle.Count - 1).BottomBorderColor = COLORDIVIDER
                    m_lstCellStyle(m_lstCellStyle.Count - 1).LeftBorderColor = COLORDIVIDER
                    m_lstCellStyle(m_lstCellStyle.Count - 1).RightBorderColor = COLORDIVIDER
                Case 4
                    m_lstCellStyle(m_lstCellStyle.Count - 1).BottomBorderColor = COLORDIVIDER
                    m_lstCellStyle(m_lstCellStyle.Count - 1).LeftBorderColor = COLORDIVIDER
                Case 5
                    m_lstCellStyle(m_lstCellStyle.Count - 1).BottomBorderColor = COLORDIVIDER
                    m_lstCellStyle(m_lstCellStyle.Count - 1).LeftBorderColor = COLORDIVIDER
                    m_lstCellStyle(m_lstCellStyle.Count - 1).TopBorderColor = COLORDIVIDER
                Case 6
                    m_lstCellStyle(m_lstCellStyle.Count - 1).LeftBorderColor = COLORDIVIDER
                    m_lstCellStyle(m_lstCellStyle.Count - 1).TopBorderColor = COLORDIVIDER
                Case 7
                    m_lstCellStyle(m_lstCellStyle.Count - 1).LeftBorderColor = COLORDIVIDER
                    m_lstCellStyle(m_lstCellStyle.Count - 1).RightBorderColor = COLORDIVIDER
                    m_lstCellStyle(m_lstCellStyle.Count - 1).TopBorderColor = COLORDIVIDER
                Case 8
                    m_lstCellStyle(m_lstCellStyle.Count - 1).RightBorderColor = COLORDIVIDER
                    m_lstCellStyle(m_lstCellStyle.Count - 1).TopBorderColor = COLORDIVIDER
                Case 9
                    m_lstCellStyle(m_lstCellStyle.Count - 1).BottomBorderColor = COLORDIVIDER
                    m_lstCellStyle(m_lstCellStyle.Count - 1).RightBorderColor = COLORDIVIDER
                    m_lstCellStyle(m_lstCellStyle.Count - 1).TopBorderColor = COLORDIVIDER
                Case 10
                    m_lstCellStyle(m_lstCellStyle.Count - 1).BottomBorderColor = COLORDIVIDER
                    m_lstCellStyle(m_lstCellStyle.Count - 1).RightBorderColor = COLORDIVIDER
                Case 11
                    m_lstCellStyle(m_lstCellStyle.Count - 1).BottomBorderColor = COLORDIVIDER
                    m_lstCellStyle(m_lstCellStyle.Count - 1).LeftBorderColor = COLORDIVIDER
                    m_lstCellStyle(m_lstCellStyle.Count - 1).RightBorderColor = COLORDIVIDER
                Case 12
                    m_lstCellStyle(m_lstCellStyle.Count - 1).BottomBorderColor = COLORDIVIDER
                    m_lstCellStyle(m_lstCellStyle.Count - 1).LeftBorderColor = COLORDIVIDER
                Case 13
                    m_lstCellStyle(m_lstCellStyle.Count - 1).BottomBorderColor = COLORDIVIDER
                    m_lstCellStyle(m_lstCellStyle.Count - 1).LeftBorderColor = COLORDIVIDER
                    m_lstCellStyle(m_lstCellStyle.Count - 1).TopBorderColor = COLORDIVIDER
                Case 14
                    m_lstCellStyle(m_lstCellStyle.Count - 1).LeftBorderColor = COLORDIVIDER
                    m_lstCellStyle(m_lstCellStyle.Count - 1).TopBorderColor = COLORDIVIDER
                Case 15
                    m_lstCellStyle(m_lstCellStyle.Count - 1).LeftBorderColor = COLORDIVIDER
                    m_lstCellStyle(m_lstCellStyle.Count - 1).RightBorderColor = COLORDIVIDER
                    m_lstCellStyle(m_lstCellStyle.Count - 1).TopBorderColor = COLORDIVIDER
                Case 16
                    m_lstCellStyle(m_lstCellStyle.Count - 1).RightBorderColor = COLORDIVIDER
                    m_lstCellStyle(m_lstCellStyle.Count - 1).TopBorderColor = COLORDIVIDER
                Case 17
                    m_lstCellStyle(m_lstCellStyle.Count - 1).BottomBorderColor = COLORDIVIDER
                    m_lstCellStyle(m_lstCellStyle.Count - 1).LeftBorderColor = COLORDIVIDER
                    m_lstCellStyle(m_lstCellStyle.Count - 1).RightBorderColor = COLORDIVIDER
                    m_lstCellStyle(m_lstCellStyle.Count - 1).TopBorderColor = COLORDIVIDER
                Case 18
                    m_lstCellStyle(m_lstCellStyle.Count - 1).BottomBorderColor = COLORDIVIDER
                    m_lstCellStyle(m_lstCellStyle.Count - 1).LeftBorderColor = COLORDIVIDER
                    m_lstCellStyle(m_lstCellStyle.Count - 1).RightBorderColor = COLORDIVIDER
                    m_lstCellStyle(m_lstCellStyle.Count - 1).TopBorderColor = COLORDIVIDER
            End Select
            ' Every default style shares the single font created at the top of this method.
            m_lstCellStyle(m_lstCellStyle.Count - 1).SetFont(xlsFont)
        Next
    End Sub

    ''' <summary>Hidden columns take no cell in the sheet, so the last cell is the last visible column.</summary>
    Private Function iLastVisibleCellIndex(ByVal tdbGrid As clsTdbGridNet) As Integer
        ' Counts the displayed columns that are visible. With 5 displayed columns and column 2
        ' hidden, 4 are visible, so this returns 3; with none visible it returns -1.
        Return Enumerable.Range(0, tdbGrid.GetDispColCount).Count(Function(i) tdbGrid.ColVisible(i)) - 1
    End Function

    ''' <summary>
    ''' Returns an index into m_lstCellStyle, not a workbook style index. The index points to a
    ''' style whose borders, fill, font, alignment and data format match what the cell at iRow, iCol
    ''' needs. Equal looks share one entry, and a new style is added only when nothing matches.
    ''' </summary>
    Private Function FindCellStyle(ByRef xlsWorkBook As HSSFWorkbook, ByVal tdbGrid As clsTdbGridNet, ByVal iRow As Integer, ByVal iCol As Integer, ByVal cellStyle As List(Of clsGridCellStyle), ByVal sValue As String, ByVal sFormat As String) As Short
        Dim iFntColor As Short
        Dim cGridColum As C1DisplayColumn
        Dim xlsFont As IFont
        Dim xlsFontAssigned As IFont
        ' Slot 0 is reused on every call. Its borders, border colours, alignment, wrap and format
        ' are reset here, before the position rules below change only the sides that need it.
        m_lstCellStyle(0).BorderBottom = NPOI.SS.UserModel.BorderStyle.Thin
        m_lstCellStyle(0).BorderRight = NPOI.SS.UserModel.BorderStyle.Thin
        m_lstCellStyle(0).BorderLeft = NPOI.SS.UserModel.BorderStyle.Thin
        m_lstCellStyle(0).BorderTop = NPOI.SS.UserModel.BorderStyle.Thin
        ' Each border colour starts at 8; the branches below overwrite with COLORDIVIDER only the
        ' sides that face another cell.
        m_lstCellStyle(0).RightBorderColor = 8
        m_lstCellStyle(0).TopBorderColor = 8
        m_lstCellStyle(0).BottomBorderColor = 8
        m_lstCellStyle(0).LeftBorderColor = 8
        m_lstCellStyle(0).Alignment = NPOI.SS.UserModel.HorizontalAlignment.LEFT
        m_lstCellStyle(0).WrapText = True
        m_lstCellStyle(0).DataFormat = XlsDataFormat(xlsWorkBook, sValue, sFormat)
        ' Case order matters because Select Case takes the first match. With a single row, row 0
        ' takes the last-row branch. With an empty grid, RowCount - 1 is -1, so row -1 takes the
        ' last-row branch instead of Case -1. In a single-column grid, column 0 takes the
        ' last-column branch.
        ' iCol counts visible columns only, so the last column is the last visible one.
        Dim iLastCellIndex As Integer = iLastVisibleCellIndex(tdbGrid)
        ' Sides facing a neighbour get COLORDIVIDER, and sides on the outer edge keep 8. For
        ' example, in a grid of 3 rows and 4 visible columns, cell (1,0) takes Case Else and then
        ' column 0. Its bottom, right and top sides get the divider colour, while its left side,
        ' which is the sheet's outer edge, stays 8.
        Select Case iRow
            Case tdbGrid.RowCount - 1
                Select Case iCol
                    Case iLastCellIndex
                        m_lstCellStyle(0).LeftBorderColor = COLORDIVIDER
                        m_lstCellStyle(0).TopBorderColor = COLORDIVIDER
                    Case 0
                        m_lstCellStyle(0).RightBorderColor = COLORDIVIDER
                        m_lstCellStyle(0).TopBorderColor = COLORDIVIDER
                    Case Else
                        m_lstCellStyle(0).LeftBorderColor = COLORDIVIDER
                        m_lstCellStyle(0).RightBorderColor = COLORDIVIDER
                        m_lstCellStyle(0).TopBorderColor = COLORDIVIDER
                End Select
            Case 0
                Select Case iCol
                    Case iLastCellIndex
                        m_lstCellStyle(0).BottomBorderColor = COLORDIVIDER
                        m_lstCellStyle(0).LeftBorderColor = COLORDIVIDER
                    Case 0
                        m_lstCellStyle(0).BottomBorderColor = COLORDIVIDER
                        m_lstCellStyle(0).RightBorderColor = COLORDIVIDER
                    Case Else
                        m_lstCellStyle(0).BottomBorderColor = COLORDIVIDER
                        m_lstCellStyle(0).LeftBorderColor = COLORDIVIDER
                        m_lstCellStyle(0).RightBorderColor = COLORDIVIDER
                End Select
            ' Row -1 gets no divider on any side, so all four border colours stay 8.
            Case -1
                m_lstCellStyle(0).RightBorderColor = 8
                m_lstCellStyle(0).TopBorderColor = 8
                m_lstCellStyle(0).BottomBorderColor = 8
                m_lstCellStyle(0).LeftBorderColor = 8
            Case Else
                Select Case iCol
                    Case iLastCellIndex
                        m_lstCellStyle(0).BottomBorderColor = COLORDIVIDER
                        m_lstCellStyle(0).LeftBorderColor = COLORDIVIDER
                        m_lstCellStyle(0).TopBorderColor = COLORDIVIDER
                    Case 0
                        m_lstCellStyle(0).BottomBorderColor = COLORDIVIDER
                        m_lstCellStyle(0).RightBorderColor = COLORDIVIDER
                        m_lstCellStyle(0).TopBorderColor = COLORDIVIDER
                    Case Else
                        m_lstCellStyle(0).BottomBorderColor = COLORDIVIDER
                        m_lstCellStyle(0).LeftBorderColor = COLORDIVIDER
                        m_lstCellStyle(0).RightBorderColor = COLORDIVIDER
                        m_lstCellStyle(0).TopBorderColor = COLORDIVIDER
                End Select
        End Select
        ' The fill is set only for row 0 and up. Even rows get COLOREVEN and odd rows get
        ' COLORODD, so row 4 is even and row 5 is odd.
        If iRow > -1 Then
            If iRow Mod 2 = 0 Then
                m_lstCellStyle(0).FillForegroundColor = xlsWorkBook.GetCustomPalette().GetColor(COLOREVEN).Indexed
                m_lstCellStyle(0).FillPattern = NPOI.SS.UserModel.FillPattern.SolidForeground
            Else
                m_lstCellStyle(0).FillForegroundColor = xlsWorkBook.GetCustomPalette().GetColor(COLORODD).Indexed
                m_lstCellStyle(0).FillPattern = NPOI.SS.UserModel.FillPattern.SolidForeground
            End If
        End If
        ' Alignment follows the grid column's horizontal alignment. Any value other than Near,
        ' Center or Far keeps the LEFT alignment set above.
        cGridColum = m_tdbGrid.GetDispColFromDataColum(iCol)
        Select Case cGridColum.Style.HorizontalAlignment
            Case C1.Win.C1TrueDBGrid.AlignHorzEnum.Near
                m_lstCellStyle(0).Alignment = NPOI.SS.UserModel.HorizontalAlignment.LEFT
            Case C1.Win.C1TrueDBGrid.AlignHorzEnum.Center
                m_lstCellStyle(0).Alignment = NPOI.SS.UserModel.HorizontalAlignment.CENTER
            Case C1.Win.C1TrueDBGrid.AlignHorzEnum.Far
                m_lstCellStyle(0).Alignment = NPOI.SS.UserModel.HorizontalAlignment.RIGHT
        End Select
        ' Only the first entry of cellStyle is read. A null or empty list, like an entry with no
        ' ForeColor, leaves the cell with the basic font.
        If cellStyle IsNot Nothing Then
            If cellStyle.Count > 0 Then
                If cellStyle(0).BackColor.HasValue Then
                    ' FindColor returns Nothing when no palette entry has this RGB, and -1 then
                    ' marks that the colour must be added.
                    If xlsWorkBook.GetCustomPalette().FindColor(cellStyle(0).BackColor.Value.R, cellStyle(0).BackColor.Value.G, cellStyle(0).BackColor.Value.B) IsNot Nothing Then
                        iFntColor = xlsWorkBook.GetCustomPalette().FindColor(cellStyle(0).BackColor.Value.R, cellStyle(0).BackColor.Value.G, cellStyle(0).BackColor.Value.B).Indexed
                    Else
                        iFntColor = -1
                    End If
                    If iFntColor <> -1 Then
                        m_lstCellStyle(0).FillForegroundColor = iFntColor
                        m_lstCellStyle(0).FillPattern = NPOI.SS.UserModel.FillPattern.SolidForeground
                    Else
                        ' The unknown colour is written into the palette at m_iIndexColor, and the
                        ' counter then advances. So if m_iIndexColor is n, this colour takes slot
                        ' n and the next new colour takes n+1.
                        xlsWorkBook.GetCustomPalette().SetColorAtIndex(m_iIndexColor, cellStyle(0).BackColor.Value.R, cellStyle(0).BackColor.Value.G, cellStyle(0).BackColor.Value.B)
                        m_lstCellStyle(0).FillForegroundColor = xlsWorkBook.GetCustomPalette().GetColor(m_iIndexColor).Indexed
                        m_lstCellStyle(0).FillPattern = NPOI.SS.UserModel.FillPattern.SolidForeground
                        m_iIndexColor += 1
                    End If
                End If

                'Colore Font
                If cellStyle(0).ForeColor.HasValue Then
                    If xlsWorkBook.GetCustomPalette().FindColor(cellStyle(0).ForeColor.Value.R, cellStyle(0).ForeColor.Value.G, cellStyle(0).ForeColor.Value.B) IsNot Nothing Then
                        iFntColor = xlsWorkBook.GetCustomPalette().FindColor(cellStyle(0).ForeColor.Value.R, cellStyle(0).ForeColor.Value.G, cellStyle(0).ForeColor.Value.B).Indexed
                    Else
                        iFntColor = -1
                    End If
                    If iFntColor <> -1 Then
                        ' A palette colour that already exists reuses the first font of that
                        ' colour, and a new font is created only when none has it.
                        xlsFontAssigned = xlsFindFont(xlsWorkBook, iFntColor)
                        If xlsFontAssigned Is Nothing Then
                            xlsFontAssigned = xlsWorkBook.CreateFont()
                            xlsFontAssigned.Color = xlsWorkBook.GetCustomPalette().GetColor(iFntColor).Indexed
                        End If
                        m_lstCellStyle(0).SetFont(xlsFontAssigned)
                    Else
                        ' A colour not yet in the palette gets both a new font and a new palette
                        ' slot, taken from the same m_iIndexColor counter as background colours.
                        xlsFont = xlsWorkBook.CreateFont()
                        xlsWorkBook.GetCustomPalette().SetColorAtIndex(m_iIndexColor, cellStyle(0).ForeColor.Value.R, cellStyle(0).ForeColor.Value.G, cellStyle(0).ForeColor.Value.B)
                        xlsFont.Color = xlsWorkBook.GetCustomPalette().GetColor(m_iIndexColor).Indexed
                        m_lstCellStyle(0).SetFont(xlsFont)
                        m_iIndexColor += 1
                    End If
                Else
                    m_lstCellStyle(0).SetFont(xlsWorkBook.GetFontAt(m_iBasicFont))
                End If
            Else
                m_lstCellStyle(0).SetFont(xlsWorkBook.GetFontAt(m_iBasicFont))
            End If
        Else
            m_lstCellStyle(0).SetFont(xlsWorkBook.GetFontAt(m_iBasicFont))
        End If
        ' The search starts at 1 because slot 0 is the scratch style that the next call will
        ' rewrite, so returning 0 would let a cell's look change later. Wrap and border style are
        ' not compared, since every style built in this file has thin borders and wrapped text.
        For i As Integer = 1 To m_lstCellStyle.Count - 1
            If m_lstCellStyle(0).RightBorderColor = m_lstCellStyle(i).RightBorderColor Then
                If m_lstCellStyle(0).TopBorderColor = m_lstCellStyle(i).TopBorderColor Then
                    If m_lstCellStyle(0).BottomBorderColor = m_lstCellStyle(i).BottomBorderColor Then
                        If m_lstCellStyle(0).LeftBorderColor = m_lstCellStyle(i).LeftBorderColor Then
                            If m_lstCellStyle(0).FontIndex = m_lstCellStyle(i).FontIndex Then
                                If m_lstCellStyle(0).FillForegroundColor = m_lstCellStyle(i).FillForegroundColor Then
                                    If m_lstCellStyle(0).FillPattern = m_lstCellStyle(i).FillPattern Then
                                        If m_lstCellStyle(0).Alignment = m_lstCellStyle(i).Alignment Then
                                            If m_lstCellStyle(0).DataFormat = m_lstCellStyle(i).DataFormat Then
                                                Return CShort(i)
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        Next
        ' No match was found, so a new style copies every compared property from the scratch
        ' style, and its index is returned.
        m_lstCellStyle.Add(xlsWorkBook.CreateCellStyle)
        m_lstCellStyle(m_lstCellStyle.Count - 1).FillForegroundColor = m_lstCellStyle(0).FillForegroundColor
        m_lstCellStyle(m_lstCellStyle.Count - 1).FillPattern = m_lstCellStyle(0).FillPattern
        m_lstCellStyle(m_lstCellStyle.Count - 1).WrapText = True
        m_lstCellStyle(m_lstCellStyle.Count - 1).BorderBottom = NPOI.SS.UserModel.BorderStyle.Thin
        m_lstCellStyle(m_lstCellStyle.Count - 1).BorderRight = NPOI.SS.UserModel.BorderStyle.Thin
        m_lstCellStyle(m_lstCellStyle.Count - 1).BorderLeft = NPOI.SS.UserModel.BorderStyle.Thin
        m_lstCellStyle(m_lstCellStyle.Count - 1).BorderTop = NPOI.SS.UserModel.BorderStyle.Thin
        m_lstCellStyle(m_lstCellStyle.Count - 1).RightBorderColor = m_lstCellStyle(0).RightBorderColor
        m_lstCellStyle(m_lstCellStyle.Count - 1).TopBorderColor = m_lstCellStyle(0).TopBorderColor
        m_lstCellStyle(m_lstCellStyle.Count - 1).BottomBorderColor = m_lstCellStyle(0).BottomBorderColor
        m_lstCellStyle(m_lstCellStyle.Count - 1).LeftBorderColor = m_lstCellStyle(0).LeftBorderColor
        m_lstCellStyle(m_lstCellStyle.Count - 1).Alignment = m_lstCellStyle(0).Alignment
        ' The font is looked up again by index so the new style points to the same workbook font
        ' the scratch style uses.
        m_lstCellStyle(m_lstCellStyle.Count - 1).SetFont(xlsWorkBook.GetFontAt(m_lstCellStyle(0).FontIndex))
        m_lstCellStyle(m_lstCellStyle.Count - 1).DataFormat = m_lstCellStyle(0).DataFormat
        Return CShort(m_lstCellStyle.Count - 1)
    End Function

    ''' <summary>
    ''' Picks a workbook data format index from the cell text and a format name. The name is matched
    ''' case-sensitively against lowercase keys, so "Currency" falls to the numeric or text test.
    ''' </summary>
    Private Function XlsDataFormat(ByRef xlsWorkBook As HSSFWorkbook, ByVal obValue As Object, ByVal sFormatLOWER As String) As Short
        ' The table is built only once per instance, using the workbook of the first call; later
        ' calls return those same indexes, whatever workbook they receive.
        If IsNothing(m_dicXlsDataFormat) Then
            m_dicXlsDataFormat = New Dictionary(Of String, Short)
            ' The currency format puts the current culture's currency symbol before a two-decimal
            ' grouped number.
            m_dicXlsDataFormat.Add("currency", xlsWorkBook.CreateDataFormat().GetFormat(System.Globalization.CultureInfo.CurrentCulture.NumberFormat.CurrencySymbol + " #,##0.00"))
            m_dicXlsDataFormat.Add("percent", 10)
            m_dicXlsDataFormat.Add("numeric", xlsWorkBook.CreateDataFormat().GetFormat("0.00"))
            m_dicXlsDataFormat.Add("dd/mm/yyyy", xlsWorkBook.CreateDataFormat().GetFormat("dd/MM/yyyy"))
            m_dicXlsDataFormat.Add("text", 0)
        End If

        ' Empty text always gets the text format, whatever format name was asked for.
        If CStr(obValue).Length > 0 Then
            ' The three named formats are used as they are. Any other name, including "numeric" or
            ' "text", falls to the IsNumeric test, so the value "abc" with format "numeric" gets
            ' the text format.
            Select Case sFormatLOWER
                Case "currency", "percent", "dd/mm/yyyy"
                    Return m_dicXlsDataFormat(sFormatLOWER)
                Case Else
                    If IsNumeric(CStr(obValue)) Then
                        Return m_dicXlsDataFormat("numeric")
                    Else
                        Return m_dicXlsDataFormat("text")
                    End If
            End Select
        Else
            Return m_dicXlsDataFormat("text")
        End If
    End Function

    ''' <summary>
    ''' Returns the first workbook font whose colour index equals iFntColor, or Nothing when no font
    ''' has it, in which case FindCellStyle creates one.
    ''' </summary>
    Private Function xlsFindFont(ByVal xlsWorkbook As HSSFWorkbook, ByVal iFntColor As Short) As NPOI.SS.UserModel.IFont
        Dim xlsFont As NPOI.SS.UserModel.IFont
        Dim iMaxFont As Short
        iMaxFont = xlsWorkbook.NumberOfFonts
        For i As Short = 0 To iMaxFont
            xlsFont = xlsWorkbook.GetFontAt(i)
            If xlsFont.Color = iFntColor Then
                Return xlsFont
            End If
        Next
        Return Nothing
    End Function
#End Region
#Region "MESSAGE"
    ''' <summary>
    ''' The window runs on a new thread, where ShowDialog runs its own message loop, so the caller's
    ''' thread stays free for the work. This returns once the new window exists, so the calls
    ''' that follow find it.
    ''' </summary>
    Public Sub ShowMessage()
        Dim thr As Threading.Thread
        ' A window already closed has no thread left to close it again.
        If m_frmMessage IsNot Nothing AndAlso Not m_frmMessage.Visible Then m_frmMessage = Nothing
        ' The old reference lets the wait below tell the new window apart from the one it
        ' replaces.
        Dim frmOld As frmMessage = m_frmMessage
        thr = New Threading.Thread(AddressOf Handle_ShowMessage)
        thr.Start()
        ' Waiting for the window handle matters because InvokeRequired and Invoke in the methods
        ' below depend on a created handle.
        Do Until m_frmMessage IsNot frmOld AndAlso m_frmMessage.IsHandleCreated : Threading.Thread.Sleep(10) : Loop
    End Sub

    ''' <summary>
    ''' Runs on the thread started by ShowMessage and stays blocked in ShowDialog until the window
    ''' closes.
    ''' </summary>
    Private Sub Handle_ShowMessage()
        If Me.m_frmMessage Is Nothing Then
            Me.m_frmMessage = New frmMessage("Caricamento dati per la stampa della griglia si prega di attendere...")
        Else
            ' The earlier window belongs to another thread, so CloseMessage marshals the Close
            ' there, which ends that window's ShowDialog before the new window replaces it.
            CloseMessage()
            Me.m_frmMessage = New frmMessage("Caricamento dati per la stampa della griglia si prega di attendere...")
        End If
        Me.m_frmMessage.ShowDialog()
    End Sub
    ''' <summary>
    ''' These methods need m_frmMessage set: it is assigned on the thread started by ShowMessage,
    ''' which waits for it. Calls from other threads go through Invoke, which waits until the
    ''' owning thread has run the handler.
    ''' </summary>
    Public Sub CloseMessage()
        ' Throws if ShowMessage has not been called, since m_frmMessage is then Nothing.
        If Me.m_frmMessage.InvokeRequired Then
            Dim del As New DelCloseMessage(AddressOf Handle_CloseMessage)
            Me.m_frmMessage.Invoke(del)
        Else
            Handle_CloseMessage()
        End If
    End Sub
    Private Sub Handle_CloseMessage()
        Me.m_frmMessage.Close()
    End Sub
    ''' <summary>
    ''' Advances the progress bar by one step on the window's thread.
    ''' </summary>
    Public Sub MessageAddValue()
        If Me.m_frmMessage.InvokeRequired Then
            Dim del As New DelMessageAddValue(AddressOf Handle_MessageAddValue)
            Me.m_frmMessage.Invoke(del)
        Else
            Handle_MessageAddValue()
        End If
    End Sub
    Private Sub Handle_MessageAddValue()
        ' Any exception from the progress bar call is caught and dropped, so the caller's loop
        ' keeps going.
        Try
            Me.m_frmMessage.prBarAdd()
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Resets the progress bar on the window's thread.
    ''' </summary>
    Public Sub MessageClear()
        If Me.m_frmMessage.InvokeRequired Then
            Dim del As New DelMessageClear(AddressOf Handle_MessageClear)
            Me.m_frmMessage.Invoke(del)
        Else
            Handle_MessageClear()
        End If
    End Sub
    Private Sub Handle_MessageClear()
        Try
            Me.m_frmMessage.prBarClear()
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Sets the progress bar's maximum. The value travels to the window's thread in the Invoke
    ''' argument array.
    ''' </summary>
    Public Sub MessageMaxVal(ByVal iMax As Integer)
        If Me.m_frmMessage.InvokeRequired Then
            Dim del As New DelMessageMaxVal(AddressOf Handle_MessageMaxVal)
            Me.m_frmMessage.Invoke(del, New Object() {iMax})
        Else
            Handle_MessageMaxVal(iMax)
        End If
    End Sub
    Private Sub Handle_MessageMaxVal(ByVal iMax As Integer)
        ' Any exception from setting the maximum is caught and dropped, as in the other progress
        ' handlers.
        Try
            Me.m_frmMessage.prBarSetMaxVal(iMax)
        Catch ex As Exception

        End Try
    End Sub

#End Region
End Class
