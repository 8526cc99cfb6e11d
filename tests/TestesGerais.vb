' Start, window, Load and the requests that need no database.
Public Module TestesGerais

    Public Sub Teste_DataHora_e_GUID_respondidos_e_removidos()
        ' The datahora answer's first line must parse as a date. For GUID, the whole answer must
        ' parse as a GUID.
        Dim Resposta As String = Pedido("01datahora.txt", "x")
        Igual(True, IsDate(Linha(Resposta, 1)), "datahora")
        Resposta = Pedido("01GUID.txt", "x")
        Igual(True, Guid.TryParse(Resposta, New Guid), "GUID: " & Resposta)
    End Sub

    Public Sub Teste_Load_faz_pastas_le_espera_e_carrega_configuracao()
        IO.File.WriteAllText("C:/Ms/Comandas/Setores/Setor.ini", "[CONFIGURACOES GERAIS]" & vbLf & "AguardarInicializar=1" & vbLf)
        SQL("DELETE FROM [Configurações] WHERE [Nome] = 'Config_Limite_Homem'")
        SQL("INSERT INTO [Configurações] ([Nome], [Valor]) VALUES ('Config_Limite_Homem', '150')")
        ' Resp is deleted so its existence afterwards proves Load recreates it.
        IO.Directory.Delete("C:/Ms/Comandas/Resp", True)
        Dim Inicio As Date = Now
        Chama(Formulario(), "FRM_Adm_Load", Nothing, EventArgs.Empty)
        ' The flag is set back to 0 right after Load so later forms do not wait.
        IO.File.WriteAllText("C:/Ms/Comandas/Setores/Setor.ini", "[CONFIGURACOES GERAIS]" & vbLf & "AguardarInicializar=0" & vbLf)
        Igual(True, IO.Directory.Exists("C:/Ms/Comandas/Resp"), "pasta Resp")
        Igual(True, (Now - Inicio).TotalSeconds >= 1, "espera lida")
        Igual("150", UsarCLS.Config_Limite_Homem, "configuração carregada")
    End Sub

    Public Sub Teste_BotaoMinimizar_esconde()
        Dim F As Form = Formulario()
        F.Show()
        ' The field name BotaoMinizar is used as it stands. OnClick is protected, so the click is
        ' raised through reflection.
        Dim Botao As Button = Campo(F, "BotaoMinizar")
        GetType(Button).GetMethod("OnClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Botao, New Object() {EventArgs.Empty})
        Igual(False, F.Visible, "formulário escondido")
        ' Dispose frees the window this test showed.
        F.Dispose()
    End Sub

End Module
