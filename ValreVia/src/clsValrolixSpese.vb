''' <summary>
''' Classe di spese da stampare
''' </summary>
''' <remarks></remarks>
<ComClass(clsValrolixSpese.ClassId, clsValrolixSpese.InterfaceId, clsValrolixSpese.EventsId)> _
Public Class clsValrolixSpese

#Region "COM GUIDs"
    ''' <summary>
    ''' ComClass takes these three constants as the class, interface and events identities that COM
    ''' clients see, so they must stay fixed once the class is registered.
    ''' </summary>
    Public Const ClassId As String = "2ab05f19-7209-4372-881c-462e0fea1562"
    Public Const InterfaceId As String = "eaf88aff-405a-4afe-8511-df48f286e9e4"
    Public Const EventsId As String = "57845a3d-5f7a-4882-9345-d020d79e0fe2"
#End Region

    Public p_sData As String
    Public p_sTipoDes As String
    Public p_sAmmontare As String

    ''' <summary>
    ''' COM can only create a class that has a public parameterless constructor.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Each of these three subs only stores its argument in the matching public field, so calling
    ''' one is the same as assigning that field.
    ''' </summary>
    Public Sub sData(ByVal sStr As String)
        p_sData = sStr
    End Sub

    Public Sub sTipoDes(ByVal sStr As String)
        p_sTipoDes = sStr
    End Sub

    Public Sub sAmmontare(ByVal sStr As String)
        p_sAmmontare = sStr
    End Sub

End Class
