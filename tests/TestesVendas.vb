' Orders (pedido), bills (Conta) and cancellations (Cancelamento), then the rules they rest on.
' Tables 5401-5499, terminals 51-59, products 5501-5509, waiter 55.
Public Module TestesVendas

    Private Sub Prepara()
        ' Every sales test starts here, so products 5501–5509 and waiter 55 always begin in this
        ' exact state.
        SQL("DELETE FROM [Estoque] WHERE [Código Produto] BETWEEN 5501 AND 5509")
        SQL("DELETE FROM [Funcionários] WHERE [Código Funcionário] = 55")
        SQL("INSERT INTO [Funcionários] ([Código Funcionário], [Loja], [Nome Funcionário]) VALUES (55, 1, 'JOAO')")
        ' 5501 CERVEJA charges service and allows no fractions. 5502 PIZZA charges service and
        ' allows fractions. 5503 AGUA does neither.
        Produto(5501, "CERVEJA", "8.5", 1, 0)
        Produto(5502, "PIZZA", "40", 1, 1)
        Produto(5503, "AGUA", "5", 0, 0)
    End Sub

    Private Sub Produto(ByVal Codigo As Integer, ByVal Nome As String, ByVal Preco As String, ByVal Servico As Integer, ByVal Fracao As Integer, Optional ByVal Inicio As String = Nothing, Optional ByVal Fim As String = Nothing)
        ' Preco is pasted in as an SQL literal and needs a dot decimal. Inicio and Fim are the
        ' optional sale hours, stored as NULL when omitted.
        SQL("INSERT INTO [Estoque] ([Código Produto], [Loja], [Nome Produto], [Preço Venda], [Cobrar Serviço], [Permitir Venda Fracionada], [Hora Inicial Venda], [Hora Final Venda]) VALUES (" &
            Codigo & ", 1, '" & Nome & "', " & Preco & ", " & Servico & ", " & Fracao & ", " & If(Inicio Is Nothing, "NULL", "'" & Inicio & "'") & ", " & If(Fim Is Nothing, "NULL", "'" & Fim & "'") & ")")
    End Sub

    Private Sub Item(ByVal Mesa As Integer, ByVal Situacao As String, ByVal Codigo As Integer, ByVal Nome As String, ByVal Qtde As String, ByVal Preco As String, ByVal Contador As Integer, ByVal Servico As Integer)
        ' The row is written as already closed on terminal '50'. That terminal is outside 51–59,
        ' so terminal filters in Contar never match these seeded rows.
        SQL("INSERT INTO [Movimentação] ([Mesa], [Situação], [Encerrado], [Gerado], [Código Produto], [Nome Produto], [Quantidade], [Preço], [Contador Inteiros], [Cobrar Serviço], [Terminal], [Loja]) VALUES (" &
            Mesa & ", '" & Situacao & "', 1, 0, " & Codigo & ", '" & Nome & "', " & Qtde & ", " & Preco & ", " & Contador & ", " & Servico & ", '50', 1)")
    End Sub

    ' An item line: terminal 1-5, sector 6-10, number 16-28, waiter 42-54, product 55-67, quantity 68-80, note 81-180.
    Private Function Linha_(ByVal Terminal As String, ByVal Mesa As String, ByVal Codigo As String, ByVal Qtde As String, Optional ByVal Obs As String = "") As String
        ' Worked example: Linha_("51","5401","5501","2") is "51" padded to 5, "1" padded to 10,
        ' "5401" padded to 26, "55" padded to 13, "5501" padded to 13, "2" padded to 13. That puts
        ' the waiter at column 42 and the product at 55.
        Return Terminal.PadRight(5) & "1".PadRight(10) & Mesa.PadRight(26) & "55".PadRight(13) & Codigo.PadRight(13) & Qtde.PadRight(13) & Obs
    End Function

    Private Function PedidoMesa(ByVal Nome As String, ByVal ParamArray Linhas() As String) As String
        Return PedidoDe("MESA", Nome, Linhas)
    End Function

    Private Function PedidoDe(ByVal Tipo As String, ByVal Nome As String, ByVal ParamArray Linhas() As String) As String
        ' The body is the line count, then the type, then the item lines. Only the answer's first
        ' line comes back.
        Return Linha(Pedido(Nome, Linhas.Length & vbNewLine & Tipo & vbNewLine & String.Join(vbNewLine, Linhas)), 1)
    End Function

    ' The Status request: E takes the number's typing lock for the terminal, L releases it.
    Private Function Status(ByVal Mesa As String, ByVal Terminal As String, ByVal Acao As String) As String
        ' The file is named after the terminal, so requests from different terminals never share a
        ' request file.
        Return Linha(Pedido(Terminal & "Status.txt", Mesa & vbNewLine & Terminal & vbNewLine & Acao & vbNewLine & "MESA"), 1)
    End Function

    Private Function Impressora(ByVal Nome As String) As String
        Dim Arquivo As String = "C:/Ms/Comandas/Impressoras/" & Nome & ".txt"
        ' A missing printer file reads as empty. Callers take Length before a request and
        ' Substring after it to see only new output.
        Return If(IO.File.Exists(Arquivo), IO.File.ReadAllText(Arquivo), "")
    End Function

    Private Function Contar(ByVal Onde As String) As Integer
        Return CInt(Valor("SELECT COUNT(*) FROM [Movimentação] WHERE " & Onde))
    End Function

    Public Sub Teste_Pedido_grava_itens_imprime_para_cozinha_e_libera_o_numero()
        Prepara()
        Dim Antes As Integer = Impressora("COZINHA").Length
        Igual("1", PedidoMesa("51pedido.txt", Linha_("51", "5401", "5501", "2", "SEM GELO"), Linha_("51", "5401", "5503", "1")), "pedido")
        ' Both items are stored closed, on terminal 51, with the waiter's name JOAO looked up from
        ' code 55.
        Igual(2, Contar("[Mesa] = 5401 AND [Encerrado] = 1 AND [Situação] = 'MESA ABERTA' AND [Terminal] = '51' AND [Nome Funcionário] = 'JOAO'"), "itens encerrados")
        ' Prices come from Estoque, not from the request. Each whole item gets the next counter:
        ' beer 1, water 2.
        Igual(8.5, CDbl(Valor("SELECT [Preço] FROM [Movimentação] WHERE [Mesa] = 5401 AND [Contador Inteiros] = 1 AND [Código Produto] = 5501 AND [Quantidade] = 2")), "preço e contador 1")
        Igual(5.0, CDbl(Valor("SELECT [Preço] FROM [Movimentação] WHERE [Mesa] = 5401 AND [Contador Inteiros] = 2 AND [Código Produto] = 5503")), "preço e contador 2")
        Dim Cozinha As String = Impressora("COZINHA").Substring(Antes)
        For Each Parte As String In {"PEDIDO - MESA 5401", "CERVEJA", "SEM GELO", "AGUA"}
            Igual(True, Cozinha.Contains(Parte), Parte & " impresso: " & Cozinha)
        Next
        ' After the order, another terminal can lock 5401, so the order freed the number.
        Igual("1", Status("5401", "59", "E"), "número liberado")
        ' The lock is released so the second order on 5401 is not refused as being typed
        ' elsewhere.
        Status("5401", "59", "L")
        Igual("1", PedidoMesa("52pedido.txt", Linha_("52", "5401", "5501", "1")), "segundo pedido")
        ' The second order continues the table's counter at 3 instead of restarting.
        Igual(1, Contar("[Mesa] = 5401 AND [Contador Inteiros] = 3 AND [Terminal] = '52'"), "contador continua")
    End Sub

    Public Sub Teste_Pedido_recusado_nada_grava()
        Prepara()
        Item(5403, "MESA FECHADA", 5501, "CERVEJA", "1", "8.5", 1, 1)
        ' Table 5403 is already closed, so any order on it is refused.
        Igual("Conta Fechada !", PedidoMesa("53pedido.txt", Linha_("53", "5403", "5501", "1")), "mesa fechada")
        Igual("Produto 5599 invalido !", PedidoMesa("53pedido.txt", Linha_("53", "5402", "5599", "1")), "desconhecido 1º")
        Igual("Produto 5599 invalido !", PedidoMesa("53pedido.txt", Linha_("53", "5402", "5501", "1"), Linha_("53", "5402", "5599", "1")), "desconhecido 2º")
        ' A single half pizza is incomplete. Two halves of a product without fractions are refused
        ' with its name.
        Igual("Incompleto !", PedidoMesa("53pedido.txt", Linha_("53", "5402", "5502", "0,5")), "meia sozinha")
        Igual("Não permite fração, produto: CERVEJA", PedidoMesa("53pedido.txt", Linha_("53", "5402", "5501", "0,5"), Linha_("53", "5402", "5501", "0,5")), "fração não permitida")
        ' The sale window starts one hour from now, so ordering now is out of hours.
        Produto(5504, "FEIJOADA", "30", 1, 0, Format(Now.AddHours(1), "HH:mm"), Format(Now.AddHours(2), "HH:mm"))
        Igual("Fora horário, código: 5504", PedidoMesa("53pedido.txt", Linha_("53", "5402", "5504", "1")), "fora do horário")
        ' Terminal 58 holds 5402's lock, so terminal 53's order is refused. The lock is released
        ' right after.
        Status("5402", "58", "E")
        Igual("Em digitação !", PedidoMesa("53pedido.txt", Linha_("53", "5402", "5501", "1")), "em digitação")
        Status("5402", "58", "L")
        Igual(0, Contar("[Mesa] = 5402 OR [Terminal] = '53'"), "nada gravado")
    End Sub

    Public Sub Teste_Pedido_metades_e_tercos_um_contador()
        Prepara()
        Igual("1", PedidoMesa("54pedido.txt", Linha_("54", "5404", "5501", "1"), Linha_("54", "5404", "5502", "0,5"), Linha_("54", "5404", "5502", "0,5"), Linha_("54", "5404", "5503", "1")), "pedido")
        ' The two halves share counter 2, between the beer on 1 and the water on 3.
        Igual(2, Contar("[Mesa] = 5404 AND [Contador Inteiros] = 2 AND [Quantidade] = 0.5 AND [Código Produto] = 5502"), "metades: contador 2")
        Igual(1, Contar("[Mesa] = 5404 AND [Contador Inteiros] = 3 AND [Código Produto] = 5503"), "contador 3")
        Igual("1", PedidoMesa("54pedido.txt", Linha_("54", "5413", "5502", "0,33"), Linha_("54", "5413", "5502", "0,33"), Linha_("54", "5413", "5502", "0,33")), "terços")
        ' Three thirds sent as 0,33 are stored as 0.334 once and 0.333 twice, which sums to
        ' exactly 1.
        Igual(1, Contar("[Mesa] = 5413 AND [Contador Inteiros] = 1 AND [Quantidade] = 0.334"), "primeiro terço")
        Igual(2, Contar("[Mesa] = 5413 AND [Contador Inteiros] = 1 AND [Quantidade] = 0.333"), "outros terços")
        Produto(5506, "PIZZA BROTO", "30", 1, 1)
        UsarCLS.Config_Vendas_Cobrar_Fracoes_Pelo_Preco_Maior = True
        Try
            ' With the higher-price rule on, a lone half of the 40 pizza is still incomplete. Two
            ' halves of the 30 broto are accepted.
            Igual("Incompleto !", PedidoMesa("54pedido.txt", Linha_("54", "5414", "5502", "0,5")), "meia de 40 recusada")
            Igual("1", PedidoMesa("54pedido.txt", Linha_("54", "5414", "5506", "0,5"), Linha_("54", "5414", "5506", "0,5")), "metades de 30")
        Finally
            UsarCLS.Config_Vendas_Cobrar_Fracoes_Pelo_Preco_Maior = False
        End Try
        ' Only the accepted broto order was written: two rows at 30.
        Igual(2, Contar("[Mesa] = 5414 AND [Preço] = 30"), "preço maior só do pedido gravado")
    End Sub

    Public Sub Teste_Pedido_preco_de_promocao()
        Prepara()
        Produto(5505, "CHOPP", "9", 1, 0)
        ' The promotion covers 00:00–23:59, so the time the test runs does not decide the price.
        SQL("INSERT INTO [Promoções] ([Código Produto], [Loja], [Hora Inicial], [Hora Final], [Preço Promoção]) VALUES (5505, 1, '00:00', '23:59', 6.5)")
        ' Licenca_Promo is a shared field on Funcoes_ADM. It is set directly to switch promotion
        ' pricing, and reset in Finally.
        Dim Licenca As FieldInfo = GetType(Administrador_Comandas.FRM_Adm).Assembly.GetType("Administrador_Comandas.Funcoes_ADM").GetField("Licenca_Promo")
        Igual("1", PedidoMesa("51pedido.txt", Linha_("51", "5411", "5505", "1")), "sem licença de promoção")
        Licenca.SetValue(Nothing, True)
        Try
            Igual("1", PedidoMesa("51pedido.txt", Linha_("51", "5411", "5505", "1")), "com licença de promoção")
        Finally
            Licenca.SetValue(Nothing, False)
        End Try
        ' Without the licence, the first order on 5411 took the table price, 9. The second, on
        ' counter 2, took the promotion price, 6.5.
        Igual(9.0, CDbl(Valor("SELECT [Preço] FROM [Movimentação] WHERE [Mesa] = 5411 AND [Contador Inteiros] = 1")), "preço de tabela")
        Igual(6.5, CDbl(Valor("SELECT [Preço] FROM [Movimentação] WHERE [Mesa] = 5411 AND [Contador Inteiros] = 2")), "preço de promoção")
    End Sub

    ' Cards: 5421 limit 15, 5422 pre-paid with a balance of 9, 5423 a minor's, 5424 not generated.
    Public Sub Teste_Pedido_cartao_limite_saldo_menor_e_geracao()
        ' Service at 10% is on while these cards are tried, so card checks include service. Every
        ' flag is reset in Finally.
        Prepara()
        SQL("INSERT INTO [Cartoes Gerados] ([Cartão], [Limite]) VALUES (5421, 15)")
        SQL("INSERT INTO [Cartoes Gerados] ([Cartão], [Código Cliente], [Loja Cliente], [Pre Pago]) VALUES (5422, 5422, 1, 1)")
        SQL("INSERT INTO [Clientes] ([Código Cliente], [Loja], [Saldo Pré Pago]) VALUES (5422, 1, 9)")
        SQL("INSERT INTO [Cartoes Gerados] ([Cartão], [Menor de Idade]) VALUES (5423, 1)")
        Dim C As ClassesSelleRioNet.ClasseFuncoesGerais = UsarCLS()
        C.Config_Cartao_Cadastro_Portaria = True : C.Config_Cartao_Necessario_Gerar_Cartoes = True : C.Config_Cartao_Limite = True : C.Config_Cartao_Pre_Pago = True : C.Config_Cartao_Controle_Menor_Idade = True
        C.Config_Vendas_Cobrar_Servico = True : C.Config_Vendas_Valor_Servico = 10
        Try
            Igual("1", PedidoDe("CARTAO", "51pedido.txt", Linha_("51", "5421", "5501", "1")), "dentro do limite")
            ' The table already has 8.5 on it. Two waters at 5 bring it to 18.5, over the limit of
            ' 15, so items still being ordered count toward the limit.
            Igual("EXCEDE LIMITE !", PedidoDe("CARTAO", "51pedido.txt", Linha_("51", "5421", "5503", "1"), Linha_("51", "5421", "5503", "1")), "o pedido em digitação conta no limite")
            ' 8.5 plus 10% service is 9.35, above the balance of 9, although the beer alone would
            ' fit.
            Igual("EXCEDE SALDO  !", PedidoDe("CARTAO", "51pedido.txt", Linha_("51", "5422", "5501", "1")), "saldo não cobre o serviço")
            Igual("MENOR DE IDADE!", PedidoDe("CARTAO", "51pedido.txt", Linha_("51", "5423", "5501", "1")), "menor de idade")
            ' 5424 has no Cartoes Gerados row and is refused once generation is required. The type
            ' is spelled with the tilde here.
            Igual("Cartão não gerado !", PedidoDe("CARTÃO", "51pedido.txt", Linha_("51", "5424", "5501", "1")), "cartão não gerado")
        Finally
            C.Config_Cartao_Cadastro_Portaria = False : C.Config_Cartao_Necessario_Gerar_Cartoes = False : C.Config_Cartao_Limite = False : C.Config_Cartao_Pre_Pago = False : C.Config_Cartao_Controle_Menor_Idade = False
            C.Config_Vendas_Cobrar_Servico = False : C.Config_Vendas_Valor_Servico = 0
        End Try
        ' Of all the card orders, only the first one on 5421 was written.
        Igual(1, Contar("[Mesa] BETWEEN 5421 AND 5424"), "recusados nada gravam")
    End Sub

    Private Function Conta(ByVal Nome As String, ByVal Mesa As String, Optional ByVal Tipo As String = "MESA", Optional ByVal MenorIdade As String = "0") As String
        Return Linha(Pedido(Nome, "56" & vbNewLine & "1" & vbNewLine & Tipo & vbNewLine & Mesa & vbNewLine & "ANA" & vbNewLine & "2" & vbNewLine & vbNewLine & vbNewLine & vbNewLine & MenorIdade & vbNewLine), 1)
    End Function

    Public Sub Teste_Conta_imprime_com_servico_e_fecha_a_mesa()
        Prepara()
        ' Only the beer rows charge service. On 5405 that is 2×8.5 = 17.00, and the water's 5.00
        ' is excluded.
        Item(5405, "MESA ABERTA", 5501, "CERVEJA", "2", "8.5", 1, 1)
        Item(5405, "MESA ABERTA", 5503, "AGUA", "1", "5", 2, 0)
        Item(5406, "MESA ABERTA", 5501, "CERVEJA", "2", "8.5", 1, 1)
        Item(5425, "MESA ABERTA", 5501, "CERVEJA", "1", "8.5", 1, 1)
        ' The card sets a consumption of 30 for a man. Only 8.5 has been spent on 5425.
        SQL("INSERT INTO [Cartoes Gerados] ([Cartão], [Valor Consumação Homem], [Homem]) VALUES (5425, 30, 1)")
        Dim Antes As Integer = Impressora("CAIXA").Length, Cartao As String = ""
        UsarCLS.Config_Vendas_Cobrar_Servico = True : UsarCLS.Config_Vendas_Valor_Servico = 10
        Try
            Igual("1", Conta("56Conta.txt", "5405"), "conta")
            Dim Depois As Integer = Impressora("CAIXA").Length
            UsarCLS.Config_Cartao_Cobrar_Consumacao = True : UsarCLS.Config_Cartao_Nao_Cobrar_Servico_Abaixo_Da_Consumacao = True
            Igual("1", Conta("56Conta.txt", "5425", "CARTAO"), "cartão abaixo da consumação")
            ' The card's printout is captured inside Try, while the consumption flags are still
            ' on.
            Cartao = Impressora("CAIXA").Substring(Depois)
        Finally
            UsarCLS.Config_Vendas_Cobrar_Servico = False : UsarCLS.Config_Vendas_Valor_Servico = 0
            UsarCLS.Config_Cartao_Cobrar_Consumacao = False : UsarCLS.Config_Cartao_Nao_Cobrar_Servico_Abaixo_Da_Consumacao = False
        End Try
        Dim Caixa As String = Impressora("CAIXA").Substring(Antes)
        ' Subtotal 17 + 5 = 22.00. Service is 10% of 17.00 = 1.70. Total 23.70, and 23.70 / 2
        ' people = 11.85.
        For Each Parte As String In {"CONTA - MESA 5405", "CERVEJA", "AGUA", "SUBTOTAL                           22,00", "SERVICO                             1,70", "TOTAL                              23,70", "POR PESSOA (2)                     11,85"}
            Igual(True, Caixa.Contains(Parte), Parte & " impresso: " & Caixa)
        Next
        ' The minimum is 30 − 8.5 = 21.50 and the total is the full 30.00. Service is left out
        ' because the spend is below the consumption.
        Igual(True, Cartao.Contains("CONSUMACAO MINIMA                  21,50") And Cartao.Contains("TOTAL                              30,00") And Not Cartao.Contains("SERVICO"), "consumação mínima sem serviço: " & Cartao)
        ' Printing the bill closed the table: Fechado answers "1", the map shows MESA FECHADA, and
        ' a second bill is refused.
        Igual("1", Linha(Pedido("56Fechado.txt", "5405"), 1), "fechado")
        Igual(True, Pedido("56Mapa.txt", "x").Contains("5405            MESA FECHADA"), "mapa")
        Igual("Conta fechada !", Conta("57Conta.txt", "5405"), "conta já fechada")
        Antes = Impressora("CAIXA").Length
        ' Service is off again after Finally, so 5406's two beers total 17.00 with no service
        ' line.
        Igual("1", Conta("58Conta.txt", "5406"), "conta sem serviço")
        Caixa = Impressora("CAIXA").Substring(Antes)
        Igual(False, Caixa.Contains("SERVICO"), "sem serviço: " & Caixa)
        Igual(True, Caixa.Contains("TOTAL                              17,00"), "total: " & Caixa)
        Item(5408, "MESA ABERTA", 5503, "AGUA", "1", "5", 1, 0)
        Igual("1", Conta("58Conta.txt", "5408", , ""), "linha 10 vazia")
    End Sub

    Private Function Cancela(ByVal Nome As String, ByVal Mesa As String, ByVal Codigo As String, ByVal Qtde As String) As String
        ' Body lines: "57", "1", "MESA", table, "1", product, quantity. An empty quantity cancels
        ' the whole item.
        Return Linha(Pedido(Nome, "57" & vbNewLine & "1" & vbNewLine & "MESA" & vbNewLine & Mesa & vbNewLine & "1" & vbNewLine & Codigo & vbNewLine & Qtde), 1)
    End Function

    Public Sub Teste_Cancelamento_tira_a_quantidade_e_imprime()
        Prepara()
        Item(5407, "MESA ABERTA", 5501, "CERVEJA", "3", "8.5", 1, 1)
        Dim Antes As Integer = Impressora("CAIXA").Length
        Igual("1", Cancela("57Cancelamento.txt", "5407", "5501", "1"), "cancelamento")
        ' Cancelling 1 of 3 leaves 2 on the same row rather than adding a negative row.
        Igual(2.0, CDbl(Valor("SELECT [Quantidade] FROM [Movimentação] WHERE [Mesa] = 5407")), "quantidade tirada")
        Dim Caixa As String = Impressora("CAIXA").Substring(Antes)
        Igual(True, Caixa.Contains("CANCELAMENTO - MESA 5407") And Caixa.Contains("1 CERVEJA"), "impresso: " & Caixa)
        ' More than the remaining 2, or a product not on the table, must not answer "1".
        Igual(False, "1" = Cancela("58Cancelamento.txt", "5407", "5501", "5"), "qtde excede")
        Igual(False, "1" = Cancela("58Cancelamento.txt", "5407", "5503", "1"), "item inexistente")
        ' The original state is saved so Finally restores it, not a fixed value.
        Dim Estado As String = UsarCLS.ConfigEstado
        Try
            UsarCLS.ConfigEstado = "SC"
            ' State SC alone, and ComPAF alone, each block the cancellation.
            Igual("Não Permitido !", Cancela("59Cancelamento.txt", "5407", "5501", "1"), "SC")
            UsarCLS.ConfigEstado = Estado : UsarCLS.ComPAF = True
            Igual("Não Permitido !", Cancela("59Cancelamento.txt", "5407", "5501", "1"), "modo fiscal")
        Finally
            UsarCLS.ConfigEstado = Estado : UsarCLS.ComPAF = False
        End Try
        ' With no quantity, the whole item is cancelled and the row is deleted.
        Igual("1", Cancela("59Cancelamento.txt", "5407", "5501", ""), "item inteiro")
        Igual(0, Contar("[Mesa] = 5407"), "item removido")
        Item(5412, "MESA ABERTA", 5501, "CERVEJA", "2", "8.5", 1, 1)
        ' The row's time is set to 18:00, inside the 17:00–19:00 window, so happy hour gives
        ' 2×8.5×50% = 8.50 off.
        SQL("UPDATE [Movimentação] SET [Data Movimento] = '2024-05-10 18:00:00' WHERE [Mesa] = 5412")
        SQL("INSERT INTO [Happy Hour] ([Loja], [Código Produto], [Desconto]) VALUES (1, 5501, 50)")
        UsarCLS.Config_Happy_Hour_Hora_Inicio = "17:00" : UsarCLS.Config_Happy_Hour_Hora_Fim = "19:00"
        Try
            Igual("1", Linha(Pedido("57Happyhour.txt", "5412" & vbNewLine), 1), "happy hour")
        Finally
            UsarCLS.Config_Happy_Hour_Hora_Inicio = "" : UsarCLS.Config_Happy_Hour_Hora_Fim = ""
        End Try
        Igual("8,50", Linha(Pedido("57Aberto.txt", "5412"), 3), "aberto com desconto")
        Igual("1", Cancela("57Cancelamento.txt", "5412", "5501", "1"), "cancela um de dois")
        ' The discount shrinks with the quantity: 8.50 × 1/2 = 4.25. That leaves a total of 8.50 −
        ' 4.25 = 4,25.
        Igual(4.25, CDbl(Valor("SELECT [Desconto] FROM [Movimentação] WHERE [Mesa] = 5412")), "desconto proporcional")
        Igual("4,25", Linha(Pedido("57Aberto.txt", "5412"), 3), "aberto depois do cancelamento")
    End Sub

    Public Sub Teste_Conta_com_GECF_vai_para_o_banco()
        Prepara()
        Item(5409, "MESA ABERTA", 5501, "CERVEJA", "1", "8.5", 1, 1)
        Dim Antes As Integer = Impressora("CAIXA").Length
        ' With the G-ECF model, the bill is not written to the CAIXA printer file. It goes to a
        ' database queue instead, and Finally clears the model.
        UsarCLS.Config_Perifericos_Modelo_ECF = "G-ECF"
        Try
            Igual("1", Conta("59Conta.txt", "5409"), "conta")
        Finally
            UsarCLS.Config_Perifericos_Modelo_ECF = ""
        End Try
        Igual(Antes, Impressora("CAIXA").Length, "nada impresso")
        ' The queued row is not yet printed (Impresso 0). Its text must carry the 8,50 total in
        ' the printout's column layout.
        Igual(1, CInt(Valor("SELECT COUNT(*) FROM [Impressos GECF] WHERE [Número] = 5409 AND [Descrição] = 'CONFER. DE MESA' AND [Impresso] = 0 AND [Texto] LIKE '%TOTAL                               8,50%'")), "fila do G-ECF")
        ' Even when the bill goes to the queue, the table is closed.
        Igual("1", Linha(Pedido("59Fechado.txt", "5409"), 1), "mesa fechada")
    End Sub

End Module
