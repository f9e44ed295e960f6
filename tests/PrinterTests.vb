Imports System.Globalization
Imports System.Drawing.Printing
Imports ValreVia

''' <summary>clsPrinter as its host reaches it (CreateObject, late bound): statements, printer choice, progress window.</summary>
Public Class PrinterTests

    ''' <summary>
    ''' Creates the printer through COM-style late binding, so each call on the returned Object is
    ''' resolved at run time by member name, as the host would reach it.
    ''' </summary>
    Private Shared Function NewPrinter() As Object
        Return CreateObject("ValreVia.clsPrinter")
    End Function

    ''' <summary>A statement with iPren reservations of 1000 / 200 / 800 and the expenses given.</summary>
    Private Shared Function Statement(ByVal sLiqNum As String, ByVal iPren As Integer, ParamArray sSpese As String()) As clsValrolix
        ' Each field holds distinct text so InOrder can place every heading block in the printed
        ' output; the left heading has two lines joined by vbCrLf.
        Dim obj As New clsValrolix With {.p_sUnderImage = "Valrolix Srl", .p_sIntestazioneLeft = "Sig. Rossi" & vbCrLf & "Via Roma 1",
            .p_sIntestazioneRight = "Ufficio", .p_sAppartamento = "Appartamento Mare"}
        obj.p_EuroTableFirstRow.p_sLiqNum = sLiqNum
        obj.p_EuroTableFirstRow.p_sData = "31/12/2024"
        obj.p_EuroTableFirstRow.p_sStagione = "Estate"
        ' Reservation codes are zero-padded to three digits (PR001…PR070), so a search for "PR001"
        ' cannot also match a higher number such as PR010.
        For i As Integer = 1 To iPren
            obj.p_EuroPren.Add(New clsValrolixPren With {.p_sPren = "PR" & i.ToString("000"), .p_sCheckInDate = "01/07/2024",
                               .p_sAffitto = C(1000), .p_sCommissione = C(200), .p_sAffittoNetto = C(800)})
        Next
        ' Expense amounts are passed as raw strings so the Totals test can feed text the culture
        ' may not parse.
        For Each s In sSpese
            Dim sp As New clsValrolixSpese
            sp.sData("15/07/2024") : sp.sTipoDes("Spesa") : sp.sAmmontare(s)
            obj.p_SpeseTrattenute.Add(sp)
        Next
        ' A bold footer line that the ordering checks expect after the totals, as the last block
        ' of a statement.
        obj.p_PiePagina.Add(New clsValrolix.PiePagina With {.sStr = "Grazie", .bBold = True})
        Return obj
    End Function

    ''' <summary>
    ''' Formats with the current thread culture, so amounts built inside an InCulture lambda take
    ''' that culture's currency format.
    ''' </summary>
    Private Shared Function C(ByVal d As Double) As String
        Return d.ToString("C")
    End Function

    ''' <summary>
    ''' Writes the PDF into an empty temp file and returns its pdftotext layout text, with form
    ''' feeds between pages.
    ''' </summary>
    Private Shared Function Pdf(ByVal obj As clsValrolix, Optional ByVal bTitleEvryPage As Boolean = True) As String
        Dim sPath = IO.Path.GetTempFileName()
        NewPrinter().PrintValrolixPDF(sPath, obj, bTitleEvryPage, "")
        Return PdfText(sPath)
    End Function

    ''' <summary>
    ''' The Finally restores the caller's culture even when f throws, so later tests are not
    ''' affected by the culture set here.
    ''' </summary>
    Private Shared Function InCulture(Of T)(ByVal sName As String, ByVal f As Func(Of T)) As T
        Dim old = Threading.Thread.CurrentThread.CurrentCulture
        Threading.Thread.CurrentThread.CurrentCulture = New CultureInfo(sName)
        Try
            Return f()
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = old
        End Try
    End Function

    ''' <summary>
    ''' Each part is searched only after the end of the previous match, so a repeated value (such as
    ''' 1600 in the first test) must appear again later in the text to pass.
    ''' </summary>
    Private Shared Sub InOrder(ByVal sText As String, ParamArray sParts As String())
        Dim iAt = 0
        For Each s In sParts
            Dim i = sText.IndexOf(s, iAt)
            Assert.True(i >= 0, "'" & s & "' missing after position " & iAt & " in:" & vbLf & sText)
            iAt = i + s.Length
        Next
    End Sub

    <Fact>
    Public Sub PrintValrolixPDF_WritesTheStatementInOrderWithItsTotals()
        ' Two reservations give 2000 / 400 / 1600; expenses -150 + 50 give -100; the amount to pay
        ' is 1600 - 100 = 1500.
        Dim sText = InCulture("it-IT", Function() Pdf(Statement("7/2024", 2, C(-150), C(50))))
        ' Totals are formatted explicitly in it-IT because this lambda runs outside InCulture.
        Dim sTot = Function(d As Double) String.Format(New CultureInfo("it-IT"), "{0:C}", d)
        InOrder(sText, "Valrolix Srl", "Sig. Rossi", "Ufficio", "Via Roma 1", "Appartamento Mare",
                "Liquidazione N°", "Data", "Stagione", "7/2024", "31/12/2024", "Estate",
                "Prenotazioni", "PR001", "PR002", sTot(2000), sTot(400), sTot(1600),
                "Spese / Trattenute", "Totale Spese:", sTot(-100),
                "Totale Da Liquidare", sTot(1600), sTot(-100), sTot(1500), "Grazie")
    End Sub

    <Fact>
    Public Sub PrintValrolixPDF_RunsOntoMorePagesWithoutLosingRows()
        For Each bEvery In {True, False}
            ' ChrW(12) is the form feed that separates pages; blank pages are dropped before
            ' counting.
            Dim sPages = Pdf(Statement("1", 70, "-10", "-20"), bEvery).Split(ChrW(12)).Where(Function(p) p.Trim <> "").ToList()
            Dim sAll = String.Join("", sPages)
            Assert.True(sPages.Count >= 2)
            ' With the title on every page each page repeats the apartment name; without it, the
            ' name appears once.
            Assert.Equal(If(bEvery, sPages.Count, 1), sPages.Where(Function(p) p.Contains("Appartamento Mare")).Count)
            Assert.Equal(70, Enumerable.Range(1, 70).Where(Function(i) sAll.Contains("PR" & i.ToString("000"))).Count)
            ' 70 reservations give 70000 / 14000 / 56000; expenses -10 - 20 = -30; the amount to
            ' pay is 55970.
            InOrder(sAll, C(70000), C(14000), C(56000), "Totale Spese:", C(-30), "Totale Da Liquidare", C(56000 - 30))
        Next
    End Sub

    <Fact>
    Public Sub Totals_ReadAmountsInTheCurrentCultureWithTheirSigns()
        ' "-" anywhere or brackets make an amount negative; what the culture can't read counts 0.
        Dim sIt = InCulture("it-IT", Function() Pdf(Statement("1", 0, "€ 1.234,50", "-34,50", "100,00-", "(200,00)", "abc")))
        ' In it-IT: 1234.50 - 34.50 - 100 - 200 + 0 ("abc") = 900.
        InOrder(sIt, "Totale Spese:", String.Format(New CultureInfo("it-IT"), "{0:C}", 900))
        ' In en-US, "1.234,50" is expected to count 0, since 1234.50 - 34.50 = 1200 already
        ' matches the expected total.
        Dim sUs = InCulture("en-US", Function() Pdf(Statement("1", 0, "$1,234.50", "-34.50", "1.234,50")))
        InOrder(sUs, "Totale Spese:", "$1,200.00")
    End Sub

    ''' <summary>
    ''' The 30-reservation statement fills two pages and the second statement takes a third, which
    ''' the page-count tests rely on.
    ''' </summary>
    Private Shared Function TwoStatements(ByVal prn As Object) As Object
        prn.ClearListValrolix()
        prn.AddObjEutotel(Statement("LIQ1", 30))
        prn.AddObjEutotel(Statement("LIQ2", 2, C(-5)))
        Return prn
    End Function

    <Fact>
    Public Sub PrintValrolix_PrintsEachStatementFromItsOwnPage()
        ' PrintedText clears the output folder, runs the job, and waits until the queue is empty
        ' before reading the PDF.
        Dim sPages = PrintedText(Sub() TwoStatements(NewPrinter()).PrintValrolix("", False, True)).Split(ChrW(12)).Where(Function(p) p.Trim <> "").ToList()
        Assert.Equal(3, sPages.Count)
        Assert.Contains("LIQ1", sPages(0))
        Assert.Contains("PR030", sPages(1))
        ' Checks that LIQ2 starts a new page instead of continuing on the page where LIQ1 ends.
        Assert.True(sPages(2).Contains("LIQ2") And Not sPages(1).Contains("LIQ2"))
        InOrder(sPages(2), "PR002", "Totale Spese:", "Totale", "Grazie")
    End Sub

    <Fact>
    Public Sub PrintValrolix_MovesALongFooterWithoutDrawingTheSummaryAgain()
        Dim prn = NewPrinter()
        Dim obj = Statement("LIQ1", 2)
        ' Thirty footer lines do not fit under the summary, so the whole footer moves to a second
        ' page.
        For i = 1 To 30 : obj.p_PiePagina.Add(New clsValrolix.PiePagina With {.sStr = "Nota " & i}) : Next
        prn.ClearListValrolix()
        prn.AddObjEutotel(obj)
        Dim sPages = PrintedText(Sub() prn.PrintValrolix("", False, False)).Split(ChrW(12)).Where(Function(p) p.Trim <> "").ToList()
        Assert.Equal(2, sPages.Count)
        ' Splitting on "Totale Da Liq" gives one more piece than there are occurrences, so {1, 0}
        ' means the summary is printed on the first page only.
        Assert.Equal({1, 0}, sPages.Select(Function(p) p.Split({"Totale Da Liq"}, StringSplitOptions.None).Length - 1))
        InOrder(sPages(1), "Grazie", "Nota 1", "Nota 30")
    End Sub

    <Fact>
    Public Sub PrintValrolixPDF_MovesALongFooterToTheNextPage()
        Dim obj = Statement("LIQ1", 2)
        For i = 1 To 50 : obj.p_PiePagina.Add(New clsValrolix.PiePagina With {.sStr = "Nota " & i}) : Next
        Dim sPages = Pdf(obj, False).Split(ChrW(12)).Where(Function(p) p.Trim <> "").ToList()
        Assert.Equal(2, sPages.Count)
        Assert.Equal({1, 0}, sPages.Select(Function(p) p.Split({"Totale Da Liq"}, StringSplitOptions.None).Length - 1))
        InOrder(sPages(1), "Grazie", "Nota 1", "Nota 50")
    End Sub

    <Fact>
    Public Sub PrintValrolix_PreviewShowsEveryPage()
        Dim iPages As Integer
        ' Answered closes the preview once it has finished building its pages and reports the page
        ' count by paging to the end.
        Answered(Sub() TwoStatements(NewPrinter()).PrintValrolix("", True), iPages)
        Assert.Equal(3, iPages)
    End Sub

    <Fact>
    Public Sub PrintValrolix_PrintsOnlyThePagesOfTheRange()
        ' Each tuple holds a page range, text that must be printed, and text that must not be
        ' printed, checked against the three pages of TwoStatements.
        For Each r In {({2, 3}, "PR030", "LIQ1"), ({3, 3}, "LIQ2", "PR030"), ({1, 1}, "LIQ1", "LIQ2")}
            Dim prn = TwoStatements(NewPrinter())
            prn.PrinterSettings.PrintRange = PrintRange.SomePages
            prn.PrinterSettings.FromPage = r.Item1(0)
            prn.PrinterSettings.ToPage = r.Item1(1)
            Dim sPages = PrintedText(Sub() prn.PrintValrolix("", False)).Split(ChrW(12)).Where(Function(p) p.Trim <> "").ToList()
            ' From 2 to 3 gives two pages; from 3 to 3 and from 1 to 1 give one page each.
            Assert.Equal(r.Item1(1) - r.Item1(0) + 1, sPages.Count)
            Assert.Contains(r.Item2, String.Join("", sPages))
            Assert.DoesNotContain(r.Item3, String.Join("", sPages))
        Next
    End Sub

    <Fact>
    Public Sub PrinterChoice_ByNameInAnyCaseDefaultOrKeptWithItsMessage()
        Dim prn = NewPrinter()
        ' The PDF queue is the system default printer in the test environment.
        Assert.Equal("PDF", prn.GetDefaultPrinter)
        ' A lowercase name still selects "PDF", and no message box appears.
        Assert.Empty(Answered(Sub() prn.ImpostaStampante("pdf")))
        Assert.Equal("PDF", prn.PrinterSettings.PrinterName)
        Assert.Empty(Answered(Sub() prn.ImpostaStampante("")))
        Assert.Equal("PDF", prn.PrinterSettings.PrinterName)
        ' An unknown name opens one message box and leaves the previous printer selected.
        Assert.StartsWith("Stampante non presente!", Answered(Sub() prn.ImpostaStampante("Nessuna")).Single)
        Assert.Equal("PDF", prn.PrinterSettings.PrinterName)
        Assert.StartsWith("Errore Stampante!", Answered(Sub() prn.ImpostaStampante("", True)).Single)
        ' A cancelled printer dialog leaves the printer as it was: the document keeps the settings the host sees.
        Dim sChosen As String = "x"
        Answered(Sub() sChosen = prn.sShowPrinterDialog())
        Assert.Equal("", sChosen)
        ' Reads the private PrintDocument by reflection to check that it shares the same
        ' PrinterSettings object the host gets.
        Dim doc As PrintDocument = GetType(clsPrinter).GetField("m_NetPrinter", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(prn)
        Assert.Same(prn.PrinterSettings, doc.PrinterSettings)
    End Sub

    <Fact>
    Public Sub PrinterArea_FollowsTheOrientationOnceMarkedStale()
        Dim prn = NewPrinter()
        Dim iW As Integer = prn.iGetPrinterWidth, iH As Integer = prn.iGetPrinterHeight
        Assert.True(iW > 0 And iW < iH)
        Dim doc As PrintDocument = GetType(clsPrinter).GetField("m_NetPrinter", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(prn)
        ' Changing orientation directly on the document does not change the reported width until a
        ' setting such as BorderMargin marks the area as stale.
        doc.DefaultPageSettings.Landscape = True
        Assert.Equal(iW, prn.iGetPrinterWidth)
        prn.BorderMargin = 10
        ' After the reset, width and height swap for landscape.
        Assert.Equal({iH, iW}, {prn.iGetPrinterWidth, prn.iGetPrinterHeight})
    End Sub

    <Fact>
    Public Sub ImpostaFont_GivesEachStyleCombination()
        Dim prn = NewPrinter()
        Dim pFont = GetType(clsPrinter).GetProperty("Font", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        ' The three low bits of i cover all eight bold / italic / underline combinations; for
        ' example, i = 5 is bold plus underline.
        For i = 0 To 7
            prn.ImpostaFont("Arial", 9, (i And 1) <> 0, (i And 2) <> 0, (i And 4) <> 0)
            Dim f As Font = pFont.GetValue(prn)
            Assert.Equal({(i And 1) <> 0, (i And 2) <> 0, (i And 4) <> 0, True}, {f.Bold, f.Italic, f.Underline, f.Size = 9})
        Next
        prn.ImpostaFont("Arial", 12)
        ' Leaving out the optional style flags gives a regular font, even after the last loop pass
        ' set all three.
        Assert.Equal(FontStyle.Regular, pFont.GetValue(prn).Style)
    End Sub

    <Fact>
    Public Sub Convert_RoundsUp()
        Dim prn = NewPrinter()
        ' Expected values are written in pairs with each call in the same position in the second
        ' array; negative input is included for the pixel-to-twips conversion.
        Assert.Equal({151, -150, 3, 1, 4, 38, 2, 10, 567, 171, 2, 10},
                     {prn.ConvertPXtoTwips(10), prn.ConvertPXtoTwips(-10), prn.ConvertPXtoMM(10), prn.ConvertPXtoMM(1),
                      prn.ConvertMMtoPX(1), prn.ConvertMMtoPX(10), prn.ConvertTwipsToMM(60), prn.ConvertTwipsToMM(567),
                      prn.ConvertMMtoTwips(10), prn.ConvertMMtoTwips(3), prn.ConvertTwipsToPX(16), prn.ConvertTwipsToPX(150)})
    End Sub

    <Fact>
    Public Sub ShowMessage_ProgressWindowReachedFromTheCallersThread()
        Dim prn = NewPrinter()
        ' A second run checks that the progress window opens again after it was closed.
        For Each iRun In {1, 2}
            prn.ShowMessage()
            Try
                prn.MessageMaxVal(3)
                For i = 1 To 3 : prn.MessageAddValue() : Next
                ' The window may appear from another thread, so the test polls for up to about 3
                ' seconds before reading it.
                For w = 1 To 300 : If Application.OpenForms.OfType(Of frmMessage).Any Then Exit For Else Threading.Thread.Sleep(10)
                Next
                Dim frm = Application.OpenForms.OfType(Of frmMessage).Single
                Assert.Equal({2, 3}, {frm.prBar.Value, frm.prBar.Maximum})
                Assert.StartsWith("Caricamento dati", frm.lblMessage.Text)
                prn.MessageClear()
                Assert.Equal(0, frm.prBar.Value)
            Finally
                ' CloseMessage runs in Finally so a failed assertion does not leave the window
                ' open for the next run or test.
                prn.CloseMessage()
            End Try
            ' Waits for the asynchronous close to finish before checking that no progress window
            ' is still open.
            Threading.Thread.Sleep(300)
            Assert.Empty(Application.OpenForms.OfType(Of frmMessage))
        Next
    End Sub

End Class
