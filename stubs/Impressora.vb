' Stand-in for the printers (devices that are not here): each print appends the text it would put
' on paper to the file C:\Ms\Comandas\Impressoras\<printer name>.txt, so a run can read what was printed.
Namespace Global.ClassesSelleRioNet

    Public Class Impressora

        Public Const Pasta As String = "C:/Ms/Comandas/Impressoras"

        ' Prints Texto on the printer named Nome; False when it can't be printed.
        Public Shared Function Imprime(ByVal Nome As String, ByVal Texto As String) As Boolean
            If Trim(Nome) = "" Then Return False
            Try
                IO.Directory.CreateDirectory(Pasta)
                IO.File.AppendAllText(Pasta & "/" & Trim(Nome) & ".txt", Texto & vbNewLine & "----------------------------------------" & vbNewLine)
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

    End Class

End Namespace
