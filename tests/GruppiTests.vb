Imports ValreVia

''' <summary>
''' Group bookings read from the host's database (a SQLite file standing for the .mdb, made from
''' stubs/schema.sql and the SQL text here) and printed or previewed by clsPrinter.
''' </summary>
Public Class GruppiTests

    ' modDati keeps the first path given for its connection, so every test writes the same file.
    Private Shared ReadOnly DbPath As String = IO.Path.Combine(IO.Path.GetTempPath(), "valrevia-gruppi-test.mdb")

    ' Two bookings of a company group (two periods) and two of an agency group (package price).
    Private Const DATI As String =
        "INSERT INTO CAMERE VALUES (1,'Doppia'),(2,'Tripla');" &
        "INSERT INTO DESCRIZ_DATI VALUES (1,'Mezza pensione'),(2,'Pensione completa');" &
        "INSERT INTO DITTE_AGENZIE VALUES (5,50,'Rossi Viaggi','D'),(0,3,'Agenzia Sole','A');" &
        "INSERT INTO SCHEDE (GRUPPO_APPART,DATA_A_GEN,DATA_P_GEN,COD_CAMERA,TRATT_GIORN,CODICE_DITTA,COD_LIST_AGE,N_VOUCHER,N_CAMERA,PERSONE_INT,PACCHETTO,DAL_1,RETTA_1,LISTINO_1,DAL_2,RETTA_2) VALUES" &
        " ('ROSSI','2024-08-01 00:00:00','2024-08-08 00:00:00',1,1,5,NULL,'V-101','101',2,0,'2024-08-01 00:00:00',50,NULL,'2024-08-05 00:00:00',60)," &
        " ('ROSSI','2024-08-01 00:00:00','2024-08-08 00:00:00',2,2,5,NULL,'V-101','102',3,0,'2024-08-01 00:00:00',70,NULL,'2024-08-05 00:00:00',80)," &
        " ('GITA','2024-09-10 00:00:00','2024-09-13 00:00:00',2,2,NULL,3,'A-7','201',3,1,'2024-09-10 00:00:00',300,320,NULL,NULL)," &
        " ('GITA','2024-09-10 00:00:00','2024-09-13 00:00:00',2,2,NULL,3,'A-7','202',4,1,'2024-09-10 00:00:00',300,NULL,NULL,NULL);"

    ' One group of 60 rooms: rows 1-59 at 50, room 60 at 77, on four pages (two column bands, twice).
    Private Const GRANDE As String =
        "INSERT INTO CAMERE VALUES (1,'Doppia'); INSERT INTO DESCRIZ_DATI VALUES (1,'BB');" &
        "WITH RECURSIVE n(i) AS (SELECT 1 UNION ALL SELECT i+1 FROM n WHERE i<60) " &
        "INSERT INTO SCHEDE (GRUPPO_APPART,DATA_A_GEN,DATA_P_GEN,COD_CAMERA,TRATT_GIORN,N_CAMERA,PERSONE_INT,PACCHETTO,DAL_1,RETTA_1) " &
        "SELECT 'GRANDE','2024-08-01 00:00:00','2024-08-03 00:00:00',1,1,'R'||i,2,0,'2024-08-01 00:00:00',iif(i=60,77,50) FROM n;"

    Private Shared Sub MakeDb(ByVal sSql As String)
        Dim sSqlFile As String = DbPath & ".sql"
        IO.File.Delete(DbPath)
        IO.File.WriteAllText(sSqlFile, sSql)
        Run("sqlite3", """" & DbPath & """ "".read '" & IO.Path.GetDirectoryName(GetType(GruppiTests).Assembly.Location) & "/../../../../stubs/schema.sql'"" "".read '" & sSqlFile & "'""")
    End Sub

    ''' <summary>The printer as the host drives it: grid look first, then the groups.</summary>
    Private Shared Function NewPrinter() As Object
        Dim prn As Object = CreateObject("ValreVia.clsPrinter")
        prn.ClearGrid()
        prn.GridCaricaGrafica("", False, False, False, False, &HC0C0C0, &HFFFFFF, &H804000, 0, &HFFFFFF, &HF0F0F0, "Arial", 8)
        Return prn
    End Function

    <Fact>
    Public Sub PrintGruppi_PrintsAndPreviewsEachGroupWithHeadingRowsAndStayTotals()
        MakeDb(DATI)
        Dim prn = NewPrinter()
        Dim sText = PrintedText(Sub() prn.PrintGruppi(DbPath))
        Assert.Contains("Gruppo:GITA", sText)
        ' The heading names the agency or the company (the page's text runs into the column captions).
        Assert.Contains("Agenzia:", sText)
        Assert.Contains("Agenzia Sole", sText)
        Assert.Contains("A-7", sText)
        Assert.Contains("Gruppo:ROSSI", sText)
        Assert.Contains("Ditta: Rossi Viaggi", sText)
        Assert.Contains("Pensione completa", sText)
        ' 4 x 50 + 3 x 60 and 4 x 70 + 3 x 80; a package price is not multiplied by the nights.
        Assert.Contains(Format(380D, "C"), sText)
        Assert.Contains(Format(520D, "C"), sText)
        Assert.Contains(Format(300D, "C"), sText)
        ' Listino 1 is printed: one GITA room has it, the other has none.
        Assert.Contains(Format(320D, "C"), sText)
        ' The same printer again, previewed: per group a page of the base columns, then one of its
        ' Listino/Retta columns and the total; each group once.
        Dim iPages As Integer
        Answered(Sub() prn.PrintGruppi(DbPath, True), iPages)
        Assert.Equal(4, iPages)
    End Sub

    <Fact>
    Public Sub AddGroupsToPrint_PreviewsOnlyTheGroupsNamed_NoneMatchingGivesItsMessage()
        MakeDb(DATI)
        Dim prn = NewPrinter()
        Dim iPages As Integer
        prn.AddGroupsToPrint("ROSSI", "01/08/2024", "08/08/2024", "D", "5")
        Answered(Sub() prn.PrintGruppi(DbPath, True), iPages)
        Assert.Equal(2, iPages)
        prn.ClearGroupsToPrint()
        prn.AddGroupsToPrint("ROSSI", "02/08/2024", "08/08/2024", "D", "5")
        Dim lstClosed = Answered(Sub() prn.PrintGruppi(DbPath, True), iPages)
        ' The message, and no preview of every group after it.
        Assert.Contains("Attenzione!: OK", lstClosed)
        Assert.Equal(-1, iPages)
    End Sub

    <Fact>
    Public Sub PrintGruppi_RowsGoOnToTheNextPageWithEveryColumn()
        MakeDb(GRANDE)
        Dim prn = NewPrinter()
        Dim sText = PrintedText(Sub() prn.PrintGruppi(DbPath))
        ' The last page: the Retta and Tot Soggiorno columns of the rows after the break.
        Dim sUltima = sText.Split(vbFormFeed).Last(Function(p) p.Trim() <> "")
        Assert.Contains("Retta 1", sUltima)
        Assert.Contains(Format(77D, "C"), sUltima)
        Assert.Contains(Format(154D, "C"), sUltima)
    End Sub

    ''' <summary>The printed pages of a range, and where the first page's group heading stands.</summary>
    Private Shared Function PrintedRange(ByVal iFrom As Integer, ByVal iTo As Integer, ByRef dHeadingY As Double) As List(Of String)
        Dim prn = NewPrinter()
        prn.PrinterSettings.PrintRange = Drawing.Printing.PrintRange.SomePages
        prn.PrinterSettings.FromPage = iFrom
        prn.PrinterSettings.ToPage = iTo
        Dim sPages = PrintedText(Sub() prn.PrintGruppi(DbPath)).Split(vbFormFeed).Where(Function(p) p.Trim() <> "").ToList()
        Dim sBox = Run("pdftotext", "-bbox """ & IO.Directory.GetFiles(OutDir)(0) & """ -")
        dHeadingY = Val(Text.RegularExpressions.Regex.Match(sBox, "yMin=""([\d.]+)""[^>]*>Gruppo:").Groups(1).Value)
        Return sPages
    End Function

    <Fact>
    Public Sub PrintGruppi_PrintsOnlyThePagesOfTheRange()
        ' GITA on pages 1-2 and ROSSI on pages 3-4: each group's base columns, then its Listino/Retta
        ' columns and its total.
        MakeDb(DATI)
        Dim dFirstY, dY As Double
        Dim sPages = PrintedRange(1, 4, dFirstY)
        Assert.Equal(4, sPages.Count)
        Assert.Contains("Gruppo:ROSSI", sPages(2))
        sPages = PrintedRange(3, 4, dY)
        Assert.Equal(2, sPages.Count)
        Assert.Contains("Gruppo:ROSSI", sPages(0))
        Assert.DoesNotContain("GITA", String.Join("", sPages))
        ' the headings laid out on the pages left out move nothing on the pages printed
        Assert.Equal(dFirstY, dY)
        ' a group running on from page 2 to pages 3 and 4
        MakeDb(GRANDE)
        sPages = PrintedRange(2, 4, dY)
        Assert.Equal(3, sPages.Count)
        Assert.Contains(Format(77D, "C"), sPages(2))
    End Sub

    Private Shared Function Carica(ByVal sArr As String, ByVal sPar As String, ByVal sGruppo As String, Optional ByRef tbGruppi As DataTable = Nothing, Optional ByRef dicDit As Dictionary(Of String, String) = Nothing, Optional ByRef dicAge As Dictionary(Of String, String) = Nothing) As DataTable
        Dim tbSchede As New DataTable
        tbGruppi = New DataTable
        modDati.AddDbConn(modDati.DBH2000, DbPath)
        Assert.True(modDati.CaricaDatiStampaGruppi(sArr, sPar, sGruppo, tbSchede, tbGruppi, dicDit, dicAge))
        Return tbSchede
    End Function

    <Fact>
    Public Sub CaricaDatiStampaGruppi_FiltersBookings_ListsEveryGroupWithAgencyBeforeCompany()
        MakeDb(DATI & "INSERT INTO SCHEDE (GRUPPO_APPART,DATA_A_GEN,DATA_P_GEN,COD_CAMERA,TRATT_GIORN,CODICE_DITTA,COD_LIST_AGE,N_CAMERA) VALUES" &
               " ('MISTO','2024-08-01 00:00:00','2024-08-08 00:00:00',1,1,5,3,'301'),('SOLI','2024-08-01 00:00:00','2024-08-03 00:00:00',1,1,NULL,NULL,'302');")
        Dim tbGruppi As DataTable = Nothing, dicDit As Dictionary(Of String, String) = Nothing, dicAge As Dictionary(Of String, String) = Nothing
        Dim Camere = Function(tb As DataTable) String.Join(",", tb.Rows.Cast(Of DataRow).Select(Function(r) r("N_CAMERA")))
        Assert.Equal("101,102,301,302", Camere(Carica("2024-08-01", "", "")))
        Assert.Equal("101,102,301", Camere(Carica("", "2024-08-08", "")))
        Assert.Equal("201,202", Camere(Carica("", "", "GITA")))
        Assert.Equal("101,102", Camere(Carica("2024-08-01", "2024-08-08", "ROSSI", tbGruppi, dicDit, dicAge)))
        ' The group list ignores the filters; an agency code goes before a company code.
        Assert.Equal({"GITA A 3 A-7", "MISTO A 3 ", "ROSSI D 5 V-101", "SOLI   "},
                     tbGruppi.Rows.Cast(Of DataRow).Select(Function(r) r("GRUPPO_APPART") & " " & r("TIPODA") & " " & r("COD_DIT_AGE").ToString() & " " & r("N_VOUCHER").ToString()))
        Assert.Equal("ROSSI 01/08/2024 08/08/2024", tbGruppi.Rows(2)("TITOLO"))
        Assert.Equal("Rossi Viaggi", dicDit("5"))
        Assert.Equal("Agenzia Sole", dicAge("3"))
    End Sub

    <Fact>
    Public Sub cCalcolaPreventivo_EachPeriodToTheNext_TheLastToDeparture_ASameDayPeriodIsOneDay()
        ' A: 18 periods of 10, one a day from 01/08, the last running to departure on 21/08 (3 days).
        Dim sCampi = String.Join("", Enumerable.Range(1, 18).Select(Function(i) ",DAL_" & i & ",RETTA_" & i))
        Dim sValori = String.Join("", Enumerable.Range(1, 18).Select(Function(i) ",'2024-08-" & i.ToString("00") & " 00:00:00',10"))
        MakeDb("INSERT INTO CAMERE VALUES (1,'Doppia'); INSERT INTO DESCRIZ_DATI VALUES (1,'BB');" &
               "INSERT INTO SCHEDE (GRUPPO_APPART,DATA_A_GEN,DATA_P_GEN,COD_CAMERA,TRATT_GIORN,PACCHETTO" & sCampi & ") VALUES" &
               " ('A','2024-08-01 00:00:00','2024-08-21 00:00:00',1,1,0" & sValori & ");" &
               "INSERT INTO SCHEDE (GRUPPO_APPART,DATA_A_GEN,DATA_P_GEN,COD_CAMERA,TRATT_GIORN,PACCHETTO,DAL_1,RETTA_1) VALUES" &
               " ('B','2024-08-01 00:00:00','2024-08-01 00:00:00',1,1,0,'2024-08-01 00:00:00',10);")
        Dim tb = Carica("", "", "")
        Assert.Equal(17 * 10D + 3 * 10D, modDati.cCalcolaPreventivo(tb.Rows(0)))
        Assert.Equal(10D, modDati.cCalcolaPreventivo(tb.Rows(1)))
    End Sub

    <Fact>
    Public Sub cCampoValuta_KeepsCentsAndLargeAmounts_NullIsZero()
        Assert.Equal({12.5D, 40000D, 0D}, {modDati.cCampoValuta(12.5D), modDati.cCampoValuta(40000), modDati.cCampoValuta(DBNull.Value)})
    End Sub

End Class
