Imports System
Imports System.Drawing
Imports System.Drawing.Printing
Imports System.IO
Imports System.Globalization
Imports System.Windows.Forms
Imports PdfSharp
Imports PdfSharp.Pdf
Imports PdfSharp.Drawing
Imports PdfSharp.Drawing.Layout

Partial Public Class clsPrinter

    '********************************************************************************************
    '********************************************************************************************
    '********************************************************************************************
    '********************************************************************************************
    'VALROLIX PRINT
    '********************************************************************************************
    '********************************************************************************************
    '********************************************************************************************
    '********************************************************************************************

    'oggetti da stampare

    'code per mantenere informazione parsate di prenotazioni e spese

    'if false stampa i titoli (intestazione etc. solo sulla prima pagina)
    'Please set this variable if new page

    'parametri globali utili

    '****************************************************************************
    '***************************NUOVO PDF SHARP

    '****************************************************************************
    ' PROCEDURE               : PrintValrolixPDF
    ' DESCRIZIONE             : Routine specifica per stampare elenco carte
    ' INPUT                   : sFilePath -> path del file to save
    '                               objToPrint -> classe view Euro
    '                               bPrintTitleEvryPage -> stampa le intestazioni su ogni pagina
    '****************************************************************************
    Public Sub PrintValrolixPDF(ByVal sFilePath As String, ByVal objToPrint As clsValrolix, ByVal bPrintTitleEvryPage As Boolean, ByVal sImagePath As String)

        'set margins
        ImpostaMarginiDefault()

        If PdfSharp.Fonts.GlobalFontSettings.FontResolver Is Nothing And Environment.OSVersion.Platform = PlatformID.Unix Then PdfSharp.Fonts.GlobalFontSettings.FontResolver = New clsFontResolver

        ' One document holds every page; each jump to NEWPAGE appends a page to it, and it is
        ' saved only once all sections are drawn.
        Dim xDoc As New PdfDocument

        m_objToPrint = objToPrint
        m_bPrintEvry = bPrintTitleEvryPage
        m_ImagePath = sImagePath

        ImpostaFont("Arial", 8, True, False, False)
        ' Table row height is the 8pt bold text height of one line plus 4 points of padding.
        m_TableCellHeight = TextRenderer.MeasureText("L", Font).Height + 4

        ' Reset all layout state and totals, because these fields outlive a call. Otherwise a
        ' second call on the same instance would skip sections already marked drawn and add to the
        ' previous totals.
        m_iPageCount = 0
        m_FirstRowDrawn = False
        m_ReservationDrawn = False
        m_SpeseDrawn = False
        m_SecondTableDrawn = False
        m_dAffitto = 0
        m_dCommissione = 0
        m_dAffitto_Netto = 0
        m_dSpese = 0
        ' The queues are copies of the two lists, so dequeuing never empties the lists on
        ' objToPrint. A row leaves its queue once it is drawn whole, so a row cut by a page break
        ' is drawn on the next page.
        m_PrenQueue = New Queue(Of clsValrolixPren)(m_objToPrint.p_EuroPren)
        m_SpeseQueue = New Queue(Of clsValrolixSpese)(m_objToPrint.p_SpeseTrattenute)

        'Set Underimage Font qui per poterci accedere in ogni pagina
        Dim myXfont As XFont = New XFont("Arial", 10)

        'Our current printer H2000
        ImpostaStampante(GetDefaultPrinter)

' Every failed cell placement jumps back here. A page is added, the header is redrawn if needed,
' and the sections whose flag is already True are skipped.
NEWPAGE:

        'See NewPage
        m_CurrentPage = xDoc.AddPage

        'Set Default Page Values
        m_CurrentPage.Size = PageSize.A4

        ' Page orientation follows the default printer's settings, so the PDF matches what a print
        ' would produce.
        If m_NetPrinter.DefaultPageSettings.Landscape Then
            m_CurrentPage.Orientation = PageOrientation.Landscape
        Else
            m_CurrentPage.Orientation = PageOrientation.Portrait
        End If

        ' Printable width is the page width minus the printer's hard margin on both sides. For
        ' example, with a 595pt A4 portrait page and a margin of 20, the width is 555.
        Dim pWidth As Int32 = CInt(m_CurrentPage.Width.Point - (m_NetPrinter.DefaultPageSettings.HardMarginX * 2))

        Dim xGraph As XGraphics = XGraphics.FromPdfPage(m_CurrentPage)
        xGraph.SmoothingMode = XSmoothingMode.HighSpeed

        'Set CurrentX and CurrentY
        m_iCurrX = CInt(m_NetPrinter.DefaultPageSettings.HardMarginX)
        m_iCurrY = CInt(m_NetPrinter.DefaultPageSettings.HardMarginY)

        'Increment Page Count
        m_iPageCount += 1

        'Stampo prima pagina elementi
        If m_iPageCount <= 1 Or m_bPrintEvry Then

            'print immagine
            'Rettangolo intorno non serve fare cosi...


            m_XRect = New XRect(CInt(pWidth / 2 - 36), 0, 72, 72)
            ' A missing or unreadable logo file throws. The height is zeroed so layout continues
            ' without the image.
            Try
                xGraph.DrawImage(XImage.FromFile(m_ImagePath), m_XRect)
            Catch ex As Exception
                m_XRect.Height = 0
            End Try

            'print underlabel

            ImpostaFont("Arial", 10, True)

            m_XRect.Width = TextRenderer.MeasureText(m_objToPrint.p_sUnderImage, Font).Width + 5

            'cambio formato perchè la stringa deve andare a capo e allargare il rettangolo
            m_sFormat.FormatFlags = StringFormatFlags.NoWrap Or StringFormatFlags.NoClip

            m_XRect.Height = TextRenderer.MeasureText(m_objToPrint.p_sUnderImage, Font).Height

            m_iCurrY += m_XRect.Height

            'stampa allineandolo al centro
            m_XRect.X = pWidth / 2 - (m_XRect.Width / 2)
            m_XRect.Y = m_iCurrY

            ImpostaFont("Arial", 10, False)

            myXfont = New XFont("Arial", 10, XFontStyleEx.Regular)
            m_xTxFormatter = New XTextFormatter(xGraph)
            m_xTxFormatter.Alignment = XParagraphAlignment.Center
            m_xTxFormatter.DrawString(m_objToPrint.p_sUnderImage, myXfont, XBrushes.Black, m_XRect, XStringFormat.TopLeft)

            m_iCurrY = m_XRect.Y

            m_iCurrY += m_XRect.Height + VERTSPACE

            'print intestazione lato destro
            'formato stringa near per cui il disegno deve partire dal rect.x
            m_sXFormat.LineAlignment = XLineAlignment.Near
            'setto il font
            ImpostaFont("Arial", 10, True)

            m_XRect.Width = TextRenderer.MeasureText(m_objToPrint.p_sIntestazioneRight, Font).Width + 5

            m_sFormat.FormatFlags = StringFormatFlags.NoWrap Or StringFormatFlags.NoClip
            m_sFormat.Alignment = StringAlignment.Near

            m_XRect.Height = TextRenderer.MeasureText(m_objToPrint.p_sIntestazioneRight, Font).Height
            m_XRect.X = pWidth - (m_XRect.Width)
            m_XRect.Y = m_iCurrY

            'stampo
            ImpostaFont("Arial", 10, False)

            myXfont = New XFont("Arial", 10, XFontStyleEx.Regular)
            m_xTxFormatter = New XTextFormatter(xGraph)
            m_xTxFormatter.Alignment = XParagraphAlignment.Left

            m_xTxFormatter.DrawString(m_objToPrint.p_sIntestazioneRight, myXfont, XBrushes.Black, m_XRect, XStringFormat.TopLeft)

            ' Keep the right header's height so the next Y can be taken from the taller of the two
            ' header blocks.
            m_RightHeight = m_XRect.Height

            ' 'print intestazione lato sinistro
            ImpostaFont("Arial", 10, True)

            myXfont = New XFont("Arial", 10, XFontStyleEx.Bold)

            'dimensiono il rettangolo
            m_XRect.Width = TextRenderer.MeasureText(m_objToPrint.p_sIntestazioneLeft, Font).Width + 5

            'cambio formato perchè la stringa deve andare a capo e allargare il rettangolo
            m_sFormat.FormatFlags = StringFormatFlags.NoWrap Or StringFormatFlags.NoClip
            m_sFormat.Alignment = StringAlignment.Near

            'calcolo l'altezza per lo spazio del rettangolo
            m_XRect.Height = TextRenderer.MeasureText(m_objToPrint.p_sIntestazioneLeft, Font).Height

            m_XRect.X = m_NetPrinter.DefaultPageSettings.HardMarginX
            m_XRect.Y = m_iCurrY

            'stampo
            m_xTxFormatter.DrawString(m_objToPrint.p_sIntestazioneLeft, myXfont, XBrushes.Black, m_XRect, XStringFormat.TopLeft)

            'decido il punto Y successivo in base all'altezza massima emersa tra i due print
            If (m_XRect.Height > m_RightHeight) Then
                m_iCurrY += m_XRect.Height + VERTSPACE
            Else
                m_iCurrY += m_RightHeight + VERTSPACE
            End If

            ImpostaFont("Arial", 10, True, False, True)

            myXfont = New XFont("Arial", 10, XFontStyleEx.Bold Or XFontStyleEx.Underline)
            'dimensiono il rettangolo
            m_XRect.Width = TextRenderer.MeasureText(m_objToPrint.p_sAppartamento, Font).Width + 5

            'cambio formato perchè la stringa deve andare a capo e allargare il rettangolo
            m_sFormat.FormatFlags = StringFormatFlags.NoWrap Or StringFormatFlags.NoClip
            m_sFormat.Alignment = StringAlignment.Near

            'calcolo l'altezza per lo spazio del rettangolo
            m_XRect.Height = TextRenderer.MeasureText(m_objToPrint.p_sAppartamento, Font).Height

            m_XRect.X = m_NetPrinter.DefaultPageSettings.HardMarginX
            m_XRect.Y = m_iCurrY

            'stampo
            xGraph.DrawString(m_objToPrint.p_sAppartamento, myXfont, XBrushes.Black, m_XRect, m_sXFormat)

            m_iCurrY += m_XRect.Height + VERTSPACE

        End If

        'Print Tabella
        If Not m_FirstRowDrawn Then

            'set x e y per questa tabella
            m_iCurrX = CInt(m_NetPrinter.DefaultPageSettings.HardMarginX)


            'Print the first 3 cells
            Dim iCellWidth As Int32 = CInt(pWidth / 4)

            ' Holds the Y where the first table starts, so all three columns begin at the same
            ' top.
            Dim iStartY As Int32 = m_iCurrY

            Dim I As Int32
            For I = 0 To 2

                m_iCurrY = iStartY
                m_iCurrX = CInt((iCellWidth * I) + m_NetPrinter.DefaultPageSettings.HardMarginX)

                'inizio con le due celle contigue perchè la larghezza è uguale
                If I < 2 Then
                    m_XRect.Width = iCellWidth
                Else
                    ' The third column takes the remaining width, so the row ends exactly at
                    ' pWidth. With pWidth 555 each quarter is CInt(138.75) = 139 and the third
                    ' column is 277.
                    m_XRect.Width = pWidth - (iCellWidth * 2)
                End If

                'stampa testata
                Select Case I
                    Case 0
                        m_sToPrint = "Liquidazione N°"
                        If Not DisegnaCella(xGraph, m_sToPrint, CELLTYPE.Title) Then GoTo NEWPAGE

                        m_iCurrY += m_XRect.Height
                        'stampo pure il numero
                        If Not DisegnaCella(xGraph, m_objToPrint.p_EuroTableFirstRow.p_sLiqNum, CELLTYPE.AllBorder) Then GoTo NEWPAGE
                    Case 1
                        m_sToPrint = "Data"

                        If Not DisegnaCella(xGraph, m_sToPrint, CELLTYPE.Title) Then GoTo NEWPAGE

                        m_iCurrY += m_XRect.Height
                        'stampo pure la data
                        If Not DisegnaCella(xGraph, m_objToPrint.p_EuroTableFirstRow.p_sData, CELLTYPE.AllBorder) Then GoTo NEWPAGE
                    Case 2
                        m_sToPrint = "Stagione"

                        If Not DisegnaCella(xGraph, m_sToPrint, CELLTYPE.Title) Then GoTo NEWPAGE

                        m_iCurrY += m_XRect.Height
                        'stampo pure la stagione
                        If Not DisegnaCella(xGraph, m_objToPrint.p_EuroTableFirstRow.p_sStagione, CELLTYPE.AllBorder) Then GoTo NEWPAGE
                End Select

            Next


            'ora è molto piu facile aggiungere contenuto perchè mi basta incrementare la variabile Y
            m_iCurrY += m_XRect.Height

            ' The flag is set only after all three columns are drawn. A break in the middle of the
            ' row redraws the whole row on the next page.
            m_FirstRowDrawn = True

        End If

        If Not m_ReservationDrawn Then
            'set x e y per questa tabella
            m_iCurrX = CInt(m_NetPrinter.DefaultPageSettings.HardMarginX)

            'stampa titolo
            m_XRect.Width = pWidth
            If Not DisegnaCella(xGraph, "Prenotazioni", CELLTYPE.Title) Then GoTo NEWPAGE
            m_iCurrY += m_XRect.Height

            'Stampo intestazione colonne
            'titolo colonne
            m_XRect.Width = pWidth / 100 * 26
            If Not DisegnaCella(xGraph, "Prenotazione", CELLTYPE.AllBorder) Then GoTo NEWPAGE
            m_iCurrX += m_XRect.Width

            m_XRect.Width = pWidth / 100 * 26
            If Not DisegnaCella(xGraph, "Check-In Date", CELLTYPE.AllBorder) Then GoTo NEWPAGE
            m_iCurrX += m_XRect.Width

            m_XRect.Width = pWidth / 100 * 14
            If Not DisegnaCella(xGraph, "Affitto", CELLTYPE.AllBorder) Then GoTo NEWPAGE
            m_iCurrX += m_XRect.Width

            m_XRect.Width = pWidth / 100 * 20
            If Not DisegnaCella(xGraph, "Commissione % + Iva", CELLTYPE.AllBorder) Then GoTo NEWPAGE
            m_iCurrX += m_XRect.Width

            ' This remainder formula must stay identical in the header, the rows and the totals,
            ' or the column borders will not line up.
            m_XRect.Width = pWidth - CInt(pWidth / 100 * 26) - CInt(pWidth / 100 * 26) - CInt(pWidth / 100 * 14) - CInt(pWidth / 100 * 20)
            If Not DisegnaCella(xGraph, "Affitto Netto", CELLTYPE.AllBorder) Then GoTo NEWPAGE
            m_iCurrX += m_XRect.Width
            m_iCurrY += m_XRect.Height

            'stampo righe
            While m_PrenQueue.Count > 0
                'reset x
                m_iCurrX = CInt(m_NetPrinter.DefaultPageSettings.HardMarginX)

                m_objEuroPren = m_PrenQueue.Peek

                'stampa pren
                m_XRect.Width = pWidth / 100 * 26
                If Not DisegnaCella(xGraph, m_objEuroPren.p_sPren, CELLTYPE.LRBorder) Then GoTo NEWPAGE
                m_iCurrX += m_XRect.Width

                'stampa date
                m_XRect.Width = pWidth / 100 * 26
                If Not DisegnaCella(xGraph, m_objEuroPren.p_sCheckInDate, CELLTYPE.LRBorder) Then GoTo NEWPAGE
                m_iCurrX += m_XRect.Width

                'stampa affitto
                m_XRect.Width = pWidth / 100 * 14
                If Not DisegnaCella(xGraph, m_objEuroPren.p_sAffitto, CELLTYPE.LRBorder) Then GoTo NEWPAGE
                ' Totals are built from the parsed cell strings, and only after the cell was
                ' drawn, so the sum covers exactly the values shown.
                m_dAffitto += GetDoubleValue(m_objEuroPren.p_sAffitto)
                m_iCurrX += m_XRect.Width

                'stampa commissione
                m_XRect.Width = pWidth / 100 * 20
                If Not DisegnaCella(xGraph, m_objEuroPren.p_sCommissione, CELLTYPE.LRBorder) Then GoTo NEWPAGE
                m_dCommissione += GetDoubleValue(m_objEuroPren.p_sCommissione)
                m_iCurrX += m_XRect.Width

                'stampa affitto netto
                m_XRect.Width = pWidth - CInt(pWidth / 100 * 26) - CInt(pWidth / 100 * 26) - CInt(pWidth / 100 * 14) - CInt(pWidth / 100 * 20)
                If Not DisegnaCella(xGraph, m_objEuroPren.p_sAffittoNetto, CELLTYPE.LRBorder) Then GoTo NEWPAGE
                m_dAffitto_Netto += GetDoubleValue(m_objEuroPren.p_sAffittoNetto)
                m_iCurrX += m_XRect.Width

                m_iCurrY += m_XRect.Height
                m_PrenQueue.Dequeue()
            End While

            'stampo riga dei totali
            m_iCurrX = CInt(m_NetPrinter.DefaultPageSettings.HardMarginX)
            m_XRect.Width = pWidth / 100 * 26
            ' The empty cells keep the side borders under the first two columns in the totals row.
            If Not DisegnaCella(xGraph, "", CELLTYPE.LRBorder) Then GoTo NEWPAGE
            m_iCurrX += m_XRect.Width

            m_XRect.Width = pWidth / 100 * 26
            If Not DisegnaCella(xGraph, "", CELLTYPE.LRBorder) Then GoTo NEWPAGE
            m_iCurrX += m_XRect.Width

            'stampa affitto
            m_XRect.Width = pWidth / 100 * 14
            ' The current culture's currency format is used, so the symbol and separators depend
            ' on the machine's regional settings.
            If Not DisegnaCella(xGraph, String.Format(CultureInfo.CurrentCulture, "{0:C}", m_dAffitto), CELLTYPE.Totali) Then GoTo NEWPAGE
            m_iCurrX += m_XRect.Width

            'stampa commissione
            m_XRect.Width = pWidth / 100 * 20
            If Not DisegnaCella(xGraph, String.Format(CultureInfo.CurrentCulture, "{0:C}", m_dCommissione), CELLTYPE.Totali) Then GoTo NEWPAGE
            m_iCurrX += m_XRect.Width

            'stampa affitto netto
            m_XRect.Width = pWidth - CInt(pWidth / 100 * 26) - CInt(pWidth / 100 * 26) - CInt(pWidth / 100 * 14) - CInt(pWidth / 100 * 20)
            If Not DisegnaCella(xGraph, String.Format(CultureInfo.CurrentCulture, "{0:C}", m_dAffitto_Netto), CELLTYPE.Totali) Then GoTo NEWPAGE
            m_iCurrX += m_XRect.Width
            m_iCurrY += m_XRect.Height

            m_ReservationDrawn = True
        End If


        'Print spese
        If Not m_SpeseDrawn Then

            'reset x 
            m_iCurrX = CInt(m_NetPrinter.DefaultPageSettings.HardMarginX)

            'titolo
            m_XRect.Width = pWidth
            If Not DisegnaCella(xGraph, "Spese / Trattenute", CELLTYPE.Title) Then GoTo NEWPAGE
            m_iCurrY += m_XRect.Height

            'Stampo intestazione colonne
            'titolo colonne
            m_XRect.Width = pWidth / 100 * 24
            If Not DisegnaCella(xGraph, "Data", CELLTYPE.AllBorder) Then GoTo NEWPAGE
            m_iCurrX += m_XRect.Width

            m_XRect.Width = pWidth / 100 * 52
            If Not DisegnaCella(xGraph, "Tipo / Descrizione", CELLTYPE.AllBorder) Then GoTo NEWPAGE
            m_iCurrX += m_XRect.Width

            m_XRect.Width = pWidth / 100 * 24
            If Not DisegnaCella(xGraph, "Ammontare", CELLTYPE.AllBorder) Then GoTo NEWPAGE

            ' X is not advanced after the last header because the next row resets it.
            m_iCurrY += m_XRect.Height

            'stampo righe
            While m_SpeseQueue.Count > 0
                'reset x
                m_iCurrX = CInt(m_NetPrinter.DefaultPageSettings.HardMarginX)

                m_objEuroSpese = m_SpeseQueue.Peek

                'stampa data
                m_XRect.Width = pWidth / 100 * 24
                If Not DisegnaCella(xGraph, m_objEuroSpese.p_sData, CELLTYPE.LRBorder) Then GoTo NEWPAGE
                m_iCurrX += m_XRect.Width

                'stampa tipo e descrizione
                m_XRect.Width = pWidth / 100 * 52
                If Not DisegnaCella(xGraph, m_objEuroSpese.p_sTipoDes, CELLTYPE.LRBorder) Then GoTo NEWPAGE
                m_iCurrX += m_XRect.Width

                'stampa ammontare
                m_XRect.Width = pWidth / 100 * 24
                If Not DisegnaCella(xGraph, m_objEuroSpese.p_sAmmontare, CELLTYPE.LRBorder) Then GoTo NEWPAGE
                m_dSpese += GetDoubleValue(m_objEuroSpese.p_sAmmontare)
                ' Only Y moves per row; X is reset at the start of each row.
                m_iCurrY += m_XRect.Height
                m_SpeseQueue.Dequeue()
            End While


            'stampa riga vuota
            m_iCurrX = CInt(m_NetPrinter.DefaultPageSettings.HardMarginX)
            m_XRect.Width = pWidth / 100 * 24
            ' An empty bottom-bordered cell closes the first column under the last expense row.
            If Not DisegnaCella(xGraph, "", CELLTYPE.BottomCell) Then GoTo NEWPAGE
            m_iCurrX += m_XRect.Width

            'stampa Tipo e descrizione
            m_XRect.Width = pWidth / 100 * 52
            If Not DisegnaCella(xGraph, "Totale Spese:", CELLTYPE.TataleSpese) Then GoTo NEWPAGE
            m_iCurrX += m_XRect.Width

            'stampa ammontare
            m_XRect.Width = pWidth / 100 * 24
            If Not DisegnaCella(xGraph, String.Format(CultureInfo.CurrentCulture, "{0:C}", m_dSpese), CELLTYPE.Totali) Then GoTo NEWPAGE
            m_iCurrY += m_XRect.Height

            ' Leave a 30 point gap before the summary table.
            m_iCurrY += VERTSPACE
            m_SpeseDrawn = True
        End If


        ' The summary table sits on the right half of the page.
        If Not m_SecondTableDrawn Then

            'reset x seconda tabella
            m_iCurrX = CInt((pWidth / 2))

            'stampo testata
            Dim iTableWidth As Int32 = CInt((pWidth / 2) + m_NetPrinter.DefaultPageSettings.HardMarginX)

            ' Reserve space for three rows (title, headings, values) before starting, so the block
            ' is never split across pages.
            If m_iCurrY + (m_TableCellHeight * 3) >= m_CurrentPage.Height.Point Then
                'vado nella string di carta successiva e reinizializzo tutte le var
                GoTo NEWPAGE
            End If

            'intestazione
            m_XRect.Width = iTableWidth
            DisegnaCella(xGraph, "Totale", CELLTYPE.Title)
            m_iCurrY += m_XRect.Height

            'titolo colonne
            m_XRect.Width = (iTableWidth / 100 * 20)
            If Not DisegnaCella(xGraph, "Affitto Netto", CELLTYPE.AllBorder) Then GoTo NEWPAGE
            m_iCurrX += m_XRect.Width

            m_XRect.Width = (iTableWidth / 100 * 20)
            If Not DisegnaCella(xGraph, "Totale Spese", CELLTYPE.AllBorder) Then GoTo NEWPAGE
            m_iCurrX += m_XRect.Width

            ' The last column takes the remaining width, about 60 percent of the table.
            m_XRect.Width = iTableWidth - (CInt(iTableWidth / 100 * 20) * 2)
            If Not DisegnaCella(xGraph, "Totale Da Liquidare", CELLTYPE.Totali) Then GoTo NEWPAGE
            m_iCurrY += m_XRect.Height
            'reset x 

            m_iCurrX = CInt((pWidth / 2))

            m_XRect.Width = (iTableWidth / 100 * 20)
            If Not DisegnaCella(xGraph, String.Format(CultureInfo.CurrentCulture, "{0:C}", m_dAffitto_Netto), CELLTYPE.AllBorder) Then GoTo NEWPAGE
            m_iCurrX += m_XRect.Width

            m_XRect.Width = (iTableWidth / 100 * 20)
            If Not DisegnaCella(xGraph, String.Format(CultureInfo.CurrentCulture, "{0:C}", m_dSpese), CELLTYPE.AllBorder) Then GoTo NEWPAGE
            m_iCurrX += m_XRect.Width

            m_XRect.Width = iTableWidth - (CInt(iTableWidth / 100 * 20) * 2)
            ' The amount to pay is net rent plus the expenses total exactly as parsed; no sign is
            ' changed here.
            If Not DisegnaCella(xGraph, String.Format(CultureInfo.CurrentCulture, "{0:C}", m_dAffitto_Netto + m_dSpese), CELLTYPE.Totali) Then GoTo NEWPAGE
            m_SecondTableDrawn = True
        End If

        'print pie pagina
        m_iCurrY += m_XRect.Height + VERTSPACE

        ' The footer's height is the sum of its lines' heights, each measured as it is drawn
        ' below (XGraphics measures joined lines as one), so the footer moves to a new page as a
        ' whole.
        m_sToPrint = ""
        For Each objPie As clsValrolix.PiePagina In m_objToPrint.p_PiePagina
            m_sToPrint &= objPie.sStr & vbCrLf
        Next

        ' Create the font to be used
        myXfont = New XFont("Arial", 9, XFontStyleEx.Bold Or XFontStyleEx.Italic)

        'se è troppo piccola vado su
        If m_iCurrY + m_objToPrint.p_PiePagina.Sum(Function(objPie) xGraph.MeasureString(objPie.sStr, myXfont).Height) >= m_CurrentPage.Height.Point Then
            'vado nella string di carta successiva e reinizializzo tutte le var
            GoTo NEWPAGE
        End If

        ' Each footer line is drawn from the horizontal middle of the printable width.
        m_iCurrX = CInt(pWidth / 2)

        For Each objPie As clsValrolix.PiePagina In m_objToPrint.p_PiePagina


            ' Each footer line picks its own weight and slant from its flags.
            If objPie.bBold And objPie.bItalic Then
                myXfont = New XFont("Arial", 9, XFontStyleEx.Bold Or XFontStyleEx.Italic)
            ElseIf objPie.bBold And Not objPie.bItalic Then
                myXfont = New XFont("Arial", 9, XFontStyleEx.Bold)
            ElseIf Not objPie.bBold And objPie.bItalic Then
                myXfont = New XFont("Arial", 9, XFontStyleEx.Italic)
            Else
                myXfont = New XFont("Arial", 9, XFontStyleEx.Regular)
            End If

            xGraph.DrawString(objPie.sStr, myXfont, XBrushes.Black, New XPoint(m_iCurrX, m_iCurrY), m_sXFormat)

            ' Advance by the measured height of this line in its own font.
            m_iCurrY += xGraph.MeasureString(objPie.sStr, myXfont).Height

        Next

        'salvo doc
        xDoc.Save(sFilePath)
    End Sub

    ''' <summary>
    ''' Prints through the printer's event handlers instead of building a PDF.
    ''' </summary>
    Public Sub PrintValrolix(ByVal sImagePath As String, Optional ByVal bShowPreview As Boolean = False, Optional ByVal bPrintTitleEvryPage As Boolean = True)

        m_bPrintEvry = bPrintTitleEvryPage
        m_ImagePath = sImagePath

        'add event handlers
        RemoveHandler GetCurrentPrinter.BeginPrint, AddressOf BeginPrint_PrintValrolix
        RemoveHandler GetCurrentPrinter.PrintPage, AddressOf PrintPage_PrintValrolix

        AddHandler GetCurrentPrinter.BeginPrint, AddressOf BeginPrint_PrintValrolix
        AddHandler GetCurrentPrinter.PrintPage, AddressOf PrintPage_PrintValrolix

        ' Preview and direct print use the same handlers, so both produce the same pages.
        If bShowPreview Then
            PreviewDialog()
        Else
            GetCurrentPrinter.Print()
        End If

    End Sub

End Class
