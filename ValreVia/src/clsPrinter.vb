' Wraps a .NET PrintDocument and its PrinterSettings in a COM-exposed class. It picks the target
' printer by name, through the print dialog or from the system default, and reports the usable
' page size. ImpostaLandScape computes the printable width and height lazily and caches them
' behind p_bLandScapeImpostato. Every member here that swaps the printer, the settings or the
' border margin clears that flag, so the next size query recomputes. ImpostaMarginistampa runs per
' page to shift the page Graphics, and the unit-conversion helpers round any fractional result up
' to the next integer.
Imports System.Drawing
Imports System.Drawing.Printing
Imports ValreVia.clsValrolix
Imports ValreVia.clsPrinter
Imports PdfSharp.Drawing
Imports PdfSharp.Pdf
Imports PdfSharp.Drawing.Layout
Imports TdbGridNet
Imports TdbGridNet.GridGlobal
Imports NPOI.HSSF.UserModel
Imports NPOI.HSSF.Util

<ComClass(clsPrinter.ClassId, clsPrinter.InterfaceId, clsPrinter.EventsId)>
Partial Public Class clsPrinter

    ''' <summary>
    ''' These three GUIDs give the COM class, interface and events identities to the ComClass
    ''' attribute; COM clients registered against them will not find the class if they change.
    ''' </summary>
    Public Const ClassId As String = "b80e044f-9005-422e-a82f-3bc64d757153"
    Public Const InterfaceId As String = "e80e57cf-71b7-408a-a6a5-c4f21fda1983"
    Public Const EventsId As String = "87d0b095-3b25-4921-adf4-0997df32fdd1"


    ''' <summary>
    ''' Both objects are replaced in New and in sShowPrinterDialog; the settings object is
    ''' reattached to the document each time, so both describe the same printer.
    ''' </summary>
    Private m_NetPrinter As New PrintDocument
    Private m_NetPrinterSettings As New Printing.PrinterSettings

    ''' <summary>
    ''' Used only by the conversions between millimetres and twips.
    ''' </summary>
    Private Const TwipsxMM As Double = 56.7             '1 Mm = 56.7 Twips
    Private Const MMxPix As Double = 0.264583333 '1 pix = 0.264583 mm
    Private iBorderMargin As Integer = 20
    ''' <summary>
    ''' Set to the left and top margins only when the document does not use OriginAtMargins;
    ''' otherwise they keep their previous values.
    ''' </summary>
    Private iAreaXDiff As Int16
    Private iAreaYDiff As Int16
    ''' <summary>
    ''' Cached usable height and width in the page-settings units; valid only while
    ''' p_bLandScapeImpostato is True.
    ''' </summary>
    Private m_iPrintAreaH As Integer
    Private m_iPrintAreaW As Integer

    ''' <summary>
    ''' Public, so callers can set it to False to force the next size query to recompute.
    ''' </summary>
    Public p_bLandScapeImpostato As Boolean = False
    Private m_fntPrinter As System.Drawing.Font

    ''' <summary>
    ''' Only compared with PrintToPreview in ImpostaMarginistampa.
    ''' </summary>
    Private m_printerAction As Printing.PrintAction
    Private WithEvents m_PreviewDialog As clsCustomPrintPreview
    Private m_bFirstSplitAdd As Boolean
    Private m_bDebug As Boolean
    Private m_iFromPage As Integer
    Private m_iToPage As Integer
    Private m_iPageIndex As Integer

    Private m_frmMessage As frmMessage
    Private m_iPageCount As Int16
    Private m_Rect As New System.Drawing.Rectangle
    Private m_sFormat As New StringFormat
    Private m_iCurrItem As Int16
    Private m_lstObjToPrint As New List(Of clsValrolix)
    Private m_objToPrint As clsValrolix
    Private m_objEuroPren As clsValrolixPren
    Private m_objEuroSpese As clsValrolixSpese
    Private m_PrenQueue As New Queue(Of clsValrolixPren)
    Private m_SpeseQueue As New Queue(Of clsValrolixSpese)
    Private m_bPrintEvry As Boolean
    Private m_iCurrX As Integer
    Private m_iCurrY As Integer

    Private m_ImagePath As String
    Private Const VERTSPACE As Integer = 30

    Private m_RightHeight As Integer
    Private m_TableCellHeight As Integer
    Private m_sToPrint As String
    Private m_FirstRowDrawn As Boolean
    Private m_ReservationDrawn As Boolean
    Private m_SpeseDrawn As Boolean
    Private m_SecondTableDrawn As Boolean

    Private m_dAffitto As Double
    Private m_dCommissione As Double
    Private m_dAffitto_Netto As Double
    Private m_dSpese As Double

    Private m_bPrint As Boolean

    Private m_pdfDocument As PdfSharp.Pdf.PdfDocument
    Private m_CurrentPage As PdfPage
    Private m_XRect As New PdfSharp.Drawing.XRect
    Private m_sXFormat As New PdfSharp.Drawing.XStringFormat
    Private m_xTxFormatter As PdfSharp.Drawing.Layout.XTextFormatter
    Private m_StrFormat As New StringFormat

    Private m_CurrPage As Int16
    Private m_TitleHeight As Int16
    Private m_iPageCol As Integer
    Private m_iPageRow As Integer
    Private m_CurrPageRow As Integer
    Private m_OldColIndex As Integer
    Private m_OldRowIndex As Integer
    Private m_iNewPageInterupt As Integer = -1
    Private m_iCurrGruppo As Int16
    Private m_iFirstSchedaRow As Int16
    Private m_iCurrSplit As Integer
    Private m_iSumColCurrSplit As Integer
    Private m_iLastSplitX As Integer
    Private m_tdbGrid As clsTdbGridNet
    Private m_sPgH As New List(Of String) 'INDICI DI HEADER
    Private m_sPgF As New List(Of String) 'INDICI DI FOOTER
    Private m_SelRow As Integer
    Private m_bFontPageFooterFixedSize As Boolean
    Private m_bPageHeaderFontFixedSize As Boolean
    Private m_iHHeader As Integer 'ALTEZZA HEADER PAGINA
    Private m_iHFooter As Integer 'ALTEZZA FOOTER DELLA PAGINA
    Private m_iHPrintableArea As Integer 'ALTEZZA UTILIZZABILE DELLA PAGINA
    Private m_iWSumCol As Integer 'LRRGHEZZA TOTALE DELLE COLONNE
    Private m_iHSumRow As Integer 'ALTEZZA TOTALE DELLE RIGHE
    Private m_lstRowHeight As List(Of Integer)
    Private m_fntGridHeader As Font
    Private m_iHGridColHeader As Integer
    Private m_clrColLIne As Color
    Private m_clrRowLine As Color
    Private m_clrColText As Color
    Private m_fntFooter As Font
    Private m_lstGroupFirstCols As New List(Of Int32)


    Private Const WCellFactor As Int16 = 40
    Private m_lstCellStyle As New List(Of HSSFCellStyle)
    Private Const TESTCELLSTYLE As Integer = 0
    Private Const COLORDIVIDER As Integer = 26
    Private Const COLORHEADER As Integer = 27
    Private Const COLOREVEN As Integer = 28
    Private Const COLORODD As Integer = 29
    Private Const COLORSTART As Integer = 30
    ''' <summary>
    ''' Starts at COLORSTART (30), just above the four named index constants 26 to 29.
    ''' </summary>
    Private m_iIndexColor As Integer = COLORSTART


    Private m_iBasicFont As Integer


    Private m_dicXlsDataFormat As Dictionary(Of String, Short)

    Private m_cellStyle As List(Of clsGridCellStyle)
    Private m_iFormatFlagsTmp As Integer



    Private m_tbSchede As New DataTable
    Private m_tbGruppi As New DataTable

    Private m_dicDit As New Dictionary(Of String, String)
    Private m_dicAge As New Dictionary(Of String, String)


    Private m_tbTmpSchede As New DataTable
    Private m_arrColumns As New Dictionary(Of String, Integer)

    Private m_iRowHeight As Integer
    Private m_iSingleRowHeight As Integer

    Private m_cRettaTotGruppo As Decimal
    Private m_iPaxTot As Integer
    Private m_iCurrCol As Integer
    Private m_lstGroupsToPrint As New List(Of String)

    ''' <summary>
    ''' The field initializers already created a document and settings; they are replaced here and
    ''' linked, so the settings object and the document's PrinterSettings are the same instance.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        m_NetPrinter = New PrintDocument
        m_NetPrinterSettings = New Printing.PrinterSettings
        m_NetPrinter.PrinterSettings = m_NetPrinterSettings
        p_bLandScapeImpostato = False
    End Sub

    ''' <summary>
    ''' Changing the margin clears the cached-size flag, so the next width or height query
    ''' recomputes.
    ''' </summary>
    Public Property BorderMargin() As Integer
        Get
            Return iBorderMargin
        End Get
        Set(ByVal Value As Integer)
            iBorderMargin = Value
            p_bLandScapeImpostato = False
        End Set
    End Property

    'LANDSCAPE

    Private Sub ImpostaLandScape(Optional bImposta As Boolean = False)
        ' Recomputes when the cache is invalid or bImposta forces it. With OriginAtMargins in
        ' landscape, the printable area's width becomes the height and vice versa. Otherwise the
        ' page bounds minus the margins are used: bounds 827 by 1169 with all margins 40 give W =
        ' 827 - 80 = 747, H = 1169 - 80 = 1089, and both offsets become 40.
        If Not p_bLandScapeImpostato Or bImposta Then

            If m_NetPrinter.OriginAtMargins Then
                If m_NetPrinter.DefaultPageSettings.Landscape Then
                    m_iPrintAreaH = CInt(m_NetPrinter.DefaultPageSettings.PrintableArea.Width)
                    m_iPrintAreaW = CInt(m_NetPrinter.DefaultPageSettings.PrintableArea.Height)
                Else
                    m_iPrintAreaH = CInt(m_NetPrinter.DefaultPageSettings.PrintableArea.Height)
                    m_iPrintAreaW = CInt(m_NetPrinter.DefaultPageSettings.PrintableArea.Width)
                End If
            Else
                m_iPrintAreaH = m_NetPrinter.DefaultPageSettings.Bounds.Height - m_NetPrinter.DefaultPageSettings.Margins.Top - m_NetPrinter.DefaultPageSettings.Margins.Bottom
                m_iPrintAreaW = m_NetPrinter.DefaultPageSettings.Bounds.Width - m_NetPrinter.DefaultPageSettings.Margins.Left - m_NetPrinter.DefaultPageSettings.Margins.Right
                ' CShort raises an OverflowException if a margin exceeds 32767.
                iAreaXDiff = CShort(m_NetPrinter.DefaultPageSettings.Margins.Left)
                iAreaYDiff = CShort(m_NetPrinter.DefaultPageSettings.Margins.Top)
            End If
            ' The flag is set only after both dimensions are stored, so a failure above leaves the
            ' cache marked invalid.
            p_bLandScapeImpostato = True

        End If
    End Sub
    'LANDSCAPE
    Private Sub ImpostaMarginistampa(ByRef e As PrintPageEventArgs)
        ' The translation is set anew for each page, because Mono hands every page of a job the
        ' same Graphics.
        e.Graphics.ResetTransform()
        ' The shift is the gap between the margin corner and the printable-area corner, so drawing
        ' at (0,0) lands on the margin corner. For example, MarginBounds.X 40 and PrintableArea.X
        ' 12 shift X by 28. In landscape the X and Y gaps are swapped.
        If m_NetPrinter.DefaultPageSettings.Landscape Then
            e.Graphics.TranslateTransform(e.MarginBounds.Y - e.PageSettings.PrintableArea.Y, e.MarginBounds.X - e.PageSettings.PrintableArea.X)
        Else
            e.Graphics.TranslateTransform(e.MarginBounds.X - e.PageSettings.PrintableArea.X, e.MarginBounds.Y - e.PageSettings.PrintableArea.Y)

        End If

        ' Preview trades image quality for rendering speed; a real print job keeps the Graphics
        ' defaults.
        If m_printerAction = Drawing.Printing.PrintAction.PrintToPreview Then
            e.Graphics.InterpolationMode = System.Drawing.Drawing2D.InterpolationMode.Low
            e.Graphics.CompositingQuality = System.Drawing.Drawing2D.CompositingQuality.HighSpeed
        End If
    End Sub

    ''' <summary>
    ''' Sets all four margins to 40 but leaves the cached print area valid, so sizes read earlier
    ''' stay in effect until the flag is cleared or ImpostaLandScape(True) runs.
    ''' </summary>
    Private Sub ImpostaMarginiDefault()
        m_NetPrinter.DefaultPageSettings.Margins.Top = 40
        m_NetPrinter.DefaultPageSettings.Margins.Bottom = 40
        m_NetPrinter.DefaultPageSettings.Margins.Left = 40
        m_NetPrinter.DefaultPageSettings.Margins.Right = 40
    End Sub


    Public Function sShowPrinterDialog() As String

        Dim PrintDialog As New PrintDialog()

        ' The current settings are handed to the dialog. On cancel the method returns an empty
        ' string and the printer stays as it was.
        If Not IsNothing(Me.m_NetPrinter) Then PrintDialog.PrinterSettings = Me.m_NetPrinter.PrinterSettings
        ' On OK a fresh PrintDocument takes the dialog's settings, so default page settings made
        ' on the previous document, such as margins from ImpostaMarginiDefault, are not carried
        ' over.
        If PrintDialog.ShowDialog = System.Windows.Forms.DialogResult.OK Then
            m_NetPrinter = New PrintDocument()
            m_NetPrinterSettings = New System.Drawing.Printing.PrinterSettings
            m_NetPrinterSettings = PrintDialog.PrinterSettings
            Me.m_NetPrinter.PrinterSettings = m_NetPrinterSettings
            p_bLandScapeImpostato = False
            Return m_NetPrinter.PrinterSettings.PrinterName


        End If
        Return ""

    End Function

    ''' <summary>
    ''' Setting attaches the new settings to the document and clears the cached-size flag.
    ''' </summary>
    Public Property PrinterSettings() As System.Drawing.Printing.PrinterSettings
        Get
            Return m_NetPrinterSettings
        End Get
        Set(ByVal Value As System.Drawing.Printing.PrinterSettings)
            Me.m_NetPrinterSettings = Value
            m_NetPrinter.PrinterSettings = m_NetPrinterSettings

            p_bLandScapeImpostato = False
        End Set
    End Property


    ''' <summary>
    ''' Returns the live document held by the class, so changes made through it affect later
    ''' printing.
    ''' </summary>
    Private ReadOnly Property GetCurrentPrinter() As Drawing.Printing.PrintDocument

        Get
            Return m_NetPrinter
        End Get

    End Property

    ''' <summary>
    ''' Uses the cached width unless the flag has been cleared since the last computation.
    ''' </summary>
    Public ReadOnly Property iGetPrinterWidth() As Integer
        Get
            ImpostaLandScape(False)
            Return m_iPrintAreaW
        End Get
    End Property

    ''' <summary>
    ''' Assigns each installed printer name to a scratch settings object and asks whether it is the
    ''' default. If none is, the getter ends without Return and yields Nothing, which
    ''' ImpostaStampante's Len check treats as length 0.
    ''' </summary>
    Public ReadOnly Property GetDefaultPrinter() As String
        Get

            Dim strPrinter As String
            Dim PrintSettings As New Drawing.Printing.PrinterSettings
            For Each strPrinter In Drawing.Printing.PrinterSettings.InstalledPrinters
                PrintSettings.PrinterName = strPrinter
                If PrintSettings.IsDefaultPrinter Then
                    Return PrintSettings.PrinterName
                End If
            Next

        End Get
    End Property

    Private Property Action() As Drawing.Printing.PrintAction
        Get
            Return m_printerAction
        End Get
        Set(ByVal Value As Drawing.Printing.PrintAction)

            m_printerAction = Value

        End Set
    End Property

    Public ReadOnly Property iGetPrinterHeight() As Integer
        Get
            ImpostaLandScape(False)
            Return m_iPrintAreaH

        End Get

    End Property

    Private Property Font() As System.Drawing.Font
        Get
            Return m_fntPrinter
        End Get
        Set(ByVal Value As System.Drawing.Font)
            m_fntPrinter = Value
        End Set
    End Property

    ''' <summary>
    ''' Shows the current document modally and maximized; the dialog is disposed only after it
    ''' closes.
    ''' </summary>
    Private Sub PreviewDialog()
        Dim PrintPreview As New clsCustomPrintPreview(Me)


        PrintPreview.WindowState = FormWindowState.Maximized
        PrintPreview.Document = m_NetPrinter
        PrintPreview.ShowInTaskbar = True
        PrintPreview.Capture = True
        PrintPreview.ShowDialog()
        PrintPreview.Dispose()

    End Sub


    ''' <summary>
    ''' CInt rounds to nearest, so one is added only when the rounded value fell below the exact
    ''' product, giving the ceiling: 1 px is 15.0019 twips, CInt gives 15, result 16.
    ''' </summary>
    Public Function ConvertPXtoTwips(ByVal PX As Integer) As Integer

        Dim iTmp As Integer

        iTmp = CInt((PX) * 15.0018749811)
        If iTmp < (PX * 15.0018749811) Then Return iTmp + 1 Else Return iTmp

    End Function
    ''' <summary>
    ''' Rounds up like the other converters: 5 px is 1.3229 mm, CInt gives 1, result 2; 10 px is
    ''' 2.6458, CInt gives 3, result 3.
    ''' </summary>
    Public Function ConvertPXtoMM(ByVal PX As Integer) As Integer
        Dim iTmp As Integer
        iTmp = CInt(PX * MMxPix)
        If iTmp < (PX * MMxPix) Then Return iTmp + 1 Else Return iTmp
    End Function

    ''' <summary>
    ''' 1 mm is 3.7795 px, CInt gives 4, which is not below the exact value, so 4 is returned.
    ''' </summary>
    Public Function ConvertMMtoPX(ByVal MM As Integer) As Integer
        Dim iTmp As Integer
        iTmp = CInt(MM / MMxPix)
        If iTmp < MM / MMxPix Then Return iTmp + 1 Else Return iTmp
    End Function


    ''' <summary>
    ''' 60 twips is 1.058 mm, CInt gives 1, result 2.
    ''' </summary>
    Public Function ConvertTwipsToMM(ByVal Twips As Integer) As Integer
        Dim iTmp As Integer
        iTmp = CInt(Twips / TwipsxMM)
        If iTmp < Twips / TwipsxMM Then Return iTmp + 1 Else Return iTmp
    End Function

    ''' <summary>
    ''' 3 mm is 170.1 twips, CInt gives 170, result 171.
    ''' </summary>
    Public Function ConvertMMtoTwips(ByVal MM As Integer) As Integer
        Dim iTmp As Integer
        iTmp = CType(MM * TwipsxMM, Integer)
        If iTmp < MM * TwipsxMM Then Return iTmp + 1 Else Return iTmp
    End Function

    ''' <summary>
    ''' 100 twips is 6.6658 px, CInt gives 7, returned unchanged.
    ''' </summary>
    Public Function ConvertTwipsToPX(ByVal Twips As Integer) As Integer
        Dim iTmp As Integer
        iTmp = CInt(Twips / 15.0018749811)
        If iTmp < Twips / 15.0018749811 Then Return iTmp + 1 Else Return iTmp
    End Function

    ''' <summary>
    ''' The chain tests all three flags first, then the pairs, then single flags, so each of the
    ''' eight combinations maps to one style. The font is stored in m_fntPrinter, which the private
    ''' Font property returns.
    ''' </summary>
    Public Sub ImpostaFont(ByVal sFontFamily As String, ByVal FontSize As Single, Optional ByVal bFontBold As Boolean = False, Optional ByVal bFontItalic As Boolean = False, Optional ByVal bFontUnderLine As Boolean = False)

        If bFontBold And bFontItalic And bFontUnderLine Then
            m_fntPrinter = New Font(sFontFamily, FontSize, FontStyle.Italic Or FontStyle.Bold Or FontStyle.Underline)
        ElseIf bFontBold And bFontUnderLine Then
            m_fntPrinter = New Font(sFontFamily, FontSize, FontStyle.Bold Or FontStyle.Underline)
        ElseIf bFontItalic And bFontUnderLine Then
            m_fntPrinter = New Font(sFontFamily, FontSize, FontStyle.Italic Or FontStyle.Underline)
        ElseIf bFontBold And bFontItalic Then
            m_fntPrinter = New Font(sFontFamily, FontSize, FontStyle.Italic Or FontStyle.Bold)
        ElseIf bFontBold Then
            m_fntPrinter = New Font(sFontFamily, FontSize, FontStyle.Bold)
        ElseIf bFontItalic Then
            m_fntPrinter = New Font(sFontFamily, FontSize, FontStyle.Italic)
        ElseIf bFontUnderLine Then
            m_fntPrinter = New Font(sFontFamily, FontSize, FontStyle.Underline)
        Else
            m_fntPrinter = New Font(sFontFamily, FontSize)
        End If

    End Sub


    ''' <summary>
    ''' With bShowMessage and an empty or missing name, it shows an error and exits before touching
    ''' the printer or the cached-size flag.
    ''' </summary>
    Public Sub ImpostaStampante(ByVal sPrinterName As String, Optional ByVal bShowMessage As Boolean = False)

        Dim bPrinterFound As Boolean = False
        Dim strPrinter As String

        If bShowMessage Then
            If sPrinterName Is Nothing Or sPrinterName = "" Then
                System.Windows.Forms.MessageBox.Show("Impossibile settare la stampante!" & Environment.NewLine _
                & "Stampante inesistente!" & Environment.NewLine & _
                  "Verrà utilizzata la stampante di Default.", "Errore Stampante!", System.Windows.Forms.MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If
        End If

        ' Cleared before selection, so the next size query recomputes even when no printer
        ' matches.
        p_bLandScapeImpostato = False
        ' An empty name falls back to the system default. If there is none, the information
        ' message appears and bPrinterFound stays False, so the not-present message below follows
        ' as well.
        If Not Len(sPrinterName) > 0 Then
            sPrinterName = GetDefaultPrinter
            If Len(sPrinterName) > 0 Then
                m_NetPrinterSettings.PrinterName = sPrinterName
                m_NetPrinter.PrinterSettings = m_NetPrinterSettings
                bPrinterFound = True
            Else
                System.Windows.Forms.MessageBox.Show("Non è stata indicata alcuna stampante, e non è stata impostata la stampante di Default." & Environment.NewLine _
                        & "Verrà quindi utilizzata la prima stampante disponibile.", "Stampante non presente!", System.Windows.Forms.MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        Else
            ' Matching ignores case, and the installed name's own casing is stored. If several
            ' names match, the last one in the list wins.
            For Each strPrinter In Drawing.Printing.PrinterSettings.InstalledPrinters
                If strPrinter.ToUpper = sPrinterName.ToUpper Then
                    m_NetPrinterSettings.PrinterName = strPrinter
                    m_NetPrinter.PrinterSettings = m_NetPrinterSettings
                    bPrinterFound = True
                End If
            Next
        End If

        ' When nothing matched, the document's printer settings are left as they were.
        If Not bPrinterFound Then
            System.Windows.Forms.MessageBox.Show("La stampante " & sPrinterName & " non e' piu' presente! Verrà usata la stampante '" & _
             GetDefaultPrinter & "'", "Stampante non presente!", System.Windows.Forms.MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If

    End Sub

End Class
