Imports System.Drawing.Printing
Imports System.Drawing
Imports C1.Win.C1TrueDBGrid
Imports System.Data
Imports NPOI
Imports Excel = NPOI.HSSF.UserModel.HSSFWorkbook
Imports System.Windows.Forms
Imports TdbGridNet

Partial Public Class clsPrinter

    'queste variabili mi servono pee fare in modo che se non c'è spazio per scrivere l'intera riga in orrizontale
    'venga fatto uno splint aggettivo orrizontale partendo dall'ultima colonnna scritta dall'elemtno visibile e definito dalla lunghezza
    'della pagina 

    ''' <summary>
    ''' Handles one PrintPage call, which prints one page. State carried in fields between
    ''' calls: m_iCurrGruppo is the group, m_iFirstSchedaRow the first detail row still to print,
    ''' m_OldColIndex the first column still to print, m_bPrint whether the group heading is
    ''' due.
    ''' </summary>
    Private Sub PrintPage_Gruppi(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs)
        e.Graphics.InterpolationMode = System.Drawing.Drawing2D.InterpolationMode.Low
        e.Graphics.CompositingQuality = System.Drawing.Drawing2D.CompositingQuality.HighSpeed


        'dichiarazione verrà poi fatta in tutti i comandi che devono allinearsi al centro nella pagina di stampa 
        'poi nella cella del dettaglio

        Do While (True)
            'dichiarazone di Alignment serve per allineare un comado al centro della cella 
            'dell'intestazione sotto intestazione e colonne 
            m_StrFormat.Alignment = StringAlignment.Center
            m_StrFormat.FormatFlags = StringFormatFlags.NoWrap Or StringFormatFlags.NoClip

            ImpostaMarginistampa(e)

            Dim sVal As String
            Dim cTot As Decimal
            Dim iRow As Integer
            Dim sValCella As String


            'questo primo giro viene fatto solo per intercettare quando stampare l'intestazione 
            Dim iTop As Integer = 0
            If m_bPrint = True Then
                If m_bDebug Then Windows.Forms.MessageBox.Show("STAMPO HEADER")
                Dim sIntestGruppo As String = ""
                If m_tbGruppi(m_iCurrGruppo)("TIPODA").Equals("D") Then
                    If m_dicDit.ContainsKey(m_tbGruppi(m_iCurrGruppo)("COD_DIT_AGE").ToString) Then
                        sIntestGruppo = "Ditta: " & m_dicDit(m_tbGruppi(m_iCurrGruppo)("COD_DIT_AGE").ToString)
                    End If
                ElseIf m_tbGruppi(m_iCurrGruppo)("TIPODA").Equals("A") Then
                    If m_dicAge.ContainsKey(m_tbGruppi(m_iCurrGruppo)("COD_DIT_AGE").ToString) Then
                        sIntestGruppo = "Agenzia: " & m_dicAge(m_tbGruppi(m_iCurrGruppo)("COD_DIT_AGE").ToString)
                    End If
                End If
                ' Pages outside the From..To range are still laid out, so the group, row and
                ' column positions keep advancing, but nothing is drawn. The same test guards
                ' every drawing call below.
                If (PrinterSettings.PrintRange <> PrintRange.SomePages) Or (m_iFromPage <= m_iPageIndex And m_iToPage >= m_iPageIndex) Then
                    'per ogni pagina e record ciclo e  stampo le intestaizone 
                    m_Rect = New Rectangle(0, iTop, Me.iGetPrinterWidth - 6, m_iHHeader - 10)
                    sVal = "Gruppo:" & m_tbGruppi(m_iCurrGruppo)("GRUPPO_APPART") & Environment.NewLine
                    sVal &= "Arrivo: " & m_tbGruppi(m_iCurrGruppo)("DATA_A_GEN") & " Partenza: " & m_tbGruppi(m_iCurrGruppo)("DATA_P_GEN") & Environment.NewLine
                    Dim sVoucher As String = IIf(IsDBNull(m_tbGruppi(m_iCurrGruppo)("N_VOUCHER")), "", m_tbGruppi(m_iCurrGruppo)("N_VOUCHER"))
                    If Len(sIntestGruppo) > 0 Or Len(sVoucher) > 0 Then
                        sVal &= sIntestGruppo & " N. Voucher: " & sVoucher
                    End If
                    Using fntGruppo As New Font("Arial", 12)
                        e.Graphics.DrawString(sVal, fntGruppo, Brushes.Black, m_Rect, m_StrFormat)
                    End Using
                End If
                ' Moves the origin below the heading so iTop stays 0-based for the grid. The
                ' shift applies only when a heading was handled on this page.
                e.Graphics.TranslateTransform(0, m_iHHeader - 5) 'traslo il rettangolo di stampa per evitare che ogni insieme riga stampato parta dall'inizio della pagina 
                m_bPrint = False
                If m_bDebug Then Windows.Forms.MessageBox.Show("FINE HEADER")
            End If

            m_iWSumCol = 0

            ' Keeps only the rows of the current group. They must match its group, arrival and
            ' departure, plus the company code when TIPODA is "D", otherwise the agency list
            ' code.
            Try
                'mi salvo la parte selezionata dalla tabella schede filtrndola per REFERTE da selct e denomianzione 
                m_tbTmpSchede = (From dtRow As DataRow In m_tbSchede _
                                Where dtRow("GRUPPO_APPART").Equals(m_tbGruppi.Rows(m_iCurrGruppo)("GRUPPO_APPART")) And _
                                 dtRow("DATA_A_GEN").Equals(m_tbGruppi.Rows(m_iCurrGruppo)("DATA_A_GEN")) And _
                                 dtRow("DATA_P_GEN").Equals(m_tbGruppi.Rows(m_iCurrGruppo)("DATA_P_GEN")) And _
                                 IIf(m_tbGruppi.Rows(m_iCurrGruppo)("TIPODA").Equals("D"), dtRow("CODICE_DITTA").Equals(m_tbGruppi.Rows(m_iCurrGruppo)("COD_DIT_AGE")), dtRow("COD_LIST_AGE").Equals(IIf(Not IsDBNull(m_tbGruppi.Rows(m_iCurrGruppo)("COD_DIT_AGE")), shCampo(m_tbGruppi.Rows(m_iCurrGruppo)("COD_DIT_AGE")), m_tbGruppi.Rows(m_iCurrGruppo)("COD_DIT_AGE")))) _
                                Select dtRow).CopyToDataTable
            Catch ex As Exception
                ' CopyToDataTable throws when no row matches, so an empty table stands in and
                ' the group prints no detail rows.
                m_tbTmpSchede = New DataTable
            End Try


            'faccio partire i messaggi dal primo gruppo cui riga va inserita n. 2 
            Dim iLastRowDrawn As Integer = 0
            'faccio partire il ciclio stampando i dati solo se la riga é visibile

            For Each arColumn As KeyValuePair(Of String, Integer) In m_arrColumns

                ' Columns before m_OldColIndex went out on an earlier page. They are skipped
                ' without adding to m_iWSumCol, so the next column starts at the left edge.
                If Me.m_iCurrCol < Me.m_OldColIndex Then
                    m_iCurrCol += 1
                    Continue For         'se non sono arrivato a quella devo saltare senza aggiungere l'altezza dell'intestazione nàe aumentare m_iWSumCol
                Else

                    ' A Listino/Retta column with no usable value in this group is left out
                    ' and takes no width.
                    If Not Me.bPrintListinoRetta(arColumn.Key) Then
                        m_iCurrCol += 1
                        Continue For
                    End If

                    'calcolo da stampare  max width + 1 per la colonna fissa data uscita 

                    m_iWSumCol += arColumn.Value

                    'se la larghezza dei rettangoli stampati soro minori della area disponibile per la larghezza
                    'allora continuo a stampare in orrizontale 
                    If m_iWSumCol < Me.m_iPrintAreaW Then

                        'incremento un contatore: serve per sapere la prossima colonna 
                        ' visibile da scrivere in caso di salto pagina 
                        m_iCurrCol += 1

                        'incremento prima di eseguire la parte grafica in quanto lo uso per sapre se devo uscire x verticale
                        Me.m_OldColIndex += 1
                        If (PrinterSettings.PrintRange <> PrintRange.SomePages) Or (m_iFromPage <= m_iPageIndex And m_iToPage >= m_iPageIndex) Then
                            'inizio a scrivere 
                            m_Rect = New Rectangle(m_iWSumCol - arColumn.Value, iTop, arColumn.Value, m_iHGridColHeader)

                            Using brFondo As New SolidBrush(m_tdbGrid.p_GridHeaderTextBackColor), brTesto As New SolidBrush(m_tdbGrid.p_GridHeaderTextColor)
                                'disegno riquadro intestazione
                                e.Graphics.FillRectangle(brFondo, m_Rect)
                                'stampo intestazione in grassetto con caratteri + grandi 
                                e.Graphics.DrawString(arColumn.Key, m_tdbGrid.Font, brTesto, m_Rect, m_StrFormat)
                            End Using
                            System.Windows.Forms.ControlPaint.DrawBorder(e.Graphics, m_Rect, Color.LightGray, ButtonBorderStyle.Outset)
                        End If
                        ' Rows start just under this column's header cell.
                        iTop += m_iHGridColHeader
                        ' Starts from m_iFirstSchedaRow, the row after the last one that fit on the
                        ' previous page.
                        For iRow = m_iFirstSchedaRow To m_tbTmpSchede.Rows.Count - 1

                            Select Case arColumn.Key
                                Case "N. Camera"
                                    sValCella = m_tbTmpSchede.Rows(iRow)("N_CAMERA")
                                Case "Tipologia"

                                    sValCella = IIf(IsDBNull(m_tbTmpSchede.Rows(iRow)("TIPO")), "", m_tbTmpSchede.Rows(iRow)("TIPO"))

                                Case "N. Pax"

                                    sValCella = IIf(IsDBNull(m_tbTmpSchede.Rows(iRow)("PERSONE_INT")), "", m_tbTmpSchede.Rows(iRow)("PERSONE_INT"))
                                    ' Val of "" is 0, so a missing pax count adds nothing to
                                    ' the group total.
                                    m_iPaxTot += Val(sValCella)


                                Case "Tratt."

                                    sValCella = m_tbTmpSchede.Rows(iRow)("DESCRIZIONE")


                                Case "Tot Soggiorno"

                                    cTot = cCalcolaPreventivo(m_tbTmpSchede.Rows(iRow))

                                    ' The group total is reset only once the whole group is
                                    ' printed.
                                    m_cRettaTotGruppo += cTot
                                    sValCella = Format(cTot, "C")


                                Case Else

                                    Dim sNumPeriodo As String
                                    Dim sPrefissoCampo As String
                                    ' Column key "Listino X" reads field LISTINO_X and "Retta
                                    ' X" reads RETTA_X; for example "Retta 2" reads RETTA_2.
                                    If arColumn.Key.Contains("Listino") Then
                                        sNumPeriodo = Trim(arColumn.Key.Replace("Listino", ""))
                                        sPrefissoCampo = "LISTINO_"
                                    ElseIf arColumn.Key.Contains("Retta") Then
                                        sNumPeriodo = Trim(arColumn.Key.Replace("Retta", ""))
                                        sPrefissoCampo = "RETTA_"
                                    End If

                                    sValCella = Format(IIf(IsDBNull(m_tbTmpSchede.Rows(iRow)(sPrefissoCampo & sNumPeriodo)), "", m_tbTmpSchede.Rows(iRow)(sPrefissoCampo & sNumPeriodo)), "C")

                            End Select

                            If (PrinterSettings.PrintRange <> PrintRange.SomePages) Or (m_iFromPage <= m_iPageIndex And m_iToPage >= m_iPageIndex) Then
                                m_Rect = New Rectangle(m_iWSumCol - arColumn.Value, iTop, arColumn.Value, m_iHGridColHeader)
                                ' The colours alternate on the row index within the group's
                                ' own table, not on the position on the page.
                                Using brRiga As New SolidBrush(If(iRow Mod 2 = 0, m_tdbGrid.p_EvenRowColor, m_tdbGrid.p_OddRowColor)), brTesto As New SolidBrush(m_tdbGrid.p_GridTextColor)
                                    e.Graphics.FillRectangle(brRiga, m_Rect)
                                    'disegno il cotorno intorno al label che metteremo come campo
                                    e.Graphics.DrawString(sValCella, m_tdbGrid.Font, brTesto, m_Rect, m_StrFormat)
                                End Using
                                System.Windows.Forms.ControlPaint.DrawBorder(e.Graphics, m_Rect, m_tdbGrid.p_GridDivederColor, ButtonBorderStyle.Solid)
                            End If
                            iTop += m_iSingleRowHeight
                            ' The last row of the group never forces a break. Any other row
                            ' stops the column when the next row would cross into the footer
                            ' band.
                            If iRow <> m_tbTmpSchede.Rows.Count - 1 Then
                                If iTop + m_iSingleRowHeight > m_iHPrintableArea - m_iHFooter - 5 Then
                                    ' Keeps the last row drawn, so the next page resumes at
                                    ' the row after it.
                                    iLastRowDrawn = iRow
                                    Exit For
                                End If
                            End If
                        Next
                        ' Each column is drawn top to bottom on its own, so the next column
                        ' starts again at the top.
                        iTop = 0
                        Continue For

                    Else
                        'vado a capo in quanto la lunghezza supera l'area di stampa 
                        m_iCurrCol = 0
                        GoTo SaltoPagina
                    End If
                End If

            Next
            ' Rows are left over, so the group continues on the next page from its first
            ' column.
            If iLastRowDrawn > 0 Then
                'incremento posizione verticale
                m_iFirstSchedaRow = iLastRowDrawn + 1
                Me.m_OldColIndex = 0

                If Not PrinterSettings.PrintRange = PrintRange.SomePages Then

                ElseIf Me.m_iPageIndex >= Me.m_iToPage Then
                    Exit Sub
                End If
            Else

                'Qui devo scrivere il totale parziale e il Pax
                m_iWSumCol = 0
                m_iCurrCol = 0
                Me.m_OldColIndex = 0


                'stampo riga dei totali 
                'foot parziali sono due e ognuno occupa 

                'scrivo il totale soggiorno solo alla fine della stmapa in quanto oltre cerare interferenze nel 
                'giro partziale non avrebbe molto senso 

                sVal = "Totale Soggiorno Gruppo : " & Format(m_cRettaTotGruppo, "C") & " - Pax Totali: " & m_iPaxTot


                ' The totals line goes at the same height where rows stop, so the two never
                ' overlap.
                m_Rect = New Rectangle(0, m_iHPrintableArea - m_iHFooter - 5, Me.m_iPrintAreaW, m_iHFooter)
                ' m_StrFormat is shared by every call, so the alignment is put back to Center
                ' right after this line.
                m_StrFormat.Alignment = StringAlignment.Near
                If (PrinterSettings.PrintRange <> PrintRange.SomePages) Or (m_iFromPage <= m_iPageIndex And m_iToPage >= m_iPageIndex) Then
                    Using brTesto As New SolidBrush(m_tdbGrid.p_GridTextColor)
                        e.Graphics.DrawString(sVal, m_tdbGrid.Font, brTesto, m_Rect, m_StrFormat)
                    End Using
                End If

                m_StrFormat.Alignment = StringAlignment.Center

                'chiudo il ciclo dell row 
                'chiudo la stampa 
                'faccio lo spint verticale 

                m_iFirstSchedaRow = 0
                ' Pax and stay totals are per group and must be cleared before the next group
                ' adds to them.
                m_cRettaTotGruppo = 0
                m_iPaxTot = 0
                m_bPrint = True


                Me.m_iCurrGruppo += 1
                ' More groups remain, so the next page starts with a heading.
                If Me.m_iCurrGruppo < m_tbGruppi.Rows.Count Then
                    If Not PrinterSettings.PrintRange = PrintRange.SomePages Then

                    ElseIf Me.m_iPageIndex >= Me.m_iToPage Then
                        Exit Sub
                    End If
                    m_bPrint = True

                Else
                    'reinizializzo l'indice dei gruppi 
                    Me.m_iCurrGruppo = 0
                    Exit Sub
                End If
            End If

SaltoPagina:
            ' A page ends only when it is in the range. Otherwise the page is counted and the loop
            ' lays out the next page on the same Graphics.
            If (PrinterSettings.PrintRange <> PrintRange.SomePages) Or (m_iFromPage <= m_iPageIndex And m_iToPage >= m_iPageIndex) Then
                e.HasMorePages = True

                Exit Do
            End If
            m_iPageIndex += 1


        Loop

        ' m_iPageIndex counts pages and is the value the range checks compare with From and
        ' To.
        m_iPageIndex += 1

        'fine ciclo del gruppo

    End Sub

    ''' <summary>
    ''' Returns True for any column that is not Listino/Retta. For those, it returns True only
    ''' when some row of the current group holds a value other than 0 and -2000000000.
    ''' </summary>
    Private Function bPrintListinoRetta(ByVal sColumn As String) As Boolean

        Dim sNumPeriodo As String = ""
        Dim sPrefissoCampo As String = ""
        If sColumn.Contains("Listino") Then
            sNumPeriodo = sColumn.Replace("Listino", "")
            sPrefissoCampo = "LISTINO_"
        ElseIf sColumn.Contains("Retta") Then
            sNumPeriodo = sColumn.Replace("Retta", "")
            sPrefissoCampo = "RETTA_"
        Else
            Return True
        End If

        sNumPeriodo = Trim(sNumPeriodo)


        Dim iTrovati As Integer

        Try

            iTrovati = (From dtRow As DataRow In m_tbTmpSchede
                        Where Not IsDBNull(dtRow(sPrefissoCampo & sNumPeriodo)) AndAlso dtRow(sPrefissoCampo & sNumPeriodo) <> 0 AndAlso dtRow(sPrefissoCampo & sNumPeriodo) <> -2000000000
                        Select dtRow).ToList.Count()

        Catch ex As Exception
            ' Any exception, such as a column with no matching field, counts as no values, so
            ' the column is left out.
            iTrovati = 0
        End Try

        Return iTrovati > 0

    End Function

    ''' <summary>
    ''' Builds a group key from its five parts joined by "|_|_|_|_|", with the dates as
    ''' dd/MM/yyyy. It follows the same layout as AddGroupsToPrint, so keys match only if
    ''' callers pass the dates in that format.
    ''' </summary>
    Private Function sFormatoGruppo(ByVal dtRow As DataRow) As String
        Return IIf(IsDBNull(dtRow("GRUPPO_APPART")), "", dtRow("GRUPPO_APPART")) & "|_|_|_|_|" & _
                Format(dtRow("DATA_A_GEN"), "dd/MM/yyyy") & "|_|_|_|_|" & _
                 Format(dtRow("DATA_P_GEN"), "dd/MM/yyyy") & "|_|_|_|_|" & dtRow("TIPODA") & "|_|_|_|_|" & IIf(IsDBNull(dtRow("COD_DIT_AGE")), "", dtRow("COD_DIT_AGE"))
    End Function

    Public Sub ClearGroupsToPrint()
        m_lstGroupsToPrint.Clear()
    End Sub

    Public Sub AddGroupsToPrint(ByVal sGruppo As String, ByVal sArr As String, ByVal sPar As String, ByVal sDitAGe As String, ByVal sCodDitAge As String)
        m_lstGroupsToPrint.Add(sGruppo & "|_|_|_|_|" & sArr & "|_|_|_|_|" & sPar & "|_|_|_|_|" & sDitAGe & "|_|_|_|_|" & sCodDitAge)
    End Sub

    Public Sub ClearGrid()
        ' A new grid starts with one split, which the next SplitAdd reuses.
        m_tdbGrid = New clsTdbGridNet
        m_tdbGrid.Columns.Clear()
        m_bFirstSplitAdd = True
        m_sPgH.Clear()
        m_sPgF.Clear()
    End Sub

    Public Sub bDebug()
        ' Each call flips the flag, so two calls turn debug messages off again.
        m_bDebug = Not m_bDebug
    End Sub

    Public Sub PrintGridHeaderRowTextAdd(ByVal sHeaderRow As String)
        m_sPgH.Add(sHeaderRow)
    End Sub

    Public Sub PrintGridFooterRowTextAdd(ByVal sFooterText As String)
        m_sPgF.Add(sFooterText)
    End Sub

    Public Sub SplitsClear()
        m_tdbGrid.Splits.Clear()
    End Sub

    Public Sub SplitAdd(ByVal sCaption As String)
        ' The first call names the split the grid already has. Later calls append a new split
        ' at the end.
        If Not m_bFirstSplitAdd Then
            m_tdbGrid.InsertHorizontalSplit(m_tdbGrid.Splits.ColCount)
            m_tdbGrid.Splits(m_tdbGrid.Splits.ColCount - 1).Caption = sCaption
            ' Starts at 0 columns; GridColAdd adds 1 per column to the last split, so columns
            ' land in the most recently added split.
            m_tdbGrid.Splits(m_tdbGrid.Splits.ColCount - 1).SplitSize = 0
        Else
            m_tdbGrid.Splits(0).Caption = sCaption
            m_tdbGrid.Splits(0).SplitSize = 0
            m_bFirstSplitAdd = False
        End If
    End Sub

    Public Function SplitsCount() As Integer

        Return m_tdbGrid.Splits.ColCount

    End Function

    Public Sub GridColAdd(ByVal sColumn As String, _
                        Optional ByVal iWidth As Integer = 0, _
                        Optional ByVal iSize As Integer = 0, _
                        Optional ByVal Alignment As AlignHorzEnum = AlignHorzEnum.Near, _
                        Optional ByVal bVisible As Boolean = True, _
                        Optional ByVal bLocked As Boolean = False, _
                        Optional ByVal lPresentation As PresentationEnum = PresentationEnum.Normal, _
                        Optional ByVal bButton As Boolean = False, _
                        Optional ByVal bButtonText As Boolean = False, _
                        Optional ByVal sNumberFormat As String = "", _
                        Optional ByVal iFooterBackColor As Integer = &H80000005, _
                        Optional ByVal iColDividerStyle As Integer = -1, _
                        Optional ByVal iDividerColor As Integer = &H80000005, _
                        Optional ByVal iBackColor As Integer = &H80000005, _
                        Optional ByVal bBold As Boolean = False, _
                        Optional ByVal sFontFamily As String = "", _
                        Optional ByVal siFontSize As Single = -1, _
                        Optional ByVal iForeColor As Integer = &H80000005, _
                        Optional ByVal iFooterForeColor As Integer = &H80000005)

        ' Maps the wrapper's enums to the C1 ones. A value not listed leaves the variable at
        ' its default.
        Dim iAlign As C1.Win.C1TrueDBGrid.AlignHorzEnum
        Select Case Alignment
            Case AlignHorzEnum.Near
                iAlign = C1.Win.C1TrueDBGrid.AlignHorzEnum.Near
            Case AlignHorzEnum.Center
                iAlign = C1.Win.C1TrueDBGrid.AlignHorzEnum.Center
            Case AlignHorzEnum.Far
                iAlign = C1.Win.C1TrueDBGrid.AlignHorzEnum.Far
        End Select

        Dim iPresentation As C1.Win.C1TrueDBGrid.PresentationEnum
        Select Case lPresentation
            Case PresentationEnum.Normal
                iPresentation = C1.Win.C1TrueDBGrid.PresentationEnum.Normal
            Case PresentationEnum.CheckBox
                iPresentation = C1.Win.C1TrueDBGrid.PresentationEnum.CheckBox
            Case PresentationEnum.ComboBox
                iPresentation = C1.Win.C1TrueDBGrid.PresentationEnum.ComboBox
            Case PresentationEnum.RadioButton
                iPresentation = C1.Win.C1TrueDBGrid.PresentationEnum.RadioButton
            Case PresentationEnum.SortedComboBox
                iPresentation = C1.Win.C1TrueDBGrid.PresentationEnum.SortedComboBox
        End Select
        m_tdbGrid.GrdColAddCOM(sColumn, iWidth, iSize, iAlign, bVisible, bLocked, _
                        iPresentation, bButton, bButtonText, sNumberFormat, iFooterBackColor, _
                        iColDividerStyle, iDividerColor, iBackColor, bBold, sFontFamily, _
                        siFontSize, iForeColor, iFooterForeColor)
        m_tdbGrid.Splits(m_tdbGrid.Splits.ColCount - 1).SplitSize += 1
    End Sub

    Public Sub GridRowsAdd(ByVal iRowNum As Integer)
        ' Detaches and rebinds the grid so the rows are added to an unbound grid.
        m_tdbGrid.DataSource = Nothing
        m_tdbGrid.SetDataBinding()
        m_tdbGrid.Rebind(True)

        m_tdbGrid.AddRows(iRowNum)
        If m_bDebug Then Windows.Forms.MessageBox.Show("LE RIGHE INSERITE SONO " & iRowNum)
    End Sub

    Public ReadOnly Property GridRowCount() As Integer

        Get

            Return m_tdbGrid.Rows.Count

        End Get

    End Property

    Public ReadOnly Property GridColCount() As Integer

        Get

            Return m_tdbGrid.Columns.Count

        End Get

    End Property

    Public Property GridCellValue(ByVal iRow As Integer, ByVal iCol As Integer) As String

        Get
            Return m_tdbGrid.Rows(iRow)(iCol)
        End Get

        Set(ByVal sStr As String)
            m_tdbGrid.Rows(iRow)(iCol) = sStr
        End Set

    End Property

End Class
