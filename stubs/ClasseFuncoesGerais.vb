' Stand-in for the maker's general-functions library (ClassesSelleRioNet.ClasseFuncoesGerais),
' which is not available: the members this program calls, written from their callers.
' Its data goes through System.Data.SqlClient to the database named in
' C:\Ms\Sellerionet\Sellerionet.ini (section [BANCO DE DADOS]).
Imports System.Data.SqlClient

Namespace Global.ClassesSelleRioNet

    Partial Public Class ClasseFuncoesGerais

        Public Const ArquivoConfiguracao As String = "C:\Ms\Sellerionet\Sellerionet.ini"

        Public ServidorDados, ServidorDadosLocal, BancoDados As String
        Public ConexaoDados, ConexaoDadosLocal, ConexaoMDB As String
        Public Retorno1, Retorno2, Retorno3, Retorno4, Retorno5, Retorno6, Retorno7, Retorno8 As String
        Public Retorno9, Retorno10, Retorno11, Retorno12, Retorno13, Retorno14, Retorno15 As String
        Public MENSAGEM_ERRO As String = ""
        Public RotinaErro As String = ""
        Public qln As String = vbNewLine
        Public PulaLinhaImpressao As String = vbNewLine
        Public paf_nome As String = "Administrador de Comandas"

        Public CaixaNumero, TerminalNumero As String
        Public ComPAF As Boolean
        Public ComPrint As Boolean = True
        Public UsandoECF As Boolean
        Public TextoCaixaECF As String = ""
        Public FrmVenda As String = ""
        Public ConfigProprietarioLicenca, ConfigNomeFantasia, ConfigTelefone, ConfigEstado, ConfigFraseRevenda As String
        Public ConfigUsuarioNome As String

        ' Loaded from the database's [Configurações] by ConfiguracaoMrCHEF, by field name.
        Public ConfigLoja As String = "1"
        Public ConfigDataCaixa As String = ""
        Public ConfigPeriodo As String = ""
        Public Config_Perifericos_Modelo_ECF As String = ""
        Public Config_Limite_Homem As String = "0"
        Public Config_Vendas_Valor_Servico As Double
        Public Config_Happy_Hour_Hora_Inicio As String = ""
        Public Config_Happy_Hour_Hora_Fim As String = ""
        Public Config_Data_Movimento_ECF As String = ""
        Public Config_Cartao_Cadastro_Portaria, Config_Cartao_Cobrar_Consumacao, Config_Cartao_Consumacao_Individual_Por_Cartao As Boolean
        Public Config_Cartao_Controle_Menor_Idade, Config_Cartao_Happy_Hour, Config_Cartao_Limite As Boolean
        Public Config_Cartao_Nao_Cobrar_Servico_Abaixo_Da_Consumacao, Config_Cartao_Necessario_Gerar_Cartoes, Config_Cartao_Pre_Pago As Boolean
        Public Config_Conta_Imprime_Cupom_Senha_Expandido, Config_Vendas_Baixar_Estoque_OnLine As Boolean
        Public Config_Vendas_Cobrar_Fracoes_Pelo_Preco_Maior, Config_Vendas_Cobrar_Servico As Boolean

        Public Sub New()
            ServidorDados = LeDadoArquivoIni("BANCO DE DADOS", "ServidorDados", "", ArquivoConfiguracao)
            ServidorDadosLocal = LeDadoArquivoIni("BANCO DE DADOS", "ServidorDadosLocal", "", ArquivoConfiguracao)
            BancoDados = LeDadoArquivoIni("BANCO DE DADOS", "BancoDados", "", ArquivoConfiguracao)
            ConexaoDados = LeDadoArquivoIni("BANCO DE DADOS", "ConexaoDados", "", ArquivoConfiguracao)
            ConexaoDadosLocal = LeDadoArquivoIni("BANCO DE DADOS", "ConexaoDadosLocal", "", ArquivoConfiguracao)
            ConexaoMDB = LeDadoArquivoIni("BANCO DE DADOS", "ConexaoMDB", "", ArquivoConfiguracao)
        End Sub

#Region " Texto, números e arquivos "

        Public Function CDbl2(ByVal Texto As Object) As Double
            Try
                If Texto Is Nothing OrElse IsDBNull(Texto) Then Return 0
                If TypeOf Texto Is Boolean Then Return If(CBool(Texto), 1, 0)
                If Not TypeOf Texto Is String Then Return CDbl(Texto)
                Dim t As String = Trim(Texto)
                If t = "" Then Return 0
                If t.Contains(",") Then t = t.Replace(".", "").Replace(",", ".")
                Return Double.Parse(t, Globalization.CultureInfo.InvariantCulture)
            Catch ex As Exception
                Return 0
            End Try
        End Function

        Public Function CDblMister(ByVal Texto As String) As Double
            Return CDbl2(Texto)
        End Function

        Public Function CBool2(ByVal Valor As Object) As Boolean
            If Valor Is Nothing OrElse IsDBNull(Valor) Then Return False
            Select Case UCase(Trim(CStr(Valor)))
                Case "TRUE", "VERDADEIRO", "S", "SIM", "T"
                    Return True
                Case Else
                    Return CDbl2(CStr(Valor)) <> 0
            End Select
        End Function

        Public Function crtNumero(ByVal Texto As String) As String
            If Trim(Texto) = "" Then Return "0"
            Return Trim(Texto).Replace(".", "").Replace(",", ".")
        End Function

        Public Function crtTexto(ByVal Texto As String) As String
            Return "'" & Replace(Texto, "'", "''") & "'"
        End Function

        Public Function crtData(ByVal Texto As String) As String
            If Not IsDate(Texto) Then Return "NULL"
            Return "'" & CDate(Texto).ToString("yyyy-MM-dd HH:mm:ss") & "'"
        End Function

        Public Function crtBooleano(ByVal Valor As Boolean) As Integer
            Return If(Valor, 1, 0)
        End Function

        Public Function Formata_Numerico_Dados(ByVal Texto As String) As String
            Return crtNumero(Texto)
        End Function

        Public Function Formata_Texto_Dados(ByVal Texto As String) As String
            Return crtTexto(Texto)
        End Function

        Public Function Formata_Data_Dados_ST(ByVal Texto As String) As String
            Return crtData(Texto)
        End Function

        Public Function Formata_Booelano_Dados(ByVal Valor As Boolean) As Integer
            Return crtBooleano(Valor)
        End Function

        ' Alinhamento: 0 = à direita, 1 = à esquerda, 2 = centralizado, 3 = número com 2 casas à direita.
        Public Function Formata_Texto_Fixo(ByVal Texto As String, ByVal Tamanho As Integer, ByVal Alinhamento As Integer) As String
            If Texto Is Nothing Then Texto = ""
            If Alinhamento = 3 Then Texto = FormatNumber(CDbl2(Texto), 2, TriState.True, TriState.False, TriState.False)
            If Len(Texto) >= Tamanho Then
                Return If(Alinhamento = 1, Left(Texto, Tamanho), Right(Texto, Tamanho))
            End If
            Select Case Alinhamento
                Case 1
                    Return Texto.PadRight(Tamanho)
                Case 2
                    Return Texto.PadLeft((Tamanho + Len(Texto)) \ 2).PadRight(Tamanho)
                Case Else
                    Return Texto.PadLeft(Tamanho)
            End Select
        End Function

        Public Function LeArquivoTexto(ByVal Caminho As String, ByVal Mensagem As Boolean) As String
            Try
                Return IO.File.ReadAllText(Caminho)
            Catch ex As Exception
                MontaMsgErro(ex.Message, Mensagem)
                Return ""
            End Try
        End Function

        Public Function GravaArquivoTexto(ByVal Caminho As String, ByVal Texto As String) As Boolean
            Try
                Using w As New IO.StreamWriter(Caminho, False)
                    w.Write(Texto)
                End Using
                Return True
            Catch ex As Exception
                MontaMsgErro(ex.Message, False)
                Return False
            End Try
        End Function

        Public Function Grava_Arquivo_Texto(ByVal Caminho As String, ByVal Texto As String) As Boolean
            Return GravaArquivoTexto(Caminho, Texto)
        End Function

        Public Function LeDadoArquivoIni(ByVal Secao As String, ByVal Chave As String, ByVal Padrao As String, ByVal Arquivo As String) As String
            Dim Atual As String = ""
            Try
                For Each Linha As String In IO.File.ReadAllLines(Arquivo)
                    Linha = Trim(Linha)
                    If Linha.StartsWith("[") And Linha.EndsWith("]") Then
                        Atual = Linha.Substring(1, Linha.Length - 2).Trim
                    ElseIf String.Equals(Atual, Secao, StringComparison.OrdinalIgnoreCase) AndAlso Linha.Contains("=") Then
                        If String.Equals(Trim(Linha.Substring(0, Linha.IndexOf("="))), Chave, StringComparison.OrdinalIgnoreCase) Then
                            Return Trim(Linha.Substring(Linha.IndexOf("=") + 1))
                        End If
                    End If
                Next
            Catch ex As Exception
            End Try
            Return Padrao
        End Function

        Public Function ConsultaNomePC() As String
            Return Environment.MachineName
        End Function

        Public Sub MontaMsgErro(ByVal Mensagem As String, ByVal Exibir As Boolean)
            MENSAGEM_ERRO = Mensagem
            If Exibir Then Trace.WriteLine(RotinaErro & ": " & Mensagem)
        End Sub

        Public Sub MontaInsertErro(ByVal Mensagem As String)
            Executa(ConexaoDados, "INSERT INTO [Log Erros] ([Data], [Rotina], [Mensagem]) VALUES (GETDATE(), @Rotina, @Mensagem)", "@Rotina", RotinaErro, "@Mensagem", Mensagem)
        End Sub

#End Region

#Region " Banco de dados "

        ' A command on CN with no time limit and parameters given as name, value pairs.
        Private Function Comando(ByVal CN As SqlConnection, ByVal SQL As String, ByVal Parametros() As Object) As SqlCommand
            Dim CM As New SqlCommand(SQL, CN)
            For I As Integer = 0 To Parametros.Length - 2 Step 2
                CM.Parameters.AddWithValue(CStr(Parametros(I)), If(Parametros(I + 1), DBNull.Value))
            Next
            CM.CommandTimeout = 0
            Return CM
        End Function

        ' Runs a statement with parameters given as name, value pairs; the rows affected (0 when the server
        ' counts none, as for EXEC), or -1 on error.
        Private Function Executa(ByVal Conexao As String, ByVal SQL As String, ByVal ParamArray Parametros() As Object) As Integer
            Try
                Using CN As New SqlConnection(Conexao), CM As SqlCommand = Comando(CN, SQL, Parametros)
                    CN.Open()
                    Return Math.Max(CM.ExecuteNonQuery(), 0)
                End Using
            Catch ex As Exception
                MENSAGEM_ERRO = ex.Message
                Return -1
            End Try
        End Function

        ' The rows of a query whose parameters are given as name, value pairs.
        Private Function Tabela(ByVal Conexao As String, ByVal SQL As String, ByVal ParamArray Parametros() As Object) As DataTable
            Dim T As New DataTable
            Using CN As New SqlConnection(Conexao), DA As New SqlDataAdapter(Comando(CN, SQL, Parametros))
                DA.Fill(T)
            End Using
            Return T
        End Function

        Public Function RetornaDataSet(ByVal Conexao As String, ByVal SQL As String, ByVal Mensagem As Boolean) As DataSet
            Dim Ds As New DataSet
            Ds.Tables.Add(Tabela(Conexao, SQL))
            Return Ds
        End Function

        ' Runs the SQL and puts the named fields of its first row into Retorno1, Retorno2, ... in order.
        Private Function ProcuraCamposN(ByVal Conexao As String, ByVal SQL As String, ByVal Mensagem As Boolean, ByVal ParamArray Campos() As String) As Boolean
            Dim Valores(14) As String
            Dim Achou As Boolean = False
            Try
                Dim Tabela As DataTable = RetornaDataSet(Conexao, SQL, Mensagem).Tables(0)
                If Tabela.Rows.Count > 0 Then
                    Achou = True
                    For I As Integer = 0 To Campos.Length - 1
                        If Campos(I) <> "" AndAlso Not IsDBNull(Tabela.Rows(0).Item(Campos(I))) Then Valores(I) = CStr(Tabela.Rows(0).Item(Campos(I)))
                    Next
                End If
            Catch ex As Exception
                MontaMsgErro(ex.Message, Mensagem)
                Achou = False
            End Try
            If Not Achou Then Return False
            Retorno1 = Valores(0) : Retorno2 = Valores(1) : Retorno3 = Valores(2) : Retorno4 = Valores(3) : Retorno5 = Valores(4)
            Retorno6 = Valores(5) : Retorno7 = Valores(6) : Retorno8 = Valores(7) : Retorno9 = Valores(8) : Retorno10 = Valores(9)
            Retorno11 = Valores(10) : Retorno12 = Valores(11) : Retorno13 = Valores(12) : Retorno14 = Valores(13) : Retorno15 = Valores(14)
            Return True
        End Function

        Public Function ProcuraCampoBD1(ByVal Campo As String, ByVal Conexao As String, ByVal SQL As String, ByVal Mensagem As Boolean) As Boolean
            Return ProcuraCamposN(Conexao, SQL, Mensagem, Campo)
        End Function

        Public Function ProcuraCampos1(ByVal Campo As String, ByVal Conexao As String, ByVal SQL As String, ByVal Mensagem As Boolean) As Boolean
            Return ProcuraCamposN(Conexao, SQL, Mensagem, Campo)
        End Function

        Public Function ProcuraCampos(ByVal C1 As String, ByVal C2 As String, ByVal C3 As String, ByVal C4 As String, ByVal C5 As String, ByVal C6 As String, ByVal C7 As String, ByVal C8 As String, ByVal C9 As String, ByVal C10 As String, ByVal Conexao As String, ByVal SQL As String, ByVal Mensagem As Boolean) As Boolean
            Return ProcuraCamposN(Conexao, SQL, Mensagem, C1, C2, C3, C4, C5, C6, C7, C8, C9, C10)
        End Function

        Public Function ProcuraCampos15(ByVal C1 As String, ByVal C2 As String, ByVal C3 As String, ByVal C4 As String, ByVal C5 As String, ByVal C6 As String, ByVal C7 As String, ByVal C8 As String, ByVal C9 As String, ByVal C10 As String, ByVal C11 As String, ByVal C12 As String, ByVal C13 As String, ByVal C14 As String, ByVal C15 As String, ByVal Conexao As String, ByVal SQL As String, ByVal Mensagem As Boolean) As Boolean
            Return ProcuraCamposN(Conexao, SQL, Mensagem, C1, C2, C3, C4, C5, C6, C7, C8, C9, C10, C11, C12, C13, C14, C15)
        End Function

        Public Function InserirAtualizaRegistro(ByVal Conexao As String, ByVal SQL As String, ByVal Mensagem As Boolean) As Boolean
            Return Executa(Conexao, SQL) >= 0
        End Function

        Public Function DeletaRegistro(ByVal Conexao As String, ByVal SQL As String, ByVal Mensagem As Boolean) As Boolean
            Return Executa(Conexao, SQL) >= 0
        End Function

        Public Function QueryExecuteBD(ByVal Conexao As String, ByVal SQL As String, ByVal Mensagem As Boolean) As Boolean
            Return Executa(Conexao, SQL) >= 0
        End Function

        ' The table's column list, "[A], [B], ...", for an INSERT ... SELECT.
        Public Function PreparaCamposInsert(ByVal Conexao As String, ByVal Tabela As String) As String
            Dim Campos As New List(Of String)
            For Each Coluna As DataColumn In RetornaDataSet(Conexao, "SELECT * FROM [" & Tabela & "] WHERE 1 = 0", False).Tables(0).Columns
                Campos.Add("[" & Coluna.ColumnName & "]")
            Next
            Return String.Join(", ", Campos)
        End Function

        ' Loads the Config* fields from [Configurações] (one row a field, by its name).
        Public Sub ConfiguracaoMrCHEF(ByVal Mensagem As Boolean)
            Try
                For Each Linha As DataRow In RetornaDataSet(ConexaoDados, "SELECT [Nome], [Valor] FROM [Configurações]", Mensagem).Tables(0).Rows
                    Dim Campo As Reflection.FieldInfo = Me.GetType().GetField(CStr(Linha("Nome")))
                    If Campo Is Nothing OrElse Not Campo.Name.StartsWith("Config") Then Continue For
                    Dim Valor As String = If(IsDBNull(Linha("Valor")), "", CStr(Linha("Valor")))
                    If Campo.FieldType Is GetType(Boolean) Then
                        Campo.SetValue(Me, CBool2(Valor))
                    ElseIf Campo.FieldType Is GetType(Double) Then
                        Campo.SetValue(Me, CDbl2(Valor))
                    Else
                        Campo.SetValue(Me, Valor)
                    End If
                Next
            Catch ex As Exception
                MontaMsgErro(ex.Message, Mensagem)
            End Try
        End Sub

        ' Marks in the database that the comandas manager runs, and on which computer.
        Public Sub rodandoGereciador()
            If Executa(ConexaoDados, "UPDATE [Configurações] SET [Valor] = @Valor WHERE [Nome] = 'Gerenciador Comandas'", "@Valor", ConsultaNomePC) = 0 Then
                Executa(ConexaoDados, "INSERT INTO [Configurações] ([Nome], [Valor]) VALUES ('Gerenciador Comandas', @Valor)", "@Valor", ConsultaNomePC)
            End If
        End Sub

        ' Records the version of this program that runs on this computer.
        Public Sub AtualizaVersao(ByVal Mensagem As Boolean)
            Dim Programa As String = Reflection.Assembly.GetEntryAssembly().GetName().Name
            If Executa(ConexaoDados, "DELETE FROM [Versões] WHERE [Programa] = @Programa AND [Computador] = @Computador", "@Programa", Programa, "@Computador", ConsultaNomePC) >= 0 Then
                Executa(ConexaoDados, "INSERT INTO [Versões] ([Programa], [Versão], [Computador], [Data]) VALUES (@Programa, @Versao, @Computador, GETDATE())", "@Programa", Programa, "@Versao", Reflection.Assembly.GetEntryAssembly().GetName().Version.ToString, "@Computador", ConsultaNomePC)
            End If
        End Sub

        ' True when the linked server Servidor answers on the server of Conexao.
        Public Function linkedValida(ByVal Servidor As String, ByVal Conexao As String) As Boolean
            Return Executa(Conexao, "EXEC sp_testlinkedserver @Servidor", "@Servidor", Servidor) >= 0
        End Function

#End Region

    End Class

End Namespace
