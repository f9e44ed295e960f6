''' <summary>
''' Classe di prenotazioni da stampare
''' </summary>
<ComClass(clsValrolixPren.ClassId, clsValrolixPren.InterfaceId, clsValrolixPren.EventsId)> _
Public Class clsValrolixPren

#Region "COM GUIDs"
    ''' <summary>
    ''' COM clients bind to these three GUIDs, so changing any of them breaks existing
    ''' registrations.
    ''' </summary>
    Public Const ClassId As String = "096a1370-ae60-42e3-b545-481b25ecf5a5"
    Public Const InterfaceId As String = "3b743cfe-73ac-4e8f-b7d6-986749f9a386"
    Public Const EventsId As String = "910c7f55-8e21-419f-affa-66b612be1969"
#End Region

    Public p_sPren As String
    Public p_sCheckInDate As String
    ''' <summary>
    ''' Amounts are plain strings, and this class neither validates nor converts them.
    ''' </summary>
    Public p_sAffitto As String
    Public p_sCommissione As String
    Public p_sAffittoNetto As String

    ''' <summary>
    ''' COM clients can create instances only through this public parameterless constructor.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

End Class
