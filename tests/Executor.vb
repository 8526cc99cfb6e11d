' Test runner: runs every Public Sub named Teste_* of the modules in this project, under the
' drive/ folder laid out by run.sh, behind the program's licence check (the form is made without
' its constructor). Ends with the line "N passed, N failed".
Imports System.Data.SqlClient
Imports System.Runtime.Serialization

Public Module Executor

    Public Function Main() As Integer
        Dim Passou, Falhou As Integer
        For Each Tipo As Type In GetType(Executor).Assembly.GetTypes()
            For Each Metodo As MethodInfo In Tipo.GetMethods(BindingFlags.Public Or BindingFlags.Static)
                If Not Metodo.Name.StartsWith("Teste_") Then Continue For
                Try
                    Metodo.Invoke(Nothing, Nothing)
                    Passou += 1
                    Console.WriteLine("PASS " & Metodo.Name)
                Catch ex As TargetInvocationException
                    Falhou += 1
                    Console.WriteLine("FAIL " & Metodo.Name & ": " & ex.InnerException.Message & vbNewLine & ex.InnerException.StackTrace)
                End Try
            Next
        Next
        Console.WriteLine(Passou & " passed, " & Falhou & " failed")
        Return If(Falhou = 0, 0, 1)
    End Function

    ' The program's form as Main makes it, less the constructor's licence check; its timer stopped.
    Public Function Formulario() As Form
        Dim Tipo As Type = GetType(Administrador_Comandas.FRM_Adm)
        Dim F As Form = CType(FormatterServices.GetUninitializedObject(Tipo), Form)
        GetType(Form).GetConstructor(Type.EmptyTypes).Invoke(F, Nothing)
        Chama(F, "InitializeComponent")
        CType(Campo(F, "Timer1"), Timer).Enabled = False
        Return F
    End Function

    Public Function Chama(ByVal Objeto As Object, ByVal Nome As String, ByVal ParamArray Argumentos() As Object) As Object
        Return Objeto.GetType().GetMethod(Nome, BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Objeto, Argumentos)
    End Function

    Public Function Campo(ByVal Objeto As Object, ByVal Nome As String) As Object
        Return Objeto.GetType().GetProperty(Nome, BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(Objeto)
    End Function

    ' The program's ClasseFuncoesGerais (Funcoes_ADM.UsarCLS).
    Public Function UsarCLS() As ClassesSelleRioNet.ClasseFuncoesGerais
        Return GetType(Administrador_Comandas.FRM_Adm).Assembly.GetType("Administrador_Comandas.Funcoes_ADM").GetField("UsarCLS").GetValue(Nothing)
    End Function

    ' Drops a request file for the pockets' folder, lets the form answer it as the timer does, returns the answer.
    Public Function Pedido(ByVal Nome As String, ByVal Texto As String) As String
        IO.File.WriteAllText("C:/Ms/Comandas/" & Nome, Texto)
        Chama(Formulario(), "Verifica_Solicitacoes")
        Igual(False, IO.File.Exists("C:/Ms/Comandas/" & Nome), "pedido removido")
        Return IO.File.ReadAllText("C:/Ms/Comandas/Resp/" & Nome)
    End Function

    ' Runs SQL on a connection of the program's settings (default ConexaoDados).
    Public Sub SQL(ByVal Comando As String, Optional ByVal Conexao As String = Nothing)
        Using CN As New SqlConnection(If(Conexao, UsarCLS.ConexaoDados)), CM As New SqlCommand(Comando, CN)
            CN.Open()
            CM.ExecuteNonQuery()
        End Using
    End Sub

    Public Function Valor(ByVal Comando As String, Optional ByVal Conexao As String = Nothing) As Object
        Using CN As New SqlConnection(If(Conexao, UsarCLS.ConexaoDados)), CM As New SqlCommand(Comando, CN)
            CN.Open()
            Return CM.ExecuteScalar()
        End Using
    End Function

    Public Sub Igual(ByVal Esperado As Object, ByVal Atual As Object, ByVal Mensagem As String)
        If Not Object.Equals(Esperado, Atual) Then Throw New Exception(Mensagem & ": esperado [" & CStr(Esperado) & "], obtido [" & CStr(Atual) & "]")
    End Sub

    Public Function Linha(ByVal Texto As String, ByVal N As Integer) As String
        Return Texto.Split(New String() {vbCrLf, vbLf}, StringSplitOptions.None)(N - 1)
    End Function

End Module
