Imports System.Data.OleDb

Module modDati

    ''' <summary>
    ''' Key under which the main database connection must be registered through AddDbConn.
    ''' </summary>
    Public Const DBH2000 As String = "H2000MDB"
    ''' <summary>
    ''' Number of DAL_n and RETTA_n column pairs read for each booking.
    ''' </summary>
    Public Const MAXNUMPERIODI As Integer = 18

    Private m_lstDbConn As New Dictionary(Of String, OleDbConnection) 'Tutte le connessioni verso i database

    ''' <summary>
    ''' Aggiunge una connessione al db su lista connessioni
    ''' </summary>
    ''' <param name="sKey">chiave</param>
    ''' <param name="sPathDb">path database</param>
    ''' <remarks></remarks>
    Public Sub AddDbConn(ByVal sKey As String, ByVal sPathDb As String)
        ' Only the first path for a key is kept, so a later call with the same key and a different
        ' path is ignored.
        If Not m_lstDbConn.ContainsKey(sKey) Then
            m_lstDbConn.Add(sKey, New OleDbConnection( _
                "Provider=Microsoft.JET.OLEDB.4.0;Data Source=" & sPathDb & ";Persist Security Info=False;"))
        End If
    End Sub

    ''' <summary>
    ''' Carica datatable prenotazioni con prenotazioni comprese tra data arr e date par e datatable elencogruppo
    ''' </summary>
    ''' <param name="sDataArr">Data di arrivo</param>
    ''' <param name="sDataPar">Data di partenza</param>
    ''' <param name="sGruppAppart">Gruppo da inserire</param>
    ''' <param name="outTbSchede">Datatable prenotazioni</param>
    ''' <param name="outTbGruppi">Datatable elenco gruppi</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function CaricaDatiStampaGruppi( _
            ByVal sDataArr As String, _
            ByVal sDataPar As String, _
            ByVal sGruppAppart As String, _
            ByRef outTbSchede As DataTable, _
            ByRef outTbGruppi As DataTable, _
            ByRef dicDit As Dictionary(Of String, String), _
            ByRef dicAge As Dictionary(Of String, String) _
            ) As Boolean

        Dim sSQL As String
        Dim objDa As OleDbDataAdapter
        Dim objDr As OleDbDataReader
        Dim objCmd As OleDbCommand

        ' If DBH2000 was never added, the dictionary throws here. The Open sits outside the Try,
        ' so a failure to open reaches the caller.
        m_lstDbConn(DBH2000).Open()

        Try
            sSQL = "SELECT SCHEDE.*,CAMERE.TIPO,DESCRIZ_DATI.DESCRIZIONE,NOMI_LISTINI_PR.DESCRIZIONE AS LISTINODESC " & _
                "FROM ((SCHEDE INNER JOIN CAMERE ON SCHEDE.COD_CAMERA = CAMERE.PROGRESSIVO) INNER JOIN DESCRIZ_DATI ON SCHEDE.TRATT_GIORN = DESCRIZ_DATI.PROGRESSIVO)" & _
                " LEFT JOIN NOMI_LISTINI_PR ON SCHEDE.COD_LIST_PR = NOMI_LISTINI_PR.PROGRESSIVO"

            If Len(sDataArr) > 0 Then

                If Not sSQL.Contains("WHERE") Then sSQL &= " WHERE"
                ' Access reads #...# literals as month/day/year, whatever the locale.
                sSQL &= " SCHEDE.DATA_A_GEN=#" & Format(CDate(sDataArr), "MM/dd/yyyy") & "#"

            End If

            If Len(sDataPar) > 0 Then

                If Not sSQL.Contains("WHERE") Then
                    sSQL &= " WHERE"
                Else
                    sSQL &= " AND"
                End If

                sSQL &= " SCHEDE.DATA_P_GEN=#" & Format(CDate(sDataPar), "MM/dd/yyyy") & "#"

            End If

            If Len(sGruppAppart) > 0 Then

                If Not sSQL.Contains("WHERE") Then
                    sSQL &= " WHERE"
                Else
                    sSQL &= " AND"
                End If

                sSQL &= " SCHEDE.GRUPPO_APPART=?"

            End If

            objDa = New OleDbDataAdapter(sSQL, m_lstDbConn(DBH2000))
            ' OLE DB parameters bind by position to the ?, so the name given here is not matched.
            If Len(sGruppAppart) > 0 Then objDa.SelectCommand.Parameters.AddWithValue("@GRUPPO_APPART", sGruppAppart)
            objDa.Fill(outTbSchede)

            Try
                ' Schema errors are ignored and the rows already filled are kept.
                objDa.FillSchema(outTbSchede, SchemaType.Source)
            Catch ex As Exception

            End Try

        Catch ex As Exception
            m_lstDbConn(DBH2000).Close()
            Return False
        End Try


        Try
            ' This list covers every group. It ignores the date and group filters above.
            sSQL = "SELECT DISTINCT GRUPPO_APPART,DATA_A_GEN,DATA_P_GEN,GRUPPO_APPART+' '+format$(DATA_A_GEN,""dd/mm/yyyy"")+' '+format$(DATA_P_GEN,""dd/mm/yyyy"") AS TITOLO "

            ' The agency code takes precedence over the company code. TIPODA is 'A' for an agency,
            ' 'D' for a company only, and empty when both are null.
            sSQL &= " ,IIF(ISNULL(COD_LIST_AGE),CODICE_DITTA,COD_LIST_AGE) AS COD_DIT_AGE "
            sSQL &= " ,IIF(ISNULL(COD_LIST_AGE),IIF(ISNULL(CODICE_DITTA),'','D'),'A') AS TIPODA "

            sSQL &= " ,N_VOUCHER "
            sSQL &= "FROM SCHEDE WHERE (GRUPPO_APPART IS NOT NULL) "
            sSQL &= "ORDER BY GRUPPO_APPART,DATA_A_GEN"

            objDa = New OleDbDataAdapter(sSQL, m_lstDbConn(DBH2000))
            objDa.Fill(outTbGruppi)

            Try
                objDa.FillSchema(outTbGruppi, SchemaType.Source)
            Catch ex As Exception

            End Try

        Catch ex As Exception
            m_lstDbConn(DBH2000).Close()
            Return False
        End Try

        objCmd = New OleDbCommand()

        sSQL = "SELECT CODICE,PROGRESSIVO,RAGSOC,TIPO FROM DITTE_AGENZIE"

        objCmd.CommandText = sSQL
        objCmd.CommandType = CommandType.Text
        objCmd.Connection = m_lstDbConn(DBH2000)

        ' New dictionaries always replace whatever the caller passed in.
        dicDit = New Dictionary(Of String, String)
        dicAge = New Dictionary(Of String, String)
        Try
            objDr = objCmd.ExecuteReader()

            While objDr.Read()

                ' Rows of type D, in any case, are keyed by CODICE. Every other row is keyed by
                ' PROGRESSIVO. For a repeated key the first name is kept.
                If objDr("TIPO").ToString().ToUpper().Equals("D") Then
                    If Not dicDit.ContainsKey(objDr("CODICE").ToString()) Then
                        dicDit.Add(objDr("CODICE").ToString(), objDr("RAGSOC").ToString())
                    End If

                Else
                    If Not dicAge.ContainsKey(objDr("PROGRESSIVO").ToString()) Then
                        dicAge.Add(objDr("PROGRESSIVO").ToString(), objDr("RAGSOC").ToString())
                    End If

                End If
            End While

            objDr.Close()

        Catch ex As Exception
            m_lstDbConn(DBH2000).Close()
            Return False
        End Try


        m_lstDbConn(DBH2000).Close()

        Return True
    End Function

    ''' <summary>
    ''' Calcola totale prenotazione
    ''' </summary>
    ''' <param name="dtRow"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function cCalcolaPreventivo(ByVal dtRow As DataRow) As Decimal
        Dim i As Integer
        Dim dTot As Decimal = 0
        Dim dRetta As Decimal
        Dim iGiorni As Integer

        ' Each period ends where the next one starts, or at DATA_P_GEN. For example, with periods
        ' starting on day 1 and day 5, departure on day 8, and rates 50 and 60, the total is 4 x
        ' 50 + 3 x 60 = 380.
        For i = MAXNUMPERIODI To 1 Step -1

            If Not IsDBNull(dtRow("DAL_" & i)) Then

                Dim dal As Object = dtRow("DAL_" & i)
                Dim al As Object

                If i = MAXNUMPERIODI Then
                    al = CDate(dtRow("DATA_P_GEN"))
                Else

                    'Il periodo corrente termina nella data del periodo successivo
                    'TOLTO IL -1 COSì IL PREVENTIVO è INTERO
                    If Not IsDBNull(dtRow("DAL_" & (i + 1))) Then
                        al = dtRow("DAL_" & (i + 1))
                    Else
                        ' A missing next period makes this one run to departure, even if later
                        ' periods are set.
                        al = dtRow("DATA_P_GEN")
                    End If

                End If

                dRetta = CDec(dtRow("RETTA_" & i))

                ' A period that starts and ends on the same date counts as one day.
                If dal = al Then
                    iGiorni = 1
                Else
                    iGiorni = DateDiff(DateInterval.Day, CDate(dal), CDate(al))
                End If

                If CBool(dtRow("PACCHETTO")) Then
                    'caso che il periodo sia di tipo prezzo pacchetto cioè che non vada moltiplicato il prezzo per il numero di giorni
                    dTot += dRetta
                Else
                    dTot += (dRetta * iGiorni)
                End If

            End If
        Next

        Return dTot
    End Function

#Region "Database"

    ''' <summary>
    ''' Permette la chiamata a un campo sql evitando la segnalazione dbnull
    ''' </summary>
    ''' <param name="Campo"></param>
    ''' <returns></returns>
    ''' <remarks>|Autore: |Data: 08/04/2010|Motivazione: |Autore: | Data: |Motivazione: | Codice Modifica: </remarks>
    Public Function shCampo(ByVal Campo As Object) As Short
        If IsDBNull(Campo) Or IsNothing(Campo) Then
            shCampo = 0
        Else
            shCampo = Campo
        End If
    End Function

    ''' <summary>
    ''' Permette la chiamata a un campo sql evitando la segnalazione dbnull
    ''' </summary>
    ''' <param name="Campo"></param>
    ''' <returns></returns>
    ''' <remarks>|Autore: |Data: 08/04/2010|Motivazione: |Autore: | Data: |Motivazione: | Codice Modifica: </remarks>
    Public Function cCampoValuta(ByVal Campo As Object) As Decimal
        If IsDBNull(Campo) Or IsNothing(Campo) Then
            cCampoValuta = 0
        Else
            cCampoValuta = CDec(Campo)
        End If
    End Function

#End Region
End Module
