''' <summary>
''' Example: a form with a clsTdbGridNet bound to a small DataTable. On load the grid takes its
''' look and layout from griglie.ini beside the program (the defaults the first time), on close
''' it saves them there, so a second start shows the layout the first one left.
''' Usage: GridForm [FIELD=WIDTH ...]: sets a column's width in pixels after loading; 0 hides it.
''' </summary>
Public Class frmGrid
    Inherits Form

    Private m_grd As New TdbGridNet.clsTdbGridNet With {.Tag = "grd", .Dock = DockStyle.Fill}

    Public Sub New()
        Name = "frmGrid"
        Text = "clsTdbGridNet"
        Width = 480
        Height = 180
        Controls.Add(m_grd)
    End Sub

    Private Sub frmGrid_Load(sender As Object, e As EventArgs) Handles Me.Load
        Dim tb As New DataTable
        tb.Columns.Add("NOME", GetType(String))
        tb.Columns.Add("CITTA", GetType(String))
        tb.Columns.Add("ETA", GetType(Integer))
        tb.Rows.Add("Mario Rossi", "Roma", 40)
        tb.Rows.Add("Anna Bianchi", "Milano", 35)
        tb.Rows.Add("Luca Verdi", "Napoli", 28)
        m_grd.DataSource = tb
        m_grd.GrdColAdd("Nome", "NOME", 14)
        m_grd.GrdColAdd("Città", "CITTA", 10)
        m_grd.GrdColAdd("Età", CShort(2), 4, Alignment:=C1.Win.C1TrueDBGrid.AlignHorzEnum.Far)
        m_grd.CaricaGraficaSettaggiGriglia()
        For Each sArg As String In Environment.GetCommandLineArgs().Skip(1)
            Dim iWidth As Integer = CInt(sArg.Split("="c)(1))
            m_grd.ColVisible(sArg.Split("="c)(0)) = iWidth > 0
            If iWidth > 0 Then m_grd.ColWidth(sArg.Split("="c)(0)) = iWidth
        Next
    End Sub

    Private Sub frmGrid_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        m_grd.INISaveGrid(False)
    End Sub

    <STAThread>
    Public Shared Sub Main()
        Application.Run(New frmGrid)
    End Sub

End Class
