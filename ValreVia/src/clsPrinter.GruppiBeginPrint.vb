' Prints a report of groups, each followed by the records from m_tbSchede whose GRU_RIF matches
' it, through the document returned by GetCurrentPrinter. PrintGruppi loads both tables, keeps
' only the groups listed in m_lstGroupsToPrint, attaches BeginPrint_Gruppi and PrintPage_Gruppi,
' then starts a preview or a print. BeginPrint_Gruppi resets the class-wide counters, measures
' header and row heights and column widths, and counts the pages needed across and down before any
' page is drawn, so the tables must be loaded first. DrawBorder and FormattedText are cell helpers
' that draw partial cell outlines and turn raw values into display text.
Imports System.Drawing
Imports System.Drawing.Printing
Imports System.Windows.Forms
Imports System.Math
Imports System.Text

Partial Public Class clsPrinter

    'VARIABILI GLOBLAI DI SUPPORTO PER LE FUNZIONI DI STAMPA

    '*********************
    'STAMPA GRUPPI
    '***************

    Private Sub DrawBorder(ByVal graph As Graphics, ByVal Rect As Rectangle, ByVal eBorderStyle As BORDERSTYLE)
        ' Corner order is top-left, top-right, bottom-left, bottom-right, so index 0/2 is the left
        ' side and 1/3 the right.
        Dim Points(3) As Point
        Points(0).X = Rect.X
        Points(0).Y = Rect.Y
        Points(1).X = Rect.X + Rect.Width
        Points(1).Y = Rect.Y
        Points(2).X = Rect.X
        Points(2).Y = Rect.Y + Rect.Height
        Points(3).X = Rect.X + Rect.Width
        Points(3).Y = Rect.Y + Rect.Height
        ' One pen serves every line of the cell and is released at the end.
        Dim penLine As New Pen(m_clrColLIne)
        ' Each style draws both sides; STYLETOP leaves the bottom open and STYLEBOT the top, while
        ' STYLEONLYMID leaves both open. Any other value draws nothing.
        Select Case eBorderStyle
            Case BORDERSTYLE.STYLETOP
                graph.DrawLine(penLine, Points(0), Points(2)) 'sx
                graph.DrawLine(penLine, Points(0), Points(1)) 'up
                graph.DrawLine(penLine, Points(1), Points(3)) 'dx
            Case BORDERSTYLE.STYLEONLYMID
                graph.DrawLine(penLine, Points(0), Points(2)) 'sx
                graph.DrawLine(penLine, Points(1), Points(3)) 'dx
            Case BORDERSTYLE.STYLEBOT
                graph.DrawLine(penLine, Points(2), Points(0))
                graph.DrawLine(penLine, Points(2), Points(3))
                graph.DrawLine(penLine, Points(3), Points(1))
        End Select
        penLine.Dispose()
    End Sub

    ''' <summary>
    ''' Matches sFormatLOWER against lowercase names. Empty input returns an empty string. Any
    ''' exception also returns an empty string, for example a value CStr cannot convert, such as
    ''' DBNull.
    ''' </summary>
    Private Function FormattedText(obValue As Object, sFormatLOWER As String) As String
        Dim sReturn As String = ""
        Try
            If CStr(obValue).Length > 0 Then
                Select Case sFormatLOWER
                    'c	Currency
                    'd	Decimal
                    'e	Scientific
                    'f	Fixed point
                    'g	General
                    'n	Number (uses commas to increment by thousands)
                    'p	Percentage
                    'x	Hexadecimal
                    'dd/mm/yyyy	date
                    Case "currency"
                        Dim cValore As Decimal
                        ' The value is parsed with the current culture. It is cleaned only when
                        ' this first parse fails.
                        If Not Decimal.TryParse(CStr(obValue), cValore) Then
                            ' Removes runs of any character other than letters, digits, dots and
                            ' commas, such as currency symbols and spaces.
                            Dim rgxGetNumbReg As New System.Text.RegularExpressions.Regex("[^0-9a-zA-Z\.,]+")
                            obValue = rgxGetNumbReg.Replace(CStr(obValue), "")
                            If Not Decimal.TryParse(CStr(obValue), cValore) Then
                                ' As a last try, strips the character that is not the culture's
                                ' decimal separator and treats it as a thousands mark.
                                If Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator.Equals(",") Then
                                    obValue = CStr(obValue).Replace(".", "")
                                Else
                                    obValue = CStr(obValue).Replace(",", "")
                                End If
                            End If
                        End If
                        ' If every parse fails, sReturn stays empty and the function returns an
                        ' empty string.
                        If Decimal.TryParse(CStr(obValue), cValore) Then sReturn = Format(cValore, "c")
                    Case "percent"
                        Dim cValore As Decimal
                        If Not Decimal.TryParse(CStr(obValue), cValore) Then
                            Dim rgxGetNumbReg As New System.Text.RegularExpressions.Regex("[^0-9a-zA-Z\.,]+")
                            obValue = rgxGetNumbReg.Replace(CStr(obValue), "")
                            If Not Decimal.TryParse(CStr(obValue), cValore) Then
                                If Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator.Equals(",") Then
                                    obValue = CStr(obValue).Replace(".", "")
                                Else
                                    obValue = CStr(obValue).Replace(",", "")
                                End If
                            End If
                        End If
                        ' The input is a whole percentage, so it is divided by 100 first. For
                        ' example, 25 becomes 0.25, and the "p" format shows that as 25 percent.
                        If Decimal.TryParse(CStr(obValue), cValore) Then sReturn = Format(cValore / 100, "p")
                    Case "dd/mm/yyyy"
                        Dim dtApp As Date
                        ' A failed parse leaves dtApp at its minimum value. The check below uses
                        ' that value to return the original text unchanged.
                        Date.TryParse(CStr(obValue), dtApp)
                        If dtApp.ToString("dd/MM/yyyy").Equals("01/01/0001") Then
                            Return CStr(obValue)
                        Else
                            sReturn = Format(CDate(obValue), "dd/MM/yyyy")
                        End If
                    Case Else
                        ' Numeric text goes through Double, which drops leading zeros and
                        ' grouping. For example, "007" becomes "7".
                        If IsNumeric(obValue) Then
                            Return CStr(CDbl(obValue))
                        Else
                            Return CStr(obValue)
                        End If
                End Select
            Else
                Return sReturn
            End If
        Catch ex As Exception
            Return sReturn
        End Try
        Return sReturn
    End Function

    ''' <summary>
    ''' Fills m_tbSchede and m_tbGruppi before printing starts, because BeginPrint_Gruppi counts
    ''' pages from them.
    ''' </summary>
    Public Sub PrintGruppi(ByVal sDbPath As String, Optional bShowPreview As Boolean = False)
        Call ImpostaMarginiDefault()

        If m_bDebug Then MessageBox.Show("CARICADATI GRUPPI")
        AddDbConn(DBH2000, sDbPath)
        m_tbSchede = New DataTable : m_tbGruppi = New DataTable
        ' Empty filter arguments load the data unfiltered. Group selection happens afterwards
        ' through m_lstGroupsToPrint.
        CaricaDatiStampaGruppi("", "", "", m_tbSchede, m_tbGruppi, m_dicDit, m_dicAge)
        If Me.m_lstGroupsToPrint.Count > 0 Then
            Try
                ' CopyToDataTable throws when no row matches. The Catch treats that as "nothing to
                ' print" and leaves.
                Me.m_tbGruppi = (From dtRow In Me.m_tbGruppi Where Me.m_lstGroupsToPrint.Contains(sFormatoGruppo(dtRow)) Select dtRow).CopyToDataTable()
            Catch ex As Exception
                MessageBox.Show("Non ci sono gruppi da stampare!", "Attenzione!", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End Try
        End If
        If m_bDebug Then MessageBox.Show("FINECARICA GRUPPI")

        ' Removing the handlers before adding them keeps repeated calls from attaching each one
        ' twice, which would run every event once per call.
        RemoveHandler GetCurrentPrinter.BeginPrint, AddressOf BeginPrint_Gruppi
        RemoveHandler GetCurrentPrinter.PrintPage, AddressOf PrintPage_Gruppi
        AddHandler GetCurrentPrinter.BeginPrint, AddressOf BeginPrint_Gruppi
        AddHandler GetCurrentPrinter.PrintPage, AddressOf PrintPage_Gruppi

        If Me.m_tbGruppi.Rows.Count > 0 Then
            If bShowPreview Then
                PreviewDialog()
            Else
                GetCurrentPrinter.Print()
            End If
        Else
            MessageBox.Show("Non ci sono gruppi da stampare!", "Attenzione!", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End If

    End Sub

    Private Sub BeginPrint_Gruppi(ByVal sender As Object, ByVal e As Printing.PrintEventArgs)
        If m_bDebug Then MessageBox.Show("BEGIN PRINT GRUPPI")
        Me.Action = e.PrintAction

        'imposto orientamento e margini di default
        Call ImpostaLandScape(False)

        'setto il font di stampa di default come di default dell'oggetto
        m_fntGridHeader = New Font("Courier New", 8)

        'alloca lo string format object
        m_StrFormat = New StringFormat

        'allinea le stringhe al centro della cella
        m_StrFormat.LineAlignment = StringAlignment.Center

        'imposto il contatore delle pagine corrente e della pagina totale
        m_CurrPage = 0
        m_iPageIndex = 0
        m_iPageCol = 1
        m_iPageRow = 0

        ' The dialog gives page numbers starting at 1; they are stored starting at 0. A value of
        ' -1 means the whole range is printed.
        If PrinterSettings.PrintRange = Printing.PrintRange.SomePages Then
            m_iFromPage = PrinterSettings.FromPage - 1
            m_iToPage = PrinterSettings.ToPage - 1
        Else
            m_iFromPage = -1
            m_iToPage = -1
        End If

        'setto l'altezza dell'Header e del Footer
        If m_bDebug Then MessageBox.Show("ALTEZZA HEADER GRUPPI")
        ' The page header is three lines of 12-point Arial plus 10 units of padding.
        m_iHHeader = TextRenderer.MeasureText("3", New Font("Arial", 12)).Height * 3 + 10
        If m_bDebug Then MessageBox.Show("FINE ALTEZZA HEADER GRUPPI")
        If m_bDebug Then MessageBox.Show("ALTEZZA FOOTER GRUPPI")
        m_iHFooter = 15
        If m_bDebug Then MessageBox.Show("FINE ALTEZZA FOOTER GRUPPI")

        'setto macchinosamente le larghezze
        If m_bDebug Then MessageBox.Show("HEADER COLONNE GRUPPI")
        m_iHGridColHeader = TextRenderer.MeasureText("3", New Font("Arial", 12)).Height
        m_arrColumns.Clear()
        ' Each column width is a multiple of the width of one digit in 8-point Arial. This scales
        ' the whole layout with the font.
        m_arrColumns.Add("N. Camera", TextRenderer.MeasureText("3", New Font("Arial", 8)).Width * 10)
        m_arrColumns.Add("Tipologia", TextRenderer.MeasureText("3", New Font("Arial", 8)).Width * 10)
        m_arrColumns.Add("N. Pax", TextRenderer.MeasureText("3", New Font("Arial", 8)).Width * 5)
        m_arrColumns.Add("Tratt.", TextRenderer.MeasureText("3", New Font("Arial", 8)).Width * 10)
        ' Each period adds a Listino column and a Retta column, so there are 4 fixed columns,
        ' 2*MAXNUMPERIODI period columns and a final total column.
        For i As Integer = 1 To MAXNUMPERIODI
            m_arrColumns.Add("Listino " & CStr(i), TextRenderer.MeasureText("3", New Font("Arial", 8)).Width * 11)
            m_arrColumns.Add("Retta " & CStr(i), TextRenderer.MeasureText("3", New Font("Arial", 8)).Width * 11)
        Next
        m_arrColumns.Add("Tot Soggiorno", TextRenderer.MeasureText("3", New Font("Arial", 8)).Width * 8)


        'Calcolo del numero di pagine necessarie - VERTICALI
        If Me.m_bDebug Then System.Windows.Forms.MessageBox.Show("NUMERO PAGINE PER COLONNE GRUPPI")
        m_iWSumCol = 0
        For Each col As KeyValuePair(Of String, Integer) In m_arrColumns
            Dim iColWidth As Integer = col.Value
            m_iWSumCol += iColWidth
            ' Once the running width reaches the printable width, that column starts a new
            ' horizontal page. For example, with an area of 1000 and three 400-wide columns, the
            ' sums are 400, 800 and 1200, so the count goes from 1 to 2 and the running sum
            ' restarts at 400.
            If m_iWSumCol >= m_iPrintAreaW Then
                m_iWSumCol = iColWidth
                m_iPageCol += 1
            End If
        Next
        m_iSumColCurrSplit = 0
        m_iCurrSplit = 0

        If Me.m_bDebug Then MessageBox.Show("FINE NUMERO PAGINE PER COLONNE GRUPPI")
        'devo togliere l'altezza dell'intestazione della tabella-vedi stampa intestazione colonne
        m_iHPrintableArea = Me.iGetPrinterHeight - m_iHFooter - m_iHHeader
        ' m_iHHeader is subtracted a second time to reserve room for the column-header row printed
        ' on each page.
        m_iHPrintableArea -= m_iHHeader

        'Calcolo del numero di pagine necessarie - ORRIZZONTALI
        If Me.m_bDebug Then MessageBox.Show("NUMERO PAGINE PER RIGHE")
        m_iSingleRowHeight = TextRenderer.MeasureText("3", New Font("Arial", 8)).Height + 2
        Dim sumRowHeight As Int32 = 0
        For riga As Integer = 0 To m_tbGruppi.Rows.Count - 1
            ' Every group costs one header height, so a group with no records still takes space
            ' and is counted as a page below.
            sumRowHeight += m_iHHeader
            Try
                ' When no record matches, CopyToDataTable throws, and the group is counted with an
                ' empty record table.
                Me.m_tbTmpSchede = (From dtRow In m_tbSchede Where dtRow("GRU_RIF").ToString().Equals(Me.sFormatoGruppo(Me.m_tbGruppi.Rows(riga))) Select dtRow).CopyToDataTable()
            Catch ex As Exception
                Me.m_tbTmpSchede = New DataTable
            End Try
            For riga2 As Integer = 0 To m_tbTmpSchede.Rows.Count - 1
                sumRowHeight += m_iSingleRowHeight ' calcolo quale dovrebbe essere l'altezza totale
                If sumRowHeight >= m_iHPrintableArea Then
                    ' Lowering the loop counter makes the loop revisit this record, so it is
                    ' counted again at the top of the new page. For example, with an area of 100,
                    ' a header of 30 and rows of 20, four records give 50, 70, 90 and 110. The
                    ' fourth record breaks the page and is counted again as 20.
                    riga2 -= 1
                    m_iPageRow += 1
                    sumRowHeight = 0
                End If
            Next
            ' A part-filled page at the end of a group is counted and the sum is reset, so each
            ' group starts on a fresh page. In the example above, the leftover 20 makes the second
            ' page.
            If sumRowHeight > 0 Then
                m_iPageRow += 1
                sumRowHeight = 0
            End If
        Next
        If Me.m_bDebug Then MessageBox.Show("FINE NUMERO PAGINE PER RIGHE")

        'Set print flag al false
        m_iCurrGruppo = 0
        m_iFirstSchedaRow = 0
        m_OldColIndex = 0
        m_cRettaTotGruppo = 0
        m_iCurrCol = 0
        m_bPrint = True
    End Sub

End Class
