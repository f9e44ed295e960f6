''' <summary>
''' Anteprima di stampa dei documenti del clsPrinter
''' </summary>
Public Class clsCustomPrintPreview
    Inherits PrintPreviewDialog

    Public Sub New(ByVal obPrinter As clsPrinter)
        MyBase.New()
        Text = "Anteprima di stampa"
    End Sub

End Class
