' Lookups, locks, happy hour, waiting-list ticket, pocket registration and function rights (numbers 41xx).
Public Module TestesConsultas

    ''' <summary>
    ''' Adds one Movimentação row that is already closed (Encerrado 1), on terminal '41' and store
    ''' 1, at the given time of day. Qtde and Preco are pasted into the SQL as literals, so decimals
    ''' must use a dot, as in "5.5". Gerado defaults to 0 and Situacao to MESA ABERTA.
    ''' </summary>
    Private Sub Item(ByVal Mesa As Integer, ByVal Produto As Integer, ByVal Qtde As String, ByVal Preco As String, ByVal Contador As Integer, Optional ByVal Situacao As String = "MESA ABERTA", Optional ByVal Gerado As Integer = 0, Optional ByVal Hora As String = "12:00:00")
        SQL("INSERT INTO [Movimentação] ([Mesa], [Situação], [Encerrado], [Gerado], [Código Produto], [Nome Produto], [Quantidade], [Preço], [Contador Inteiros], [Terminal], [Loja], [Data Movimento]) VALUES (" & Mesa & ", '" & Situacao & "', 1, " & Gerado & ", " & Produto & ", 'PRODUTO', " & Qtde & ", " & Preco & ", " & Contador & ", '41', 1, '2024-05-10 " & Hora & "')")
    End Sub

    ''' <summary>
    ''' The Aberto answer is expected as three lines: "1" when the table has open, non-generated
    ''' items, then the item count, then the total with a decimal comma. For 4101 that is 2×10 +
    ''' 1×5.5 = 25.50, printed "25,50".
    ''' </summary>
    Public Sub Teste_Aberto_conta_itens_e_total()
        SQL("DELETE FROM [Movimentação] WHERE [Mesa] IN (4101, 4102)")
        ' The empty argument in the third call keeps the default situation and sets Gerado to 1.
        ' Table 4102 therefore holds only a generated item.
        Item(4101, 1, "2", "10", 1) : Item(4101, 2, "1", "5.5", 2) : Item(4102, 1, "1", "10", 1, , 1)
        Dim R As String = Pedido("41Aberto.txt", "4101")
        Igual("1", Linha(R, 1), "aberto") : Igual("2", Linha(R, 2), "itens") : Igual("25,50", Linha(R, 3), "total")
        ' A table whose only items are generated counts as not open, just like 4109, which has no
        ' rows at all.
        Igual("0", Linha(Pedido("41Aberto.txt", "4102"), 1), "só itens gerados")
        Igual("0", Linha(Pedido("41Aberto.txt", "4109"), 1), "sem itens")
    End Sub

    Public Sub Teste_Fechado_so_conta_fechada_nao_gerada()
        SQL("DELETE FROM [Movimentação] WHERE [Mesa] IN (4111, 4112, 4113)")
        ' Three cases: closed and not generated (4111), still open (4112), and closed but
        ' generated (4113). Only the first may answer "1".
        Item(4111, 1, "1", "10", 1, "MESA FECHADA") : Item(4112, 1, "1", "10", 1) : Item(4113, 1, "1", "10", 1, "MESA FECHADA", 1)
        Igual("1", Linha(Pedido("41Fechado.txt", "4111"), 1), "fechada")
        Igual("0", Linha(Pedido("41Fechado.txt", "4112"), 1), "aberta")
        Igual("0", Linha(Pedido("41Fechado.txt", "4113"), 1), "fechada e gerada")
    End Sub

    Public Sub Teste_Agrupado_devolve_mesa_principal()
        ' The grouping row is deleted first, so a leftover pair from an earlier run cannot add a
        ' second principal for 4122.
        SQL("DELETE FROM [Mesas Agrupadas] WHERE [Mesa Principal] = 4121")
        SQL("INSERT INTO [Mesas Agrupadas] ([Mesa Principal], [Mesa Agrupada]) VALUES (4121, 4122)")
        Igual("4121", Linha(Pedido("41Agrupado.txt", "4122"), 1), "agrupada")
        ' Asking about the principal table itself yields an empty first line, not "0".
        Igual("", Linha(Pedido("41Agrupado.txt", "4121"), 1), "principal não é agrupada")
    End Sub

    Public Sub Teste_Valida_numero_por_tipo()
        ' The request body is the number, then the type. The type is matched regardless of case,
        ' as "comanda" shows.
        Igual("1", Linha(Pedido("41Valida.txt", "4131" & vbLf & "MESA"), 1), "mesa")
        Igual("1", Linha(Pedido("41Valida.txt", "4131" & vbLf & "comanda"), 1), "comanda")
        ' Text, zero and a fraction written with a decimal comma are all rejected as invalid
        ' numbers before the type is looked at.
        Igual("Número inválido !", Linha(Pedido("41Valida.txt", "abc" & vbLf & "MESA"), 1), "texto")
        Igual("Número inválido !", Linha(Pedido("41Valida.txt", "0" & vbLf & "MESA"), 1), "zero")
        Igual("Número inválido !", Linha(Pedido("41Valida.txt", "4,5" & vbLf & "MESA"), 1), "fração")
        Igual("Tipo inválido !", Linha(Pedido("41Valida.txt", "4131" & vbLf & "XYZ"), 1), "tipo")
        ' Card 4132 has no Cartoes Gerados row, yet it passes here because the generation
        ' requirement is still off.
        Igual("1", Linha(Pedido("41Valida.txt", "4132" & vbLf & "CARTAO"), 1), "cartão sem exigir geração")
        SQL("DELETE FROM [Cartoes Gerados] WHERE [Cartão] IN (4132, 4133)")
        SQL("INSERT INTO [Cartoes Gerados] ([Cartão], [Nome Cliente]) VALUES (4133, 'ANA')")
        ' The flag lives on the shared UsarCLS object. It is reset in Finally so no later test
        ' inherits it if an assertion throws.
        UsarCLS.Config_Cartao_Necessario_Gerar_Cartoes = True
        Try
            ' Both spellings, with and without the tilde, are accepted as the card type. 4132 was
            ' deleted above and 4133 was inserted, so only 4133 counts as generated.
            Igual("Cartão não gerado !", Linha(Pedido("41Valida.txt", "4132" & vbLf & "CARTÃO"), 1), "cartão não gerado")
            Igual("1", Linha(Pedido("41Valida.txt", "4133" & vbLf & "CARTAO"), 1), "cartão gerado")
        Finally
            UsarCLS.Config_Cartao_Necessario_Gerar_Cartoes = False
        End Try
    End Sub

    Public Sub Teste_Status_trava_e_libera()
        ' The locks of both terminals are cleared first, so every step below starts from an
        ' unlocked number.
        SQL("DELETE FROM [Status Números] WHERE [Terminal] IN ('41', '42')")
        ' Each Status body holds the number, the terminal, E or L, and the type. E by 41 takes the
        ' lock, and 41 may take it again.
        Igual("1", Linha(Pedido("41Status.txt", "4141" & vbLf & "41" & vbLf & "E" & vbLf & "MESA"), 1), "trava")
        Igual("1", Linha(Pedido("41Status.txt", "4141" & vbLf & "41" & vbLf & "E" & vbLf & "MESA"), 1), "mesmo terminal")
        ' Terminal 42 is refused while 41 holds 4141. After 41 sends L, 42 gets the lock.
        Igual("0", Linha(Pedido("41Status.txt", "4141" & vbLf & "42" & vbLf & "E" & vbLf & "MESA"), 1), "outro terminal")
        Igual("1", Linha(Pedido("41Status.txt", "4141" & vbLf & "41" & vbLf & "L" & vbLf & "MESA"), 1), "libera")
        Igual("1", Linha(Pedido("41Status.txt", "4141" & vbLf & "42" & vbLf & "E" & vbLf & "MESA"), 1), "livre")
        ' The order comes from terminal 42, which now holds the lock on 4141, and names unknown
        ' product 41599 for table 4142. "42" padded to 15 fills the terminal and sector fields,
        ' then come the number (26), waiter 55 (13), product (13) and quantity.
        Igual("Produto 41599 invalido !", Linha(Pedido("42pedido.txt", "1" & vbLf & "MESA" & vbLf & "42".PadRight(15) & "4142".PadRight(26) & "55".PadRight(13) & "41599".PadRight(13) & "1"), 1), "pedido recusado")
        ' The refused order was for a different table. Terminal 41 can still lock 4141 again only
        ' because a refusal frees every lock the sending terminal holds.
        Igual("1", Linha(Pedido("41Status.txt", "4141" & vbLf & "41" & vbLf & "E" & vbLf & "MESA"), 1), "pedido recusado libera as travas do terminal")
    End Sub

    Public Sub Teste_Happyhour_recalcula_mesa_e_grupo()
        SQL("DELETE FROM [Movimentação] WHERE [Mesa] BETWEEN 4151 AND 4154")
        SQL("DELETE FROM [Mesas Agrupadas] WHERE [Mesa Principal] = 4152")
        SQL("DELETE FROM [Happy Hour] WHERE [Código Produto] = 41501")
        SQL("INSERT INTO [Mesas Agrupadas] ([Mesa Principal], [Mesa Agrupada]) VALUES (4152, 4153)")
        ' Product 41501 gets a 50 discount for store 1. The expected values below show it applied
        ' as half of quantity times price.
        SQL("INSERT INTO [Happy Hour] ([Loja], [Código Produto], [Desconto]) VALUES (1, 41501, 50)")
        ' Table 4151 has three rows: product 41501 twice, at 18:00 and at 20:00, and product 41502
        ' at 18:00. Tables 4152, 4153 and 4154 each hold one 41501 row. 4153 is grouped under
        ' 4152, and 4154 is in neither the request nor a group.
        Item(4151, 41501, "2", "10", 1, , , "18:00:00") : Item(4151, 41501, "1", "10", 2, , , "20:00:00") : Item(4151, 41502, "1", "10", 3, , , "18:00:00")
        Item(4152, 41501, "1", "8", 1, , , "18:30:00") : Item(4153, 41501, "1", "10", 1, , , "17:00:00") : Item(4154, 41501, "1", "10", 1, , , "18:00:00")
        ' The row outside the window is given a discount of 3 beforehand. Expecting 0 afterwards
        ' shows the request recalculates it rather than leaving old values.
        SQL("UPDATE [Movimentação] SET [Desconto] = 3 WHERE [Mesa] = 4151 AND [Contador Inteiros] = 2")
        UsarCLS.Config_Happy_Hour_Hora_Inicio = "17:00" : UsarCLS.Config_Happy_Hour_Hora_Fim = "19:00"
        Try
            ' The body lists 4151 and 4152. 4153 is only reached through its grouping under 4152.
            Igual("1", Linha(Pedido("41Happyhour.txt", "4151" & vbLf & "4152"), 1), "happy hour")
        Finally
            UsarCLS.Config_Happy_Hour_Hora_Inicio = "" : UsarCLS.Config_Happy_Hour_Hora_Fim = ""
        End Try
        ' Reads the stored discount of the row with a given table and counter.
        Dim D As Func(Of Integer, Integer, Double) = Function(M, C) CDbl(Valor("SELECT [Desconto] FROM [Movimentação] WHERE [Mesa] = " & M & " AND [Contador Inteiros] = " & C))
        ' 4151 counter 1: 2×10×50% = 10. Counter 2 is at 20:00, outside 17:00–19:00, so 0. Counter
        ' 3 is a product with no happy hour, so 0.
        Igual(10.0, D(4151, 1), "na hora") : Igual(0.0, D(4151, 2), "fora da hora") : Igual(0.0, D(4151, 3), "produto sem happy hour")
        ' 4152: 8×50% = 4. 4153 at 17:00 gets 5, so the start hour counts as inside the window.
        ' 4154 was not asked for and keeps 0.
        Igual(4.0, D(4152, 1), "grupo") : Igual(5.0, D(4153, 1), "agrupada") : Igual(0.0, D(4154, 1), "outra mesa")
        ' The hours were cleared in Finally, so the same request now removes the discount it
        ' granted before.
        Igual("1", Linha(Pedido("41Happyhour.txt", "4151" & vbLf & "4152"), 1), "sem horário")
        Igual(0.0, D(4151, 1), "sem horário, sem desconto")
    End Sub

    Public Sub Teste_Impresso_espera_imprime_e_registra()
        ' Only text appended after Antes is checked, because the CAIXA printer file keeps growing
        ' across tests and runs.
        Dim Arquivo As String = "C:/Ms/Comandas/Impressoras/CAIXA.txt"
        Dim Antes As Integer = If(IO.File.Exists(Arquivo), IO.File.ReadAllText(Arquivo).Length, 0)
        SQL("DELETE FROM [Espera] WHERE [Nome] IN ('MARIA 41', 'JOSE 41')")
        ' The body lines are the type, the control number (0 for a new ticket), the people count,
        ' the name, a fixed 7 and the reservation.
        Igual("1", Linha(Pedido("41Impresso.txt", "ESPERA" & vbLf & "0" & vbLf & "4" & vbLf & "MARIA 41" & vbLf & "7" & vbLf & "ANIVERSARIO"), 1), "senha nova")
        ' The control number the program assigned is read back from the recorded open Espera row.
        Dim Controle As String = CStr(Valor("SELECT [Nº Controle] FROM [Espera] WHERE [Nome] = 'MARIA 41' AND [Número Pessoas] = 4 AND [Reserva] = 'ANIVERSARIO' AND [Encerrado] = 0"))
        Dim Impresso As String = IO.File.ReadAllText(Arquivo).Substring(Antes)
        ' The control number is matched with spaces around it so it cannot be found inside a
        ' longer number on the printout.
        Igual(True, Impresso.Contains("SENHA DE ESPERA") And Impresso.Contains(" " & Controle & " ") And Impresso.Contains("MARIA 41") And Impresso.Contains("Pessoas: 4") And Impresso.Contains("ANIVERSARIO"), "impresso: " & Impresso)
        ' Sending the existing control number with empty fields reprints the ticket. It must not
        ' add a second row, and the appended text then holds "MARIA 41" twice.
        Igual("1", Linha(Pedido("41Impresso.txt", "ESPERA" & vbLf & Controle & vbLf & "" & vbLf & "" & vbLf & "7" & vbLf & ""), 1), "reimpressão")
        Igual(1, CInt(Valor("SELECT COUNT(*) FROM [Espera] WHERE [Nº Controle] = " & Controle)), "reimpressão não registra")
        Igual(2, System.Text.RegularExpressions.Regex.Matches(IO.File.ReadAllText(Arquivo).Substring(Antes), "MARIA 41").Count, "reimpresso")
        ' Zero people is refused with "0" and records nothing. A type other than ESPERA is refused
        ' as well.
        Igual("0", Linha(Pedido("41Impresso.txt", "ESPERA" & vbLf & "0" & vbLf & "0" & vbLf & "JOSE 41" & vbLf & "7" & vbLf & ""), 1), "sem pessoas")
        Igual(0, CInt(Valor("SELECT COUNT(*) FROM [Espera] WHERE [Nome] = 'JOSE 41'")), "sem pessoas não registra")
        Igual("0", Linha(Pedido("41Impresso.txt", "CONTA" & vbLf & "0" & vbLf & "4" & vbLf & "JOSE 41" & vbLf & "7"), 1), "outro tipo")
    End Sub

    Public Sub Teste_Registro_de_pocket_e_licenca()
        Dim Local As String = UsarCLS.ConexaoDadosLocal
        ' The body lines are the GUID 123456, the store, the collector number, "1" and the
        ' version. The answer's first line is returned.
        Dim Registro As Func(Of String, String, String) = Function(C, V) Linha(Pedido("41registro.txt", "123456" & vbLf & "LOJA 1" & vbLf & C & vbLf & "1" & vbLf & V & vbLf), 1)
        SQL("DELETE FROM [Coletores]", Local)
        ' With an empty local Coletores table, even collector 41 is refused for lack of a licence,
        ' and nothing is written.
        Igual("Licenca de pocket indisponivel", Registro("41", "1.0.0"), "sem pockets, sem licença")
        Igual(0, CInt(Valor("SELECT COUNT(*) FROM [Coletores]", Local)), "nada gravado")
        ' Once collector 41 exists with this GUID, registering it again succeeds and updates its
        ' stored version.
        SQL("INSERT INTO [Coletores] ([Coletor], [GUID], [Versão], [Pocket], [X64]) VALUES (41, '123456', '1.0.0', 1, 0)", Local)
        Igual("1", Registro("41", "1.0.1"), "pocket conhecido")
        Igual("1.0.1", CStr(Valor("SELECT [Versão] FROM [Coletores] WHERE [Coletor] = 41", Local)), "versão atualizada")
        ' A new collector, 42, is refused while 41 is registered, and no row is added for it.
        Igual("Maximo de coletores atingido.", Registro("42", "1.0.1"), "pocket novo")
        Igual(0, CInt(Valor("SELECT COUNT(*) FROM [Coletores] WHERE [Coletor] = 42", Local)), "pocket novo não gravado")
    End Sub

    Public Sub Teste_Direito_de_funcao()
        ' 9999 is deleted along with the test operators so the last assertion can show the request
        ' creates it.
        SQL("DELETE FROM [Funcionários] WHERE [Código Funcionário] IN (4191, 4192, 9999)")
        SQL("DELETE FROM [Funcionários Acesso] WHERE [Código Funcionário] IN (4191, 4192)")
        ' 4192 is a member of profile 4191. 4191 may view LANÇAMENTO and has Incluir but not
        ' Visualizar on CONFIGURAÇÃO.
        SQL("INSERT INTO [Funcionários] ([Código Funcionário], [Loja], [Nome Funcionário], [Senha], [Membro de Perfil]) VALUES (4191, 1, 'ANA', 'abc', 0)")
        SQL("INSERT INTO [Funcionários] ([Código Funcionário], [Loja], [Nome Funcionário], [Senha], [Membro de Perfil]) VALUES (4192, 1, 'RUI', 'xyz', 4191)")
        SQL("INSERT INTO [Funcionários Acesso] ([Código Funcionário], [Loja], [Formulário], [Visualizar]) VALUES (4191, 1, 'LANÇAMENTO', 1)")
        SQL("INSERT INTO [Funcionários Acesso] ([Código Funcionário], [Loja], [Formulário], [Visualizar], [Incluir]) VALUES (4191, 1, 'CONFIGURAÇÃO', 0, 1)")
        ' The body lines are the function type, the operator code, the password, a fixed "x" and
        ' the quantity.
        Dim F As Func(Of String, String, String, String, String) = Function(Tipo, Op, Senha, Qtde) Pedido("41Funcao.txt", Tipo & vbLf & Op & vbLf & Senha & vbLf & "x" & vbLf & Qtde & vbLf)
        UsarCLS.ConfigProprietarioLicenca = "DONO" : UsarCLS.ConfigNomeFantasia = "FANTASIA" : UsarCLS.ConfigEstado = "RJ"
        Try
            ' The type is sent without the cedilla and the password in upper case, yet both must
            ' match the stored 'LANÇAMENTO' and 'abc'.
            Dim R As String = F("LANCAMENTO", "4191", "ABC", "1")
            Igual("1", Linha(R, 1), "com direito") : Igual("DONO", Linha(R, 2), "proprietário") : Igual("FANTASIA", Linha(R, 3), "fantasia") : Igual("RJ", Linha(R, 4), "estado")
        Finally
            UsarCLS.ConfigProprietarioLicenca = Nothing : UsarCLS.ConfigNomeFantasia = Nothing : UsarCLS.ConfigEstado = Nothing
        End Try
        ' 4192 has no access rows of its own and passes through its profile, 4191.
        Igual("1", Linha(F("LANCAMENTO", "4192", "xyz", "1"), 1), "direito do perfil")
        Igual("0", Linha(F("LANCAMENTO", "4191", "abd", "1"), 1), "senha errada")
        ' The password 'abd' differs from 'abc' in one letter and is refused. A quantity of 0 is
        ' refused even with the right password.
        Igual("0", Linha(F("LANCAMENTO", "4191", "abc", "0"), 1), "quantidade zero")
        Igual("0", Linha(F("TRANSFERENCIA", "4191", "abc", "1"), 1), "sem direito")
        Igual("0", Linha(F("CONFIGURACAO", "4191", "abc", "1"), 1), "sem visualizar")
        Igual("0", Linha(F("LANCAMENTO", "4193", "abc", "1"), 1), "operador desconhecido")
        ' Operator 9999 is always refused, and after the request a USUARIO MASTER row is expected
        ' to exist for it.
        Igual("0", Linha(F("LANCAMENTO", "9999", "abc", "1"), 1), "master recusado")
        Igual("USUARIO MASTER", CStr(Valor("SELECT [Nome Funcionário] FROM [Funcionários] WHERE [Código Funcionário] = 9999")), "master registrado")
    End Sub

End Module
