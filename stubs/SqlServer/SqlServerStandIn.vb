' This is a stand-in for Microsoft SQL Server (which can't be had on this machine), for the program's tests and runs;
' it is not the real server. It speaks enough of TDS 7.4 for System.Data.SqlClient and hands the SQL, translated
' from T-SQL by text, to SQLite through Mono.Data.Sqlite (one file <PastaDados>/<catalog>.db per database).

Module SqlServerStandIn
    Public Cfg As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
    Public Vinculados As New List(Of String)
    Public PastaDados, Esquema As String
    Public ReadOnly Trava As New Object
    Public ReadOnly Inv As CultureInfo = CultureInfo.InvariantCulture
    Public ReadOnly Colacao As Byte() = {&H9, &H4, &HD0, &H0, &H34}
    Public Const IC As RegexOptions = RegexOptions.IgnoreCase Or RegexOptions.Singleline

    Sub Main(args As String())
        Dim ini = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "SqlServerStandIn.ini")
        For Each a In args : If Not a.Contains("=") Then ini = a
        Next
        Dim secao = ""
        For Each l In File.ReadAllLines(ini)
            Dim t = l.Trim()
            If t.StartsWith("[") Then
                secao = t.Trim("["c, "]"c).ToUpperInvariant()
            ElseIf secao = "SERVIDOR" AndAlso t.Contains("=") AndAlso Not t.StartsWith(";") Then
                Cfg(t.Substring(0, t.IndexOf("=")).Trim()) = t.Substring(t.IndexOf("=") + 1).Trim()
            End If
        Next
        For Each a In args
            If a.Contains("=") Then Cfg(a.Substring(0, a.IndexOf("=")).Trim()) = a.Substring(a.IndexOf("=") + 1).Trim()
        Next
        PastaDados = Path.GetFullPath(Cfg("PastaDados"))
        Esquema = Path.GetFullPath(Cfg("Esquema"))
        Directory.CreateDirectory(PastaDados)
        For Each s In If(Cfg.ContainsKey("ServidoresVinculados"), Cfg("ServidoresVinculados"), "").Split(","c)
            If s.Trim() <> "" Then Vinculados.Add(s.Trim())
        Next
        Dim ouvinte As New TcpListener(IPAddress.Loopback, CInt(Cfg("Porta")))
        ouvinte.Start()
        Console.WriteLine("listening on 127.0.0.1:" & Cfg("Porta")) : Console.Out.Flush()
        Do
            Dim s As New Sessao(ouvinte.AcceptTcpClient())
            Dim th As New Thread(AddressOf s.Atender) With {.IsBackground = True}
            th.Start()
        Loop
    End Sub

    Function Vinculado(nome As String) As Boolean
        Return Vinculados.Exists(Function(v) v.Equals(nome, StringComparison.OrdinalIgnoreCase))
    End Function

    Function NomeProc(n As String) As String
        Return Regex.Replace(n.Trim(), "^(\[dbo\]|dbo)\s*\.\s*", "", IC).Trim("["c, "]"c)
    End Function

    ' Path of a database's file; a new file gets the schema script (except master).
    Function Arquivo(bd As String) As String
        SyncLock Trava
            For Each e In Directory.GetFiles(PastaDados, "*.db")
                If Path.GetFileNameWithoutExtension(e).Equals(bd, StringComparison.OrdinalIgnoreCase) Then Return e
            Next
            Dim f = Path.Combine(PastaDados, bd & ".db")
            Dim s As New Sessao(Nothing)
            s.AbrirArquivo(f, bd)
            If Not bd.Equals("master", StringComparison.OrdinalIgnoreCase) Then
                If Not File.Exists(Esquema) Then
                    Console.WriteLine("schema script not found: " & Esquema)
                Else
                    s.Sql("BEGIN")
                    For Each peca In Regex.Split(File.ReadAllText(Esquema), "^\s*GO\s*$", RegexOptions.Multiline Or RegexOptions.IgnoreCase)
                        If peca.Trim() = "" Then Continue For
                        Try
                            s.Executar(peca, Nothing, &HFD)
                        Catch ex As Exception
                            Console.WriteLine("schema error (" & bd & "): " & Mensagem(ex) & " in: " & Left(peca.Trim(), 80))
                        End Try
                    Next
                    s.Sql("COMMIT")
                End If
            End If
            s.Db.Dispose()
            Return f
        End SyncLock
    End Function

    Function Mensagem(ex As Exception) As String
        Dim m = ex.Message
        If TypeOf ex Is SqliteException AndAlso m.Contains(vbLf) Then m = m.Substring(m.IndexOf(vbLf) + 1)
        Return m.Trim()
    End Function

    ' T-SQL -> SQLite. Literals become placeholders \x01n\x02 (N'..' loses its N), [names] stay, comments go.
    Function Proteger(s As String, lits As List(Of String)) As String
        Return Regex.Replace(s, "\[[^\]]*\]|(?:(?<!\w)N)?('(?:[^']|'')*')|--[^\n]*|/\*.*?(\*/|$)",
            Function(m)
                If m.Value.StartsWith("[") Then Return m.Value
                If Not m.Groups(1).Success Then Return " "
                lits.Add(m.Groups(1).Value)
                Return ChrW(1) & (lits.Count - 1) & ChrW(2)
            End Function, IC)
    End Function

    Function Restaurar(s As String, lits As List(Of String)) As String
        Return Regex.Replace(s, "\x01(\d+)\x02", Function(m) lits(CInt(m.Groups(1).Value)))
    End Function

    Function Valor(a As String, lits As List(Of String), pars As Dictionary(Of String, Object)) As Object
        Dim m = Regex.Match(a, "^\x01(\d+)\x02$")
        If m.Success Then
            Dim l = lits(CInt(m.Groups(1).Value))
            Return l.Substring(1, l.Length - 2).Replace("''", "'")
        End If
        If a.Equals("NULL", StringComparison.OrdinalIgnoreCase) Then Return DBNull.Value
        If a.StartsWith("@") AndAlso pars IsNot Nothing AndAlso pars.ContainsKey(a) Then Return pars(a)
        Dim n As Long, d As Double
        If Long.TryParse(a, NumberStyles.AllowLeadingSign, Inv, n) Then Return n
        If Double.TryParse(a, NumberStyles.Float, Inv, d) Then Return d
        Return a.Trim("["c, "]"c)
    End Function

    Function Unidade(u As String) As Integer
        Select Case u.Trim().ToUpperInvariant()
            Case "SECOND", "SS", "S" : Return 1
            Case "MINUTE", "MI", "N" : Return 60
            Case "HOUR", "HH" : Return 3600
            Case "DAY", "DD", "D" : Return 86400
        End Select
        ' Only the second, minute, hour and day units are accepted. SQL Server's other DATEDIFF
        ' units, such as year, month or week, raise error 50000 here instead of giving a result.
        Throw New SqlErro(50000, "DATEDIFF unit not supported by the stand-in: " & u)
    End Function

    ' Declared SQLite type -> B(it), I(nt), F(loat), D(atetime), S(tring) or "" (decide from the values).
    Function Tipo(decl As String) As String
        Select Case Regex.Match(If(decl, "").ToLowerInvariant(), "^[a-z0-9]+").Value
            Case "bit" : Return "B"
            Case "int", "integer", "smallint", "tinyint", "bigint" : Return "I"
            Case "float", "real", "double", "money", "smallmoney", "decimal", "numeric" : Return "F"
            Case "date", "datetime", "smalldatetime", "datetime2" : Return "D"
            Case "char", "varchar", "nchar", "nvarchar", "text", "ntext" : Return "S"
        End Select
        Return ""
    End Function

    ReadOnly FormatosData As String() = {"yyyy-MM-dd HH:mm:ss", "yyyy-MM-dd HH:mm:ss.FFFFFFF", "yyyy-MM-dd", "yyyy-MM-dd HH:mm", "yyyy-MM-ddTHH:mm:ss", "yyyy-MM-ddTHH:mm:ss.FFFFFFF"}

    ' Converts a raw value (Long, Double, String, Byte()) to the column type; Nothing when it can't.
    Function Conv(v As Object, t As String) As Object
        Dim n As Long, d As Double, dt As DateTime
        Dim num = TypeOf v Is Long OrElse TypeOf v Is Double
        Select Case t
            Case "B"
                If num Then Return CDbl(v) <> 0
                If TypeOf v Is String Then
                    Select Case CStr(v).Trim().ToLowerInvariant()
                        Case "1", "true" : Return True
                        Case "0", "false" : Return False
                    End Select
                End If
            Case "I"
                If TypeOf v Is Long Then Return v
                If TypeOf v Is Double AndAlso CDbl(v) = Math.Floor(CDbl(v)) Then Return CLng(v)
                If TypeOf v Is String AndAlso Long.TryParse(CStr(v).Trim(), NumberStyles.AllowLeadingSign Or NumberStyles.AllowLeadingWhite Or NumberStyles.AllowTrailingWhite, Inv, n) Then Return n
            Case "F"
                If num Then Return CDbl(v)
                If TypeOf v Is String AndAlso Double.TryParse(CStr(v), NumberStyles.Float, Inv, d) Then Return d
            Case "D"
                If TypeOf v Is String AndAlso DateTime.TryParseExact(CStr(v).Trim(), FormatosData, Inv, DateTimeStyles.None, dt) Then Return dt
            Case Else
                If TypeOf v Is Double Then Return CDbl(v).ToString("R", Inv)
                If TypeOf v Is Byte() Then Return BitConverter.ToString(CType(v, Byte())).Replace("-", "")
                Return Convert.ToString(v, Inv)
        End Select
        Return Nothing
    End Function
End Module

Class SqlErro
    Inherits Exception
    Public Numero As Integer
    Sub New(n As Integer, m As String)
        MyBase.New(m)
        Numero = n
    End Sub
End Class

Class Sessao
    Public Db As SqliteConnection
    Dim Cli As TcpClient, Ns As Stream, Catalogo As String = "master"
    Dim Anexados As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
    Dim TamPacote As Integer = 4096, IdPacote As Integer = 1
    Dim R As New MemoryStream, W As New BinaryWriter(R)

    Sub New(c As TcpClient)
        Cli = c
    End Sub

    Sub AbrirArquivo(f As String, bd As String)
        Catalogo = bd
        Db = New SqliteConnection("Data Source=" & f)
        Db.Open()
        Sql("PRAGMA busy_timeout = 30000")
        Sql("CREATE TABLE IF NOT EXISTS __procedimentos (nome TEXT PRIMARY KEY COLLATE NOCASE, parametros TEXT, corpo TEXT)")
    End Sub

    Sub Sql(s As String)
        Using c = Db.CreateCommand() : c.CommandText = s : c.ExecuteNonQuery() : End Using
    End Sub

    Sub Atender()
        Try
            Ns = Cli.GetStream()
            Do
                Dim tipo As Integer, d = LerMensagem(tipo)
                If d Is Nothing Then Exit Do
                Select Case tipo
                    Case &H12 ' PRELOGIN: VERSION, ENCRYPTION = NOT_SUP, INSTOPT, MARS
                        ' The pre-login answer offers no encryption, so a client that demands an
                        ' encrypted connection cannot connect here, unlike SQL Server.
                        B(0, 0, 21, 0, 6, 1, 0, 27, 0, 1, 2, 0, 28, 0, 1, 4, 0, 29, 0, 1, &HFF, 12, 0, 7, &HD0, 0, 0, 2, 0, 0)
                        Enviar()
                    Case &H10 : Login(d)
                    Case 1 : Lote(Encoding.Unicode.GetString(d, Cabecalhos(d), d.Length - Cabecalhos(d)))
                    Case 3 : Rpc(d)
                    Case 6 : Done(&HFD, &H20, 0, 0) : Enviar() ' attention -> DONE with the attention ack
                    ' Only pre-login, login, SQL batches, RPC and attention are handled. Other
                    ' request types, such as the transaction manager requests (type 14) that
                    ' SqlClient sends for BeginTransaction, get error 50000 here, where SQL Server
                    ' would carry them out.
                    Case Else : Erro(50000, "Packet type not supported by the stand-in: " & tipo) : Done(&HFD, 2, 0, 0) : Enviar()
                End Select
            Loop
        Catch ex As IOException
        Catch ex As Exception
            Console.WriteLine("connection error: " & ex.ToString())
        Finally
            Cli.Close()
            If Db IsNot Nothing Then Db.Dispose()
        End Try
    End Sub

    Function Cabecalhos(d As Byte()) As Integer ' length of ALL_HEADERS
        Return If(d.Length >= 4, BitConverter.ToInt32(d, 0), 0)
    End Function

    Function LerMensagem(ByRef tipo As Integer) As Byte() ' one message = packets up to the one with EOM
        Dim ms As New MemoryStream, rd As New BinaryReader(Ns)
        Do
            Dim h = rd.ReadBytes(8)
            If h.Length < 8 Then Return Nothing
            tipo = h(0)
            Dim d = rd.ReadBytes(CInt(h(2)) * 256 + h(3) - 8)
            ms.Write(d, 0, d.Length)
            If (h(1) And 1) <> 0 Then Return ms.ToArray()
        Loop
    End Function

    Sub Enviar()
        Dim dados = R.ToArray(), o = 0
        R.SetLength(0)
        Do
            Dim n = Math.Min(TamPacote - 8, dados.Length - o)
            Dim p(n + 7) As Byte
            p(0) = 4 : p(1) = If(o + n >= dados.Length, 1, 0) : p(2) = (n + 8) >> 8 : p(3) = (n + 8) And 255 : p(6) = IdPacote
            IdPacote = (IdPacote + 1) And 255
            Buffer.BlockCopy(dados, o, p, 8, n)
            Ns.Write(p, 0, p.Length)
            o += n
        Loop While o < dados.Length
    End Sub

    ' ---- token writers
    Sub B(ParamArray x As Byte())
        W.Write(x)
    End Sub

    Sub Texto(s As String, tam As Integer) ' B_VARCHAR (tam 1) or US_VARCHAR (tam 2)
        If tam = 1 Then W.Write(CByte(s.Length)) Else W.Write(CUShort(s.Length))
        W.Write(Encoding.Unicode.GetBytes(s))
    End Sub

    Function Inicio(tok As Byte) As Long
        W.Write(tok) : W.Write(CUShort(0))
        Return R.Position
    End Function

    Sub Fim(p As Long)
        Dim n = R.Position - p
        R.Position = p - 2 : W.Write(CUShort(n)) : R.Position = R.Length
    End Sub

    Sub Done(tok As Byte, st As Integer, cmd As Integer, n As Long)
        W.Write(tok) : W.Write(CUShort(st)) : W.Write(CUShort(cmd)) : W.Write(n)
    End Sub

    Sub Erro(num As Integer, msg As String)
        Dim p = Inicio(&HAA)
        W.Write(num) : B(1, 16) : Texto(msg, 2) : Texto("STANDIN", 1) : Texto("", 1) : W.Write(1)
        Fim(p)
    End Sub

    Sub Falha(ex As Exception, tok As Byte)
        Erro(If(TypeOf ex Is SqlErro, CType(ex, SqlErro).Numero, 50000), Mensagem(ex))
        Done(tok, 2, 0, 0)
    End Sub

    Sub Login(d As Byte())
        TamPacote = BitConverter.ToInt32(d, 8)
        If TamPacote < 512 Then TamPacote = 4096
        Dim ib = BitConverter.ToUInt16(d, 68), cch = BitConverter.ToUInt16(d, 70)
        ' Login checks no user name or password: any credentials are accepted and only the
        ' database name is read from the login record, whereas SQL Server authenticates the login.
        If cch > 0 Then Catalogo = Encoding.Unicode.GetString(d, ib, cch * 2)
        ' An unknown database is created on first login, as a new file filled by the schema
        ' script, where SQL Server would refuse the login for a database that does not exist.
        AbrirArquivo(Arquivo(Catalogo), Catalogo)
        Dim p = Inicio(&HE3) ' ENVCHANGE database, collation, packet size; LOGINACK TDS 7.4
        B(1) : Texto(Catalogo, 1) : Texto("master", 1) : Fim(p)
        p = Inicio(&HE3) : B(7, 5) : W.Write(Colacao) : B(0) : Fim(p)
        p = Inicio(&HE3) : B(4) : Texto(TamPacote.ToString(), 1) : Texto("4096", 1) : Fim(p)
        p = Inicio(&HAD) : B(1, &H74, 0, 0, 4) : Texto("Microsoft SQL Server", 1) : B(12, 0, 7, &HD0) : Fim(p)
        Done(&HFD, 0, 0, 0)
        Enviar()
    End Sub

    Sub Lote(texto As String)
        Try
            Executar(texto, Nothing, &HFD)
            Done(&HFD, 0, 0, 0)
        Catch ex As Exception
            Falha(ex, &HFD)
        End Try
        Enviar()
    End Sub

    Sub Rpc(d As Byte())
        Try
            Dim rd As New BinaryReader(New MemoryStream(d))
            rd.ReadBytes(Cabecalhos(d))
            Dim nl = rd.ReadUInt16(), nome As String
            nome = If(nl = &HFFFF, "procedure id " & rd.ReadUInt16(), Encoding.Unicode.GetString(rd.ReadBytes(nl * 2)))
            rd.ReadUInt16()
            Dim nomes As New List(Of String), vals As New List(Of Object)
            While rd.BaseStream.Position < d.Length AndAlso d(rd.BaseStream.Position) < &H80
                nomes.Add(Encoding.Unicode.GetString(rd.ReadBytes(rd.ReadByte() * 2))) : rd.ReadByte() : vals.Add(LerParam(rd))
            End While
            If nome.Equals("sp_executesql", StringComparison.OrdinalIgnoreCase) OrElse nome = "procedure id 10" Then
                Dim pars As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
                For k = 2 To vals.Count - 1 : pars(nomes(k)) = vals(k) : Next
                Executar(CStr(vals(0)), pars, &HFF)
            Else
                ChamarProc(NomeProc(nome), vals, nomes, &HFF)
            End If
            Done(&HFE, 0, 0, 0)
        Catch ex As Exception
            Falha(ex, &HFE)
        End Try
        Enviar()
    End Sub

    Function LerParam(rd As BinaryReader) As Object
        Dim t = rd.ReadByte(), n As Integer, b As Byte()
        Select Case t
            Case &H26, &H68, &H6D, &H6F, &H6E, &H24 ' INTN BITN FLTN DATETIMN MONEYN GUID
                rd.ReadByte() : n = rd.ReadByte()
                If n = 0 Then Return DBNull.Value
                b = rd.ReadBytes(n)
                Select Case t
                    Case &H26 : Return If(n = 1, CLng(b(0)), If(n = 2, CLng(BitConverter.ToInt16(b, 0)), If(n = 4, CLng(BitConverter.ToInt32(b, 0)), BitConverter.ToInt64(b, 0))))
                    Case &H68 : Return If(b(0) <> 0, 1L, 0L)
                    Case &H6D : Return If(n = 4, CDbl(BitConverter.ToSingle(b, 0)), BitConverter.ToDouble(b, 0))
                    Case &H6E : Return If(n = 4, BitConverter.ToInt32(b, 0), (CLng(BitConverter.ToInt32(b, 0)) << 32) Or BitConverter.ToUInt32(b, 4)) / 10000.0
                    Case &H24 : Return New Guid(b).ToString().ToUpperInvariant()
                End Select
                Dim dt = If(n = 4, #1/1/1900#.AddDays(BitConverter.ToUInt16(b, 0)).AddMinutes(BitConverter.ToUInt16(b, 2)),
                            #1/1/1900#.AddDays(BitConverter.ToInt32(b, 0)).AddMilliseconds(Math.Round(BitConverter.ToUInt32(b, 4) / 0.3)))
                Return dt.ToString("yyyy-MM-dd HH:mm:ss", Inv)
            Case &H6A, &H6C ' DECIMALN NUMERICN
                rd.ReadBytes(2) : Dim escala = rd.ReadByte() : n = rd.ReadByte()
                If n = 0 Then Return DBNull.Value
                Dim sinal = rd.ReadByte()
                b = New Byte(15) {} : Array.Copy(rd.ReadBytes(n - 1), b, n - 1)
                Return CDbl(New Decimal(BitConverter.ToInt32(b, 0), BitConverter.ToInt32(b, 4), BitConverter.ToInt32(b, 8), sinal = 0, escala))
            Case &HE7, &HA7, &HEF, &HAF, &HA5, &HAD ' NVARCHAR VARCHAR NCHAR CHAR VARBINARY BINARY
                Dim max = rd.ReadUInt16()
                If t <> &HA5 AndAlso t <> &HAD Then rd.ReadBytes(5)
                If max = &HFFFF Then
                    If rd.ReadUInt64() = ULong.MaxValue Then Return DBNull.Value
                    Dim ms As New MemoryStream
                    Do
                        n = rd.ReadInt32()
                        If n = 0 Then Exit Do
                        ms.Write(rd.ReadBytes(n), 0, n)
                    Loop
                    b = ms.ToArray()
                Else
                    n = rd.ReadUInt16()
                    If n = &HFFFF Then Return DBNull.Value
                    b = rd.ReadBytes(n)
                End If
                If t = &HE7 OrElse t = &HEF Then Return Encoding.Unicode.GetString(b)
                ' VARCHAR and CHAR parameters are decoded as Latin-1 (code page 28591), whatever
                ' collation the client sent with them.
                If t = &HA7 OrElse t = &HAF Then Return Encoding.GetEncoding(28591).GetString(b)
                Return b
        End Select
        Throw New SqlErro(50000, "Parameter type not supported by the stand-in: 0x" & t.ToString("X2"))
    End Function

    ' ---- running T-SQL
    Public Sub Executar(texto As String, pars As Dictionary(Of String, Object), tok As Byte)
        Dim lits As New List(Of String)
        Dim c = Proteger(texto, lits)
        If Regex.IsMatch(c, "^\s*CREATE\s+PROC", IC) Then CriarProc(c, lits) : Return
        c = Traduzir(c)
        ' Statements are split only at semicolons. T-SQL needs none between statements, so
        ' statements not separated by one reach SQLite together as a single command text.
        For Each s In c.Split(";"c)
            If s.Trim() <> "" Then Comando(s.Trim(), lits, pars, tok)
        Next
    End Sub

    Function Traduzir(c As String) As String
        c = Regex.Replace(c, "(\[[^\]]+\]|[A-Za-z_]\w*)\s*\.\s*(\[[^\]]+\]|[A-Za-z_]\w*)\s*\.\s*(\[dbo\]|dbo)?\s*\.\s*(\[[^\]]+\]|[A-Za-z_]\w*)", AddressOf QuatroPartes)
        c = Regex.Replace(c, "(\[dbo\]|\bdbo)\s*\.\s*", "", IC)
        c = Regex.Replace(c, "\bSET\s+NOCOUNT\s+(ON|OFF)\b\s*;?", ";", IC)
        ' GETDATE becomes SQLite local time as text with whole seconds, whereas SQL Server returns
        ' a datetime value with fractions of a second.
        c = Regex.Replace(c, "\bGETDATE\s*\(\s*\)", "datetime('now','localtime')", IC)
        c = Regex.Replace(c, "\bISNULL\s*\(", "IFNULL(", IC)
        Dim dd = Regex.Match(c, "\bDATEDIFF\s*\(", IC)
        While dd.Success
            Dim i = dd.Index + dd.Length, prof = 1, ini = i, a As New List(Of String)
            While prof > 0 AndAlso i < c.Length
                Select Case c(i)
                    Case "("c : prof += 1
                    Case ")"c
                        prof -= 1
                        If prof = 0 Then a.Add(c.Substring(ini, i - ini))
                    Case ","c
                        If prof = 1 Then a.Add(c.Substring(ini, i - ini)) : ini = i + 1
                End Select
                i += 1
            End While
            If a.Count <> 3 Then Throw New SqlErro(174, "The datediff function requires 3 argument(s).")
            Dim x = String.Format("(CAST(strftime('%s',{2}) AS INTEGER)/{0} - CAST(strftime('%s',{1}) AS INTEGER)/{0})", Unidade(a(0)), a(1).Trim(), a(2).Trim())
            c = c.Substring(0, dd.Index) & x & c.Substring(i)
            dd = Regex.Match(c, "\bDATEDIFF\s*\(", IC)
        End While
        Return c
    End Function

    Function QuatroPartes(m As Match) As String
        Dim srv = m.Groups(1).Value.Trim("["c, "]"c), bd = m.Groups(2).Value.Trim("["c, "]"c), tb = m.Groups(4).Value
        If Not Vinculado(srv) Then Throw New SqlErro(7202, "Could not find server '" & srv & "' in sys.servers.")
        If bd.Equals(Catalogo, StringComparison.OrdinalIgnoreCase) Then Return tb
        If Anexados.Add(bd) Then Sql("ATTACH DATABASE '" & Arquivo(bd).Replace("'", "''") & "' AS [" & bd & "]")
        Return "[" & bd & "]." & tb
    End Function

    Sub CriarProc(c As String, lits As List(Of String))
        Dim m = Regex.Match(c, "^\s*CREATE\s+PROC(?:EDURE)?\s+((?:\[dbo\]|dbo)\s*\.\s*)?(\[[^\]]+\]|[\w.]+)(.*?)\bAS\b(.*)$", IC)
        If Not m.Success Then Throw New SqlErro(102, "Incorrect syntax near 'PROCEDURE'.")
        Dim ps As New List(Of String)
        For Each pm As Match In Regex.Matches(m.Groups(3).Value, "@\w+") : ps.Add(pm.Value) : Next
        Dim corpo = m.Groups(4).Value.Trim()
        Dim be = Regex.Match(corpo, "^BEGIN\b(.*)\bEND$", IC)
        If be.Success Then corpo = be.Groups(1).Value
        Using cmd = Db.CreateCommand()
            cmd.CommandText = "INSERT OR REPLACE INTO __procedimentos VALUES (@n, @p, @c)"
            cmd.Parameters.Add(New SqliteParameter("@n", NomeProc(m.Groups(2).Value)))
            cmd.Parameters.Add(New SqliteParameter("@p", String.Join(",", ps)))
            cmd.Parameters.Add(New SqliteParameter("@c", Restaurar(corpo, lits)))
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    Sub ChamarProc(nome As String, vals As List(Of Object), nomes As List(Of String), tok As Byte)
        ' sp_testlinkedserver only looks the name up in the ServidoresVinculados list; no
        ' connection to that server is tried, unlike SQL Server.
        If nome.Equals("sp_testlinkedserver", StringComparison.OrdinalIgnoreCase) Then
            Dim s = If(vals.Count > 0, Convert.ToString(vals(0)), "")
            If Not Vinculado(s) Then Throw New SqlErro(7202, "Could not find server '" & s & "' in sys.servers.")
            Return
        End If
        Dim decl As String = Nothing, corpo As String = Nothing
        Using cmd = Db.CreateCommand()
            cmd.CommandText = "SELECT parametros, corpo FROM __procedimentos WHERE nome = @n"
            cmd.Parameters.Add(New SqliteParameter("@n", nome))
            Using r = cmd.ExecuteReader()
                If r.Read() Then decl = r.GetString(0) : corpo = r.GetString(1)
            End Using
        End Using
        If corpo Is Nothing Then Throw New SqlErro(2812, "Could not find stored procedure '" & nome & "'.")
        Dim ps = decl.Split(New Char() {","c}, StringSplitOptions.RemoveEmptyEntries)
        Dim pars As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
        ' A declared parameter that the call leaves out is NULL here, whereas SQL Server uses its
        ' declared default or, without one, raises error 201. Parameter types and defaults written
        ' in CREATE PROCEDURE are not read at all, only the @names.
        For Each p In ps : pars(p) = DBNull.Value : Next
        For k = 0 To vals.Count - 1
            If nomes IsNot Nothing AndAlso nomes(k) <> "" Then
                pars(nomes(k)) = vals(k)
            ElseIf k < ps.Length Then
                pars(ps(k)) = vals(k)
            Else
                Throw New SqlErro(8144, "Procedure or function " & nome & " has too many arguments specified.")
            End If
        Next
        Executar(corpo, pars, &HFF)
    End Sub

    Sub Comando(s As String, lits As List(Of String), pars As Dictionary(Of String, Object), tok As Byte)
        Dim m = Regex.Match(s, "^EXEC(?:UTE)?\s+(\[[^\]]+\]|[\w.]+)\s*(.*)$", IC)
        If m.Success Then
            Dim vals As New List(Of Object)
            If m.Groups(2).Value.Trim() <> "" Then vals = Array.ConvertAll(m.Groups(2).Value.Split(","c), Function(a) Valor(a.Trim(), lits, pars)).ToList()
            ChamarProc(NomeProc(m.Groups(1).Value), vals, Nothing, tok) : Return
        End If
        Dim t = Regex.Match(s, "^SELECT\s+(DISTINCT\s+)?TOP\s*\(?\s*(\d+)\s*\)?\s", IC)
        If t.Success Then s = "SELECT " & t.Groups(1).Value & s.Substring(t.Length) & " LIMIT " & t.Groups(2).Value
        Using cmd = Db.CreateCommand()
            cmd.CommandText = Restaurar(s, lits)
            Dim usados As New HashSet(Of String)
            For Each p As Match In Regex.Matches(s, "@\w+")
                If usados.Add(p.Value) Then
                    Dim v As Object = DBNull.Value
                    If pars IsNot Nothing AndAlso pars.ContainsKey(p.Value) Then v = If(pars(p.Value), DBNull.Value)
                    cmd.Parameters.Add(New SqliteParameter(p.Value, v))
                End If
            Next
            Using r = cmd.ExecuteReader()
                If r.FieldCount = 0 Then
                    Dim i = Array.IndexOf({"INSERT", "DELETE", "UPDATE"}, Regex.Match(s, "^\w+").Value.ToUpperInvariant())
                    If i < 0 Then Done(tok, 1, 0, 0) Else Done(tok, &H11, &HC3 + i, r.RecordsAffected)
                Else
                    Resultado(r, tok)
                End If
            End Using
        End Using
    End Sub

    Sub Resultado(r As SqliteDataReader, tok As Byte)
        Dim n = r.FieldCount, tipos(n - 1) As String, linhas As New List(Of Object())
        For i = 0 To n - 1 : tipos(i) = If(r.GetDataTypeName(i) = "", Nothing, Tipo(r.GetDataTypeName(i))) : Next
        While r.Read()
            Dim v(n - 1) As Object
            For i = 0 To n - 1
                If r.IsDBNull(i) Then Continue For
                If tipos(i) Is Nothing Then v(i) = r.GetValue(i) : Continue For
                If "BIF".Contains(tipos(i)) Then
                    Try
                        v(i) = Numero(r.GetDouble(i)) : Continue For
                    Catch ex As InvalidCastException
                    End Try
                End If
                Try
                    v(i) = r.GetString(i)
                Catch ex As InvalidCastException
                    v(i) = Numero(r.GetDouble(i))
                End Try
            Next
            linhas.Add(v)
        End While
        For col = 0 To n - 1 ' decide the column types, then convert
            Dim i = col, t = tipos(i)
            If t Is Nothing OrElse t = "" Then
                t = "S"
                For Each tipoCand In {"I", "F", "D"}
                    Dim tt = tipoCand
                    If linhas.TrueForAll(Function(l) l(i) Is Nothing OrElse If(tt = "D", TypeOf l(i) Is String, Not TypeOf l(i) Is String) AndAlso Conv(l(i), tt) IsNot Nothing) Then t = tt : Exit For
                Next
            End If
            If t <> "S" AndAlso Not linhas.TrueForAll(Function(l) l(i) Is Nothing OrElse Conv(l(i), t) IsNot Nothing) Then t = "S"
            For Each l In linhas
                If l(i) IsNot Nothing Then l(i) = Conv(l(i), t)
            Next
            If t = "S" AndAlso linhas.Exists(Function(l) l(i) IsNot Nothing AndAlso CStr(l(i)).Length > 4000) Then t = "M"
            tipos(i) = t
        Next
        B(&H81) : W.Write(CUShort(n))
        For i = 0 To n - 1
            W.Write(0) : W.Write(CUShort(1))
            Select Case tipos(i)
                Case "B" : B(&H68, 1)
                Case "I" : B(&H26, 8)
                Case "F" : B(&H6D, 8)
                Case "D" : B(&H6F, 8)
                Case "S" : B(&HE7) : W.Write(CUShort(8000)) : W.Write(Colacao)
                Case Else : B(&HE7) : W.Write(CUShort(&HFFFF)) : W.Write(Colacao)
            End Select
            Texto(Left(r.GetName(i), 128), 1)
        Next
        For Each l In linhas
            B(&HD1)
            For i = 0 To n - 1
                Dim v = l(i)
                Select Case tipos(i)
                    Case "S"
                        Dim bs = If(v Is Nothing, Nothing, Encoding.Unicode.GetBytes(CStr(v)))
                        W.Write(CUShort(If(v Is Nothing, &HFFFF, bs.Length)))
                        If v IsNot Nothing Then W.Write(bs)
                    Case "M"
                        Dim bs = If(v Is Nothing, Nothing, Encoding.Unicode.GetBytes(CStr(v))) ' PLP: total, one chunk, terminator
                        If v Is Nothing Then W.Write(ULong.MaxValue) Else W.Write(CLng(bs.Length))
                        If v IsNot Nothing AndAlso bs.Length > 0 Then W.Write(bs.Length) : W.Write(bs)
                        If v IsNot Nothing Then W.Write(0)
                    Case Else
                        If v Is Nothing Then
                            B(0)
                        ElseIf tipos(i) = "B" Then
                            B(1, If(CBool(v), 1, 0))
                        Else
                            B(8)
                            If tipos(i) = "I" Then W.Write(CLng(v))
                            If tipos(i) = "F" Then W.Write(CDbl(v))
                            If tipos(i) = "D" Then W.Write((CDate(v).Date - #1/1/1900#).Days) : W.Write(CUInt(Math.Round(CDate(v).TimeOfDay.TotalMilliseconds * 0.3)))
                        End If
                End Select
            Next
        Next
        Done(tok, &H11, &HC1, linhas.Count)
    End Sub

    Function Numero(d As Double) As Object
        If d = Math.Floor(d) AndAlso Math.Abs(d) < 9.0E+15 Then Return CLng(d)
        Return d
    End Function
End Class
