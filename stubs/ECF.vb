' Stand-in for the fiscal printer (ECF) library BelriTiaECF: no fiscal device exists here,
' so the G-ECF is never active.
Namespace Global.BelriTiaECF

    Public Class ClassesFiscais
        Public Function ValidaGECF(ByVal Mensagem As Boolean) As Boolean
            Return False
        End Function
    End Class

End Namespace
