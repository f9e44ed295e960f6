' Applies colors, fonts and row heights to the wrapped grid m_tdbGrid, records per-cell style
' overrides, and exports grids to an .xls workbook through NPOI. GridCaricaGrafica stores the
' chosen colors on the grid and applies them. GridAddCellStyle records overrides that the export
' later matches by row, visible column, current text and number format. ExportToExcel checks the
' target folder and passes the grid in a one-item list to ExportGridToExcel, which builds the
' sheet block by block and then saves the whole workbook. FormatXlsValue turns each cell's text
' into the typed value written to the sheet, using the column's number format.
Imports C1.Win.C1TrueDBGrid
Imports System.Windows.Forms.TextRenderer
Imports TdbGridNet
Imports NPOI
Imports NPOI.Util
Imports NPOI.HSSF.UserModel
Imports NPOI.HSSF.Util
Imports NPOI.POIFS.FileSystem
Imports System.Math
Imports NPOI.SS.UserModel
Imports System.Text.RegularExpressions

Partial Public Class clsPrinter

#Region " Interface Methods "

    ''' <summary>
    ''' Copies the flags and the OLE colors onto the grid's own properties, so the export can later
    ''' read the same colors back from the grid. After that it applies them to the row styles, the
    ''' fonts and every display column.
    ''' </summary>
    Public Sub GridCaricaGrafica(ByVal sNomeStampante_OLD As String, ByVal bSfondoBianco As Boolean, ByVal bStampaColonnePiuRighe As Boolean, ByVal bAltezzaRigheAuto As Boolean, ByVal bLandScape As Boolean, ByVal iGridDividerColor As Integer, ByVal iGridHeaderTextColor As Integer, ByVal iGridHeaderBackColor As Integer, ByVal iGridTextColor As Integer, ByVal iEvenRowColor As Integer, ByVal iOddRowColor As Integer, ByVal sGrdFontName As String, ByVal iGrdFontSize As Integer)

        m_tdbGrid.p_bSfondoBianco = bSfondoBianco
        m_tdbGrid.p_bStampaColonnePiuRighe = bStampaColonnePiuRighe
        m_tdbGrid.p_bAltezzaRigheAuto = bAltezzaRigheAuto
        m_tdbGrid.p_bLandscape = bLandScape

        ' ColorTranslator.FromOle reads an OLE color, where the low byte is red. For example, 255
        ' gives pure red.
        m_tdbGrid.p_GridDivederColor = ColorTranslator.FromOle(iGridDividerColor)
        m_tdbGrid.p_GridHeaderTextColor = ColorTranslator.FromOle(iGridHeaderTextColor)
        m_tdbGrid.p_GridHeaderTextBackColor = ColorTranslator.FromOle(iGridHeaderBackColor)
        m_tdbGrid.p_GridTextColor = ColorTranslator.FromOle(iGridTextColor)

        m_tdbGrid.p_EvenRowColor = ColorTranslator.FromOle(iEvenRowColor)
        m_tdbGrid.p_OddRowColor = ColorTranslator.FromOle(iOddRowColor)

        ' EvenRowStyle and OddRowStyle take effect only while AlternatingRows is on, so the two
        ' back colors below depend on this line.
        m_tdbGrid.AlternatingRows = True
        m_tdbGrid.EvenRowStyle.BackColor = m_tdbGrid.p_EvenRowColor
        m_tdbGrid.OddRowStyle.BackColor = m_tdbGrid.p_OddRowColor
        m_tdbGrid.CaptionStyle.BackColor = Color.AliceBlue
        m_tdbGrid.CaptionStyle.ForeColor = Color.White

        'Carica il rowheigth
        Using fntMisura As New Font(sGrdFontName, iGrdFontSize)
            ' The row height is the pixel height of a single "L" in the requested font, so rows
            ' fit one line of text. The measuring font is disposed at End Using, which is why the
            ' grid gets its own Font instance on the next line.
            m_tdbGrid.RowHeight = MeasureText("L", fntMisura).Height
        End Using
        m_tdbGrid.Font = New Font(sGrdFontName, iGrdFontSize)

        m_tdbGrid.RowDivider.Color = m_tdbGrid.p_GridDivederColor
        m_tdbGrid.Style.ForeColor = m_tdbGrid.p_GridTextColor

        'carica proprietà grid
        For I_SPLIT As Int16 = 0 To m_tdbGrid.Splits.Count - 1
            ' Every split is visited, because each split has its own caption height and its own
            ' set of display columns. The caption height is set again on each column pass with the
            ' same value.
            For iColDisplay As Int16 = 0 To m_tdbGrid.Splits(I_SPLIT).DisplayColumns.Count - 1
                ' Uses the grid font assigned above, so the caption height matches the data row
                ' height.
                m_tdbGrid.Splits(I_SPLIT).ColumnCaptionHeight = MeasureText("L", m_tdbGrid.Font).Height
                m_tdbGrid.Splits(I_SPLIT).DisplayColumns(iColDisplay).HeadingStyle.BackColor = m_tdbGrid.p_GridHeaderTextBackColor
                m_tdbGrid.Splits(I_SPLIT).DisplayColumns(iColDisplay).HeadingStyle.ForeColor = m_tdbGrid.p_GridHeaderTextColor
                m_tdbGrid.Splits(I_SPLIT).DisplayColumns(iColDisplay).ColumnDivider.Color = m_tdbGrid.p_GridDivederColor

                ' Wrapping is turned off so that cell text stays on the single line that the
                ' measured row height allows.
                m_tdbGrid.Splits(I_SPLIT).DisplayColumns(iColDisplay).Style.WrapText = False

            Next
        Next
    End Sub

    ''' <summary>
    ''' Every argument left at its default (-1, "" or False) skips its part, so one call can set
    ''' only a back color, only a fore color, only a font, or any mix of these. The row and column
    ''' go unchanged to the grid's LstCellChange methods.
    ''' </summary>
    Public Sub GridAddCellStyle(Optional ByVal iRow As Integer = -1, Optional ByVal iCol As Integer = -1, Optional ByVal iBackColor As Integer = -1, Optional ByVal iForeColor As Integer = -1, Optional ByVal sFontName As String = "", Optional ByVal iFontSize As Integer = -1, Optional ByVal bFontBold As Boolean = False, Optional ByVal bFontItalic As Boolean = False, Optional ByVal bFontUnderline As Boolean = False)
        'Carica il backColor
        If iBackColor > -1 Then
            m_tdbGrid.LstCellChangeBackcolor(ColorTranslator.FromOle(iBackColor), iRow, iCol)
        End If
        'Carica il foreColor
        If iForeColor > -1 Then
            m_tdbGrid.LstCellChangeForeColore(ColorTranslator.FromOle(iForeColor), iRow, iCol)
        End If
        'Carica il Font
        If sFontName.Length > 0 And iFontSize > -1 Then
            Dim fcell As Font
            ' The three flags give eight combinations, and each one reaches exactly one branch.
            ' For example, bold plus underline gives Bold Or Underline, and all three False fall
            ' to the regular font in Else.
            If bFontBold And bFontItalic And bFontUnderline Then
                fcell = New Font(sFontName, iFontSize, FontStyle.Bold Or FontStyle.Italic Or FontStyle.Underline)
            ElseIf bFontBold And bFontItalic And Not bFontUnderline Then
                fcell = New Font(sFontName, iFontSize, FontStyle.Bold Or FontStyle.Italic)
            ElseIf bFontBold And bFontUnderline And Not bFontItalic Then
                fcell = New Font(sFontName, iFontSize, FontStyle.Bold Or FontStyle.Underline)
            ElseIf bFontItalic And bFontUnderline And Not bFontBold Then
                fcell = New Font(sFontName, iFontSize, FontStyle.Italic Or FontStyle.Underline)
            ElseIf bFontBold And Not bFontItalic And Not bFontUnderline Then
                fcell = New Font(sFontName, iFontSize, FontStyle.Bold)
            ElseIf Not bFontBold And bFontItalic And Not bFontUnderline Then
                fcell = New Font(sFontName, iFontSize, FontStyle.Italic)
            ElseIf Not bFontBold And Not bFontItalic And bFontUnderline Then
                fcell = New Font(sFontName, iFontSize, FontStyle.Underline)
            Else
                fcell = New Font(sFontName, iFontSize)
            End If
            m_tdbGrid.LstCellChangeFont(fcell, iRow, iCol)
        End If
        ' The export applies the style only while the cell keeps this text and format.
        If iRow > -1 And iCol > -1 Then
            ' This runs only when both the row and the column are explicit. Every stored entry for
            ' that cell gets the cell's current value and the column format. ExportGridToExcel
            ' compares both against the values at export time.
            For Each cell As clsGridCellStyle In m_tdbGrid.p_lstCellStyle.Where(Function(c) c.iRowIndex = iRow And c.iColIndex = iCol)
                cell.oCurrentText = GridCellValue(iRow, iCol)
                ' The format is lowercased because the export lowercases NumberFormat before
                ' comparing, so a difference in case alone cannot block the match.
                cell.oFormat = m_tdbGrid.Columns(iCol).NumberFormat.ToLower
            Next
        End If

    End Sub

    Public Sub GridFooterEnable(ByVal bEnable As Boolean)
        m_tdbGrid.ColumnFooters = bEnable
    End Sub

    ''' <summary>
    ''' Footer text appears only when footers are on through GridFooterEnable, and the export writes
    ''' a footer row only in that case.
    ''' </summary>
    Public Sub GridFooterText(ByVal iCol As Integer, ByVal sText As String)
        m_tdbGrid.Columns(iCol).FooterText = sText
    End Sub

#End Region

#Region " Valrolix Object "

    Public Sub AddObjEutotel(ByVal objToPrint As clsValrolix)
        m_lstObjToPrint.Add(objToPrint)
    End Sub

    Public Sub ClearListValrolix()
        m_lstObjToPrint.Clear()
    End Sub

#End Region

#Region " Export Methods "

    ''' <summary>
    ''' Does nothing when no grid is set. A missing folder shows an error and writes no file. Any
    ''' exception raised here is caught and shown, so callers never see it.
    ''' </summary>
    Public Sub ExportToExcel(ByVal sFilePath As String, ByVal sShettName As String, ByVal bAppend As Boolean)
        Dim lstTdbGrid As New List(Of clsTdbGridNet)
        Try
            If Not IsNothing(m_tdbGrid) Then
                Dim sFolder As String = System.IO.Path.GetDirectoryName(sFilePath)
                If System.IO.Directory.Exists(sFolder) Then
                    'Carica lista degli objTdbgrig da esportare su XLS file
                    lstTdbGrid.Add(m_tdbGrid)

                    ' ExportGridToExcel shows its own message and returns False on failure, so
                    ' only success leads to the open-file question.
                    If ExportGridToExcel(lstTdbGrid, sFilePath, sShettName, bAppend) Then
                        If System.Windows.Forms.MessageBox.Show("Il file " & sFilePath & " è stato generato correttamente!" & System.Environment.NewLine & "Si desidera aprire il file Excel appena generato?", "File Generato Correttamente!", System.Windows.Forms.MessageBoxButtons.YesNo, System.Windows.Forms.MessageBoxIcon.Question) = System.Windows.Forms.DialogResult.Yes Then
                            ' Process.Start on the file path opens it with the application
                            ' associated with its extension.
                            System.Diagnostics.Process.Start(sFilePath)
                        End If
                    End If
                Else
                    System.Windows.Forms.MessageBox.Show("Attenzione la cartella non esiste!", "Errore path di salvataggio!", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
                End If

            End If
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("Attenzione errore durante export excel!" & System.Environment.NewLine & ex.Message, "Errore export excel!", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Builds the whole workbook in memory first and writes the file only if that succeeds.
    ''' Styleindex always points into m_lstCellStyle: slot 0 is a plain style, the CELLDEFAULTSTYLE
    ''' values are read after CreateDefaultCellStyles runs, and overrides come from FindCellStyle.
    ''' </summary>
    Private Function ExportGridToExcel(ByRef lstTdbGrid As List(Of clsTdbGridNet), ByVal sFilePath As String, ByVal sShettName As String, ByVal bAppend As Boolean) As Boolean
        ' The list and the color counter are rebuilt on each call, because HSSF styles and palette
        ' slots belong to a single workbook and can't be carried into the next export.
        m_lstCellStyle = New List(Of HSSFCellStyle)

        'indice dei colori personalizzati
        m_iIndexColor = COLORSTART

        Dim lstCellStyle As List(Of clsGridCellStyle)

        'Carica il file xls
        Dim filexls As New NPOI.HSSF.UserModel.HSSFWorkbook

        Try
            ' With bAppend set and the file present, the empty workbook is replaced by the
            ' existing file, so its other sheets are kept. In every other case a new workbook is
            ' written.
            If bAppend Then
                If System.IO.File.Exists(sFilePath) Then
                    ' The file is opened read-only and closed at End Using, before the same path
                    ' is recreated at the end of this function.
                    Using file_excel As New System.IO.FileStream(sFilePath, System.IO.FileMode.Open, System.IO.FileAccess.Read)
                        filexls = New NPOI.HSSF.UserModel.HSSFWorkbook(file_excel)
                    End Using
                End If
            End If

            'Rimuove gli eventuali caratteri speciali
            sShettName = sShettName.Replace("/", "_")

            'Carica lo stile di default
            m_lstCellStyle.Add(filexls.CreateCellStyle)

            'Crea l'eventuale foglio Excel con lo sheet passato in argomento
            If filexls.GetSheetIndex(sShettName) > -1 Then
                ' A sheet of the same name is removed first, because NPOI refuses to create a
                ' duplicate name. The new sheet is then added at the end of the workbook.
                filexls.RemoveSheetAt(filexls.GetSheetIndex(sShettName))
            End If
            Dim sheetEX As NPOI.SS.UserModel.ISheet = filexls.CreateSheet(sShettName)

            'carica i colori personalizzati
            'grid divider color 
            filexls.GetCustomPalette.SetColorAtIndex(COLORDIVIDER, lstTdbGrid(0).p_GridDivederColor.R, lstTdbGrid(0).p_GridDivederColor.G, lstTdbGrid(0).p_GridDivederColor.B)
            'grid header text back color
            filexls.GetCustomPalette.SetColorAtIndex(COLORHEADER, lstTdbGrid(0).p_GridHeaderTextBackColor.R, lstTdbGrid(0).p_GridHeaderTextBackColor.G, lstTdbGrid(0).p_GridHeaderTextBackColor.B)
            'even row color
            filexls.GetCustomPalette.SetColorAtIndex(COLOREVEN, lstTdbGrid(0).p_EvenRowColor.R, lstTdbGrid(0).p_EvenRowColor.G, lstTdbGrid(0).p_EvenRowColor.B)
            'odd row color
            filexls.GetCustomPalette.SetColorAtIndex(COLORODD, lstTdbGrid(0).p_OddRowColor.R, lstTdbGrid(0).p_OddRowColor.G, lstTdbGrid(0).p_OddRowColor.B)

            'carica gli stili di default per il file dei si vuole esportare su XLS
            CreateDefaultCellStyles(filexls)

            ' The palette slots set just above take their colors from the first grid only, so
            ' every grid in one export shares them. An empty list fails there, and the catch below
            ' returns False. This caption style fills with the COLORHEADER slot and draws borders
            ' with the COLORDIVIDER slot.
            Dim CellCaptionStyle As ICellStyle
            CellCaptionStyle = filexls.CreateCellStyle()
            CellCaptionStyle.FillForegroundColor = COLORHEADER
            CellCaptionStyle.FillPattern = FillPattern.SolidForeground
            CellCaptionStyle.BorderBottom = NPOI.SS.UserModel.BorderStyle.Thin
            CellCaptionStyle.BorderLeft = NPOI.SS.UserModel.BorderStyle.Thin
            CellCaptionStyle.BorderRight = NPOI.SS.UserModel.BorderStyle.Thin
            CellCaptionStyle.BorderTop = NPOI.SS.UserModel.BorderStyle.Thin
            CellCaptionStyle.BottomBorderColor = COLORDIVIDER
            CellCaptionStyle.LeftBorderColor = COLORDIVIDER
            CellCaptionStyle.RightBorderColor = COLORDIVIDER
            CellCaptionStyle.TopBorderColor = COLORDIVIDER
            ' Wrapping lets a long caption spread over several lines inside the column width set
            ' from the grid.
            CellCaptionStyle.WrapText = True

            Dim xlsCaptionFont As IFont = filexls.CreateFont()
            xlsCaptionFont.Color = 9
            CellCaptionStyle.SetFont(xlsCaptionFont)

            'Scorre tutte le grid passate in argomento
            Dim Styleindex As Integer
            Dim currentCell As HSSFCell
            Dim dcCurrent As C1.Win.C1TrueDBGrid.C1DataColumn
            Dim objToInsert As Object

            ' m_OldRowIndex is the sheet row where the current grid's block starts.
            m_OldRowIndex = 0
            For Each objTdbGridXLS As clsTdbGridNet In lstTdbGrid


                ' The first sheet row of each block is the caption, so every data-row index below
                ' subtracts m_OldRowIndex and 1, and the block ends on row m_OldRowIndex + Rows.Count.
                Dim iLastCellIndex As Integer = iLastVisibleCellIndex(objTdbGridXLS)
                ' The loop runs Rows.Count + 1 times. For example, with a start of 0 and three
                ' rows, sheet row 0 is the caption and sheet rows 1 to 3 hold grid rows 0 to 2.
                For iRow As Integer = m_OldRowIndex To m_OldRowIndex + objTdbGridXLS.Rows.Count

                    Dim rowCurrent As NPOI.SS.UserModel.IRow = sheetEX.CreateRow(iRow)
                    ' iCellIndex counts only visible columns, so the sheet columns stay next to
                    ' each other even when grid columns are hidden.
                    Dim iCellIndex As Integer = 0

                    'carica la riga corrente 
                    For iColToExport As Integer = 0 To objTdbGridXLS.GetDispColCount - 1

                        'verifica se la colonna della grid è visibile e se non è una riga di sottototale 
                        If objTdbGridXLS.ColVisible(iColToExport) Then

                            'Carico il dettaglio della colonna della grid
                            dcCurrent = objTdbGridXLS.GetDataColFromDispCol(iColToExport, 0)

                            currentCell = rowCurrent.CreateCell(iCellIndex)

                            ' Only the first row of a block writes captions and sets column
                            ' widths. The grid width is scaled by WCellFactor into SetColumnWidth
                            ' units, which are 1/256 of a character.
                            If iRow - m_OldRowIndex = 0 Then
                                'carica la caption della grid
                                currentCell.CellStyle = CellCaptionStyle
                                currentCell.SetCellValue(dcCurrent.Caption)
                                sheetEX.SetColumnWidth(iCellIndex, objTdbGridXLS.ColWidth(objTdbGridXLS.ColIndex(dcCurrent)) * WCellFactor)
                            Else
                                'carica la riga della grid
                                If iRow - m_OldRowIndex - 1 = objTdbGridXLS.RowCount - 1 Then
                                    'ultima riga della grid carica l'ultimo stile
                                    If iCellIndex = iLastCellIndex Then
                                        ' The parity comes from the zero-based grid row: grid row
                                        ' 0 is even and uses EVEN styles, and grid row 1 is odd.
                                        If (iRow - m_OldRowIndex - 1) Mod 2 = 0 Then
                                            Styleindex = CELLDEFAULTSTYLE.EVENBOTRIGHT
                                        Else
                                            Styleindex = CELLDEFAULTSTYLE.ODDBOTRIGHT
                                        End If
                                    ElseIf iCellIndex = 0 Then
                                        If (iRow - m_OldRowIndex - 1) Mod 2 = 0 Then
                                            Styleindex = CELLDEFAULTSTYLE.EVENBOTLEFT
                                        Else
                                            Styleindex = CELLDEFAULTSTYLE.ODDBOTLEFT
                                        End If
                                    Else
                                        If (iRow - m_OldRowIndex - 1) Mod 2 = 0 Then
                                            Styleindex = CELLDEFAULTSTYLE.EVENBOT
                                        Else
                                            Styleindex = CELLDEFAULTSTYLE.ODDBOT
                                        End If
                                    End If

                                ElseIf iRow - m_OldRowIndex - 1 = 0 Then
                                    'carica la prima riga della grid
                                    If iCellIndex = iLastCellIndex Then
                                        If (iRow - m_OldRowIndex - 1) Mod 2 = 0 Then
                                            Styleindex = CELLDEFAULTSTYLE.EVENTOPRIGTH
                                        Else
                                            Styleindex = CELLDEFAULTSTYLE.ODDTOPRIGTH
                                        End If
                                    ElseIf iCellIndex = 0 Then
                                        If (iRow - m_OldRowIndex - 1) Mod 2 = 0 Then
                                            Styleindex = CELLDEFAULTSTYLE.EVENTOPLEFT
                                        Else
                                            Styleindex = CELLDEFAULTSTYLE.ODDTOPLEFT
                                        End If
                                    Else
                                        If (iRow - m_OldRowIndex - 1) Mod 2 = 0 Then
                                            Styleindex = CELLDEFAULTSTYLE.EVENTOP
                                        Else
                                            Styleindex = CELLDEFAULTSTYLE.ODDTOP
                                        End If
                                    End If
                                Else
                                    'caso righe centrali della grid
                                    If iCellIndex = iLastCellIndex Then
                                        If (iRow - m_OldRowIndex - 1) Mod 2 = 0 Then
                                            Styleindex = CELLDEFAULTSTYLE.EVENRIGHT
                                        Else
                                            Styleindex = CELLDEFAULTSTYLE.ODDRIGHT
                                        End If
                                    ElseIf iCellIndex = 0 Then
                                        If (iRow - m_OldRowIndex - 1) Mod 2 = 0 Then
                                            Styleindex = CELLDEFAULTSTYLE.EVENLEFT
                                        Else
                                            Styleindex = CELLDEFAULTSTYLE.ODDLEFT
                                        End If
                                    Else
                                        If (iRow - m_OldRowIndex - 1) Mod 2 = 0 Then
                                            Styleindex = CELLDEFAULTSTYLE.EVENMID
                                        Else
                                            Styleindex = CELLDEFAULTSTYLE.ODDMID
                                        End If
                                    End If
                                End If

                                'prima verifica se esiste già un foglio di stile con le indicanzioni del datafield corrente
                                lstCellStyle = (From cell In objTdbGridXLS.p_lstCellStyle Where cell.iRowIndex = iRow - m_OldRowIndex - 1 And cell.iColIndex = iCellIndex And cell.oCurrentText = GridCellValue(iRow - m_OldRowIndex - 1, objTdbGridXLS.ColIndex(dcCurrent)) And cell.oFormat = dcCurrent.NumberFormat.ToLower Select cell).ToList

                                'Condizione di inserimento celle con stili particolari
                                'Carica Singolo Stile
                                If lstCellStyle.Count > 0 Then
                                    ' An override applies only when an entry matches the grid row,
                                    ' the visible cell index, the current cell text and the
                                    ' format. The index FindCellStyle returns then replaces the
                                    ' position-based style.
                                    Styleindex = FindCellStyle(filexls, objTdbGridXLS, iRow - m_OldRowIndex - 1, iCellIndex, lstCellStyle, GridCellValue(iRow - m_OldRowIndex - 1, objTdbGridXLS.ColIndex(dcCurrent)), dcCurrent.NumberFormat.ToLower)
                                End If

                                'carica il dato della cella 
                                objToInsert = FormatXlsValue(GridCellValue(iRow - m_OldRowIndex - 1, objTdbGridXLS.ColIndex(dcCurrent)), dcCurrent.NumberFormat.ToLower())
                                ' objToInsert is late-bound, so its runtime type picks the
                                ' SetCellValue overload. Decimals and doubles become numeric
                                ' cells, dates become date values, and anything else becomes text.
                                currentCell.SetCellValue(objToInsert)
                                currentCell.CellStyle = m_lstCellStyle(Styleindex)
                            End If

                            'invio delle colonne nascoste
                            Styleindex = -1
                            xlsCaptionFont = Nothing
                            currentCell = Nothing
                            ' The index moves forward only for visible columns, matching the
                            ' captions written in the first row of the block.
                            iCellIndex += 1
                        End If

                    Next

                Next

                'carica le righe footer
                'Carica le righe di footer
                If objTdbGridXLS.ColumnFooters Then
                    Dim rowFooterCurrent As NPOI.SS.UserModel.IRow
                    ' The footer goes on the row right after the block's last data row.
                    rowFooterCurrent = sheetEX.CreateRow(sheetEX.LastRowNum + 1)
                    Dim iCellIndex As Integer = 0
                    Dim newCellStyle As clsGridCellStyle
                    For iColToExport As Integer = 0 To objTdbGridXLS.GetDispColCount - 1
                        'verifica se la colonna della grid è visibile e se non è una riga di sottototale 
                        If objTdbGridXLS.ColVisible(iColToExport) Then

                            'Carico il dettaglio della colonna della grid
                            dcCurrent = objTdbGridXLS.GetDataColFromDispCol(iColToExport, 0)

                            currentCell = rowFooterCurrent.CreateCell(iCellIndex)

                            'carica lo stile delle celle
                            newCellStyle = New clsGridCellStyle
                            lstCellStyle = New List(Of clsGridCellStyle)
                            ' Each footer cell gets a one-item style list built from that column's
                            ' footer colors and font. FindCellStyle is then called with row -1, so
                            ' footers do not depend on the colors of the data rows.
                            newCellStyle.BackColor = objTdbGridXLS.ColFooterBackColor(objTdbGridXLS.ColIndex(dcCurrent))
                            newCellStyle.ForeColor = objTdbGridXLS.ColFooterForeColor(objTdbGridXLS.ColIndex(dcCurrent), 0)
                            newCellStyle.Font = objTdbGridXLS.ColFooterFont(objTdbGridXLS.ColIndex(dcCurrent))
                            lstCellStyle.Add(newCellStyle)

                            'Carica il singolo stile se trovato
                            Styleindex = FindCellStyle(filexls, objTdbGridXLS, -1, iCellIndex, lstCellStyle, dcCurrent.FooterText, dcCurrent.NumberFormat.ToLower)

                            'carica il dato della cella 
                            objToInsert = FormatXlsValue(dcCurrent.FooterText, dcCurrent.NumberFormat.ToLower())
                            ' Footer text goes through the same typed conversion as the data
                            ' cells, so numeric totals can land as numbers.
                            currentCell.SetCellValue(objToInsert)
                            currentCell.CellStyle = m_lstCellStyle(Styleindex)
                            iCellIndex += 1
                        End If
                    Next
                End If

                ' The next grid starts two rows below the last written row, which leaves one blank
                ' row. For example, with a caption on 0, data on 1 to 3 and a footer on 4, the
                ' next block starts on row 6.
                m_OldRowIndex = sheetEX.LastRowNum + 2

            Next

            m_OldRowIndex = 0

        Catch ex As Exception
            ' A failure while building returns False before the file is opened for writing, so an
            ' existing file is left untouched.
            MessageBox.Show("Errore durante la creazione del file di Excel!" & System.Environment.NewLine & "Errore: " & ex.Message, "Errore Creazione XLS!", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try

        ' FileMode.Create truncates or creates the file, and the whole workbook is written from
        ' memory in one pass.
        Try
            'Carica velocemente il file excel
            'Flush all wb data in one go from Ram to disk
            Dim file As New System.IO.FileStream(sFilePath, System.IO.FileMode.Create, System.IO.FileAccess.ReadWrite)
            filexls.Write(file)
            file.Close()
        Catch ex As Exception
            MessageBox.Show("Errore durante la scrittura del file di Excel!" & System.Environment.NewLine & "Errore: " & ex.Message, "Errore Scrittura XLS!", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try
        ' True is returned only when both the build and the write have completed.
        Return True
    End Function

    ''' <summary>
    ''' The lowercased column format picks the conversion: currency gives a Decimal, percent gives a
    ''' Decimal divided by 100, dd/mm/yyyy gives a Date or the text, and anything else gives a
    ''' Double or a String. Empty input, or any exception, gives an empty string.
    ''' </summary>
    Private Function FormatXlsValue(ByVal obValue As Object, ByVal sFormatLOWER As String) As Object
        Dim dEuro As Decimal
        Dim sDefaultValue As String = ""
        Try
            If CStr(obValue).Length > 0 Then
                'New this if is the test and return with the correct conversion 
                'of the fucking value of the cell in Excel
                Select Case sFormatLOWER
                    Case "currency"
                        ' The first attempt parses the text as is with the current culture, whose
                        ' thousands separators are allowed.
                        If Not Decimal.TryParse(obValue, dEuro) Then
                            ' The regex strips every character except digits, ASCII letters, dots
                            ' and commas. For example, "€ 1.234,50" becomes "1.234,50", which
                            ' parses as 1234.50 when the decimal separator is a comma.
                            Dim oRegex As Regex = New Regex("[^0-9a-zA-Z\.,]+")
                            obValue = oRegex.Replace(obValue, "")

                            If Not Decimal.TryParse(obValue, dEuro) Then
                                ' As a last resort, the separator that is not the current
                                ' culture's decimal separator is treated as a thousands separator
                                ' and removed. Letters left in the text still make the final parse
                                ' fail.
                                If Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator.Equals(",") Then
                                    'I decimal sono separati dalla virgola quindi aggiorno il replace
                                    obValue = CStr(obValue).Replace(".", "")
                                Else
                                    'I decimal sono separati dal punto quindi aggiorno il replace
                                    obValue = CStr(obValue).Replace(",", "")
                                End If
                            End If
                        End If

                        If Decimal.TryParse(obValue, dEuro) Then
                            Return dEuro
                        End If
                    Case "percent"
                        ' Uses the same cleanup as currency.
                        If Not Decimal.TryParse(obValue, dEuro) Then
                            Dim oRegex As Regex = New Regex("[^0-9a-zA-Z\.,]+")
                            obValue = oRegex.Replace(obValue, "")

                            If Not Decimal.TryParse(obValue, dEuro) Then
                                If Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator.Equals(",") Then
                                    'I decimal sono separati dalla virgola quindi aggiorno il replace
                                    obValue = CStr(obValue).Replace(".", "")
                                Else
                                    'I decimal sono separati dal punto quindi aggiorno il replace
                                    obValue = CStr(obValue).Replace(",", "")
                                End If
                            End If
                        End If
                        If Decimal.TryParse(obValue, dEuro) Then
                            ' For example, "12,5 %" with a comma decimal separator loses " %" to
                            ' the regex, parses as 12.5, and is returned as 0.125.
                            Return Decimal.Divide(dEuro, 100)
                        End If
                    Case "dd/mm/yyyy"
                        Dim dtValue As Date
                        ' When TryParse fails, dtValue keeps Date.MinValue, which formats as
                        ' 01/01/0001, and the original text is returned unchanged. A real date of
                        ' that day is treated the same way.
                        Date.TryParse(obValue, dtValue)
                        If dtValue.ToString("dd/MM/yyyy").Equals("01/01/0001") Then
                            Return obValue
                        Else
                            Return CDate(obValue)
                        End If

                    Case Else
                        ' Any numeric text becomes a Double, so "00123" is written as 123 and its
                        ' leading zeros are lost.
                        If IsNumeric(obValue) Then
                            Return CDbl(obValue)
                        Else
                            Return CStr(obValue)
                        End If
                End Select
            Else
                ' CStr turns Nothing into an empty string, so a null value also ends up here.
                Return sDefaultValue
            End If
        Catch ex As Exception
            ' Conversion errors, such as CStr on a DBNull value, are caught, and the cell is
            ' written blank.
            Return sDefaultValue
        End Try
        ' This is reached when currency or percent text still fails to parse after cleanup, so
        ' that cell is written as an empty string.
        Return sDefaultValue
    End Function

#End Region


End Class
