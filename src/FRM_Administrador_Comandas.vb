Imports System
Imports System.Threading
Imports System.IO
Imports System.Data
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.Drawing
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports Administrador_Comandas.Funcoes_ADM
Imports System.Management


Partial Public Class FRM_Adm
    Inherits System.Windows.Forms.Form

#Region " Código gerado pelo Windows Form Designer "
    ''' <summary>
    ''' Entry point of the application. STAThread is required for Windows Forms. Application.Run
    ''' shows this form and blocks on its message loop until Application.Exit runs or End stops the
    ''' process.
    ''' </summary>
    <STAThread()> _
    Public Shared Sub Main()
        Application.Run(New FRM_Adm)
    End Sub
    ''' <summary>
    ''' Created in Initializenotifyicon, which the constructor calls only after every start-up check
    ''' passes. The Closing handler and Finaliza hide it so the tray icon does not linger after
    ''' exit.
    ''' </summary>
    Private WithEvents NotifyIcon As System.Windows.Forms.NotifyIcon
    ''' <summary>
    ''' This field initializer runs before the constructor body, so Comandas.ico must sit next to
    ''' the executable. If the file is missing, building the form fails before any licence check
    ''' runs.
    ''' </summary>
    Private mComandasIcon As System.Drawing.Icon = New System.Drawing.Icon(System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location) & "\Comandas.ico")
    ''' <summary>
    ''' Three slots, indices 0 to 2, for the tray menu: Exibir, a separator and Fechar, filled by
    ''' Initializenotifyicon in that order.
    ''' </summary>
    Private mMenuItems(2) As MenuItem
    ''' <summary>
    ''' Runs three start-up gates in order: the licence file, a single-instance lock and a non-zero
    ''' pocket licence. Any failure stops the process with End, so the form never appears and the
    ''' timer never polls the request folder.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'Chamada requerida pelo Windows Form Designer.
        InitializeComponent()

        'Adicione qualquer inicialização depois da chamada InitializeComponent()
        Dim Licenca As String
        ' VerificaSeguranca returns either the licence text or a diagnostic string. An empty
        ' result means no file was found, and a result starting with "Erro" is shown to the user
        ' as it stands.
        Dim cs As New ClassesSelleRioNet.ClasseSegurancaInterna

        ' Only a string that is neither empty nor starts with "Erro" reaches AtribuiLicencas
        ' below.
        Licenca = cs.VerificaSeguranca()

        ' An empty licence string is treated as a missing licence file. Application.Exit is
        ' followed by End so the process stops at once rather than going on to Application.Run.
        If Licenca = "" Then
            MsgBox("Arquivo de Licença não encontrado!", MsgBoxStyle.Critical, "Licença")
            ' End terminates the process immediately, so nothing after it in this block takes
            ' effect.
            Application.Exit()
            End
            Exit Sub
        ElseIf Mid(Licenca, 1, 4) = "Erro" Then
            ' The error text from VerificaSeguranca is itself the message body. For example, a
            ' result beginning "Erro" is displayed whole with the "Licença" title.
            MsgBox(Licenca, MsgBoxStyle.Critical, "Licença")
            Application.Exit()
            End
            Exit Sub
        Else
            ' AtribuiLicencas loads the licence values, including Licenca_Pocket, which is checked
            ' further down. When it returns False, the process ends here without any message from
            ' this code.
            If Not AtribuiLicencas(Licenca, False) Then
                End
            End If
        End If
        'VERIFICA SE ESTA SENDO UTILIZADO --------------------
        If Not Util.File.tranca("c:\ms\sellerionet\Administrador Comandas.txt") Then
            ' Util.File.tranca on the marker file returned False, which this code treats as
            ' another running instance. The message is shown under the paf_nome title and the
            ' process ends.
            MsgBox("Outra instância do aplicativo [Administrador Comandas] está em execução !", MsgBoxStyle.Exclamation, UsarCLS.paf_nome)
            End
            Exit Sub
        End If
        'Licenca de Pocket -------------------
        If UsarCLS.CDblMister(CStr(Licenca_Pocket)) = 0 Then
            ' Licenca_Pocket, set during licence loading, is converted with CDblMister. A value of
            ' zero stops start-up. The registro request later compares the number of registered
            ' collectors against this same value.
            MsgBox("Licença de pocket não econtrada!", MsgBoxStyle.Exclamation, "Pocket")
            End
        End If

        ' The tray icon is created last, so it only exists once every gate has passed.
        Call Initializenotifyicon()
    End Sub
#End Region


#Region " Outras Rotinas do Windows Form Designer "
    ''' <summary>
    ''' Prepares the machine for request handling: it refreshes the version, creates the folder
    ''' tree, optionally waits, shares the request folder and loads configuration. Any exception is
    ''' shown and logged through MontaMsgErro and MontaInsertErro, and the form still opens.
    ''' </summary>
    Private Sub FRM_Adm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' Runs before the folders are created, so it cannot depend on C:\Ms\Comandas existing
            ' yet.
            Call UsarCLS.AtualizaVersao(False)

            ' C:\Ms\Comandas is the inbox that Verifica_Solicitacoes scans for *.txt requests.
            ' Resp receives the replies and Setores holds the Setor*.ini files. Forward slashes in
            ' CreateDirectory are accepted by .NET as separators.
            If Not Directory.Exists("C:\Ms\Comandas") Then
                Directory.CreateDirectory("C:/Ms/Comandas")
            End If

            ' Replies are written here under the same file name as their request, so this folder
            ' must exist before the first tick.
            If Not Directory.Exists("C:\Ms\Comandas\Resp") Then
                Directory.CreateDirectory("C:/Ms/Comandas/Resp")
            End If

            ' Setor.ini in this folder is read just below, and each Setor<n>.ini is passed to the
            ' print routines by GravaPedido, DeletaProduto and ContaImprimeADM.
            If Not Directory.Exists("C:\Ms\Comandas\Setores") Then
                Directory.CreateDirectory("C:/Ms/Comandas/Setores")
            End If

            ' The optional start-up delay has its own Try, so a bad value only skips the wait and
            ' does not abort the rest of Load.
            Try
                ' Reads AguardarInicializar, in seconds, with "0" as the default. For example, 5
                ' gives Sleep(5000), which freezes the UI thread for five seconds before the share
                ' is created. A non-numeric value makes CInt throw, and the empty Catch means no
                ' delay.
                Dim Aguardar As Integer = CInt(UsarCLS.LeDadoArquivoIni("CONFIGURACOES GERAIS", "AguardarInicializar", "0", "C:\Ms\Comandas\Setores\Setor.ini"))

                If Aguardar > 0 Then
                    System.Threading.Thread.Sleep(1000 * Aguardar)
                End If
            Catch ex As Exception

            End Try

            ' Publishes C:\Ms\Comandas as the network share "Comandas", so devices can drop
            ' request files and read replies from Resp. This runs on every start. The WMI return
            ' code is not inspected, so a share that already exists does not stop Load.
            Compartilha("C:\Ms\Comandas", "Comandas")

            UsarCLS.rodandoGereciador()

            UsarCLS.ConfiguracaoMrCHEF(False)

        Catch ex As Exception
            UsarCLS.MontaMsgErro(ex.Message, True)
            UsarCLS.MontaInsertErro(ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Handler of the tray menu's Fechar item. It goes through Finaliza, so the user still has to
    ''' confirm the exit.
    ''' </summary>
    Private Sub ExitSelect(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Call Finaliza()
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Builds the tray icon and its context menu. It must run after InitializeComponent and before
    ''' the form is hidden, because the tray menu's Exibir item is the only way shown here to bring
    ''' a hidden form back.
    ''' </summary>
    Public Sub Initializenotifyicon()
        NotifyIcon = New System.Windows.Forms.NotifyIcon()
        NotifyIcon.Icon = mComandasIcon
        NotifyIcon.Text = "Gerenciador de Comandas - SelleRio.net"

        ' Visible must be True or the icon never appears in the notification area.
        NotifyIcon.Visible = True

        ' Create a menu and menu items for the notify icon.
        mMenuItems(0) = New MenuItem("&Exibir", AddressOf ShowFormSelect)
        ' Marks Exibir as the menu's default item, which Windows Forms draws in bold.
        mMenuItems(0).DefaultItem = True
        ' A MenuItem whose caption is "-" is rendered by Windows Forms as a separator line.
        mMenuItems(1) = New MenuItem("-")
        mMenuItems(2) = New MenuItem("&Fechar", AddressOf ExitSelect)

        ' The ContextMenu takes all three items from mMenuItems, so the array must be fully filled
        ' before this line.
        Dim mnu As ContextMenu = New ContextMenu(mMenuItems)
        NotifyIcon.ContextMenu = mnu
    End Sub
    ''' <summary>
    ''' Reverses BotaoMinizar_Click: Show makes the window visible again, then Normal restores it
    ''' from the minimized state set there.
    ''' </summary>
    Private Sub ShowFormSelect(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.Show()
        Me.WindowState = System.Windows.Forms.FormWindowState.Normal
    End Sub
    ''' <summary>
    ''' Creates a Windows share through WMI by calling the static Create method of the Win32_Share
    ''' class. Its result is left in outParams and never read, so a failed or duplicate share goes
    ''' unnoticed here. Exceptions raised by WMI reach the caller, which in Load is the outer Catch.
    ''' </summary>
    Public Sub Compartilha(ByVal Caminho As String, ByVal NomeCompartilhamento As String)

        ' A ManagementPath holding only the class name targets Win32_Share in the default WMI
        ' namespace of the local machine.
        Dim path As ManagementPath = New ManagementPath("Win32_Share")
        Dim tipo As ManagementClass = New ManagementClass(Nothing, path, Nothing)

        ' GetMethodParameters returns an empty parameter object shaped for Create, which is then
        ' filled field by field.
        Dim inParams As ManagementBaseObject = tipo.GetMethodParameters("Create")
        Dim outParams As ManagementBaseObject

        inParams("Path") = Caminho
        inParams("Name") = NomeCompartilhamento
        ' [ 0 = DiskDrive
        '   1 = PrintQueue
        '   2 = Device
        '   3 = IPC
        ' ]
        inParams("Type") = 0
        ' No maximum means the share has no limit on concurrent connections, and no description is
        ' set.
        inParams("MaximumAllowed") = Nothing
        inParams("Description") = Nothing

        ' Create is a static method, so it is invoked on the class object rather than on an
        ' instance.
        outParams = tipo.InvokeMethod("Create", inParams, Nothing)

        ' Each WMI wrapper is disposed once the call has completed. outParams is disposed without
        ' its ReturnValue ever being read.
        inParams.Dispose()
        inParams = Nothing

        outParams.Dispose()
        outParams = Nothing

        tipo.Dispose()
        tipo = Nothing

        path = Nothing

    End Sub
#End Region
    ''' <summary>
    ''' Polling cycle. The timer is switched off while a batch runs, so no tick fires mid-batch. It
    ''' is switched back on both after success and after an exception, so polling continues after an
    ''' error. A failed local security check ends the whole process.
    ''' </summary>
    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        Try
            Timer1.Enabled = False

            ' Verifica_Seguranca_Local is checked on every tick before any request is touched. A
            ' False result stops the application.
            If Not Verifica_Seguranca_Local() Then
                End
                Exit Sub
            End If

            ' Runs on the UI thread, so long requests such as Comando (no timeout) or Cardapio
            ' (table copies) keep the form unresponsive until they finish.
            Call Verifica_Solicitacoes()

            ' Skipped if Verifica_Solicitacoes throws, but the Catch below re-enables the timer.
            Timer1.Enabled = True
        Catch ex As Exception
            Timer1.Enabled = True
        End Try
    End Sub
    ''' <summary>
    ''' Handles every *.txt request in C:\Ms\Comandas. A substring of the file name picks the
    ''' handler, the handler builds RESPOSTA, the reply is written to Resp under the same name, and
    ''' the request is deleted. Most replies start with "1" for success or "0" or an error text,
    ''' followed by data lines and a footer with the licence owner and trade name.
    ''' </summary>
    Private Sub Verifica_Solicitacoes()
        Dim di As New IO.DirectoryInfo("C:\Ms\Comandas\")
        Dim fi As IO.FileInfo

        ' The list view is rebuilt for display only. Processing uses a second GetFiles call, so a
        ' file that arrives between the two scans is handled without ever being listed.
        ListView1.Items.Clear()

        For Each fi In di.GetFiles("*.txt")
            ' Image index 0 of the list view's image list is used for every entry.
            Dim lvItem As New ListViewItem(fi.Name, 0)
            ListView1.Items.Add(lvItem)
        Next

        Dim RESPOSTA As String = ""
        Dim TextoArquivo As String = ""

        ' GetFiles takes a snapshot, so files created during the loop wait for the next tick.
        For Each fi In di.GetFiles("*.txt")

            ' RESPOSTA is reset for each file, since several branches append to it with &=.
            RESPOSTA = ""
            ' MensagemErro is shared state. GravaPedido, DeletaProduto, ContaImprimeADM and
            ' CopiaBD write to it, and their branches use it as the reply. Clearing it here stops
            ' one request's error from leaking into the next.
            MensagemErro = ""

            ' When ValidaArquivoLiberado returns False, the request is neither read nor deleted,
            ' so it is tried again on a later tick.
            If Not ValidaArquivoLiberado("C:\Ms\Comandas\", fi.Name, "ren.txt") Then Continue For

            ' The whole request is read once. The ReadLine function below then picks lines by
            ' 1-based index from this text.
            TextoArquivo = UsarCLS.LeArquivoTexto("C:\Ms\Comandas\" & fi.Name, False)

            ' Branch order matters. InStr returns the first match in this ElseIf chain, so a name
            ' containing both "Status" and "Conta" is handled as Status. Names matching none of
            ' the keys go to the permission check in the final Else.
            If InStr(fi.Name, "Nome") > 0 Then

                ' Every branch first removes any old reply with the same name, so a client polling
                ' Resp never reads a stale answer. Failures are ignored.
                Try
                    If IO.File.Exists("C:\Ms\Comandas\Resp\" & fi.Name) Then
                        Kill("C:\Ms\Comandas\Resp\" & fi.Name)
                    End If
                Catch ex As Exception

                End Try

                If Not UsarCLS.ProcuraCampoBD1("Nome Cliente", UsarCLS.ConexaoDados, "SELECT [Nome Cliente] FROM [Cartoes Gerados] WHERE [Cartão] = " & crtNumero(ReadLine(TextoArquivo, 1)), False) Then
                    RESPOSTA = "0" & vbNewLine
                    RESPOSTA &= "Erro ao procurar nome"
                ElseIf Trim(UsarCLS.Retorno1) = "" Then
                    RESPOSTA = "0" & vbNewLine
                    RESPOSTA &= "Nome não encontrado"
                Else
                    RESPOSTA = "1" & vbNewLine
                    RESPOSTA &= UsarCLS.Retorno1
                End If

            ElseIf InStr(fi.Name, "Impresso") > 0 Then

                Try
                    If IO.File.Exists("C:\Ms\Comandas\Resp\" & fi.Name) Then
                        Kill("C:\Ms\Comandas\Resp\" & fi.Name)
                    End If
                Catch ex As Exception

                End Try

                Dim Pocket As String = Trim(ReadLine(TextoArquivo, 1))

                If Pocket = "ESPERA" Then
                    If Not UsarCLS.PasswordEsperaPRT(UsarCLS.ConexaoDados, Trim(ReadLine(TextoArquivo, 2)), Trim(ReadLine(TextoArquivo, 3)), "CAIXA", "Pk:" & Trim(ReadLine(TextoArquivo, 5)), Trim(ReadLine(TextoArquivo, 4)), Trim(ReadLine(TextoArquivo, 5)), UsarCLS.Config_Perifericos_Modelo_ECF, Trim(ReadLine(TextoArquivo, 6))) Then
                        RESPOSTA = "0"
                    Else
                        RESPOSTA = "1"
                    End If
                Else
                    RESPOSTA = "0"
                End If

            ElseIf InStr(fi.Name, "Espera") > 0 Then

                Try
                    If IO.File.Exists("C:\Ms\Comandas\Resp\" & fi.Name) Then
                        Kill("C:\Ms\Comandas\Resp\" & fi.Name)
                    End If
                Catch ex As Exception

                End Try

                ' Espera request: lists open waiting-list entries. Any exception becomes a "0"
                ' reply carrying the exception message.
                Try
                    Dim Ds As New DataSet
                    Dim I As Integer

                    ' Selects entries with no end date that are not closed. Minuto is the number
                    ' of whole minutes since [Data Operação], computed by SQL Server with
                    ' DATEDIFF.
                    Ds = UsarCLS.RetornaDataSet(UsarCLS.ConexaoDados, "SELECT [Nº Controle], [Número Pessoas], DATEDIFF(MINUTE, [Data Operação], GETDATE()) 'Minuto', [Reserva] FROM [Espera] WHERE [Data Fim] IS NULL AND [Encerrado] = 0 ORDER BY [Nº Controle], [Data Operação]", False)

                    For I = 0 To Ds.Tables(0).Rows.Count - 1
                        ' A row with NULL in any of the four columns is left out of the reply, but
                        ' it still counts in the loop index used for the header below.
                        If Not IsDBNull(Ds.Tables(0).Rows(I).Item("Nº Controle")) And _
                                       Not IsDBNull(Ds.Tables(0).Rows(I).Item("Número Pessoas")) And _
                                       Not IsDBNull(Ds.Tables(0).Rows(I).Item("Minuto")) And _
                                       Not IsDBNull(Ds.Tables(0).Rows(I).Item("Reserva")) Then

                            ' Each row is built from fixed-width fields of 8, 8, 8 and 100
                            ' characters, in the order control number, people, minutes,
                            ' reservation, and ends with qln.
                            RESPOSTA &= UsarCLS.Formata_Texto_Fixo(CStr(Ds.Tables(0).Rows(I).Item("Nº Controle")), 8, 1)
                            RESPOSTA &= UsarCLS.Formata_Texto_Fixo(CStr(Ds.Tables(0).Rows(I).Item("Número Pessoas")), 8, 1)
                            RESPOSTA &= UsarCLS.Formata_Texto_Fixo(CStr(Ds.Tables(0).Rows(I).Item("Minuto")), 8, 1)
                            RESPOSTA &= UsarCLS.Formata_Texto_Fixo(CStr(Ds.Tables(0).Rows(I).Item("Reserva")), 100, 1)

                            RESPOSTA &= UsarCLS.qln

                        End If
                    Next

                    Try
                        ' Disposing the DataSet is wrapped separately, so a failure here cannot
                        ' replace an already built reply with an error.
                        Ds.Dispose()

                    Catch ex As Exception

                    End Try

                    RESPOSTA = "1" & UsarCLS.qln & (I + 2) & UsarCLS.qln & RESPOSTA

                Catch ex As Exception
                    ' Any rows built before the exception are kept after the message.
                    RESPOSTA = "0" & UsarCLS.qln & ex.Message & UsarCLS.qln & RESPOSTA
                End Try

            ElseIf InStr(fi.Name, "Retorno") > 0 Then

                Try
                    If IO.File.Exists("C:\Ms\Comandas\Resp\" & fi.Name) Then
                        Kill("C:\Ms\Comandas\Resp\" & fi.Name)
                    End If
                Catch ex As Exception

                End Try

                Dim Campo As String = Trim(ReadLine(TextoArquivo, 1))
                Dim Consulta As String = Trim(ReadLine(TextoArquivo, 2))

                If Not UsarCLS.ProcuraCampoBD1(Campo, UsarCLS.ConexaoDados, Consulta, False) Then
                    RESPOSTA = "0"
                Else
                    RESPOSTA = "1" & UsarCLS.qln
                    RESPOSTA &= UsarCLS.Retorno1
                End If

            ElseIf InStr(fi.Name, "Status") > 0 Then

                Try
                    If IO.File.Exists("C:\Ms\Comandas\Resp\" & fi.Name) Then
                        Kill("C:\Ms\Comandas\Resp\" & fi.Name)
                    End If
                Catch ex As Exception

                End Try

                If UCase(Trim(ReadLine(TextoArquivo, 3))) <> "E" Then
                    If Not UsarCLS.StatusNumeroDelete(UsarCLS.ConexaoDados, Trim(ReadLine(TextoArquivo, 1)), Trim(ReadLine(TextoArquivo, 2)), Trim(ReadLine(TextoArquivo, 4)), False) Then
                        RESPOSTA = "0"
                    Else
                        RESPOSTA = "1"
                    End If
                Else
                    If Not UsarCLS.ValidaStatusNumero(UsarCLS.ConexaoDados, Trim(ReadLine(TextoArquivo, 1)), Trim(ReadLine(TextoArquivo, 2)), Trim(ReadLine(TextoArquivo, 4)), False, False) Then
                        RESPOSTA = "0"
                    Else
                        RESPOSTA = "1"
                    End If
                End If

            ElseIf InStr(fi.Name, "Happyhour") > 0 Then
                Try
                    If IO.File.Exists("C:\Ms\Comandas\Resp\" & fi.Name) Then
                        Kill("C:\Ms\Comandas\Resp\" & fi.Name)
                    End If
                Catch ex As Exception

                End Try

                Dim texto_numero As String = Trim(ReadLine(TextoArquivo, 1))
                Dim texto_grupo As String = Trim(ReadLine(TextoArquivo, 2))

                If Not UsarCLS.HappyCalculaDesconto(UsarCLS.ConexaoDados, texto_numero, UsarCLS.ConfigLoja) Then
                    RESPOSTA = "0"
                ElseIf Not UsarCLS.HappyGroupProduto(UsarCLS.ConexaoDados, texto_grupo, UsarCLS.ConfigLoja) Then
                    RESPOSTA = "0"
                ElseIf Not UsarCLS.HappyCalculaDesconto(UsarCLS.ConexaoDados, texto_grupo, UsarCLS.ConfigLoja) Then
                    RESPOSTA = "0"
                Else
                    RESPOSTA = "1"
                End If
            ElseIf InStr(fi.Name, "Comando") > 0 Then

                Try
                    If IO.File.Exists("C:\Ms\Comandas\Resp\" & fi.Name) Then
                        Kill("C:\Ms\Comandas\Resp\" & fi.Name)
                    End If
                Catch ex As Exception

                End Try

                Dim texto_comando As String = Trim(ReadLine(TextoArquivo, 1))


                Try

                    Dim CN As SqlConnection
                    CN = New SqlConnection(UsarCLS.ConexaoDados)
                    Dim CM As SqlCommand
                    CM = New SqlCommand(texto_comando, CN)
                    CM.CommandTimeout = 0
                    Try
                        CM.Connection.Open()
                        CM.ExecuteNonQuery()
                    Finally
                        CM.Dispose()
                        CN.Dispose()
                    End Try

                    RESPOSTA = "1"
                Catch ex As Exception
                    RESPOSTA = "0" & UsarCLS.qln
                    RESPOSTA &= ex.Message
                End Try

            ElseIf InStr(fi.Name, "Aberto") > 0 Then

                Try
                    If IO.File.Exists("C:\Ms\Comandas\Resp\" & fi.Name) Then
                        Kill("C:\Ms\Comandas\Resp\" & fi.Name)
                    End If
                Catch ex As Exception

                End Try

                ' Aberto request: success needs ValidaNumeroAberto to pass and Retorno1 to be
                ' numerically non-zero. The reply then carries Retorno1 and Retorno2 on separate
                ' lines.
                If Not UsarCLS.ValidaNumeroAberto(UsarCLS.ConexaoDados, ReadLine(TextoArquivo, 1)) Then
                    RESPOSTA = "0"
                ElseIf UsarCLS.CDbl2(UsarCLS.Retorno1) = 0 Then
                    RESPOSTA = "0"
                Else
                    RESPOSTA = "1" & UsarCLS.qln
                    RESPOSTA &= UsarCLS.Retorno1 & UsarCLS.qln
                    RESPOSTA &= UsarCLS.Retorno2
                End If

            ElseIf InStr(fi.Name, "Mapa") > 0 Then

                Try
                    If IO.File.Exists("C:\Ms\Comandas\Resp\" & fi.Name) Then
                        Kill("C:\Ms\Comandas\Resp\" & fi.Name)
                    End If
                Catch ex As Exception

                End Try

                ' Mapa request: lists tables with their situation. DISTINCT applies to the whole
                ' select list despite the parentheses, so a table with two different [Situação]
                ' values appears twice.
                Dim str As String = ""

                Try
                    str &= "SELECT "
                    str &= "    DISTINCT([Mesa]), [Situação] "
                    str &= "FROM "
                    str &= "    [Movimentação] "
                    str &= "WHERE "
                    ' Only positive table numbers whose movement rows have [Encerrado] = 1 and
                    ' [Gerado] = 0 are listed.
                    str &= "    [Mesa] IS NOT NULL AND [Mesa]  > 0 AND [Encerrado] = 1 AND [Gerado] = 0 "
                    str &= "ORDER BY "
                    str &= "    [Mesa]"

                    Dim Ds As New DataSet
                    Dim I As Integer

                    Ds = UsarCLS.RetornaDataSet(UsarCLS.ConexaoDados, str, False)

                    For I = 0 To Ds.Tables(0).Rows.Count - 1
                        If Not IsDBNull(Ds.Tables(0).Rows(I).Item("Mesa")) And _
                                       Not IsDBNull(Ds.Tables(0).Rows(I).Item("Situação")) Then
                            ' Fixed widths of 16 characters for the table and 20 for the
                            ' situation. The header built afterwards follows the same row count +
                            ' 2 rule as Espera.
                            RESPOSTA &= UsarCLS.Formata_Texto_Fixo(CStr(Ds.Tables(0).Rows(I).Item("Mesa")), 16, 1)
                            RESPOSTA &= UsarCLS.Formata_Texto_Fixo(CStr(Ds.Tables(0).Rows(I).Item("Situação")), 20, 1)
                            RESPOSTA &= UsarCLS.qln
                        End If
                    Next

                    Try
                        Ds.Dispose()

                    Catch ex As Exception

                    End Try

                    RESPOSTA = "1" & UsarCLS.qln & (I + 2) & UsarCLS.qln & RESPOSTA

                Catch ex As Exception
                    RESPOSTA = "0" & UsarCLS.qln & ex.Message & UsarCLS.qln & RESPOSTA
                End Try

            ElseIf InStr(fi.Name, "Valida") > 0 Then

                Try
                    If IO.File.Exists("C:\Ms\Comandas\Resp\" & fi.Name) Then
                        Kill("C:\Ms\Comandas\Resp\" & fi.Name)
                    End If
                Catch ex As Exception

                End Try

                ' Valida request: on failure the reply's first line is the MENSAGEM_ERRO text
                ' itself rather than "0", so the client receives the reason directly.
                If Not UsarCLS.ValidaNumeroMC(Trim(ReadLine(TextoArquivo, 1)), False, Trim(ReadLine(TextoArquivo, 2))) Then
                    RESPOSTA = UsarCLS.MENSAGEM_ERRO
                Else
                    RESPOSTA = "1"
                End If

            ElseIf InStr(fi.Name, "Fechado") > 0 Then

                Try
                    If IO.File.Exists("C:\Ms\Comandas\Resp\" & fi.Name) Then
                        Kill("C:\Ms\Comandas\Resp\" & fi.Name)
                    End If
                Catch ex As Exception

                End Try

                ' Fechado request: "1" means ValidaNumeroFechado returned True. GravaPedido reads
                ' that same True result as "Conta Fechada !".
                If Not UsarCLS.ValidaNumeroFechado(UsarCLS.ConexaoDados, ReadLine(TextoArquivo, 1)) Then
                    RESPOSTA = "0"
                Else
                    RESPOSTA = "1"
                End If

            ElseIf InStr(fi.Name, "Agrupado") > 0 Then

                Try
                    If IO.File.Exists("C:\Ms\Comandas\Resp\" & fi.Name) Then
                        Kill("C:\Ms\Comandas\Resp\" & fi.Name)
                    End If
                Catch ex As Exception

                End Try

                ' Agrupado request: a non-empty result sends back Retorno1, the number GravaPedido
                ' substitutes for a grouped number. On an empty result RESPOSTA stays "", so the
                ' reply starts with the footer's leading newline.
                If UsarCLS.ValidaNumeroAgrupada(UsarCLS.ConexaoDados, ReadLine(TextoArquivo, 1)) <> "" Then
                    RESPOSTA = UsarCLS.Retorno1
                End If
            ElseIf InStr(fi.Name, "Conferencia") > 0 Then

                Try
                    If IO.File.Exists("C:\Ms\Comandas\Resp\" & fi.Name) Then
                        Kill("C:\Ms\Comandas\Resp\" & fi.Name)
                    End If
                Catch ex As Exception

                End Try

                Try
                    Dim Ds As New DataSet
                    Dim I As Integer

                    Dim str_conferencia As String
                    Dim strsql As String = ""

                    I = 0

                    str_conferencia = ReadLine(TextoArquivo, 1)

                    strsql &= "SELECT "
                    strsql &= vbTab & "M.[Código Produto], "
                    strsql &= vbTab & "M.[Nome Produto], "
                    strsql &= vbTab & "M.[Quantidade], "
                    strsql &= vbTab & "M.[Preço], "
                    strsql &= vbTab & "M.[Contador Inteiros], "
                    strsql &= vbTab & "M.[Cobrar Serviço] "
                    strsql &= "FROM "
                    strsql &= vbTab & "[Movimentação] M "
                    strsql &= "WHERE "
                    strsql &= vbTab & "M.[Mesa] = " & crtNumero(str_conferencia) & " AND M.[Encerrado] = 1 "
                    strsql &= "ORDER BY "
                    strsql &= vbTab & "M.[Contador Inteiros], "
                    strsql &= vbTab & "M.[Código Produto]"

                    Ds = UsarCLS.RetornaDataSet(UsarCLS.ConexaoDados, strsql, False)
                    For I = 0 To Ds.Tables(0).Rows.Count - 1
                        If Not IsDBNull(Ds.Tables(0).Rows(I).Item("Código Produto")) And _
                                       Not IsDBNull(Ds.Tables(0).Rows(I).Item("Nome Produto")) And _
                                       Not IsDBNull(Ds.Tables(0).Rows(I).Item("Quantidade")) And _
                                       Not IsDBNull(Ds.Tables(0).Rows(I).Item("Preço")) And _
                                       Not IsDBNull(Ds.Tables(0).Rows(I).Item("Contador Inteiros")) And _
                                       Not IsDBNull(Ds.Tables(0).Rows(I).Item("Cobrar Serviço")) Then

                            ' Fixed widths of 13, 50, 10, 10, 4 and 1. Quantity and price pass 3
                            ' as the third argument instead of 1. The header again uses row count
                            ' + 2.
                            RESPOSTA &= UsarCLS.Formata_Texto_Fixo(CStr(Ds.Tables(0).Rows(I).Item("Código Produto")), 13, 1)
                            RESPOSTA &= UsarCLS.Formata_Texto_Fixo(CStr(Ds.Tables(0).Rows(I).Item("Nome Produto")), 50, 1)
                            RESPOSTA &= UsarCLS.Formata_Texto_Fixo(CStr(Ds.Tables(0).Rows(I).Item("Quantidade")), 10, 3)
                            RESPOSTA &= UsarCLS.Formata_Texto_Fixo(CStr(Ds.Tables(0).Rows(I).Item("Preço")), 10, 3)
                            RESPOSTA &= UsarCLS.Formata_Texto_Fixo(CStr(Ds.Tables(0).Rows(I).Item("Contador Inteiros")), 4, 1)
                            RESPOSTA &= UsarCLS.Formata_Texto_Fixo(CStr(Ds.Tables(0).Rows(I).Item("Cobrar Serviço")), 1, 1)

                            RESPOSTA &= UsarCLS.qln

                        End If
                    Next

                    Try
                        Ds.Dispose()

                    Catch ex As Exception

                    End Try

                    RESPOSTA = "1" & UsarCLS.qln & (I + 2) & UsarCLS.qln & RESPOSTA

                Catch ex As Exception
                    RESPOSTA = "0" & UsarCLS.qln & ex.Message & UsarCLS.qln & RESPOSTA
                End Try
            ElseIf InStr(fi.Name, "Cardapio") > 0 Then

                Try
                    If IO.File.Exists("C:\Ms\Comandas\Resp\" & fi.Name) Then
                        Kill("C:\Ms\Comandas\Resp\" & fi.Name)
                    End If
                Catch ex As Exception

                End Try

                ' Cardapio request: when the data server and the local server have the same name
                ' (case-insensitive) there is nothing to copy and the reply is "1". Otherwise
                ' CopiaBD refreshes the local tables, and its failure text becomes the reply.
                If UCase(UsarCLS.ServidorDados) = UCase(UsarCLS.ServidorDadosLocal) Then
                    RESPOSTA = "1"
                ElseIf CopiaBD() Then
                    RESPOSTA = "1"
                Else
                    RESPOSTA = MensagemErro
                End If
            ElseIf InStr(fi.Name, "pedido") > 0 Then

                Try
                    If IO.File.Exists("C:\Ms\Comandas\Resp\" & fi.Name) Then
                        Kill("C:\Ms\Comandas\Resp\" & fi.Name)
                    End If
                Catch ex As Exception

                End Try

                Dim qtde_pocket As Integer = 0

                Try
                    qtde_pocket = UsarCLS.CDbl2(ReadLine(TextoArquivo, 1))
                Catch ex As Exception

                End Try

                If qtde_pocket = 0 Then

                    RESPOSTA = "0"

                ElseIf Not GravaPedido(TextoArquivo) Then
                    RESPOSTA = MensagemErro
                Else
                    ' Printing routines can leave "ERRO IMPRESSAO !" in MENSAGEM_ERRO while the
                    ' order itself succeeds. In that case the client receives that text instead of
                    ' "1".
                    If UsarCLS.MENSAGEM_ERRO = "ERRO IMPRESSAO !" Then
                        RESPOSTA = UsarCLS.MENSAGEM_ERRO
                    Else
                        RESPOSTA = "1"
                    End If
                End If
            ElseIf InStr(fi.Name, "Conta") > 0 Then
                Try
                    If IO.File.Exists("C:\Ms\Comandas\Resp\" & fi.Name) Then
                        Kill("C:\Ms\Comandas\Resp\" & fi.Name)
                    End If
                Catch ex As Exception

                End Try

                ' Conta request: same reply rule as pedido. A failure returns MensagemErro, and a
                ' success carrying the print error returns that print error.
                If Not ContaImprimeADM(TextoArquivo) Then
                    RESPOSTA = MensagemErro
                Else
                    If UsarCLS.MENSAGEM_ERRO = "ERRO IMPRESSAO !" Then
                        RESPOSTA = UsarCLS.MENSAGEM_ERRO
                    Else
                        RESPOSTA = "1"
                    End If
                End If
            ElseIf InStr(fi.Name, "Cancelamento") > 0 Then

                Try
                    If IO.File.Exists("C:\Ms\Comandas\Resp\" & fi.Name) Then
                        Kill("C:\Ms\Comandas\Resp\" & fi.Name)
                    End If
                Catch ex As Exception

                End Try

                ' Cancelamento request: DeletaProduto parses the request itself. A failure replies
                ' with whatever MensagemErro holds, which may be empty.
                If Not DeletaProduto(TextoArquivo) Then
                    RESPOSTA = MensagemErro
                Else
                    RESPOSTA = "1"
                End If
            ElseIf InStr(fi.Name, "registro") > 0 Then

                Try
                    If IO.File.Exists("C:\Ms\Comandas\Resp\" & fi.Name) Then
                        Kill("C:\Ms\Comandas\Resp\" & fi.Name)
                    End If
                Catch ex As Exception

                End Try

                ' A registro request of 10 characters or fewer jumps past the reply and the
                ' delete, so the file stays in the inbox and is seen again on every tick.
                If TextoArquivo.Length <= 10 Then
                    Continue For
                End If

                Dim GUID_Coletor As String = ReadLine(TextoArquivo, 1)
                Dim loja As String = ReadLine(TextoArquivo, 2)
                Dim Coletor As String = ReadLine(TextoArquivo, 3)
                Dim SelleRio As String = ReadLine(TextoArquivo, 4)
                Dim Versao As String = ReadLine(TextoArquivo, 5)
                Dim str As String

                ' A known collector (found by Coletores_Select on the local database) with the
                ' same version, compared case-insensitively, replies "1". A different version runs
                ' Coletores_Update. Both outcomes fall through to the common footer below.
                If UsarCLS.ProcuraCampos("Coletor", "Versão", "", "", "", "", "", "", "", "", UsarCLS.ConexaoDadosLocal, "Execute Coletores_Select " & UsarCLS.crtNumero(Coletor) & ",''", False) Then
                    If UCase(UsarCLS.Retorno2) = UCase(Versao) Then
                        RESPOSTA = "1"
                    Else
                        str = "Exec Coletores_Update "
                        str &= UsarCLS.Formata_Numerico_Dados(Coletor)
                        str &= "," & UsarCLS.crtNumero(GUID_Coletor)
                        str &= "," & UsarCLS.crtTexto(Now.ToLongTimeString)
                        str &= "," & UsarCLS.crtTexto(loja)
                        str &= "," & UsarCLS.crtNumero(SelleRio)
                        str &= "," & UsarCLS.crtTexto(Versao)
                        str &= "," & UsarCLS.crtData(CStr(Now))
                        str &= "," & CInt(UsarCLS.crtBooleano(True))
                        str &= "," & CInt(UsarCLS.crtBooleano(False))
                        If UsarCLS.InserirAtualizaRegistro(UsarCLS.ConexaoDadosLocal, str, False) Then
                            RESPOSTA = "1"
                        Else
                            RESPOSTA = "Erro ao inserir registro"
                        End If
                    End If
                Else

                    ' An unknown collector builds an insert statement, but runs it only if the
                    ' licence count allows.
                    str = "Exec Coletores_Insert "
                    str &= UsarCLS.Formata_Numerico_Dados(Coletor)
                    str &= "," & UsarCLS.Formata_Numerico_Dados(GUID_Coletor)
                    str &= "," & UsarCLS.Formata_Texto_Dados(Now.ToLongTimeString)
                    str &= "," & UsarCLS.Formata_Texto_Dados(loja)
                    str &= "," & UsarCLS.Formata_Numerico_Dados(SelleRio)
                    str &= "," & UsarCLS.Formata_Texto_Dados(Versao)
                    str &= "," & UsarCLS.Formata_Data_Dados_ST(Now.ToShortDateString)
                    str &= "," & UsarCLS.Formata_Booelano_Dados(True)
                    str &= "," & UsarCLS.Formata_Booelano_Dados(False)

                    ' Compares the number of collectors already registered with Licenca_Pocket.
                    ' For example, with a licence of 5, a count of 5 replies "Maximo de coletores
                    ' atingido." and a count of 3 inserts. A count of zero inserts whenever the
                    ' licence is above zero.
                    Dim Licença As String = CStr(UsarCLS.CDbl2(SelecionaMaximoColetores(True, False)))

                    If UsarCLS.CDbl2(Licença) > 0 Then

                        If UsarCLS.CDbl2(Licença) >= Funcoes_ADM.Licenca_Pocket Then
                            RESPOSTA = "Maximo de coletores atingido."
                        Else
                            RESPOSTA = "1"
                            If Not UsarCLS.InserirAtualizaRegistro(UsarCLS.ConexaoDadosLocal, str, False) Then
                                RESPOSTA = "Erro ao inserir registro"
                            End If
                        End If
                    Else
                        If Funcoes_ADM.Licenca_Pocket > 0 Then
                            RESPOSTA = "1"
                            If Not UsarCLS.InserirAtualizaRegistro(UsarCLS.ConexaoDadosLocal, str, False) Then
                                RESPOSTA = "Erro ao inserir registro"
                            End If
                        Else
                            RESPOSTA = "Licenca de pocket indisponivel"
                        End If
                    End If

                    ' The new-collector path writes its own reply without the owner and trade-name
                    ' footer, deletes the request, and then skips the common tail.
                    Try
                        UsarCLS.GravaArquivoTexto("C:\Ms\Comandas\Resp\" & fi.Name, RESPOSTA)
                    Catch ex As Exception

                    End Try

                    Try
                        If IO.File.Exists(fi.FullName) Then
                            ' The fixed inbox path is the same file as fi.FullName, because di
                            ' points at that folder.
                            Kill("C:\Ms\Comandas\" & fi.Name)
                        End If

                    Catch ex As Exception

                    End Try
                    Continue For
                End If

            ElseIf InStr(fi.Name, "datahora") > 0 Then

                Try
                    If IO.File.Exists("C:\Ms\Comandas\Resp\" & fi.Name) Then
                        Kill("C:\Ms\Comandas\Resp\" & fi.Name)
                    End If
                Catch ex As Exception

                End Try

                ' datahora request: replies with the current date and time formatted by CStr, so
                ' the format follows the machine's regional settings.
                RESPOSTA = CStr(Now)
            ElseIf InStr(fi.Name, "GUID") > 0 Then
                Try
                    If IO.File.Exists("C:\Ms\Comandas\Resp\" & fi.Name) Then
                        Kill("C:\Ms\Comandas\Resp\" & fi.Name)
                    End If
                Catch ex As Exception

                End Try
                Try
                    ' GUID request: replies with a fresh GUID alone, with no status line or
                    ' footer, and deletes the request.
                    UsarCLS.GravaArquivoTexto("C:\Ms\Comandas\Resp\" & fi.Name, Guid.NewGuid.ToString)
                Catch ex As Exception

                End Try

                Try
                    If IO.File.Exists(fi.FullName) Then
                        Kill("C:\Ms\Comandas\" & fi.Name)
                    End If

                Catch ex As Exception

                End Try
                Continue For
            Else
                ' Any other file name is a permission query. Content of 10 characters or fewer is
                ' skipped and left in the folder.
                If TextoArquivo.Length > 10 Then

                    Dim TextoTipo As String
                    TextoTipo = ReadLine(TextoArquivo, 1)

                    Dim lancamento_zerado As Boolean = False

                    If TextoTipo = "LANCAMENTO" Then
                        Dim lancamento As String
                        lancamento = ReadLine(TextoArquivo, 5)
                        If UsarCLS.CDbl2(lancamento) = 0 Then lancamento_zerado = True
                    End If

                    If lancamento_zerado Then
                        RESPOSTA = "0"
                    Else
                        ' Maps the ASCII spellings sent by the device to the accented names
                        ' ChecaInicioPrograma expects. "TRANSFERÊNCIA DE ITEM" is the reverse case
                        ' and is mapped to the unaccented form. Types not listed pass through
                        ' unchanged.
                        Select Case TextoTipo
                            Case "LANCAMENTO"
                                TextoTipo = "LANÇAMENTO"
                            Case "TRANSFERENCIA"
                                TextoTipo = "TRANSFERÊNCIA"
                            Case "CONFIGURACAO"
                                TextoTipo = "CONFIGURAÇÃO"
                            Case "MENU FUNCOES"
                                TextoTipo = "MENU FUNÇÕES"
                            Case "FECHAR CONTA SEM SERVICO"
                                TextoTipo = "FECHAR CONTA SEM SERVIÇO"
                            Case "TRANSFERÊNCIA DE ITEM"
                                TextoTipo = "TRANSFERENCIA DE ITEM"
                            Case "INVENTARIO"
                                TextoTipo = "INVENTÁRIO"
                        End Select

                        If ChecaInicioPrograma(TextoTipo, ReadLine(TextoArquivo, 2), ReadLine(TextoArquivo, 3), False, "", "Visualizar") Then
                            RESPOSTA = "1"
                        Else
                            RESPOSTA = "0"
                        End If
                    End If

                    ' This branch's footer uses PulaLinhaImpressao as its separator and adds
                    ' ConfigEstado, unlike the common tail, which uses qln and stops at the trade
                    ' name.
                    RESPOSTA &= UsarCLS.PulaLinhaImpressao
                    RESPOSTA &= UsarCLS.ConfigProprietarioLicenca & UsarCLS.PulaLinhaImpressao
                    RESPOSTA &= UsarCLS.ConfigNomeFantasia & UsarCLS.PulaLinhaImpressao
                    RESPOSTA &= UsarCLS.ConfigEstado

                    ' This branch has no leading delete like the others, so the old reply is
                    ' removed here just before the new one is written.
                    Try
                        If IO.File.Exists("C:\Ms\Comandas\Resp\" & fi.Name) Then
                            Kill("C:\Ms\Comandas\Resp\" & fi.Name)
                        End If
                    Catch ex As Exception

                    End Try

                    Try
                        UsarCLS.GravaArquivoTexto("C:\Ms\Comandas\Resp\" & fi.Name, RESPOSTA)
                    Catch ex As Exception

                    End Try

                    Try
                        If IO.File.Exists(fi.FullName) Then
                            Kill("C:\Ms\Comandas\" & fi.Name)
                        End If
                    Catch ex As Exception

                    End Try
                End If
                ' Skips the common tail both after a handled permission query and after a skipped
                ' short file.
                Continue For
            End If

            ' Common tail for every branch that falls through: it appends qln, the licence owner,
            ' qln and the trade name, then writes the reply. A failed write is ignored.
            Try
                RESPOSTA &= UsarCLS.qln
                RESPOSTA &= UsarCLS.ConfigProprietarioLicenca & UsarCLS.qln
                RESPOSTA &= UsarCLS.ConfigNomeFantasia
                UsarCLS.GravaArquivoTexto("C:\Ms\Comandas\Resp\" & fi.Name, RESPOSTA)
            Catch ex As Exception

            End Try

            ' The request is removed even when writing the reply failed, so that client never
            ' receives an answer to it.
            Try
                If IO.File.Exists(fi.FullName) Then
                    Kill("C:\Ms\Comandas\" & fi.Name)
                End If
            Catch ex As Exception

            End Try
        Next
    End Sub
    ''' <summary>
    ''' Returns the 1-based line Linha of Texto, or "" when that line is missing or empty or an
    ''' error occurs. For example, with "A\nB", Linha 2 gives "B", while Linha 3, 0 or a negative
    ''' value gives "". Every request parser in this class relies on it.
    ''' </summary>
    Function ReadLine(ByVal Texto As String, ByVal Linha As Short) As String
        Dim i As Short
        Dim strd As IO.StringReader
        Dim str As String

        Try
            strd = New IO.StringReader(Texto)

            ' Each StringReader.ReadLine call moves one line forward, so after Linha calls str
            ' holds the wanted line. Past the end, ReadLine returns Nothing.
            For i = 1 To Linha
                str = strd.ReadLine()
            Next

            ' Len of Nothing is 0, so a missing line comes back as "" rather than Nothing.
            If Len(str) = 0 Then
                str = ""
                Exit Try
            End If

            strd.Close()

        Catch ex As Exception
            str = ""
        End Try

        ReadLine = str

    End Function
    ''' <summary>
    ''' Hides the tray icon during close, so it leaves the notification area at once instead of
    ''' staying until the mouse passes over it.
    ''' </summary>
    Private Sub FRM_Adm_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        Try
            NotifyIcon.Visible = False
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Minimizing and then hiding removes the window from the taskbar. The timer keeps polling, and
    ''' the tray menu's Exibir item brings the window back.
    ''' </summary>
    Private Sub BotaoMinizar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BotaoMinizar.Click
        Try
            Me.WindowState = FormWindowState.Minimized
            Me.Hide()
        Catch ex As Exception

        End Try
    End Sub
    Private Sub BotaoFechar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BotaoFechar.Click
        Try
            Finaliza()
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Asks for confirmation with No as the default button. Only Yes hides the tray icon and ends
    ''' the process, both through Application.Exit and End.
    ''' </summary>
    Private Sub Finaliza()
        Try
            If MsgBox("Deseja encerrar o administrador de comandas ?", MsgBoxStyle.Question + MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2, "Administrador de Comandas") = vbNo Then
                Exit Sub
            End If

            NotifyIcon.Visible = False
            Application.Exit()
            End
        Catch ex As Exception
        End Try
    End Sub
    Private Function GravaPedido(ByVal PocketTxt As String) As Boolean

        ' These reads sit outside the Try. An exception here reaches Timer1_Tick without the
        ' Finally below running, and the request file stays for the next tick.
        Dim qtde_pocket As Integer = CInt(Trim(ReadLine(PocketTxt, 1)))
        Dim Comanda As String = Trim(ReadLine(PocketTxt, 2).Trim)

        Dim qtde_clientes_txt As String

        Dim Vendedor As String = Trim(Mid(ReadLine(PocketTxt, 3), 1, 5))
        Dim Setor As String = Trim(Mid(ReadLine(PocketTxt, 3), 6, 5))
        Dim Numero As String = Trim(Mid(ReadLine(PocketTxt, 3), 16, 13))

        Dim Servico As Decimal = 0

        Dim linha As Object
        Dim codigo_produto As String
        Dim qtde_produto As String
        Dim atendente_produto As String
        Dim cortesia_produto As String
        Dim tempo_produto As String
        Dim contador_produto As String

        Dim limite_homen As String
        Dim Nome_Principal As String
        Dim Cliente_Principal As String
        Dim PrePago_Principal As Boolean
        Dim MenorIdade_Principal As Boolean

        Dim strped As String

        Try

            If qtde_pocket = 0 Then
                GravaPedido = False
            Else
                ' FrmVenda is shared state that the validation, insert and print calls below read,
                ' so it must be set before them.
                UsarCLS.FrmVenda = Comanda

                ' Validation order: the number is valid for this comanda type, a grouped number is
                ' redirected to its main number (Retorno1), a closed account is rejected, and then
                ' the status check with the vendor runs. The Finally releases the status using the
                ' redirected number.
                If Not UsarCLS.ValidaNumeroMC(Numero, False, UsarCLS.FrmVenda) Then
                    Funcoes_ADM.MensagemErro = UsarCLS.MENSAGEM_ERRO
                    Exit Try
                End If

                If UsarCLS.ValidaNumeroAgrupada(UsarCLS.ConexaoDados, Numero) <> "" Then
                    Numero = UsarCLS.Retorno1
                End If

                If UsarCLS.ValidaNumeroFechado(UsarCLS.ConexaoDados, Numero) Then
                    Funcoes_ADM.MensagemErro = "Conta Fechada !"
                    Exit Try
                End If

                If Not UsarCLS.ValidaStatusNumero(UsarCLS.ConexaoDados, Numero, Vendedor, UsarCLS.FrmVenda, False, False) Then
                    Funcoes_ADM.MensagemErro = "Em digitação !"
                    Exit Try
                End If

                ' Card handling applies when the comanda type is "CARTAO" or "CARTÃO" in any case,
                ' since UCase makes "ã" into "Ã" before it is replaced by "A". It produces
                ' limite_homen and the main card's client details.
                If Replace(UCase(Comanda), "Ã", "A") = "CARTAO" Then

                    Dim Dt As New DataSet
                    Dim I As Integer

                    ' Without gate registration or generated cards, the limit is
                    ' Config_Limite_Homem once per card. For example, a limit of 50 with two
                    ' grouped cards gives 50 + 50 + 50 = 150.
                    If Not UsarCLS.Config_Cartao_Cadastro_Portaria And Not UsarCLS.Config_Cartao_Necessario_Gerar_Cartoes Then
                        limite_homen = UsarCLS.Config_Limite_Homem

                        Dt = UsarCLS.RetornaDataSet(UsarCLS.ConexaoDados, "SELECT [Mesa Agrupada] FROM [Mesas Agrupadas] WHERE [Mesa Principal] = " & UsarCLS.crtNumero(Numero) & " ORDER BY [Mesa Agrupada]", False)

                        For I = 0 To Dt.Tables(0).Rows.Count - 1
                            limite_homen = CStr(CDbl(limite_homen) + UsarCLS.CDbl2(UsarCLS.Config_Limite_Homem))
                        Next
                    Else
                        ' With registered cards, the main card's own Limite (Retorno6) seeds the
                        ' total, and its name, client store, prepaid and minor flags are kept for
                        ' ProdutoInsert.
                        If UsarCLS.ProcuraCampos15("Código Cliente", "Nome Cliente", "Valor Consumação Homem", "Valor Consumação Mulher", _
                                                "Consumido", "Limite", "Homem", "Consumação", "Loja Cliente", "Pre Pago", "Menor de Idade", "", "", "", "", UsarCLS.ConexaoDados, "Execute Vendas_Seleciona_Infos_Cartao_Gerado " & UsarCLS.crtNumero(Numero), False) Then
                            MenorIdade_Principal = UsarCLS.CBool2(UsarCLS.Retorno11)
                            Cliente_Principal = UsarCLS.Retorno9
                            limite_homen = UsarCLS.Retorno6
                            Nome_Principal = UsarCLS.Retorno1
                            PrePago_Principal = UsarCLS.CBool2(UsarCLS.Retorno10)
                        End If

                        Dt = UsarCLS.RetornaDataSet(UsarCLS.ConexaoDados, "SELECT [Mesa Agrupada] FROM [Mesas Agrupadas] WHERE [Mesa Principal] = " & UsarCLS.crtNumero(Numero) & " ORDER BY [Mesa Agrupada]", False)

                        For I = 0 To Dt.Tables(0).Rows.Count - 1

                            ' Each grouped card found adds its own Limite. A card the lookup
                            ' cannot find adds nothing.
                            If UsarCLS.ProcuraCampos("Código Cliente", "Nome Cliente", "Valor Consumação Homem", "Valor Consumação Mulher", _
                                                    "Consumido", "Limite", "Homem", "Consumação", "Loja Cliente", "", UsarCLS.ConexaoDados, "Execute Vendas_Seleciona_Infos_Cartao_Gerado " & UsarCLS.Formata_Numerico_Dados(CStr(Dt.Tables(0).Rows(I).Item("Mesa Agrupada"))), False) Then
                                limite_homen = CStr(CDbl(limite_homen) + UsarCLS.CDbl2(UsarCLS.Retorno6))
                            End If
                        Next
                    End If
                End If

                ' ParteAtual and PrecoMaior are shared fields reset before the item loop.
                ' ParteAtual still being non-empty after the loop makes the order be treated as
                ' incomplete and cancelled.
                ParteAtual = ""
                PrecoMaior = 0
                ' Starts from the highest item counter already recorded for this number, and each
                ' accepted item takes the next value. For example, a maximum of 7 with three items
                ' gives 8, 9 and 10.
                Contador_Inteiros_Atual = UsarCLS.CDbl2(UsarCLS.ValidaContadorMaximo(UsarCLS.ConexaoDados, Numero))
                Dim qtde As Integer

                For qtde = 3 To qtde_pocket + 2

                    strped = ReadLine(PocketTxt, CShort(qtde))

                    ' Fixed item columns: 11 to 15 line, 29 to 41 counter, 42 to 54 attendant, 55
                    ' to 67 product, 68 to 80 quantity, 81 to 180 time, 181 to 193 courtesy, 194
                    ' to 206 client count. Short lines give "" for columns past their end.
                    linha = Mid(strped, 11, 5).Trim
                    contador_produto = Mid(strped, 29, 13).Trim
                    atendente_produto = Mid(strped, 42, 13).Trim
                    codigo_produto = Mid(strped, 55, 13).Trim
                    qtde_produto = Mid(strped, 68, 13).Trim
                    tempo_produto = Mid(strped, 81, 100).Trim
                    cortesia_produto = Mid(strped, 181, 13).Trim
                    qtde_clientes_txt = Mid(strped, 194, 13).Trim

                    ' An unknown product or a zero quantity cancels every item recorded so far
                    ' through CancelaTudo. A message already set by a helper is kept; otherwise a
                    ' generic one naming the product is set.
                    If Not ProcuraProduto(codigo_produto) Then
                        CancelaTudo(Vendedor)
                        If MensagemErro = "" Then MensagemErro = "Produto " & codigo_produto & " invalido !"
                        Exit Try
                    ElseIf UsarCLS.CDbl2(qtde_produto) = 0 Then
                        If MensagemErro = "" Then MensagemErro = "Produto " & codigo_produto & " com qtde zero !"
                        CancelaTudo(Vendedor)
                        Exit Try
                    Else
                        Contador_Inteiros_Atual += 1
                        If contador_produto = "" Then contador_produto = "0"
                        ' Cleared before ProdutoInsert, so any message afterwards comes from that
                        ' call and not from earlier steps.
                        MensagemErro = ""
                        If Not ProdutoInsert(Vendedor, Numero, contador_produto, atendente_produto, codigo_produto, qtde_produto, Contador_Inteiros_Atual, Nome_Principal, Cliente_Principal, tempo_produto, limite_homen, qtde_clientes_txt, PrePago_Principal, MenorIdade_Principal) Then
                            CancelaTudo(Vendedor)
                            If MensagemErro = "" Then MensagemErro = "Erro ao gravar !"
                            Exit Try
                        End If
                    End If
                Next

                If ParteAtual <> "" Then
                    CancelaTudo(Vendedor)
                    If MensagemErro = "" Then MensagemErro = "Incompleto !"
                Else
                    ' Cleared so that the caller's "ERRO IMPRESSAO !" check reflects only this
                    ' order's printing.
                    UsarCLS.MENSAGEM_ERRO = ""
                    ' When ComPrint is set, printing runs in this order: the boqueta, then the
                    ' monitor, then the sector printers, stopping at the first failure. Those
                    ' exits skip EncerrarPedido, and the items already inserted are not cancelled
                    ' on that path. contador_produto here holds the last item's value.
                    If UsarCLS.ComPrint Then
                        If Not UsarCLS.ValidaImpressoBoqueta(UsarCLS.ConexaoDados, Numero, UsarCLS.TerminalNumero, "Rot: Bqt", UsarCLS.FrmVenda, "C:\Ms\Comandas\Setores\Setor" & Setor & ".ini", False) Then
                            If MensagemErro = "" Then MensagemErro = "Erro ao imprimir boqueta !"
                            Exit Try
                        ElseIf Not UsarCLS.ScreenViewImpresso(UsarCLS.ConexaoDados, Numero, UsarCLS.TerminalNumero, Comanda, False, UsarCLS.ConfigLoja, "0", contador_produto, "0", False, "") Then
                            If MensagemErro = "" Then MensagemErro = "Erro ao imprimir monitor !"
                            Exit Try
                        ElseIf Not UsarCLS.ImprimirPedidos(UsarCLS.ConexaoDados, "Rot: 5", Numero, Vendedor, Comanda, "C:\Ms\Comandas\Setores\Setor" & Setor & ".ini", UsarCLS.Config_Conta_Imprime_Cupom_Senha_Expandido, "", "", "", "", "", "", False, False, False) Then
                            If MensagemErro = "" Then MensagemErro = "Erro ao imprimir !"
                            Exit Try
                        End If
                    End If

                    ' Only this path returns True. Every Exit Try above leaves the function's
                    ' default of False.
                    If Not UsarCLS.EncerrarPedido(UsarCLS.ConexaoDados, Numero, Vendedor) Then
                        If MensagemErro = "" Then MensagemErro = "Erro ao encerrar !"
                        Exit Try
                    Else
                        GravaPedido = True
                    End If
                End If
            End If

        Catch ex As Exception
            MensagemErro = ex.Message
        Finally
            ' Runs on every exit inside the Try, including early Exit Try and exceptions, so the
            ' status taken for this number and vendor is always released after the Try is entered.
            UsarCLS.StatusNumeroDelete(UsarCLS.ConexaoDados, Numero, Vendedor, Comanda, False)
        End Try
    End Function
    ''' <summary>
    ''' Cancels an item. The lines are 1 vendor, 2 sector (not trimmed), 3 comanda type, 4 number, 5
    ''' item counter, 6 product code and 7 quantity. The steps run in order: print the cancellation,
    ''' remove the item from the sale, recompute the happy-hour discount if configured, then close
    ''' the order.
    ''' </summary>
    Private Function DeletaProduto(ByVal TextoPocket As String) As Boolean
        Dim Comanda As String = ReadLine(TextoPocket, 3).Trim
        Dim Vendedor As String = ReadLine(TextoPocket, 1).Trim
        Dim Setor As String = ReadLine(TextoPocket, 2)
        Dim Numero As String = ReadLine(TextoPocket, 4).Trim
        Dim contador_inteiro As String = ReadLine(TextoPocket, 5).Trim
        Dim codigo_produto As String = ReadLine(TextoPocket, 6).Trim
        Dim quantidade_delete As String = ReadLine(TextoPocket, 7).Trim

        Try
            ' The request is refused when ConfigEstado is "SC" or ComPAF is set.
            If UsarCLS.ConfigEstado <> "SC" And Not UsarCLS.ComPAF Then
                UsarCLS.FrmVenda = Comanda
            Else
                Funcoes_ADM.MensagemErro = "Não Permitido !"
                Exit Try
            End If
            If Not UsarCLS.ValidaNumeroMC(Numero, False, UsarCLS.FrmVenda) Then
                Funcoes_ADM.MensagemErro = UsarCLS.MENSAGEM_ERRO
                Exit Try
            End If

            If UsarCLS.ValidaNumeroAgrupada(UsarCLS.ConexaoDados, Numero) <> "" Then
                Numero = UsarCLS.Retorno1
            End If

            If UsarCLS.ValidaNumeroFechado(UsarCLS.ConexaoDados, Numero) Then
                Funcoes_ADM.MensagemErro = "Conta Fechada !"
                Exit Try
            End If

            ' Cancellation printing comes first. If it fails, the sale is left untouched and the
            ' result is False.
            If Not UsarCLS.CancelamentoPedidoImprime(UsarCLS.ConexaoDados, "CAIXA", "c:\Ms\Comandas\Setores\Setor" & Setor & ".ini", Numero, quantidade_delete, contador_inteiro, CStr(Now), UsarCLS.FrmVenda, codigo_produto, 2, True, True, "", "", Vendedor) Then
                DeletaProduto = False
            Else
                If Not UsarCLS.VendaExcluiProduto(UsarCLS.ConexaoDadosLocal, UsarCLS.ConexaoDados, Numero, quantidade_delete, codigo_produto, True, contador_inteiro, UsarCLS.ConfigLoja, CStr(Now), UsarCLS.ConfigDataCaixa, 2, UsarCLS.ConfigEstado, UsarCLS.FrmVenda, False, False, True, False) Then
                    DeletaProduto = False
                Else
                    ' A failed happy-hour recalculation returns False without setting a message
                    ' here, after the item has already been removed.
                    If UsarCLS.Config_Cartao_Happy_Hour Then
                        If Not UsarCLS.HappyCalculaDesconto(UsarCLS.ConexaoDados, Numero, UsarCLS.ConfigLoja) Then
                            Exit Try
                        End If
                    End If
                    If Not UsarCLS.EncerrarPedido(UsarCLS.ConexaoDados, Numero, Vendedor) Then
                        ' If EncerrarPedido fails, a message already set by it is kept and
                        ' otherwise a generic one is set. The result stays False in both cases.
                        If MensagemErro <> "" Then
                            DeletaProduto = False
                        Else
                            Funcoes_ADM.MensagemErro = "Erro ao encerrar !"
                        End If
                    Else
                        DeletaProduto = True
                    End If
                End If
            End If
        Catch ex As Exception
            Funcoes_ADM.MensagemErro = ex.Message
        End Try
    End Function
    ''' <summary>
    ''' Prints the bill for a number. The lines are 1 vendor, 2 sector, 3 comanda type, 4 number, 5
    ''' name, 6 people, 7 client, 8 address, 9 prepaid, 10 minor flag and 11 registering vendor.
    ''' Service charge is computed first, then the bill is recorded and printed, and then the order
    ''' is closed.
    ''' </summary>
    Private Function ContaImprimeADM(ByVal TextoPocket As String) As Boolean
        Dim Comanda As String = ReadLine(TextoPocket, 3).Trim
        Dim Vendedor As String = ReadLine(TextoPocket, 1).Trim
        Dim Setor As String = ReadLine(TextoPocket, 2)
        Dim Numero As String = ReadLine(TextoPocket, 4).Trim
        Dim Nome As String = ReadLine(TextoPocket, 5).Trim
        Dim Num_Pessoas As String = ReadLine(TextoPocket, 6).Trim
        Dim Servico As String = "0"
        Dim Cliente As String = ReadLine(TextoPocket, 7).Trim
        Dim Endereco As String = ReadLine(TextoPocket, 8).Trim
        Dim Pre_Pago As String = ReadLine(TextoPocket, 9).Trim
        Dim Menor_Idade As Boolean = UsarCLS.CBool2(ReadLine(TextoPocket, 10).Trim)
        Dim Vendedor_Cadastro As String = ReadLine(TextoPocket, 11).Trim

        Try
            ' And binds tighter than Or, so the test reads (state is not "SC" and ComPAF is off)
            ' or the model is "G-ECF". For example, state "SC" with "G-ECF" is allowed.
            If UsarCLS.ConfigEstado <> "SC" And Not UsarCLS.ComPAF Or UsarCLS.Config_Perifericos_Modelo_ECF = "G-ECF" Then
                UsarCLS.FrmVenda = Comanda
            Else
                Funcoes_ADM.MensagemErro = "Não Permitido !"
                Exit Try
            End If
            If Not UsarCLS.ValidaNumeroMC(Numero, False, UsarCLS.FrmVenda) Then
                Funcoes_ADM.MensagemErro = UsarCLS.MENSAGEM_ERRO
                Exit Try
            End If

            If UsarCLS.ValidaNumeroAgrupada(UsarCLS.ConexaoDados, Numero) <> "" Then
                Numero = UsarCLS.Retorno1
            End If

            If UsarCLS.ValidaNumeroFechado(UsarCLS.ConexaoDados, Numero) Then
                Funcoes_ADM.MensagemErro = "Conta fechada !"
                Exit Try
            End If

            UsarCLS.MENSAGEM_ERRO = ""

            Dim NomeECFdll As String
            Dim boolGECF As Boolean

            ' Non-"G-ECF" models print through the sector's Setor<n>.ini with UsandoECF off.
            ' "G-ECF" must pass ValidaGECF and then uses the main ini file with UsandoECF on.
            If UsarCLS.Config_Perifericos_Modelo_ECF <> "G-ECF" Then
                boolGECF = False
                UsarCLS.UsandoECF = False
                NomeECFdll = "C:\Ms\Comandas\Setores\Setor" & Setor & ".ini"
            Else
                If Not UsarECF.ValidaGECF(False) Then
                    Funcoes_ADM.MensagemErro = "G-ECF Inativo ! "
                    Exit Try
                End If
                boolGECF = True
                UsarCLS.UsandoECF = True
                NomeECFdll = "C:\Ms\Sellerionet\Sellerionet.ini"

            End If

            'Verifica o servico -----------------------------------------------------------------------------------
            If Not UsarCLS.Config_Vendas_Cobrar_Servico Then
                ' Service is zero when it is not charged. Otherwise CalculaTX_SERVICO computes it
                ' from the fraction and value settings and returns it in Retorno1, and a failure
                ' aborts with "Erro calculo !".
                Servico = "0"
            ElseIf UsarCLS.CalculaTX_SERVICO(Numero, UsarCLS.Config_Vendas_Cobrar_Fracoes_Pelo_Preco_Maior, UsarCLS.Config_Vendas_Valor_Servico) Then
                Servico = UsarCLS.Retorno1
            Else
                Funcoes_ADM.MensagemErro = "Erro calculo !"
                Exit Try
            End If

            ' Records and prints the bill labelled "MESA FECHADA". The consumption difference
            ' comes from CalculaDIFF_CONSUMO using the service value computed above.
            If Not UsarCLS.NumeroContaInsert(UsarCLS.ConexaoDados, Numero, Num_Pessoas, Cliente, Menor_Idade, Vendedor_Cadastro, CStr(UsarCLS.CalculaDIFF_CONSUMO(UsarCLS.Config_Cartao_Cobrar_Consumacao, UsarCLS.FrmVenda, UsarCLS.Config_Happy_Hour_Hora_Inicio, UsarCLS.Config_Happy_Hour_Hora_Fim, UsarCLS.Config_Cartao_Consumacao_Individual_Por_Cartao, Numero, UsarCLS.Config_Cartao_Nao_Cobrar_Servico_Abaixo_Da_Consumacao, Servico, UsarCLS.ConexaoDados)), "", True, False, "Rot: 5", NomeECFdll, Endereco, Pre_Pago, "TERMINAL " & Vendedor, "", "MESA FECHADA", "0", Vendedor, Nome, UsarCLS.ConfigEstado, boolGECF, UsarCLS.Config_Conta_Imprime_Cupom_Senha_Expandido, "", "", "", "", "", "", False, False, False, "") Then
                Funcoes_ADM.MensagemErro = "Erro na conta !"
                Exit Try
            Else
                ' With "G-ECF", any text captured in TextoCaixaECF during printing is stored
                ' through GravaBancoGECF before the order is closed. An empty text skips this
                ' step.
                If UsarCLS.Config_Perifericos_Modelo_ECF = "G-ECF" Then
                    If UsarCLS.TextoCaixaECF <> "" Then
                        If Not UsarCLS.GravaBancoGECF(UsarCLS.ConexaoDados, False, "0002", CStr(Now), UsarCLS.ConsultaNomePC, "", UsarCLS.ConexaoDadosLocal, False, False, False, 0, 0, 0, 0, 0, 0, 0, 0, False, Numero, UsarCLS.TextoCaixaECF, "", "", "", UsarCLS.FrmVenda, "", 0, True, "", "", False, 0, 0, False, "CONFER. DE MESA") Then
                            Funcoes_ADM.MensagemErro = "Erro Impresso ! "
                            Exit Try
                        End If
                    End If
                End If

                ' Only a successful close returns True. A failed close keeps an existing message
                ' or sets "Erro encerramento !".
                If UsarCLS.EncerrarPedido(UsarCLS.ConexaoDados, Numero, Vendedor) Then
                    ContaImprimeADM = True
                Else
                    If MensagemErro <> "" Then
                        ContaImprimeADM = False
                    Else
                        Funcoes_ADM.MensagemErro = "Erro encerramento !"
                    End If
                End If

            End If
        Catch ex As Exception
            Funcoes_ADM.MensagemErro = ex.Message
        End Try
    End Function
    ''' <summary>
    ''' Refreshes local copies of eight tables from the main server through a linked server. For
    ''' each table it deletes the local rows, takes the local column list, and runs INSERT … SELECT
    ''' from [server].[database].dbo.[table]. It stops at the first failure, leaving tables already
    ''' copied refreshed and a just-emptied table without rows.
    ''' </summary>
    Private Function CopiaBD() As Boolean
        CopiaBD = False

        Try

            Dim Destino As String
            ' The local connection is the destination of every delete and insert below.
            Destino = UsarCLS.ConexaoDadosLocal

            If UCase(UsarCLS.ServidorDados) = UCase(UsarCLS.ServidorDadosLocal) Then
                CopiaBD = True
                Exit Try
            End If

            ' The linked-server check must succeed before any delete runs, so a failure here
            ' leaves the local tables untouched.
            If Not UsarCLS.linkedValida(UsarCLS.ServidorDados, UsarCLS.ConexaoMDB) Then
                Funcoes_ADM.MensagemErro = "Erro no linked server !"
                Exit Try
            End If

            Dim strfields As String

            ' Estoque, Funcionários, Funcionários Acesso and Grupo Subgrupo are filtered by
            ' ConfigLoja. Observações, Motivos Cancelamento, Observações Subgrupos and Setores de
            ' Impressão RF are copied whole.
            If UsarCLS.DeletaRegistro(Destino, "DELETE FROM [Estoque] WHERE [Loja] = " & crtNumero(UsarCLS.ConfigLoja), False) Then
                ' The column list comes from the local table and is used in both the INSERT and
                ' the remote SELECT, so the remote table must have every local column.
                strfields = UsarCLS.PreparaCamposInsert(Destino, "Estoque")
            Else
                Funcoes_ADM.MensagemErro = "Erro ao excluir estoque !"
                Exit Try
            End If

            If Not UsarCLS.InserirAtualizaRegistro(Destino, "INSERT INTO [Estoque] (" & strfields & ") SELECT " & strfields & " FROM [" & UsarCLS.ServidorDados & "].[" & UsarCLS.BancoDados & "].dbo.[Estoque] WHERE [Loja] = " & crtNumero(UsarCLS.ConfigLoja), False) Then
                Funcoes_ADM.MensagemErro = "Erro ao copiar estoque !"
                Exit Try
            End If

            If UsarCLS.DeletaRegistro(Destino, "DELETE FROM [Funcionários] WHERE [Loja] = " & crtNumero(UsarCLS.ConfigLoja), False) Then
                strfields = UsarCLS.PreparaCamposInsert(Destino, "Funcionários")
            Else
                Funcoes_ADM.MensagemErro = "Erro ao excluir funcionários !"
                Exit Try
            End If

            If Not UsarCLS.InserirAtualizaRegistro(Destino, "INSERT INTO [Funcionários] (" & strfields & ") SELECT " & strfields & " FROM [" & UsarCLS.ServidorDados & "].[" & UsarCLS.BancoDados & "].dbo.[Funcionários] WHERE [Loja] = " & crtNumero(UsarCLS.ConfigLoja), False) Then
                Funcoes_ADM.MensagemErro = "Erro ao copiar funcionários !"
                Exit Try
            End If

            If UsarCLS.DeletaRegistro(Destino, "DELETE FROM [Funcionários Acesso] WHERE [Loja] = " & crtNumero(UsarCLS.ConfigLoja), False) Then
                strfields = UsarCLS.PreparaCamposInsert(Destino, "Funcionários Acesso")
            Else
                Funcoes_ADM.MensagemErro = "Erro ao excluir funcionários acesso !"
                Exit Try
            End If

            If Not UsarCLS.InserirAtualizaRegistro(Destino, "INSERT INTO [Funcionários Acesso] (" & strfields & ") SELECT " & strfields & " FROM [" & UsarCLS.ServidorDados & "].[" & UsarCLS.BancoDados & "].dbo.[Funcionários Acesso] WHERE [Loja] = " & crtNumero(UsarCLS.ConfigLoja), False) Then
                Funcoes_ADM.MensagemErro = "Erro ao copiar funcionários acesso !"
                Exit Try
            End If

            If UsarCLS.DeletaRegistro(Destino, "DELETE FROM [Observações]", False) Then
                strfields = UsarCLS.PreparaCamposInsert(Destino, "Observações")
            Else
                Funcoes_ADM.MensagemErro = "Erro ao excluir observações !"
                Exit Try
            End If

            If Not UsarCLS.InserirAtualizaRegistro(Destino, "INSERT INTO [Observações] (" & strfields & ") SELECT " & strfields & " FROM [" & UsarCLS.ServidorDados & "].[" & UsarCLS.BancoDados & "].dbo.[Observações]", False) Then
                Funcoes_ADM.MensagemErro = "Erro ao copiar observações !"
                Exit Try
            End If

            If UsarCLS.DeletaRegistro(Destino, "DELETE FROM [Grupo Subgrupo] WHERE [Loja] = " & crtNumero(UsarCLS.ConfigLoja), False) Then
                strfields = UsarCLS.PreparaCamposInsert(Destino, "Grupo Subgrupo")
            Else
                Funcoes_ADM.MensagemErro = "Erro ao excluir grtupos e subgrupos !"
                Exit Try
            End If

            If Not UsarCLS.InserirAtualizaRegistro(Destino, "INSERT INTO [Grupo Subgrupo] (" & strfields & ") SELECT " & strfields & " FROM [" & UsarCLS.ServidorDados & "].[" & UsarCLS.BancoDados & "].dbo.[Grupo Subgrupo] WHERE [Loja] = " & crtNumero(UsarCLS.ConfigLoja), False) Then
                Funcoes_ADM.MensagemErro = "Erro ao copiar grtupos e subgrupos !"
                Exit Try
            End If

            If UsarCLS.DeletaRegistro(Destino, "DELETE FROM [Motivos Cancelamento]", False) Then
                strfields = UsarCLS.PreparaCamposInsert(Destino, "Motivos Cancelamento")
            Else
                Funcoes_ADM.MensagemErro = "Erro ao excluir motivos de cancelamento !"
                Exit Try
            End If

            If Not UsarCLS.InserirAtualizaRegistro(Destino, "INSERT INTO [Motivos Cancelamento] (" & strfields & ") SELECT " & strfields & " FROM [" & UsarCLS.ServidorDados & "].[" & UsarCLS.BancoDados & "].dbo.[Motivos Cancelamento]", False) Then
                Funcoes_ADM.MensagemErro = "Erro ao copiar motivos de cancelamento !"
                Exit Try
            End If

            If UsarCLS.DeletaRegistro(Destino, "DELETE FROM [Observações Subgrupos]", False) Then
                strfields = UsarCLS.PreparaCamposInsert(Destino, "Observações Subgrupos")
            Else
                Funcoes_ADM.MensagemErro = "Erro ao excluir observações subgrupos !"
                Exit Try
            End If

            If Not UsarCLS.InserirAtualizaRegistro(Destino, "INSERT INTO [Observações Subgrupos] (" & strfields & ") SELECT " & strfields & " FROM [" & UsarCLS.ServidorDados & "].[" & UsarCLS.BancoDados & "].dbo.[Observações Subgrupos]", False) Then
                Funcoes_ADM.MensagemErro = "Erro ao copiar observações subgrupos !"
                Exit Try
            End If

            If UsarCLS.DeletaRegistro(Destino, "DELETE FROM [Setores de Impressão RF]", False) Then
                strfields = UsarCLS.PreparaCamposInsert(Destino, "Setores de Impressão RF")
            Else
                Funcoes_ADM.MensagemErro = "Erro ao excluir setores de impressão !"
                Exit Try
            End If

            If Not UsarCLS.InserirAtualizaRegistro(Destino, "INSERT INTO [Setores de Impressão RF] (" & strfields & ") SELECT " & strfields & " FROM [" & UsarCLS.ServidorDados & "].[" & UsarCLS.BancoDados & "].dbo.[Setores de Impressão RF]", False) Then
                Funcoes_ADM.MensagemErro = "Erro ao copiar setores de impressão !"
                Exit Try
            End If

            ' Reached only when all eight delete and copy pairs have succeeded.
            CopiaBD = True

        Catch ex As Exception
            Funcoes_ADM.MensagemErro = ex.Message
        End Try
    End Function
    ''' <summary>
    ''' On every repaint, deletes the menu.txt file in the c:\ms folder if it exists, and ignores
    ''' any failure.
    ''' </summary>
    Private Sub FRM_Adm_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        If File.Exists("c:\ms\sellerionet\menu.txt") Then
            Try
                File.Delete("c:\ms\sellerionet\menu.txt")
            Catch ex As Exception

            End Try
        End If
    End Sub
End Class
