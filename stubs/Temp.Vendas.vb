' TEMPORARY declarations (orders), replaced by the real members.
Namespace Global.ClassesSelleRioNet
    Partial Public Class ClasseFuncoesGerais
        Public Function VerificaVendaFracionada(ByVal a0 As Object) As Boolean
            Return False
        End Function
        Public Function ConsultaLimiteDisponivel(ByVal a0 As Object, ByVal a1 As Object, ByVal a2 As Object, ByVal a3 As Object, ByVal a4 As Object) As Boolean
            Return False
        End Function
        Public Function ConsultaSaldoDisponivel(ByVal a0 As Object, ByVal a1 As Object, ByVal a2 As Object, ByVal a3 As Object, ByVal a4 As Object, ByVal a5 As Object, ByVal a6 As Object, ByVal a7 As Object, ByVal a8 As Object, ByVal a9 As Object) As Boolean
            Return False
        End Function
        Public Function VendeProdutoMovimento(ByVal a0 As Object, ByVal a1 As Object, ByVal a2 As Object, ByVal a3 As Object, ByVal a4 As Object, ByVal a5 As Object, ByVal a6 As Object, ByVal a7 As Object, ByVal a8 As Object, ByVal a9 As Object, ByVal a10 As Object, ByVal a11 As Object, ByVal a12 As Object, ByVal a13 As Object, ByVal a14 As Object, ByVal a15 As Object, ByVal a16 As Object, ByVal a17 As Object, ByVal a18 As Object, ByVal a19 As Object, ByVal a20 As Object, ByVal a21 As Object, ByVal a22 As Object, ByVal a23 As Object, ByVal a24 As Object, ByVal a25 As Object, ByVal a26 As Object, ByVal a27 As Object, ByVal a28 As Object, ByVal a29 As Object, ByVal a30 As Object, ByVal a31 As Object, ByVal a32 As Object, ByVal a33 As Object, ByVal a34 As Object, ByVal a35 As Object, ByVal a36 As Object, ByVal a37 As Object, ByVal a38 As Object, ByVal a39 As Object, ByVal a40 As Object, ByVal a41 As Object, ByVal a42 As Object) As Boolean
            Return False
        End Function
        Public Function ProdutoCanceloF8(ByVal a0 As Object, ByVal a1 As Object) As Boolean
            Return False
        End Function
        Public Function ValidaImpressoBoqueta(ByVal a0 As Object, ByVal a1 As Object, ByVal a2 As Object, ByVal a3 As Object, ByVal a4 As Object, ByVal a5 As Object, ByVal a6 As Object) As Boolean
            Return False
        End Function
        Public Function ScreenViewImpresso(ByVal a0 As Object, ByVal a1 As Object, ByVal a2 As Object, ByVal a3 As Object, ByVal a4 As Object, ByVal a5 As Object, ByVal a6 As Object, ByVal a7 As Object, ByVal a8 As Object, ByVal a9 As Object, ByVal a10 As Object) As Boolean
            Return False
        End Function
        Public Function ImprimirPedidos(ByVal a0 As Object, ByVal a1 As Object, ByVal a2 As Object, ByVal a3 As Object, ByVal a4 As Object, ByVal a5 As Object, ByVal a6 As Object, ByVal a7 As Object, ByVal a8 As Object, ByVal a9 As Object, ByVal a10 As Object, ByVal a11 As Object, ByVal a12 As Object, ByVal a13 As Object, ByVal a14 As Object, ByVal a15 As Object) As Boolean
            Return False
        End Function
        Public Function EncerrarPedido(ByVal a0 As Object, ByVal a1 As Object, ByVal a2 As Object) As Boolean
            Return False
        End Function
        Public Function CalculaTX_SERVICO(ByVal a0 As Object, ByVal a1 As Object, ByVal a2 As Object) As Boolean
            Return False
        End Function
        Public Function NumeroContaInsert(ByVal a0 As Object, ByVal a1 As Object, ByVal a2 As Object, ByVal a3 As Object, ByVal a4 As Object, ByVal a5 As Object, ByVal a6 As Object, ByVal a7 As Object, ByVal a8 As Object, ByVal a9 As Object, ByVal a10 As Object, ByVal a11 As Object, ByVal a12 As Object, ByVal a13 As Object, ByVal a14 As Object, ByVal a15 As Object, ByVal a16 As Object, ByVal a17 As Object, ByVal a18 As Object, ByVal a19 As Object, ByVal a20 As Object, ByVal a21 As Object, ByVal a22 As Object, ByVal a23 As Object, ByVal a24 As Object, ByVal a25 As Object, ByVal a26 As Object, ByVal a27 As Object, ByVal a28 As Object, ByVal a29 As Object, ByVal a30 As Object, ByVal a31 As Object, ByVal a32 As Object) As Boolean
            Return False
        End Function
        Public Function GravaBancoGECF(ByVal a0 As Object, ByVal a1 As Object, ByVal a2 As Object, ByVal a3 As Object, ByVal a4 As Object, ByVal a5 As Object, ByVal a6 As Object, ByVal a7 As Object, ByVal a8 As Object, ByVal a9 As Object, ByVal a10 As Object, ByVal a11 As Object, ByVal a12 As Object, ByVal a13 As Object, ByVal a14 As Object, ByVal a15 As Object, ByVal a16 As Object, ByVal a17 As Object, ByVal a18 As Object, ByVal a19 As Object, ByVal a20 As Object, ByVal a21 As Object, ByVal a22 As Object, ByVal a23 As Object, ByVal a24 As Object, ByVal a25 As Object, ByVal a26 As Object, ByVal a27 As Object, ByVal a28 As Object, ByVal a29 As Object, ByVal a30 As Object, ByVal a31 As Object, ByVal a32 As Object, ByVal a33 As Object, ByVal a34 As Object) As Boolean
            Return False
        End Function
        Public Function CancelamentoPedidoImprime(ByVal a0 As Object, ByVal a1 As Object, ByVal a2 As Object, ByVal a3 As Object, ByVal a4 As Object, ByVal a5 As Object, ByVal a6 As Object, ByVal a7 As Object, ByVal a8 As Object, ByVal a9 As Object, ByVal a10 As Object, ByVal a11 As Object, ByVal a12 As Object, ByVal a13 As Object, ByVal a14 As Object) As Boolean
            Return False
        End Function
        Public Function VendaExcluiProduto(ByVal a0 As Object, ByVal a1 As Object, ByVal a2 As Object, ByVal a3 As Object, ByVal a4 As Object, ByVal a5 As Object, ByVal a6 As Object, ByVal a7 As Object, ByVal a8 As Object, ByVal a9 As Object, ByVal a10 As Object, ByVal a11 As Object, ByVal a12 As Object, ByVal a13 As Object, ByVal a14 As Object, ByVal a15 As Object, ByVal a16 As Object) As Boolean
            Return False
        End Function
        Public Function ValidaContadorMaximo(ByVal a0 As Object, ByVal a1 As Object) As String
            Return "0"
        End Function
        Public Function ConverteQTDE(ByVal a0 As Object, ByVal a1 As Object) As String
            Return a0
        End Function
        Public Function CalculaDIFF_CONSUMO(ByVal a0 As Object, ByVal a1 As Object, ByVal a2 As Object, ByVal a3 As Object, ByVal a4 As Object, ByVal a5 As Object, ByVal a6 As Object, ByVal a7 As Object, ByVal a8 As Object) As Double
            Return 0
        End Function
        Public Function VendaCalculoDesconto(ByVal a0 As Object, ByVal a1 As Object, ByVal a2 As Object, ByVal a3 As Object, ByVal a4 As Object, ByRef a5 As String) As Boolean
            Return False
        End Function
    End Class
End Namespace
