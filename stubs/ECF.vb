' Stand-in for the fiscal printer (ECF) library BelriTiaECF: there is no fiscal device here. The G-ECF
' answers that it is active: its queue is the [Impressos GECF] table, which is always there.
Namespace Global.BelriTiaECF

    Public Class ClassesFiscais
        Public Function ValidaGECF(ByVal Mensagem As Boolean) As Boolean
            Return True
        End Function
    End Class

End Namespace
