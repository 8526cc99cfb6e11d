' The menu copy (Cardapio): the local menu tables refreshed from the central database through the linked server.
Public Module TestesCardapio

    ''' <summary>
    ''' Connection string of the local database. Passing it as the last argument makes SQL and Valor
    ''' work on the local copy instead of the default ConexaoDados.
    ''' </summary>
    Private Function Local() As String
        Return UsarCLS.ConexaoDadosLocal
    End Function

    Public Sub Teste_Cardapio_copia_da_central_para_a_local()
        ' The central database gets a product for store 1, a product for store 2 and one note. The
        ' local database gets a stale product and a stale note. The Cardapio request must replace
        ' both local tables with only store 1's central rows.
        SQL("INSERT INTO [Estoque] ([Código Produto], [Loja], [Nome Produto], [Preço Venda]) VALUES (801, 1, 'SUCO', 7)")
        SQL("INSERT INTO [Estoque] ([Código Produto], [Loja], [Nome Produto], [Preço Venda]) VALUES (802, 2, 'OUTRA LOJA', 9)")
        SQL("INSERT INTO [Observações] ([Código Observação], [Descrição]) VALUES (1, 'SEM GELO')")
        SQL("DELETE FROM [Estoque]", Local)
        SQL("INSERT INTO [Estoque] ([Código Produto], [Loja], [Nome Produto]) VALUES (799, 1, 'ANTIGO')", Local)
        SQL("INSERT INTO [Observações] ([Código Observação], [Descrição]) VALUES (9, 'ANTIGA')", Local)
        Igual("1", Linha(Pedido("01Cardapio.txt", "x"), 1), "resposta")
        ' 802 belongs to store 2 and 799 only existed locally, so a correct copy leaves just
        ' "801|SUCO".
        Igual("801|SUCO", CStr(Valor("SELECT GROUP_CONCAT([Código Produto] || '|' || [Nome Produto]) FROM [Estoque]", Local)), "estoque da loja, sem os antigos")
        Igual("SEM GELO", CStr(Valor("SELECT GROUP_CONCAT([Descrição]) FROM [Observações]", Local)), "observações")
    End Sub

    Public Sub Teste_Cardapio_mesmo_servidor_e_linked_server_inacessivel()
        ' The central server name is saved here so the Finally block can put it back even when an
        ' assertion throws mid-test.
        Dim Servidor As String = UsarCLS.ServidorDados
        SQL("DELETE FROM [Motivos Cancelamento]", Local)
        SQL("INSERT INTO [Motivos Cancelamento] ([Código Motivo], [Descrição]) VALUES (5, 'LOCAL')", Local)
        Try
            ' The local server is pointed at the central one, so the request must answer "1" yet
            ' copy nothing. The single LOCAL row left in Motivos Cancelamento proves that.
            UsarCLS.ServidorDadosLocal = Servidor
            Igual("1", Linha(Pedido("02Cardapio.txt", "x"), 1), "mesmo servidor")
            Igual(CLng(1), CLng(Valor("SELECT COUNT(*) FROM [Motivos Cancelamento]", Local)), "nada copiado")
            UsarCLS.ServidorDadosLocal = "LOCAL"
            ' With the central server named something unreachable, the request is expected to
            ' answer with the linked-server error text instead of "1".
            UsarCLS.ServidorDados = "INACESSIVEL"
            Igual("Erro no linked server !", Linha(Pedido("03Cardapio.txt", "x"), 1), "linked server")
        Finally
            UsarCLS.ServidorDados = Servidor
            UsarCLS.ServidorDadosLocal = "LOCAL"
        End Try
    End Sub

End Module
