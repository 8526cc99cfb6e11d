' Orders (pedido), bills (Conta) and cancellations (Cancelamento), then the rules they rest on.
' Tables 5401-5499, terminals 51-59, products 5501-5509, waiter 55.
Public Module TestesVendas

    Private Sub Prepara()
        SQL("DELETE FROM [Estoque] WHERE [Código Produto] BETWEEN 5501 AND 5509")
        SQL("DELETE FROM [Funcionários] WHERE [Código Funcionário] = 55")
        SQL("INSERT INTO [Funcionários] ([Código Funcionário], [Loja], [Nome Funcionário]) VALUES (55, 1, 'JOAO')")
        Produto(5501, "CERVEJA", "8.5", 1, 0)
        Produto(5502, "PIZZA", "40", 1, 1)
        Produto(5503, "AGUA", "5", 0, 0)
    End Sub

    Private Sub Produto(ByVal Codigo As Integer, ByVal Nome As String, ByVal Preco As String, ByVal Servico As Integer, ByVal Fracao As Integer, Optional ByVal Inicio As String = Nothing, Optional ByVal Fim As String = Nothing)
        SQL("INSERT INTO [Estoque] ([Código Produto], [Loja], [Nome Produto], [Preço Venda], [Cobrar Serviço], [Permitir Venda Fracionada], [Hora Inicial Venda], [Hora Final Venda]) VALUES (" &
            Codigo & ", 1, '" & Nome & "', " & Preco & ", " & Servico & ", " & Fracao & ", " & If(Inicio Is Nothing, "NULL", "'" & Inicio & "'") & ", " & If(Fim Is Nothing, "NULL", "'" & Fim & "'") & ")")
    End Sub

    Private Sub Item(ByVal Mesa As Integer, ByVal Situacao As String, ByVal Codigo As Integer, ByVal Nome As String, ByVal Qtde As String, ByVal Preco As String, ByVal Contador As Integer, ByVal Servico As Integer)
        SQL("INSERT INTO [Movimentação] ([Mesa], [Situação], [Encerrado], [Gerado], [Código Produto], [Nome Produto], [Quantidade], [Preço], [Contador Inteiros], [Cobrar Serviço], [Terminal], [Loja]) VALUES (" &
            Mesa & ", '" & Situacao & "', 1, 0, " & Codigo & ", '" & Nome & "', " & Qtde & ", " & Preco & ", " & Contador & ", " & Servico & ", '50', 1)")
    End Sub

    ' An item line: terminal 1-5, sector 6-10, number 16-28, waiter 42-54, product 55-67, quantity 68-80, note 81-180.
    Private Function Linha_(ByVal Terminal As String, ByVal Mesa As String, ByVal Codigo As String, ByVal Qtde As String, Optional ByVal Obs As String = "") As String
        Return Terminal.PadRight(5) & "1".PadRight(10) & Mesa.PadRight(26) & "55".PadRight(13) & Codigo.PadRight(13) & Qtde.PadRight(13) & Obs
    End Function

    Private Function PedidoMesa(ByVal Nome As String, ByVal ParamArray Linhas() As String) As String
        Return Linha(Pedido(Nome, Linhas.Length & vbNewLine & "MESA" & vbNewLine & String.Join(vbNewLine, Linhas)), 1)
    End Function

    Private Function Impressora(ByVal Nome As String) As String
        Dim Arquivo As String = "C:/Ms/Comandas/Impressoras/" & Nome & ".txt"
        Return If(IO.File.Exists(Arquivo), IO.File.ReadAllText(Arquivo), "")
    End Function

    Private Function Contar(ByVal Onde As String) As Integer
        Return CInt(Valor("SELECT COUNT(*) FROM [Movimentação] WHERE " & Onde))
    End Function

    Public Sub Teste_Pedido_grava_itens_imprime_para_cozinha_e_libera_o_numero()
        Prepara()
        Dim Antes As Integer = Impressora("COZINHA").Length
        Igual("1", PedidoMesa("51pedido.txt", Linha_("51", "5401", "5501", "2", "SEM GELO"), Linha_("51", "5401", "5503", "1")), "pedido")
        Igual(2, Contar("[Mesa] = 5401 AND [Encerrado] = 1 AND [Situação] = 'MESA ABERTA' AND [Terminal] = '51' AND [Nome Funcionário] = 'JOAO'"), "itens encerrados")
        Igual(8.5, CDbl(Valor("SELECT [Preço] FROM [Movimentação] WHERE [Mesa] = 5401 AND [Contador Inteiros] = 1 AND [Código Produto] = 5501 AND [Quantidade] = 2")), "preço e contador 1")
        Igual(5.0, CDbl(Valor("SELECT [Preço] FROM [Movimentação] WHERE [Mesa] = 5401 AND [Contador Inteiros] = 2 AND [Código Produto] = 5503")), "preço e contador 2")
        Dim Cozinha As String = Impressora("COZINHA").Substring(Antes)
        For Each Parte As String In {"PEDIDO - MESA 5401", "CERVEJA", "SEM GELO", "AGUA"}
            Igual(True, Cozinha.Contains(Parte), Parte & " impresso: " & Cozinha)
        Next
        Igual(True, UsarCLS.ValidaStatusNumero(UsarCLS.ConexaoDados, "5401", "59", "MESA", False, False), "número liberado")
        UsarCLS.StatusNumeroDelete(UsarCLS.ConexaoDados, "5401", "59", "MESA", False)
        Igual("1", PedidoMesa("52pedido.txt", Linha_("52", "5401", "5501", "1")), "segundo pedido")
        Igual(1, Contar("[Mesa] = 5401 AND [Contador Inteiros] = 3 AND [Terminal] = '52'"), "contador continua")
    End Sub

    Public Sub Teste_Pedido_recusado_nada_grava()
        Prepara()
        Item(5403, "MESA FECHADA", 5501, "CERVEJA", "1", "8.5", 1, 1)
        Igual("Conta Fechada !", PedidoMesa("53pedido.txt", Linha_("53", "5403", "5501", "1")), "mesa fechada")
        Igual("Produto 5599 invalido !", PedidoMesa("53pedido.txt", Linha_("53", "5402", "5599", "1")), "desconhecido 1º")
        Igual("Produto 5599 invalido !", PedidoMesa("53pedido.txt", Linha_("53", "5402", "5501", "1"), Linha_("53", "5402", "5599", "1")), "desconhecido 2º")
        Igual("Incompleto !", PedidoMesa("53pedido.txt", Linha_("53", "5402", "5502", "0,5")), "meia sozinha")
        Igual("Não permite fração, produto: CERVEJA", PedidoMesa("53pedido.txt", Linha_("53", "5402", "5501", "0,5"), Linha_("53", "5402", "5501", "0,5")), "fração não permitida")
        UsarCLS.ValidaStatusNumero(UsarCLS.ConexaoDados, "5402", "58", "MESA", False, False)
        Igual("Em digitação !", PedidoMesa("53pedido.txt", Linha_("53", "5402", "5501", "1")), "em digitação")
        UsarCLS.StatusNumeroDelete(UsarCLS.ConexaoDados, "5402", "58", "MESA", False)
        Igual(0, Contar("[Mesa] = 5402 OR [Terminal] = '53'"), "nada gravado")
    End Sub

    Public Sub Teste_Pedido_duas_metades_um_contador()
        Prepara()
        Igual("1", PedidoMesa("54pedido.txt", Linha_("54", "5404", "5501", "1"), Linha_("54", "5404", "5502", "0,5"), Linha_("54", "5404", "5502", "0,5"), Linha_("54", "5404", "5503", "1")), "pedido")
        Igual(2, Contar("[Mesa] = 5404 AND [Contador Inteiros] = 2 AND [Quantidade] = 0.5 AND [Código Produto] = 5502"), "metades: contador 2")
        Igual(1, Contar("[Mesa] = 5404 AND [Contador Inteiros] = 3 AND [Código Produto] = 5503"), "contador 3")
    End Sub

    Private Function Conta(ByVal Nome As String, ByVal Mesa As String) As String
        Return Linha(Pedido(Nome, "56" & vbNewLine & "1" & vbNewLine & "MESA" & vbNewLine & Mesa & vbNewLine & "ANA" & vbNewLine & "2" & vbNewLine & vbNewLine & vbNewLine & vbNewLine & "0" & vbNewLine), 1)
    End Function

    Public Sub Teste_Conta_imprime_com_servico_e_fecha_a_mesa()
        Prepara()
        Item(5405, "MESA ABERTA", 5501, "CERVEJA", "2", "8.5", 1, 1)
        Item(5405, "MESA ABERTA", 5503, "AGUA", "1", "5", 2, 0)
        Item(5406, "MESA ABERTA", 5501, "CERVEJA", "2", "8.5", 1, 1)
        Dim Antes As Integer = Impressora("CAIXA").Length
        UsarCLS.Config_Vendas_Cobrar_Servico = True : UsarCLS.Config_Vendas_Valor_Servico = 10
        Try
            Igual("1", Conta("56Conta.txt", "5405"), "conta")
        Finally
            UsarCLS.Config_Vendas_Cobrar_Servico = False : UsarCLS.Config_Vendas_Valor_Servico = 0
        End Try
        Dim Caixa As String = Impressora("CAIXA").Substring(Antes)
        For Each Parte As String In {"CONTA - MESA 5405", "CERVEJA", "AGUA", "SUBTOTAL                           22,00", "SERVICO                             1,70", "TOTAL                              23,70", "POR PESSOA (2)                     11,85"}
            Igual(True, Caixa.Contains(Parte), Parte & " impresso: " & Caixa)
        Next
        Igual("1", Linha(Pedido("56Fechado.txt", "5405"), 1), "fechado")
        Igual(True, Pedido("56Mapa.txt", "x").Contains("5405            MESA FECHADA"), "mapa")
        Igual("Conta fechada !", Conta("57Conta.txt", "5405"), "conta já fechada")
        Antes = Impressora("CAIXA").Length
        Igual("1", Conta("58Conta.txt", "5406"), "conta sem serviço")
        Caixa = Impressora("CAIXA").Substring(Antes)
        Igual(False, Caixa.Contains("SERVICO"), "sem serviço: " & Caixa)
        Igual(True, Caixa.Contains("TOTAL                              17,00"), "total: " & Caixa)
    End Sub

    Private Function Cancela(ByVal Nome As String, ByVal Mesa As String, ByVal Codigo As String, ByVal Qtde As String) As String
        Return Linha(Pedido(Nome, "57" & vbNewLine & "1" & vbNewLine & "MESA" & vbNewLine & Mesa & vbNewLine & "1" & vbNewLine & Codigo & vbNewLine & Qtde), 1)
    End Function

    Public Sub Teste_Cancelamento_tira_a_quantidade_e_imprime()
        Prepara()
        Item(5407, "MESA ABERTA", 5501, "CERVEJA", "3", "8.5", 1, 1)
        Dim Antes As Integer = Impressora("CAIXA").Length
        Igual("1", Cancela("57Cancelamento.txt", "5407", "5501", "1"), "cancelamento")
        Igual(2.0, CDbl(Valor("SELECT [Quantidade] FROM [Movimentação] WHERE [Mesa] = 5407")), "quantidade tirada")
        Dim Caixa As String = Impressora("CAIXA").Substring(Antes)
        Igual(True, Caixa.Contains("CANCELAMENTO - MESA 5407") And Caixa.Contains("1 CERVEJA"), "impresso: " & Caixa)
        Igual(False, "1" = Cancela("58Cancelamento.txt", "5407", "5501", "5"), "qtde excede")
        Igual(False, "1" = Cancela("58Cancelamento.txt", "5407", "5503", "1"), "item inexistente")
        Dim Estado As String = UsarCLS.ConfigEstado
        Try
            UsarCLS.ConfigEstado = "SC"
            Igual("Não Permitido !", Cancela("59Cancelamento.txt", "5407", "5501", "1"), "SC")
            UsarCLS.ConfigEstado = Estado : UsarCLS.ComPAF = True
            Igual("Não Permitido !", Cancela("59Cancelamento.txt", "5407", "5501", "1"), "modo fiscal")
        Finally
            UsarCLS.ConfigEstado = Estado : UsarCLS.ComPAF = False
        End Try
        Igual("1", Cancela("59Cancelamento.txt", "5407", "5501", ""), "item inteiro")
        Igual(0, Contar("[Mesa] = 5407"), "item removido")
    End Sub

    Public Sub Teste_Regras_de_preco_fracao_limite_saldo_e_consumacao()
        Prepara()
        Dim C As ClassesSelleRioNet.ClasseFuncoesGerais = UsarCLS(), Preco As String = ""
        Produto(5504, "FEIJOADA", "30", 1, 0, Format(Now.AddHours(1), "HH:mm"), Format(Now.AddHours(2), "HH:mm"))
        Produto(5505, "CHOPP", "9", 1, 0, Format(Now.AddHours(-1), "HH:mm"), Format(Now.AddHours(1), "HH:mm"))
        Igual(False, C.VendaCalculoDesconto(C.ConexaoDados, "5504", 30, "1", False, Preco), "fora do horário")
        SQL("INSERT INTO [Promoções] ([Código Produto], [Loja], [Hora Inicial], [Hora Final], [Preço Promoção]) VALUES (5505, 1, '00:00', '23:59', 6.5)")
        Igual(True, C.VendaCalculoDesconto(C.ConexaoDados, "5505", 9, "1", False, Preco) And Preco = "9", "sem promoção: " & Preco)
        Igual(True, C.VendaCalculoDesconto(C.ConexaoDados, "5505", 9, "1", True, Preco) And Preco = "6,5", "promoção: " & Preco)
        Igual("0,334|0,333|0,667|0,666|0,5", C.ConverteQTDE("0,33", True) & "|" & C.ConverteQTDE("0,33", False) & "|" & C.ConverteQTDE("0,66", True) & "|" & C.ConverteQTDE("0,66", False) & "|" & C.ConverteQTDE("0,5", True), "terços")
        Igual(True, C.VerificaVendaFracionada("2") And Not C.VerificaVendaFracionada("0,5"), "fração")
        Item(5408, "MESA ABERTA", 5501, "CERVEJA", "1", "10", 1, 1)
        Igual(True, C.ConsultaLimiteDisponivel("5408", "5", "15", False, False), "dentro do limite")
        SQL("INSERT INTO [Movimentação] ([Mesa], [Encerrado], [Gerado], [Quantidade], [Preço]) VALUES (5410, 0, 0, 1, 10)")
        Igual(False, C.ConsultaLimiteDisponivel("5410", "6", "15", False, False), "em digitação conta")
        Igual(False, C.ConsultaLimiteDisponivel("5408", "6", "15", False, False), "passa o limite")
        SQL("INSERT INTO [Clientes] ([Código Cliente], [Loja], [Saldo Pré Pago]) VALUES (901, 1, 20)")
        Igual(True, C.ConsultaSaldoDisponivel("5408", "5", "901", "1", False, True, False, False, 10, True), "saldo cobre")
        Igual(False, C.ConsultaSaldoDisponivel("5408", "9", "901", "1", False, True, False, False, 10, True), "saldo não cobre")
        Igual(True, C.ConsultaSaldoDisponivel("5408", "9", "901", "1", False, True, False, False, 10, False), "sem serviço")
        SQL("INSERT INTO [Cartoes Gerados] ([Cartão], [Consumação], [Valor Consumação Homem], [Homem]) VALUES (5408, 50, 5, 1)")
        Igual(0.0, C.CalculaDIFF_CONSUMO(True, "CARTÃO", "", "", True, "5408", True, "1", C.ConexaoDados), "abaixo da consumação")
        Igual(1.0, C.CalculaDIFF_CONSUMO(True, "CARTAO", "", "", False, "5408", True, "1", C.ConexaoDados), "acima da consumação")
        Igual(1.0, C.CalculaDIFF_CONSUMO(True, "CARTAO", "", "", True, "5408", False, "1", C.ConexaoDados), "cobra abaixo")
    End Sub

    Public Sub Teste_Conta_com_GECF_vai_para_o_banco()
        Prepara()
        Dim C As ClassesSelleRioNet.ClasseFuncoesGerais = UsarCLS()
        Item(5409, "MESA ABERTA", 5501, "CERVEJA", "1", "8.5", 1, 1)
        Dim Antes As Integer = Impressora("CAIXA").Length
        C.FrmVenda = "MESA"
        Igual(True, C.NumeroContaInsert(C.ConexaoDados, "5409", "1", "", False, "", "0", "", True, False, "Rot: 5", "C:\Ms\Sellerionet\Sellerionet.ini", "", "", "TERMINAL 59", "", "MESA FECHADA", "0", "59", "", "", True, False, "", "", "", "", "", "", False, False, False, ""), "conta")
        Igual(True, C.TextoCaixaECF.Contains("TOTAL                               8,50"), "G-ECF: " & C.TextoCaixaECF)
        Igual(Antes, Impressora("CAIXA").Length, "nada impresso")
        Igual(True, C.GravaBancoGECF(C.ConexaoDados, False, "0002", CStr(Now), "PC", "", "", False, False, False, 0, 0, 0, 0, 0, 0, 0, 0, False, "5409", C.TextoCaixaECF, "", "", "", "MESA", "", 0, True, "", "", False, 0, 0, False, "CONFER. DE MESA"), "grava G-ECF")
        Igual(1, CInt(Valor("SELECT COUNT(*) FROM [Impressos GECF] WHERE [Número] = 5409 AND [Descrição] = 'CONFER. DE MESA' AND [Impresso] = 0 AND [Texto] LIKE '%CERVEJA%'")), "fila do G-ECF")
        C.TextoCaixaECF = ""
    End Sub

End Module
