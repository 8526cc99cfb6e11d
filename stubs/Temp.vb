' TEMPORARY declarations (menu copy), replaced by the real members.
Namespace Global.ClassesSelleRioNet
    Partial Public Class ClasseFuncoesGerais
        Public Function linkedValida(ByVal a0 As Object, ByVal a1 As Object) As Boolean
            Return False
        End Function
    End Class
End Namespace
