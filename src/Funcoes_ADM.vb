Option Strict Off
Option Explicit On 

Imports System
Imports System.Management
Imports System.Drawing.Printing
Imports System.Math
''' <summary>
''' Fields in this module are process-wide state. The license parse fills the Licenca_ fields.
''' ParteAtual, PrecoMaior and Contador_Inteiros_Atual carry an open fractional sale from one
''' ProdutoInsert call to the next. MensagemErro holds the reason for the last ProdutoInsert
''' failure.
''' </summary>
Module Funcoes_ADM


    ''' <summary>
    ''' Window handles are declared as 32-bit Integer, and Findtask passes Form.Handle through
    ''' ToInt32 to match. In Findtask, wCmd 0 asks for the first window at the same level and 2 asks
    ''' for the next one.
    ''' </summary>
    Public Declare Function GetWindow Lib "user32" (ByVal hwnd As Integer, ByVal wCmd As Short) As Integer
    Public Declare Function GetWindowText Lib "user32" Alias "GetWindowTextA" (ByVal hwnd As Integer, ByVal lpString As String, ByVal cch As Integer) As Integer
    Public Declare Function GetWindowTextLength Lib "user32" Alias "GetWindowTextLengthA" (ByVal hwnd As Integer) As Integer

    ''' <summary>
    ''' RetornoSeguranca holds the decrypted license text that both AtribuiLicencas and
    ''' IncrementaExecucoesSeguranca slice by fixed 1-based offsets. DataAtualSeguranca holds the
    ''' short date of the last check, so the check runs once per day.
    ''' </summary>
    Public RetornoSeguranca, DataAtualSeguranca As String
    ''' <summary>
    ''' PrecoMaior is the highest unit price seen among the parts of the current fractional item. It
    ''' is 0 when no fractional group is open.
    ''' </summary>
    Public PrecoMaior As Decimal
    Public Nullo As String = ""
    ''' <summary>
    ''' This shared general-functions instance carries the configuration, the connections and the
    ''' Retorno1..RetornoN result slots that every lookup call fills and callers read right after.
    ''' RotinaErro is a trace string that functions append their names to.
    ''' </summary>
    Public UsarCLS As ClassesSelleRioNet.ClasseFuncoesGerais = New ClassesSelleRioNet.ClasseFuncoesGerais
    Public UsarECF As BelriTiaECF.ClassesFiscais = New BelriTiaECF.ClassesFiscais
    ''' <summary>
    ''' ParteAtual is the running sum of fractions for the current item, stored as text. It is empty
    ''' when no fractional group is open.
    ''' </summary>
    Public ParteAtual As String
    ''' <summary>
    ''' Contador_Inteiros_Atual is the sequence number passed to the stored procedure that rewrites
    ''' a fraction group's price. ProdutoInsert decrements it while a group is still incomplete.
    ''' </summary>
    Public Contador_Inteiros_Atual As Integer
    Public MensagemErro As String
    Public Licenca_Office, Licenca_BalcaoNFD, Licenca_MesaNFD, Licenca_CartaoNFD, Licenca_EntregaNFD, Licenca_TouchNFD, Licenca_BalcaoECF, Licenca_MesaECF, Licenca_CartaoECF, Licenca_EntregaECF, Licenca_TouchECF, Licenca_TEF As Boolean
    Public Licenca_MT, Licenca_RF, Licenca_Pocket As Integer
    Public Licenca_Multilojas As Boolean
    Public Licenca_Multilojas_Lojas, Licenca_Monitoramento As Integer
    Public Licenca_DiretorioSite As String
    Public Licenca_VersaoLiberada As String
    Public Licenca_Promo As Boolean
    Public Licenca_Revenda As Boolean

    Public Function Verifica_Seguranca_Local() As Boolean

        'funcao criada em 05/06/2007 para verificar a seguranca do app e controle da licenca
        'se retorna true executa o programa
        'caso retorne false = fecha aplicativo

        Verifica_Seguranca_Local = False

        ' After the first call on a given day, later calls that same day return True at once
        ' without reading the license again. The date is stored at 47 before any check runs.
        If DataAtualSeguranca <> "" Then
            If DataAtualSeguranca = Now.ToShortDateString Then
                Verifica_Seguranca_Local = True
                Exit Function
            End If
        End If
        ' Storing the date before the checks matters because IncrementaExecucoesSeguranca calls
        ' this function again. With the date already set, that nested call returns at 41 instead
        ' of recursing.
        DataAtualSeguranca = Now.ToShortDateString

        Try

            Verifica_Seguranca_Local = False

            Dim UsaCLS As New ClassesSelleRioNet.ClasseSegurancaInterna
            ' The result is the decrypted license text. An empty string means no file was found,
            ' and text starting with "Erro" carries an error message to show the user.
            RetornoSeguranca = UsaCLS.VerificaSeguranca

            If RetornoSeguranca = "" Then
                'se retorno for nulo, arquivo nao encontrado : caso tenha sido alterado, contador de execucoes eh alterado
                MsgBox("Arquivo de Licença não encontrado!", MsgBoxStyle.Critical, "Licença")
                ' Application.Exit is followed by End, so the process terminates here and the
                ' caller never receives False.
                System.Windows.Forms.Application.Exit()
                End
                Exit Function
            End If

            If Mid(RetornoSeguranca, 1, 4) = "Erro" Then
                MsgBox(RetornoSeguranca, MsgBoxStyle.Critical, "Licença")
                System.Windows.Forms.Application.Exit()
                End
                Exit Function
            End If

            ' AtribuiLicencas validates the disk serial, the expiry date and the execution count,
            ' then fills the Licenca_ fields. Any failure ends the process.
            If Not AtribuiLicencas(RetornoSeguranca, True) Then
                End
            End If

            '####################################################################
            If Licenca_Pocket > 0 Then
                ' Only a positive pocket count lets the program continue. Zero or an empty field
                ' ends the process with a message.
                Verifica_Seguranca_Local = True
            Else
                MsgBox("Sua licença de uso não permite o uso de comandas X64 !", MsgBoxStyle.Critical, "Licença")
                System.Windows.Forms.Application.Exit()
                End
                Exit Function
            End If

            ' The execution counter is bumped only after every check has passed.
            IncrementaExecucoesSeguranca()

            '#####################################################################

        Catch ex As Exception
            UsarCLS.MontaMsgErro(ex.Message, True)
            UsarCLS.MontaInsertErro(ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Rewrites the license file with the execution counter increased by one. Everything outside
    ''' the counter field is kept byte for byte, and the text is encrypted again before saving.
    ''' </summary>
    Public Sub IncrementaExecucoesSeguranca()
        '//22/07/2003
        '//esta rotina calcula o numero de execucoes que ja teve este aplicativo
        '//faz a leitura do arquivo e caso o numero seja maior do que o permitido, executa a rotina de mensagens para o usuario
        '//regra: primeira mensagem as 1000, segundo as 2000, terceiro as 3000 execucoes
        '//as 4000 bloqueia o sistema

        Verifica_Seguranca_Local()

        Dim Cabec As String
        Dim Numero As Integer
        Dim NumeroTexto As String

        Try
            Cabec = ""
            ' The first 1350 characters are copied unchanged. The counter occupies 1351-1360 and
            ' the maximum allowed count starts at 1361.
            Cabec = Mid(RetornoSeguranca, 1, 1350)
            ' Example: a counter field of "        41" becomes 42 after the increment on the next
            ' line.
            Numero = UsarCLS.CDbl2(Mid(RetornoSeguranca, 1351, 10).Trim)
            Numero += 1
            ' The new value has to fill exactly ten characters. Otherwise every field from 1361
            ' onward would shift, and AtribuiLicencas would read the wrong offsets.
            NumeroTexto = UsarCLS.Formata_Texto_Fixo(Numero, 10, 0)
            Cabec += NumeroTexto
            ' This appends everything from position 1361 to the end of the text, which keeps the
            ' maximum count and all later fields.
            Cabec += Mid(RetornoSeguranca, 1361, (Len(RetornoSeguranca) - 1360))

            Dim UsaCLS As New ClassesSelleRioNet.ClasseSegurancaInterna
            Cabec = UsaCLS.CriptografaSelleRio(Cabec, True)

            ' An empty result from the encryption leaves the existing file untouched instead of
            ' overwriting it with nothing.
            If Cabec = "" Then
                Exit Sub
            End If

            If Not UsarCLS.Grava_Arquivo_Texto("C:\Ms\SelleRioNet\Licenca.seg", Cabec) Then
                MsgBox("Erro ao gravar arquivo de licença !", MsgBoxStyle.Critical, "Licença")
            End If

        Catch ex As Exception
            UsarCLS.MontaMsgErro(ex.Message, True)
            UsarCLS.MontaInsertErro(ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Parses the fixed-width license text ChaveGeral into configuration and license fields. It
    ''' returns True only when the hardware, date and execution checks pass. An exception is logged
    ''' and leaves the default False.
    ''' </summary>
    Public Function AtribuiLicencas(ByVal ChaveGeral As String, ByVal Alerta As Boolean) As Boolean

        AtribuiLicencas = False

        UsarCLS.RotinaErro += "_AtribuiLicencas1"

        Try
            Dim UsarFuncoes As New ClassesSelleRioNet.ClasseFuncoesGerais
            Dim UsaCLS As New SegurancaSelleRio.ClasseCriptografia
            Dim SerialAtual As String

            UsarCLS.RotinaErro += "_AtribuiLicencas2"

            ' The current disk serial must equal the 100-character field at 1131, compared
            ' case-insensitively after trimming. This ties the license to one machine.
            SerialAtual = UsaCLS.RetornaSerialHD()

            If UCase(SerialAtual) <> Trim(UCase(Mid(ChaveGeral, 1131, 100))) Then
                MsgBox("A chave de segurança 1 encontrada no seu computador não confere com a da sua licença, entre em contato com seu revendedor.", MsgBoxStyle.Critical, "Segurança SelleRio.net")
                Return False
            End If

            ' The field at 1331 is an expiry date. Today being later than that date fails, while
            ' the expiry day itself still passes.
            If DateValue(Now.ToShortDateString) > CDate(Trim(UCase(Mid(ChaveGeral, 1331, 10)))) Then
                MsgBox("Data de execução expirada.", MsgBoxStyle.Critical, "Segurança SelleRio.net")
                Return False
            End If

            ' Example: counter 3999 with maximum 4000 passes. Once the counter reaches 4000, the
            ' check fails.
            If UsarCLS.CDbl2(Mid(ChaveGeral, 1351, 10).Trim) >= UsarCLS.CDbl2(Mid(ChaveGeral, 1361, 10).Trim) Then
                MsgBox("Numero máximo de execução expirado.", MsgBoxStyle.Critical, "Segurança SelleRio.net")
                Return False
            End If

            ' The two characters at 11 are the cash register number. The terminal number is that
            ' plus 31, so register "05" gives terminal 36.
            UsarCLS.CaixaNumero = CDbl(Mid(ChaveGeral, 11, 2).Trim)
            UsarCLS.TerminalNumero = CDbl(Mid(ChaveGeral, 11, 2).Trim) + 31
            UsarCLS.ConfigProprietarioLicenca = UCase(Mid(ChaveGeral, 31, 100)).Trim
            UsarCLS.ConfigNomeFantasia = UCase(Mid(ChaveGeral, 131, 100)).Trim
            UsarCLS.ConfigTelefone = UCase(Mid(ChaveGeral, 831, 100)).Trim
            UsarCLS.ConfigEstado = UCase(Mid(ChaveGeral, 631, 100)).Trim
            ' A blank flag field leaves the Boolean with its previous value. CBool must be able to
            ' parse any non-blank text, or the exception makes the whole parse return False.
            If Mid(ChaveGeral, 1401, 10).Trim <> "" Then Licenca_Office = CBool(Mid(ChaveGeral, 1401, 10).Trim)
            ' The single-character flags at 1411-1415 and 1511-1515 are the per-mode permissions
            ' for the NFD and ECF variants.
            If Mid(ChaveGeral, 1411, 1).Trim <> "" Then Licenca_BalcaoNFD = CBool(Mid(ChaveGeral, 1411, 1).Trim)
            If Mid(ChaveGeral, 1412, 1).Trim <> "" Then Licenca_MesaNFD = CBool(Mid(ChaveGeral, 1412, 1).Trim)
            If Mid(ChaveGeral, 1413, 1).Trim <> "" Then Licenca_CartaoNFD = CBool(Mid(ChaveGeral, 1413, 1).Trim)
            If Mid(ChaveGeral, 1414, 1).Trim <> "" Then Licenca_EntregaNFD = CBool(Mid(ChaveGeral, 1414, 1).Trim)
            If Mid(ChaveGeral, 1415, 1).Trim <> "" Then Licenca_TouchNFD = CBool(Mid(ChaveGeral, 1415, 1).Trim)
            If Mid(ChaveGeral, 1511, 1).Trim <> "" Then Licenca_BalcaoECF = CBool(Mid(ChaveGeral, 1511, 1).Trim)
            If Mid(ChaveGeral, 1512, 1).Trim <> "" Then Licenca_MesaECF = CBool(Mid(ChaveGeral, 1512, 1).Trim)
            If Mid(ChaveGeral, 1513, 1).Trim <> "" Then Licenca_CartaoECF = CBool(Mid(ChaveGeral, 1513, 1).Trim)
            If Mid(ChaveGeral, 1514, 1).Trim <> "" Then Licenca_EntregaECF = CBool(Mid(ChaveGeral, 1514, 1).Trim)
            If Mid(ChaveGeral, 1515, 1).Trim <> "" Then Licenca_TouchECF = CBool(Mid(ChaveGeral, 1515, 1).Trim)
            ' Unlike the flags, the numeric counts are reset to 0 when their field is blank.
            If Mid(ChaveGeral, 1611, 10).Trim <> "" Then Licenca_MT = CInt(Mid(ChaveGeral, 1611, 10).Trim) Else Licenca_MT = 0
            If Mid(ChaveGeral, 1621, 10).Trim <> "" Then Licenca_RF = CInt(Mid(ChaveGeral, 1621, 10).Trim) Else Licenca_RF = 0
            If Mid(ChaveGeral, 1631, 10).Trim <> "" Then Licenca_Pocket = CInt(Mid(ChaveGeral, 1631, 10).Trim) Else Licenca_Pocket = 0
            If Mid(ChaveGeral, 1641, 10).Trim <> "" Then Licenca_TEF = CBool(Mid(ChaveGeral, 1641, 10).Trim)
            ' Multi-store mode is switched on only by a store count greater than zero. A blank
            ' field or 0 turns it off.
            If Mid(ChaveGeral, 1651, 10).Trim <> "" Then
                Licenca_Multilojas_Lojas = CInt(Mid(ChaveGeral, 1651, 10).Trim)
                If Licenca_Multilojas_Lojas > 0 Then
                    Licenca_Multilojas = True
                Else
                    Licenca_Multilojas = False
                End If
            Else
                Licenca_Multilojas = False
            End If
            If Mid(ChaveGeral, 1661, 10).Trim <> "" Then Licenca_Monitoramento = CInt(Mid(ChaveGeral, 1661, 10).Trim) Else Licenca_Monitoramento = 0
            If Mid(ChaveGeral, 1671, 100).Trim <> "" Then
                Licenca_DiretorioSite = Mid(ChaveGeral, 1671, 10).Trim
            Else
                Licenca_DiretorioSite = ""
            End If
            If Mid(ChaveGeral, 1771, 10).Trim <> "" Then
                Licenca_VersaoLiberada = Mid(ChaveGeral, 1771, 10).Trim
            Else
                Licenca_VersaoLiberada = ""
            End If

            ' When their fields are blank, ComPAF defaults to False and ComPrint defaults to True.
            If Mid(ChaveGeral, 2741, 10).Trim = "" Then 'OpcaoIFV
                UsarCLS.ComPAF = False
            Else
                UsarCLS.ComPAF = UsarCLS.CBool2(Mid(ChaveGeral, 2741, 10).Trim)
            End If
            If Mid(ChaveGeral, 2751, 10).Trim = "" Then 'OpcaoIFV
                UsarCLS.ComPrint = True
            Else
                UsarCLS.ComPrint = UsarCLS.CBool2(Mid(ChaveGeral, 2751, 10).Trim)
            End If


            If Trim(Mid(ChaveGeral, 2781, 10)) = "" Then
                Licenca_Promo = False
            Else
                Licenca_Promo = UsarCLS.CBool2(Trim(Mid(ChaveGeral, 2781, 10)))
            End If

            ' A blank field at 2751 is treated as an outdated license. The code starts the
            ' authenticator program and ends this process.
            If Trim(UCase(Mid(ChaveGeral, 2751, 10))) <> "" Then
                Licenca_Revenda = CBool(Trim(UCase(Mid(ChaveGeral, 1881, 10))))
            Else
                MsgBox("Para uso desta versão é necessário autenticar novamente esta licença.", MsgBoxStyle.Exclamation, UsarCLS.paf_nome)
                Call Shell("C:\Ms\Sellerionet\Autenticador.exe", AppWinStyle.NormalFocus)
                System.Windows.Forms.Application.Exit()
                End
            End If

            ' A reseller license replaces the trade name and adds a reseller phrase. The warning
            ' box appears only when Alerta is True.
            If Licenca_Revenda Then
                UsarCLS.ConfigNomeFantasia = " LICENCA DE REVENDA "
                UsarCLS.ConfigFraseRevenda = "ESTA LICENCA NAO PODE SER COMERCIALIZADA"
                If Alerta Then
                    MsgBox("Este aplicativo é de uso EXCLUSIVO para revendedores. Esta versão não pode ser comercializada. O uso em clientes para demo por mais de 3 dias úteis caracteriza PIRATARIA.", MsgBoxStyle.Exclamation, UsarCLS.paf_nome)
                End If
            End If


            Return True

        Catch ex As Exception
            UsarCLS.MontaMsgErro(ex.Message, True)
            UsarCLS.MontaInsertErro(ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Tests whether a file is free by renaming it to ArquivoTMP and back. A rename fails while
    ''' another process holds the file, so a successful round trip means the file can be replaced.
    ''' </summary>
    Public Function ValidaArquivoLiberado(ByVal Caminho As String, ByVal Arquivo As String, ByVal ArquivoTMP As String) As Boolean
        ' função criada para permitir a cópia do arquivo,
        ' caso ele já estiver sendo executado

        Dim Contador As Integer
        ValidaArquivoLiberado = False
        Dim Renomeado As Boolean = False
        Contador = 0
        ' Up to 80 attempts are made, with no pause between them. After 80 failures, GoTo Fim
        ' skips the True assignment and the function returns False.
        Do
            Try
                ' Renomeado keeps a retry from renaming the original again after the first rename
                ' has already succeeded. A later attempt then only retries the rename back.
                If Not Renomeado Then Rename(Caminho + Arquivo, Caminho + ArquivoTMP)
                Renomeado = True
                Rename(Caminho + ArquivoTMP, Caminho + Arquivo)
            Catch ex As Exception
                Contador = Contador + 1
                If Contador < 80 Then
                    Continue Do
                Else
                    GoTo Fim
                End If
            End Try
            Exit Do
        Loop
        ValidaArquivoLiberado = True
Fim:
    End Function

    ''' <summary>
    ''' Returns the "Contador" column from the coletor total procedure, called with the two flags in
    ''' database Boolean form. It returns an empty string when no row comes back or an error occurs.
    ''' </summary>
    Public Function SelecionaMaximoColetores(ByVal Pocket As Boolean, ByVal X64 As Boolean) As String

        SelecionaMaximoColetores = ""

        UsarCLS.RotinaErro += "_SelecionaMaximoColetores"

        Try

            If Not UsarCLS.ProcuraCampos1("Contador", UsarCLS.ConexaoDadosLocal, "Execute Coletores_Total " & CStr(UsarCLS.Formata_Booelano_Dados(Pocket)) & "," & CStr(UsarCLS.Formata_Booelano_Dados(X64)), False) Then
                SelecionaMaximoColetores = ""
                Exit Function
            Else
                SelecionaMaximoColetores = UsarCLS.Retorno1
            End If

        Catch ex As Exception
            UsarCLS.MontaMsgErro(ex.Message, True)
            UsarCLS.MontaInsertErro(ex.Message)
        End Try
    End Function

    Public Function ProdutoInsert(ByRef Terminal As Short, ByVal MesaCartao As String, ByVal EntregarMesa As String, ByVal AtendenteProduto As String, ByVal CodigoProduto As String, ByVal QuantidadeProduto As String, ByVal ContadorInteiros As String, ByVal CodigoCliente As String, ByVal LojaCliente As String, ByVal ObservacaoProduto As String, ByVal ArmazenaLimite As String, ByVal PedidoPromotor As String, ByVal ArmazenaPrePago As Boolean, ByVal CartaoMenorIdade As Boolean) As Boolean

        Dim Velocidade As String

        Dim Atendente, ImpressaoCozinha As String
        Dim AceitaGarcom, ImpressaoLocal, ImpressaoEntrada As Boolean
        Dim SituacaoProd, CodProduto, TemComposicao As String
        Dim TemImposto, CobrarServico, CobrarConsumacao, Processou, Estoque_OnLine As Boolean
        Dim Operador, QuantidadeTexto, QuantidadeValendia As String
        Dim QuantidadeVenda As Decimal
        Dim Pesavel, Qtde_Produto_Composto As Boolean
        Dim Estacao, Caixa As String
        Dim Comanda, Cupom, NomeGarcom, Preco, Tecla As String
        Dim Observacao As String
        Dim Cliente, LojaVenda, MensagemDescontoFixo As String
        Dim PedidoPromo As String
        Dim idade As Integer
        Dim Tempo_Preparo As String
        Dim HoraLanc As String
        Dim TrabalhaComposicao As Boolean
        Dim TemAdicao As String
        Dim Permitir_Venda_Fracionada, Permitir_Venda_Fracionada_Comanda As Boolean
        Dim PermitirVendaFracaoPreco, EnviarDataMovimentoPorista As String
        Dim ProdutoCreditos, ProdutoTributo As String
        Dim MenorIdade As Boolean
        '######################################################################################################
        Dim UnidadeMedidaProduto, PesavelText, InseriuFracao As String
        Dim FracaoDecimal As Boolean = False
        Dim AuxFracao As String
        '######################################################################################################

        Try

            PedidoPromo = PedidoPromotor
            Comanda = MesaCartao
            CodProduto = CodigoProduto

            '############################################################################################
            'rotina que tem por objetivo consultar os creditos do produto
            '############################################################################################
            If Not UsarCLS.ProcuraCampos15("Imposto", "Tributo", "Cobrar Serviço", "Cobrar Consumação", _
            "Quantidade Estoque", "Produto Composto", "Processado", "Estoque OnLine", "Quantidade Venda", "Menor de Idade", _
            "Permitir Venda Fracionada", "Pesável", "Nome Produto", "", "", UsarCLS.ConexaoDados, _
            "Execute Produto_Seleciona_Dados " & UsarCLS.crtNumero(CodProduto) & "," & UsarCLS.crtNumero(UsarCLS.ConfigLoja), False) Then
                MensagemErro = "Produto inexistente"
                Exit Function
            Else
                ProdutoCreditos = UsarCLS.Retorno1
                ProdutoTributo = UsarCLS.Retorno2
                CobrarServico = UsarCLS.Retorno3
                CobrarConsumacao = UsarCLS.Retorno4
                TemComposicao = UsarCLS.Retorno5
                Qtde_Produto_Composto = UsarCLS.Retorno6
                Processou = UsarCLS.Retorno7
                Estoque_OnLine = UsarCLS.Retorno8
                QuantidadeVenda = UsarCLS.Retorno9
                MenorIdade = UsarCLS.CBool2(UsarCLS.Retorno10)
                Permitir_Venda_Fracionada = UsarCLS.CBool2(UsarCLS.Retorno11)
                Permitir_Venda_Fracionada_Comanda = UsarCLS.CBool2(UsarCLS.Retorno12)
                PesavelText = UsarCLS.Retorno13
                If Estoque_OnLine And UsarCLS.Config_Vendas_Baixar_Estoque_OnLine Then
                    'rotina click and coleta
                End If
                QuantidadeTexto = QuantidadeProduto
            End If

            '############################################################################################

            If UsarCLS.CDbl2(CStr(QuantidadeVenda)) > 0 AndAlso UsarCLS.CDbl2(QuantidadeTexto) > UsarCLS.CDbl2(CStr(QuantidadeVenda)) Then
                ' A positive maximum quantity caps a single entry. For example, a maximum of 5
                ' rejects 6, while a maximum of 0 means no cap.
                MensagemErro = "Qtde excede !"
                Exit Function
            End If

            ' The base price comes from ProcuraPreco, and the discount routine must supply the
            ' final Preco. A False result is reported as the product being outside its allowed
            ' sale hours.
            If Not UsarCLS.VendaCalculoDesconto(UsarCLS.ConexaoDados, CodProduto, ProcuraPreco(CodProduto), UsarCLS.ConfigLoja, Licenca_Promo, Preco) Then
                MensagemErro = "Fora horário, código: " & CodProduto
                Exit Function
            End If

            'rotina que tem por objetivo verificar se permite ou não a fração no prduto
            If Not Permitir_Venda_Fracionada And Not Permitir_Venda_Fracionada_Comanda Then
                ' Fractional quantities are screened only when neither fraction permission is set.
                If Not UsarCLS.VerificaVendaFracionada(QuantidadeTexto) Then
                    MensagemErro = "Não permite fração, produto: " & PesavelText
                    Exit Function
                End If
            End If

            '##########################################################################################
            '21/01/2013
            'rotina criada para verificar se ja exite alguma fracao para o produto lancado
            If ParteAtual <> "" Then
                'rotina criada em 02/02/2013
                'antes de incrementar verificar se a soma das frações é a seguinte :
                If UsarCLS.CDbl2(QuantidadeTexto) = 92 Or UsarCLS.CDbl2(QuantidadeTexto) = 93 Or UsarCLS.CDbl2(QuantidadeTexto) = 94 Then
                    '   OK
                ElseIf UsarCLS.CDbl2(QuantidadeTexto) = 0.5 Or UsarCLS.CDbl2(QuantidadeTexto) = 0.25 _
                Or UsarCLS.CDbl2(QuantidadeTexto) = 0.75 Or UsarCLS.CDbl2(QuantidadeTexto) = 0.33 _
                Or UsarCLS.CDbl2(QuantidadeTexto) = 0.66 Then
                    '   OK
                Else
                    'lancar msg
                    MensagemErro = "Incompleto!"
                    Exit Function
                End If
                ' While a fraction group is open, the quantity must first be one of the accepted
                ' codes 92-94 or 0.25, 0.5, 0.75, 0.33 or 0.66. VerificarFracoes then checks that
                ' it fits what has already been accumulated.
                If Not VerificarFracoes(ParteAtual, UsarCLS.CDbl2(QuantidadeTexto)) Then
                    'msg fechar
                    MensagemErro = "Incompleto!"
                    Exit Function
                End If
            End If
            '##########################################################################################

            '#######################################################################################################################################
            '# 17/10/2011
            '#######################################################################################################################################
            '# Rotina para permitir a venda de produto fracionada
            '#######################################################################################################################################

            '##########################################################################################
            'rotina que tem por objetivo acertar a quantidade quando for fração
            If UsarCLS.CDbl2(QuantidadeTexto) = 0.5 Or UsarCLS.CDbl2(QuantidadeTexto) = 0.25 Or UsarCLS.CDbl2(QuantidadeTexto) = 0.75 Or UsarCLS.CDbl2(QuantidadeTexto) = 0.33 Or UsarCLS.CDbl2(QuantidadeTexto) = 0.66 Then
                'rotina em teste em 18/12
                'SE PARTEATUAL FOR DIFERENTE DE 0 ou 0,666 MANDAR SEM TIRADA DA DIREITA

                Dim UnidadeDecimal As Double = UsarCLS.CDbl2(ParteAtual)
                Dim DirecaoFracao As Boolean

                ' The rounding direction given to ConverteQTDE depends on the running sum: True
                ' when it is 0 (including an empty ParteAtual) or 0.666, False otherwise.
                If UnidadeDecimal = 0 Or UnidadeDecimal = 0.666 Then
                    DirecaoFracao = True
                Else
                    DirecaoFracao = False
                End If

                QuantidadeTexto = UsarCLS.ConverteQTDE(QuantidadeTexto, DirecaoFracao)

                ' The first part of a group starts the running sum, and each later part is added
                ' to it. For example, 0.25 then 0.5 gives 0.75.
                If ParteAtual = "" Then
                    ParteAtual = QuantidadeTexto
                ElseIf UsarCLS.CDbl2(ParteAtual) = 0 Then
                    ParteAtual = QuantidadeTexto
                Else
                    ParteAtual = CStr(UsarCLS.CDbl2(ParteAtual) + UsarCLS.CDbl2(QuantidadeTexto))
                End If

                ' Across the parts of one group, PrecoMaior keeps the highest unit price.
                If PrecoMaior = 0 Then
                    PrecoMaior = Preco
                Else
                    If Preco > PrecoMaior Then
                        PrecoMaior = Preco
                    End If
                End If

                ' FracaoDecimal goes to VendeProdutoMovimento so that the line is stored as a
                ' fractional sale.
                FracaoDecimal = True

            Else
                FracaoDecimal = False
            End If

            ' With this setting on, every part of an open group is charged at the group's highest
            ' price, not its own price.
            If UsarCLS.Config_Vendas_Cobrar_Fracoes_Pelo_Preco_Maior Then
                If ParteAtual <> "" Then
                    Preco = PrecoMaior
                End If
            End If

            '#######################################################################################################################################

            If Preco = "" Then
                ' An empty price stops the sale before anything is written.
                MensagemErro = "Preco nulo"
                Exit Function
            End If

            Atendente = AtendenteProduto
            'codigo do atendente deve ser numerico para compor o comando SQL
            If Trim(Atendente) <> "" AndAlso Not IsNumeric(Atendente) Then
                MensagemErro = "Produto inexistente"
                Exit Function
            End If
            ' Looks up the attendant's name for the sale line. An unknown attendant for this store
            ' rejects the item with the same message used for an unknown product.
            If Not UsarCLS.ProcuraCampos("Nome Funcionário", "", "", "", "", "", "", "", "", "", UsarCLS.ConexaoDados, "SELECT * FROM [Funcionários] WHERE [Código Funcionário] = " & crtNumero(Atendente) & " AND [Loja] = " & crtNumero(UsarCLS.ConfigLoja), False) Then
                MensagemErro = "Produto inexistente"
                Exit Function
            Else
                NomeGarcom = UsarCLS.Retorno1
            End If


            Observacao = ObservacaoProduto
            Velocidade = ContadorInteiros
            Cupom = ""
            Cliente = CodigoCliente
            LojaVenda = LojaCliente



            EnviarDataMovimentoPorista = EntregarMesa

            UsarCLS.ConfigUsuarioNome = Atendente
            ' The attendant and terminal are written into the shared configuration before the sale
            ' call, which reads them from there.
            UsarCLS.TerminalNumero = CStr(Terminal)

            ' Replacing "Ã" with "A" lets "CARTÃO" and "CARTAO" both select card mode.
            If Replace(UCase(UsarCLS.FrmVenda), "Ã", "A") = "CARTAO" Then

                ' The item is blocked when portaria registration and minor control are both on,
                ' the card is flagged as a minor's, and the product's MenorIdade flag is False.
                If UsarCLS.Config_Cartao_Cadastro_Portaria AndAlso (UsarCLS.Config_Cartao_Controle_Menor_Idade And CartaoMenorIdade And Not MenorIdade) Then
                    MensagemErro = "MENOR DE IDADE!"
                    Exit Function
                End If

                If UsarCLS.Config_Cartao_Limite And UsarCLS.CDbl2(ArmazenaLimite) > 0 And Not ArmazenaPrePago Then
                    Dim TotalConsumido As String
                    ' The amount checked is unit price times quantity. For example, a price of 10
                    ' and a quantity of 0.5 checks 5 against the limit or balance.
                    TotalConsumido = UsarCLS.CDbl2(Preco) * UsarCLS.CDbl2(QuantidadeTexto)
                    If Not UsarCLS.ConsultaLimiteDisponivel(Comanda, TotalConsumido, ArmazenaLimite, False, UsarCLS.Config_Vendas_Cobrar_Fracoes_Pelo_Preco_Maior) Then
                        MensagemErro = "EXCEDE LIMITE !"
                        Exit Function
                    End If
                ElseIf UsarCLS.Config_Cartao_Pre_Pago And ArmazenaPrePago Then
                    Dim TotalConsumido As String
                    TotalConsumido = UsarCLS.CDbl2(Preco) * UsarCLS.CDbl2(QuantidadeTexto)
                    If Not UsarCLS.ConsultaSaldoDisponivel(Comanda, TotalConsumido, Cliente, LojaVenda, False, CobrarServico, False, UsarCLS.Config_Vendas_Cobrar_Fracoes_Pelo_Preco_Maior, UsarCLS.Config_Vendas_Valor_Servico, UsarCLS.Config_Vendas_Cobrar_Servico) Then
                        MensagemErro = "EXCEDE SALDO  !"
                        Exit Function
                    End If
                End If
            End If


            ' This writes the sale line for the order. Nothing before this point touches the
            ' movement data, so every earlier rejection leaves the sale unchanged.
            If Not UsarCLS.VendeProdutoMovimento(UsarCLS.ConexaoDados, False, Comanda, Atendente, CodProduto, QuantidadeTexto, Preco, EnviarDataMovimentoPorista, "MESA ABERTA", Observacao, UsarCLS.ConfigPeriodo, "", "", Cupom, "", NomeGarcom, UsarCLS.TerminalNumero, FracaoDecimal, Velocidade, "", PedidoPromo, "", False, "", Cliente, "", "", "", False, "", Estoque_OnLine, "", UsarCLS.ConfigLoja, False, LojaVenda, False, False, UsarCLS.Config_Data_Movimento_ECF, True, UsarCLS.Config_Cartao_Happy_Hour, UsarCLS.Config_Vendas_Cobrar_Servico, False, "0") Then
                ProdutoInsert = False
                MensagemErro = "Erro ao gravar"
                Exit Function
            End If

            'grava a soma ser parada para controle do sistema de calculo de preço maior,  entra apenas uma vez para as fraçãoes (quarto, terco e meio)
            If ParteAtual <> "" Then

                If UsarCLS.Config_Vendas_Cobrar_Fracoes_Pelo_Preco_Maior Then
                    ' When higher-price mode is on, each part written triggers this stored
                    ' procedure. It receives the card, Contador_Inteiros_Atual and the current
                    ' PrecoMaior.
                    If Not UsarCLS.QueryExecuteBD(UsarCLS.ConexaoDados, "Execute Vendas_Geral_Troca_Preco_Maior " & UsarCLS.crtNumero(MesaCartao) & "," & UsarCLS.crtNumero(CStr(Contador_Inteiros_Atual)) & "," & UsarCLS.crtNumero(CStr(PrecoMaior)), False) Then
                        ProdutoInsert = False
                        MensagemErro = "Erro ao gravar"
                        Exit Function
                    End If
                End If

                ' A sum of 0.99 or more closes the group, so thirds complete it: 0.33 plus 0.66
                ' gives 0.99. Closing clears ParteAtual and PrecoMaior for the next item.
                If UsarCLS.CDbl2(ParteAtual) >= 0.99 Then
                    ParteAtual = ""
                    PrecoMaior = 0
                Else
                    ' While the group is incomplete, the counter steps down by one for each part
                    ' written.
                    Contador_Inteiros_Atual -= 1
                End If

            End If

            ProdutoInsert = True

        Catch ex As Exception
            ' An exception is reported through MensagemErro and the function returns False. Any
            ' fraction state already updated above stays as it was.
            MensagemErro = ex.Message
        End Try

    End Function

    ''' <summary>
    ''' Decides whether the value just typed can extend the running fraction sum. Each accumulated
    ''' quantity accepts only its listed follow-ups; any other sum, such as 0, returns False.
    ''' </summary>
    Public Function VerificarFracoes(ByRef ParteAtual As String, ByRef ValorDigitado As Double) As Boolean
        VerificarFracoes = False
        Try
            Dim DecimalSomado As Double = UsarCLS.CDbl2(ParteAtual)
            Select Case DecimalSomado
                Case 0.25
                    If ValorDigitado = 92 Or ValorDigitado = 94 Or ValorDigitado = 0.5 Or ValorDigitado = 0.25 Or ValorDigitado = 0.75 Then
                        VerificarFracoes = True
                    Else
                        Exit Function
                    End If
                Case 0.5
                    If ValorDigitado = 92 Or ValorDigitado = 94 Or ValorDigitado = 0.5 Or ValorDigitado = 0.25 Then
                        VerificarFracoes = True
                    Else
                        Exit Function
                    End If
                Case 0.75
                    If ValorDigitado = 94 Or ValorDigitado = 0.25 Then
                        VerificarFracoes = True
                    Else
                        Exit Function
                    End If
                ' Three-decimal variants are listed because a converted third may be stored as
                ' 0.333 or 0.666 instead of 0.33 or 0.66.
                Case 0.33, 0.66, 0.333, 0.334, 0.666, 0.667
                    If ValorDigitado = 93 Or ValorDigitado = 0.33 Or ValorDigitado = 0.66 Then
                        VerificarFracoes = True
                    End If
            End Select
        Catch ex As Exception

        End Try
    End Function

    ''' <summary>
    ''' Clears the terminal's pending sale lines, then removes its status number. Both results are
    ''' ignored and the function returns Nothing.
    ''' </summary>
    Public Function CancelaTudo(ByRef terminal As Short) As Object
        '#####################################################
        If Not DeletaRegistros(terminal) Then
        End If
        '#####################################################
        If Not UsarCLS.StatusNumeroDelete(UsarCLS.ConexaoDados, "0", CStr(terminal), UsarCLS.FrmVenda, False) Then
        End If
        '#####################################################
    End Function

    Public Function DeletaRegistros(ByRef terminal As Short) As Boolean
        DeletaRegistros = False

        ' Order "0" together with the terminal number selects which pending lines are cancelled.
        If UsarCLS.ProdutoCanceloF8("0", CStr(terminal)) Then
            DeletaRegistros = True
        End If
    End Function

    Public Function ProcuraProduto(ByRef Codigo As String) As Boolean
        ProcuraProduto = False
        Try
            Dim Consulta As String
            ' The code is passed as quoted text here, while ProcuraPreco passes the code as a
            ' number and the store as text.
            Consulta = "Execute Produto_Seleciona_Dados_Venda " & UsarCLS.Formata_Texto_Dados(Codigo) & "," & UsarCLS.crtNumero(UsarCLS.ConfigLoja)

            ' True only when the product exists for this store. The fetched values are left in
            ' UsarCLS's Retorno slots for the caller.
            If Not UsarCLS.ProcuraCampos("Nome Produto", "Pesável", "Quantidade Venda", "Créditos", "Preço Venda", "Permitir Venda Fracionada", "Unidade", "", "", "", UsarCLS.ConexaoDados, Consulta, False) Then
                ProcuraProduto = False
                Exit Function
            Else
                ProcuraProduto = True
            End If

            Exit Function
        Catch ex As Exception

        End Try

    End Function

    ''' <summary>
    ''' Returns the sale price rounded to two decimals. The lookup result is not checked, so the
    ''' value is whatever Retorno1 holds after the call.
    ''' </summary>
    Public Function ProcuraPreco(ByRef Codigo As String) As Double
        If Not UsarCLS.ProcuraCampos1("Preço Venda", UsarCLS.ConexaoDados, "Execute Produto_Seleciona_Dados_Venda  " _
      & UsarCLS.crtNumero(Codigo) & "," & UsarCLS.Formata_Texto_Dados(UsarCLS.ConfigLoja), False) Then
            'inicializar consulta caso não exista o preço definido para o produto
        End If

        ProcuraPreco = CDbl(FormatNumber(UsarCLS.CDbl2(UsarCLS.Retorno1), 2))
    End Function

    Public Function ChecaInicioPrograma(ByVal FRM As String, ByVal Operador As String, ByVal Password As String, ByVal InicioMCheff As Boolean, ByVal ComandoSQL As String, ByVal Operacao As String) As Boolean

        'parametros:  Frm= formulario
        'Operador= codigo usuario
        'password= senha usuario
        'InicioMcheff = se true é a primeira vez que esta rotina foi chamada, se false é chamada de uma subrotina (no caso true obriga a colocar a senha do usuario)
        'ComandoSQL= Comando SQL caso InicioMcheff = false
        'Operacao = qual operação foi feita, caso seja MEXER o mcheff assume que é por redigitação de senha

        ChecaInicioPrograma = False

        UsarCLS.RotinaErro += "ChecaInicioPrograma"

        Try


            Dim Nome, AutorizaInclusao, AutorizaGravacao, AutorizaExclusao, AutorizaVisualizacao As String
            Dim PassWordBD As String
            Dim UsaCLS As New ClassesSelleRioNet.ClasseSegurancaInterna
            Dim MembroPerfil As String

            'codigo do operador deve ser numerico para compor os comandos SQL
            If Not IsNumeric(Operador) Then
                ChecaInicioPrograma = False
                Exit Function
            End If

            ' The operator is concatenated straight into the command, which is why a numeric code
            ' is required above.
            If Not UsarCLS.ProcuraCampos("Senha", "Nome Funcionário", Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, UsarCLS.ConexaoDados, "Execute Funcionarios_Seleciona_Usuario " & Operador & "," & UsarCLS.ConfigLoja, False) Then
                If Operador <> "9999" Then
                    ChecaInicioPrograma = False
                    Exit Function
                End If
                ' When operator 9999 has no record, the master user is created for this store
                ' before its password is checked.
                If Not UsarCLS.UsuarioMasterInsert(UsarCLS.ConfigLoja) Then
                    ChecaInicioPrograma = False
                    Exit Function
                End If
            End If

            If Operador = "9999" Then
                ' The master password goes through its own routine, and the master user skips all
                ' access checks below.
                If UsarCLS.RetornaMasterPassword(Password) Then
                    UsarCLS.Retorno2 = "USUARIO MASTER"
                Else
                    ChecaInicioPrograma = False
                    Exit Function
                End If
            ElseIf UsaCLS.CriptografaSelleRio(UsarCLS.Retorno1.Trim, False).ToUpper <> Password.ToUpper Then
                'caso não e master e senha nao confere sai
                ChecaInicioPrograma = False
                Exit Function
            End If

            ' Retorno2 holds either the employee name from the lookup or the "USUARIO MASTER"
            ' label set above.
            Nome = UsarCLS.Retorno2.Trim

            'execucao rotina original
            'se inicio true , obriga a colocar a senha
            If Operador <> "9999" Then
                ' A first entry with no operation checks access to the whole form. Otherwise the
                ' operation name selects a single right to check.
                If InicioMCheff And Operacao = Nothing Then

                    Dim Codigo As String
                    If Not UsarCLS.ProcuraCampoBD1("Membro de Perfil", UsarCLS.ConexaoDados, "SELECT [Membro de Perfil] FROM [Funcionários] WHERE [Código Funcionário] = " & Operador & " AND [Loja] = " & UsarCLS.ConfigLoja, False) Then
                        ChecaInicioPrograma = False
                        Exit Function
                    Else
                        ' A non-zero profile number means the operator inherits that profile's
                        ' access rows. Otherwise the operator's own code is used.
                        If UsarCLS.CDbl2(UsarCLS.Retorno1) <> 0 Then
                            Codigo = UsarCLS.Retorno1
                        Else
                            Codigo = Operador
                        End If
                    End If
                    If Not UsarCLS.ProcuraCampos1("Código Funcionário", UsarCLS.ConexaoDados, "Execute FuncionariosAcessoSelect " & Codigo & "," & UsarCLS.Formata_Texto_Dados(FRM) & "," & UsarCLS.crtNumero(UsarCLS.ConfigLoja), False) Then
                        ChecaInicioPrograma = False
                        Exit Function
                    End If

                Else

                    ' Only one of the four flags is 1 for a recognised operation. An unrecognised
                    ' name leaves all four unset.
                    If Operacao = "Incluir" Then
                        AutorizaInclusao = 1
                        AutorizaGravacao = 0
                        AutorizaExclusao = 0
                        AutorizaVisualizacao = 0
                    End If
                    If Operacao = "Gravar" Then
                        AutorizaInclusao = 0
                        AutorizaGravacao = 1
                        AutorizaExclusao = 0
                        AutorizaVisualizacao = 0
                    End If
                    If Operacao = "Excluir" Then
                        AutorizaInclusao = 0
                        AutorizaGravacao = 0
                        AutorizaExclusao = 1
                        AutorizaVisualizacao = 0
                    End If
                    If Operacao = "Visualizar" Then
                        AutorizaInclusao = 0
                        AutorizaGravacao = 0
                        AutorizaExclusao = 0
                        AutorizaVisualizacao = 1
                    End If

                    If Not UsarCLS.ChecaDireitoAcesso(FRM, Operador, "1", AutorizaInclusao, AutorizaGravacao, AutorizaExclusao, AutorizaVisualizacao) Then
                        ChecaInicioPrograma = False
                        Exit Function
                    End If

                End If
            End If

            ChecaInicioPrograma = True

        Catch ex As Exception
            UsarCLS.MontaMsgErro(ex.Message, True)
            UsarCLS.MontaInsertErro(ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Turns Brazilian-formatted number text into SQL-ready text by dropping thousands dots and
    ''' turning the decimal comma into a dot. For example, "1.234,56" becomes "1234.56", and Nothing
    ''' or blank gives "0".
    ''' </summary>
    Public Function crtNumero(ByVal Texto As String) As String
        Try
            If Texto = vbNullString Then
                crtNumero = "0"
            Else
                If Trim(Texto) = "" Then
                    crtNumero = "0"
                Else
                    Texto = Replace(Texto, ".", "")
                    Texto = Replace(Texto, ",", ".")
                    crtNumero = Texto
                End If
            End If
        Catch ex As Exception
            MensagemErro = ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Walks the windows at the same level as form f and returns True when one has a title exactly
    ''' equal to Nome.
    ''' </summary>
    Public Function Findtask(ByRef f As System.Windows.Forms.Form, ByRef Nome As String) As Boolean
        Try
            Findtask = False
            Dim hWnd As Integer = GetWindow(f.Handle.ToInt32, 0)
            Dim hTask As Integer = 0
            Dim Caption As String
            Dim lenCaption As Integer

            While hWnd <> 0
                lenCaption = GetWindowTextLength(hWnd)
                ' The buffer is one character longer than the title to hold the terminating null.
                ' A title "Caixa" (5 characters) therefore reads back as "Caixa" followed by
                ' Chr(0).
                Caption = Space(lenCaption + 1)
                lenCaption = GetWindowText(hWnd, Caption, lenCaption + 1)

                If lenCaption > 0 Then
                    ' The trailing Chr(0) is appended so the comparison matches the null that
                    ' GetWindowText leaves in the buffer.
                    If Caption = Nome + Chr(0) Then
                        hTask = hWnd
                    End If
                End If

                hWnd = GetWindow(hWnd, 2)
            End While

            ' If more than one window matches, hTask keeps the last one found, but the result is
            ' True either way.
            If hTask > 0 Then
                Findtask = True
            Else
                Exit Function
            End If
        Catch ex As Exception
            UsarCLS.MontaMsgErro(ex.Message, True)
            UsarCLS.MontaInsertErro(ex.Message)
        End Try

    End Function

End Module
