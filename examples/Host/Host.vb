''' <summary>
''' Example host: plays the part of the program that drives ValreVia.clsPrinter over COM. It makes
''' the printer with CreateObject, as the COM host does, and calls it late bound.
''' Usage: Host JOB [ARGS...]; the jobs are listed below.
''' </summary>
Module Host

    Sub Main(ByVal args As String())
        Dim prn As Object = CreateObject("ValreVia.clsPrinter")
        Select Case If(args.Length > 0, args(0), "")
            Case "pdf" : StatementToPdf(prn, args)
            Case "print", "preview" : StatementsToPrinter(prn, args)
            Case "gruppi", "gruppi-preview" : Gruppi(prn, args)
            Case "grid-print", "grid-preview" : GridPrint(prn, args, args(0) = "grid-preview")
            Case "grid-export" : GridExport(prn, args)
            Case Else
                Console.WriteLine("usage: Host JOB [ARGS]")
        End Select
    End Sub

End Module
