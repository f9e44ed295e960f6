' Stand-in for System.Data.OleDb with the Jet provider (Microsoft.JET.OLEDB.4.0), through which
' modDati reads the host's Access database. Mono's System.Data.OleDb throws "OleDb is not
' implemented" and Jet exists only on Windows, so off Windows this file is compiled into
' ValreVia (see ValreVia.vbproj) and the compiler takes these Friend classes in place of the
' ones in System.Data. Only the members that the project calls are here.
' They hand on to SQLite through Mono.Data.Sqlite: the Data Source of the Jet connection string
' names a SQLite file standing for the .mdb (its tables: stubs/schema.sql). The SQL of modDati
' runs unchanged; only the Access dialect it uses is translated (see sTraduciSql). Dates are
' kept in SQLite as 'yyyy-MM-dd HH:mm:ss' text in DATETIME columns, so they compare and sort as
' dates and read back as DateTime.
Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite

Namespace Global.System.Data.OleDb

    Friend Class OleDbConnection

        Private m_sConnectionString As String
        Private m_objSqlite As SqliteConnection

        Public Sub New(ByVal sConnectionString As String)
            m_sConnectionString = sConnectionString
            ' Jet: "Provider=...;Data Source=<path of the .mdb>;...". The path may use '\'.
            Dim sPath As String = Regex.Match(sConnectionString, "Data Source\s*=\s*([^;]*)", RegexOptions.IgnoreCase).Groups(1).Value.Trim()
            sPath = sPath.Replace("\", "/")
            ' FailIfMissing: like Jet, a missing file is an error, not a new empty database.
            m_objSqlite = New SqliteConnection("Data Source=" & sPath & ";Version=3;FailIfMissing=True")
        End Sub

        Public ReadOnly Property ConnectionString() As String
            Get
                Return m_sConnectionString
            End Get
        End Property

        Public ReadOnly Property State() As ConnectionState
            Get
                Return m_objSqlite.State
            End Get
        End Property

        Public Sub Open()
            m_objSqlite.Open()
        End Sub

        Public Sub Close()
            m_objSqlite.Close()
        End Sub

        Friend ReadOnly Property SqliteConn() As SqliteConnection
            Get
                Return m_objSqlite
            End Get
        End Property

    End Class

    Friend Class OleDbParameter

        Public Property ParameterName As String
        Public Property Value As Object

    End Class

    Friend Class OleDbParameterCollection

        Private m_lstParam As New List(Of OleDbParameter)

        ''' <summary>
        ''' As in OLE DB, parameters bind to the ? of the SQL by their order; the name is not matched.
        ''' </summary>
        Public Function AddWithValue(ByVal sName As String, ByVal objValue As Object) As OleDbParameter
            Dim objPar As New OleDbParameter
            objPar.ParameterName = sName
            objPar.Value = objValue
            m_lstParam.Add(objPar)
            Return objPar
        End Function

        Public ReadOnly Property Count() As Integer
            Get
                Return m_lstParam.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal i As Integer) As OleDbParameter
            Get
                Return m_lstParam(i)
            End Get
        End Property

    End Class

    Friend Class OleDbCommand

        Public Property CommandText As String
        Public Property CommandType As CommandType = CommandType.Text
        Public Property Connection As OleDbConnection
        Public ReadOnly Property Parameters As New OleDbParameterCollection

        Public Sub New()
        End Sub

        Public Sub New(ByVal sSQL As String, ByVal objConn As OleDbConnection)
            CommandText = sSQL
            Connection = objConn
        End Sub

        Public Function ExecuteReader() As OleDbDataReader
            Return New OleDbDataReader(SqliteCmd().ExecuteReader())
        End Function

        ''' <summary>
        ''' The SQLite command for CommandText, translated, with the parameters bound to @p1, @p2, ...
        ''' in their order.
        ''' </summary>
        Friend Function SqliteCmd() As SqliteCommand
            Dim iNumPar As Integer = 0
            Dim sSQL As String = sTraduciSql(CommandText, iNumPar)
            Dim objCmd As New SqliteCommand(sSQL, Connection.SqliteConn)
            Dim i As Integer

            ' Jet fails when a ? has no value; SQLite would read it as NULL.
            If Parameters.Count < iNumPar Then
                Throw New InvalidOperationException("No value given for one or more required parameters.")
            End If
            For i = 1 To iNumPar
                objCmd.Parameters.AddWithValue("@p" & i, Parameters(i - 1).Value)
            Next
            Return objCmd
        End Function

        ''' <summary>
        ''' Translates the Access dialect that modDati's SQL uses into SQLite; the rest is left as it is.
        ''' Text between quotes is never touched.
        '''   #MM/dd/yyyy#                -> 'yyyy-MM-dd 00:00:00' (the form the dates are stored in);
        '''                                  the separator may also be - or . (modDati's Format writes
        '''                                  the culture's date separator)
        '''   format$(x,"dd/mm/yyyy")     -> strftime('%d/%m/%Y',x)
        '''   ISNULL(x)                   -> (x IS NULL)
        '''   + beside a quoted text or a format$(...) -> || (joining texts; other + stay sums)
        '''   ?                           -> @p1, @p2, ... by position; iNumPar is their count
        ''' </summary>
        Friend Shared Function sTraduciSql(ByVal sSQL As String, ByRef iNumPar As Integer) As String
            Dim iPar As Integer = 0
            Dim sRis As String

            sRis = Regex.Replace(sSQL,
                "(?<testo>'(?:[^']|'')*'|""(?:[^""]|"""")*"")" &
                "|#(?<data>\d{1,2}[-/.]\d{1,2}[-/.]\d{4})#" &
                "|\bformat\$?\(\s*(?<fval>[^,()]+?)\s*,\s*""(?<ffmt>[^""]*)""\s*\)" &
                "|\bISNULL\s*\(\s*(?<nval>[^()]+?)\s*\)" &
                "|(?<unisci>(?<=(?:'|\bformat\$?\([^()]*\))\s*)\s*\+\s*|\s*\+\s*(?='|format\$?\())" &
                "|(?<par>\?)",
                Function(m As Match) As String
                    If m.Groups("data").Success Then
                        Dim arrData() As String = m.Groups("data").Value.Split("/"c, "-"c, "."c)
                        Return New Date(CInt(arrData(2)), CInt(arrData(0)), CInt(arrData(1))).ToString("\'yyyy-MM-dd HH:mm:ss\'", Globalization.CultureInfo.InvariantCulture)
                    ElseIf m.Groups("fval").Success Then
                        Dim sFmt As String = m.Groups("ffmt").Value.ToLower().Replace("yyyy", "%Y").Replace("dd", "%d").Replace("mm", "%m")
                        Return "strftime('" & sFmt & "'," & m.Groups("fval").Value & ")"
                    ElseIf m.Groups("nval").Success Then
                        Return "(" & m.Groups("nval").Value & " IS NULL)"
                    ElseIf m.Groups("unisci").Success Then
                        Return " || "
                    ElseIf m.Groups("par").Success Then
                        iPar += 1
                        Return "@p" & iPar
                    End If
                    Return m.Value
                End Function,
                RegexOptions.IgnoreCase)

            iNumPar = iPar
            Return sRis
        End Function

    End Class

    Friend Class OleDbDataReader

        Private m_objRd As SqliteDataReader

        Friend Sub New(ByVal objRd As SqliteDataReader)
            m_objRd = objRd
        End Sub

        Public Function Read() As Boolean
            Return m_objRd.Read()
        End Function

        Default Public ReadOnly Property Item(ByVal sName As String) As Object
            Get
                Return m_objRd(sName)
            End Get
        End Property

        Public Sub Close()
            m_objRd.Close()
        End Sub

    End Class

    Friend Class OleDbDataAdapter

        Public Property SelectCommand As OleDbCommand

        Public Sub New(ByVal sSQL As String, ByVal objConn As OleDbConnection)
            SelectCommand = New OleDbCommand(sSQL, objConn)
        End Sub

        ''' <summary>
        ''' Adds the rows of the query to the table, and any column it lacks. A column's type is the
        ''' type of its values; a computed column whose values have different types (as an IIF
        ''' giving a text code on some rows and a number on others) is text, as in Access. SQLite's
        ''' own adapter would take the first row's type and fail on the others.
        ''' </summary>
        Public Function Fill(ByVal dtTable As DataTable) As Integer
            Dim lstRighe As New List(Of Object())
            Dim arrNomi() As String
            Dim arrTipi() As Type
            Dim i As Integer
            Dim bChiudi As Boolean = (SelectCommand.Connection.State <> ConnectionState.Open)

            ' As in ADO.NET, a closed connection is opened for the Fill and closed again.
            If bChiudi Then SelectCommand.Connection.Open()
            Try
                Using objRd As SqliteDataReader = SelectCommand.SqliteCmd().ExecuteReader()
                    ReDim arrNomi(objRd.FieldCount - 1)
                    ReDim arrTipi(objRd.FieldCount - 1)
                    For i = 0 To objRd.FieldCount - 1
                        arrNomi(i) = objRd.GetName(i)
                        arrTipi(i) = objRd.GetFieldType(i)
                    Next
                    While objRd.Read()
                        Dim arrVal(objRd.FieldCount - 1) As Object
                        objRd.GetValues(arrVal)
                        lstRighe.Add(arrVal)
                    End While
                End Using
            Finally
                If bChiudi Then SelectCommand.Connection.Close()
            End Try

            For i = 0 To arrNomi.Length - 1
                Dim tipo As Type = Nothing
                For Each arrVal As Object() In lstRighe
                    If Not IsDBNull(arrVal(i)) Then
                        If tipo Is Nothing Then
                            tipo = arrVal(i).GetType()
                        ElseIf tipo IsNot arrVal(i).GetType() Then
                            tipo = GetType(String)
                            Exit For
                        End If
                    End If
                Next
                If tipo IsNot Nothing Then arrTipi(i) = tipo
                If Not dtTable.Columns.Contains(arrNomi(i)) Then dtTable.Columns.Add(arrNomi(i), arrTipi(i))
            Next

            dtTable.BeginLoadData()
            For Each arrVal As Object() In lstRighe
                Dim arrRiga(dtTable.Columns.Count - 1) As Object
                For i = 0 To arrNomi.Length - 1
                    If IsDBNull(arrVal(i)) OrElse arrTipi(i) IsNot GetType(String) Then
                        arrRiga(dtTable.Columns(arrNomi(i)).Ordinal) = arrVal(i)
                    Else
                        arrRiga(dtTable.Columns(arrNomi(i)).Ordinal) = Convert.ToString(arrVal(i), Globalization.CultureInfo.InvariantCulture)
                    End If
                Next
                ' With a primary key (set by FillSchema) a row with the same key is replaced.
                dtTable.LoadDataRow(arrRiga, True)
            Next
            dtTable.EndLoadData()

            Return lstRighe.Count
        End Function

        ''' <summary>
        ''' Sets the table's columns from the query's schema (keys, nulls allowed, lengths), as
        ''' SQLite reports it.
        ''' </summary>
        Public Function FillSchema(ByVal dtTable As DataTable, ByVal schemaType As SchemaType) As DataTable
            Dim bChiudi As Boolean = (SelectCommand.Connection.State <> ConnectionState.Open)

            If bChiudi Then SelectCommand.Connection.Open()
            Try
                Return New SqliteDataAdapter(SelectCommand.SqliteCmd()).FillSchema(dtTable, schemaType)
            Finally
                If bChiudi Then SelectCommand.Connection.Close()
            End Try
        End Function

    End Class

End Namespace
