' Prepares a Valrolix print job by resetting page range, progress flags and totals, queuing the
' first object's reservations and withheld expenses, and setting font, row height and portrait
' layout.
Imports System.Drawing.Printing

Imports C1.Win.C1TrueDBGrid
Imports NPOI.HSSF.UserModel
Imports NPOI.SS.UserModel
Imports System.Drawing
Imports NPOI.HSSF.Util

Partial Public Class clsPrinter

    Private Sub BeginPrint_PrintValrolix(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintEventArgs)


        ' Converts the dialog's 1-based page numbers to 0-based, so pages 2 to 4 become 1 to 3; -1
        ' marks printing every page.
        If PrinterSettings.PrintRange = Drawing.Printing.PrintRange.SomePages = True Then
            'somepages = piu di una pagina ma nn tutte
            m_iFromPage = PrinterSettings.FromPage - 1
            m_iToPage = PrinterSettings.ToPage - 1
        Else
            m_iFromPage = -1
            m_iToPage = -1
        End If


        ' Cleared on every run so a reprint starts from the first page.
        m_CurrPage = -1
        m_iPageCount = 0


        m_FirstRowDrawn = False
        m_ReservationDrawn = False
        m_SpeseDrawn = False
        m_SecondTableDrawn = False

        m_dAffitto = 0
        m_dCommissione = 0
        m_dAffitto_Netto = 0
        m_dSpese = 0

        m_iCurrItem = 0


        'assumiamo uno solo
        m_objToPrint = m_lstObjToPrint(0)


        'accoda tutte le prenotazioni
        m_PrenQueue = New Queue(Of clsValrolixPren)(m_objToPrint.p_EuroPren)
        'stesso per le spese trattenute
        m_SpeseQueue = New Queue(Of clsValrolixSpese)(m_objToPrint.p_SpeseTrattenute)

        ImpostaFont("Arial", 8, True, False, False)
        ' Row height is the height of "L" in the current font plus 8 pixels of padding.
        m_TableCellHeight = System.Windows.Forms.TextRenderer.MeasureText("L", Font).Height() + 8
        Action = e.PrintAction
        ImpostaLandScape(False)
    End Sub
End Class
