' TEMPORARY declarations (lookups), replaced by the real members.
Namespace Global.ClassesSelleRioNet
    Partial Public Class ClasseFuncoesGerais
        Public Function ValidaNumeroAberto(ByVal a0 As Object, ByVal a1 As Object) As Boolean
            Return False
        End Function
        Public Function ValidaNumeroFechado(ByVal a0 As Object, ByVal a1 As Object) As Boolean
            Return False
        End Function
        Public Function ValidaNumeroMC(ByVal a0 As Object, ByVal a1 As Object, ByVal a2 As Object) As Boolean
            Return False
        End Function
        Public Function ValidaStatusNumero(ByVal a0 As Object, ByVal a1 As Object, ByVal a2 As Object, ByVal a3 As Object, ByVal a4 As Object, ByVal a5 As Object) As Boolean
            Return False
        End Function
        Public Function StatusNumeroDelete(ByVal a0 As Object, ByVal a1 As Object, ByVal a2 As Object, ByVal a3 As Object, ByVal a4 As Object) As Boolean
            Return False
        End Function
        Public Function HappyCalculaDesconto(ByVal a0 As Object, ByVal a1 As Object, ByVal a2 As Object) As Boolean
            Return False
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
