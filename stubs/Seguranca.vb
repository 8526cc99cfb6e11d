' Stand-in for the maker's licence classes (ClassesSelleRioNet.ClasseSegurancaInterna and
' SegurancaSelleRio.ClasseCriptografia), which are not available. It decodes nothing and yields
' no key: the program's licence check stays in force and stops the start with its own message.
Namespace Global.ClassesSelleRioNet

    Public Class ClasseSegurancaInterna

        Public Const ArquivoLicenca As String = "C:\Ms\SelleRioNet\Licenca.seg"

        ' Without a licence file: "". With one: an error text, since this stand-in can read none.
        Public Function VerificaSeguranca() As String
            Try
                Using fs As New IO.FileStream(ArquivoLicenca, IO.FileMode.Open, IO.FileAccess.Read)
                End Using
            Catch ex As Exception
                Return ""
            End Try
            Return "Erro ao ler o arquivo de licença !"
        End Function

        ' Plain stand-in: decodes and encodes nothing, returns the text as given.
        Public Function CriptografaSelleRio(ByVal Texto As String, ByVal Criptografar As Boolean) As String
            Return Texto
        End Function

    End Class

End Namespace

Namespace Global.SegurancaSelleRio

    Public Class ClasseCriptografia
        ' Stand-in: no disk serial can be read here.
        Public Function RetornaSerialHD() As String
            Return ""
        End Function
    End Class

End Namespace
