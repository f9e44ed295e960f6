' Draws table cells and sets up paginated printing of a grid, both through System.Drawing printing
' and through PdfSharp. PrintGrid attaches BeginPrint_Grid and PrintPage_Grid to the current print
' document. BeginPrint_Grid resets the page counters and measures the header, footer, column
' header and every row. From those it counts the pages needed across columns (m_iPageCol) and down
' rows (m_iPageRow). The two DisegnaCella overloads draw one cell at the shared position
' m_iCurrX/m_iCurrY, using shared rectangle and format fields. Each returns False without drawing
' the cell when it would cross the page bottom.
Imports System.Drawing
Imports System.Drawing.Printing
Imports System.Linq
Imports System.Windows.Forms


Partial Public Class clsPrinter

    'Lista per contenere le altezze delle righe


#Region "FUNZIONI GRAFICA"

    ''' <summary>
    ''' The rectangle's width is never set here, so the caller must set m_Rect.Width before the
    ''' call. When m_bPrint is False nothing is drawn, but the fit check still runs and True is
    ''' still returned for a cell that fits.
    ''' </summary>
    Private Function DisegnaCella(ByRef e As PrintPageEventArgs, ByVal sTesto As String, ByVal eCellType As CELLTYPE) As Boolean

        ' These flags keep the text on a single line inside the fixed cell height instead of
        ' wrapping it into extra lines.
        m_sFormat.FormatFlags = StringFormatFlags.NoWrap Or StringFormatFlags.NoClip
        m_sFormat.Trimming = StringTrimming.Character

        m_sFormat.Alignment = StringAlignment.Center
        m_sFormat.LineAlignment = StringAlignment.Center

        m_Rect.Y = m_iCurrY
        m_Rect.X = m_iCurrX
        m_Rect.Height = m_TableCellHeight

        ' N.B. Non so se c'è modo di ricavare l'altezza dinamicamente
        ' prima di disegnare il testo (per fare un check immagino) nel caso si 
        ' controlla solo | y | + altezza rettangolo(prima riga) e non il resto in colonna, 
        ' se questo supera il testo, non viene impaginato:
        '   ------- y, Rect.Height
        '   | ------- y + Rect.Height(Prima riga)
        '   |
        '   |	Larghezza Intera
        '   |
        '   -------y + Altezza intera

        If m_iCurrY + m_Rect.Height > iGetPrinterHeight Then
            If m_bPrint Then
                ' m_iFromPage and m_iToPage are zero-based. Pages 2 to 3 give 1 and 2: at
                ' m_CurrPage 1 the next page 2 is within range, so another page is requested; at
                ' m_CurrPage 2, page 3 is past the range and printing stops.
                If PrinterSettings.PrintRange = PrintRange.SomePages Then
                    If m_iFromPage <= m_CurrPage And m_iToPage >= m_CurrPage Then
                        If (m_CurrPage + 1) <= m_iToPage Then e.HasMorePages = True
                    End If
                Else
                    e.HasMorePages = True
                End If
                ' A horizontal line at the top of the cell that did not fit closes the table at
                ' the bottom of this page.
                e.Graphics.DrawLine(Pens.Black, m_Rect.X, m_Rect.Y, iGetPrinterWidth, m_Rect.Y)
            End If
            Return False
        End If
        ' ************** SELEZIONE STILE  ****************
        If m_bPrint Then
            ' Titles and both total types use bold 10; every other type uses regular 10, always in
            ' the current font's family.
            Select Case eCellType
                Case CELLTYPE.Title
                    Me.ImpostaFont(Me.Font.FontFamily.ToString, 10, True, False, False)
                Case CELLTYPE.Totali
                    Me.ImpostaFont(Me.Font.FontFamily.ToString, 10, True, False, False)
                Case CELLTYPE.TataleSpese
                    Me.ImpostaFont(Me.Font.FontFamily.ToString, 10, True, False, False)
                    ' Only TataleSpese cells are right-aligned; all other types stay centred.
                    m_sFormat.Alignment = StringAlignment.Far
                Case Else
                    Me.ImpostaFont(Me.Font.FontFamily.ToString, 10, False, False, False)
            End Select


            ' ************** DISEGNA CELLA ****************** 
            Select Case eCellType
                Case CELLTYPE.Title
                    e.Graphics.FillRectangle(Brushes.LightGray, m_Rect)
                    e.Graphics.DrawRectangle(Pens.Black, m_Rect)
                Case CELLTYPE.AllBorder
                    e.Graphics.DrawRectangle(Pens.Black, m_Rect)
                Case CELLTYPE.LRBorder
                    ' Stampo Barra verticale 
                    e.Graphics.DrawLine(Pens.Black, m_Rect.X, m_Rect.Y, m_Rect.X, m_Rect.Y + m_Rect.Height)
                    ' Stampa barra verticale Destra
                    e.Graphics.DrawLine(Pens.Black, m_Rect.X + m_Rect.Width, m_Rect.Y, m_Rect.X + m_Rect.Width, m_Rect.Y + m_Rect.Height)

                ' Four separate lines give a full border around the totals and bottom cells.
                Case CELLTYPE.TataleSpese, CELLTYPE.Totali, CELLTYPE.BottomCell
                    ' Stampo Barra verticale 
                    e.Graphics.DrawLine(Pens.Black, m_Rect.X, m_Rect.Y, m_Rect.X, m_Rect.Y + m_Rect.Height)
                    ' Stampa barra verticale Destra
                    e.Graphics.DrawLine(Pens.Black, m_Rect.X + m_Rect.Width, m_Rect.Y, m_Rect.X + m_Rect.Width, m_Rect.Y + m_Rect.Height)
                    ' Bordo superiore
                    e.Graphics.DrawLine(Pens.Black, m_Rect.X, m_Rect.Y, m_Rect.X + m_Rect.Width, m_Rect.Y)
                    ' Bordo finale
                    e.Graphics.DrawLine(Pens.Black, m_Rect.X, m_Rect.Y + m_Rect.Height, m_Rect.X + m_Rect.Width, m_Rect.Y + m_Rect.Height)

            End Select
            ' The text uses Me.Font, which ImpostaFont has just set for this cell type.
            e.Graphics.DrawString(sTesto, Me.Font, Brushes.Black, m_Rect, m_sFormat)
        End If

        Return True
    End Function

    ''' <summary>
    ''' PDF version of the cell drawing. It draws regardless of m_bPrint and tests against the full
    ''' page height in points. It fills title cells SlateGray instead of LightGray.
    ''' </summary>
    Private Function DisegnaCella(ByRef gfx As PdfSharp.Drawing.XGraphics, ByVal sTesto As String, ByVal eCellType As CELLTYPE) As Boolean

        m_sXFormat.Alignment = PdfSharp.Drawing.XStringAlignment.Center
        m_sXFormat.LineAlignment = PdfSharp.Drawing.XLineAlignment.Center

        m_XRect.Y = m_iCurrY
        m_XRect.X = m_iCurrX
        m_XRect.Height = m_TableCellHeight

        Dim myFont As PdfSharp.Drawing.XFont
        ' The closing line's end is the page width minus the printer's hard margin on both sides.
        ' For example, width 600 and HardMarginX 25 give 550.
        Dim iWidth As Integer = m_CurrentPage.Width.Point - (m_NetPrinter.DefaultPageSettings.HardMarginX * 2)

        ' NB: Nel caso Y dell'elemento supera la giacenza:
        If m_iCurrY + m_XRect.Height > m_CurrentPage.Height.Point Then
            ' CInt rounds the rectangle coordinates to whole points for the line.
            gfx.DrawLine(PdfSharp.Drawing.XPens.Black, CInt(m_XRect.X), CInt(m_XRect.Y), iWidth, CInt(m_XRect.Y))
            Return False
        End If

        ' ************** SELEZIONE STILE  ****************
        Select Case eCellType
            Case CELLTYPE.Title
                ' A new XFont is built on each call, in Arial whatever the GDI font is.
                myFont = New PdfSharp.Drawing.XFont("Arial", 10, PdfSharp.Drawing.XFontStyleEx.Bold)
            Case CELLTYPE.Totali
                myFont = New PdfSharp.Drawing.XFont("Arial", 10, PdfSharp.Drawing.XFontStyleEx.Bold)
            Case CELLTYPE.TataleSpese
                myFont = New PdfSharp.Drawing.XFont("Arial", 10, PdfSharp.Drawing.XFontStyleEx.Bold)
                m_sXFormat.Alignment = PdfSharp.Drawing.XStringAlignment.Far
            Case Else
                myFont = New PdfSharp.Drawing.XFont("Arial", 10, PdfSharp.Drawing.XFontStyleEx.Regular)
        End Select

        ' ************** DISEGNA CELLA ****************** 
        Select Case eCellType
            Case CELLTYPE.Title
                gfx.DrawRectangle(PdfSharp.Drawing.XBrushes.SlateGray, m_XRect)
                gfx.DrawRectangle(PdfSharp.Drawing.XPens.Black, m_XRect)
            Case CELLTYPE.AllBorder
                gfx.DrawRectangle(PdfSharp.Drawing.XPens.Black, m_XRect)
            Case CELLTYPE.LRBorder
                ' Stampo Barra verticale 
                gfx.DrawLine(PdfSharp.Drawing.XPens.Black, CInt(m_XRect.X), CInt(m_XRect.Y), CInt(m_XRect.X), CInt(m_XRect.Y + m_XRect.Height))
                ' Stampa barra verticale Destra
                gfx.DrawLine(PdfSharp.Drawing.XPens.Black, CInt(m_XRect.X + m_XRect.Width), CInt(m_XRect.Y), CInt(m_XRect.X + m_XRect.Width), CInt(m_XRect.Y + m_XRect.Height))

            Case CELLTYPE.TataleSpese, CELLTYPE.Totali, CELLTYPE.BottomCell
                ' Stampo Barra verticale 
                gfx.DrawLine(PdfSharp.Drawing.XPens.Black, CInt(m_XRect.X), CInt(m_XRect.Y), CInt(m_XRect.X), CInt(m_XRect.Y + m_XRect.Height))
                ' Stampa barra verticale Destra
                gfx.DrawLine(PdfSharp.Drawing.XPens.Black, CInt(m_XRect.X + m_XRect.Width), CInt(m_XRect.Y), CInt(m_XRect.X + m_XRect.Width), CInt(m_XRect.Y + m_XRect.Height))
                ' Bordo superiore
                gfx.DrawLine(PdfSharp.Drawing.XPens.Black, CInt(m_XRect.X), CInt(m_XRect.Y), CInt(m_XRect.X + m_XRect.Width), CInt(m_XRect.Y))
                ' Bordo finale
                gfx.DrawLine(PdfSharp.Drawing.XPens.Black, CInt(m_XRect.X), CInt(m_XRect.Y + m_XRect.Height), CInt(m_XRect.X + m_XRect.Width), CInt(m_XRect.Y + m_XRect.Height))

        End Select
        gfx.DrawString(sTesto, myFont, PdfSharp.Drawing.XBrushes.Black, m_XRect, m_sXFormat)
        Return True
    End Function

#End Region


#Region "STAMPA GRID"

#Region "FUNZIONI"

    ''' <summary>
    ''' Parses a currency-formatted string as a number, returning 0 when it cannot be read.
    ''' </summary>
    Private Function GetDoubleValue(ByVal sStr As String) As Double
        Dim dValReturn As Double
        Try
            ' Every minus sign is stripped before parsing and the result is negated, so a trailing
            ' sign such as "12.50-" also becomes -12.5.
            If sStr.Contains("-") Then
                Return -Double.Parse(sStr.Replace("-", ""), Globalization.NumberStyles.Currency)
            End If
            Return Double.Parse(sStr, Globalization.NumberStyles.Currency)
        Catch ex As Exception
            ' Fallback with default number styles; if that fails too, or if sStr is Nothing
            ' (Contains throws), dValReturn stays 0.
            Double.TryParse(sStr, dValReturn)
        End Try
        Return dValReturn
    End Function

#End Region

    ''' <summary>
    ''' Starts printing or preview of the grid held in m_tdbGrid, with orientation taken from its
    ''' p_bLandscape flag.
    ''' </summary>
    Public Sub PrintGrid(Optional ByVal bShowPreview As Boolean = False)
        ' Release.2.4.0.0
        ImpostaMarginiDefault()

        ' IMPOSTA ORIENTAMENTO - Release 2.4.0.0 (Orizz/Vert)
        If m_tdbGrid.p_bLandscape Then
            m_NetPrinter.DefaultPageSettings.Landscape = True
        Else
            m_NetPrinter.DefaultPageSettings.Landscape = False
        End If

        ' Removing before adding keeps exactly one subscription of each handler when PrintGrid is
        ' called more than once.
        RemoveHandler GetCurrentPrinter.BeginPrint, AddressOf BeginPrint_Grid
        RemoveHandler GetCurrentPrinter.PrintPage, AddressOf PrintPage_Grid
        AddHandler GetCurrentPrinter.BeginPrint, AddressOf BeginPrint_Grid
        AddHandler GetCurrentPrinter.PrintPage, AddressOf PrintPage_Grid

        If bShowPreview Then
            PreviewDialog()
        Else
            GetCurrentPrinter.Print()
        End If
    End Sub

    ''' <summary>
    ''' Runs once per print job, before the first page, and fills all the measurements the page
    ''' handler relies on.
    ''' </summary>
    Private Sub BeginPrint_Grid(ByVal sender As Object, ByVal e As PrintEventArgs)

        If m_bDebug Then MessageBox.Show("BEGIN PRINT")
        Action = e.PrintAction
        ' The page counters are reset here, so a preview followed by a print starts both at the
        ' first page.
        ImpostaLandScape(False)
        m_fntGridHeader = New Font("Courier New", 8)


        m_StrFormat = New StringFormat
        m_StrFormat.LineAlignment = StringAlignment.Center
        m_CurrPage = 0
        m_iPageIndex = 0
        m_iPageCol = 1
        m_iPageRow = 1

        ' Converting to zero-based indexes matches m_CurrPage, which starts at 0.
        If PrinterSettings.PrintRange = PrintRange.SomePages Then
            m_iFromPage = PrinterSettings.FromPage - 1
            m_iToPage = PrinterSettings.ToPage - 1
        Else
            m_iFromPage = -1
            m_iToPage = -1
        End If

        ' ALTEZZA HEADER 
        If m_bDebug Then MessageBox.Show("ALTEZZA HEADER")
        ' The header starts at 10 pixels of padding plus the measured height of each header line.
        ' Index 0 of m_sPgH is skipped, and the footer below works the same way.
        m_iHHeader = 10
        For iIdx As Integer = 1 To m_sPgH.Count - 1

            m_iHHeader += TextRenderer.MeasureText(m_sPgH(iIdx), m_fntGridHeader).Height
        Next
        If m_bDebug Then MessageBox.Show("FINE ALTEZZA HEADER")

        ' ALTEZZA FOOTER 
        If m_bDebug Then MessageBox.Show("ALTEZZA FOOTER")
        m_iHFooter = 10
        For iIdx As Integer = 1 To m_sPgF.Count - 1
            m_iHFooter += TextRenderer.MeasureText(m_sPgF(iIdx), m_fntGridHeader).Height
        Next
        If m_bDebug Then MessageBox.Show("FINE ALTEZZA FOOTER")


        ' HEADER COLONNE 
        If m_bDebug Then MessageBox.Show("HEADER COLONNE")
        ' The Using block disposes of the copied font as soon as the header height is measured.
        Using fntHeader As New Font(m_tdbGrid.Font.Name, m_tdbGrid.Font.Size, m_tdbGrid.Font.Style)
            m_iHGridColHeader = TextRenderer.MeasureText("3", fntHeader).Height + 5
        End Using

        ' NUMERO COLONNE PER PAGINA
        If m_bDebug Then MessageBox.Show("NUMERO PAGINE PER COLONNE")
        If m_bDebug Then MessageBox.Show("NUMERO COLONNE" & m_tdbGrid.Columns.Count)
        ' Counts how many pages the columns spread across. Each column adds its width plus 5 of
        ' spacing.
        m_iWSumCol = 0
        For idx As Integer = 0 To m_tdbGrid.Columns.Count - 1
            ' Clamping writes the new width back into the grid, so an over-wide column stays
            ' narrower after printing.
            If m_tdbGrid.ColWidth(idx) + 5 > iGetPrinterWidth Then
                m_tdbGrid.ColWidth(idx) = iGetPrinterWidth - 6
            End If
            m_iWSumCol += m_tdbGrid.ColWidth(idx) + 5
            ' Crossing into the next split adds an 8-pixel gap and advances the split counters.
            If idx >= m_iSumColCurrSplit + m_tdbGrid.Splits(m_iCurrSplit).SplitSize Then
                m_iSumColCurrSplit += m_tdbGrid.Splits(m_iCurrSplit).SplitSize
                m_iCurrSplit += 1
                m_iWSumCol += 8
            End If
            ' Stepping idx back makes the column that overflowed start the next page. Example,
            ' page width 800 with three 300 columns: sums 305, 610, then 915. Column 2 is redone
            ' from 0, giving 305, and m_iPageCol becomes 2.
            If m_iWSumCol >= iGetPrinterWidth Then
                idx -= 1
                m_iWSumCol = 0
                m_iPageCol += 1
            End If
        Next
        ' The split counters are shared fields and are reset so later drawing starts from the
        ' first split.
        m_iSumColCurrSplit = 0
        m_iCurrSplit = 0

        If m_bDebug Then MessageBox.Show("FINE NUMERO PAGINE PER COLONNE" & " - Pagine: " & m_iPageCol)


        Dim iHGridCol As Integer
        ' When p_bStampaColonnePiuRighe is set, every column page is stacked on the same sheet, so
        ' the column header height is repeated m_iPageCol times.
        If m_tdbGrid.p_bStampaColonnePiuRighe Then
            iHGridCol = m_iHGridColHeader * m_iPageCol
        Else
            iHGridCol = m_iHGridColHeader
        End If

        ' The printable height is the printer height minus header and footer. With more than one
        ' split, the header height is subtracted a second time.
        If m_tdbGrid.ColumnFooters Then
            m_iHPrintableArea = iGetPrinterHeight - m_iHFooter - m_iHHeader
        Else
            m_iHPrintableArea = iGetPrinterHeight - m_iHFooter - m_iHHeader
        End If
        If m_tdbGrid.Splits.Count > 1 Then m_iHPrintableArea -= m_iHHeader


        ' NUMERO RIGHE PER PAGINA
        ' Controlla se la tabella puo' contenere l'elemento corrente
        ' Memorizza per ogni riga l'altezza.
        If m_bDebug Then MessageBox.Show("NUMERO PAGINE PER RIGHE")
        If m_bDebug Then MessageBox.Show("NUMERO RIGHE - " & m_tdbGrid.Rows.Count)

        ' One height per grid row, in row order, so the index matches the row index.
        m_lstRowHeight = New List(Of Integer)
        Dim iHRow As Integer = 0

        For idx As Integer = 0 To m_tdbGrid.Rows.Count - 1
            ' Moving the grid's current row here leaves it on the last row when measuring ends.
            m_tdbGrid.Row = idx
            iHRow = 0
            ' check altezza in base agli elementi con font settati dinamicamente
            If m_tdbGrid.p_bAltezzaRigheAuto Then
                For iCol As Integer = 0 To m_tdbGrid.Columns.Count - 1
                    '' RELEASE 2.4.0.0: 
                    '' Elimina questo controllo dalla funzione GridCellStyle
                    '' large formato cella non deve disegnare nessuna cella 'NULL'.
                    With Me
                        ' Picks the custom styles for this exact cell; only the first match's font
                        ' is used.
                        .m_cellStyle = (From cell As TdbGridNet.clsGridCellStyle In m_tdbGrid.p_lstCellStyle
                                 Where cell.iRowIndex = idx And cell.iColIndex = iCol Select cell).ToList()

                        Dim sCellText As String = .GridCellValue(idx, iCol).ToString
                        If m_cellStyle.Count > 0 AndAlso m_cellStyle(0).Font IsNot Nothing Then
                            ' The row keeps the tallest text height plus 4. With text heights 15
                            ' then 17, the first gives 19 and 17 does not exceed 19, so the row
                            ' stays 19; a text of 20 would raise it to 24.
                            If iHRow < (TextRenderer.MeasureText(sCellText, m_cellStyle(0).Font).Height) Then
                                iHRow = (TextRenderer.MeasureText(sCellText, m_cellStyle(0).Font).Height) + 4
                            End If
                        Else
                            If iHRow < (TextRenderer.MeasureText(sCellText, m_tdbGrid.Font).Height) Then
                                iHRow = (TextRenderer.MeasureText(sCellText, m_tdbGrid.Font).Height) + 4
                            End If
                        End If
                    End With
                Next
            Else
                ' Without automatic heights every row has the same height, measured on a single
                ' character in the grid font.
                iHRow = TextRenderer.MeasureText("3", m_tdbGrid.Font).Height + 4
            End If
            m_lstRowHeight.Add(iHRow)
        Next


        iHRow = 0

        ' Accumulates row heights, repeated m_iPageCol times when columns are stacked, and starts
        ' a new row page when the limit is reached.
        For idx As Integer = 0 To m_lstRowHeight.Count - 1
            If m_tdbGrid.p_bStampaColonnePiuRighe Then
                iHRow += m_lstRowHeight(idx) * m_iPageCol
            Else
                iHRow += m_lstRowHeight(idx)
            End If
            If iHRow >= (m_iHPrintableArea - IIf(m_tdbGrid.ColumnFooters = True, iHGridCol * 2, iHGridCol)) Then
                ' Stepping idx back makes the row that overflowed count again on the next page.
                ' Example: area 1000 and header 20 give a limit of 980, or 960 when column footers
                ' are shown. A row taller than the limit by itself is not stepped back: it has
                ' the page to itself, as PrintPage draws it.
                If iHRow > m_lstRowHeight(idx) * IIf(m_tdbGrid.p_bStampaColonnePiuRighe, m_iPageCol, 1) Then idx -= 1
                m_iPageRow += 1
                iHRow = 0
            End If
        Next


        If m_bDebug Then MessageBox.Show("FINE NUMERO PAGINE PER RIGHE" & " - Pagine: " & m_iPageRow)

        ' The colours are read from the first split's first display column, so the grid needs at
        ' least one split and one column at this point.
        m_iSumColCurrSplit = 0
        m_iCurrSplit = 0
        ' IMPOSTAZIONE COLORE LINEA COLONNE
        m_clrColLIne = m_tdbGrid.Splits(0).DisplayColumns(0).ColumnDivider.Color

        ' IMPOSTAZIONE COLORE TESTO COLONNE
        m_clrColText = m_tdbGrid.Splits(0).DisplayColumns(0).Style.ForeColor
        ' IMPOSTAZIONE COLORE LINEA ROWS
        m_clrRowLine = m_tdbGrid.RowDivider.Color

    End Sub


#End Region


End Class
