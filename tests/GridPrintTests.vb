Imports System.Drawing.Printing
Imports NPOI.HSSF.UserModel
Imports NPOI.SS.UserModel

''' <summary>A grid built through clsPrinter as its COM host builds it, printed, previewed, exported.</summary>
Public Class GridPrintTests

    Private Const OLE_RED As Integer = &HFF&
    Private Const OLE_YELLOW As Integer = &HFFFF&

    ''' <summary>
    ''' Two splits (a third of four wide notes with bWide), iRows bookings, a red cell on row 1 and
    ''' a yellow one on the last row, column footers.
    ''' </summary>
    Private Shared Function NewGrid(iRows As Integer, Optional bWide As Boolean = False, Optional bWrap As Boolean = False, Optional bLandscape As Boolean = False, Optional bAutoHeight As Boolean = False) As Object
        Dim prn As Object = New ValreVia.clsPrinter
        prn.ClearGrid()
        For Each s In {"Titolo", "Elenco prenotazioni", "Stagione 2024"} : prn.PrintGridHeaderRowTextAdd(s) : Next
        For Each s In {"Piede", "Uso interno"} : prn.PrintGridFooterRowTextAdd(s) : Next
        prn.SplitAdd("Prenotazione")
        prn.GridColAdd("Cliente", 160)
        prn.GridColAdd("Arrivo", 90, 0, 1, True, False, 2, False, False, "dd/mm/yyyy")
        prn.SplitAdd("Importi")
        prn.GridColAdd("Importo", 100, 0, 2, True, False, 2, False, False, "Currency")
        prn.GridColAdd("Sconto", 70, 0, 2, True, False, 2, False, False, "Percent")
        prn.GridColAdd("Codice", 60, 0, 0, False)
        If bWide Then
            prn.SplitAdd("Altro")
            For i = 1 To 4 : prn.GridColAdd("Nota " & i, 150) : Next
        End If
        prn.GridCaricaGrafica("", False, bWrap, bAutoHeight, bLandscape, &H808080, &HFFFFFF, &H804000, 0, &HF0F0F0, &HFFFFFF, "Arial", 9)
        prn.GridRowsAdd(iRows)
        For r = 0 To iRows - 1
            prn.GridCellValue(r, 0) = "Cliente " & (r + 1)
            prn.GridCellValue(r, 1) = New Date(2024, 7, 1).AddDays(r).ToString("d")
            prn.GridCellValue(r, 2) = CStr(100 + r * 10.5)
            prn.GridCellValue(r, 3) = CStr((r Mod 3) * 5)
            prn.GridCellValue(r, 4) = "C" & r
            For c = 5 To prn.GridColCount - 1 : prn.GridCellValue(r, c) = "nota" : Next
        Next
        prn.GridAddCellStyle(1, 0, OLE_RED, &HFFFFFF, "Arial", 14, True)
        prn.GridAddCellStyle(iRows - 1, 2, OLE_YELLOW)
        prn.GridFooterEnable(True)
        prn.GridFooterText(0, "Totale")
        prn.GridFooterText(2, "1234.5")
        Return prn
    End Function

    Private Shared Function PreviewPages(prn As Object) As Integer
        Dim iPages As Integer
        Answered(Sub() prn.PrintGrid(True), iPages)
        Return iPages
    End Function

    Private Shared Function Export(prn As Object, sFile As String, sSheet As String, bAppend As Boolean) As List(Of String)
        Return Answered(Sub() prn.ExportToExcel(sFile, sSheet, bAppend))
    End Function

    Private Shared Function ReadXls(sFile As String) As HSSFWorkbook
        Using fs As New IO.FileStream(sFile, IO.FileMode.Open, IO.FileAccess.Read)
            Return New HSSFWorkbook(fs)
        End Using
    End Function

    ''' <summary>The heights of the printed words, top to bottom, from the PDF just printed.</summary>
    Private Shared Function WordHeights(sWord As String) As List(Of Double)
        Dim sBox = Run("pdftotext", "-bbox """ & IO.Directory.GetFiles(OutDir)(0) & """ -")
        Return Text.RegularExpressions.Regex.Matches(sBox, "yMin=""([\d.]+)"" xMax=""[\d.]+"" yMax=""([\d.]+)"">" & sWord & "<").Cast(Of Text.RegularExpressions.Match) _
            .Select(Function(m) Val(m.Groups(2).Value) - Val(m.Groups(1).Value)).ToList()
    End Function

    <Fact>
    Public Sub PrintGrid_PrintsPageLinesCaptionsRowsAndTheCellStyleOnItsRow()
        Dim prn = NewGrid(12)
        Dim sText = PrintedText(Sub() prn.PrintGrid())
        Assert.Equal(1, sText.Count(Function(ch) ch = vbFormFeed))
        For Each s In {"Elenco prenotazioni", "Stagione 2024", "Uso interno", "Prenotazione", "Importi", "Cliente", "Arrivo", "Sconto",
                       "Cliente 1 ", "Cliente 12", Format(New Date(2024, 7, 12), "dd/MM/yyyy"), Format(215.5D, "c"), Format(0.1D, "p")}
            Assert.Contains(s, sText)
        Next
        ' the page lines are counted from the second one on
        Assert.DoesNotContain("Titolo", sText)
        Assert.DoesNotContain("Piede", sText)
        ' caption, rows 0, 1, 2: the 14 pt style of row 1 is on row 1
        Dim h = WordHeights("Cliente")
        Assert.True(h(2) > h(1) + 1 And h(2) > h(3) + 1, String.Join(" ", h))
    End Sub

    <Fact>
    Public Sub PrintGrid_Preview_GoesAcrossAndDownWrapsRecordsAndTurnsThePage()
        Assert.Equal(1, PreviewPages(NewGrid(40)))
        Assert.Equal(2, PreviewPages(NewGrid(60)))
        Assert.Equal(4, PreviewPages(NewGrid(60, bWide:=True)))
        ' each record on two lines: no pages across, more down
        Assert.Equal(3, PreviewPages(NewGrid(60, bWide:=True, bWrap:=True)))
        ' a landscape page is lower
        Assert.Equal(2, PreviewPages(NewGrid(40, bLandscape:=True)))
    End Sub

    <Fact>
    Public Sub PrintGrid_PrintsOnlyThePageRange()
        Dim prn = NewGrid(60, bWide:=True)
        prn.PrinterSettings.PrintRange = PrintRange.SomePages
        prn.PrinterSettings.FromPage = 2
        prn.PrinterSettings.ToPage = 3
        Dim sPages = PrintedText(Sub() prn.PrintGrid()).Split(vbFormFeed)
        ' page 2 is the notes of the first rows, page 3 the first columns of the last rows
        Assert.Equal(3, sPages.Length)
        Assert.Contains("Nota 4", sPages(0))
        Assert.DoesNotContain("Cliente", sPages(0))
        Assert.Contains("Cliente 60", sPages(1))
        Assert.DoesNotContain("Cliente 1 ", sPages(1))
        Assert.DoesNotContain("Nota", sPages(1))
    End Sub

    <Fact>
    Public Sub PrintGrid_WrappedRecordThatDoesNotFitGoesWholeToTheNextPage()
        ' each record on two lines, no column footers: 24 records fill a page, the 25th goes on
        Dim prn = NewGrid(25, bWide:=True, bWrap:=True)
        prn.GridFooterEnable(False)
        Dim sPages = PrintedText(Sub() prn.PrintGrid()).Split(vbFormFeed)
        Assert.Equal(2, sPages.Count(Function(p) p.Trim() <> ""))
        Assert.Contains("Cliente 25", sPages(1))
        Assert.DoesNotContain("Cliente 1 ", sPages(1))
    End Sub

    <Fact>
    Public Sub PrintGrid_RowTallerThanThePageHasAPageToItself()
        ' with the row height taken from the texts, a note of 80 lines is taller than a page,
        ' printed column by column and with each record on two lines
        For Each bWrap In {False, True}
            Dim prn = NewGrid(3, bWide:=bWrap, bWrap:=bWrap, bAutoHeight:=True)
            prn.GridCellValue(1, 0) = String.Join(vbCrLf, Enumerable.Range(1, 80).Select(Function(i) "riga " & i))
            Dim sPages = PrintedText(Sub() prn.PrintGrid()).Split(vbFormFeed).Where(Function(p) p.Trim() <> "").ToList()
            Assert.Equal(3, sPages.Count)
            Assert.Contains("Cliente 1 ", sPages(0))
            Assert.Contains("riga 1", sPages(1))
            Assert.DoesNotContain("Cliente 3", sPages(1))
            Assert.Contains("Cliente 3", sPages(2))
        Next
    End Sub

    Private Shared Function Rgb(wb As HSSFWorkbook, cell As ICell) As String
        Return String.Join(",", wb.GetCustomPalette().GetColor(cell.CellStyle.FillForegroundColor).GetTriplet())
    End Function

    <Fact>
    Public Sub ExportToExcel_WritesCaptionsEveryRowTypedCellsStylesAndFooter()
        Dim sFile = IO.Path.Combine(IO.Path.GetTempPath(), "grid5-new.xls")
        IO.File.Delete(sFile)
        Dim lst = Export(NewGrid(12), sFile, "Pren/2024", False)
        Assert.Contains(lst, Function(s) s.StartsWith("File Generato Correttamente!"))
        Dim sh = ReadXls(sFile).GetSheet("Pren_2024")
        Dim wb = CType(sh.Workbook, HSSFWorkbook)
        ' the hidden column is left out
        Assert.Equal({"Cliente", "Arrivo", "Importo", "Sconto"}, sh.GetRow(0).Cells.Select(Function(c) c.StringCellValue))
        ' captions, 12 rows (the last one too), footer
        Assert.Equal(13, sh.LastRowNum)
        Assert.Equal("Cliente 12", sh.GetRow(12).GetCell(0).StringCellValue)
        Dim r2 = sh.GetRow(2)
        Assert.Equal(New Date(2024, 7, 2), r2.GetCell(1).DateCellValue)
        Assert.Equal({110.5, 0.05}, {r2.GetCell(2).NumericCellValue, r2.GetCell(3).NumericCellValue})
        ' even and odd rows, the style of row 1 on row 1, the last row's style on the last row
        Assert.Equal({"240,240,240", "255,255,255", "255,0,0", "240,240,240"}, {Rgb(wb, sh.GetRow(1).GetCell(1)), Rgb(wb, r2.GetCell(1)), Rgb(wb, r2.GetCell(0)), Rgb(wb, sh.GetRow(3).GetCell(0))})
        Assert.Equal("255,255,0", Rgb(wb, sh.GetRow(12).GetCell(2)))
        ' a styled cell also takes its column's number format
        Assert.Equal(Globalization.CultureInfo.CurrentCulture.NumberFormat.CurrencySymbol & " #,##0.00", sh.GetRow(12).GetCell(2).CellStyle.GetDataFormatString())
        Assert.Equal(BorderStyle.Thin, r2.GetCell(1).CellStyle.BorderLeft)
        Assert.Equal({"Totale", "1234.5"}, {sh.GetRow(13).GetCell(0).StringCellValue, CStr(sh.GetRow(13).GetCell(2).NumericCellValue)})
    End Sub

    <Fact>
    Public Sub ExportToExcel_AppendReplacesItsSheetAndKeepsTheOthers_AMissingFolderWritesNothing()
        Dim sFile = IO.Path.Combine(IO.Path.GetTempPath(), "grid5-append.xls")
        IO.File.Delete(sFile)
        Export(NewGrid(3), sFile, "Luglio", True)
        Export(NewGrid(4), sFile, "Agosto", True)
        Export(NewGrid(5), sFile, "Luglio", True)
        Dim wb = ReadXls(sFile)
        Assert.Equal(2, wb.NumberOfSheets)
        Assert.Equal({5, 6}, {wb.GetSheet("Agosto").LastRowNum, wb.GetSheet("Luglio").LastRowNum})
        ' without append the file holds only the new sheet
        Export(NewGrid(3), sFile, "Settembre", False)
        Assert.Equal(1, ReadXls(sFile).NumberOfSheets)

        Dim sMissing = IO.Path.Combine(IO.Path.GetTempPath(), "grid5-none", "x.xls")
        Dim lst = Export(NewGrid(3), sMissing, "Luglio", False)
        Assert.Contains(lst, Function(s) s.StartsWith("Errore path di salvataggio!"))
        Assert.False(IO.File.Exists(sMissing))
    End Sub

    <Fact>
    Public Sub FormattedText_AndFormatXlsValue_ReadEachFormat_FindCellStyleReusesStyles()
        Dim prn = NewGrid(40)
        prn.GridCellValue(0, 0) = "7"
        prn.GridCellValue(0, 1) = "domani"
        prn.GridCellValue(0, 2) = "€ " & (1234.5D).ToString("N2")
        prn.GridCellValue(0, 3) = (12.5D).ToString() & " %"
        prn.GridCellValue(1, 2) = "molto"
        ' the same look on every row of the first column
        For r = 2 To 39 : prn.GridAddCellStyle(r, 0, OLE_YELLOW) : Next
        Dim sText = PrintedText(Sub() prn.PrintGrid())
        For Each s In {"domani", Format(1234.5D, "c"), Format(0.125D, "p")} : Assert.Contains(s, sText) : Next

        Dim sFile = IO.Path.Combine(IO.Path.GetTempPath(), "grid5-formats.xls")
        Export(prn, sFile, "Formati", False)
        Dim wb = ReadXls(sFile)
        Dim sh = wb.GetSheetAt(0)
        Dim r1 = sh.GetRow(1)
        Assert.Equal({7.0, 1234.5, 0.125}, {r1.GetCell(0).NumericCellValue, r1.GetCell(2).NumericCellValue, r1.GetCell(3).NumericCellValue})
        Assert.Equal({"domani", ""}, {r1.GetCell(1).StringCellValue, sh.GetRow(2).GetCell(2).StringCellValue})
        ' rows alike in look share one style
        Assert.Equal(sh.GetRow(10).GetCell(0).CellStyle.Index, sh.GetRow(30).GetCell(0).CellStyle.Index)
        Assert.True(wb.NumCellStyles < 50, CStr(wb.NumCellStyles))
    End Sub

End Class
