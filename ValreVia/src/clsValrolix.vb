''' <summary>
''' Estratto conto da stampare: intestazioni, prima riga, prenotazioni, spese e piè di pagina
''' </summary>
<ComClass(clsValrolix.ClassId, clsValrolix.InterfaceId, clsValrolix.EventsId)> _
Public Class clsValrolix

#Region "COM GUIDs"
    Public Const ClassId As String = "fdb4be80-7d64-4f9e-9fed-4fdff495edfa"
    Public Const InterfaceId As String = "30ccfacb-4c77-4ec3-a352-62fdc1c7a902"
    Public Const EventsId As String = "a9df7343-01b8-43c4-a92e-fea6d2efd251"
#End Region

    Public p_sUnderImage As String
    Public p_sIntestazioneLeft As String
    Public p_sIntestazioneRight As String
    Public p_sAppartamento As String
    Public p_EuroTableFirstRow As New FirstRow
    Public p_EuroPren As New List(Of clsValrolixPren)
    Public p_SpeseTrattenute As New List(Of clsValrolixSpese)
    Public p_PiePagina As New List(Of PiePagina)

    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>Liquidazione N°, Data e Stagione</summary>
    Public Class FirstRow
        Public p_sLiqNum As String
        Public p_sData As String
        Public p_sStagione As String
    End Class

    ''' <summary>Riga di piè di pagina</summary>
    Public Class PiePagina
        Public sStr As String
        Public bBold As Boolean
        Public bItalic As Boolean
    End Class

End Class
