Imports C1.Win.C1TrueDBGrid
Imports TdbGridNet
Imports System.Drawing.Printing
Imports System.Drawing
Imports System.Windows.Forms

Partial Public Class clsPrinter

    ''' <summary>
    ''' Its signature fits a PrintDocument's PrintPage event, and each call puts at most one page on
    ''' paper. Every y used below is relative to the origin left by the TranslateTransform calls
    ''' made earlier on the same page, so those transforms and the drawing that follows must stay in
    ''' the same order.
    ''' </summary>
    Private Sub PrintPage_Grid(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs)
        With e.Graphics
            ' Low interpolation and high-speed compositing trade quality for speed. They are set
            ' before the InizioPagina label, so pages reached through the GoTo keep them without
            ' setting them again.
            .InterpolationMode = Drawing.Drawing2D.InterpolationMode.Low
            .CompositingQuality = Drawing.Drawing2D.CompositingQuality.HighSpeed
        End With


        Dim iNextPageFirstRow As Integer
' Target of the GoTo that lays out pages skipped by the page range within the same PrintPage call.
' iNextPageFirstRow is declared above it, so a value set by a page break is still seen after jumping
' back.
InizioPagina:
        'Prepare the formatting variables
        m_StrFormat.Alignment = System.Drawing.StringAlignment.Near
        ' The format is reset at the start of every page, jumps included, because the loops below
        ' change Alignment and LineAlignment for each column and leave them changed. NoClip and
        ' NoWrap are only set when row heights are fixed; with p_bAltezzaRigheAuto the flags keep
        ' whatever the format last held.
        m_StrFormat.Trimming = System.Drawing.StringTrimming.Character
        If Not m_tdbGrid.p_bAltezzaRigheAuto Then m_StrFormat.FormatFlags = Drawing.StringFormatFlags.NoClip Or Drawing.StringFormatFlags.NoWrap
        'Imposta bordo margini
        If (PrinterSettings.PrintRange = PrintRange.SomePages) Then
            ' Every drawing call and transform is wrapped in this same test, m_iFromPage <=
            ' m_iPageIndex <= m_iToPage, with m_iPageIndex as the current page number. Pages
            ' outside the range are still laid out so the row and column positions advance, but
            ' they leave the Graphics untouched.
            If (m_iFromPage <= m_iPageIndex And m_iToPage >= m_iPageIndex) Then
                ImpostaMarginistampa(e)
            End If
        Else
            ImpostaMarginistampa(e)
        End If
        ' With m_bDebug set, each MessageBox.Show halts printing until the box is closed; these
        ' messages only report progress and change no state.
        If m_bDebug Then MessageBox.Show("STAMPO HEADER")
        Dim sumHeaderRow As Integer = 0
        ' Page header lines are read from index 1 of m_sPgH, so the entry at index 0 is never
        ' printed. Each line is measured even on skipped pages, and the next line is placed right
        ' below it.
        For i As Integer = 1 To m_sPgH.Count - 1
            If (PrinterSettings.PrintRange = PrintRange.SomePages) Then
                If (m_iFromPage <= m_iPageIndex And m_iToPage >= m_iPageIndex) Then
                    e.Graphics.DrawString(m_sPgH(i), m_fntGridHeader, Brushes.Black, 0, sumHeaderRow)
                End If
            Else
                e.Graphics.DrawString(m_sPgH(i), m_fntGridHeader, Brushes.Black, 0, sumHeaderRow)
            End If
            ' TextRenderer measures with GDI while DrawString draws with GDI+, so the spacing
            ' between lines can differ slightly from the height of the drawn text.
            sumHeaderRow += TextRenderer.MeasureText(m_sPgH(i), m_fntGridHeader).Height
        Next
        If m_bDebug Then MessageBox.Show("FINE HEADER")
        If (PrinterSettings.PrintRange = PrintRange.SomePages) Then
            If (m_iFromPage <= m_iPageIndex And m_iToPage >= m_iPageIndex) Then
                ' The origin moves below the page header by m_iHHeader less 5 pixels. sumHeaderRow
                ' is not used for this, so m_iHHeader must already cover every header line. From
                ' here on, y = 0 is the top of the grid.
                e.Graphics.TranslateTransform(0, m_iHHeader - 5)
            End If
        Else
            e.Graphics.TranslateTransform(0, m_iHHeader - 5)
        End If

        If m_bDebug Then MessageBox.Show("STAMPO TABELLA")
        'Stampo griglia della prima parte
        'Stampo tabella
        If m_tdbGrid.p_bStampaColonnePiuRighe Then
            ' Wrap layout. m_iWSumCol is the right edge of the column being placed and
            ' sumGridHeaderCol is the y of the current line. Every page starts again from column
            ' 0, because only the rows are split across pages.
            m_iWSumCol = 0
            Dim sumGridHeaderCol As Integer = 0
            ' Header captions are centred vertically. LineAlignment goes back to Near before the
            ' rows are drawn, so cell text sits at the top of its row.
            m_StrFormat.LineAlignment = StringAlignment.Center
            '----------------- STAMPA HEADER -------------------------
            'Imposta sumGridHeaderCol
            For n As Integer = 0 To m_tdbGrid.Columns.Count - 1
                ' Each column takes its width plus 5 pixels. When the running edge reaches the
                ' printer width, the column starts a new header line. Example with widths 100 and
                ' 200 and a printer width of 250: column 0 gives an edge of 105; column 1 would
                ' reach 310, so the edge becomes 205 and y drops one header height.
                m_iWSumCol += m_tdbGrid.ColWidth(n) + 5
                If m_iWSumCol >= Me.iGetPrinterWidth Then
                    m_iWSumCol = m_tdbGrid.ColWidth(n) + 5
                    sumGridHeaderCol += m_iHGridColHeader
                End If
                ' Header cells start 6 pixels left of the column's slot and are 7 wider, so
                ' neighbours overlap by a pixel. In the example above both columns start at x =
                ' -1, with widths 107 and 207.
                m_Rect = New Rectangle(m_iWSumCol - m_tdbGrid.ColWidth(n) - 6, sumGridHeaderCol, m_tdbGrid.ColWidth(n) + 7, m_iHGridColHeader)
                If (PrinterSettings.PrintRange = PrintRange.SomePages) Then
                    If (m_iFromPage <= m_iPageIndex And m_iToPage >= m_iPageIndex) Then
                        'Print the header cell
                        If (Not m_tdbGrid.p_bSfondoBianco) Then
                            e.Graphics.FillRectangle(New SolidBrush(m_tdbGrid.p_GridHeaderTextBackColor), m_Rect)
                            e.Graphics.DrawString(m_tdbGrid.Columns(n).Caption, m_tdbGrid.Font, _
                                                  New SolidBrush(m_tdbGrid.p_GridHeaderTextColor), m_Rect, m_StrFormat)
                        Else
                            ' With p_bSfondoBianco the header ignores the grid's header colours
                            ' and uses a light gray fill with black text. The outset border is
                            ' drawn the same way in both cases.
                            e.Graphics.FillRectangle(Brushes.LightGray, m_Rect)
                            e.Graphics.DrawString(m_tdbGrid.Columns(n).Caption, m_tdbGrid.Font, Brushes.Black, m_Rect, m_StrFormat)
                        End If
                        'Print the cell border
                        ControlPaint.DrawBorder(e.Graphics, m_Rect, Color.LightGray, ButtonBorderStyle.Outset)
                    End If
                Else
                    If (Not m_tdbGrid.p_bSfondoBianco) Then
                        e.Graphics.FillRectangle(New SolidBrush(m_tdbGrid.p_GridHeaderTextBackColor), m_Rect)
                        e.Graphics.DrawString(m_tdbGrid.Columns(n).Caption, m_tdbGrid.Font, _
                                              New SolidBrush(m_tdbGrid.p_GridHeaderTextColor), m_Rect, m_StrFormat)
                    Else
                        e.Graphics.FillRectangle(Brushes.LightGray, m_Rect)
                        e.Graphics.DrawString(m_tdbGrid.Columns(n).Caption, m_tdbGrid.Font, Brushes.Black, m_Rect, m_StrFormat)
                    End If
                    'Print the cell border
                    ControlPaint.DrawBorder(e.Graphics, m_Rect, Color.LightGray, ButtonBorderStyle.Outset)
                End If

            Next n
            ' This steps past the last header line, so with k wrapped header lines the first
            ' record starts k header heights down.
            sumGridHeaderCol += m_iHGridColHeader
            'Stampa le righe
            m_StrFormat.LineAlignment = StringAlignment.Near
            ' Rows resume at m_OldRowIndex, which is the iNextPageFirstRow of the previous page,
            ' or 0 on the first page.
            For r As Integer = m_OldRowIndex To m_tdbGrid.Rows.Count - 1
                m_iWSumCol = 0
                If (m_tdbGrid.ColumnFooters) Then
                    ' The page break is tested before the record is drawn, against the y where
                    ' its m_iPageCol lines would end, as BeginPrint counts the pages. With column
                    ' footers, room is kept for m_iPageCol footer lines, one per wrapped line of
                    ' the footer row. The page's first record is always drawn, so one taller
                    ' than the page has a page to itself.
                    If r > m_OldRowIndex AndAlso ((sumGridHeaderCol + m_lstRowHeight(r) * m_iPageCol + m_iHGridColHeader * m_iPageCol) >= m_iHPrintableArea) Then
                        ' iNextPageFirstRow is the first row left for the next page. It is only set on
                        ' a break, so when all rows fit it keeps its earlier value.
                        iNextPageFirstRow = r
                        m_iHSumRow = 0
                        Exit For
                    End If
                Else

                    ' Example with sumGridHeaderCol 740, a row height of 20, m_iPageCol 2,
                    ' m_iHGridColHeader 25 and m_iHPrintableArea 800. Here 740 + 40 = 780 stays
                    ' under 800 and the record is drawn. The footer test above gives 740 + 40 + 50
                    ' = 830 for the same record and breaks the page.
                    If r > m_OldRowIndex AndAlso sumGridHeaderCol + m_lstRowHeight(r) * m_iPageCol >= m_iHPrintableArea Then
                        iNextPageFirstRow = r
                        m_iHSumRow = 0
                        Exit For
                    End If
                End If
                ' iRecordLine starts at 0 for every record and goes up by one each time a column
                ' wraps. It drives the choice of border below.
                Dim iRecordLine As Short = 0
                For c As Integer = 0 To m_tdbGrid.Columns.Count - 1


                    ' The same width sum as the header loop, so each cell lines up under its
                    ' caption. A wrap drops y by this row's height, so every line of a record is
                    ' one row height tall.
                    m_iWSumCol += m_tdbGrid.ColWidth(c) + 5
                    If m_iWSumCol >= Me.iGetPrinterWidth Then
                        m_iWSumCol = m_tdbGrid.ColWidth(c) + 5
                        iRecordLine += 1
                        sumGridHeaderCol = sumGridHeaderCol + m_lstRowHeight(r)
                    End If

                    ' Alignment follows the horizontal style of the display column. Any other
                    ' style value keeps the alignment left by the previous cell, or Near for the
                    ' first cell of a page.
                    Dim col As C1DisplayColumn = m_tdbGrid.GetDispColFromDataColum(c)
                    Select Case col.Style.HorizontalAlignment
                        Case C1.Win.C1TrueDBGrid.AlignHorzEnum.Near
                            m_StrFormat.Alignment = StringAlignment.Near
                        Case C1.Win.C1TrueDBGrid.AlignHorzEnum.Center
                            m_StrFormat.Alignment = StringAlignment.Center
                        Case C1.Win.C1TrueDBGrid.AlignHorzEnum.Far
                            m_StrFormat.Alignment = StringAlignment.Far
                    End Select
                    ' Style entries are matched on the row itself, as the row heights and the
                    ' export match them. Only the first match is used; later ones are ignored.
                    m_cellStyle = m_tdbGrid.p_lstCellStyle.Where(Function(cell) cell.iRowIndex = r And cell.iColIndex = c).Select(Function(cell) cell).ToList
                    ' Cells fill the column's slot of width plus 5 with no overlap, unlike the
                    ' header cells. The height is this row's entry in m_lstRowHeight, the same
                    ' value the break test used.
                    m_Rect = New Rectangle(m_iWSumCol - m_tdbGrid.ColWidth(c) - 5, sumGridHeaderCol, m_tdbGrid.ColWidth(c) + 5, m_lstRowHeight(r))

                    Dim formtext As String
                    ' The cell value and the column's NumberFormat, in lower case, go through
                    ' FormattedText. The result is used as the text in every branch below.
                    formtext = FormattedText(GridCellValue(r, c), m_tdbGrid.Columns(c).NumberFormat.ToLower)
                    If (PrinterSettings.PrintRange = PrintRange.SomePages) Then
                        If (m_iFromPage <= m_iPageIndex And m_iToPage >= m_iPageIndex) Then
                            If (Not m_tdbGrid.p_bSfondoBianco) Then
                                ' The stripe colour comes from the absolute row index r, not the
                                ' row's place on the page, so the stripes keep alternating across
                                ' page breaks.
                                If r Mod 2 = 0 Then
                                    e.Graphics.FillRectangle(New SolidBrush(m_tdbGrid.p_EvenRowColor), m_Rect)
                                Else
                                    e.Graphics.FillRectangle(New SolidBrush(m_tdbGrid.p_OddRowColor), m_Rect)
                                End If
                                If m_iPageCol > 1 Then
                                    ' iRecordLine is the line of the wrapped record being drawn.
                                    ' With more than one line, the top, middle and bottom lines
                                    ' get their own border styles so the lines read as one record.
                                    Select Case iRecordLine
                                        Case 0
                                            DrawBorder(e.Graphics, m_Rect, BORDERSTYLE.STYLETOP)
                                        Case Is < m_iPageCol - 1
                                            DrawBorder(e.Graphics, m_Rect, BORDERSTYLE.STYLEONLYMID)
                                        Case Else
                                            DrawBorder(e.Graphics, m_Rect, BORDERSTYLE.STYLEBOT)
                                    End Select
                                Else
                                    ' A record that fits on one line gets a plain rectangle in the
                                    ' column line colour.
                                    e.Graphics.DrawRectangle(New Pen(m_clrColLIne), m_Rect)
                                End If

                                ' A style's BackColor is painted over the stripe and over the
                                ' border just drawn, so a full rectangle is drawn again. For
                                ' styled cells this rectangle takes the place of the top, middle
                                ' or bottom border style.
                                If m_cellStyle.Count > 0 Then
                                    If m_cellStyle(0).BackColor IsNot Nothing Then
                                        e.Graphics.FillRectangle(New SolidBrush(m_cellStyle(0).BackColor), m_Rect)
                                    End If
                                    'paint border
                                    e.Graphics.DrawRectangle(New Pen(m_clrColLIne), m_Rect)

                                    ' The text colour comes from the style when it is set,
                                    ' otherwise from m_clrColText. The font comes from the style
                                    ' when it is set, otherwise from the grid. Each of the two is
                                    ' chosen on its own.
                                    If m_cellStyle(0).ForeColor IsNot Nothing Then
                                        If m_cellStyle(0).Font IsNot Nothing Then
                                            e.Graphics.DrawString(formtext, m_cellStyle(0).Font, New SolidBrush(m_cellStyle(0).ForeColor), m_Rect, m_StrFormat)
                                        Else
                                            e.Graphics.DrawString(formtext, m_tdbGrid.Font, New SolidBrush(m_cellStyle(0).ForeColor), m_Rect, m_StrFormat)
                                        End If
                                    Else
                                        If m_cellStyle(0).Font IsNot Nothing Then
                                            e.Graphics.DrawString(formtext, m_cellStyle(0).Font, New SolidBrush(m_clrColText), m_Rect, m_StrFormat)
                                        Else
                                            e.Graphics.DrawString(formtext, m_tdbGrid.Font, New SolidBrush(m_clrColText), m_Rect, m_StrFormat)
                                        End If
                                    End If
                                Else
                                    e.Graphics.DrawString(formtext, m_tdbGrid.Font, New SolidBrush(m_clrColText), m_Rect, m_StrFormat)

                                End If
                            Else
                                ' On a white background no fill is painted and the text is always
                                ' black. Of a cell style only the font is used; its colours are
                                ' ignored.
                                e.Graphics.DrawRectangle(New Pen(m_clrColLIne), m_Rect)
                                If m_cellStyle.Count > 0 Then
                                    If m_cellStyle(0).Font IsNot Nothing Then
                                        e.Graphics.DrawString(formtext, m_cellStyle(0).Font, Brushes.Black, m_Rect, m_StrFormat)
                                    Else
                                        e.Graphics.DrawString(formtext, m_tdbGrid.Font, Brushes.Black, m_Rect, m_StrFormat)
                                    End If
                                Else
                                    e.Graphics.DrawString(formtext, m_tdbGrid.Font, Brushes.Black, m_Rect, m_StrFormat)
                                End If

                            End If
                        End If
                    Else
                        ' This is the same cell drawing as the in-range branch above, used when
                        ' all pages print. Any change to how cells look has to be made in both
                        ' branches.
                        If (Not m_tdbGrid.p_bSfondoBianco) Then
                            If r Mod 2 = 0 Then
                                e.Graphics.FillRectangle(New SolidBrush(m_tdbGrid.p_EvenRowColor), m_Rect)
                            Else
                                e.Graphics.FillRectangle(New SolidBrush(m_tdbGrid.p_OddRowColor), m_Rect)
                            End If

                            If m_iPageCol > 1 Then
                                Select Case iRecordLine
                                    Case 0
                                        DrawBorder(e.Graphics, m_Rect, BORDERSTYLE.STYLETOP)
                                    Case Is < m_iPageCol - 1
                                        DrawBorder(e.Graphics, m_Rect, BORDERSTYLE.STYLEONLYMID)
                                    Case Else
                                        DrawBorder(e.Graphics, m_Rect, BORDERSTYLE.STYLEBOT)
                                End Select
                            Else
                                e.Graphics.DrawRectangle(New Pen(m_clrColLIne), m_Rect)
                            End If
                            If m_cellStyle.Count > 0 Then
                                If m_cellStyle(0).BackColor IsNot Nothing Then
                                    e.Graphics.FillRectangle(New SolidBrush(m_cellStyle(0).BackColor), m_Rect)
                                End If
                                'paint border
                                e.Graphics.DrawRectangle(New Pen(m_clrColLIne), m_Rect)

                                If m_cellStyle(0).ForeColor IsNot Nothing Then
                                    If m_cellStyle(0).Font IsNot Nothing Then
                                        e.Graphics.DrawString(formtext, m_cellStyle(0).Font, New SolidBrush(m_cellStyle(0).ForeColor), m_Rect, m_StrFormat)
                                    Else
                                        e.Graphics.DrawString(formtext, m_tdbGrid.Font, New SolidBrush(m_cellStyle(0).ForeColor), m_Rect, m_StrFormat)
                                    End If
                                Else
                                    If m_cellStyle(0).Font IsNot Nothing Then
                                        e.Graphics.DrawString(formtext, m_cellStyle(0).Font, New SolidBrush(m_clrColText), m_Rect, m_StrFormat)
                                    Else
                                        e.Graphics.DrawString(formtext, m_tdbGrid.Font, New SolidBrush(m_clrColText), m_Rect, m_StrFormat)
                                    End If
                                End If
                            Else
                                e.Graphics.DrawString(formtext, m_tdbGrid.Font, New SolidBrush(m_clrColText), m_Rect, m_StrFormat)
                            End If
                        Else

                            e.Graphics.DrawRectangle(New Pen(m_clrColLIne), m_Rect)
                            If m_cellStyle.Count > 0 Then
                                If m_cellStyle(0).Font IsNot Nothing Then
                                    e.Graphics.DrawString(formtext, m_cellStyle(0).Font, Brushes.Black, m_Rect, m_StrFormat)
                                Else
                                    e.Graphics.DrawString(formtext, m_tdbGrid.Font, Brushes.Black, m_Rect, m_StrFormat)
                                End If
                            Else
                                e.Graphics.DrawString(formtext, m_tdbGrid.Font, Brushes.Black, m_Rect, m_StrFormat)
                            End If

                        End If

                    End If
                Next c
                ' After the last column, y moves one more row height. A record of n lines
                ' therefore moves y by n row heights, which matches the test at the top of the
                ' loop.
                sumGridHeaderCol += m_lstRowHeight(r)
            Next r
            'Stampa i footer delle colonne
            If (m_tdbGrid.ColumnFooters) Then
                ' Footer text is forced to NoWrap, and the earlier flags are restored after the
                ' loop. Footers begin at the y where the next record would have started, right
                ' under the last row on the page.
                m_iFormatFlagsTmp = m_StrFormat.FormatFlags
                m_StrFormat.FormatFlags = StringFormatFlags.NoWrap
                m_iWSumCol = 0
                ' iCntColForRow plays the part of iRecordLine for the footer row. It picks the
                ' top, middle or bottom border the same way.
                Dim iCntColForRow As Short = 0
                For c As Integer = 0 To m_tdbGrid.Columns.Count - 1
                    m_iWSumCol += m_tdbGrid.ColWidth(c) + 5
                    If m_iWSumCol >= Me.iGetPrinterWidth Then
                        m_iWSumCol = m_tdbGrid.ColWidth(c) + 5
                        iCntColForRow += 1
                        sumGridHeaderCol = sumGridHeaderCol + m_iHGridColHeader
                    End If
                    If (PrinterSettings.PrintRange = PrintRange.SomePages) Then
                        If (m_iFromPage <= m_iPageIndex And m_iToPage >= m_iPageIndex) Then
                            ' Footer cells are one header height tall, which matches the
                            ' m_iHGridColHeader per line kept free by the break test. The
                            ' rectangle is only built on pages that are drawn.
                            m_Rect = New Rectangle(m_iWSumCol - m_tdbGrid.ColWidth(c) - 5, sumGridHeaderCol, m_tdbGrid.ColWidth(c) + 5, m_iHGridColHeader)

                            e.Graphics.FillRectangle(Brushes.LightGray, m_Rect)
                            Dim formtext As String
                            ' Footer text goes through the same FormattedText call as the cells,
                            ' so totals follow the column's number format.
                            formtext = FormattedText(m_tdbGrid.Columns(c).FooterText, m_tdbGrid.Columns(c).NumberFormat.ToLower)
                            If m_iPageCol > 1 Then
                                Select Case iCntColForRow
                                    Case 0
                                        DrawBorder(e.Graphics, m_Rect, BORDERSTYLE.STYLETOP)
                                    Case Is < m_iPageCol - 1
                                        DrawBorder(e.Graphics, m_Rect, BORDERSTYLE.STYLEONLYMID)
                                    Case Else
                                        DrawBorder(e.Graphics, m_Rect, BORDERSTYLE.STYLEBOT)
                                End Select
                            Else
                                e.Graphics.DrawRectangle(New Pen(m_clrColLIne), m_Rect)
                            End If
                            e.Graphics.DrawString(formtext, m_tdbGrid.Font, Brushes.Black, m_Rect, m_StrFormat)
                        End If
                    Else
                        m_Rect = New Rectangle(m_iWSumCol - m_tdbGrid.ColWidth(c) - 5, sumGridHeaderCol, m_tdbGrid.ColWidth(c) + 5, m_iHGridColHeader)

                        e.Graphics.FillRectangle(Brushes.LightGray, m_Rect)
                        Dim formtext As String
                        formtext = FormattedText(m_tdbGrid.Columns(c).FooterText, m_tdbGrid.Columns(c).NumberFormat.ToLower)
                        If m_iPageCol > 1 Then
                            Select Case iCntColForRow
                                Case 0
                                    DrawBorder(e.Graphics, m_Rect, BORDERSTYLE.STYLETOP)
                                Case Is < m_iPageCol - 1
                                    DrawBorder(e.Graphics, m_Rect, BORDERSTYLE.STYLEONLYMID)
                                Case Else
                                    DrawBorder(e.Graphics, m_Rect, BORDERSTYLE.STYLEBOT)
                            End Select
                        Else
                            e.Graphics.DrawRectangle(New Pen(m_clrColLIne), m_Rect)
                        End If
                        e.Graphics.DrawString(formtext, m_tdbGrid.Font, Brushes.Black, m_Rect, m_StrFormat)
                    End If
                Next
                sumGridHeaderCol += m_iHGridColHeader
                m_StrFormat.FormatFlags = m_iFormatFlagsTmp
            End If
        Else
            '----------------------------------------Stampa un po' di colonne--------------------------------------
            m_iWSumCol = 0
            ' Column-page layout. Each page prints the columns from m_OldColIndex that fit the
            ' printer width, with rows from m_OldRowIndex. m_iLastSplitX is the left edge of the
            ' split caption being built, and m_lstGroupFirstCols collects the columns that open a
            ' new split on this page. Both are rebuilt for every page.
            m_iLastSplitX = 0
            m_lstGroupFirstCols.Clear()
            '----------CONTINIAMO CON L'ALTA PARTE DELLA TABELLA
            If m_bDebug Then MessageBox.Show("SPLIT")
            ' Split captions form a band one header height tall, printed only when the grid has
            ' more than one split.
            If m_tdbGrid.Splits.Count > 1 Then
                'Stampo la Cella dello Split
                For c As Integer = m_OldColIndex To m_tdbGrid.Columns.Count - 1
                    If m_bDebug Then MessageBox.Show("COL" & c & " SPLIT " & m_iCurrSplit)
                    ' The first column of the current split is recorded unless it is the first
                    ' column on the page. The column loop below then adds the same 8-pixel gap
                    ' before it, so captions and columns line up.
                    If c = m_iSumColCurrSplit And m_iWSumCol > 0 Then
                        m_lstGroupFirstCols.Add(c)
                    End If
                    ' Example with splits of 2 and 3 columns, each 100 wide, and a wide page.
                    ' Columns 0 and 1 reach 210, the first caption spans 0 to 210, and the edge
                    ' becomes 218. Column 2 is recorded as a group start, and columns 2 to 4 reach
                    ' 533, so the second caption runs from 218 to 533.
                    m_iWSumCol += m_tdbGrid.ColWidth(c) + 5
                    If m_iWSumCol >= Me.iGetPrinterWidth Then
                        ' When a column overflows, the caption covers only the columns of this
                        ' split that fit: the span from m_iLastSplitX minus the overflowing
                        ' column's slot.
                        m_Rect = New Rectangle(m_iLastSplitX, 0, (m_iWSumCol - m_iLastSplitX) - m_tdbGrid.ColWidth(c) - 5, m_iHGridColHeader)
                        ' A caption 10 pixels wide or less is skipped, which is the case when the
                        ' split's first column is the one that overflows.
                        If m_Rect.Width > 10 Then
                            If (PrinterSettings.PrintRange = PrintRange.SomePages) Then
                                If (m_iFromPage <= m_iPageIndex And m_iToPage >= m_iPageIndex) Then
                                    e.Graphics.FillRectangle(Brushes.LightGray, m_Rect)
                                    e.Graphics.DrawString(m_tdbGrid.Splits(m_iCurrSplit).Caption, m_tdbGrid.Font, Brushes.Black, m_Rect, m_StrFormat)
                                    ControlPaint.DrawBorder(e.Graphics, m_Rect, Color.LightGray, ButtonBorderStyle.Outset)
                                End If
                            Else
                                e.Graphics.FillRectangle(Brushes.LightGray, m_Rect)
                                e.Graphics.DrawString(m_tdbGrid.Splits(m_iCurrSplit).Caption, m_tdbGrid.Font, Brushes.Black, m_Rect, m_StrFormat)
                                ControlPaint.DrawBorder(e.Graphics, m_Rect, Color.LightGray, ButtonBorderStyle.Outset)
                            End If

                        End If
                        ' m_iCurrSplit and m_iSumColCurrSplit stay on the split that overflowed.
                        ' The next column page's band then goes on with the same split's caption
                        ' from its left edge.
                        Exit For
                    End If
                    'Colonna successiva appartiene ad un'altro Padre, stampo la cella del padre precedente
                    If c = m_iSumColCurrSplit + m_tdbGrid.Splits(m_iCurrSplit).SplitSize - 1 Then
                        m_Rect = New Rectangle(m_iLastSplitX, 0, (m_iWSumCol - m_iLastSplitX), m_iHGridColHeader)
                        If (PrinterSettings.PrintRange = PrintRange.SomePages) Then
                            If (m_iFromPage <= m_iPageIndex And m_iToPage >= m_iPageIndex) Then
                                e.Graphics.FillRectangle(Brushes.LightGray, m_Rect)
                                e.Graphics.DrawString(m_tdbGrid.Splits(m_iCurrSplit).Caption, m_tdbGrid.Font, Brushes.Black, m_Rect, m_StrFormat)
                                ControlPaint.DrawBorder(e.Graphics, m_Rect, Color.LightGray, ButtonBorderStyle.Outset)
                            End If
                        Else
                            e.Graphics.FillRectangle(Brushes.LightGray, m_Rect)
                            e.Graphics.DrawString(m_tdbGrid.Splits(m_iCurrSplit).Caption, m_tdbGrid.Font, Brushes.Black, m_Rect, m_StrFormat)
                            ControlPaint.DrawBorder(e.Graphics, m_Rect, Color.LightGray, ButtonBorderStyle.Outset)

                        End If
                        'This is the space between the two Groups that will not be used
                        m_iWSumCol += 8
                        ' The next caption starts after the gap. The split counters advance, and
                        ' because they are fields they carry over to the next column page.
                        m_iLastSplitX = m_iWSumCol
                        m_iSumColCurrSplit += m_tdbGrid.Splits(m_iCurrSplit).SplitSize
                        m_iCurrSplit += 1
                    End If
                Next
                If (PrinterSettings.PrintRange = PrintRange.SomePages) Then
                    If (m_iFromPage <= m_iPageIndex And m_iToPage >= m_iPageIndex) Then
                        ' The grid columns are drawn below the caption band, so the origin moves
                        ' down one header height.
                        e.Graphics.TranslateTransform(0, m_iHGridColHeader)
                    End If
                Else
                    e.Graphics.TranslateTransform(0, m_iHGridColHeader)
                End If
            End If
            If m_bDebug Then MessageBox.Show("FINE SPLIT")
            '-----------------------------END STAMPO HEADER DEL SPLIT
            m_iWSumCol = 0
            ' sumGridHeaderCol is the y within the column being drawn. It goes back to 0 after
            ' each column's footer, so every column starts at the top of the grid area.
            Dim sumGridHeaderCol As Integer = 0
            '---------------SI PARTE CON L'INTESTAZIONE-----------------

            'Stamp the header and the cell in the actual page

            For c As Integer = Me.m_OldColIndex To m_tdbGrid.Columns.Count - 1
                If (m_bDebug) Then MessageBox.Show("STAMPO COLONNA " & c)
                'se è un raggruppamento 
                If m_lstGroupFirstCols.Contains(c) Then
                    ' A column opening a split adds the 8-pixel gap, keeping the same running
                    ' total as the caption band. In the example above, column 2 moves the edge
                    ' from 210 to 323.
                    m_iWSumCol += m_tdbGrid.ColWidth(c) + 5 + 8
                Else
                    m_iWSumCol += m_tdbGrid.ColWidth(c) + 5
                End If
                ' The overflowing column becomes the first column of the next column page.
                ' m_OldColIndex changes only here, so on the last column page of a band it keeps
                ' its old value until the band-end reset.
                If m_iWSumCol >= Me.iGetPrinterWidth Then
                    m_iWSumCol = 0
                    m_OldColIndex = c
                    Exit For
                End If
                m_StrFormat.Alignment = StringAlignment.Near
                m_StrFormat.LineAlignment = StringAlignment.Center
                If m_bDebug Then MessageBox.Show("STAMPO HEADER COLONNA " & c)
                ' As in the wrap layout, header cells start 6 pixels left of the slot and are 7
                ' wider.
                m_Rect = New Rectangle(m_iWSumCol - m_tdbGrid.ColWidth(c) - 6, sumGridHeaderCol, m_tdbGrid.ColWidth(c) + 7, m_iHGridColHeader)
                If (PrinterSettings.PrintRange = PrintRange.SomePages) Then
                    If (m_iFromPage <= m_iPageIndex And m_iToPage >= m_iPageIndex) Then
                        If (Not m_tdbGrid.p_bSfondoBianco) Then
                            e.Graphics.FillRectangle(New SolidBrush(m_tdbGrid.p_GridHeaderTextBackColor), m_Rect)
                            e.Graphics.DrawString(m_tdbGrid.Columns(c).Caption, m_tdbGrid.Font, _
                                                  New SolidBrush(m_tdbGrid.p_GridHeaderTextColor), m_Rect, m_StrFormat)
                        Else
                            e.Graphics.FillRectangle(Brushes.LightGray, m_Rect)
                            e.Graphics.DrawString(m_tdbGrid.Columns(c).Caption, m_tdbGrid.Font, Brushes.Black, m_Rect, m_StrFormat)
                        End If

                        ControlPaint.DrawBorder(e.Graphics, m_Rect, Color.LightGray, ButtonBorderStyle.Outset)
                    End If
                Else
                    If (Not m_tdbGrid.p_bSfondoBianco) Then
                        e.Graphics.FillRectangle(New SolidBrush(m_tdbGrid.p_GridHeaderTextBackColor), m_Rect)
                        e.Graphics.DrawString(m_tdbGrid.Columns(c).Caption, m_tdbGrid.Font, _
                                              New SolidBrush(m_tdbGrid.p_GridHeaderTextColor), m_Rect, m_StrFormat)
                    Else
                        e.Graphics.FillRectangle(Brushes.LightGray, m_Rect)
                        e.Graphics.DrawString(m_tdbGrid.Columns(c).Caption, m_tdbGrid.Font, Brushes.Black, m_Rect, m_StrFormat)
                    End If

                    ControlPaint.DrawBorder(e.Graphics, m_Rect, Color.LightGray, ButtonBorderStyle.Outset)
                End If
                ' The rows start one header height down and LineAlignment goes back to Near. The
                ' alignment set just below holds for all the rows of this column.
                sumGridHeaderCol += m_iHGridColHeader
                m_StrFormat.LineAlignment = StringAlignment.Near
                'Imposta allineamento della colonna
                If m_bDebug Then MessageBox.Show("STAMPO HEADER COLONNA " & c)
                Dim col As C1DisplayColumn = m_tdbGrid.GetDispColFromDataColum(c)
                Select Case col.Style.HorizontalAlignment
                    Case C1.Win.C1TrueDBGrid.AlignHorzEnum.Near
                        m_StrFormat.Alignment = StringAlignment.Near
                    Case C1.Win.C1TrueDBGrid.AlignHorzEnum.Center
                        m_StrFormat.Alignment = StringAlignment.Center
                    Case C1.Win.C1TrueDBGrid.AlignHorzEnum.Far
                        m_StrFormat.Alignment = StringAlignment.Far
                End Select

                ' m_iHSumRow restarts for each column, so every column measures rows from the
                ' page's first row against the same limit.
                m_iHSumRow = 0
                'STAMPO LA CELLA DI OGNI COLONNA
                For r As Integer = Me.m_OldRowIndex To m_tdbGrid.Rows.Count - 1
                    If m_bDebug Then MessageBox.Show("STAMPO CELLA COLONNA " & c & " RIGA " & r)
                    ' Unlike wrap mode, the row's height is added before the test, so a row is
                    ' drawn only if it ends inside the area, or if it is the page's first row. Room
                    ' is kept for the header and, with footers, one footer line.
                    m_iHSumRow += m_lstRowHeight(r)
                    If m_tdbGrid.ColumnFooters Then
                        ' Example with m_iHGridColHeader 25 and m_iHPrintableArea 800. When the
                        ' running total reaches 760, 760 + 50 = 810 breaks the page with footers,
                        ' while without footers 760 + 25 = 785 lets the row be drawn.
                        If r > Me.m_OldRowIndex AndAlso (m_iHSumRow + (m_iHGridColHeader * 2)) >= m_iHPrintableArea Then
                            iNextPageFirstRow = r
                            m_iHSumRow = 0
                            Exit For
                        End If
                    Else
                        If r > Me.m_OldRowIndex AndAlso (m_iHSumRow + m_iHGridColHeader) >= m_iHPrintableArea Then
                            iNextPageFirstRow = r
                            m_iHSumRow = 0
                            Exit For
                        End If
                    End If
                    m_cellStyle = m_tdbGrid.p_lstCellStyle.Where(Function(cell) cell.iRowIndex = r And cell.iColIndex = c).Select(Function(cell) cell).ToList
                    ' The cell takes the column's slot and its row's height from m_lstRowHeight.
                    m_Rect = New Rectangle(m_iWSumCol - m_tdbGrid.ColWidth(c) - 5, sumGridHeaderCol, m_tdbGrid.ColWidth(c) + 5, m_lstRowHeight(r))
                    Dim formtext As String
                    formtext = FormattedText(GridCellValue(r, c), m_tdbGrid.Columns(c).NumberFormat.ToLower)



                    If (PrinterSettings.PrintRange = PrintRange.SomePages) Then
                        If (m_iFromPage <= m_iPageIndex And m_iToPage >= m_iPageIndex) Then

                            If (Not m_tdbGrid.p_bSfondoBianco) Then
                                If r Mod 2 = 0 Then
                                    e.Graphics.FillRectangle(New SolidBrush(m_tdbGrid.p_EvenRowColor), m_Rect)
                                Else
                                    e.Graphics.FillRectangle(New SolidBrush(m_tdbGrid.p_OddRowColor), m_Rect)
                                End If
                                If m_cellStyle.Count > 0 Then
                                    If m_cellStyle(0).BackColor IsNot Nothing Then
                                        ' In this layout a style's BackColor is painted before the
                                        ' border, so the border stays on top of the coloured cell.
                                        e.Graphics.FillRectangle(New SolidBrush(CType(m_cellStyle(0).BackColor, Color)), m_Rect)
                                    End If
                                End If
                                e.Graphics.DrawRectangle(New Pen(m_clrColLIne), m_Rect)

                                ' When the style has no ForeColor, the grid font and m_clrColText
                                ' are used even if the style sets a font, unlike the wrap layout.
                                If m_cellStyle.Count > 0 Then
                                    If m_cellStyle(0).ForeColor IsNot Nothing Then
                                        If m_cellStyle(0).Font IsNot Nothing Then

                                            e.Graphics.DrawString(formtext, m_cellStyle(0).Font, New SolidBrush(m_cellStyle(0).ForeColor), m_Rect, m_StrFormat)
                                        Else
                                            e.Graphics.DrawString(formtext, m_tdbGrid.Font, New SolidBrush(m_cellStyle(0).ForeColor), m_Rect, m_StrFormat)
                                        End If
                                    Else
                                        e.Graphics.DrawString(formtext, m_tdbGrid.Font, New SolidBrush(m_clrColText), m_Rect, m_StrFormat)
                                    End If
                                Else
                                    e.Graphics.DrawString(formtext, m_tdbGrid.Font, New SolidBrush(m_clrColText), m_Rect, m_StrFormat)
                                End If
                            Else
                                e.Graphics.DrawRectangle(New Pen(m_clrColLIne), m_Rect)
                                If m_cellStyle.Count > 0 Then
                                    If m_cellStyle(0).Font IsNot Nothing Then
                                        e.Graphics.DrawString(formtext, m_cellStyle(0).Font, Brushes.Black, m_Rect, m_StrFormat)
                                    Else
                                        e.Graphics.DrawString(formtext, m_tdbGrid.Font, Brushes.Black, m_Rect, m_StrFormat)
                                    End If
                                Else
                                    e.Graphics.DrawString(formtext, m_tdbGrid.Font, Brushes.Black, m_Rect, m_StrFormat)
                                End If

                            End If
                        End If
                    Else
                        If (Not m_tdbGrid.p_bSfondoBianco) Then
                            If r Mod 2 = 0 Then
                                e.Graphics.FillRectangle(New SolidBrush(m_tdbGrid.p_EvenRowColor), m_Rect)
                            Else
                                e.Graphics.FillRectangle(New SolidBrush(m_tdbGrid.p_OddRowColor), m_Rect)
                            End If
                            If m_cellStyle.Count > 0 Then
                                If m_cellStyle(0).BackColor IsNot Nothing Then
                                    e.Graphics.FillRectangle(New SolidBrush(CType(m_cellStyle(0).BackColor, Color)), m_Rect)
                                End If
                            End If
                            e.Graphics.DrawRectangle(New Pen(m_clrColLIne), m_Rect)

                            If m_cellStyle.Count > 0 Then
                                If m_cellStyle(0).ForeColor IsNot Nothing Then
                                    If m_cellStyle(0).Font IsNot Nothing Then
                                        e.Graphics.DrawString(formtext, m_cellStyle(0).Font, New SolidBrush(m_cellStyle(0).ForeColor), m_Rect, m_StrFormat)
                                    Else
                                        e.Graphics.DrawString(formtext, m_tdbGrid.Font, New SolidBrush(m_cellStyle(0).ForeColor), m_Rect, m_StrFormat)
                                    End If
                                Else
                                    e.Graphics.DrawString(formtext, m_tdbGrid.Font, New SolidBrush(m_clrColText), m_Rect, m_StrFormat)
                                End If
                            Else
                                e.Graphics.DrawString(formtext, m_tdbGrid.Font, New SolidBrush(m_clrColText), m_Rect, m_StrFormat)
                            End If

                        Else
                            e.Graphics.DrawRectangle(New Pen(m_clrColLIne), m_Rect)
                            If m_cellStyle.Count > 0 Then
                                If m_cellStyle(0).Font IsNot Nothing Then
                                    e.Graphics.DrawString(formtext, m_cellStyle(0).Font, Brushes.Black, m_Rect, m_StrFormat)
                                Else
                                    e.Graphics.DrawString(formtext, m_tdbGrid.Font, Brushes.Black, m_Rect, m_StrFormat)
                                End If
                            Else
                                e.Graphics.DrawString(formtext, m_tdbGrid.Font, Brushes.Black, m_Rect, m_StrFormat)
                            End If
                        End If
                    End If
                    ' y advances by the row's height, in step with m_iHSumRow, so the next row
                    ' starts right under this one.
                    sumGridHeaderCol += m_lstRowHeight(r)
                    If m_bDebug Then MessageBox.Show("FINE STAMPO CELLA COLONNA " & c & " RIGA " & r)
                Next
                'Stamp the footer
                If (PrinterSettings.PrintRange = PrintRange.SomePages) Then
                    If (m_iFromPage <= m_iPageIndex And m_iToPage >= m_iPageIndex) Then
                        ' Each column's footer sits right under its own last printed row, not at
                        ' the bottom of the printable area. Wrapping is turned off only while the
                        ' footer text is drawn.
                        If m_tdbGrid.ColumnFooters Then
                            If m_bDebug Then MessageBox.Show("STAMPO FOOTER COLONNA " & c)
                            Dim formtext As String
                            formtext = FormattedText(m_tdbGrid.Columns(c).FooterText, m_tdbGrid.Columns(c).NumberFormat.ToLower)
                            m_iFormatFlagsTmp = m_StrFormat.FormatFlags
                            m_StrFormat.FormatFlags = StringFormatFlags.NoWrap
                            m_Rect = New Rectangle(m_iWSumCol - m_tdbGrid.ColWidth(c) - 5, sumGridHeaderCol, m_tdbGrid.ColWidth(c) + 5, m_iHGridColHeader)
                            e.Graphics.FillRectangle(Brushes.LightGray, m_Rect)
                            e.Graphics.DrawRectangle(New Pen(m_clrColLIne), m_Rect)
                            e.Graphics.DrawString(formtext, m_tdbGrid.Font, Brushes.Black, m_Rect, m_StrFormat)
                            m_StrFormat.FormatFlags = m_iFormatFlagsTmp
                        End If
                        ' Going back to 0 puts the next column's header at the top of the grid
                        ' area. Page breaks are judged by m_iHSumRow, not by this value.
                        sumGridHeaderCol = 0
                        If m_bDebug Then MessageBox.Show("FINE STAMPO FOOTER COLONNA " & c)
                    End If
                Else
                    If m_tdbGrid.ColumnFooters Then
                        If m_bDebug Then MessageBox.Show("STAMPO FOOTER COLONNA " & c)
                        Dim formtext As String
                        formtext = FormattedText(m_tdbGrid.Columns(c).FooterText, m_tdbGrid.Columns(c).NumberFormat.ToLower)
                        m_iFormatFlagsTmp = m_StrFormat.FormatFlags
                        m_StrFormat.FormatFlags = StringFormatFlags.NoWrap
                        m_Rect = New Rectangle(m_iWSumCol - m_tdbGrid.ColWidth(c) - 5, sumGridHeaderCol, m_tdbGrid.ColWidth(c) + 5, m_iHGridColHeader)
                        e.Graphics.FillRectangle(Brushes.LightGray, m_Rect)
                        e.Graphics.DrawRectangle(New Pen(m_clrColLIne), m_Rect)
                        e.Graphics.DrawString(formtext, m_tdbGrid.Font, Brushes.Black, m_Rect, m_StrFormat)
                        m_StrFormat.FormatFlags = m_iFormatFlagsTmp
                    End If
                    sumGridHeaderCol = 0
                    If m_bDebug Then MessageBox.Show("FINE STAMPO FOOTER COLONNA " & c)
                End If

            Next
            'ME4-131
        End If
        '----------------
        If (PrinterSettings.PrintRange = PrintRange.SomePages) Then
            If (m_iFromPage <= m_iPageIndex And m_iToPage >= m_iPageIndex) Then
                ' The origin moves down by m_iHPrintableArea on top of the earlier header shifts,
                ' so the page footer sits below the full grid area whatever the rows used.
                e.Graphics.TranslateTransform(0, m_iHPrintableArea)
            End If
        Else
            e.Graphics.TranslateTransform(0, m_iHPrintableArea)
        End If
        If (PrinterSettings.PrintRange = PrintRange.SomePages) Then
            If (m_iFromPage <= m_iPageIndex And m_iToPage >= m_iPageIndex) Then
                If m_bDebug Then MessageBox.Show("STAMPO FOOTER PAGINA")
                Dim yoff As Integer
                ' yoff skips the room kept for column footers: m_iPageCol lines in the wrap
                ' layout, one line in the column layout, none without footers. As with the header,
                ' footer lines start at index 1 of m_sPgF.
                If (m_tdbGrid.ColumnFooters) Then
                    If (m_tdbGrid.p_bStampaColonnePiuRighe) Then
                        yoff = m_iHGridColHeader * m_iPageCol
                    Else
                        yoff = m_iHGridColHeader
                    End If

                Else
                    yoff = 0
                End If
                For i As Integer = 1 To m_sPgF.Count - 1
                    e.Graphics.DrawString(m_sPgF(i), m_fntGridHeader, Brushes.Black, 0, yoff)
                    yoff += TextRenderer.MeasureText(m_sPgF(i), m_fntGridHeader).Height
                Next
                If m_bDebug Then MessageBox.Show("FINE STAMPO FOOTER PAGINA")
            End If
        Else
            If m_bDebug Then MessageBox.Show("STAMPO FOOTER PAGINA")
            Dim yoff As Integer
            If (m_tdbGrid.ColumnFooters) Then
                If (m_tdbGrid.p_bStampaColonnePiuRighe) Then
                    yoff = m_iHGridColHeader * m_iPageCol
                Else
                    yoff = m_iHGridColHeader
                End If

            Else
                yoff = 0
            End If
            For i As Integer = 1 To m_sPgF.Count - 1
                e.Graphics.DrawString(m_sPgF(i), m_fntGridHeader, Brushes.Black, 0, yoff)
                yoff += TextRenderer.MeasureText(m_sPgF(i), m_fntGridHeader).Height
            Next
            If m_bDebug Then MessageBox.Show("FINE STAMPO FOOTER PAGINA")
        End If
        'ME4-131

        If m_tdbGrid.p_bStampaColonnePiuRighe Then
            ' In the wrap layout m_CurrPage counts pages down the rows and is compared with
            ' m_iPageRow, since there are no column pages.
            If m_CurrPage < m_iPageRow - 1 Then
                m_CurrPage += 1S
                m_iPageIndex += 1
                m_OldRowIndex = iNextPageFirstRow


                If (PrinterSettings.PrintRange = PrintRange.SomePages) Then
                    ' If the next page is at or before m_iFromPage, it is laid out in this same
                    ' call. When it equals m_iFromPage, it is the page drawn on this sheet.
                    ' Example with range 3 to 4 and a first index of 1: pages 1 and 2 are laid out
                    ' unseen and page 3 prints in the first call.
                    If (m_iFromPage >= m_iPageIndex And m_iPageIndex <= m_iToPage) Then
                        GoTo InizioPagina
                    ElseIf m_iToPage < m_iPageIndex Then
                        ' Once past m_iToPage, the position fields are reset for a later print
                        ' run. The sub returns with HasMorePages left at False, which ends the
                        ' job.
                        m_CurrPage = 0
                        m_OldColIndex = 0
                        m_iSumColCurrSplit = 0
                        m_iCurrSplit = 0
                        m_CurrPageRow = 0
                        m_OldRowIndex = 0
                        Exit Sub
                    Else
                        e.HasMorePages = True
                    End If
                Else
                    e.HasMorePages = True
                End If
            Else
                ' Last page of the wrap layout. HasMorePages is not set here, so it keeps its
                ' False default and printing stops.
                m_OldRowIndex = 0
                m_CurrPageRow = 0
            End If
        Else
            ' In the column layout m_CurrPage counts column pages within the current row band and
            ' is compared with m_iPageCol. The next column page keeps m_OldRowIndex, so the same
            ' rows print with the columns from the m_OldColIndex set above.
            If m_CurrPage < m_iPageCol - 1 Then

                m_CurrPage += 1S
                m_iPageIndex += 1

                If (PrinterSettings.PrintRange = PrintRange.SomePages) Then
                    If (m_iFromPage >= m_iPageIndex And m_iPageIndex <= m_iToPage) Then
                        GoTo InizioPagina
                    ElseIf m_iToPage < m_iPageIndex Then
                        m_CurrPage = 0
                        m_OldColIndex = 0
                        m_iSumColCurrSplit = 0
                        m_iCurrSplit = 0
                        m_CurrPageRow = 0
                        m_OldRowIndex = 0
                        Exit Sub
                    Else
                        e.HasMorePages = True
                    End If
                Else
                    e.HasMorePages = True
                End If
            Else
                ' End of a row band: column and split state go back to the first column. Pages are
                ' numbered column first, so with m_iPageCol 2 and m_iPageRow 3 the six pages run
                ' band 0 columns 0 and 1, then band 1, then band 2.
                m_CurrPage = 0
                m_OldColIndex = 0
                m_iSumColCurrSplit = 0
                m_iCurrSplit = 0
                If m_CurrPageRow < m_iPageRow - 1 Then
                    ' iNextPageFirstRow comes from the last column page of the band. Every column page
                    ' breaks at the same row, because each column sums the same row heights
                    ' against the same limit.
                    m_OldRowIndex = iNextPageFirstRow
                    m_CurrPageRow += 1
                    m_iPageIndex += 1

                    If (PrinterSettings.PrintRange = PrintRange.SomePages) Then
                        If (m_iFromPage >= m_iPageIndex And m_iPageIndex <= m_iToPage) Then
                            GoTo InizioPagina
                        ElseIf m_iToPage < m_iPageIndex Then
                            m_CurrPage = 0
                            m_OldColIndex = 0
                            m_iSumColCurrSplit = 0
                            m_iCurrSplit = 0
                            m_CurrPageRow = 0
                            m_OldRowIndex = 0
                            Exit Sub
                        Else
                            e.HasMorePages = True
                        End If
                    Else
                        e.HasMorePages = True
                    End If

                Else
                    ' The last band is done. Row state is reset for the next print and
                    ' HasMorePages is set to False, which ends the job.
                    m_CurrPageRow = 0
                    m_OldRowIndex = 0
                    e.HasMorePages = False
                End If

            End If
        End If
    End Sub

End Class
