Imports System.Drawing.Printing

''' <summary>
''' What a person sees of a job: the text of the PDF that the printer stand-in (cups-pdf) wrote,
''' and the preview window's pages. Modal boxes are closed as a person would close them.
''' </summary>
Public Module Printed

    Public ReadOnly OutDir As String = If(Environment.GetEnvironmentVariable("PDF_OUT"), "/tmp/valrevia-pdf")

    ''' <summary>Runs a job that prints, waits for the queue and gives the printed PDF's text.</summary>
    Public Function PrintedText(ByVal job As Action) As String
        For Each f In IO.Directory.GetFiles(OutDir) : IO.File.Delete(f) : Next
        job()
        Dim t0 = Now
        Do While (IO.Directory.GetFiles(OutDir).Length = 0 Or Run("lpstat", "-o") <> "") And (Now - t0).TotalSeconds < 30
            Threading.Thread.Sleep(100)
        Loop
        Threading.Thread.Sleep(300)
        Return String.Join(vbFormFeed, IO.Directory.GetFiles(OutDir).Select(Function(f) PdfText(f)))
    End Function

    ''' <summary>The text of a PDF file, page by page (form feeds between pages).</summary>
    Public Function PdfText(ByVal sPath As String) As String
        Return Run("pdftotext", "-layout """ & sPath & """ -")
    End Function

    Public Function Run(ByVal sExe As String, ByVal sArgs As String) As String
        Dim p = Process.Start(New ProcessStartInfo(sExe, sArgs) With {.UseShellExecute = False, .RedirectStandardOutput = True})
        Dim s = p.StandardOutput.ReadToEnd()
        p.WaitForExit()
        Return s
    End Function

    ''' <summary>
    ''' Runs a job that opens a modal window (a preview or a message box) and closes each window
    ''' it opens after it has shown; gives the titles of the windows closed and, for a preview,
    ''' its page count.
    ''' </summary>
    Public Function Answered(ByVal job As Action, Optional ByRef iPreviewPages As Integer = -1) As List(Of String)
        Dim lstClosed As New List(Of String)
        Dim iPages As Integer = -1
        Dim tmr As New Timer With {.Interval = 500}
        AddHandler tmr.Tick, Sub()
                                 ' While a preview is still making its pages (its StartPage is not yet held to them) it and its "Printing" box stay open.
                                 Dim bMaking = Application.OpenForms.OfType(Of PrintPreviewDialog).Any(Function(d) PreviewPages(d) > 1000000)
                                 For Each frm As Form In Application.OpenForms.Cast(Of Form).ToList()
                                     If bMaking AndAlso (TypeOf frm Is PrintPreviewDialog Or frm.Text = "Printing") Then Continue For
                                     If TypeOf frm Is PrintPreviewDialog Then iPages = PreviewPages(CType(frm, PrintPreviewDialog))
                                     lstClosed.Add(frm.Text & ": " & String.Join(" ", frm.Controls.Cast(Of Control).Select(Function(c) c.Text)))
                                     frm.Close()
                                 Next
                             End Sub
        tmr.Start()
        job()
        tmr.Stop()
        iPreviewPages = iPages
        Return lstClosed
    End Function

    ''' <summary>The pages a preview shows, read the way a person would: by paging to the end.</summary>
    Private Function PreviewPages(ByVal dlg As PrintPreviewDialog) As Integer
        dlg.PrintPreviewControl.StartPage = Integer.MaxValue / 2
        Return dlg.PrintPreviewControl.StartPage + 1
    End Function

End Module
