''' <summary>
''' Extends the C1 TrueDBGrid with helpers that add and format columns, keep per-column style
''' overrides, and save each grid's layout to an INI file and load it back. The column adders and
''' GridColFormat set up the split 0 display column of a column. They also record whole-column back
''' color, fore color and font overrides in p_lstCellStyle. CaricaGraficaSettaggiGriglia reads
''' colors from a shared section of the INI file. When INISaveGrid has already written this grid's
''' own section, it also restores the font, print flags and the order, visibility and widths of the
''' columns. The section name is built from the executable name, the parent control's Name and the
''' grid's Tag, so Parent and Tag have to be set before any load or save. Many column accessors work
''' on split 0 and pick columns by their index in Columns.
''' </summary>
Public Class clsTdbGridNet
    Inherits C1.Win.C1TrueDBGrid.C1TrueDBGrid

    ''' <summary>
    ''' Path of the INI file that holds every grid layout, in the startup folder.
    ''' INICheckContainsGrid and INISaveGrid pass this path explicitly. The other readers call
    ''' inistring with no file argument, and inistring builds its own path in the same folder.
    ''' </summary>
    Public p_sIniGriglie As String = Application.StartupPath & "\griglie.ini"
    ''' <summary>
    ''' Applied by INISetColumnsGrid to each column that ends up visible after loading; that routine
    ''' always turns resizing off for hidden columns.
    ''' </summary>
    Public p_bAllowColSizing As Boolean = True
    ''' <summary>
    ''' Loaded from the RicalcolaColCarat key and written back by INISaveGrid. When it is set and
    ''' p_OLDFont is not Nothing, INISaveGrid rescales every column width by new font size over old
    ''' font size before saving it.
    ''' </summary>
    Public p_bLarghezzaColCar As Boolean
    ''' <summary>
    ''' Font the grid had before a font change. This class only reads it, in INISaveGrid, so a
    ''' caller must assign it for the width rescale to take place.
    ''' </summary>
    Public p_OLDFont As System.Drawing.Font
    ''' <summary>
    ''' Set by INISetColumnsGrid to this grid's section name; the INI readers rebuild the same name
    ''' on their own instead of reading this field.
    ''' </summary>
    Public p_sSezioneGrigliaIni As String
    ''' <summary>
    ''' The printer name and the four print flags below are loaded by INIImpostaStampante and
    ''' written back by INISaveGrid; inside this class they are only stored, not used to print.
    ''' </summary>
    Public p_sNomeStampante As String
    Public p_bSfondoBianco As Boolean
    Public p_bStampaColonnePiuRighe As Boolean
    Public p_bAltezzaRigheAuto As Boolean
    Public p_bLandscape As Boolean
    ''' <summary>
    ''' Colors filled by CaricaGraficaSettaggiGriglia from the shared ImpostazioniGraficaGriglia
    ''' section, each converted from an OLE color number with ColorTranslator.FromOle.
    ''' </summary>
    Public p_GridDivederColor As Color
    Public p_GridHeaderTextColor As Color
    Public p_GridHeaderTextBackColor As Color
    Public p_GridTextColor As Color
    Public p_EvenRowColor As Color
    Public p_OddRowColor As Color
    ''' <summary>
    ''' Style overrides keyed by a row index and a column index, kept up to date through the
    ''' LstCellChange methods. A row index of -1 marks a whole-column entry, and that is the only
    ''' kind the column adders create.
    ''' </summary>
    Public p_lstCellStyle As New List(Of clsGridCellStyle)

    Private m_obGrdSettings As clsGrdSettings
    ''' <summary>
    ''' ANSI profile read: copies the key's value, or lpDefault when the key is absent, into the
    ''' preallocated lpReturnedString buffer and returns the number of characters copied.
    ''' </summary>
    Public Declare Function GetPrivateProfileString Lib "kernel32" Alias "GetPrivateProfileStringA" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpDefault As String, ByVal lpReturnedString As String, ByVal nSize As Int32, ByVal lpFileName As String) As Int32
    ''' <summary>
    ''' ANSI profile write: creates the file, section or key when needed. The value is marshaled as
    ''' a null-terminated ANSI string.
    ''' </summary>
    Public Declare Function WritePrivateProfileString Lib "kernel32" Alias "WritePrivateProfileStringA" (ByVal lpApplicationName As String, ByVal lpKeyName As String, <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.LPStr)> ByVal lpString As String, ByVal lpFileName As String) As Int32

    ''' <summary>
    ''' Gives each grid instance its own empty list of style overrides.
    ''' </summary>
    Public Sub New()
        p_lstCellStyle = New List(Of clsGridCellStyle)
    End Sub

    ''' <summary>
    ''' Fits the visible columns of split 0 to the grid. It first scales the normal columns by one
    ''' common factor so that they fill the free width, which keeps their proportions when the grid
    ''' is enlarged and then reduced again. It then trims columns until no horizontal scroll bar is
    ''' shown. Button columns keep their width in the scaling step.
    ''' </summary>
    Public Sub FillSizeGrid()

        ' quando ingrandisco la griglia e la ristringo non ha mantenuto la proporzione corretta 
        ' delle colonne nel riportarla a dimensioni inferiori.
        ' in questo modo si rispetta la % delle colonne

        ' la larghezza delle colonne visibili
        Dim iVisibleSize As Long = 0
        ' la larghezza delle colonne pulsante
        Dim iButtonSize As Long = 0
        Dim iIndex As Integer = 0
        Dim iNewWidth As Long

        ' First pass: adds up the widths of the visible columns, kept apart for normal and button
        ' columns. Hidden columns count in neither sum.
        For iIndex = 0 To Splits(0).DisplayColumns.Count - 1
            If Splits(0).DisplayColumns(iIndex).Visible = True Then
                If Splits(0).DisplayColumns(iIndex).Button = False Then
                    iVisibleSize = iVisibleSize + Splits(0).DisplayColumns(iIndex).Width
                Else
                    iButtonSize = iButtonSize + Splits(0).DisplayColumns(iIndex).Width
                End If
            End If
        Next

        ' se la somma delle colonne è minore della larghezza della griglia la modifico
        ' in maniera proporzionale
        ' tolgo la larghezza della colonna pulsante

        If (iVisibleSize + iButtonSize) < Width Then
            ' tra Width e (iVisibleSize +iButtonSize) c'è lo stesso
            ' valore che c'è tra iNewWidth e iVisibleSize
            iNewWidth = Width - iButtonSize
            ' The vertical scroll bar takes space inside Width, so its width is removed from the
            ' room the normal columns may fill.
            If VScrollBar.Visible = True Then
                iNewWidth = iNewWidth - VScrollBar.Width
            End If

            For iIndex = 0 To Splits(0).DisplayColumns.Count - 1
                If Splits(0).DisplayColumns(iIndex).Visible = True And Splits(0).DisplayColumns(iIndex).Button = False Then
                    ' Each normal visible column becomes Width × iNewWidth / iVisibleSize, so
                    ' together they add up to iNewWidth apart from rounding on assignment.
                    Splits(0).DisplayColumns(iIndex).Width = Splits(0).DisplayColumns(iIndex).Width * (iNewWidth / iVisibleSize)
                End If
            Next
        End If

        ' Starts one before column 0 so that the first increment inside the loop lands on column
        ' 0.
        iIndex = -1
        Dim iZeroWidthCount As Integer = 0

        ' Shrinks the columns one pixel at a time, round robin, until the horizontal scroll bar
        ' disappears. Hidden and button columns are included in the rotation. A column stops at
        ' width 0, and the loop also ends once a whole round finds every column at 0.
        Do While Me.HScrollBar.Visible = True And iZeroWidthCount < Splits(0).DisplayColumns.Count
            iIndex = iIndex + 1
            ' Wraps from the last column back to the first, which gives the round-robin order.
            If iIndex > Splits(0).DisplayColumns.Count - 1 Then iIndex = 0
            If Splits(0).DisplayColumns(iIndex).Width > 0 Then
                Splits(0).DisplayColumns(iIndex).Width = Splits(0).DisplayColumns(iIndex).Width - 1
                ' Because the count restarts after every successful shrink, a single column still
                ' wider than 0 keeps the loop running.
                iZeroWidthCount = 0
            Else
                iZeroWidthCount = iZeroWidthCount + 1
            End If
        Loop

    End Sub

    ''' <summary>
    ''' Appends an image-button column and returns its index through iIndex. The caption is X when
    ''' none is given. The button is always drawn, with the picture and no text, and the column is
    ''' never narrower than the picture.
    ''' </summary>
    Public Sub GridButtonCancAdd(ByRef iIndex As Short, ByRef Pic As Image, Optional ByVal sCaption As String = "", Optional sDataField As String = "")
        Dim oCol As C1.Win.C1TrueDBGrid.C1DataColumn
        oCol = New C1.Win.C1TrueDBGrid.C1DataColumn

        If sCaption = "" Then
            oCol.Caption = "X"
        Else
            oCol.Caption = sCaption
        End If
        oCol.DataField = sDataField
        oCol.ButtonPicture = Pic

        Columns.Add(oCol)
        ' The new column is the last one in Columns, so Count - 1 is its index.
        iIndex = Columns.Count - 1
        With Splits(0).DisplayColumns(oCol)
            .Button = True
            .ButtonAlways = True
            .ButtonText = False
            .Visible = True
            .Style.HorizontalAlignment = C1.Win.C1TrueDBGrid.AlignHorzEnum.Center

            ' AutoSize fits the column to its content first, and the picture width is then a lower
            ' bound. For example, an autosized width of 12 with a 16-pixel picture gives 16.
            .AutoSize()
            If .Width < Pic.Width Then .Width = Pic.Width

        End With

    End Sub

    ''' <summary>
    ''' Aggiunge colonne in griglia
    ''' </summary>
    ''' <param name="sColumn">intestazione colonna</param>
    ''' <param name="sDataField">nome campo in query</param>
    ''' <param name="iWidth">larghezza in caratteri</param>
    ''' <param name="iSize">Dimensioni max campo nel database</param>
    ''' <param name="Alignment">allineamento colonna</param>
    ''' <param name="sEditMask">maschera inserimento</param>
    ''' <remarks></remarks>
    Public Sub GrdColAdd(ByVal sColumn As String, Optional ByVal sDataField As String = "", Optional ByVal iWidth As Integer = Nothing,
                         Optional iSize As Integer = 0,
                         Optional Alignment As C1.Win.C1TrueDBGrid.AlignHorzEnum = C1.Win.C1TrueDBGrid.AlignHorzEnum.Near,
                         Optional ByVal sEditMask As String = "", Optional ByVal bVisible As Boolean = True, Optional bLocked As Boolean = False,
                         Optional ByVal lPresentation As C1.Win.C1TrueDBGrid.PresentationEnum = C1.Win.C1TrueDBGrid.PresentationEnum.Normal,
                         Optional ByVal bFetchCellStyleColumn As Boolean = False, Optional sTag As String = "", Optional bTranslate As Boolean = False,
                         Optional bValidate As Boolean = False, Optional bButton As Boolean = False, Optional bButtonText As Boolean = False,
                         Optional ByVal bOwnerDraw As Boolean = False, Optional sNumberFormat As String = "",
                         Optional clrFooterBackColor As System.Nullable(Of Color) = Nothing,
                         Optional iColDividerStyle As Integer = -1, Optional clrDividerColor As System.Nullable(Of Color) = Nothing,
                         Optional clrBackColor As System.Nullable(Of Color) = Nothing, Optional bBold As Boolean = False, Optional sFontFamily As String = "", Optional siFontSize As Single = -1,
                         Optional bAllowSizing As Boolean = True, Optional clrForeColor As System.Nullable(Of Color) = Nothing,
                         Optional clrFooterForeColor As System.Nullable(Of Color) = Nothing)

        ' Builds a data column bound by field name, adds it to Columns, then sets up its display
        ' column in split 0. iWidth counts characters and rConvertWidth turns it into pixels; 0 or
        ' an omitted value means AutoSize. Nullable colors are applied only when given, and back
        ' and fore colors are also stored as whole-column entries in p_lstCellStyle.
        Dim oCol As C1.Win.C1TrueDBGrid.C1DataColumn

        oCol = New C1.Win.C1TrueDBGrid.C1DataColumn

        oCol.DataField = sDataField
        oCol.Caption = sColumn

        ' With iSize 0 or negative, DataWidth keeps its default.
        If iSize > 0 Then
            oCol.DataWidth = iSize
        End If

        oCol.ValueItems.Presentation = lPresentation
        oCol.ValueItems.Translate = bTranslate
        oCol.ValueItems.Validate = bValidate
        ' An empty mask, tag or number format leaves the column's own value as it was.
        If sEditMask <> "" Then
            oCol.EditMask = sEditMask
        End If
        If Not sTag = "" Then oCol.Tag = sTag

        If sNumberFormat <> "" Then oCol.NumberFormat = sNumberFormat

        ' The column has to be in Columns before Splits(0).DisplayColumns(oCol) can return its
        ' display column, so every display setting comes after this line.
        Me.Columns.Add(oCol)
        With Splits(0).DisplayColumns(oCol)
            ' A ComboBox presentation always gets an always-shown drop-down button restricted to
            ' the list, whatever bButton says.
            If lPresentation = C1.Win.C1TrueDBGrid.PresentationEnum.ComboBox Then
                .Button = True
                .DropDownList = True
                .ButtonAlways = True
            Else
                .Button = bButton
                .ButtonAlways = bButton
            End If
            ' Example: iWidth 10 sets the width to the measured pixel width of ten L characters in
            ' the grid's current font. The value is fixed at this moment, so a font set later does
            ' not resize the column.
            If iWidth > 0 Then
                .Width = rConvertWidth(iWidth)
            Else
                .AutoSize()
            End If
            .Visible = bVisible
            .Style.HorizontalAlignment = Alignment
            .Locked = bLocked
            .FetchStyle = bFetchCellStyleColumn
            .OwnerDraw = bOwnerDraw
            .ButtonText = bButtonText

            ' Nothing means the caller gave no color, and the footer style keeps its current
            ' value.
            If clrFooterBackColor IsNot Nothing Then
                .FooterStyle.BackColor = clrFooterBackColor
            End If
            If clrFooterForeColor IsNot Nothing Then
                .FooterStyle.ForeColor = clrFooterForeColor
            End If

            ' -1 stands for "not given" for the divider style; any other number is assigned to the
            ' divider style as it is.
            If iColDividerStyle <> -1 Then
                .ColumnDivider.Style = iColDividerStyle
            End If

            If clrDividerColor IsNot Nothing Then
                .ColumnDivider.Color = clrDividerColor
            End If

            If clrBackColor IsNot Nothing Then
                .Style.BackColor = clrBackColor
                ' The override is stored at row -1 and at this column's index in Columns, so it
                ' describes the whole column.
                Me.LstCellChangeBackcolor(clrBackColor, -1, Me.ColIndex(oCol))
            End If

            If clrForeColor IsNot Nothing Then
                .Style.ForeColor = clrForeColor
                Me.LstCellChangeForeColore(clrForeColor, -1, Me.ColIndex(oCol))
            End If

            ' SetColFont always runs. With no family, no bold and no size it returns an equal copy
            ' of the current font and records nothing in the style list.
            .Style.Font = Me.SetColFont(.Style.Font, Me.ColIndex(oCol), bBold, sFontFamily, siFontSize)

            .AllowSizing = bAllowSizing

        End With

        oCol = Nothing

    End Sub

    ''' <summary>
    ''' Aggiunge colonne in griglia
    ''' </summary>
    ''' <param name="sColumn">intestazione colonna</param>
    ''' <param name="iColDataField">indice del campo in query, si utilizza il nome del campo in query</param>
    ''' <param name="iWidth">larghezza in caratteri</param>
    ''' <param name="iSize">Dimensioni max campo nel database</param>
    ''' <param name="Alignment">allineamento colonna</param>
    ''' <param name="sFormat">Restituisce oppure imposta l'oggetto Format che determina la presentazione dei valori di campo in un FORMAT_TEMPLATE.</param>
    ''' <param name="sTag">Per salvare nel Tag la/e tabella/e di riferimento</param>
    ''' <remarks></remarks>
    Public Sub GrdColAdd(ByVal sColumn As String, ByVal iColDataField As Short, Optional ByVal iWidth As Integer = Nothing, Optional iSize As Integer = 0, Optional Alignment As C1.Win.C1TrueDBGrid.AlignHorzEnum = C1.Win.C1TrueDBGrid.AlignHorzEnum.Near, Optional ByVal sFormat As String = "", Optional ByVal bVisible As Boolean = True, Optional bLocked As Boolean = False, Optional ByVal lPresentation As C1.Win.C1TrueDBGrid.PresentationEnum = C1.Win.C1TrueDBGrid.PresentationEnum.Normal, Optional ByVal bFetchCellStyleColumn As Boolean = False, Optional sTag As String = "", Optional bTranslate As Boolean = False, Optional bValidate As Boolean = False, Optional bButton As Boolean = False, Optional bButtonText As Boolean = False, Optional ByVal bOwnerDraw As Boolean = False, Optional sNumberFormat As String = "", Optional clrFooterBackColor As System.Nullable(Of Color) = Nothing, Optional iColDividerStyle As Integer = -1, Optional clrDividerColor As System.Nullable(Of Color) = Nothing, Optional clrBackColor As System.Nullable(Of Color) = Nothing, Optional bBold As Boolean = False, Optional sFontFamily As String = "", Optional siFontSize As Single = -1, Optional bAllowSizing As Boolean = True, Optional clrForeColor As System.Nullable(Of Color) = Nothing, Optional clrFooterForeColor As System.Nullable(Of Color) = Nothing)

        ' This overload takes the grid's DataSource as a DataTable, so the grid must already be
        ' bound to a DataTable before it is called.
        Dim oTable As DataTable = Me.DataSource
        Dim oCol As C1.Win.C1TrueDBGrid.C1DataColumn

        oCol = New C1.Win.C1TrueDBGrid.C1DataColumn

        ' iColDataField selects the table column whose name becomes the DataField. For example,
        ' with table columns ID and NAME, 1 binds the new column to NAME.
        oCol.DataField = oTable.Columns(iColDataField).ColumnName
        oCol.Caption = sColumn
        If iSize > 0 Then
            oCol.DataWidth = iSize
        End If
        oCol.ValueItems.Presentation = lPresentation
        oCol.ValueItems.Translate = bTranslate
        oCol.ValueItems.Validate = bValidate
        If Not sTag = "" Then oCol.Tag = sTag

        If sNumberFormat <> "" Then oCol.NumberFormat = sNumberFormat


        Me.Columns.Add(oCol)

        ' The display settings follow the same rules as the overload that takes a field name,
        ' including widths in characters and the whole-column style records.
        With Splits(0).DisplayColumns(oCol)

            If lPresentation = C1.Win.C1TrueDBGrid.PresentationEnum.ComboBox Then
                .Button = True
                .DropDownList = True
                .ButtonAlways = True
            Else
                .Button = bButton
                .ButtonAlways = bButton
            End If

            If iWidth > 0 Then
                .Width = rConvertWidth(iWidth)
            Else
                .AutoSize()
            End If
            .Visible = bVisible
            .Style.HorizontalAlignment = Alignment
            .Locked = bLocked
            .FetchStyle = bFetchCellStyleColumn
            .OwnerDraw = bOwnerDraw
            .ButtonText = bButtonText
            If clrFooterBackColor IsNot Nothing Then
                .FooterStyle.BackColor = clrFooterBackColor
            End If
            If clrFooterForeColor IsNot Nothing Then
                .FooterStyle.ForeColor = clrFooterForeColor
            End If

            If iColDividerStyle <> -1 Then
                .ColumnDivider.Style = iColDividerStyle
            End If

            If clrDividerColor IsNot Nothing Then
                .ColumnDivider.Color = clrDividerColor
            End If

            If clrBackColor IsNot Nothing Then
                .Style.BackColor = clrBackColor
                ' As in the other overload, the color is recorded at row -1 under the column's
                ' index in Columns.
                Me.LstCellChangeBackcolor(clrBackColor, -1, Me.ColIndex(oCol))
            End If

            If clrForeColor IsNot Nothing Then
                .Style.ForeColor = clrForeColor
                Me.LstCellChangeForeColore(clrForeColor, -1, Me.ColIndex(oCol))
            End If

            .Style.Font = Me.SetColFont(.Style.Font, Me.ColIndex(oCol), bBold, sFontFamily, siFontSize)

            .AllowSizing = bAllowSizing

        End With

        oCol = Nothing

    End Sub

    ''' <summary>Usato per aggiungere una colonna dichiarata a disegno in griglia</summary>
    Public Sub GrdColAddCOM(ByVal sColumn As String, Optional ByVal iWidth As Integer = Nothing, Optional iSize As Integer = 0, Optional Alignment As C1.Win.C1TrueDBGrid.AlignHorzEnum = C1.Win.C1TrueDBGrid.AlignHorzEnum.Near, Optional ByVal bVisible As Boolean = True, Optional bLocked As Boolean = False, Optional ByVal lPresentation As C1.Win.C1TrueDBGrid.PresentationEnum = C1.Win.C1TrueDBGrid.PresentationEnum.Normal, Optional bButton As Boolean = False, Optional bButtonText As Boolean = False, Optional sNumberFormat As String = "",
                            Optional iFooterBackColor As Integer = &H80000005, Optional iColDividerStyle As Integer = -1,
                            Optional iDividerColor As Integer = &H80000005, Optional iBackColor As Integer = &H80000005, Optional bBold As Boolean = False, Optional sFontFamily As String = "", Optional siFontSize As Single = -1, Optional iForeColor As Integer = &H80000005, Optional iFooterForeColor As Integer = &H80000005)
        ' Adds an unbound column, with no DataField, set up through integer arguments. Unlike
        ' GrdColAdd, iWidth is used directly as pixels, and colors arrive as OLE color integers
        ' converted with ColorTranslator.FromOle.
        Dim oCol As C1.Win.C1TrueDBGrid.C1DataColumn

        oCol = New C1.Win.C1TrueDBGrid.C1DataColumn

        oCol.Caption = sColumn
        If iSize > 0 Then
            oCol.DataWidth = iSize
        End If
        oCol.ValueItems.Presentation = lPresentation

        If sNumberFormat <> "" Then oCol.NumberFormat = sNumberFormat

        Me.Columns.Add(oCol)

        ' Formats the new column in split 0, as the other adders do: ColWidth, ColVisible and the
        ' other column properties read split 0, whichever split the column is counted in.
        With Splits(0).DisplayColumns(oCol)

            If lPresentation = C1.Win.C1TrueDBGrid.PresentationEnum.ComboBox Then
                .Button = True
                .DropDownList = True
                .ButtonAlways = True
            Else
                .Button = bButton
                .ButtonAlways = bButton
            End If

            ' No rConvertWidth here: 80 means 80 pixels, not 80 characters.
            If iWidth > 0 Then
                .Width = iWidth
            Else
                .AutoSize()
            End If
            .Visible = bVisible
            .Style.HorizontalAlignment = Alignment
            .Locked = bLocked
            .ButtonText = bButtonText
            ' The default value of the color parameters stands for "not given", so a color is
            ' applied only when the caller passes another value. A color equal to that value
            ' cannot be set through these arguments.
            If iFooterBackColor <> &H80000005 Then
                .FooterStyle.BackColor = ColorTranslator.FromOle(iFooterBackColor)
            End If

            If iFooterForeColor <> &H80000005 Then
                .FooterStyle.ForeColor = ColorTranslator.FromOle(iFooterForeColor)
            End If

            If iColDividerStyle <> -1 Then
                .ColumnDivider.Style = iColDividerStyle
            End If

            If iDividerColor <> &H80000005 Then
                .ColumnDivider.Color = ColorTranslator.FromOle(iDividerColor)
            End If

            If iBackColor <> &H80000005 Then
                .Style.BackColor = ColorTranslator.FromOle(iBackColor)
                ' The converted color is also stored as a whole-column entry, keyed by the
                ' column's index in Columns, as in GrdColAdd.
                Me.LstCellChangeBackcolor(ColorTranslator.FromOle(iBackColor), -1, Me.ColIndex(oCol))
            End If

            If iForeColor <> &H80000005 Then
                .Style.ForeColor = ColorTranslator.FromOle(iForeColor)
                Me.LstCellChangeForeColore(ColorTranslator.FromOle(iForeColor), -1, Me.ColIndex(oCol))
            End If

            ' The font arguments follow SetColFont's rules. This adder leaves FetchStyle,
            ' OwnerDraw, AllowSizing, Tag and the value-list flags at the values a new column has.
            .Style.Font = Me.SetColFont(.Style.Font, Me.ColIndex(oCol), bBold, sFontFamily, siFontSize)
        End With

        oCol = Nothing

    End Sub

    ''' <summary>
    ''' Formatta una colonna della griglia
    ''' </summary>
    ''' <param name="sColumn">intestazione colonna</param>
    ''' <param name="sDataField">nome campo in query</param>
    ''' <param name="iWidth">larghezza in caratteri</param>
    ''' <param name="iSize">Dimensioni max campo nel database</param>
    ''' <param name="Alignment">allineamento colonna</param>
    ''' <param name="sEditMask">maschera inserimento</param>
    ''' <remarks></remarks>
    Public Sub GridColFormat(ByVal grd As C1.Win.C1TrueDBGrid.C1TrueDBGrid, ByVal i As Integer, ByVal sColumn As String, Optional ByVal sDataField As String = "", Optional ByVal iWidth As Integer = Nothing,
                             Optional iSize As Integer = 0,
                             Optional Alignment As C1.Win.C1TrueDBGrid.AlignHorzEnum = C1.Win.C1TrueDBGrid.AlignHorzEnum.Near,
                             Optional ByVal sEditMask As String = "", Optional ByVal bVisible As Boolean = True, Optional bLocked As Boolean = False,
                             Optional ByVal lPresentation As C1.Win.C1TrueDBGrid.PresentationEnum = C1.Win.C1TrueDBGrid.PresentationEnum.Normal,
                             Optional ByVal bFetchCellStyleColumn As Boolean = False, Optional sTag As String = "", Optional bTranslate As Boolean = False,
                             Optional bValidate As Boolean = False, Optional bButton As Boolean = False, Optional bButtonText As Boolean = False,
                             Optional ByVal bOwnerDraw As Boolean = False, Optional sNumberFormat As String = "",
                             Optional clrFooterBackColor As System.Nullable(Of Color) = Nothing, Optional iColDividerStyle As Integer = -1, Optional clrDividerColor As System.Nullable(Of Color) = Nothing, Optional clrBackColor As System.Nullable(Of Color) = Nothing, Optional bBold As Boolean = False, Optional sFontFamily As String = "", Optional siFontSize As Single = -1, Optional bAllowSizing As Boolean = True, Optional clrForeColor As System.Nullable(Of Color) = Nothing, Optional clrFooterForeColor As System.Nullable(Of Color) = Nothing)


        ' Reformats a column already in Columns at index i instead of creating one, with the same
        ' rules as GrdColAdd, including widths in characters.
        Dim oCol As C1.Win.C1TrueDBGrid.C1DataColumn

        oCol = Me.Columns(i)

        ' DataField and Caption are always overwritten, so leaving out sDataField leaves the
        ' column with an empty DataField.
        oCol.DataField = sDataField
        oCol.Caption = sColumn
        If iSize > 0 Then oCol.DataWidth = iSize
        oCol.ValueItems.Presentation = lPresentation
        oCol.ValueItems.Translate = bTranslate
        oCol.ValueItems.Validate = bValidate
        If sEditMask <> "" Then
            oCol.EditMask = sEditMask
        End If
        If sTag <> "" Then oCol.Tag = sTag
        If sNumberFormat <> "" Then oCol.NumberFormat = sNumberFormat

        With Splits(0).DisplayColumns(oCol)

            If lPresentation = C1.Win.C1TrueDBGrid.PresentationEnum.ComboBox Then
                .Button = True
                .DropDownList = True
                .ButtonAlways = True
            Else
                .Button = bButton
                .ButtonAlways = bButton
            End If
            If iWidth > 0 Then
                .Width = rConvertWidth(iWidth)
            Else
                .AutoSize()
            End If
            .Visible = bVisible
            .Style.HorizontalAlignment = Alignment
            .Locked = bLocked
            .FetchStyle = bFetchCellStyleColumn
            .OwnerDraw = bOwnerDraw
            .ButtonText = bButtonText
            If clrFooterBackColor IsNot Nothing Then
                .FooterStyle.BackColor = clrFooterBackColor
            End If
            If clrFooterForeColor IsNot Nothing Then
                .FooterStyle.ForeColor = clrFooterForeColor
            End If


            If iColDividerStyle <> -1 Then
                .ColumnDivider.Style = iColDividerStyle
            End If
            If clrDividerColor IsNot Nothing Then
                .ColumnDivider.Color = clrDividerColor
            End If
            If clrBackColor IsNot Nothing Then
                .Style.BackColor = clrBackColor
                ' The style list is keyed by the i that was passed, which is the column's position
                ' in Columns, the same number ColIndex would give.
                Me.LstCellChangeBackcolor(clrBackColor, -1, i)
            End If

            If clrForeColor IsNot Nothing Then
                .Style.ForeColor = clrForeColor
                Me.LstCellChangeForeColore(clrForeColor, -1, i)
            End If
            .Style.Font = Me.SetColFont(.Style.Font, i, bBold, sFontFamily, siFontSize)

            .AllowSizing = bAllowSizing

        End With

    End Sub

    ''' <summary>
    ''' Formatta una colonna della griglia
    ''' </summary>
    ''' <param name="sn">recordset del cursore contente su prima colonna l'id che devo inserire e sulla seconda Testo da inserire</param>
    ''' <param name="sCol">colonna di riferimento</param>
    ''' <param name="bVuoto">inserisce il valuepos iniziale vuoto</param>
    ''' <remarks>aggingo dei valueItem ad una colonna della griglia e li formatto</remarks>
    Public Sub GrdColValueitemsAddSn(ByVal sn As DataTable, ByVal sCol As String, Optional bVuoto As Boolean = False)
        ' Fills the value list of column sCol from a table: column 0 holds the stored values and
        ' column 1 the text shown. Translation and validation of the list are switched on, and the
        ' items are appended after any already present.
        Dim i As Short
        Dim Value As C1.Win.C1TrueDBGrid.ValueItem

        With Columns(sCol)
            .ValueItems.Validate = True
            .ValueItems.Translate = True
            ' Optional blank first item. Its stored value is 0 when modCommon.eFieldTypeADO
            ' classes the key column as numeric, or an empty string when it is text. For any other
            ' type the item gets only its blank display text.
            If bVuoto = True Then
                Value = New C1.Win.C1TrueDBGrid.ValueItem
                Value.DisplayValue = ""
                If modCommon.eFieldTypeADO(sn.Columns(0).DataType) = modCommon.ESQLFIELDTYPE.FTNUMERIC Then
                    Value.Value = 0
                ElseIf modCommon.eFieldTypeADO(sn.Columns(0).DataType) = modCommon.ESQLFIELDTYPE.FTSTRING Then
                    Value.Value = ""
                End If
                .ValueItems.Values.Add(Value)
                Value = Nothing
            End If
            ' Example: rows (1, Red) and (2, Blue) with bVuoto give three items: 0 shown blank, 1
            ' shown as Red and 2 shown as Blue.
            For i = 0 To sn.Rows.Count - 1
                Value = New C1.Win.C1TrueDBGrid.ValueItem
                Value.DisplayValue = sn.Rows(i).Item(1)
                ' Both branches copy column 0 unchanged. A key column of any other type leaves the
                ' item's Value unset.
                If modCommon.eFieldTypeADO(sn.Columns(0).DataType) = modCommon.ESQLFIELDTYPE.FTNUMERIC Then
                    Value.Value = sn.Rows(i).Item(0)
                ElseIf modCommon.eFieldTypeADO(sn.Columns(0).DataType) = modCommon.ESQLFIELDTYPE.FTSTRING Then

                    Value.Value = sn.Rows(i).Item(0)
                End If
                .ValueItems.Values.Add(Value)
                Value = Nothing
            Next i
        End With
    End Sub

    ''' <summary>
    ''' Formatta una colonna della griglia
    ''' </summary>
    ''' <param name="sCol">Nome colonna di riferimento</param>
    ''' <remarks>aggingo dei valueItem ad una colonna della griglia e li formatto</remarks>
    Public Sub GrdColValueitemsAddValue(ByRef sCol As String, value As Object, displayValue As String, datatype As Type)
        ' Appends one value and display pair to the column named sCol and switches on translation
        ' and validation. No check is made for an existing value, so two calls with the same value
        ' add two items.
        With Me.Columns(sCol)
            Dim obValueItem As C1.Win.C1TrueDBGrid.ValueItem
            obValueItem = New C1.Win.C1TrueDBGrid.ValueItem
            obValueItem.DisplayValue = displayValue
            obValueItem.Value = value
            .ValueItems.Values.Add(obValueItem)
            obValueItem = Nothing
            .ValueItems.Validate = True
            .ValueItems.Translate = True
        End With
    End Sub

    ''' <summary>
    ''' Formatta una colonna della griglia
    ''' </summary>
    ''' <param name="iCol">indice colonna da valorizzare</param>
    ''' <remarks>aggingo dei valueItem ad una colonna della griglia e li formatto</remarks>
    Public Sub GrdColValueitemsAddValue(iCol As Integer, value As Object, displayValue As String, datatype As Type)
        ' Same as the overload above, but the column is chosen by its index in Columns.
        With Me.Columns(iCol)
            Dim obValueItem As C1.Win.C1TrueDBGrid.ValueItem
            obValueItem = New C1.Win.C1TrueDBGrid.ValueItem
            obValueItem.DisplayValue = displayValue
            obValueItem.Value = value
            .ValueItems.Values.Add(obValueItem)
            obValueItem = Nothing
            .ValueItems.Validate = True
            .ValueItems.Translate = True
        End With
    End Sub

    ''' <summary>
    ''' cambia il carattere di tutta la griglia
    ''' </summary>
    ''' <param name="fntGrid"></param>
    Public Sub ChangeFont(ByVal fntGrid As Font)
        ' Sets the grid font and copies it onto every display column of every split. This replaces
        ' column fonts set earlier, such as bold columns from SetColFont, while the entries in
        ' p_lstCellStyle are left as they were.
        Dim i As Integer
        Me.Font = fntGrid
        For i = 0 To Me.Splits.Count - 1
            For Each DispCol As C1.Win.C1TrueDBGrid.C1DisplayColumn In Me.Splits(i).DisplayColumns
                DispCol.Style.Font = Me.Font
            Next DispCol
        Next
    End Sub

    ''' <summary>
    ''' Carica le impostazioni grafiche della griglia
    ''' </summary>
    ''' <param name="bExtendRC">allarga l'ultima colonna della griglia</param>
    ''' <param name="bAllowAddNew">autorizza aggiunta di nuovi record tramite griglia</param>
    ''' <remarks></remarks>
    Public Sub CaricaGraficaSettaggiGriglia(Optional bExtendRC As Boolean = True, Optional bAllowAddNew As Boolean = False, Optional bAllowUpdate As System.Nullable(Of Boolean) = Nothing, Optional lMarqueStyle As C1.Win.C1TrueDBGrid.MarqueeEnum = C1.Win.C1TrueDBGrid.MarqueeEnum.HighlightRow, Optional bAutoSize As Boolean = False, Optional obGrdSettings As clsGrdSettings = Nothing)

        ' Applies the grid's look. When this grid's section was saved before, the font, print
        ' flags and column layout come from it; otherwise the font is fixed at Arial 8. In both
        ' cases the colors come from the shared section, and column selection, row selection,
        ' record selectors and sorting are switched off.
        Dim bColAutosize As Boolean

        ' The check runs before either branch because it creates the INI file with the shared
        ' default colors when the file is missing, and both branches read those color keys.
        If INICheckContainsGrid() = True Then
            'Tento di leggere il font dal file ini se no lo cambio qua
            Me.Font = INIGetGridFont()
            'imposta la stampante
            INIImpostaStampante()
            ' Loaded here so that a later INISaveGrid writes the same choice back.
            p_bLarghezzaColCar = INIGetAutoColCar()

            bColAutosize = INIGetColsAutosize()

            ' Reorders, shows or hides and sizes the columns of split 0 from the saved section.
            ' The font has to be set already, because INISetColumnsGrid copies Me.Font onto each
            ' column.
            INISetColumnsGrid(bColAutosize)
            'richiama griglie.ini per colori header exc.
            p_GridHeaderTextBackColor = ColorTranslator.FromOle(inistring("ImpostazioniGraficaGriglia", "IntestazioneGriglia"))
            p_GridHeaderTextColor = ColorTranslator.FromOle(inistring("ImpostazioniGraficaGriglia", "IntestazioneTesto"))
            p_GridDivederColor = ColorTranslator.FromOle(inistring("ImpostazioniGraficaGriglia", "ColoreGriglia"))
            p_EvenRowColor = ColorTranslator.FromOle(inistring("ImpostazioniGraficaGriglia", "SfondoPrimaRiga"))
            p_OddRowColor = ColorTranslator.FromOle(inistring("ImpostazioniGraficaGriglia", "SfondoSecondaRiga"))
            p_GridTextColor = ColorTranslator.FromOle(inistring("ImpostazioniGraficaGriglia", "Testo"))
            Me.ExtendRightColumn = bExtendRC
            Me.AllowColSelect = False
            Me.RecordSelectors = False
            Me.AllowRowSelect = False
            Me.AllowSort = False
            Me.AllowAddNew = bAllowAddNew
            ' AllowUpdate changes only when the caller passes a value; otherwise the grid keeps
            ' its current setting.
            If bAllowUpdate.HasValue Then
                Me.AllowUpdate = bAllowUpdate.Value
            End If
            'griglia a righe alternate
            Me.AlternatingRows = True
            Me.EvenRowStyle.BackColor = p_EvenRowColor
            Me.OddRowStyle.BackColor = p_OddRowColor

            Me.CaptionStyle.BackColor = Color.AliceBlue
            Me.CaptionStyle.ForeColor = Color.White
            ' Row height and caption height are the text height of one L in the chosen font, so
            ' they follow the font just applied.
            Me.RowHeight = TextRenderer.MeasureText("L", Me.Font).Height
            Me.RowDivider.Color = p_GridDivederColor
            Me.Style.ForeColor = p_GridTextColor
            Dim i As Int16
            Dim j As Int16
            ' Heading colors, divider color and no text wrapping are set on every display column
            ' of every split, and each split's caption height is set to the row height.
            For i = 0 To Me.Splits.Count - 1
                For j = 0 To Me.Splits(i).DisplayColumns.Count - 1
                    Me.Splits(i).ColumnCaptionHeight = TextRenderer.MeasureText("L", Me.Font).Height
                    Me.Splits(i).DisplayColumns(j).HeadingStyle.BackColor = p_GridHeaderTextBackColor
                    Me.Splits(i).DisplayColumns(j).HeadingStyle.ForeColor = p_GridHeaderTextColor
                    Me.Splits(i).DisplayColumns(j).ColumnDivider.Color = p_GridDivederColor
                    Me.Splits(i).DisplayColumns(j).Style.WrapText = False
                Next j
            Next i
        Else
            ' default
            p_GridHeaderTextBackColor = ColorTranslator.FromOle(inistring("ImpostazioniGraficaGriglia", "IntestazioneGriglia"))
            p_GridHeaderTextColor = ColorTranslator.FromOle(inistring("ImpostazioniGraficaGriglia", "IntestazioneTesto"))
            p_GridDivederColor = ColorTranslator.FromOle(inistring("ImpostazioniGraficaGriglia", "ColoreGriglia"))
            p_EvenRowColor = ColorTranslator.FromOle(inistring("ImpostazioniGraficaGriglia", "SfondoPrimaRiga"))
            p_OddRowColor = ColorTranslator.FromOle(inistring("ImpostazioniGraficaGriglia", "SfondoSecondaRiga"))
            p_GridTextColor = ColorTranslator.FromOle(inistring("ImpostazioniGraficaGriglia", "Testo"))
            ' Without a saved section the font is fixed at Arial 8 and copied onto the columns of
            ' split 0 only.
            Me.Font = New Font("Arial", 8)
            For Each DispCol As C1.Win.C1TrueDBGrid.C1DisplayColumn In Me.Splits(0).DisplayColumns
                DispCol.Style.Font = Me.Font
            Next
            Me.ExtendRightColumn = bExtendRC
            Me.AllowColSelect = False
            Me.RecordSelectors = False
            Me.AllowRowSelect = False
            Me.AllowSort = False
            Me.AllowAddNew = bAllowAddNew
            If bAllowUpdate.HasValue Then
                Me.AllowUpdate = bAllowUpdate.Value
            End If

            'griglia a righe alternate
            Me.AlternatingRows = True
            Me.EvenRowStyle.BackColor = p_EvenRowColor
            Me.OddRowStyle.BackColor = p_OddRowColor
            Me.CaptionStyle.BackColor = Color.AliceBlue
            Me.CaptionStyle.ForeColor = Color.White
            Me.RowHeight = TextRenderer.MeasureText("L", Me.Font).Height
            Me.RowDivider.Color = p_GridDivederColor

            Dim i As Int16
            Dim j As Int16


            For i = 0 To Me.Splits.Count - 1
                For j = 0 To Me.Splits(i).DisplayColumns.Count - 1
                    Me.Splits(i).ColumnCaptionHeight = TextRenderer.MeasureText("L", Me.Font).Height
                    Me.Splits(i).DisplayColumns(j).HeadingStyle.BackColor = p_GridHeaderTextBackColor
                    Me.Splits(i).DisplayColumns(j).HeadingStyle.ForeColor = p_GridHeaderTextColor
                    Me.Splits(i).DisplayColumns(j).ColumnDivider.Color = p_GridDivederColor
                    Me.Splits(i).DisplayColumns(j).Style.WrapText = False
                Next j
            Next i

        End If

        ' The marquee style is applied in both branches.
        Me.MarqueeStyle = lMarqueStyle

    End Sub

    ''' <summary>Cambia i valori di colore per le griglie sulle varie maschere in cui è utilizzata come non editabili</summary>
    ''' <param name="obGrdSettings">Impostazioni colori della griglia</param>
    Public Sub ColoriGriglia(obGrdSettings As clsGrdSettings)
        ' Applies the row, text, divider and heading colors held in a clsGrdSettings.
        ' CaricaGraficaSettaggiGriglia sets the alternating row colors and dividers too, so
        ' whichever of the two runs last decides those colors.
        Me.AlternatingRows = True
        Me.OddRowStyle.BackColor = obGrdSettings.OddRowBackColor
        Me.EvenRowStyle.BackColor = obGrdSettings.EvenRowBackColor
        Me.ForeColor = obGrdSettings.TextColor
        Me.RowDivider.Style = obGrdSettings.RowDividerStyle
        Me.RowDivider.Color = obGrdSettings.RowDividerColor
        ' Column divider style and color are set on every display column of every split.
        For i As Int16 = 0 To Me.Splits.Count - 1
            For j As Int16 = 0 To Me.Splits(i).DisplayColumns.Count - 1
                Me.Splits(i).DisplayColumns(j).ColumnDivider.Style = obGrdSettings.ColumnDividerStyle
                Me.Splits(i).DisplayColumns(j).ColumnDivider.Color = obGrdSettings.ColumnDividerColor
            Next j
        Next i

        Me.HeadingStyle.BackColor = obGrdSettings.CaptionBackColor
        Me.HeadingStyle.ForeColor = obGrdSettings.CaptionTextColor

        ' The 3D border is fixed here and does not come from clsGrdSettings.
        Me.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D

    End Sub

    ''' <summary>Converte la larghezza della colonna di griglia da caratteri a pixel</summary>
    ''' <param name="iOldWidth">Larghezza in caratteri</param>
    ''' <returns>la larghezza è in pixel</returns>
    ''' <remarks></remarks>
    Public Function rConvertWidth(ByVal iOldWidth As Short) As Single
        ' Measures a run of iOldWidth L characters with TextRenderer in the grid's current font,
        ' so the same count gives a different pixel width after a font change. For example, 10
        ' measures the width of LLLLLLLLLL.
        rConvertWidth = TextRenderer.MeasureText(New String("L", iOldWidth), Me.Font).Width
    End Function

    ''' <summary>Restituisce il record selezionato tramite barra colorati  presenti sulla griglia</summary>
    ''' <param name="lBookmark">Valore del record da verificare</param>
    ''' <returns>indice del record selezionato</returns>
    Default Public ReadOnly Property IsSelected(ByVal lBookmark As Long) As Integer
        Get
            ' Default property, so grid(bookmark) returns the bookmark's position within
            ' SelectedRows, or -1 when that bookmark is not among the selected rows.
            Dim i As Integer
            For i = 0 To Me.SelectedRows.Count - 1
                If Me.SelectedRows(i) = lBookmark Then
                    Return Me.SelectedRows.IndexOf(lBookmark)
                End If
            Next i

            Return -1
        End Get
    End Property

    ''' <summary>Restituisce solo il font per la colonna iCol</summary>
    ''' <param name="iCol">id della colonna da settare</param>
    ''' <param name="bBold">true se carattere grassetto</param>
    ''' <param name="sFamilyName">Sostituisce il font della colonna</param>
    ''' <param name="siSize">Sostituisce la dimensione del font della cella</param>
    ''' <remarks></remarks>
    Private Function SetColFont(fntSourceFont As Font, ByVal iCol As Integer, Optional bBold As Boolean = False, Optional sFamilyName As String = "", Optional siSize As Single = -1) As Font
        ' Builds a column font from fntSourceFont. The family comes from sFamilyName when given,
        ' the style becomes Bold alone when bBold is set or stays the source style, and the size
        ' is siSize unless it is -1. Each case that changes something also stores the font as a
        ' whole-column entry for iCol. Example: source Arial 8 Italic with bBold and no size gives
        ' Arial 8 Bold, without the italic.
        If sFamilyName <> "" Then
            If bBold Then
                If siSize <> -1 Then
                    Me.LstCellChangeFont(New Font(sFamilyName, siSize, FontStyle.Bold), -1, iCol)
                    Return New Font(sFamilyName, siSize, FontStyle.Bold)
                Else
                    Me.LstCellChangeFont(New Font(sFamilyName, fntSourceFont.Size, FontStyle.Bold), -1, iCol)
                    Return New Font(sFamilyName, fntSourceFont.Size, FontStyle.Bold)
                End If

            Else
                If siSize <> -1 Then
                    Me.LstCellChangeFont(New Font(sFamilyName, siSize, fntSourceFont.Style), -1, iCol)
                    Return New Font(sFamilyName, siSize, fntSourceFont.Style)
                Else
                    Me.LstCellChangeFont(New Font(sFamilyName, fntSourceFont.Size, fntSourceFont.Style), -1, iCol)
                    Return New Font(sFamilyName, fntSourceFont.Size, fntSourceFont.Style)
                End If
            End If
        Else
            ' No family given: the source family is kept, and only bold or size can change the
            ' result.
            If bBold Then
                If siSize <> -1 Then
                    Me.LstCellChangeFont(New Font(fntSourceFont.FontFamily, siSize, FontStyle.Bold), -1, iCol)
                    Return New Font(fntSourceFont.FontFamily, siSize, FontStyle.Bold)
                Else
                    Me.LstCellChangeFont(New Font(fntSourceFont.FontFamily, fntSourceFont.Size, FontStyle.Bold), -1, iCol)
                    Return New Font(fntSourceFont.FontFamily, fntSourceFont.Size, FontStyle.Bold)
                End If

            Else
                If siSize <> -1 Then
                    Me.LstCellChangeFont(New Font(fntSourceFont.FontFamily, siSize, fntSourceFont.Style), -1, iCol)
                    Return New Font(fntSourceFont.FontFamily, siSize, fntSourceFont.Style)
                End If
            End If
            ' Nothing requested: an equal copy is returned and no style entry is recorded.
            Return New Font(fntSourceFont.FontFamily, fntSourceFont.Size, fntSourceFont.Style)
        End If
    End Function

    Public Property ColFont(iCol As Integer, Optional bBold As Boolean = False, Optional sFamilyName As String = "", Optional siSize As Single = -1, Optional iSplit As Integer = 0) As Font
        Get
            ' Finds the display column in split iSplit whose data column is Columns(iCol) and
            ' returns its font. The bold, family and size arguments only take part when the
            ' property is set.
            Dim obDispCol As C1.Win.C1TrueDBGrid.C1DisplayColumn = (From x In Me.Splits(iSplit).DisplayColumns Select DispCol = CType(x, C1.Win.C1TrueDBGrid.C1DisplayColumn) Where DispCol.DataColumn.Equals(Me.Columns(iCol))).FirstOrDefault()

            'logica in italiano    {Seleziona DispColl dallo "Split" della griglia, li assegni a "CellFont", dove  "CellFont.DataColumn.Equals(Me.Columns[]"}                  
            Return obDispCol.Style.Font
        End Get
        Set(ByVal fntSourceFont As Font)

            Dim ColFntStyle As Font

            ' Setter: combines the assigned font with the optional arguments by the same rules as
            ' SetColFont, but records nothing in p_lstCellStyle.
            If sFamilyName <> "" Then
                If bBold Then
                    If siSize <> -1 Then
                        ColFntStyle = New Font(sFamilyName, siSize, FontStyle.Bold)
                    Else
                        ColFntStyle = New Font(sFamilyName, fntSourceFont.Size, FontStyle.Bold)
                    End If
                Else
                    If siSize <> -1 Then
                        ColFntStyle = New Font(sFamilyName, siSize, fntSourceFont.Style)
                    Else
                        ColFntStyle = New Font(sFamilyName, fntSourceFont.Size, fntSourceFont.Style)
                    End If
                End If
            Else
                If bBold Then
                    If siSize <> -1 Then
                        ColFntStyle = New Font(fntSourceFont.FontFamily, siSize, FontStyle.Bold)
                    Else
                        ColFntStyle = New Font(fntSourceFont.FontFamily, fntSourceFont.Size, FontStyle.Bold)
                    End If
                Else
                    If siSize <> -1 Then
                        ColFntStyle = New Font(fntSourceFont.FontFamily, siSize, fntSourceFont.Style)
                    Else
                        ColFntStyle = New Font(fntSourceFont.FontFamily, fntSourceFont.Size, fntSourceFont.Style)
                    End If
                End If
            End If

            ' The font is applied only when the column has a display column in that split;
            ' otherwise nothing changes.
            Dim DispColFound As C1.Win.C1TrueDBGrid.C1DisplayColumn = (From x In Me.Splits(iSplit).DisplayColumns Select DispCol = CType(x, C1.Win.C1TrueDBGrid.C1DisplayColumn) Where DispCol.DataColumn.Equals(Me.Columns(iCol))).FirstOrDefault()

            'logica in italiano    {Seleziona DispColl dallo "Split" della griglia, li assegni a "CellFont", dove  "CellFont.DataColumn.Equals(Me.Columns[]"} 

            If DispColFound IsNot Nothing Then
                DispColFound.Style.Font = ColFntStyle
            End If
        End Set
    End Property

    Public Property ColWidth(iColInd As Integer) As Integer
        Get
            ' Pixel width of Columns(iColInd) as displayed in split 0.
            Return Me.Splits(0).DisplayColumns(Me.Columns(iColInd)).Width
        End Get
        Set(iColWidth As Integer)
            Me.Splits(0).DisplayColumns(Me.Columns(iColInd)).Width = iColWidth
        End Set
    End Property
    Public Property ColWidth(sColName As String, Optional iSplit As Integer = 0) As Integer
        Get
            ' The same lookup by column name, in the split given.
            Return Me.Splits(iSplit).DisplayColumns(Me.Columns(sColName)).Width
        End Get
        Set(iColWidth As Integer)
            Me.Splits(iSplit).DisplayColumns(Me.Columns(sColName)).Width = iColWidth
        End Set
    End Property

    Public ReadOnly Property ColLeft(iColInd As Integer) As Integer
        Get
            ' Adds up the split 0 widths of the columns before iColInd, in Columns order and
            ' counting hidden ones. For example, widths 50, 80 and 60 give ColLeft(2) = 130. After
            ' INISetColumnsGrid moves display columns, Columns order can differ from the order on
            ' screen.
            Dim iLeftPost As Short
            For i As Short = 0 To iColInd - 1
                iLeftPost = iLeftPost + Me.ColWidth(i)
            Next i
            Return iLeftPost
        End Get
    End Property

    Public ReadOnly Property ColLeft(sColName As String) As Integer
        Get
            ' The same sum, with the end position found through ColIndex(sColName).
            Dim iLeftPost As Short
            For i As Short = 0 To Me.ColIndex(sColName) - 1
                iLeftPost = iLeftPost + Me.ColWidth(i)
            Next i
            Return iLeftPost
        End Get
    End Property
    Public Property ColForecolor(iColInd As Integer, Optional iSplit As Integer = 0) As System.Drawing.Color
        Get
            ' Fore color of the column's cells in the chosen split, found through the column's
            ' index in Columns.
            Return Me.Splits(iSplit).DisplayColumns(Me.Columns(iColInd)).Style.ForeColor
        End Get
        Set(clrColor As System.Drawing.Color)
            Me.Splits(iSplit).DisplayColumns(Me.Columns(iColInd)).Style.ForeColor = clrColor
        End Set
    End Property

    Public Property ColFooterForeColor(iColInd As Integer, Optional iSplit As Integer = 0) As System.Drawing.Color
        Get
            ' Footer text color in the chosen split; the footer back color and footer font below
            ' work on split 0.
            Return Me.Splits(iSplit).DisplayColumns(Me.Columns(iColInd)).FooterStyle.ForeColor
        End Get
        Set(FooterForeColor As System.Drawing.Color)
            Me.Splits(iSplit).DisplayColumns(Me.Columns(iColInd)).FooterStyle.ForeColor = FooterForeColor
        End Set
    End Property
    Public Property ColFooterBackColor(iColInd As Integer) As System.Drawing.Color
        Get
            Return Me.Splits(0).DisplayColumns(Me.Columns(iColInd)).FooterStyle.BackColor
        End Get
        Set(FooterBackColor As System.Drawing.Color)
            Me.Splits(0).DisplayColumns(Me.Columns(iColInd)).FooterStyle.BackColor = FooterBackColor
        End Set
    End Property
    Public Property ColFooterFont(iColInd As Integer) As Font
        Get
            Return Me.Splits(0).DisplayColumns(Me.Columns(iColInd)).FooterStyle.Font
        End Get
        Set(FooterFont As Font)
            Me.Splits(0).DisplayColumns(Me.Columns(iColInd)).FooterStyle.Font = FooterFont
        End Set
    End Property

    Public ReadOnly Property GetDataColFromDispCol(iColInd As Integer, Optional iSplit As Integer = 0) As C1.Win.C1TrueDBGrid.C1DataColumn
        Get
            ' Here iColInd is a position in the split's display order, not an index in Columns.
            Return Me.Splits(iSplit).DisplayColumns(iColInd).DataColumn
        End Get
    End Property

    Public ReadOnly Property GetDispColFromDataColum(iColInd As Integer) As C1.Win.C1TrueDBGrid.C1DisplayColumn
        Get
            ' Looks for the display column of Columns(iColInd) in each split in turn and returns
            ' the match from the first split searched.
            Dim oDataColumn As C1.Win.C1TrueDBGrid.C1DataColumn = Me.Columns(iColInd)
            Dim DispColFound As C1.Win.C1TrueDBGrid.C1DisplayColumn
            For i As Integer = 0 To Me.Splits.Count - 1
                DispColFound = (From x In Me.Splits(i).DisplayColumns Select DispCol = CType(x, C1.Win.C1TrueDBGrid.C1DisplayColumn) Where DispCol.DataColumn.Equals(oDataColumn)).First
                If DispColFound IsNot Nothing Then
                    Exit For
                End If
            Next i
            Return DispColFound


        End Get
    End Property

    Public ReadOnly Property GetDispColCount As Integer
        Get
            ' Number of display columns in split 0, hidden ones included.
            Return Me.Splits(0).DisplayColumns.Count
        End Get
    End Property

    ''' <summary>Setta Usa colonna visibile</summary>
    ''' <param name="bVisible">Settare a false per rendere la colonna invisibile e quindi non utilizzabile l'utente</param>
    Public Property ColVisible(dtCol As C1.Win.C1TrueDBGrid.C1DataColumn) As Boolean
        Get
            ' Visibility in split 0 for the given data column; the overloads below find the same
            ' display column by name or by index in Columns.
            Return Me.Splits(0).DisplayColumns(dtCol).Visible
        End Get
        Set(bVisible As Boolean)
            Me.Splits(0).DisplayColumns(dtCol).Visible = bVisible
        End Set
    End Property

    Public Property ColVisible(sColName As String) As Boolean
        Get
            Return Me.Splits(0).DisplayColumns(Me.Columns(sColName)).Visible
        End Get
        Set(bVisible As Boolean)
            Me.Splits(0).DisplayColumns(Me.Columns(sColName)).Visible = bVisible
        End Set
    End Property

    Public Property ColVisible(iColInd As Integer) As Boolean
        Get
            Return Me.Splits(0).DisplayColumns(Me.Columns(iColInd)).Visible
        End Get
        Set(bVisible As Boolean)
            Me.Splits(0).DisplayColumns(Me.Columns(iColInd)).Visible = bVisible
        End Set
    End Property

    ''' <summary>Autosize della colonna</summary>
    ''' <param name="iColInd">Indice della colonna</param>
    Public Sub ColAutosize(iColInd As Integer)
        ' AutoSize on the column's display column in split 0.
        Me.Splits(0).DisplayColumns(Me.Columns(iColInd)).AutoSize()
    End Sub

    ''' <summary>Autosize della colonna</summary>
    ''' <param name="sColName">Nome della colonna</param>
    Public Sub ColAutosize(sColName As String)
        Me.Splits(0).DisplayColumns(Me.Columns(sColName)).AutoSize()
    End Sub

    ''' <summary>Blocco della colonna in modifica</summary>
    ''' <param name="iColInd">Indice della colonna</param>
    Public Property ColLocked(iColInd As Integer) As Boolean
        Get
            ' Locked state of the column's display column in split 0.
            Return Me.Splits(0).DisplayColumns(Me.Columns(iColInd)).Locked
        End Get
        Set(ByVal bLocked As Boolean)
            Me.Splits(0).DisplayColumns(Me.Columns(iColInd)).Locked = bLocked
        End Set
    End Property

    ''' <summary>Fa in modo che il footer della colonna sia dello stesso colore della colonna</summary>
    ''' <param name="iColdInd">Indice della colonna da trattare</param>
    Public Sub FooterAndColSameBackColor(iColdInd As Integer)
        ' Copies the column's cell back color to its footer at the moment of the call; a later
        ' change of the cell color is not carried over. This overload indexes by display position
        ' in split 0, unlike the integer overloads that go through Columns.
        Me.Splits(0).DisplayColumns(iColdInd).FooterStyle.BackColor = Me.Splits(0).DisplayColumns(iColdInd).Style.BackColor
    End Sub

    ''' <summary>Fa in modo che il footer della colonna sia dello stesso colore della colonna</summary>
    ''' <param name="sColName">Nome colonna da trattare</param>
    Public Sub FooterAndColSameBackColor(sColName As String)
        ' The same copy, with the display column picked by name.
        Me.Splits(0).DisplayColumns(sColName).FooterStyle.BackColor = Me.Splits(0).DisplayColumns(sColName).Style.BackColor
    End Sub

    ''' <summary>Restituisce l'indice della colonna da usare visual basic 6</summary>
    ''' <param name="sColName">Nome della colonna da cercare</param>
    ''' <returns>Restituisce indice n° partendo da 0</returns>
    Public Function ColIndex(sColName As String) As Integer
        ' Position in Columns of the column with that name.
        Return Me.Columns.IndexOf(Me.Columns(sColName))
    End Function

    Public Function ColIndex(dtCol As C1.Win.C1TrueDBGrid.C1DataColumn) As Integer
        ' Position in Columns; this is the number the column adders use as the column key in
        ' p_lstCellStyle.
        Return Me.Columns.IndexOf(dtCol)
    End Function

    Public Function ColIndex(dispCol As C1.Win.C1TrueDBGrid.C1DisplayColumn) As Integer
        ' Position in the display order of split 0. INISaveGrid stores it as the column's saved
        ' order and INISetColumnsGrid changes it, so it can differ from the index in Columns.
        Return Me.Splits(0).DisplayColumns.IndexOf(dispCol)
    End Function

#Region "caricamento e salvataggio impostazioni grafiche griglia da ini"
    ''' <summary>
    ''' Applies the saved column layout to split 0: order, visibility, width and font. The display
    ''' columns are first copied to a separate list, so the collection can be reordered while the
    ''' loop walks the copy.
    ''' </summary>
    Private Sub INISetColumnsGrid(ByVal bColAutosize As Boolean)
        Dim iCurrentColPos As Integer = -1
        Dim iColumnPosition As Integer = -1
        Dim iSizeCol As Integer = -1
        Dim fntGrid As Font = INIGetGridFont()
        Dim obDisplayColumn As C1.Win.C1TrueDBGrid.C1DisplayColumn
        ' Stores the section name; the executable name, the parent's Name and the grid's Tag
        ' together keep the layouts of different grids apart.
        p_sSezioneGrigliaIni = CodeArchitects.VB6Library.VB6Methods.App6.EXEName & "." & Me.Parent.Name & "." & Me.Tag
        Dim oLst As New List(Of C1.Win.C1TrueDBGrid.C1DisplayColumn)
        For Each obDisplayColumn In Me.Splits(0).DisplayColumns
            oLst.Add(obDisplayColumn)
        Next

        ' Columns are handled in ascending saved order, and columns with no saved order get -1, so
        ' they come first and go back to their current place. Example: display order A, B, C with
        ' saved orders 2, 0 and 1 is handled as B, C, A. B goes to 0 (B, A, C), C goes to 1 (B, C,
        ' A) and A stays at 2. Field names are upper-cased for the lookup; the profile API matches
        ' keys regardless of case.
        For Each obDisplayColumn In oLst.OrderBy(Function(dc) INIGetColOrder(dc.DataColumn.DataField.ToUpper))
            ' sa le impostazioni grafiche salvate per questa colonna
            iCurrentColPos = ColIndex(obDisplayColumn)
            ' The column is taken out first, so the saved order is applied one column at a time.
            ' The columns go in order of their saved position, so each insert leaves the ones
            ' placed before it where they are.
            Me.Splits(0).DisplayColumns.RemoveAt(iCurrentColPos)
            ' sposto la colonna nel posto assegnato
            iColumnPosition = INIGetColOrder(obDisplayColumn.DataColumn.DataField.ToUpper)
            If iColumnPosition <> -1 Then
                ' A layout saved with more columns can hold a position past the last one.
                Me.Splits(0).DisplayColumns.Insert(Math.Min(iColumnPosition, Me.Splits(0).DisplayColumns.Count), obDisplayColumn)
            Else
                Me.Splits(0).DisplayColumns.Insert(iCurrentColPos, obDisplayColumn)
            End If
            ' assegno la visibilità
            obDisplayColumn.Visible = INIGetColVisible(obDisplayColumn.DataColumn.DataField.ToUpper)
            ' Hidden columns cannot be resized; visible ones are set from p_bAllowColSizing at the
            ' end of the loop.
            obDisplayColumn.AllowSizing = obDisplayColumn.Visible
            'assegno la larghezza 
            iSizeCol = INIGetColWidth(obDisplayColumn.DataColumn.DataField.ToUpper)
            ' A saved pixel width is restored, but when autosizing is on it runs afterwards and
            ' replaces that width.
            If iSizeCol > -1 Then obDisplayColumn.Width = iSizeCol
            If bColAutosize Then obDisplayColumn.AutoSize()
            'assegna font che viene cambiato al tempo giusto
            obDisplayColumn.Style.Font = Me.Font
            If obDisplayColumn.Visible Then obDisplayColumn.AllowSizing = p_bAllowColSizing
        Next obDisplayColumn

    End Sub

    Public Function INICheckContainsGrid() As Boolean
        ' Tells whether this grid's section holds the settato key that INISaveGrid writes. A
        ' missing INI file is created first, with the shared default colors.
        Dim sSezione As String = CodeArchitects.VB6Library.VB6Methods.App6.EXEName & "." & Me.Parent.Name & "." & Me.Tag
        Dim sResult As String
        If IO.File.Exists(p_sIniGriglie) = False Then INICreate(p_sIniGriglie)
        sResult = inistring(sSezione, "settato", p_sIniGriglie)
        ' An empty result means the key is absent, since the read uses an empty default.
        If sResult = "" Then
            INICheckContainsGrid = False
        Else
            INICheckContainsGrid = True
        End If
    End Function

    ''' <summary>Legge dall'ini l'indice della colonna passandogli JIRA_ID per esempio</summary>
    ''' <param name="sColDataField">Nome del campo utilizzato da Access</param>
    ''' <returns>-1 se non settattto</returns>
    Private Function INIGetColOrder(ByVal sColDataField As String) As Integer
        ' Reads FIELD.order, the display position that INISaveGrid saved, and returns -1 when the
        ' key is missing or empty. Stored text that is not a number makes CInt throw.
        Dim sSezione As String = CodeArchitects.VB6Library.VB6Methods.App6.EXEName & "." & Me.Parent.Name & "." & Me.Tag
        Dim sResult As String

        sResult = inistring(sSezione, sColDataField & ".order")
        If Not sResult Is Nothing And sResult <> "" Then
            Return CInt(sResult)
        Else
            Return -1
        End If
    End Function

    ''' <summary>Cerco sull'ini se ricalcolare la larghezza delle colonne in caratteri</summary>
    ''' <returns>restituisce vero o falso</returns>
    Private Function INIGetAutoColCar() As Boolean
        ' Reads RicalcolaColCarat: 0 gives false, any other number true, and a missing key false.
        Dim sSezione As String = CodeArchitects.VB6Library.VB6Methods.App6.EXEName & "." & Me.Parent.Name & "." & Me.Tag
        Dim sResult As String

        sResult = inistring(sSezione, "RicalcolaColCarat")
        If Not sResult Is Nothing And sResult <> "" Then
            If CInt(sResult) = 0 Then
                Return False
            Else
                Return True
            End If
        Else
            Return False
        End If
    End Function

    ''' <summary>Cerco sull'ini la settatura dellacolonna visibile o no</summary>
    ''' <param name="sColDataField">Nome del campo del database</param>
    ''' <returns>restituisce vero o falso</returns>
    Private Function INIGetColVisible(ByVal sColDataField As String) As Boolean
        ' Reads FIELD.visible: 0 hides the column, any other number shows it, and a missing key
        ' shows it.
        Dim sSezione As String = CodeArchitects.VB6Library.VB6Methods.App6.EXEName & "." & Me.Parent.Name & "." & Me.Tag
        Dim sResult As String

        sResult = inistring(sSezione, sColDataField & ".visible")
        If Not sResult Is Nothing And sResult <> "" Then
            If CInt(sResult) = 0 Then
                Return False
            Else
                Return True
            End If
        Else
            Return True
        End If
    End Function

    ''' <summary>Cerco sull'ini la larghezza della colonna</summary>
    ''' <param name="sColDataField">Nome del campo del database</param>
    ''' <returns>restituisce -1 se la colonna non è stata dimensionata in passato</returns>
    Private Function INIGetColWidth(ByVal sColDataField As String) As Integer
        ' Reads FIELD.sizecol, the pixel width INISaveGrid saved, or -1 when the key is absent.
        Dim sSezione As String = CodeArchitects.VB6Library.VB6Methods.App6.EXEName & "." & Me.Parent.Name & "." & Me.Tag
        Dim sResult As String

        sResult = inistring(sSezione, sColDataField & ".sizecol")
        If Not sResult Is Nothing And sResult <> "" Then
            Return CInt(sResult)
        Else
            Return -1
        End If

    End Function


    ''' <summary>Cerco sull'ini il carattere della griglia</summary>
    ''' <returns>restituisce il font della griglia</returns>
    Private Function INIGetGridFont() As Font
        ' Builds the grid font from FontName, FontSize, FontBold and FontItalic in this grid's
        ' section. A missing name falls back to the parent control's font family and a missing
        ' size to 10. Missing flags mean not bold and not italic.
        Dim sSezione As String = CodeArchitects.VB6Library.VB6Methods.App6.EXEName & "." & Me.Parent.Name & "." & Me.Tag
        Dim sResult As String
        Dim sNomeFont As String
        Dim iSize As Single = 10
        Dim bBold As Boolean
        Dim bItalic As Boolean

        sNomeFont = inistring(sSezione, "FontName")
        If sNomeFont Is Nothing Or sNomeFont = "" Then sNomeFont = Me.Parent.Font.FontFamily.Name

        sResult = inistring(sSezione, "FontSize")
        If Not sResult Is Nothing And sResult <> "" Then
            ' The text is converted to Single implicitly, using the current culture's number
            ' format, the same format INISaveGrid uses when it writes the size.
            iSize = sResult
        End If

        sResult = inistring(sSezione, "FontBold")
        If Not sResult Is Nothing And sResult <> "" Then
            If CInt(sResult) = 0 Then
                bBold = False
            Else
                bBold = True
            End If
        End If

        ' Example: FontBold -1 with FontItalic 0 gives a bold font, and both at -1 give bold
        ' italic.
        sResult = inistring(sSezione, "FontItalic")
        If Not sResult Is Nothing And sResult <> "" Then
            If CInt(sResult) = 0 Then
                bItalic = False
            Else
                bItalic = True
            End If
        End If

        ' restituisco il font
        If bBold = True And bItalic = False Then
            Return New Font(sNomeFont, iSize, FontStyle.Bold)
        ElseIf bBold = False And bItalic = True Then
            Return New Font(sNomeFont, iSize, FontStyle.Italic)
        ElseIf bBold = True And bItalic = True Then
            Return New Font(sNomeFont, iSize, FontStyle.Bold Or FontStyle.Italic)
        Else
            Return New Font(sNomeFont, iSize)
        End If

    End Function

    Public Function INIGetColsAutosize() As Boolean
        ' Reads AdattaColonneAuto. The comparison with True is made as an integer, where True is
        ' -1, so only the -1 that INISaveGrid writes reads as true; 1 reads as false, and a
        ' missing key gives false.
        Dim sSezione As String = CodeArchitects.VB6Library.VB6Methods.App6.EXEName & "." & Me.Parent.Name & "." & Me.Tag
        Dim sResult As String

        sResult = inistring(sSezione, "AdattaColonneAuto")
        If Not sResult Is Nothing And sResult <> "" Then
            If CInt(sResult) = True Then
                Return True
            Else
                Return False
            End If
        Else
            Return False
        End If

    End Function

    ' create section of grid in ini file, and write grids image params in adequate section
    Private Function INICreate(ByRef sFile As String)
        ' Seeds the shared ImpostazioniGraficaGriglia section with the six colors
        ' CaricaGraficaSettaggiGriglia reads. Each value is an OLE color number that is later
        ' passed to ColorTranslator.FromOle.
        WriteIniString("ImpostazioniGraficaGriglia", "SfondoPrimaRiga", sFile, "16770764")
        WriteIniString("ImpostazioniGraficaGriglia", "SfondoSecondaRiga", sFile, "16777215")
        WriteIniString("ImpostazioniGraficaGriglia", "Testo", sFile, "0")
        WriteIniString("ImpostazioniGraficaGriglia", "ColoreGriglia", sFile, "8421376")
        WriteIniString("ImpostazioniGraficaGriglia", "IntestazioneGriglia", sFile, "16711680")
        WriteIniString("ImpostazioniGraficaGriglia", "IntestazioneTesto", sFile, "16777215")
    End Function

    Private Sub INIImpostaStampante()
        ' Loads the printer name and four print flags from this grid's section into the p_ fields.
        ' As in INIGetColsAutosize, only -1 reads as true, and a missing key gives false.
        Dim sSezione As String = CodeArchitects.VB6Library.VB6Methods.App6.EXEName & "." & Me.Parent.Name & "." & Me.Tag
        Dim sTemp As String
        p_sNomeStampante = inistring(sSezione, "NomeStampante")

        sTemp = inistring(sSezione, "SfondoBianco")
        If Not sTemp Is Nothing And sTemp <> "" Then
            If CInt(sTemp) = True Then
                p_bSfondoBianco = True
            Else
                p_bSfondoBianco = False
            End If
        Else
            p_bSfondoBianco = False
        End If

        sTemp = inistring(sSezione, "StampaColonnePiuRighe")
        If Not sTemp Is Nothing And sTemp <> "" Then
            If CInt(sTemp) = True Then
                p_bStampaColonnePiuRighe = True
            Else
                p_bStampaColonnePiuRighe = False
            End If
        Else
            p_bStampaColonnePiuRighe = False
        End If

        sTemp = inistring(sSezione, "AltezzaRigheAuto")

        If Not sTemp Is Nothing And sTemp <> "" Then
            If CInt(sTemp) = True Then
                p_bAltezzaRigheAuto = True
            Else
                p_bAltezzaRigheAuto = False
            End If
        Else
            p_bAltezzaRigheAuto = False
        End If

        sTemp = inistring(sSezione, "Landscape")

        If Not sTemp Is Nothing And sTemp <> "" Then
            If CInt(sTemp) = True Then
                p_bLandscape = True
            Else
                p_bLandscape = False
            End If
        Else
            p_bLandscape = False
        End If

    End Sub

    ''' <summary>
    ''' Writes this grid's settings and its split 0 column layout to p_sIniGriglie, under the grid's
    ''' own section unless sSezione names another. Flags are written as -1 or 0, the form the
    ''' readers treat as true and false.
    ''' </summary>
    Public Function INISaveGrid(bAdattaColonneAuto As Boolean, Optional sSezione As String = "") As Object
        Dim obDisplayColumn As C1.Win.C1TrueDBGrid.C1DisplayColumn

        If sSezione = "" Then
            sSezione = CodeArchitects.VB6Library.VB6Methods.App6.EXEName & "." & Me.Parent.Name & "." & Me.Tag
        End If
        ' imposto la stampante
        WriteIniString(sSezione, "NomeStampante", p_sIniGriglie, p_sNomeStampante)
        WriteIniString(sSezione, "SfondoBianco", p_sIniGriglie, If(p_bSfondoBianco = True, "-1", "0"))
        WriteIniString(sSezione, "StampaColonnePiuRighe", p_sIniGriglie, If(p_bStampaColonnePiuRighe = True, "-1", "0"))
        WriteIniString(sSezione, "AltezzaRigheAuto", p_sIniGriglie, If(p_bAltezzaRigheAuto = True, "-1", "0"))
        WriteIniString(sSezione, "Landscape", p_sIniGriglie, If(p_bLandscape = True, "-1", "0"))
        'imposto le impostazioni grafiche
        WriteIniString(sSezione, "FontName", p_sIniGriglie, Me.Font.FontFamily.Name)
        WriteIniString(sSezione, "FontSize", p_sIniGriglie, Me.Font.Size)
        WriteIniString(sSezione, "FontBold", p_sIniGriglie, If(Me.Font.Bold, "-1", "0"))
        WriteIniString(sSezione, "FontItalic", p_sIniGriglie, If(Me.Font.Italic, "-1", "0"))
        WriteIniString(sSezione, "AdattaColonneAuto", p_sIniGriglie, If(bAdattaColonneAuto = True, "-1", "0"))
        WriteIniString(sSezione, "RicalcolaColCarat", p_sIniGriglie, If(p_bLarghezzaColCar = True, "-1", "0"))
        WriteIniString(sSezione, "settato", p_sIniGriglie, "-1") 'per testare se la sezione è già presente


        'loop each column to write the representing values in griglie.ini
        For Each obDisplayColumn In Me.Splits(0).DisplayColumns
            WriteIniString(sSezione, obDisplayColumn.DataColumn.DataField & ".visible", p_sIniGriglie, If(obDisplayColumn.Visible = True, "-1", "0"))
            WriteIniString(sSezione, obDisplayColumn.DataColumn.DataField & ".order", p_sIniGriglie, ColIndex(obDisplayColumn))
            ' se è stato cambiato il font della griglia e si vuole comunque mantenere invariata la larghezza in carattere prima del cambiamento font
            If p_bLarghezzaColCar And Not p_OLDFont Is Nothing Then obDisplayColumn.Width = obDisplayColumn.Width / p_OLDFont.Size * Me.Font.Size
            WriteIniString(sSezione, obDisplayColumn.DataColumn.DataField & ".sizecol", p_sIniGriglie, obDisplayColumn.Width)
        Next obDisplayColumn

    End Function
    ''' <summary>
    ''' Puts the arguments in the API's order, where the value comes before the file name.
    ''' </summary>
    Private Sub WriteIniString(ByVal Section As String, ByVal Entry As String, ByVal File As String, ByVal Value As String)
        WritePrivateProfileString(Section, Entry, Value, File)
    End Sub

    ''' <summary>
    ''' Reads one key into a buffer of 128 spaces, so a longer value comes back cut short, and a
    ''' missing key gives the empty default. Trailing spaces are trimmed before the text goes
    ''' through sCleanStr.
    ''' </summary>
    Private Function inistring(ByVal sSection As String, ByVal sEntry As String, Optional ByVal sFile As String = "") As String
        Dim sTemp As String = ""

        If sFile = "" Then
            ' With no file given, the INI file in the startup folder is read.
            sFile = Application.StartupPath & "/griglie.ini"
        End If

        sTemp = Space(128)
        GetPrivateProfileString(sSection, sEntry, "", sTemp, Len(sTemp), sFile)
        sTemp = RTrim(sTemp)
        'stringa di ritorno x nessuna risposta Chr(32)
        inistring = sCleanStr(sTemp)
    End Function
#End Region

#Region "Avvolge l'imposatazione delle griglia letta da INI"

    Public Sub LstCellChangeFont(fntNewFont As Font, Optional iRow As Int16 = -1, Optional iCol As Int16 = -1)
        'Se esiste già lo spezzettamento della cella nella lista lo devo aggiornare se no aggiungerlo alla lista.
        'Alla funzione Struttura, in quanto più comoda di un array e quando mancano degli indici la lista non crea problemi
        'se no devo scrivere delle funzioni specifiche
        Dim lstResult As List(Of clsGridCellStyle) = (From cell In Me.p_lstCellStyle Where cell.iRowIndex = iRow And cell.iColIndex = iCol Select cell).ToList
        ' Entries are matched on the exact row and column pair, so a row -1 entry and a
        ' single-cell entry for the same column stay separate. When several entries match, only
        ' the first is updated.
        If lstResult.Count > 0 Then
            ' Only the font changes; colors already stored in the entry stay as they were.
            lstResult(0).Font = fntNewFont
        Else
            ' non esiste lo creo
            Dim obNewCellStyle As New clsGridCellStyle
            obNewCellStyle.Font = fntNewFont
            obNewCellStyle.iColIndex = iCol
            obNewCellStyle.iRowIndex = iRow
            p_lstCellStyle.Add(obNewCellStyle)
        End If
    End Sub

    ''' <summary>
    ''' Same update-or-add as LstCellChangeFont, for the fore color. The column adders call it with
    ''' row -1 for a whole-column color.
    ''' </summary>
    Public Sub LstCellChangeForeColore(clrForeColor As Color, Optional iRow As Int16 = -1, Optional iCol As Int16 = -1)
        'Se esiste già lo spezzettamento della cella nella lista lo devo aggiornare se no aggiungerlo alla lista.
        'Alla funzione Struttura, in quanto più comoda di un array e quando mancano degli indici la lista non crea problemi
        'se no devo scrivere delle funzioni specifiche
        Dim lstResult As List(Of clsGridCellStyle) = (From cell In Me.p_lstCellStyle Where cell.iRowIndex = iRow And cell.iColIndex = iCol Select cell).ToList
        If lstResult.Count > 0 Then
            lstResult(0).ForeColor = clrForeColor
        Else
            ' non esiste lo creo
            Dim obNewCellStyle As New clsGridCellStyle
            obNewCellStyle.ForeColor = clrForeColor
            obNewCellStyle.iColIndex = iCol
            obNewCellStyle.iRowIndex = iRow
            p_lstCellStyle.Add(obNewCellStyle)
        End If
    End Sub

    ''' <summary>
    ''' Same update-or-add, for the back color. A new entry gets only this color set, and later
    ''' calls for the same pair fill in its other properties.
    ''' </summary>
    Public Sub LstCellChangeBackcolor(clrBackColor As Color, Optional iRow As Int16 = -1, Optional iCol As Int16 = -1)
        'Se esiste già lo spezzettamento della cella nella lista lo devo aggiornare se no aggiungerlo alla lista.
        'Alla funzione Struttura, in quanto più comoda di un array e quando mancano degli indici la lista non crea problemi
        'se no devo scrivere delle funzioni specifiche
        Dim lstResult As List(Of clsGridCellStyle) = (From cell In Me.p_lstCellStyle Where cell.iRowIndex = iRow And cell.iColIndex = iCol Select cell).ToList
        If lstResult.Count > 0 Then
            lstResult(0).BackColor = clrBackColor
        Else
            ' non esiste lo creo
            Dim obNewCellStyle As New clsGridCellStyle
            obNewCellStyle.BackColor = clrBackColor
            obNewCellStyle.iColIndex = iCol
            obNewCellStyle.iRowIndex = iRow
            p_lstCellStyle.Add(obNewCellStyle)
        End If
    End Sub

#End Region

End Class
