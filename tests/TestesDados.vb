' The requests answered straight from the database: Comando, Retorno, Nome, Espera, Mapa, Conferencia.
Public Module TestesDados

    Public Sub Teste_Comando_executa_e_devolve_erro_do_servidor()
        ' Comando runs the body as SQL on the server. It answers "1" on success, and the inserted
        ' row is checked directly in the next line.
        Igual("1", Linha(Pedido("01Comando.txt", "INSERT INTO [Mesas Agrupadas] ([Mesa Principal], [Mesa Agrupada]) VALUES (901, 902)"), 1), "comando")
        Igual(CLng(901), CLng(Valor("SELECT [Mesa Principal] FROM [Mesas Agrupadas] WHERE [Mesa Agrupada] = 902")), "linha inserida")
        Dim Resposta As String = Pedido("02Comando.txt", "INSERT INTO [Tabela Inexistente] VALUES (1)")
        Igual("0", Linha(Resposta, 1), "comando com erro")
        Igual(True, Linha(Resposta, 2).Contains("Tabela Inexistente"), "mensagem do servidor: " & Linha(Resposta, 2))
    End Sub

    Public Sub Teste_Retorno_e_Nome()
        SQL("INSERT INTO [Cartoes Gerados] ([Cartão], [Nome Cliente]) VALUES (5001, 'MARIA')")
        SQL("INSERT INTO [Cartoes Gerados] ([Cartão], [Nome Cliente]) VALUES (5002, '')")
        ' Retorno's body is a column name, then a query. The answer is "1" and that column's
        ' value, or "0" when the query returns no row.
        Dim Resposta As String = Pedido("01Retorno.txt", "Nome Cliente" & vbNewLine & "SELECT [Nome Cliente] FROM [Cartoes Gerados] WHERE [Cartão] = 5001")
        Igual("1|MARIA", Linha(Resposta, 1) & "|" & Linha(Resposta, 2), "retorno")
        Igual("0", Linha(Pedido("02Retorno.txt", "Nome Cliente" & vbNewLine & "SELECT [Nome Cliente] FROM [Cartoes Gerados] WHERE [Cartão] = 5999"), 1), "retorno sem linha")
        ' Nome looks up the card number. An empty customer name counts as not found and answers
        ' "0" with a fixed message.
        Resposta = Pedido("01Nome.txt", "5001")
        Igual("1|MARIA", Linha(Resposta, 1) & "|" & Linha(Resposta, 2), "nome")
        Resposta = Pedido("02Nome.txt", "5002")
        Igual("0|Nome não encontrado", Linha(Resposta, 1) & "|" & Linha(Resposta, 2), "nome não encontrado")
    End Sub

    Public Sub Teste_Espera_lista_abertas_com_minutos()
        ' All Espera rows are deleted so the list holds exactly the two rows below.
        SQL("DELETE FROM [Espera]")
        ' The open entry is dated ten minutes back, so the minutes column reads 10. The second
        ' entry is closed and must not be listed.
        SQL("INSERT INTO [Espera] ([Nº Controle], [Número Pessoas], [Data Operação], [Reserva], [Encerrado]) VALUES (7, 4, '" & Now.AddMinutes(-10).ToString("yyyy-MM-dd HH:mm:ss") & "', 'SILVA', 0)")
        SQL("INSERT INTO [Espera] ([Nº Controle], [Número Pessoas], [Data Operação], [Reserva], [Encerrado]) VALUES (8, 2, '" & Now.ToString("yyyy-MM-dd HH:mm:ss") & "', 'SOUZA', 1)")
        Dim Resposta As String = Pedido("01Espera.txt", "x")
        Igual("1|3", Linha(Resposta, 1) & "|" & Linha(Resposta, 2), "cabeçalho")
        ' Each field takes 8 columns: control, people, minutes waited, reservation. TrimEnd drops
        ' the trailing padding.
        Igual("7       4       10      SILVA", Linha(Resposta, 3).TrimEnd, "entrada em colunas fixas")
        ' An empty fourth line shows the closed entry 8 was left out.
        Igual("", Linha(Resposta, 4), "só as abertas")
    End Sub

    Public Sub Teste_Mapa_e_Conferencia()
        SQL("INSERT INTO [Movimentação] ([Mesa], [Situação], [Encerrado], [Gerado], [Código Produto], [Nome Produto], [Quantidade], [Preço], [Contador Inteiros], [Cobrar Serviço]) VALUES (301, 'MESA ABERTA', 1, 0, 10, 'CERVEJA', 2, 8.5, 1, 1)")
        SQL("INSERT INTO [Movimentação] ([Mesa], [Situação], [Encerrado], [Gerado], [Código Produto], [Nome Produto], [Quantidade], [Preço], [Contador Inteiros], [Cobrar Serviço]) VALUES (301, 'MESA ABERTA', 1, 0, 11, 'PICANHA', 1, 60, 2, 1)")
        ' Table 302 is closed and generated, that is, paid, and must not appear on the map.
        SQL("INSERT INTO [Movimentação] ([Mesa], [Situação], [Encerrado], [Gerado], [Código Produto], [Nome Produto], [Quantidade], [Preço], [Contador Inteiros], [Cobrar Serviço]) VALUES (302, 'MESA FECHADA', 1, 1, 10, 'CERVEJA', 1, 8.5, 1, 1)")
        Dim Mapa As String = Pedido("01Mapa.txt", "x")
        ' Splitting on the table and its status and subtracting one counts occurrences. Two items
        ' on 301 must still give one map entry.
        Igual(1, Split(Mapa, "301             MESA ABERTA").Length - 1, "mesa em uso, uma vez: " & Mapa)
        Igual(False, Mapa.Contains("302 "), "mesa paga fora do mapa")
        Dim Conferencia As String = Pedido("01Conferencia.txt", "301")
        Igual("1|4", Linha(Conferencia, 1) & "|" & Linha(Conferencia, 2), "cabeçalho")
        ' The item line is compared character for character, so any change in column widths or in
        ' the "2,00" and "8,50" formatting fails here.
        Igual("10           CERVEJA                                                 2,00      8,501   T", Linha(Conferencia, 3), "item")
        Igual(True, Linha(Conferencia, 4).StartsWith("11           PICANHA"), "segundo item")
    End Sub

End Module
