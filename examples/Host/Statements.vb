''' <summary>
''' Estratti conto (clsValrolix) come li prepara il programma ospite: su PDF, alla stampante o in
''' anteprima.
''' </summary>
Module Statements

    ''' <summary>Host pdf FILE.pdf [LOGO] [RESERVATIONS]: one statement written as PDF.</summary>
    Sub StatementToPdf(ByVal prn As Object, ByVal args As String())
        ' The fourth argument sets how many reservation lines the statement gets; without it there
        ' are 3.
        Dim iPren As Integer = If(args.Length > 3, CInt(args(3)), 3)
        ' Logo(args, 2) reads the third argument, so an empty string there still draws the default
        ' logo.
        prn.PrintValrolixPDF(args(1), NewStatement("1/2024", iPren), True, Logo(args, 2))
        Console.WriteLine("PDF written: " & args(1))
    End Sub

    ''' <summary>Host print|preview [LOGO]: two statements in one job, to the default printer or to the preview.</summary>
    Sub StatementsToPrinter(ByVal prn As Object, ByVal args As String())
        prn.ClearListValrolix()
        prn.AddObjEutotel(NewStatement("1/2024", 3))
        prn.AddObjEutotel(NewStatement("2/2024", 2))
        ' The logo comes from args(1), and the job name decides between preview and printer.
        prn.PrintValrolix(Logo(args, 1), args(0) = "preview", True)
        Console.WriteLine("printed on " & prn.GetDefaultPrinter)
    End Sub

    ''' <summary>The logo given, or a small one drawn here into the temp folder.</summary>
    Private Function Logo(ByVal args As String(), ByVal i As Integer) As String
        ' An empty argument counts as missing and falls through to drawing the default logo.
        If args.Length > i AndAlso args(i) <> "" Then Return args(i)
        ' The path is fixed, so each call overwrites the same file in the temp folder.
        Dim sPath As String = IO.Path.Combine(IO.Path.GetTempPath(), "valrevia-logo.png")
        ' The image is saved inside the Using block, before the bitmap and its Graphics are
        ' disposed.
        Using bmp As New Bitmap(72, 72), g As Graphics = Graphics.FromImage(bmp)
            g.Clear(Color.White)
            g.FillEllipse(Brushes.SteelBlue, 4, 4, 64, 64)
            ' At 20 points, the text drawn at (14, 20) falls inside the 64-pixel circle drawn at
            ' (4, 4).
            g.DrawString("VR", New Font("Arial", 20, FontStyle.Bold), Brushes.White, 14, 20)
            bmp.Save(sPath, Imaging.ImageFormat.Png)
        End Using
        Return sPath
    End Function

    Private Function NewStatement(ByVal sLiqNum As String, ByVal iPren As Integer) As ValreVia.clsValrolix
        Dim obj As New ValreVia.clsValrolix
        obj.p_sUnderImage = "Valrolix Srl - Gestione Appartamenti"
        obj.p_sIntestazioneLeft = "Sig. Mario Rossi" & vbCrLf & "Via Roma 1" & vbCrLf & "00100 Roma"
        obj.p_sIntestazioneRight = "Valrolix Srl" & vbCrLf & "P.IVA 01234567890"
        obj.p_sAppartamento = "Appartamento Mare 12"
        obj.p_EuroTableFirstRow.p_sLiqNum = sLiqNum
        obj.p_EuroTableFirstRow.p_sData = "31/12/2024"
        obj.p_EuroTableFirstRow.p_sStagione = "Estate 2024"
        ' Mod binds tighter than +, so the day is 1 + (i Mod 9). For example, i = 1 gives
        ' 02/07/2024 and i = 9 gives 01/07/2024.
        For i As Integer = 1 To iPren
            Dim pren As New ValreVia.clsValrolixPren
            pren.p_sPren = "PR" & i.ToString("000")
            pren.p_sCheckInDate = "0" & (1 + i Mod 9) & "/07/2024"
            ' "C" formats with the current culture, so the currency text depends on the machine's
            ' regional settings.
            pren.p_sAffitto = (1000).ToString("C")
            pren.p_sCommissione = (200).ToString("C")
            pren.p_sAffittoNetto = (800).ToString("C")
            obj.p_EuroPren.Add(pren)
        Next
        Dim spesa As New ValreVia.clsValrolixSpese
        spesa.sData("15/07/2024") : spesa.sTipoDes("Pulizie finali") : spesa.sAmmontare((-150).ToString("C"))
        obj.p_SpeseTrattenute.Add(spesa)
        ' A new instance is needed here, because the first expense is already in the list and
        ' reusing it would change that entry too.
        spesa = New ValreVia.clsValrolixSpese
        spesa.sData("20/07/2024") : spesa.sTipoDes("Rimborso utenze") : spesa.sAmmontare((50).ToString("C"))
        obj.p_SpeseTrattenute.Add(spesa)
        obj.p_PiePagina.Add(New ValreVia.clsValrolix.PiePagina With {.sStr = "Grazie per la collaborazione", .bBold = True})
        obj.p_PiePagina.Add(New ValreVia.clsValrolix.PiePagina With {.sStr = "Valrolix Srl", .bItalic = True})
        Return obj
    End Function

End Module
