''' <summary>
''' Grid jobs of the example host: a bookings grid built through clsPrinter's COM surface, its
''' input made here in code, then printed, previewed or exported to an .xls file.
'''   Host grid-print [ROWS] [wide] [wrap] [landscape] [pages FROM TO]
'''   Host grid-preview [ROWS] [wide] [wrap] [landscape]
'''   Host grid-export FILE [SHEET] [append]
''' </summary>
Module GridJobs

    ''' <summary>OLE colours, as a COM host passes them (&HBBGGRR).</summary>
    Public Const OLE_RED As Integer = &HFF&
    Public Const OLE_WHITE As Integer = &HFFFFFF
    Public Const OLE_YELLOW As Integer = &HFFFF&

    ''' <summary>
    ''' Builds the grid: page header and footer lines, two splits of columns (a third with
    ''' "wide"), ROWS bookings, a red cell on row 1, a yellow one on the last row, column footers.
    ''' </summary>
    Public Sub BuildGrid(ByVal prn As Object, ByVal iRows As Integer, ByVal lstOpt As List(Of String))
        prn.ClearGrid()
        ' The printer skips the first line of each list, as the host's first line is its title.
        prn.PrintGridHeaderRowTextAdd("Prenotazioni")
        prn.PrintGridHeaderRowTextAdd("Hotel Valrolix - Elenco prenotazioni")
        prn.PrintGridHeaderRowTextAdd("Stagione 2024")
        prn.PrintGridFooterRowTextAdd("Piede")
        prn.PrintGridFooterRowTextAdd("Documento ad uso interno")

        prn.SplitAdd("Prenotazione")
        prn.GridColAdd("Cliente", 160)
        prn.GridColAdd("Arrivo", 90, 0, 1, True, False, 2, False, False, "dd/mm/yyyy")
        prn.GridColAdd("Notti", 50, 0, 2)
        prn.SplitAdd("Importi")
        prn.GridColAdd("Importo", 100, 0, 2, True, False, 2, False, False, "Currency")
        prn.GridColAdd("Sconto", 70, 0, 2, True, False, 2, False, False, "Percent")
        prn.GridColAdd("Codice", 60, 0, 0, False)
        If lstOpt.Contains("wide") Then
            prn.SplitAdd("Altro")
            For i As Integer = 1 To 4
                prn.GridColAdd("Nota " & i, 150)
            Next
        End If
        prn.GridCaricaGrafica("", False, lstOpt.Contains("wrap"), False, lstOpt.Contains("landscape"),
                              &H808080, OLE_WHITE, &H804000, 0, &HF0F0F0, OLE_WHITE, "Arial", 9)

        prn.GridRowsAdd(iRows)
        Dim cTotale As Decimal = 0
        For r As Integer = 0 To iRows - 1
            prn.GridCellValue(r, 0) = "Cliente " & (r + 1)
            prn.GridCellValue(r, 1) = New Date(2024, 7, 1).AddDays(r).ToString("d")
            prn.GridCellValue(r, 2) = CStr(r Mod 7 + 1)
            prn.GridCellValue(r, 3) = CStr(100 + r * 10.5)
            prn.GridCellValue(r, 4) = CStr((r Mod 3) * 5)
            prn.GridCellValue(r, 5) = "C" & r
            For c As Integer = 6 To prn.GridColCount - 1
                prn.GridCellValue(r, c) = "nota " & (c - 5) & " riga " & (r + 1)
            Next
            cTotale += CDec(100 + r * 10.5)
        Next
        prn.GridAddCellStyle(1, 0, OLE_RED, OLE_WHITE)
        prn.GridAddCellStyle(iRows - 1, 3, OLE_YELLOW)
        prn.GridFooterEnable(True)
        prn.GridFooterText(0, "Totale")
        prn.GridFooterText(3, CStr(cTotale))
    End Sub

    Public Sub GridPrint(ByVal prn As Object, ByVal args As String(), ByVal bPreview As Boolean)
        Dim lstOpt As List(Of String) = args.Skip(1).ToList()
        Dim iRows As Integer = 12
        If lstOpt.Count > 0 AndAlso IsNumeric(lstOpt(0)) Then iRows = CInt(lstOpt(0))
        BuildGrid(prn, iRows, lstOpt)
        Dim iPages As Integer = lstOpt.IndexOf("pages")
        If iPages > -1 Then
            prn.PrinterSettings.PrintRange = Drawing.Printing.PrintRange.SomePages
            prn.PrinterSettings.FromPage = CInt(lstOpt(iPages + 1))
            prn.PrinterSettings.ToPage = CInt(lstOpt(iPages + 2))
        End If
        If bPreview Then Console.WriteLine("The preview opens; close it to end.")
        prn.PrintGrid(bPreview)
        Console.WriteLine("Grid of " & prn.GridRowCount & " rows and " & prn.GridColCount & " columns " & If(bPreview, "previewed", "sent to the printer"))
    End Sub

    Public Sub GridExport(ByVal prn As Object, ByVal args As String())
        BuildGrid(prn, 12, New List(Of String))
        Dim sFile As String = IO.Path.GetFullPath(args(1))
        Console.WriteLine("Exporting to " & sFile & "; a box tells how it went.")
        prn.ExportToExcel(sFile, If(args.Length > 2, args(2), "Prenotazioni"), args.Contains("append"))
        Console.WriteLine(If(IO.File.Exists(sFile), sFile & ": " & New IO.FileInfo(sFile).Length & " bytes", "no file written"))
    End Sub

End Module
