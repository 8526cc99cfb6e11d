' Stand-in for the maker's Util library: the single-instance lock.
Namespace Global.Util

    Public Class File

        Private Shared Travas As New List(Of IO.FileStream)

        ' Locks the file for the life of this process; False while another process holds it.
        Public Shared Function tranca(ByVal Caminho As String) As Boolean
            Dim fs As IO.FileStream = Nothing
            Try
                fs = New IO.FileStream(Caminho, IO.FileMode.OpenOrCreate, IO.FileAccess.ReadWrite, IO.FileShare.ReadWrite)
                fs.Lock(0, 1)
                Travas.Add(fs)
                Return True
            Catch ex As Exception
                If fs IsNot Nothing Then fs.Dispose()
                Return False
            End Try
        End Function

    End Class

End Namespace
