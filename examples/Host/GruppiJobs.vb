''' <summary>
''' Jobs "gruppi" and "gruppi-preview": the host makes its database (a SQLite file standing for the
''' .mdb, from stubs/schema.sql and gruppi.sql beside this file), sets the grid look the print uses
''' and prints or previews the group bookings. Optional arguments name the groups to print, each as
''' GROUP;ARRIVAL;DEPARTURE;TIPODA;CODE with the dates as dd/MM/yyyy.
''' </summary>
Module GruppiJobs

    Sub Gruppi(ByVal prn As Object, ByVal args As String())
        Dim sHost As String = IO.Path.GetFullPath(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../.."))
        Dim sDb As String = IO.Path.Combine(IO.Path.GetTempPath(), "valrevia-gruppi.mdb")

        IO.File.Delete(sDb)
        Dim p = Process.Start("sqlite3", """" & sDb & """ "".read '" & sHost & "/../../stubs/schema.sql'"" "".read '" & sHost & "/gruppi.sql'""")
        p.WaitForExit()

        prn.ClearGrid()
        ' Colours as OLE values (&HBBGGRR): grey dividers, white on dark blue headings, alternate rows.
        prn.GridCaricaGrafica("", False, False, False, False, &HC0C0C0, &HFFFFFF, &H804000, &H0, &HFFFFFF, &HF0F0F0, "Arial", 8)
        prn.ClearGroupsToPrint()
        For Each sGruppo As String In args.Skip(1)
            Dim arr() As String = sGruppo.Split(";"c)
            prn.AddGroupsToPrint(arr(0), arr(1), arr(2), arr(3), arr(4))
        Next
        prn.PrintGruppi(sDb, args(0) = "gruppi-preview")
        Console.WriteLine("gruppi: done")
    End Sub

End Module
