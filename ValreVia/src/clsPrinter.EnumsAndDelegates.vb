' Declares clsPrinter's nested enums for alignment, presentation, cell type, border and default
' cell style, plus four progress-message delegates; no printing logic is defined here.
Imports System.Drawing.Printing
Imports C1.Win.C1TrueDBGrid
Imports TdbGridNet
Imports System.Data.OleDb
Imports PdfSharp
Imports PdfSharp.Drawing
Imports PdfSharp.Pdf

Partial Public Class clsPrinter
#Region "Enum"
    Public Enum AlignHorzEnum
        Near = 0
        Center = 1
        Far = 2
    End Enum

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
    ''' Numbering starts at 1, so EVENLEFT is 1, ODDLEFT 9 (EVENLEFT plus 8), ODDBOTLEFT 16, EVENMID
    ''' 17 and ODDMID 18; no member is 0.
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
    ''' Signatures match frmMessage: DelMessageMaxVal takes a maximum like prBarSetMaxVal, while
    ''' DelMessageAddValue and DelMessageClear are parameterless like prBarAdd and prBarClear.
    ''' </summary>
    Public Delegate Sub DelCloseMessage()
    Public Delegate Sub DelMessageAddValue()
    Public Delegate Sub DelMessageClear()
    Public Delegate Sub DelMessageMaxVal(ByVal iMax As Integer)

#End Region

#Region "Function Printer"

#End Region

End Class

