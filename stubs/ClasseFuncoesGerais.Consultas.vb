' Part of the stand-in for the maker's general-functions library (ClassesSelleRioNet.ClasseFuncoesGerais):
' the lookups, locks, happy hour, waiting-list ticket and operator rights that the requests reach,
' written from their callers.

Namespace Global.ClassesSelleRioNet

    Partial Public Class ClasseFuncoesGerais

        ' Runs a SELECT with parameters given as name, value pairs; its first table, or Nothing on error.
        Private Function Consulta(ByVal Conexao As String, ByVal SQL As String, ByVal ParamArray Parametros() As Object) As DataTable
            Try
                Return Tabela(Conexao, SQL, Parametros)
            Catch ex As Exception
                MENSAGEM_ERRO = ex.Message
                Return Nothing
            End Try
        End Function

        ' A table, card or operator number from its text (0 when it is none).
        Private Function Num(ByVal Texto As Object) As Long
            Return CLng(Fix(CDbl2(Texto)))
        End Function

        ' An open number: Retorno1 = its items not yet billed (Encerrado = 1, Gerado = 0), Retorno2 = their total less discounts.
        Public Function ValidaNumeroAberto(ByVal Conexao As String, ByVal Numero As String) As Boolean
            Dim T As DataTable = Consulta(Conexao, "SELECT COUNT(*) AS [Itens], SUM([Quantidade] * [Preço] - ISNULL([Desconto], 0)) AS [Total] FROM [Movimentação] WHERE [Mesa] = @Mesa AND [Encerrado] = 1 AND [Gerado] = 0", "@Mesa", Num(Numero))
            If T Is Nothing Then Return False
            Retorno1 = CStr(T.Rows(0)("Itens"))
            Retorno2 = FormatNumber(CDbl2(T.Rows(0)("Total")), 2)
            Return True
        End Function

        ' True when the number's bill is closed: items with Situação 'MESA FECHADA' not yet generated.
        Public Function ValidaNumeroFechado(ByVal Conexao As String, ByVal Numero As String) As Boolean
            Dim T As DataTable = Consulta(Conexao, "SELECT COUNT(*) AS [Itens] FROM [Movimentação] WHERE [Mesa] = @Mesa AND [Situação] = 'MESA FECHADA' AND [Gerado] = 0", "@Mesa", Num(Numero))
            Return T IsNot Nothing AndAlso CDbl2(T.Rows(0)("Itens")) > 0
        End Function

        ' "" when the number is grouped under no other; else the main number (also in Retorno1).
        Public Function ValidaNumeroAgrupada(ByVal Conexao As String, ByVal Numero As String) As String
            Dim T As DataTable = Consulta(Conexao, "SELECT [Mesa Principal] FROM [Mesas Agrupadas] WHERE [Mesa Agrupada] = @Mesa", "@Mesa", Num(Numero))
            If T Is Nothing OrElse T.Rows.Count = 0 OrElse IsDBNull(T.Rows(0)(0)) Then Return ""
            Retorno1 = CStr(T.Rows(0)(0))
            Return Retorno1
        End Function

        ' A whole number from 1 on, of a known kind (MESA, COMANDA, CARTAO); a card must have been
        ' generated when the configuration asks for generated cards. Else False, with MENSAGEM_ERRO.
        Public Function ValidaNumeroMC(ByVal Numero As String, ByVal Mensagem As Boolean, ByVal Tipo As String) As Boolean
            MENSAGEM_ERRO = ""
            Dim Valor As Double = CDbl2(Numero)
            If Not IsNumeric(Numero) OrElse Valor < 1 OrElse Valor <> Fix(Valor) OrElse Valor > Integer.MaxValue Then
                MontaMsgErro("Número inválido !", Mensagem)
                Return False
            End If
            Select Case Replace(UCase(Trim(Tipo)), "Ã", "A")
                Case "MESA", "COMANDA"
                    Return True
                Case "CARTAO"
                    If Not Config_Cartao_Necessario_Gerar_Cartoes Then Return True
                    Dim T As DataTable = Consulta(ConexaoDados, "SELECT [Cartão] FROM [Cartoes Gerados] WHERE [Cartão] = @Cartao", "@Cartao", Num(Numero))
                    If T Is Nothing Then Return False
                    If T.Rows.Count > 0 Then Return True
                    MontaMsgErro("Cartão não gerado !", Mensagem)
                    Return False
                Case Else
                    MontaMsgErro("Tipo inválido !", Mensagem)
                    Return False
            End Select
        End Function

        ' Takes the number's typing lock for Terminal ([Status Números]); False when another terminal holds it.
        Public Function ValidaStatusNumero(ByVal Conexao As String, ByVal Numero As String, ByVal Terminal As String, ByVal Tipo As String, ByVal Mensagem As Boolean, ByVal Mensagem2 As Boolean) As Boolean
            Dim T As DataTable = Consulta(Conexao, "SELECT [Terminal] FROM [Status Números] WHERE [Número] = @Numero AND [Terminal] <> @Terminal", "@Numero", Num(Numero), "@Terminal", Terminal_(Terminal))
            If T Is Nothing Then Return False
            If T.Rows.Count > 0 Then
                MontaMsgErro("Em digitação no terminal " & CStr(T.Rows(0)(0)) & " !", Mensagem)
                Return False
            End If
            If Not StatusNumeroDelete(Conexao, Numero, Terminal, Tipo, Mensagem) Then Return False
            Return Executa(Conexao, "INSERT INTO [Status Números] ([Número], [Terminal], [Tipo], [Data]) VALUES (@Numero, @Terminal, @Tipo, GETDATE())", "@Numero", Num(Numero), "@Terminal", Terminal_(Terminal), "@Tipo", Trim(Tipo)) > 0
        End Function

        ' Releases Terminal's lock on the number; number 0: all of Terminal's locks.
        Public Function StatusNumeroDelete(ByVal Conexao As String, ByVal Numero As String, ByVal Terminal As String, ByVal Tipo As String, ByVal Mensagem As Boolean) As Boolean
            If Num(Numero) = 0 Then Return Executa(Conexao, "DELETE FROM [Status Números] WHERE [Terminal] = @Terminal", "@Terminal", Terminal_(Terminal)) >= 0
            Return Executa(Conexao, "DELETE FROM [Status Números] WHERE [Número] = @Numero AND [Terminal] = @Terminal", "@Numero", Num(Numero), "@Terminal", Terminal_(Terminal)) >= 0
        End Function

        ' Recalculates the happy-hour discount ([Movimentação].[Desconto]) of the number's items not yet generated:
        ' an item sold between Config_Happy_Hour_Hora_Inicio and _Fim whose product has a [Happy Hour] percentage
        ' in the store gets that percentage of its quantity times price; every other item, none.
        Public Function HappyCalculaDesconto(ByVal Conexao As String, ByVal Numero As String, ByVal Loja As String) As Boolean
            Try
                If Executa(Conexao, "UPDATE [Movimentação] SET [Desconto] = 0 WHERE [Mesa] = @Mesa AND [Gerado] = 0", "@Mesa", Num(Numero)) < 0 Then Return False
                If Not IsDate(Config_Happy_Hour_Hora_Inicio) OrElse Not IsDate(Config_Happy_Hour_Hora_Fim) Then Return True
                Dim Inicio As TimeSpan = CDate(Config_Happy_Hour_Hora_Inicio).TimeOfDay, Fim As TimeSpan = CDate(Config_Happy_Hour_Hora_Fim).TimeOfDay
                Dim T As DataTable = Consulta(Conexao, "SELECT M.[Contador Inteiros], M.[Código Produto], M.[Data Movimento], H.[Desconto] FROM [Movimentação] M INNER JOIN [Happy Hour] H ON H.[Código Produto] = M.[Código Produto] AND H.[Loja] = @Loja WHERE M.[Mesa] = @Mesa AND M.[Gerado] = 0", "@Loja", Num(Loja), "@Mesa", Num(Numero))
                If T Is Nothing Then Return False
                For Each R As DataRow In T.Rows
                    If IsDBNull(R("Data Movimento")) OrElse CDbl2(R("Desconto")) = 0 Then Continue For
                    Dim Hora As TimeSpan = CDate(R("Data Movimento")).TimeOfDay
                    If Not If(Inicio <= Fim, Hora >= Inicio AndAlso Hora < Fim, Hora >= Inicio OrElse Hora < Fim) Then Continue For
                    If Executa(Conexao, "UPDATE [Movimentação] SET [Desconto] = ROUND([Quantidade] * [Preço] * @Percentual / 100, 2) WHERE [Mesa] = @Mesa AND [Gerado] = 0 AND [Contador Inteiros] = @Contador AND [Código Produto] = @Produto", "@Percentual", CDbl2(R("Desconto")), "@Mesa", Num(Numero), "@Contador", R("Contador Inteiros"), "@Produto", R("Código Produto")) < 0 Then Return False
                Next
                Return True
            Catch ex As Exception
                MontaMsgErro(ex.Message, False)
                Return False
            End Try
        End Function

        ' Recalculates the happy-hour discount of the numbers grouped under the main number Numero.
        Public Function HappyGroupProduto(ByVal Conexao As String, ByVal Numero As String, ByVal Loja As String) As Boolean
            Dim T As DataTable = Consulta(Conexao, "SELECT [Mesa Agrupada] FROM [Mesas Agrupadas] WHERE [Mesa Principal] = @Mesa", "@Mesa", Num(Numero))
            If T Is Nothing Then Return False
            For Each R As DataRow In T.Rows
                If Not HappyCalculaDesconto(Conexao, CStr(R(0)), Loja) Then Return False
            Next
            Return True
        End Function

        ' Prints a waiting-list ticket on the printer named NomeImpressora. Controle "" or 0: a new entry with the next
        ' control number; a control number with no open entry: a new entry with it; both are recorded in [Espera]
        ' (they need one person at least). The control number of an open entry: its ticket printed again.
        Public Function PasswordEsperaPRT(ByVal Conexao As String, ByVal Controle As String, ByVal Pessoas As String, ByVal NomeImpressora As String, ByVal Rotina As String, ByVal Nome As String, ByVal Terminal As String, ByVal ModeloECF As String, ByVal Reserva As String) As Boolean
            RotinaErro = Rotina
            Dim T As DataTable = Consulta(Conexao, "SELECT [Nº Controle], [Número Pessoas], [Nome], [Reserva] FROM [Espera] WHERE [Nº Controle] = @Controle AND [Data Fim] IS NULL AND [Encerrado] = 0", "@Controle", Num(Controle))
            If T Is Nothing Then Return False
            If T.Rows.Count > 0 AndAlso Num(Controle) > 0 Then
                Pessoas = CStr(T.Rows(0)("Número Pessoas")) : Nome = If(IsDBNull(T.Rows(0)("Nome")), "", T.Rows(0)("Nome")) : Reserva = If(IsDBNull(T.Rows(0)("Reserva")), "", T.Rows(0)("Reserva"))
            Else
                If Num(Pessoas) < 1 Then
                    MontaMsgErro("Número de pessoas inválido !", False)
                    Return False
                End If
                If Num(Controle) = 0 Then
                    T = Consulta(Conexao, "SELECT ISNULL(MAX([Nº Controle]), 0) + 1 AS [Proximo] FROM [Espera]")
                    If T Is Nothing Then Return False
                    Controle = CStr(T.Rows(0)(0))
                End If
                If Executa(Conexao, "INSERT INTO [Espera] ([Nº Controle], [Número Pessoas], [Nome], [Data Operação], [Reserva], [Encerrado]) VALUES (@Controle, @Pessoas, @Nome, GETDATE(), @Reserva, 0)", "@Controle", Num(Controle), "@Pessoas", Num(Pessoas), "@Nome", Trim(Nome), "@Reserva", Trim(Reserva)) <= 0 Then Return False
            End If
            Dim Texto As String = Formata_Texto_Fixo("SENHA DE ESPERA", 40, 2) & PulaLinhaImpressao & _
                Formata_Texto_Fixo(CStr(Num(Controle)), 40, 2) & PulaLinhaImpressao & _
                "Pessoas: " & Num(Pessoas) & PulaLinhaImpressao & "Nome: " & Trim(Nome) & PulaLinhaImpressao & _
                "Reserva: " & Trim(Reserva) & PulaLinhaImpressao & Now.ToString("dd/MM/yyyy HH:mm") & "  Terminal: " & Trim(Terminal)
            If Impressora.Imprime(NomeImpressora, Texto) Then Return True
            MontaMsgErro("ERRO IMPRESSAO !", False)
            Return False
        End Function

        ' Records the master user (9999) of the store, with no password of its own.
        Public Function UsuarioMasterInsert(ByVal Loja As String) As Boolean
            Return Executa(ConexaoDados, "INSERT INTO [Funcionários] ([Código Funcionário], [Loja], [Nome Funcionário], [Senha], [Membro de Perfil]) SELECT 9999, @Loja, 'USUARIO MASTER', NULL, 0 WHERE NOT EXISTS (SELECT 1 FROM [Funcionários] WHERE [Código Funcionário] = 9999 AND [Loja] = @Loja)", "@Loja", Num(Loja)) >= 0
        End Function

        ' The maker's master sign-in: this stand-in always refuses.
        Public Function RetornaMasterPassword(ByVal Password As String) As Boolean
            Return False
        End Function

        ' True when the operator (or the profile it is a member of) has a row for the function in
        ' [Funcionários Acesso] of the store with every right asked ("1") set.
        Public Function ChecaDireitoAcesso(ByVal Formulario As String, ByVal Operador As String, ByVal Loja As String, ByVal Incluir As String, ByVal Gravar As String, ByVal Excluir As String, ByVal Visualizar As String) As Boolean
            Dim Codigo As Long = Num(Operador)
            Dim T As DataTable = Consulta(ConexaoDados, "SELECT [Membro de Perfil] FROM [Funcionários] WHERE [Código Funcionário] = @Codigo AND [Loja] = @Loja", "@Codigo", Codigo, "@Loja", Num(Loja))
            If T Is Nothing OrElse T.Rows.Count = 0 Then Return False
            If Num(T.Rows(0)(0)) <> 0 Then Codigo = Num(T.Rows(0)(0))
            T = Consulta(ConexaoDados, "SELECT [Incluir], [Gravar], [Excluir], [Visualizar] FROM [Funcionários Acesso] WHERE [Código Funcionário] = @Codigo AND [Formulário] = @Formulario AND [Loja] = @Loja", "@Codigo", Codigo, "@Formulario", Formulario, "@Loja", Num(Loja))
            If T Is Nothing OrElse T.Rows.Count = 0 Then
                MontaMsgErro("Acesso negado !", False)
                Return False
            End If
            Dim Pedidos() As String = {Incluir, Gravar, Excluir, Visualizar}
            For I As Integer = 0 To 3
                If CBool2(Pedidos(I)) AndAlso Not CBool2(T.Rows(0)(I)) Then
                    MontaMsgErro("Acesso negado !", False)
                    Return False
                End If
            Next
            Return True
        End Function

    End Class

End Namespace
