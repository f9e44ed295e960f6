Imports System.Drawing
Imports System.Drawing.Text
Imports System.Drawing.Printing
Imports System.Drawing.Drawing2D
Imports System.Windows.Forms

Partial Public Class clsPrinter

#Region "Methodi per la stampa degli Eorotel"
    ''' <summary>
    ''' Handles one PrintPage event. Each pass of the While loop lays out one page. Pages outside a
    ''' SomePages range are laid out inside the same event without output. The event ends only when
    ''' a page has to go to the printer or the job is done. Progress is kept in fields between
    ''' events: the section flags, the two queues, the running totals, the statement index and both
    ''' page counters.
    ''' </summary>
    Private Sub PrintPage_PrintValrolix(ByVal sender As System.Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs)
        ' Low interpolation and high-speed compositing favour speed over smoothness when the logo
        ' is scaled.
        e.Graphics.InterpolationMode = System.Drawing.Drawing2D.InterpolationMode.Low
        e.Graphics.CompositingQuality = System.Drawing.Drawing2D.CompositingQuality.HighSpeed

        ImpostaMarginistampa(e)
        While True
            ' Each page pass starts at the top left of the printable area, and m_bPrint is worked
            ' out again for this page.
            m_iCurrX = 0
            m_iCurrY = 0
            m_bPrint = False
            m_iPageCount += 1
            ' m_iPageCount restarts for each statement and only decides whether the header is
            ' drawn. m_CurrPage runs across the whole job and is the number compared with the From
            ' and To range. Both go up at the start of each pass, so the first page of a statement
            ' sees m_iPageCount = 1.
            m_CurrPage += 1
            'stampo solo le pagine richieste
            If (PrinterSettings.PrintRange = Printing.PrintRange.SomePages) = False Or (m_iFromPage <= m_CurrPage And m_iToPage >= m_CurrPage) Then m_bPrint = True

            'disegno l'intestazione
            If m_iPageCount <= 1 Or m_bPrintEvry Then
                'stampo l'immagine
                m_Rect = New Rectangle(iGetPrinterWidth / 2 - 64 / 2, 0, 72, 72)
                Try
                    ' Image.FromFile runs for every header drawn. A missing or unreadable file is
                    ' caught and the statement prints without the logo. The height zeroed in the
                    ' catch is replaced by the text measurement below.
                    Using imgLogo As Image = Image.FromFile(m_ImagePath)
                        e.Graphics.DrawImage(imgLogo, m_Rect)
                    End Using
                Catch ex As Exception
                    m_Rect.Height = 0
                End Try

                'stampo le scritte sotto l'immagine
                ImpostaFont("Arial", 10, True)
                m_Rect.Width = e.Graphics.MeasureString(m_objToPrint.p_sUnderImage, Font).Width + 5
                m_sFormat.FormatFlags = StringFormatFlags.NoWrap Or StringFormatFlags.NoClip
                m_sFormat.Alignment = StringAlignment.Center
                m_Rect.Height = e.Graphics.MeasureString(m_objToPrint.p_sUnderImage, Font, m_Rect.Width, m_sFormat).Height
                m_iCurrY += m_Rect.Height
                ' Centres the text on the page width.
                m_Rect.X = iGetPrinterWidth / 2 - m_Rect.Width / 2
                m_Rect.Y = m_iCurrY

                ImpostaFont("Arial", 10)
                If m_bPrint Then e.Graphics.DrawString(m_objToPrint.p_sUnderImage, Font, Brushes.Black, m_Rect, m_sFormat)

                'mando a capo anche l'altezza dell'immagine che è uguale all'altezza della stringa perchè di solito le scritte sotto l'immagine sotto poche e corte
                m_iCurrY = m_Rect.Height
                m_iCurrY += m_Rect.Height + VERTSPACE

                ImpostaFont("Arial", 10, True)
                m_Rect.Width = e.Graphics.MeasureString(m_objToPrint.p_sIntestazioneRight, Font).Width + 5 'aggiungo 5 per fare in modo che non considerare il bordo che causava l'andata a capo
                m_sFormat.FormatFlags = StringFormatFlags.NoWrap Or StringFormatFlags.NoClip
                m_sFormat.Alignment = StringAlignment.Near
                m_Rect.Height = e.Graphics.MeasureString(m_objToPrint.p_sIntestazioneRight, Font, m_Rect.Width, m_sFormat).Height
                'faccio in modo di allineare il testo con i bordi destri della pagina
                m_Rect.X = Me.iGetPrinterWidth - m_Rect.Width
                m_Rect.Y = m_iCurrY
                'metto i dati in stampa
                ImpostaFont("Arial", 10)
                If m_bPrint Then e.Graphics.DrawString(m_objToPrint.p_sIntestazioneRight, Font, Brushes.Black, m_Rect, m_sFormat)
                'ATTENZIONE - Per semplificare la posizione delle scritte lato sx è necessario disegnare per ultimi quelli lato dx
                'faccio in modo di prendere in considerazione il valore maggiore in altezza tra la parta dx e sx
                m_RightHeight = m_Rect.Height

                ImpostaFont("Arial", 10, True)
                m_Rect.Width = e.Graphics.MeasureString(m_objToPrint.p_sIntestazioneLeft, Font).Width + 5 'aggiungo 5 per fare in modo che non considerare il bordo che causava l'andata a capo
                m_sFormat.FormatFlags = StringFormatFlags.NoWrap Or StringFormatFlags.NoClip
                m_sFormat.Alignment = StringAlignment.Near
                m_Rect.Height = e.Graphics.MeasureString(m_objToPrint.p_sIntestazioneLeft, Font, m_Rect.Width, m_sFormat).Height
                'allineo il testo con il bordo sinistro della pagina
                m_Rect.X = 0
                m_Rect.Y = m_iCurrY
                'metto i dati in stampa
                If m_bPrint Then e.Graphics.DrawString(m_objToPrint.p_sIntestazioneLeft, Font, Brushes.Black, m_Rect, m_sFormat)
                'faccio in modo di prendere in considerazione il valore maggiore in altezza tra la parta dx e sx
                If m_Rect.Height > m_RightHeight Then m_iCurrY += m_Rect.Height + VERTSPACE Else m_iCurrY += m_RightHeight + VERTSPACE

                ImpostaFont("Arial", 10, True, , True)
                m_Rect.Width = e.Graphics.MeasureString(m_objToPrint.p_sAppartamento, Font).Width + 5 'aggiungo 5 per fare in modo che non considerare il bordo che causava l'andata a capo
                m_sFormat.FormatFlags = StringFormatFlags.NoWrap Or StringFormatFlags.NoClip
                m_sFormat.Alignment = StringAlignment.Near
                m_Rect.Height = e.Graphics.MeasureString(m_objToPrint.p_sAppartamento, Font, m_Rect.Width, m_sFormat).Height
                'allineo il testo con il bordo sinistro della pagina
                m_Rect.X = 0
                m_Rect.Y = m_iCurrY
                'metto i dati in stampa
                If m_bPrint Then
                    e.Graphics.DrawString(m_objToPrint.p_sAppartamento, Font, Brushes.Black, m_Rect, m_sFormat)
                End If
                m_iCurrY += m_Rect.Height + VERTSPACE
            End If

            'disegno la prima tableLayoutPanel(3 colonne)
            If m_FirstRowDrawn = False Then
                m_iCurrX = 0

                'stabilisco lara delle 3 celle (nella prima tablelayoutPanel)
                Dim iCellWidth As Integer = Me.iGetPrinterWidth / 4
                'tengo memoria della Y iniziale della tabella
                Dim iStartY As Integer = m_iCurrY

                For i As Integer = 0 To 2
                    'riporto a capo le coordinate X e Y, perchè nel ciclo precedente è stata modificata
                    m_iCurrY = iStartY
                    'aumento le coordinate X del lavoro di 1 per fare in modo che non mi somma l'utilmo bordo della cella sx con il primo bordo a sx della cella successiva(l'eliminazione di 1 pixel non cambia assolutamente le dimensioni della cella)
                    m_iCurrX = (iCellWidth * i) - 1
                    If i < 2 Then
                        m_Rect.Width = iCellWidth
                    Else
                        ' Cells 0 and 1 each take a quarter of the page and cell 2 takes the rest,
                        ' about half. Width 801 gives 200, 200 and 401.
                        m_Rect.Width = Me.iGetPrinterWidth - (iCellWidth * 2)
                    End If
                    Select Case i
                        Case 0
                            'Disegno la cella che contiene la parte "Liquidazione N°"
                            'SCRIVO LA STRINGA "Liquidazione N°"
                            m_sToPrint = "Liquidazione N°"
                            'FACCIO LA STAMPA VERA E PROPRIA DELLA CELLA CONTENENTE LA STRINGA SUCCITATA
                            If DisegnaCella(e, m_sToPrint, CELLTYPE.Title) = False Then
                                ' When DisegnaCella returns False on a printed page, the event
                                ' ends here. On a page outside the range, the loop starts the next
                                ' page at once, so skipped pages move the layout on without
                                ' producing paper. The same pattern follows every DisegnaCella
                                ' call below.
                                If m_bPrint Then Exit Sub Else Continue While
                            End If
                            m_iCurrY += m_Rect.Height
                            'ATTENZIONE - SAREBBE PIU ELEGANTE FARE UNA FUNZIONE UNICA PER STAMPARE LE CELLE CHE AL SUO INTERNO PERMETTE DI CICLARE LE VARIABILI DA STAMPARE PER EVITARE DI DOVERE CHIAMARE NELL'ORDINE CHE SI STAMPINO

                            'disegno la cella che contiene il numero della liquidazione
                            If DisegnaCella(e, m_objToPrint.p_EuroTableFirstRow.p_sLiqNum, CELLTYPE.AllBorder) = False Then
                                If m_bPrint Then Exit Sub Else Continue While
                            End If
                        Case 1
                            m_sToPrint = "Data"
                            If DisegnaCella(e, m_sToPrint, CELLTYPE.Title) = False Then
                                If m_bPrint Then Exit Sub Else Continue While
                            End If
                            m_iCurrY += m_Rect.Height
                            If DisegnaCella(e, m_objToPrint.p_EuroTableFirstRow.p_sData, CELLTYPE.AllBorder) = False Then
                                If m_bPrint Then Exit Sub Else Continue While
                            End If
                        Case 2
                            m_sToPrint = "Stagione"
                            If DisegnaCella(e, m_sToPrint, CELLTYPE.Title) = False Then
                                If m_bPrint Then Exit Sub Else Continue While
                            End If
                            m_iCurrY += m_Rect.Height
                            If DisegnaCella(e, m_objToPrint.p_EuroTableFirstRow.p_sStagione, CELLTYPE.AllBorder) = False Then
                                If m_bPrint Then Exit Sub Else Continue While
                            End If
                    End Select
                Next

                'mando a capo sotto la prima tabella
                m_iCurrY += m_Rect.Height
                'definisco il comportamento
                m_FirstRowDrawn = True
            End If

            'disegno la riga "Prenotazioni"
            If m_ReservationDrawn = False Then
                ' X starts at -1, like the first table's cells, so the left borders of the tables
                ' line up.
                m_iCurrX = -1

                'attivo i bordi superiori/inferiori(di questa linea non la considero un il bordo è sx/dx perchè alla fine della tabella va attaccata con la tabella a sinistra
                m_Rect.Width = Me.iGetPrinterWidth
                'chiamo la funzione di creazione della linea
                If DisegnaCella(e, "Prenotazioni", CELLTYPE.Title) = False Then
                    If m_bPrint Then Exit Sub Else Continue While
                End If
                m_iCurrY += m_Rect.Height

                'disegno la cella "Prenotazione"
                m_Rect.Width = iGetPrinterWidth / 100 * 26
                If DisegnaCella(e, "Prenotazione", CELLTYPE.AllBorder) = False Then
                    If m_bPrint Then Exit Sub Else Continue While
                End If
                ' Cells go left to right: set the width, draw, then move X by that width, so the
                ' next cell starts where this one ends.
                m_iCurrX += m_Rect.Width

                'disegno la cella "Check-In-Date"
                m_Rect.Width = iGetPrinterWidth / 100 * 26
                If DisegnaCella(e, "Check-In Date", CELLTYPE.AllBorder) = False Then
                    If m_bPrint Then Exit Sub Else Continue While
                End If
                m_iCurrX += m_Rect.Width

                'disegno la cella "Affitto"
                m_Rect.Width = iGetPrinterWidth / 100 * 14
                If DisegnaCella(e, "Affitto", CELLTYPE.AllBorder) = False Then
                    If m_bPrint Then Exit Sub Else Continue While
                End If
                m_iCurrX += m_Rect.Width

                'disegno la cella " Commissione % + Iva"
                m_Rect.Width = iGetPrinterWidth / 100 * 20
                If DisegnaCella(e, "Commissione % + Iva", CELLTYPE.AllBorder) = False Then
                    If m_bPrint Then Exit Sub Else Continue While
                End If
                m_iCurrX += m_Rect.Width

                'disegno la cella "Affitto netto"
                m_Rect.Width = iGetPrinterWidth - CInt(iGetPrinterWidth / 100 * 26) - CInt(iGetPrinterWidth / 100 * 26) - CInt(iGetPrinterWidth / 100 * 14) - CInt(iGetPrinterWidth / 100 * 20)
                If DisegnaCella(e, "Affitto Netto", CELLTYPE.AllBorder) = False Then
                    If m_bPrint Then Exit Sub Else Continue While
                End If
                m_iCurrX += m_Rect.Width
                'faccio in modo di chiudere la cella
                m_iCurrY += m_Rect.Height

                'Disegno l'oggetto:m_objToPrint.p_EuroPren
                Do While m_PrenQueue.Count > 0
                    m_iCurrX = -1
                    m_objEuroPren = m_PrenQueue.Peek

                    'disegno la cella "Prenotazione"
                    m_Rect.Width = iGetPrinterWidth / 100 * 26
                    If DisegnaCella(e, m_objEuroPren.p_sPren, CELLTYPE.LRBorder) = False Then
                        If m_bPrint Then Exit Sub Else Continue While
                    End If
                    m_iCurrX += m_Rect.Width

                    'disegno la cella "Check-In Date"
                    m_Rect.Width = iGetPrinterWidth / 100 * 26
                    If DisegnaCella(e, m_objEuroPren.p_sCheckInDate, CELLTYPE.LRBorder) = False Then
                        If m_bPrint Then Exit Sub Else Continue While
                    End If
                    m_iCurrX += m_Rect.Width

                    'disegno la cella "Affitto"
                    m_Rect.Width = iGetPrinterWidth / 100 * 14
                    If DisegnaCella(e, m_objEuroPren.p_sAffitto, CELLTYPE.LRBorder) = False Then
                        If m_bPrint Then Exit Sub Else Continue While
                    End If
                    'aggiungo il valore della cella Affitto ai tot
                    m_dAffitto += GetDoubleValue(m_objEuroPren.p_sAffitto)
                    m_iCurrX += m_Rect.Width

                    'disegno la cella " Commissione % + Iva"
                    m_Rect.Width = iGetPrinterWidth / 100 * 20
                    If DisegnaCella(e, m_objEuroPren.p_sCommissione, CELLTYPE.LRBorder) = False Then
                        If m_bPrint Then Exit Sub Else Continue While
                    End If
                    'aggiungo il valore della cella Commissione ai tot
                    m_dCommissione += GetDoubleValue(m_objEuroPren.p_sCommissione)
                    m_iCurrX += m_Rect.Width

                    'disegno la cella "Affitto netto"
                    m_Rect.Width = iGetPrinterWidth - CInt(iGetPrinterWidth / 100 * 26) - CInt(iGetPrinterWidth / 100 * 26) - CInt(iGetPrinterWidth / 100 * 14) - CInt(iGetPrinterWidth / 100 * 20)
                    If DisegnaCella(e, m_objEuroPren.p_sAffittoNetto, CELLTYPE.LRBorder) = False Then
                        If m_bPrint Then Exit Sub Else Continue While
                    End If
                    'aggiungo il valore della cella Affitto netto ai tot
                    m_dAffitto_Netto += GetDoubleValue(m_objEuroPren.p_sAffittoNetto)
                    m_iCurrX += m_Rect.Width
                    'faccio in modo di chiudere la cella
                    m_iCurrY += m_Rect.Height
                    m_PrenQueue.Dequeue()
                Loop

                'disegno la riga vuota
                m_iCurrX = -1
                m_Rect.Width = iGetPrinterWidth / 100 * 26
                ' Two empty cells fill the Prenotazione and Check-In columns so the three totals
                ' sit under their own columns.
                If DisegnaCella(e, "", CELLTYPE.LRBorder) = False Then
                    If m_bPrint Then Exit Sub Else Continue While
                End If
                m_iCurrX += m_Rect.Width

                m_Rect.Width = iGetPrinterWidth / 100 * 26
                If DisegnaCella(e, "", CELLTYPE.LRBorder) = False Then
                    If m_bPrint Then Exit Sub Else Continue While
                End If
                m_iCurrX += m_Rect.Width

                'disegno la cella "Totale Affitto"
                m_Rect.Width = iGetPrinterWidth / 100 * 14
                ' The currency format follows the current culture, so the symbol, separators and
                ' decimals come from the machine's regional settings.
                If DisegnaCella(e, String.Format(System.Globalization.CultureInfo.CurrentCulture, "{0:C}", m_dAffitto), CELLTYPE.Totali) = False Then
                    If m_bPrint Then Exit Sub Else Continue While
                End If
                m_iCurrX += m_Rect.Width

                'disegno la cella "Totale Commissione"
                m_Rect.Width = iGetPrinterWidth / 100 * 20
                If DisegnaCella(e, String.Format(System.Globalization.CultureInfo.CurrentCulture, "{0:C}", m_dCommissione), CELLTYPE.Totali) = False Then
                    If m_bPrint Then Exit Sub Else Continue While
                End If
                m_iCurrX += m_Rect.Width

                'disegno la cella "Totale Affitto Netto"
                m_Rect.Width = iGetPrinterWidth - CInt(iGetPrinterWidth / 100 * 26) - CInt(iGetPrinterWidth / 100 * 26) - CInt(iGetPrinterWidth / 100 * 14) - CInt(iGetPrinterWidth / 100 * 20)
                If DisegnaCella(e, String.Format(System.Globalization.CultureInfo.CurrentCulture, "{0:C}", m_dAffitto_Netto), CELLTYPE.Totali) = False Then
                    If m_bPrint Then Exit Sub Else Continue While
                End If
                'faccio in modo di chiudere la cella 
                m_iCurrX += m_Rect.Width
                m_iCurrY += m_Rect.Height
                m_ReservationDrawn = True
            End If

            'disegno la riga "Spese / Trattenute"
            If m_SpeseDrawn = False Then
                m_iCurrX = -1

                'definisco se disegnare il bordo inferiore/superiore (non creo il bordo dx/sx perchè è disegnata sul bordo "Totale da liquidare)
                m_Rect.Width = iGetPrinterWidth
                If DisegnaCella(e, "Spese / Trattenute", CELLTYPE.Title) = False Then
                    If m_bPrint Then Exit Sub Else Continue While
                End If
                m_iCurrY += m_Rect.Height

                'disegno la cella "Data"
                m_Rect.Width = iGetPrinterWidth / 100 * 24
                If DisegnaCella(e, "Data", CELLTYPE.AllBorder) = False Then
                    If m_bPrint Then Exit Sub Else Continue While
                End If
                m_iCurrX += m_Rect.Width

                'disegno la cella "Tipo / Descrizione"
                m_Rect.Width = iGetPrinterWidth / 100 * 52
                If DisegnaCella(e, "Tipo / Descrizione", CELLTYPE.AllBorder) = False Then
                    If m_bPrint Then Exit Sub Else Continue While
                End If
                m_iCurrX += m_Rect.Width


                'disegno la cella "Ammontare"
                m_Rect.Width = iGetPrinterWidth - CInt(iGetPrinterWidth / 100 * 24) - CInt(iGetPrinterWidth / 100 * 52)
                If DisegnaCella(e, "Ammontare", CELLTYPE.AllBorder) = False Then
                    If m_bPrint Then Exit Sub Else Continue While
                End If
                'faccio in modo di chiudere la cella
                m_iCurrY += m_Rect.Height

                'Disegno l'oggetto:m_objToPrint.p_SpeseTrattenute
                Do While m_SpeseQueue.Count > 0
                    m_iCurrX = -1
                    m_objEuroSpese = m_SpeseQueue.Peek

                    'disegno la cella "Data"
                    m_Rect.Width = iGetPrinterWidth / 100 * 24
                    If DisegnaCella(e, m_objEuroSpese.p_sData, CELLTYPE.LRBorder) = False Then
                        If m_bPrint Then Exit Sub Else Continue While
                    End If
                    m_iCurrX += m_Rect.Width

                    'disegno la cella "Tipo / Descrizione"
                    m_Rect.Width = iGetPrinterWidth / 100 * 52
                    If DisegnaCella(e, m_objEuroSpese.p_sTipoDes, CELLTYPE.LRBorder) = False Then
                        If m_bPrint Then Exit Sub Else Continue While
                    End If
                    m_iCurrX += m_Rect.Width


                    'disegno la cella "Ammontare"
                    m_Rect.Width = iGetPrinterWidth - CInt(iGetPrinterWidth / 100 * 24) - CInt(iGetPrinterWidth / 100 * 52)
                    If DisegnaCella(e, m_objEuroSpese.p_sAmmontare, CELLTYPE.LRBorder) = False Then
                        If m_bPrint Then Exit Sub Else Continue While
                    End If
                    'aggiungo il valore delle spese ai tot
                    m_dSpese += GetDoubleValue(m_objEuroSpese.p_sAmmontare)
                    'faccio in modo di chiudere la cella
                    m_iCurrY += m_Rect.Height
                    m_SpeseQueue.Dequeue()
                Loop

                'disegno la linea della cella vuota inferiore
                m_iCurrX = -1
                m_Rect.Width = iGetPrinterWidth / 100 * 24
                If DisegnaCella(e, "", CELLTYPE.BottomCell) = False Then
                    If m_bPrint Then Exit Sub Else Continue While
                End If
                m_iCurrX += m_Rect.Width

                'disegno la cella "Totale Spese:"
                m_Rect.Width = iGetPrinterWidth / 100 * 52
                If DisegnaCella(e, "Totale Spese:", CELLTYPE.TataleSpese) = False Then
                    If m_bPrint Then Exit Sub Else Continue While
                End If
                m_iCurrX += m_Rect.Width


                'disegno la cella "dTotaleSpese"
                m_Rect.Width = iGetPrinterWidth - CInt(iGetPrinterWidth / 100 * 24) - CInt(iGetPrinterWidth / 100 * 52)
                If DisegnaCella(e, String.Format(System.Globalization.CultureInfo.CurrentCulture, "{0:C}", m_dSpese), CELLTYPE.Totali) = False Then
                    If m_bPrint Then Exit Sub Else Continue While
                End If
                'faccio in modo di chiudere la cella
                m_iCurrY += m_Rect.Height
                ' Leaves 30 units of space before the totals block.
                m_iCurrY += VERTSPACE
                m_SpeseDrawn = True
            End If

            'diegno la seconda tableLayoutPanel(3 colonne/3 righe) contenuta nella prima(1riga/3colonne)
            If m_SecondTableDrawn = False Then
                ' The totals block sits on the right half of the page, starting at its centre.
                m_iCurrX = iGetPrinterWidth / 2
                'applico la larghezza calcolata di 1/2 della pagina
                Dim iSecondPanelWidth As Integer = iGetPrinterWidth / 2
                'verifico se la Y corrente unita allatezza della tabella dovesse uscire dal foglio la incremento sulla pagina successiva
                'ATTENZIONE - Un'altro modi di procedere sarebbe quello di NO Fare uscire l'altezzada margine inferiore e prendere il valore della pagina successiva "considerandolo" top margin
                If (m_iCurrY + (m_TableCellHeight * 3)) >= Me.iGetPrinterHeight Then
                    ' On a page outside the range, the loop goes round again to the next page.
                    If Not m_bPrint Then Continue While
                    e.HasMorePages = True
                    Exit While
                End If

                'disegno la prima riga
                m_Rect.Width = iSecondPanelWidth
                If DisegnaCella(e, "Totale", CELLTYPE.Title) = False Then
                    If m_bPrint Then Exit Sub Else Continue While
                End If
                m_iCurrY += m_Rect.Height

                'disegno la cella "Affitto Netto"
                m_Rect.Width = iSecondPanelWidth / 100 * 20
                If DisegnaCella(e, "Affitto Netto", CELLTYPE.AllBorder) = False Then
                    If m_bPrint Then Exit Sub Else Continue While
                End If
                m_iCurrX += m_Rect.Width

                'disegno la cella "Totale Spese"
                m_Rect.Width = iSecondPanelWidth / 100 * 20
                If DisegnaCella(e, "Totale Spese", CELLTYPE.AllBorder) = False Then
                    If m_bPrint Then Exit Sub Else Continue While
                End If
                m_iCurrX += m_Rect.Width

                'disegno la cella "Totale da liquidare"
                m_Rect.Width = iSecondPanelWidth - CInt(iSecondPanelWidth / 100 * 20) * 2
                If DisegnaCella(e, "Totale Da Liquidare", CELLTYPE.Totali) = False Then
                    If m_bPrint Then Exit Sub Else Continue While
                End If
                m_iCurrY += m_Rect.Height

                'disegno le ultime 2 locazione con gli ammontari
                m_iCurrX = iGetPrinterWidth / 2
                'disegno la cella "Affitto Netto"
                m_Rect.Width = iSecondPanelWidth / 100 * 20
                If DisegnaCella(e, String.Format(System.Globalization.CultureInfo.CurrentCulture, "{0:C}", m_dAffitto_Netto), CELLTYPE.AllBorder) = False Then
                    If m_bPrint Then Exit Sub Else Continue While
                End If
                m_iCurrX += m_Rect.Width

                'disegno la cella "Totale Spese"
                m_Rect.Width = iSecondPanelWidth / 100 * 20
                If DisegnaCella(e, String.Format(System.Globalization.CultureInfo.CurrentCulture, "{0:C}", m_dSpese), CELLTYPE.AllBorder) = False Then
                    If m_bPrint Then Exit Sub Else Continue While
                End If
                m_iCurrX += m_Rect.Width

                'disegno la cella "Totale da liquidare"
                m_Rect.Width = iSecondPanelWidth - CInt(iSecondPanelWidth / 100 * 20) * 2
                ' The amount to pay is net rent plus the expenses total, so a deduction lowers it
                ' only when its Ammontare is negative. Net 1000 with expenses of -150 gives 850.
                If DisegnaCella(e, String.Format(System.Globalization.CultureInfo.CurrentCulture, "{0:C}", m_dAffitto_Netto + m_dSpese), CELLTYPE.Totali) = False Then
                    If m_bPrint Then Exit Sub Else Continue While
                End If
                m_SecondTableDrawn = True
            End If

            'disegno la cella "Nota"
            m_iCurrY += m_Rect.Height + VERTSPACE

            'faccio in modo da includere tutto il contenuto della gazzetta nella variabile
            m_sToPrint = ""
            ' The footer lines are joined with line breaks only to measure the whole note's height
            ' before any of it is drawn.
            For Each objInfo As clsValrolix.PiePagina In m_objToPrint.p_PiePagina
                m_sToPrint &= objInfo.sStr & vbCrLf
            Next


            'ATTENZIONE - Dopo aver finito il lavoro Sarebbe meglio fare in modo che la funzione può stampare automaticamente i link

            'calcolo la lunghezza della stringa che dovrò stampare ed mi fermo se supera la pagina
            ImpostaFont("Arial", 9, True, True)

            ' The footer is measured as one block and moves to the next page as a whole when it
            ' does not fit a printed page. On a page outside the range, the loop goes round again
            ' to the next page.
            If m_iCurrY + e.Graphics.MeasureString(m_sToPrint, Font).Height >= Me.iGetPrinterHeight Then
                If m_bPrint Then
                    e.HasMorePages = True
                    Exit While
                End If
            Else
                'stampo il sotto-contenuto della gazzetta (un pezzo per Riga)
                m_iCurrX = Me.iGetPrinterWidth / 2
                For Each objInfo As clsValrolix.PiePagina In m_objToPrint.p_PiePagina
                    ImpostaFont("Arial", 9, objInfo.bBold, objInfo.bItalic)
                    If m_bPrint Then e.Graphics.DrawString(objInfo.sStr, Font, Brushes.Black, New Point(m_iCurrX, m_iCurrY), m_sFormat)
                    ' Each line moves Y by its own measured height, because bold and italic can
                    ' change from line to line.
                    m_iCurrY += e.Graphics.MeasureString(objInfo.sStr, Font).Height
                Next

                'SE HO TERMINATO TUTTI GLI ELEMENTI ESCO DAL CICLO ALTRIMENTI RIMANDO L'ESECUZIONE
                If m_iCurrItem < m_lstObjToPrint.Count - 1 Then
                    'termina l'utlimo foglio e ritorno all'esecuzione della funzione con il prossimo elemento dell'oggetto
                    m_iCurrItem += 1
                    'riabilito la numerazione delle pagine
                    m_iPageCount = 0
                    'resetto tutti i valori globali
                    m_FirstRowDrawn = False
                    m_ReservationDrawn = False
                    m_SpeseDrawn = False
                    m_SecondTableDrawn = False
                    m_dAffitto = 0
                    m_dCommissione = 0
                    m_dAffitto_Netto = 0
                    m_dSpese = 0

                    'imposto le code che dovrò ciclare per fare in modo di svotarle ad mano che l'enumerazione procede
                    m_objToPrint = m_lstObjToPrint.Item(m_iCurrItem)
                    ' The queues are built from the statement's rows, and rows leave them as they
                    ' are drawn whole. A row cut by a page break is drawn on the next page.
                    m_PrenQueue = New Queue(Of clsValrolixPren)(m_objToPrint.p_EuroPren)
                    m_SpeseQueue = New Queue(Of clsValrolixSpese)(m_objToPrint.p_SpeseTrattenute)

                    'imposto il font predefinito
                    ImpostaFont("Arial", 8, True)

                    'posso dare il via a una nuova gazzetta solo se:
                    '-sono compresa nell'intervallo forzato
                    '-la pagina successiva non assume vallori al di fuori dell'intervallo(oppure se non devo stamparle tutte)
                    If (m_CurrPage >= m_iFromPage And m_CurrPage <= m_iToPage And m_CurrPage + 1 <= m_iToPage) Or (PrinterSettings.PrintRange = Printing.PrintRange.SomePages) = False Then
                        'e.HasMorePages= true risolve tutti i problemi di lunghezza (lunghezza differente nella stampa dell'ultima pagina)
                        e.HasMorePages = True
                        ' The event ends here only when the next page falls inside the range, or
                        ' when every page is being printed. Otherwise the loop goes on in this
                        ' event and lays out the next statement's first page without printing it,
                        ' so a range that starts in a later statement is reached without blank
                        ' sheets.
                        Exit While
                    End If
                Else
                    ' The last statement is finished. No path in this method sets HasMorePages
                    ' before this exit, so the job ends.
                    Exit While
                End If
            End If
        End While
    End Sub

#End Region

End Class
