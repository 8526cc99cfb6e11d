' Part of the stand-in for the maker's general-functions library (ClassesSelleRioNet.ClasseFuncoesGerais):
' the members behind the pockets' orders (pedido), bills (Conta) and cancellations (Cancelamento),
' written from their callers (GravaPedido, ProdutoInsert, ContaImprimeADM, DeletaProduto, CancelaTudo).
' The items live in [Movimentação]; prints go to the printer named in the sector INI, section [IMPRESSORA].

Namespace Global.ClassesSelleRioNet

    Partial Public Class ClasseFuncoesGerais

#Region " Apoio "

        ' Executa, raising the server's error (so a Try/Catch of the member reports it).
        Private Sub Grava(ByVal Conexao As String, ByVal SQL As String, ByVal ParamArray Parametros() As Object)
            If Executa(Conexao, SQL, Parametros) < 0 Then Throw New Exception(MENSAGEM_ERRO)
        End Sub

        ' Terminal as the items store it (ProdutoInsert stores CStr of a Short: "07" is "7").
        Private Function Terminal_(ByVal Terminal As Object) As String
            Dim T As String = Trim(CStr(Terminal))
            If IsNumeric(T) Then T = CStr(CLng(T))
            Return T
        End Function

        Private Function EhCartao(ByVal Tipo As String) As Boolean
            Return Replace(UCase(Trim(Tipo)), "Ã", "A") = "CARTAO"
        End Function

        ' Inicio/Fim "HH:mm"; blank = any time; Fim before Inicio = across midnight.
        Private Function NoHorario(ByVal Inicio As Object, ByVal Fim As Object, ByVal Agora As String) As Boolean
            Dim I As String = If(IsDBNull(Inicio), "", Trim(CStr(Inicio))), F As String = If(IsDBNull(Fim), "", Trim(CStr(Fim)))
            If I = "" Or F = "" Then Return True
            If I <= F Then Return Agora >= I And Agora <= F
            Return Agora >= I Or Agora <= F
        End Function

        ' Total (Quantidade x Preço) of the number's unpaid items: only those that charge service if SoServico;
        ' only the closed ones (the bill's) unless Digitados (also the orders being typed, for limits).
        Private Function Consumido(ByVal Conexao As String, ByVal Numero As String, ByVal SoServico As Boolean, Optional ByVal Digitados As Boolean = False) As Double
            Return CDbl2(Tabela(Conexao, "SELECT ISNULL(SUM([Quantidade] * [Preço]), 0) FROM [Movimentação] WHERE [Mesa] = @Mesa AND [Gerado] = 0" & If(Digitados, "", " AND [Encerrado] = 1") & If(SoServico, " AND [Cobrar Serviço] = 1", ""), "@Mesa", Num(Numero)).Rows(0)(0))
        End Function

        ' What a card still owes to reach its minimum consumption (0 for a number that is no generated card).
        Private Function FaltaConsumacao(ByVal Conexao As String, ByVal Numero As String, ByVal Individual As Boolean) As Double
            Dim T As DataTable = Tabela(Conexao, "SELECT [Valor Consumação Homem], [Valor Consumação Mulher], [Homem], [Consumação] FROM [Cartoes Gerados] WHERE [Cartão] = @Cartao", "@Cartao", Num(Numero))
            If T.Rows.Count = 0 Then Return 0
            Dim Minimo As Double = CDbl2(If(Individual, T.Rows(0)(3), If(CBool2(T.Rows(0)(2)), T.Rows(0)(0), T.Rows(0)(1))))
            Return Math.Max(0, Math.Round(Minimo - Consumido(Conexao, Numero, False), 2))
        End Function

        Private Function Valor_(ByVal Valor As Double, ByVal Tamanho As Integer) As String
            Return Formata_Texto_Fixo(CStr(Valor), Tamanho, 3)
        End Function

#End Region

#Region " Pedido "

        ' The highest item counter of the number's unpaid items ("0" when none).
        Public Function ValidaContadorMaximo(ByVal Conexao As String, ByVal Numero As String) As String
            Try
                Return CStr(CLng(CDbl2(Tabela(Conexao, "SELECT ISNULL(MAX([Contador Inteiros]), 0) FROM [Movimentação] WHERE [Mesa] = @Mesa AND [Gerado] = 0", "@Mesa", Num(Numero)).Rows(0)(0))))
            Catch ex As Exception
                MontaMsgErro(ex.Message, False)
                Return "0"
            End Try
        End Function

        ' The product's selling price (Preco, pt-BR text): False outside the product's selling hours
        ' ([Estoque] Hora Inicial/Final Venda); with the promotions licence, the price of a promotion in force.
        Public Function VendaCalculoDesconto(ByVal Conexao As String, ByVal CodigoProduto As String, ByVal PrecoTabela As Double, ByVal Loja As String, ByVal LicencaPromocao As Boolean, ByRef Preco As String) As Boolean
            Try
                Dim Agora As String = Format(Now, "HH:mm")
                Dim T As DataTable = Tabela(Conexao, "SELECT [Hora Inicial Venda], [Hora Final Venda] FROM [Estoque] WHERE [Código Produto] = @Codigo AND [Loja] = @Loja", "@Codigo", Num(CodigoProduto), "@Loja", Num(Loja))
                If T.Rows.Count > 0 AndAlso Not NoHorario(T.Rows(0)(0), T.Rows(0)(1), Agora) Then
                    MENSAGEM_ERRO = "Fora horário !"
                    Return False
                End If
                Preco = CStr(PrecoTabela)
                If LicencaPromocao Then
                    For Each R As DataRow In Tabela(Conexao, "SELECT [Hora Inicial], [Hora Final], [Preço Promoção] FROM [Promoções] WHERE [Código Produto] = @Codigo AND [Loja] = @Loja", "@Codigo", Num(CodigoProduto), "@Loja", Num(Loja)).Rows
                        If NoHorario(R(0), R(1), Agora) Then Preco = CStr(CDbl2(R(2))) : Exit For
                    Next
                End If
                Return True
            Catch ex As Exception
                MontaMsgErro(ex.Message, False)
                Return False
            End Try
        End Function

        ' True for a whole quantity (for products that are not sold in fractions).
        Public Function VerificaVendaFracionada(ByVal Quantidade As String) As Boolean
            Return CDbl2(Quantidade) = Math.Floor(CDbl2(Quantidade))
        End Function

        ' A third as the part that makes the parts add up to one: the first part (Direcao) rounds up
        ' (0,334 / 0,667), the others down (0,333 / 0,666). Halves and quarters stay as they are.
        Public Function ConverteQTDE(ByVal Quantidade As String, ByVal Direcao As Boolean) As String
            Select Case Math.Round(CDbl2(Quantidade), 2)
                Case 0.33 : Return CStr(If(Direcao, 0.334, 0.333))
                Case 0.66 : Return CStr(If(Direcao, 0.667, 0.666))
            End Select
            Return CStr(CDbl2(Quantidade))
        End Function

        ' Card limit: what the card has consumed (orders being typed included) plus this item must not pass its limit.
        Public Function ConsultaLimiteDisponivel(ByVal Numero As String, ByVal ValorItem As String, ByVal Limite As String, ByVal Mensagem As Boolean, ByVal PrecoMaior As Boolean) As Boolean
            Try
                If Consumido(ConexaoDados, Numero, False, True) + CDbl2(ValorItem) <= CDbl2(Limite) + 0.001 Then Return True
                MontaMsgErro("Excede limite !", Mensagem)
            Catch ex As Exception
                MontaMsgErro(ex.Message, Mensagem)
            End Try
            Return False
        End Function

        ' Pre-paid card: the client's balance ([Clientes] Saldo Pré Pago) must cover what the card has
        ' consumed (orders being typed included) plus this item, with the service where it is charged.
        Public Function ConsultaSaldoDisponivel(ByVal Numero As String, ByVal ValorItem As String, ByVal Cliente As String, ByVal LojaCliente As String, ByVal Mensagem As Boolean, ByVal ItemCobraServico As Boolean, ByVal Opcao6 As Boolean, ByVal PrecoMaior As Boolean, ByVal ValorServico As Double, ByVal CobrarServico As Boolean) As Boolean
            Try
                Dim T As DataTable = Tabela(ConexaoDados, "SELECT [Saldo Pré Pago] FROM [Clientes] WHERE [Código Cliente] = @Cliente AND [Loja] = @Loja", "@Cliente", Num(Cliente), "@Loja", Num(LojaCliente))
                Dim Saldo As Double = If(T.Rows.Count = 0, 0, CDbl2(T.Rows(0)(0)))
                Dim Total As Double = Consumido(ConexaoDados, Numero, False, True) + CDbl2(ValorItem)
                If CobrarServico Then Total += (Consumido(ConexaoDados, Numero, True, True) + If(ItemCobraServico, CDbl2(ValorItem), 0)) * ValorServico / 100
                If Math.Round(Total, 2) <= Saldo Then Return True
                MontaMsgErro("Excede saldo !", Mensagem)
            Catch ex As Exception
                MontaMsgErro(ex.Message, Mensagem)
            End Try
            Return False
        End Function

        ' Records one item of the terminal's order on the number (Encerrado = 0 until EncerrarPedido).
        Public Function VendeProdutoMovimento(ByVal Conexao As String, ByVal Mensagem As Boolean, ByVal Numero As String, ByVal Atendente As String, ByVal CodigoProduto As String, ByVal Quantidade As String,
                ByVal Preco As String, ByVal EntregarMesa As String, ByVal Situacao As String, ByVal Observacao As String, ByVal Periodo As String, ByVal Texto11 As String,
                ByVal Texto12 As String, ByVal Cupom As String, ByVal Texto14 As String, ByVal NomeGarcom As String, ByVal Terminal As String, ByVal FracaoDecimal As Boolean,
                ByVal ContadorInteiros As String, ByVal Texto19 As String, ByVal PedidoPromotor As String, ByVal Texto21 As String, ByVal Opcao22 As Boolean, ByVal Texto23 As String,
                ByVal Cliente As String, ByVal Texto25 As String, ByVal Texto26 As String, ByVal Texto27 As String, ByVal Opcao28 As Boolean, ByVal Texto29 As String,
                ByVal EstoqueOnLine As Boolean, ByVal Texto31 As String, ByVal Loja As String, ByVal Opcao33 As Boolean, ByVal LojaCliente As String, ByVal Opcao35 As Boolean,
                ByVal Opcao36 As Boolean, ByVal DataMovimentoECF As String, ByVal Opcao38 As Boolean, ByVal HappyHour As Boolean, ByVal CobrarServico As Boolean, ByVal Opcao41 As Boolean,
                ByVal Texto42 As String) As Boolean
            Try
                Dim P As DataTable = Tabela(Conexao, "SELECT [Nome Produto], [Cobrar Serviço] FROM [Estoque] WHERE [Código Produto] = @Codigo AND [Loja] = @Loja", "@Codigo", Num(CodigoProduto), "@Loja", Num(Loja))
                If P.Rows.Count = 0 Then Throw New Exception("Produto " & CodigoProduto & " invalido !")
                Grava(Conexao, "INSERT INTO [Movimentação] ([Mesa], [Situação], [Encerrado], [Gerado], [Código Produto], [Nome Produto], [Quantidade], [Preço], [Contador Inteiros], [Cobrar Serviço], [Terminal], [Código Funcionário], [Nome Funcionário], [Loja], [Data Movimento], [Observação]) " &
                      "VALUES (@Mesa, @Situacao, 0, 0, @Codigo, @Nome, @Quantidade, @Preco, @Contador, @Servico, @Terminal, @Funcionario, @NomeFuncionario, @Loja, GETDATE(), @Observacao)",
                      "@Mesa", Num(Numero), "@Situacao", Situacao, "@Codigo", Num(CodigoProduto), "@Nome", P.Rows(0)(0), "@Quantidade", CDbl2(Quantidade), "@Preco", CDbl2(Preco),
                      "@Contador", Num(ContadorInteiros), "@Servico", CBool2(P.Rows(0)(1)), "@Terminal", Terminal_(Terminal), "@Funcionario", Num(Atendente), "@NomeFuncionario", NomeGarcom,
                      "@Loja", Num(Loja), "@Observacao", Trim(Observacao))
                Return True
            Catch ex As Exception
                MontaMsgErro(ex.Message, Mensagem)
                Return False
            End Try
        End Function

        ' The cancel key (F8): drops the terminal's order being typed, on Numero or ("0") on every number.
        Public Function ProdutoCanceloF8(ByVal Numero As String, ByVal Terminal As String) As Boolean
            Return Executa(ConexaoDados, "DELETE FROM [Movimentação] WHERE [Encerrado] = 0 AND [Terminal] = @Terminal AND (@Mesa = 0 OR [Mesa] = @Mesa)", "@Terminal", Terminal_(Terminal), "@Mesa", Num(Numero)) >= 0
        End Function

        ' Before printing: the order's sector INI must name its kitchen printer ([IMPRESSORA] Cozinha).
        Public Function ValidaImpressoBoqueta(ByVal Conexao As String, ByVal Numero As String, ByVal Terminal As String, ByVal Rotina As String, ByVal Tipo As String, ByVal ArquivoSetor As String, ByVal Mensagem As Boolean) As Boolean
            If LeDadoArquivoIni("IMPRESSORA", "Cozinha", "", ArquivoSetor) <> "" Then Return True
            MontaMsgErro("Setor sem impressora: " & ArquivoSetor, Mensagem)
            Return False
        End Function

        ' The kitchen monitor: there is none in this installation, nothing to send.
        Public Function ScreenViewImpresso(ByVal Conexao As String, ByVal Numero As String, ByVal Terminal As String, ByVal Tipo As String, ByVal Mensagem As Boolean, ByVal Loja As String,
                ByVal Texto6 As String, ByVal ContadorInteiros As String, ByVal Texto8 As String, ByVal Opcao9 As Boolean, ByVal Texto10 As String) As Boolean
            Return True
        End Function

        ' Prints the terminal's order being typed on the number for the kitchen (printer [IMPRESSORA] Cozinha of
        ' the sector INI). A failed print leaves MENSAGEM_ERRO = "ERRO IMPRESSAO !" and the order goes on.
        Public Function ImprimirPedidos(ByVal Conexao As String, ByVal Rotina As String, ByVal Numero As String, ByVal Terminal As String, ByVal Tipo As String, ByVal ArquivoSetor As String,
                ByVal Expandido As Boolean, ByVal Texto7 As String, ByVal Texto8 As String, ByVal Texto9 As String, ByVal Texto10 As String, ByVal Texto11 As String,
                ByVal Texto12 As String, ByVal Opcao13 As Boolean, ByVal Opcao14 As Boolean, ByVal Opcao15 As Boolean) As Boolean
            Try
                Dim T As DataTable = Tabela(Conexao, "SELECT [Quantidade], [Nome Produto], [Observação], [Nome Funcionário] FROM [Movimentação] WHERE [Mesa] = @Mesa AND [Terminal] = @Terminal AND [Encerrado] = 0 ORDER BY [Contador Inteiros], [Código Produto]", "@Mesa", Num(Numero), "@Terminal", Terminal_(Terminal))
                If T.Rows.Count = 0 Then Return True
                Dim Texto As String = "PEDIDO - " & UCase(Tipo) & " " & Numero & qln & "TERMINAL " & Terminal_(Terminal) & "  " & CStr(T.Rows(0)(3)) & qln & Format(Now, "dd/MM/yyyy HH:mm") & qln
                For Each R As DataRow In T.Rows
                    Texto &= Formata_Texto_Fixo(CStr(CDbl2(R(0))), 6, 0) & " " & CStr(R(1)) & qln
                    If Not IsDBNull(R(2)) AndAlso CStr(R(2)) <> "" Then Texto &= "       " & CStr(R(2)) & qln
                Next
                If Not Impressora.Imprime(LeDadoArquivoIni("IMPRESSORA", "Cozinha", "", ArquivoSetor), Texto) Then MENSAGEM_ERRO = "ERRO IMPRESSAO !"
                Return True
            Catch ex As Exception
                MontaMsgErro(ex.Message, False)
                Return False
            End Try
        End Function

        ' Closes the terminal's order on the number: its items become part of the number (Encerrado = 1).
        Public Function EncerrarPedido(ByVal Conexao As String, ByVal Numero As String, ByVal Terminal As String) As Boolean
            Return Executa(Conexao, "UPDATE [Movimentação] SET [Encerrado] = 1 WHERE [Mesa] = @Mesa AND [Terminal] = @Terminal AND [Encerrado] = 0", "@Mesa", Num(Numero), "@Terminal", Terminal_(Terminal)) >= 0
        End Function

#End Region

#Region " Conta "

        ' The service (Retorno1): ValorServico % of the number's items that charge service.
        Public Function CalculaTX_SERVICO(ByVal Numero As String, ByVal PrecoMaior As Boolean, ByVal ValorServico As Double) As Boolean
            Try
                Retorno1 = CStr(Math.Round(Consumido(ConexaoDados, Numero, True) * ValorServico / 100, 2))
                Return True
            Catch ex As Exception
                MontaMsgErro(ex.Message, False)
                Return False
            End Try
        End Function

        ' The service the bill charges: Servico, but none on a card below its minimum consumption when the
        ' configuration charges the minimum and does not charge service below it.
        Public Function CalculaDIFF_CONSUMO(ByVal CobrarConsumacao As Boolean, ByVal Tipo As String, ByVal HappyHourInicio As String, ByVal HappyHourFim As String, ByVal ConsumacaoIndividual As Boolean,
                ByVal Numero As String, ByVal NaoCobrarServicoAbaixoConsumacao As Boolean, ByVal Servico As String, ByVal Conexao As String) As Double
            Try
                If CobrarConsumacao And NaoCobrarServicoAbaixoConsumacao AndAlso EhCartao(Tipo) AndAlso FaltaConsumacao(Conexao, Numero, ConsumacaoIndividual) > 0 Then Return 0
            Catch ex As Exception
                MontaMsgErro(ex.Message, False)
            End Try
            Return CDbl2(Servico)
        End Function

        ' Closes the number's account: its unpaid items take Situacao ("MESA FECHADA") and the bill (items,
        ' subtotal, service, what a card lacks of its minimum consumption, total) is printed on the printer
        ' [IMPRESSORA] Conta of the sector INI, or left in TextoCaixaECF for the G-ECF. A failed print
        ' leaves MENSAGEM_ERRO = "ERRO IMPRESSAO !". False when the number has no items.
        Public Function NumeroContaInsert(ByVal Conexao As String, ByVal Numero As String, ByVal Pessoas As String, ByVal Cliente As String, ByVal MenorIdade As Boolean, ByVal VendedorCadastro As String,
                ByVal Servico As String, ByVal Texto7 As String, ByVal Opcao8 As Boolean, ByVal Opcao9 As Boolean, ByVal Rotina As String, ByVal ArquivoImpressao As String,
                ByVal Endereco As String, ByVal PrePago As String, ByVal Identificacao As String, ByVal Texto15 As String, ByVal Situacao As String, ByVal Texto17 As String,
                ByVal Vendedor As String, ByVal Nome As String, ByVal Estado As String, ByVal GECF As Boolean, ByVal Expandido As Boolean, ByVal Texto23 As String,
                ByVal Texto24 As String, ByVal Texto25 As String, ByVal Texto26 As String, ByVal Texto27 As String, ByVal Texto28 As String, ByVal Opcao29 As Boolean,
                ByVal Opcao30 As Boolean, ByVal Opcao31 As Boolean, ByVal Texto32 As String) As Boolean
            Try
                TextoCaixaECF = ""
                Dim T As DataTable = Tabela(Conexao, "SELECT [Quantidade], [Nome Produto], [Preço], [Desconto] FROM [Movimentação] WHERE [Mesa] = @Mesa AND [Gerado] = 0 AND [Encerrado] = 1 ORDER BY [Contador Inteiros], [Código Produto]", "@Mesa", Num(Numero))
                If T.Rows.Count = 0 Then
                    MENSAGEM_ERRO = "Sem consumo !"
                    Return False
                End If
                Grava(Conexao, "UPDATE [Movimentação] SET [Situação] = @Situacao WHERE [Mesa] = @Mesa AND [Gerado] = 0", "@Situacao", Situacao, "@Mesa", Num(Numero))

                Dim Texto As String = ConfigNomeFantasia & qln & "CONTA - " & UCase(FrmVenda) & " " & Numero & qln & Identificacao & "  " & Format(Now, "dd/MM/yyyy HH:mm") & qln
                If Nome <> "" Then Texto &= Nome & qln
                Dim Subtotal As Double = 0
                For Each R As DataRow In T.Rows
                    Dim Item As Double = Math.Round(CDbl2(R(0)) * CDbl2(R(2)) - CDbl2(R(3)), 2)
                    Subtotal += Item
                    Texto &= Formata_Texto_Fixo(CStr(CDbl2(R(0))), 6, 0) & " " & Formata_Texto_Fixo(CStr(R(1)), 22, 1) & Valor_(Item, 11) & qln
                Next
                Dim TaxaServico As Double = CDbl2(Servico)
                Dim Falta As Double = If(Config_Cartao_Cobrar_Consumacao AndAlso EhCartao(FrmVenda), FaltaConsumacao(Conexao, Numero, Config_Cartao_Consumacao_Individual_Por_Cartao), 0)
                Dim Total As Double = Subtotal + TaxaServico + Falta
                Texto &= Formata_Texto_Fixo("SUBTOTAL", 29, 1) & Valor_(Subtotal, 11) & qln
                If TaxaServico > 0 Then Texto &= Formata_Texto_Fixo("SERVICO", 29, 1) & Valor_(TaxaServico, 11) & qln
                If Falta > 0 Then Texto &= Formata_Texto_Fixo("CONSUMACAO MINIMA", 29, 1) & Valor_(Falta, 11) & qln
                Texto &= Formata_Texto_Fixo("TOTAL", 29, 1) & Valor_(Total, 11) & qln
                If CDbl2(Pessoas) > 1 Then Texto &= Formata_Texto_Fixo("POR PESSOA (" & CStr(CDbl2(Pessoas)) & ")", 29, 1) & Valor_(Total / CDbl2(Pessoas), 11) & qln

                If GECF Then
                    TextoCaixaECF = Texto
                ElseIf Not Impressora.Imprime(LeDadoArquivoIni("IMPRESSORA", "Conta", "", ArquivoImpressao), Texto) Then
                    MENSAGEM_ERRO = "ERRO IMPRESSAO !"
                End If
                Return True
            Catch ex As Exception
                MontaMsgErro(ex.Message, False)
                Return False
            End Try
        End Function

        ' With the G-ECF: queues the text for the fiscal printer's program in [Impressos GECF].
        Public Function GravaBancoGECF(ByVal Conexao As String, ByVal Mensagem As Boolean, ByVal Comando As String, ByVal Data As String, ByVal Computador As String, ByVal Texto5 As String,
                ByVal ConexaoLocal As String, ByVal Opcao7 As Boolean, ByVal Opcao8 As Boolean, ByVal Opcao9 As Boolean, ByVal Valor10 As Double, ByVal Valor11 As Double,
                ByVal Valor12 As Double, ByVal Valor13 As Double, ByVal Valor14 As Double, ByVal Valor15 As Double, ByVal Valor16 As Double, ByVal Valor17 As Double,
                ByVal Opcao18 As Boolean, ByVal Numero As String, ByVal Texto As String, ByVal Texto21 As String, ByVal Texto22 As String, ByVal Texto23 As String,
                ByVal Tipo As String, ByVal Texto25 As String, ByVal Valor26 As Double, ByVal Opcao27 As Boolean, ByVal Texto28 As String, ByVal Texto29 As String,
                ByVal Opcao30 As Boolean, ByVal Valor31 As Double, ByVal Valor32 As Double, ByVal Opcao33 As Boolean, ByVal Descricao As String) As Boolean
            Try
                Grava(Conexao, "INSERT INTO [Impressos GECF] ([Comando], [Data], [Computador], [Número], [Tipo], [Texto], [Descrição], [Impresso]) VALUES (@Comando, @Data, @Computador, @Numero, @Tipo, @Texto, @Descricao, 0)",
                      "@Comando", Comando, "@Data", CDate(Data).ToString("yyyy-MM-dd HH:mm:ss"), "@Computador", Computador, "@Numero", Num(Numero), "@Tipo", Tipo, "@Texto", Texto, "@Descricao", Descricao)
                Return True
            Catch ex As Exception
                MontaMsgErro(ex.Message, Mensagem)
                Return False
            End Try
        End Function

#End Region

#Region " Cancelamento "

        ' Checks the item (product and counter on the number, unpaid) and the quantity, and prints the
        ' cancellation on the printer [IMPRESSORA] Cancelamento of the sector INI (default: ImpressoraPadrao).
        ' Quantity blank or 0: the whole item. False (nothing to cancel) when the print fails.
        Public Function CancelamentoPedidoImprime(ByVal Conexao As String, ByVal ImpressoraPadrao As String, ByVal ArquivoSetor As String, ByVal Numero As String, ByVal Quantidade As String,
                ByVal ContadorInteiros As String, ByVal Data As String, ByVal Tipo As String, ByVal CodigoProduto As String, ByVal Origem As Integer, ByVal Opcao10 As Boolean,
                ByVal Opcao11 As Boolean, ByVal Texto12 As String, ByVal Texto13 As String, ByVal Terminal As String) As Boolean
            Try
                Dim T As DataTable = Tabela(Conexao, "SELECT MAX([Nome Produto]), SUM([Quantidade]) FROM [Movimentação] WHERE [Mesa] = @Mesa AND [Código Produto] = @Codigo AND [Contador Inteiros] = @Contador AND [Gerado] = 0",
                                            "@Mesa", Num(Numero), "@Codigo", Num(CodigoProduto), "@Contador", Num(ContadorInteiros))
                If IsDBNull(T.Rows(0)(1)) Then
                    MENSAGEM_ERRO = "Item inexistente !"
                    Return False
                End If
                Dim Q As Double = CDbl2(Quantidade)
                If Q <= 0 Then Q = CDbl2(T.Rows(0)(1))
                If Q > CDbl2(T.Rows(0)(1)) + 0.0001 Then
                    MENSAGEM_ERRO = "Qtde excede !"
                    Return False
                End If
                Dim Texto As String = "CANCELAMENTO - " & UCase(Tipo) & " " & Numero & qln & "TERMINAL " & Terminal_(Terminal) & "  " & Format(CDate(Data), "dd/MM/yyyy HH:mm") & qln &
                                      Formata_Texto_Fixo(CStr(Q), 6, 0) & " " & CStr(T.Rows(0)(0)) & "  (" & ContadorInteiros & ")" & qln
                If Impressora.Imprime(LeDadoArquivoIni("IMPRESSORA", "Cancelamento", ImpressoraPadrao, ArquivoSetor), Texto) Then Return True
                MENSAGEM_ERRO = "ERRO IMPRESSAO !"
            Catch ex As Exception
                MontaMsgErro(ex.Message, False)
            End Try
            Return False
        End Function

        ' Takes the quantity off the item (product and counter on the number, unpaid; shared among its rows
        ' in proportion), and its discount in the same proportion; the rows that reach zero are removed.
        ' Quantity blank or 0: the whole item.
        Public Function VendaExcluiProduto(ByVal ConexaoLocal As String, ByVal Conexao As String, ByVal Numero As String, ByVal Quantidade As String, ByVal CodigoProduto As String, ByVal Opcao5 As Boolean,
                ByVal ContadorInteiros As String, ByVal Loja As String, ByVal Data As String, ByVal DataCaixa As String, ByVal Origem As Integer, ByVal Estado As String,
                ByVal Tipo As String, ByVal Opcao13 As Boolean, ByVal Opcao14 As Boolean, ByVal Opcao15 As Boolean, ByVal Opcao16 As Boolean) As Boolean
            Try
                Const Item As String = " WHERE [Mesa] = @Mesa AND [Código Produto] = @Codigo AND [Contador Inteiros] = @Contador AND [Gerado] = 0"
                Dim Total As Double = CDbl2(Tabela(Conexao, "SELECT ISNULL(SUM([Quantidade]), 0) FROM [Movimentação]" & Item, "@Mesa", Num(Numero), "@Codigo", Num(CodigoProduto), "@Contador", Num(ContadorInteiros)).Rows(0)(0))
                Dim Q As Double = CDbl2(Quantidade)
                If Q <= 0 Or Q > Total Then Q = Total
                If Total > 0 Then Grava(Conexao, "UPDATE [Movimentação] SET [Quantidade] = [Quantidade] - @Q * [Quantidade] / @Total, [Desconto] = [Desconto] - @Q * [Desconto] / @Total" & Item, "@Q", Q, "@Total", Total, "@Mesa", Num(Numero), "@Codigo", Num(CodigoProduto), "@Contador", Num(ContadorInteiros))
                Grava(Conexao, "DELETE FROM [Movimentação]" & Item & " AND [Quantidade] <= 0.0001", "@Mesa", Num(Numero), "@Codigo", Num(CodigoProduto), "@Contador", Num(ContadorInteiros))
                Return True
            Catch ex As Exception
                MontaMsgErro(ex.Message, False)
                Return False
            End Try
        End Function

#End Region

    End Class

End Namespace
