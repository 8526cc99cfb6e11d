' TEMPORARY declarations (lookups), replaced by the real members. Minimal private stand-ins (issue 5's tests only):
' ValidaNumeroMC, ValidaNumeroFechado, ValidaStatusNumero/StatusNumeroDelete (in-memory locks), HappyCalculaDesconto.
Namespace Global.ClassesSelleRioNet
    Partial Public Class ClasseFuncoesGerais
        Public Function ValidaNumeroAberto(ByVal a0 As Object, ByVal a1 As Object) As Boolean
            Return False
        End Function
        Public Function ValidaNumeroFechado(ByVal a0 As Object, ByVal a1 As Object) As Boolean
            Return CDbl2(Tabela(a0, "SELECT COUNT(*) FROM [Movimentação] WHERE [Mesa] = @m AND [Situação] = 'MESA FECHADA' AND [Gerado] = 0", "@m", CLng(CDbl2(a1))).Rows(0)(0)) > 0
        End Function
        Public Function ValidaNumeroMC(ByVal a0 As Object, ByVal a1 As Object, ByVal a2 As Object) As Boolean
            If CDbl2(a0) > 0 Then Return True
            MENSAGEM_ERRO = "Número inválido !" : Return False
        End Function
        Private Shared Travas As New Dictionary(Of String, String)
        Public Function ValidaStatusNumero(ByVal a0 As Object, ByVal a1 As Object, ByVal a2 As Object, ByVal a3 As Object, ByVal a4 As Object, ByVal a5 As Object) As Boolean
            If Travas.ContainsKey(CStr(a1)) AndAlso Travas(CStr(a1)) <> CStr(CLng(a2)) Then Return False
            Travas(CStr(a1)) = CStr(CLng(a2)) : Return True
        End Function
        Public Function StatusNumeroDelete(ByVal a0 As Object, ByVal a1 As Object, ByVal a2 As Object, ByVal a3 As Object, ByVal a4 As Object) As Boolean
            For Each k As String In New List(Of String)(Travas.Keys)
                If Travas(k) = CStr(CLng(a2)) And (CStr(a1) = "0" Or k = CStr(a1)) Then Travas.Remove(k)
            Next
            Return True
        End Function
        Public Function HappyCalculaDesconto(ByVal a0 As Object, ByVal a1 As Object, ByVal a2 As Object) As Boolean
            Return True
        End Function
        Public Function HappyGroupProduto(ByVal a0 As Object, ByVal a1 As Object, ByVal a2 As Object) As Boolean
            Return False
        End Function
        Public Function PasswordEsperaPRT(ByVal a0 As Object, ByVal a1 As Object, ByVal a2 As Object, ByVal a3 As Object, ByVal a4 As Object, ByVal a5 As Object, ByVal a6 As Object, ByVal a7 As Object, ByVal a8 As Object) As Boolean
            Return False
        End Function
        Public Function UsuarioMasterInsert(ByVal a0 As Object) As Boolean
            Return False
        End Function
        Public Function RetornaMasterPassword(ByVal a0 As Object) As Boolean
            Return False
        End Function
        Public Function ChecaDireitoAcesso(ByVal a0 As Object, ByVal a1 As Object, ByVal a2 As Object, ByVal a3 As Object, ByVal a4 As Object, ByVal a5 As Object, ByVal a6 As Object) As Boolean
            Return False
        End Function
        Public Function ValidaNumeroAgrupada(ByVal a0 As Object, ByVal a1 As Object) As String
            Return ""
        End Function
    End Class
End Namespace
