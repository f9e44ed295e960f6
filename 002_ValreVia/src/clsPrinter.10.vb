Imports System.Drawing.Printing
Imports C1.Win.C1TrueDBGrid
Imports TdbGridNet
Imports System.Data.OleDb
Imports PdfSharp
Imports PdfSharp.Drawing
Imports PdfSharp.Pdf

Partial Public Class clsPrinter
#Region "Enum"
    ''' <summary>
    ''' The numeric values are part of the public, COM-visible surface, so clients that pass the
    ''' numbers keep working only if the values stay as they are.
    ''' </summary>
    Public Enum AlignHorzEnum
        Near = 0
        Center = 1
        Far = 2
    End Enum

    ''' <summary>
    ''' The values are explicit, so reordering the members does not change what a caller's number
    ''' means.
    ''' </summary>
    Public Enum PresentationEnum
        CheckBox = 0
        ComboBox = 1
        Normal = 2
        RadioButton = 3
        SortedComboBox = 4
    End Enum

    Private Enum CELLTYPE
        Title
        AllBorder
        LRBorder
        BottomCell
        Totali
        TataleSpese
    End Enum

    Private Enum BORDERSTYLE
        STYLETOP
        STYLEONLYMID
        STYLEBOT
    End Enum

    ''' <summary>
    ''' Numbering starts at 1, so the EVEN styles run 1 to 8, the ODD styles 9 to 16, and EVENMID
    ''' and ODDMID are 17 and 18.
    ''' </summary>
    Private Enum CELLDEFAULTSTYLE
        EVENLEFT = 1
        EVENTOPLEFT
        EVENTOP
        EVENTOPRIGTH
        EVENRIGHT
        EVENBOTRIGHT
        EVENBOT
        EVENBOTLEFT
        ODDLEFT
        ODDTOPLEFT
        ODDTOP
        ODDTOPRIGTH
        ODDRIGHT
        ODDBOTRIGHT
        ODDBOT
        ODDBOTLEFT
        EVENMID
        ODDMID
    End Enum

#End Region


#Region "Delegate"

    ''' <summary>
    ''' These signatures match frmMessage.prBarAdd, prBarClear and prBarSetMaxVal, so they can wrap
    ''' those methods.
    ''' </summary>
    Public Delegate Sub DelCloseMessage()
    Public Delegate Sub DelMessageAddValue()
    Public Delegate Sub DelMessageClear()
    Public Delegate Sub DelMessageMaxVal(ByVal iMax As Integer)

#End Region

#Region "Function Printer"

#End Region

End Class

''' <summary>
''' Classe di spese da stampare
''' </summary>
''' <remarks></remarks>
<ComClass(clsValrolixSpese.ClassId, clsValrolixSpese.InterfaceId, clsValrolixSpese.EventsId)> _
Public Class clsValrolixSpese

#Region "COM GUIDs"
    ''' <summary>
    ''' COM clients bind to these GUIDs, so changing any of them breaks existing registrations.
    ''' </summary>
    Public Const ClassId As String = "2ab05f19-7209-4372-881c-462e0fea1562"
    Public Const InterfaceId As String = "eaf88aff-405a-4afe-8511-df48f286e9e4"
    Public Const EventsId As String = "57845a3d-5f7a-4882-9345-d020d79e0fe2"
#End Region

    Public p_sData As String
    Public p_sTipoDes As String
    Public p_sAmmontare As String

    ''' <summary>
    ''' COM can only create the class through a public constructor with no parameters.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Values are stored as given, with no date or amount conversion.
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
