Imports CodeArchitects.VB6Library.VB6Methods
Imports TdbGridNet

''' <summary>clsTdbGridNet on a form, as a program holds it, with griglie.ini beside the runner.</summary>
Public Class GridTests

    Private Shared Function NewGrid(sForm As String, Optional sTag As String = "grd") As clsTdbGridNet
        Dim frm As New Form With {.Name = sForm, .Width = 600, .Height = 300}
        Dim grd As New clsTdbGridNet With {.Tag = sTag, .Width = 500, .Height = 200}
        frm.Controls.Add(grd)
        Return grd
    End Function

    Private Shared Function Table() As DataTable
        Dim tb As New DataTable
        tb.Columns.Add("NOME", GetType(String))
        tb.Columns.Add("CITTA", GetType(String))
        tb.Columns.Add("ETA", GetType(Integer))
        tb.Rows.Add("Mario", "Roma", 40)
        tb.Rows.Add("Anna", "Milano", 35)
        Return tb
    End Function

    Private Shared Sub WriteIni(sText As String)
        IO.File.WriteAllText(Application.StartupPath & "/griglie.ini", sText)
    End Sub

    <Fact>
    Public Sub INICheckContainsGrid_FindsTheSectionByItsSettatoKey()
        Dim grd = NewGrid("frmIni")
        WriteIni("[ImpostazioniGraficaGriglia]" & vbCrLf & "Testo=0" & vbCrLf &
                 "[" & App6.EXEName & ".frmIni.grd]" & vbCrLf & "settato=-1" & vbCrLf &
                 "[" & App6.EXEName & ".FRMINI.OTHER]" & vbCrLf & "settato=-1" & vbCrLf &
                 "[" & App6.EXEName & ".frmIni.vuota]" & vbCrLf & "FontName=Arial" & vbCrLf)
        Assert.True(grd.INICheckContainsGrid())
        grd.Tag = "other"
        Assert.True(grd.INICheckContainsGrid())
        grd.Tag = "vuota"
        Assert.False(grd.INICheckContainsGrid())
        grd.Tag = "nessuna"
        Assert.False(grd.INICheckContainsGrid())
    End Sub

    <Fact>
    Public Sub GrdColAdd_AddsColumnsWithCaptionAndDataField()
        Dim grd = NewGrid("frmCols")
        grd.DataSource = Table()
        grd.GrdColAdd("Nome", "NOME", 10)
        grd.GrdColAdd("Città", CShort(1))
        Assert.Equal(2, grd.Columns.Count)
        Assert.Equal("Nome", grd.Columns(0).Caption)
        Assert.Equal("NOME", grd.Columns(0).DataField)
        Assert.Equal("Città", grd.Columns(1).Caption)
        Assert.Equal("CITTA", grd.Columns(1).DataField)
        Assert.Equal(CInt(grd.rConvertWidth(10)), grd.ColWidth(0))
    End Sub

End Class
