Imports C1.Win.C1TrueDBGrid
Imports CodeArchitects.VB6Library.VB6Methods
Imports TdbGridNet

''' <summary>clsTdbGridNet on a form, as a program holds it, with griglie.ini beside the runner.</summary>
Public Class GridTests

    ''' <summary>
    ''' Every test reads and writes this one file, so each test that loads or checks saved settings
    ''' first deletes it or rewrites it whole.
    ''' </summary>
    Private Shared ReadOnly m_sIni As String = Application.StartupPath & "/griglie.ini"

    ''' <summary>
    ''' The grid gets a Tag and a named parent form because its saved section is named from the
    ''' executable name, the form name and the Tag, as in EXEName.frmIni.grd. The form is never
    ''' shown. Its fixed width of 500 is the width FillSizeGrid has to fill.
    ''' </summary>
    Private Shared Function NewGrid(sForm As String, Optional sTag As String = "grd") As clsTdbGridNet
        Dim frm As New Form With {.Name = sForm, .Width = 600, .Height = 300}
        Dim grd As New clsTdbGridNet With {.Tag = sTag, .Width = 500, .Height = 200}
        ' Adding the grid to the form's Controls sets its Parent. The section lookup needs the
        ' form's name from it, and a section without FontName falls back to the form's font
        ' family.
        frm.Controls.Add(grd)
        Return grd
    End Function

    ''' <summary>
    ''' Two rows of string, string, integer and string. The ETA values 40 and 35 are the keys the
    ''' value-item test translates.
    ''' </summary>
    Private Shared Function Table() As DataTable
        Dim tb As New DataTable
        tb.Columns.Add("NOME", GetType(String))
        tb.Columns.Add("CITTA", GetType(String))
        tb.Columns.Add("ETA", GetType(Integer))
        tb.Columns.Add("TEL", GetType(String))
        tb.Rows.Add("Mario", "Roma", 40, "06 123")
        tb.Rows.Add("Anna", "Milano", 35, "02 456")
        Return tb
    End Function

    ''' <summary>A grid as a form loads it: bound, its columns added, then its saved look.</summary>
    Private Shared Function LoadedGrid(sForm As String) As clsTdbGridNet
        ' The order matters: bind the data, add the columns, then load the saved look. Loading
        ' reorders, hides and resizes columns that must already exist.
        Dim grd = NewGrid(sForm)
        grd.DataSource = Table()
        grd.GrdColAdd("Nome", "NOME", 10)
        grd.GrdColAdd("Città", "CITTA", 8)
        grd.GrdColAdd("Età", "ETA", 4)
        grd.GrdColAdd("Telefono", "TEL", 8)
        grd.CaricaGraficaSettaggiGriglia()
        Return grd
    End Function

    ''' <summary>
    ''' Reads the DataField of each display column of split 0 in display order. A dragged or
    ''' restored layout therefore shows as, say, TEL,ETA,NOME,CITTA, while grd.Columns keeps the
    ''' order the columns were added.
    ''' </summary>
    Private Shared Function Order(grd As clsTdbGridNet) As String
        Return String.Join(",", grd.Splits(0).DisplayColumns.Select(Function(dc) dc.DataColumn.DataField))
    End Function

    ''' <summary>
    ''' Overwrites the whole file, so no section written by an earlier test survives.
    ''' </summary>
    Private Shared Sub WriteIni(sText As String)
        IO.File.WriteAllText(m_sIni, sText)
    End Sub

    <Fact>
    Public Sub INICheckContainsGrid_FindsTheSectionByItsSettatoKey()
        Dim grd = NewGrid("frmIni")
        ' There are four sections: the global one, one matching this form and Tag exactly, one for
        ' tag "other" written in upper case, and one that has a key but no settato.
        WriteIni("[ImpostazioniGraficaGriglia]" & vbCrLf & "Testo=0" & vbCrLf &
                 "[" & App6.EXEName & ".frmIni.grd]" & vbCrLf & "settato=-1" & vbCrLf &
                 "[" & App6.EXEName & ".FRMINI.OTHER]" & vbCrLf & "settato=-1" & vbCrLf &
                 "[" & App6.EXEName & ".frmIni.vuota]" & vbCrLf & "FontName=Arial" & vbCrLf)
        Assert.True(grd.INICheckContainsGrid())
        grd.Tag = "other"
        ' FRMINI.OTHER still matches form frmIni and Tag "other", so the section name is matched
        ' without regard to case.
        Assert.True(grd.INICheckContainsGrid())
        grd.Tag = "vuota"
        ' A section that exists but has no settato key counts as not containing the grid, the same
        ' as a missing section.
        Assert.False(grd.INICheckContainsGrid())
        grd.Tag = "nessuna"
        Assert.False(grd.INICheckContainsGrid())
    End Sub

    <Fact>
    Public Sub GrdColAdd_AddsColumnsWithCaptionAndDataField()
        Dim grd = NewGrid("frmCols")
        grd.DataSource = Table()
        ' Every optional argument is set on the first column. bButton turns on both Button and
        ' ButtonAlways. iColDividerStyle 0 becomes LineStyleEnum.None.
        grd.GrdColAdd("Nome", "NOME", 10, Alignment:=AlignHorzEnum.Far, bLocked:=True, bButton:=True, clrFooterBackColor:=Color.Yellow,
                      iColDividerStyle:=0, clrDividerColor:=Color.Red, clrBackColor:=Color.Beige, clrForeColor:=Color.Navy, bBold:=True)
        ' The Short overload takes a position in the bound table instead of a field name: 1
        ' resolves to CITTA and 2 to ETA.
        grd.GrdColAdd("Città", CShort(1), bVisible:=False)
        grd.GrdColAdd("Età", CShort(2))
        Assert.Equal(3, grd.Columns.Count)
        Assert.Equal("Nome", grd.Columns(0).Caption)
        Assert.Equal("NOME", grd.Columns(0).DataField)
        Assert.Equal("Città", grd.Columns(1).Caption)
        Assert.Equal("CITTA", grd.Columns(1).DataField)
        ' The width 10 goes through rConvertWidth, so it is not taken as pixels. ColWidth returns
        ' the converted value as an Integer.
        Assert.Equal(CInt(grd.rConvertWidth(10)), grd.ColWidth(0))
        ' no width: as wide as the caption, its widest text
        Assert.Equal(TextRenderer.MeasureText("Età", grd.ColFont(2)).Width, grd.ColWidth(2))
        Dim dc = grd.Splits(0).DisplayColumns(0)
        Assert.Equal({AlignHorzEnum.Far, True, True, True}, {dc.Style.HorizontalAlignment, dc.Locked, dc.Button, dc.ButtonAlways})
        Assert.Equal({Color.Yellow, Color.Red, Color.Beige, Color.Navy}, {dc.FooterStyle.BackColor, dc.ColumnDivider.Color, dc.Style.BackColor, dc.Style.ForeColor})
        Assert.Equal(LineStyleEnum.None, dc.ColumnDivider.Style)
        Assert.True(dc.Style.Font.Bold)
        Assert.False(grd.ColVisible(1))
        ' the column's colours and font are recorded for the whole column (row -1)
        Dim st = Assert.Single(grd.p_lstCellStyle)
        Assert.Equal({-1S, 0S}, {st.iRowIndex, st.iColIndex})
        Assert.Equal({Color.Beige, Color.Navy}, {st.BackColor.Value, st.ForeColor.Value})
        Assert.True(st.Font.Bold)
    End Sub

    <Fact>
    Public Sub GrdColAddCOM_AddsAnUnboundColumnInPixelsWithOleColours()
        ' GrdColAddCOM makes unbound columns with an empty DataField. Its width is in pixels: 80
        ' stays 80, with no rConvertWidth. Its colours are OLE integers.
        Dim grd = NewGrid("frmCom")
        ' iFooterForeColor 255 is OLE red, as the FooterStyle check below shows. siFontSize 12
        ' lands in the recorded style's font.
        grd.GrdColAddCOM("Totale", 80, Alignment:=AlignHorzEnum.Far, iBackColor:=ColorTranslator.ToOle(Color.Yellow), iFooterForeColor:=255, siFontSize:=12)
        grd.GrdColAddCOM("Note")
        Assert.Equal({"", ""}, {grd.Columns(0).DataField, grd.Columns(1).DataField})
        Assert.Equal(80, grd.ColWidth(0))
        Assert.Equal(TextRenderer.MeasureText("Note", grd.ColFont(1)).Width, grd.ColWidth(1))
        Dim dc = grd.Splits(0).DisplayColumns(0)
        Assert.Equal(AlignHorzEnum.Far, dc.Style.HorizontalAlignment)
        ' The colours are compared through ToArgb. A Color rebuilt from an OLE value does not
        ' equal the named Color.Yellow even when its ARGB is the same, because Color equality also
        ' compares the name.
        Assert.Equal(Color.Yellow.ToArgb, dc.Style.BackColor.ToArgb)
        Assert.Equal(Color.Red.ToArgb, dc.FooterStyle.ForeColor.ToArgb)
        Dim st = Assert.Single(grd.p_lstCellStyle)
        Assert.Equal({-1S, 0S}, {st.iRowIndex, st.iColIndex})
        Assert.Equal({Color.Yellow.ToArgb, 12}, {st.BackColor.Value.ToArgb, CInt(st.Font.Size)})
    End Sub

    <Fact>
    Public Sub GridButtonCancAdd_AndGridColFormat_ShapeTheirColumns()
        Dim grd = NewGrid("frmBtn")
        grd.DataSource = Table()
        grd.GrdColAdd("Nome", "NOME", 10)
        Dim iIndex As Short
        ' The new column's index comes back through the ByRef argument. One column already
        ' existed, so it is 1. The new column takes the caption X, is centred, and its width
        ' follows the bitmap's width of 40.
        grd.GridButtonCancAdd(iIndex, New Bitmap(40, 16))
        Assert.Equal(1S, iIndex)
        Dim dc = grd.Splits(0).DisplayColumns(1)
        Assert.Equal("X", dc.DataColumn.Caption)
        Assert.Equal({True, True}, {dc.Button, dc.ButtonAlways})
        Assert.Equal(AlignHorzEnum.Center, dc.Style.HorizontalAlignment)
        Assert.Equal(40, dc.Width)

        ' GridColFormat rebuilds column 0 in place: caption, DataField, width, lock and font are
        ' all replaced, so NOME becomes TEL. The single style entry shows that the button column
        ' recorded none.
        grd.GridColFormat(grd, 0, "Telefono", "TEL", 6, bLocked:=True, clrBackColor:=Color.Pink, siFontSize:=14)
        Assert.Equal({"Telefono", "TEL"}, {grd.Columns(0).Caption, grd.Columns(0).DataField})
        Assert.Equal(CInt(grd.rConvertWidth(6)), grd.ColWidth(0))
        Assert.True(grd.ColLocked(0))
        Assert.Equal(14, CInt(grd.ColFont(0).Size))
        Dim st = Assert.Single(grd.p_lstCellStyle)
        Assert.Equal({-1S, 0S}, {st.iRowIndex, st.iColIndex})
        Assert.Equal(Color.Pink, st.BackColor.Value)
    End Sub

    <Fact>
    Public Sub ValueItems_FromATableAndOneByOne()
        Dim grd = NewGrid("frmVal")
        grd.DataSource = Table()
        ' No width is given, so both columns start as wide as their captions.
        grd.GrdColAdd("Città", "CITTA")
        grd.GrdColAdd("Età", "ETA")
        Dim sn As New DataTable
        sn.Columns.Add("ID", GetType(Integer))
        sn.Columns.Add("TESTO", GetType(String))
        sn.Rows.Add(40, "quaranta")
        sn.Rows.Add(35, "trentacinque")
        ' The first column of the table gives the keys and the second gives the text. The column
        ' is found by its caption Età. With True, a blank item keyed 0 comes before the table's
        ' rows, as the expected "0=;" shows.
        grd.GrdColValueitemsAddSn(sn, "Età", True)
        Dim sc As New DataTable
        sc.Columns.Add("NOME", GetType(String))
        sc.Columns.Add("SIGLA", GetType(String))
        sc.Rows.Add("Roma", "RM")
        ' Here the column is named by its DataField rather than its caption. Without the flag, no
        ' blank item is added.
        grd.GrdColValueitemsAddSn(sc, "CITTA")
        grd.GrdColValueitemsAddValue("Città", "Milano", "MI", GetType(String))
        ' Items can also be appended one at a time, by caption or by data index. They follow those
        ' from the table in the order added.
        grd.GrdColValueitemsAddValue(0, "Napoli", "NA", GetType(String))
        Dim Items = Function(i As Integer) String.Join(";", grd.Columns(i).ValueItems.Values.Select(Function(v) v.Value & "=" & v.DisplayValue))
        Assert.Equal("0=;40=quaranta;35=trentacinque", Items(1))
        Assert.Equal("Roma=RM;Milano=MI;Napoli=NA", Items(0))
        ' Both columns end with Translate and Validate on, whichever call filled them.
        Assert.Equal({True, True, True, True}, {grd.Columns(0).ValueItems.Translate, grd.Columns(0).ValueItems.Validate,
                                                grd.Columns(1).ValueItems.Translate, grd.Columns(1).ValueItems.Validate})
    End Sub

    <Fact>
    Public Sub FillSizeGrid_WidensInProportionOrShrinksUntilNoScrollBar()
        Dim grd = NewGrid("frmFill")
        grd.DataSource = Table()
        grd.GrdColAdd("Nome", "NOME", 10)
        grd.GrdColAdd("Città", "CITTA", 5)
        grd.GrdColAdd("Età", "ETA", 5, bVisible:=False)
        ' A literal goes to the ByRef index, so the returned index is dropped. The button becomes
        ' data column 3, and iVisible counts it while leaving the hidden ETA out.
        grd.GridButtonCancAdd(0, New Bitmap(20, 16))
        ' The ratio is taken before filling. Widening must keep it within 0.03, so the spare
        ' pixels are shared in proportion to the current widths.
        Dim rRatio As Double = grd.ColWidth(0) / grd.ColWidth(1)
        Dim iVisible = Function() grd.ColWidth(0) + grd.ColWidth(1) + grd.ColWidth(3)
        Assert.True(iVisible() < 400)
        grd.FillSizeGrid()
        Assert.False(grd.HScrollBar.Visible)
        ' The total may fall up to 3 pixels short of the grid's width, which leaves room for the
        ' rounding lost when widths are split.
        Assert.InRange(iVisible(), grd.Width - 3, grd.Width)
        Assert.InRange(grd.ColWidth(0) / grd.ColWidth(1), rRatio - 0.03, rRatio + 0.03)
        ' too wide: the columns give up pixels until the scroll bar goes
        grd.ColWidth(0) = 400
        grd.ColWidth(1) = 300
        grd.FillSizeGrid()
        Assert.False(grd.HScrollBar.Visible)
        Assert.InRange(iVisible(), grd.Width - 3, grd.Width)
    End Sub

    <Fact>
    Public Sub ChangeFont_ReachesEveryColumnOfEverySplit()
        Dim grd = NewGrid("frmFont")
        grd.DataSource = Table()
        grd.GrdColAdd("Nome", "NOME", 10, bBold:=True)
        grd.GrdColAdd("Città", "CITTA", 8)
        ' InsertHorizontalSplit gives a second split with its own DisplayColumns and styles. The
        ' 20-point font set on one of its columns checks that ChangeFont reaches split 1 too.
        grd.InsertHorizontalSplit(1)
        grd.Splits(1).DisplayColumns(1).Style.Font = New Font("Arial", 20)
        grd.ChangeFont(New Font("Arial", 12, FontStyle.Italic))
        Assert.Equal(12, CInt(grd.Font.Size))
        For i = 0 To 1
            For Each dc As C1DisplayColumn In grd.Splits(i).DisplayColumns
                ' The new font replaces each column's font whole. The bold from bBold and the
                ' 20-point size are both gone, and italic comes from the new font.
                Assert.Equal({12, True, False}, {CInt(dc.Style.Font.Size), dc.Style.Font.Italic, dc.Style.Font.Bold})
            Next
        Next
    End Sub

    <Fact>
    Public Sub CaricaGraficaSettaggiGriglia_WithoutSavedSection_CreatesTheIniAndAppliesTheDefaults()
        ' With the file gone, no saved section exists, so the default path is taken.
        IO.File.Delete(m_sIni)
        Dim grd = NewGrid("frmDefault")
        grd.DataSource = Table()
        grd.GrdColAdd("Nome", "NOME", 10, bBold:=True, siFontSize:=14)
        ' That path writes the ini with the global defaults, checked through IntestazioneGriglia.
        ' It applies Arial 8 to the grid and columns, overriding the column's bold at 14.
        ' AllowAddNew follows bAllowAddNew.
        grd.CaricaGraficaSettaggiGriglia(bAllowAddNew:=True)
        Assert.True(IO.File.Exists(m_sIni))
        Assert.Equal("16711680", modCommon.inistring("ImpostazioniGraficaGriglia", "IntestazioneGriglia", m_sIni))
        Assert.Equal(New Font("Arial", 8).Name, grd.Font.Name)
        Assert.Equal({8, False}, {CInt(grd.ColFont(0).Size), grd.ColFont(0).Bold})
        Dim dc = grd.Splits(0).DisplayColumns(0)
        ' The colours are compared in OLE form, the same integers the ini stores.
        Assert.Equal({16770764, 16777215, 8421376, 16711680, 16777215, 0},
                     {grd.EvenRowStyle.BackColor, grd.OddRowStyle.BackColor, grd.RowDivider.Color, dc.HeadingStyle.BackColor,
                      dc.HeadingStyle.ForeColor, grd.Style.ForeColor}.Select(Function(c) ColorTranslator.ToOle(c)))
        Assert.Equal({True, True, False, False}, {grd.AlternatingRows, grd.AllowAddNew, grd.RecordSelectors, grd.AllowSort})
    End Sub

    <Fact>
    Public Sub INISaveGrid_BringsMovedHiddenAndResizedColumnsAndTheFontBackOnANewForm()
        IO.File.Delete(m_sIni)
        ' The file was just deleted, so this first load writes the defaults before the layout is
        ' changed.
        Dim grd = LoadedGrid("frmRound")
        ' a person drags the columns into the order TEL, ETA, NOME, CITTA, hides CITTA, widens
        ' NOME and picks a bigger bold font
        Dim lst = grd.Splits(0).DisplayColumns.ToList()
        ' lst holds the display columns taken before any move, so IndexOf finds each one wherever
        ' it has moved. Removing and appending 3, 2, 0, 1 leaves TEL, ETA, NOME, CITTA, as a drag
        ' would.
        For Each i In {3, 2, 0, 1}
            grd.Splits(0).DisplayColumns.RemoveAt(grd.Splits(0).DisplayColumns.IndexOf(lst(i)))
            grd.Splits(0).DisplayColumns.Insert(grd.Splits(0).DisplayColumns.Count, lst(i))
        Next
        Assert.Equal("TEL,ETA,NOME,CITTA", Order(grd))
        grd.ColVisible("CITTA") = False
        grd.ColWidth("NOME") = 123
        grd.ChangeFont(New Font("Arial", 11, FontStyle.Bold))
        grd.p_bSfondoBianco = True
        ' The grid's section gets booleans as -1 or 0, each column's display position as .order
        ' (NOME is at 2) and hidden columns as .visible=0.
        grd.INISaveGrid(False)
        Dim sSection = App6.EXEName & ".frmRound.grd"
        Assert.Equal({"-1", "0", "2", "0"}, {"SfondoBianco", "Landscape", "NOME.order", "CITTA.visible"}.Select(Function(k) modCommon.inistring(sSection, k, m_sIni)))

        ' A grid on a form of the same name reads the same section and restores the order, the
        ' hidden column, the width of 123 and the 11-point bold font. The column fonts follow the
        ' grid's size, and no printer name is restored.
        Dim grd2 = LoadedGrid("frmRound")
        Assert.Equal("TEL,ETA,NOME,CITTA", Order(grd2))
        Assert.Equal({False, True}, {grd2.ColVisible("CITTA"), grd2.ColVisible("ETA")})
        Assert.Equal(123, grd2.ColWidth("NOME"))
        Assert.Equal({11, True}, {CInt(grd2.Font.Size), grd2.Font.Bold})
        Assert.Equal(11, CInt(grd2.ColFont(0).Size))
        Assert.True(grd2.p_bSfondoBianco)
        Assert.Equal("", grd2.p_sNomeStampante)

        ' the same layout on a form whose grid now has only NOME and CITTA (saved at 2 and 3)
        Dim grd3 = NewGrid("frmRound")
        grd3.DataSource = Table()
        grd3.GrdColAdd("Città", "CITTA", 8)
        grd3.GrdColAdd("Nome", "NOME", 10)
        grd3.CaricaGraficaSettaggiGriglia()
        Assert.Equal("NOME,CITTA", Order(grd3))
    End Sub

    <Fact>
    Public Sub SavedSection_OnlyMinusOneIsTrueAndMissingKeysKeepTheDefaults()
        ' Only Landscape is written as -1. SfondoBianco and the other flags written as 1 or 0 read
        ' as false, and keys not written keep their defaults. SfondoPrimaRiga 255 is OLE red.
        WriteIni("[ImpostazioniGraficaGriglia]" & vbCrLf & "SfondoPrimaRiga=255" & vbCrLf & "SfondoSecondaRiga=0" & vbCrLf & "Testo=0" & vbCrLf &
                 "ColoreGriglia=0" & vbCrLf & "IntestazioneGriglia=0" & vbCrLf & "IntestazioneTesto=0" & vbCrLf &
                 "[" & App6.EXEName & ".frmFlags.grd]" & vbCrLf & "settato=-1" & vbCrLf & "SfondoBianco=1" & vbCrLf &
                 "Landscape=-1" & vbCrLf & "StampaColonnePiuRighe=0" & vbCrLf & "RicalcolaColCarat=1" & vbCrLf & "AdattaColonneAuto=1" & vbCrLf &
                 "FontSize=12" & vbCrLf & "NOME.visible=1" & vbCrLf & "CITTA.visible=0" & vbCrLf)
        Dim grd = NewGrid("frmFlags")
        grd.DataSource = Table()
        grd.GrdColAdd("Nome", "NOME", 10)
        grd.GrdColAdd("Città", "CITTA", 8)
        grd.GrdColAdd("Età", "ETA", 4)
        ' The width is read before loading so the test can show that AdattaColonneAuto=1 leaves it
        ' unchanged.
        Dim iEta = grd.ColWidth(2)
        grd.CaricaGraficaSettaggiGriglia()
        Assert.Equal({False, True, False, False, True}, {grd.p_bSfondoBianco, grd.p_bLandscape, grd.p_bStampaColonnePiuRighe, grd.p_bAltezzaRigheAuto, grd.p_bLarghezzaColCar})
        ' NOME.visible=1 leaves NOME shown and CITTA.visible=0 hides CITTA. ETA has no key and
        ' stays visible.
        Assert.Equal({True, False, True}, {grd.ColVisible(0), grd.ColVisible(1), grd.ColVisible(2)})
        ' AdattaColonneAuto=1 is not -1: no autosize, the width stays
        Assert.Equal(iEta, grd.ColWidth(2))
        ' No .order keys are written, so the columns keep the order they were added.
        Assert.Equal("NOME,CITTA,ETA", Order(grd))
        ' no FontName: the form's family at the saved size
        Assert.Equal(grd.Parent.Font.FontFamily.Name, grd.Font.FontFamily.Name)
        Assert.Equal(12, CInt(grd.Font.Size))
        Assert.Equal(Color.Red.ToArgb, grd.EvenRowStyle.BackColor.ToArgb)
    End Sub

    <Fact>
    Public Sub ColoriGriglia_ColoursRowsHeadingsAndTheDividersOfEverySplit()
        Dim grd = NewGrid("frmColori")
        grd.DataSource = Table()
        grd.GrdColAdd("Nome", "NOME", 10)
        grd.GrdColAdd("Città", "CITTA", 8)
        grd.InsertHorizontalSplit(1)
        ' One clsGrdSettings object carries the row, text, heading and divider colours and styles,
        ' so a single call sets them all.
        grd.ColoriGriglia(New clsGrdSettings With {.OddRowBackColor = Color.Linen, .EvenRowBackColor = Color.Honeydew, .TextColor = Color.Maroon,
                          .RowDividerStyle = LineStyleEnum.None, .RowDividerColor = Color.Gray, .ColumnDividerStyle = LineStyleEnum.Single,
                          .ColumnDividerColor = Color.Teal, .CaptionBackColor = Color.Navy, .CaptionTextColor = Color.White})
        Assert.True(grd.AlternatingRows)
        Assert.Equal({Color.Linen, Color.Honeydew, Color.Maroon, Color.Gray, Color.Navy, Color.White},
                     {grd.OddRowStyle.BackColor, grd.EvenRowStyle.BackColor, grd.ForeColor, grd.RowDivider.Color, grd.HeadingStyle.BackColor, grd.HeadingStyle.ForeColor})
        Assert.Equal(LineStyleEnum.None, grd.RowDivider.Style)
        For i = 0 To 1
            ' The column divider is a per-column setting, so it is applied to every display column
            ' of both splits. The row divider and headings are set once for the grid.
            Assert.All(grd.Splits(i).DisplayColumns, Sub(dc) Assert.Equal(Color.Teal, dc.ColumnDivider.Color))
        Next
        Assert.Equal(BorderStyle.Fixed3D, grd.BorderStyle)
    End Sub

    <Fact>
    Public Sub ColumnProperties_FollowDataColumnsWhenTheDisplayOrderDiffers()
        Dim grd = NewGrid("frmProps")
        grd.DataSource = Table()
        grd.GrdColAdd("Nome", "NOME", 10)
        grd.GrdColAdd("Città", "CITTA", 8)
        grd.GrdColAdd("Età", "ETA", 4)
        ' ETA shown first, as a restored layout may have it
        Dim dcEta = grd.Splits(0).DisplayColumns(2)
        ' Moving ETA's display column to the front makes display position 0 hold data column 2.
        ' The helpers below must translate between the two indexes.
        grd.Splits(0).DisplayColumns.RemoveAt(2)
        grd.Splits(0).DisplayColumns.Insert(0, dcEta)
        Assert.Same(grd.Columns(2), grd.GetDataColFromDispCol(0))
        Assert.Same(dcEta, grd.GetDispColFromDataColum(2))
        ' ColIndex returns the display position for a display column, and the data index for a
        ' data column or a caption.
        Assert.Equal({0, 2, 2}, {grd.ColIndex(dcEta), grd.ColIndex(grd.Columns(2)), grd.ColIndex("Età")})
        ' An Integer index here is a data index. Setting column 2 widens ETA's display column even
        ' though it is shown first.
        grd.ColWidth(2) = 70
        Assert.Equal(70, dcEta.Width)
        Assert.Equal(grd.ColWidth(0) + grd.ColWidth(1), grd.ColLeft(2))
        Assert.Equal(grd.ColLeft(2), grd.ColLeft("Età"))
        grd.ColWidth("Età") = 1
        ' Autosizing from a width of 1 returns to the caption's width, since the ETA values 40 and
        ' 35 are narrower than "Età".
        grd.ColAutosize("Età")
        Assert.Equal(TextRenderer.MeasureText("Età", dcEta.Style.Font).Width, dcEta.Width)
        ' The assigned font is the base, and the bold and size arguments of the indexed setter
        ' override it, giving bold at 14.
        grd.ColFont(2, True, , 14) = grd.Font
        Assert.Equal({True, True}, {dcEta.Style.Font.Bold, dcEta.Style.Font.Size = 14})
        grd.ColVisible(grd.Columns(0)) = False
        grd.ColVisible("Città") = False
        grd.ColLocked(2) = True
        Assert.Equal({False, False, True, True}, {grd.ColVisible(0), grd.ColVisible(1), grd.ColVisible(2), dcEta.Locked})
        grd.Splits(0).DisplayColumns("Città").Style.BackColor = Color.Orange
        ' The footer takes the back colour already on the column's style, here orange.
        grd.FooterAndColSameBackColor("Città")
        Assert.Equal(Color.Orange, grd.ColFooterBackColor(1))
        ' The selection holds bookmarks 1 and 3. IsSelected(3) gives its position, 1, and the
        ' default indexer maps a bookmark to its position the same way.
        grd.SelectedRows.AddRange({1, 3})
        ' a bookmark that is not selected is not at any position
        Assert.Equal({1, 0, -1}, {grd.IsSelected(3), grd(1), grd(7)})
    End Sub

    <Fact>
    Public Sub LstCellChange_AddsAStylePerCellAndUpdatesIt()
        ' No data or columns are needed. The style list is keyed only by row and column indexes.
        Dim grd = NewGrid("frmCells")
        grd.LstCellChangeBackcolor(Color.Red, 1, 2)
        grd.LstCellChangeForeColore(Color.Blue, 1, 2)
        grd.LstCellChangeFont(New Font("Arial", 9), 1, 2)
        ' Changing cell 1,2 again updates its existing entry instead of adding one. The fore
        ' colour and font set earlier stay in place.
        grd.LstCellChangeBackcolor(Color.Green, 1, 2)
        ' Row 0 of the same column is a different cell, so it gets a second entry.
        grd.LstCellChangeBackcolor(Color.Yellow, 0, 2)
        Assert.Equal(2, grd.p_lstCellStyle.Count)
        Dim st = grd.p_lstCellStyle(0)
        Assert.Equal({1S, 2S}, {st.iRowIndex, st.iColIndex})
        Assert.Equal({Color.Green, Color.Blue}, {st.BackColor.Value, st.ForeColor.Value})
        Assert.Equal(9, CInt(st.Font.Size))
    End Sub

    <Fact>
    Public Sub ModCommon_InistringSCleanStrAndTheTypesEFieldTypeADOSorts()
        ' The key is written with spaces around the equals sign. inistring matches section and key
        ' regardless of case, trims the value, and gives an empty string for a missing key.
        WriteIni("[Sezione]" & vbCrLf & "Chiave = abc" & vbCrLf)
        Assert.Equal("abc", modCommon.inistring("SEZIONE", "chiave", m_sIni))
        Assert.Equal("", modCommon.inistring("Sezione", "manca", m_sIni))
        ' sCleanStr keeps only the text before the first null character.
        Assert.Equal("ab", modCommon.sCleanStr("ab" & vbNullChar & "cd"))
        For Each t In {GetType(Short), GetType(Integer), GetType(Long), GetType(Decimal), GetType(Double), GetType(Single)}
            Assert.Equal(modCommon.ESQLFIELDTYPE.FTNUMERIC, modCommon.eFieldTypeADO(t))
        Next
        Assert.Equal({0, 2, 3}, {GetType(String), GetType(Boolean), GetType(DateTime)}.Select(Function(t) CInt(modCommon.eFieldTypeADO(t))))
        ' a type it leaves aside gives -1 quietly; one it does not know also says so
        Dim e As Integer
        ' Answered collects the messages raised during the call. Byte raises none, while Object
        ' raises exactly one, answered with OK.
        Assert.Empty(Answered(Sub() e = modCommon.eFieldTypeADO(GetType(Byte))))
        Assert.Equal(-1, e)
        Dim lst = Answered(Sub() e = modCommon.eFieldTypeADO(GetType(Object)))
        Assert.Equal(-1, e)
        Assert.Equal("TdbGridNet: OK", Assert.Single(lst))
    End Sub

End Class
