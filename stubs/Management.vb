' Stand-in for WMI's System.Management (Win32_Share.Create), in place of Mono's, whose
' ManagementClass throws NotImplementedException. There is no WMI here: the share is not made,
' the call answers ReturnValue 0 so the program's Load goes on.
Namespace Global.System.Management

    Public Class ManagementPath
        Public ReadOnly Property ClassName As String
        Public Sub New(ByVal Caminho As String)
            ClassName = Caminho
        End Sub
    End Class

    Public Class ManagementBaseObject
        Implements IDisposable
        Private Valores As New Dictionary(Of String, Object)
        Default Public Property Item(ByVal Nome As String) As Object
            Get
                Dim v As Object = Nothing
                Valores.TryGetValue(Nome, v)
                Return v
            End Get
            Set(ByVal value As Object)
                Valores(Nome) = value
            End Set
        End Property
        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Public Class ManagementClass
        Inherits ManagementBaseObject
        Public ReadOnly Property Path As ManagementPath
        Public Sub New(ByVal Escopo As Object, ByVal Caminho As ManagementPath, ByVal Opcoes As Object)
            Path = Caminho
        End Sub
        Public Function GetMethodParameters(ByVal Metodo As String) As ManagementBaseObject
            Return New ManagementBaseObject
        End Function
        Public Function InvokeMethod(ByVal Metodo As String, ByVal Parametros As ManagementBaseObject, ByVal Opcoes As Object) As ManagementBaseObject
            Dim r As New ManagementBaseObject
            r("ReturnValue") = 0
            Return r
        End Function
    End Class

End Namespace
