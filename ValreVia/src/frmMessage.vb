''' <summary>
''' Form con barra avanzamento
''' </summary>
''' <remarks></remarks>
Public Class frmMessage

    Private m_sMessage As String

    Public Sub New(ByVal sMessage As String)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        m_sMessage = sMessage

    End Sub

    ''' <summary>
    ''' The label exists only after InitializeComponent, so the text is applied here and not in the
    ''' constructor.
    ''' </summary>
    Private Sub frmMessage_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        lblMessage.Text = m_sMessage
    End Sub

    Private Sub frmMessage_Shown() Handles Me.Shown
        Me.Activate()
    End Sub

    ''' <summary>
    ''' Imposta valore massimo della barra
    ''' </summary>
    ''' <param name="iVal"></param>
    ''' <remarks></remarks>
    Public Sub prBarSetMaxVal(ByVal iVal As Integer)
        ' A Maximum lower than the current Value pulls Value down to the new Maximum.
        prBar.Maximum = iVal
    End Sub

    ''' <summary>
    ''' Somma 1 alla barra di avenzamento
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub prBarAdd()
        ' The bar stops one step short of Maximum, so prBarAdd alone never fills it.
        If (prBar.Value + 1) < prBar.Maximum Then
            prBar.Value = prBar.Value + 1
        End If
    End Sub

    ''' <summary>
    ''' Svuota valore barra
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub prBarClear()
        prBar.Value = 0
    End Sub

End Class
