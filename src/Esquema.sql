-- Database schema of the comandas administrator (T-SQL, plainest form).
-- Every table and stored procedure that the program's SQL names.
CREATE TABLE [Configurações] ([Nome] varchar(100) PRIMARY KEY, [Valor] varchar(255))
GO
CREATE TABLE [Versões] ([Programa] varchar(100), [Versão] varchar(20), [Computador] varchar(100), [Data] datetime)
GO
CREATE TABLE [Log Erros] ([Data] datetime, [Rotina] varchar(255), [Mensagem] varchar(4000))
GO
CREATE TABLE [Cartoes Gerados] ([Cartão] int PRIMARY KEY, [Código Cliente] int, [Nome Cliente] varchar(100), [Valor Consumação Homem] money DEFAULT 0, [Valor Consumação Mulher] money DEFAULT 0, [Limite] money DEFAULT 0, [Homem] bit DEFAULT 1, [Consumação] money DEFAULT 0, [Loja Cliente] int DEFAULT 1, [Pre Pago] bit DEFAULT 0, [Menor de Idade] bit DEFAULT 0)
GO
CREATE TABLE [Espera] ([Nº Controle] int, [Número Pessoas] int, [Nome] varchar(100), [Data Operação] datetime, [Reserva] varchar(100), [Data Fim] datetime, [Encerrado] bit DEFAULT 0)
GO
CREATE TABLE [Movimentação] ([Mesa] int, [Situação] varchar(20), [Encerrado] bit DEFAULT 0, [Gerado] bit DEFAULT 0, [Código Produto] int, [Nome Produto] varchar(100), [Quantidade] float, [Preço] money, [Contador Inteiros] int, [Cobrar Serviço] bit DEFAULT 1, [Terminal] varchar(10), [Código Funcionário] int, [Nome Funcionário] varchar(100), [Loja] int, [Data Movimento] datetime, [Desconto] money DEFAULT 0, [Observação] varchar(100))
GO
CREATE TABLE [Mesas Agrupadas] ([Mesa Principal] int, [Mesa Agrupada] int)
GO
CREATE TABLE [Coletores] ([Coletor] int PRIMARY KEY, [GUID] varchar(50), [Hora] varchar(20), [Loja] varchar(50), [SelleRio] int, [Versão] varchar(20), [Data] datetime, [Pocket] bit, [X64] bit)
GO
CREATE TABLE [Estoque] ([Código Produto] int, [Loja] int, [Nome Produto] varchar(100), [Preço Venda] money DEFAULT 0, [Créditos] float DEFAULT 0, [Imposto] varchar(10), [Tributo] varchar(10), [Cobrar Serviço] bit DEFAULT 1, [Cobrar Consumação] bit DEFAULT 1, [Quantidade Estoque] float DEFAULT 0, [Produto Composto] bit DEFAULT 0, [Processado] bit DEFAULT 0, [Estoque OnLine] bit DEFAULT 0, [Quantidade Venda] float DEFAULT 0, [Menor de Idade] bit DEFAULT 0, [Permitir Venda Fracionada] bit DEFAULT 0, [Pesável] bit DEFAULT 0, [Unidade] varchar(5), [Grupo] int, [Subgrupo] int, [Hora Inicial Venda] varchar(5), [Hora Final Venda] varchar(5))
GO
CREATE TABLE [Funcionários] ([Código Funcionário] int, [Loja] int, [Nome Funcionário] varchar(100), [Senha] varchar(50), [Membro de Perfil] int DEFAULT 0)
GO
CREATE TABLE [Funcionários Acesso] ([Código Funcionário] int, [Loja] int, [Formulário] varchar(100), [Incluir] bit DEFAULT 0, [Gravar] bit DEFAULT 0, [Excluir] bit DEFAULT 0, [Visualizar] bit DEFAULT 0)
GO
CREATE TABLE [Observações] ([Código Observação] int, [Descrição] varchar(100))
GO
CREATE TABLE [Grupo Subgrupo] ([Loja] int, [Grupo] int, [Subgrupo] int, [Descrição] varchar(100))
GO
CREATE TABLE [Motivos Cancelamento] ([Código Motivo] int, [Descrição] varchar(100))
GO
CREATE TABLE [Observações Subgrupos] ([Código Observação] int, [Subgrupo] int)
GO
CREATE TABLE [Setores de Impressão RF] ([Setor] int, [Descrição] varchar(100), [Impressora] varchar(100))
GO
CREATE PROCEDURE Coletores_Select @Coletor int, @GUID varchar(50) AS
SELECT [Coletor], [GUID], [Versão] FROM [Coletores] WHERE [Coletor] = @Coletor
GO
CREATE PROCEDURE Coletores_Insert @Coletor int, @GUID varchar(50), @Hora varchar(20), @Loja varchar(50), @SelleRio int, @Versao varchar(20), @Data datetime, @Pocket bit, @X64 bit AS
INSERT INTO [Coletores] ([Coletor], [GUID], [Hora], [Loja], [SelleRio], [Versão], [Data], [Pocket], [X64]) VALUES (@Coletor, @GUID, @Hora, @Loja, @SelleRio, @Versao, @Data, @Pocket, @X64)
GO
CREATE PROCEDURE Coletores_Update @Coletor int, @GUID varchar(50), @Hora varchar(20), @Loja varchar(50), @SelleRio int, @Versao varchar(20), @Data datetime, @Pocket bit, @X64 bit AS
UPDATE [Coletores] SET [GUID] = @GUID, [Hora] = @Hora, [Loja] = @Loja, [SelleRio] = @SelleRio, [Versão] = @Versao, [Data] = @Data, [Pocket] = @Pocket, [X64] = @X64 WHERE [Coletor] = @Coletor
GO
CREATE PROCEDURE Coletores_Total @Pocket bit, @X64 bit AS
SELECT COUNT(*) AS [Contador] FROM [Coletores] WHERE [Pocket] = @Pocket AND [X64] = @X64
GO
CREATE PROCEDURE Produto_Seleciona_Dados @Codigo int, @Loja int AS
SELECT [Imposto], [Tributo], [Cobrar Serviço], [Cobrar Consumação], [Quantidade Estoque], [Produto Composto], [Processado], [Estoque OnLine], [Quantidade Venda], [Menor de Idade], [Permitir Venda Fracionada], [Pesável], [Nome Produto] FROM [Estoque] WHERE [Código Produto] = @Codigo AND [Loja] = @Loja
GO
CREATE PROCEDURE Produto_Seleciona_Dados_Venda @Codigo int, @Loja int AS
SELECT [Nome Produto], [Pesável], [Quantidade Venda], [Créditos], [Preço Venda], [Permitir Venda Fracionada], [Unidade] FROM [Estoque] WHERE [Código Produto] = @Codigo AND [Loja] = @Loja
GO
CREATE PROCEDURE Funcionarios_Seleciona_Usuario @Codigo int, @Loja int AS
SELECT [Senha], [Nome Funcionário] FROM [Funcionários] WHERE [Código Funcionário] = @Codigo AND [Loja] = @Loja
GO
CREATE PROCEDURE FuncionariosAcessoSelect @Codigo int, @Formulario varchar(100), @Loja int AS
SELECT [Código Funcionário] FROM [Funcionários Acesso] WHERE [Código Funcionário] = @Codigo AND [Formulário] = @Formulario AND [Loja] = @Loja
GO
CREATE PROCEDURE Vendas_Seleciona_Infos_Cartao_Gerado @Cartao int AS
SELECT C.[Código Cliente], C.[Nome Cliente], C.[Valor Consumação Homem], C.[Valor Consumação Mulher], ISNULL((SELECT SUM(M.[Quantidade] * M.[Preço]) FROM [Movimentação] M WHERE M.[Mesa] = C.[Cartão] AND M.[Gerado] = 0), 0) AS [Consumido], C.[Limite], C.[Homem], C.[Consumação], C.[Loja Cliente], C.[Pre Pago], C.[Menor de Idade] FROM [Cartoes Gerados] C WHERE C.[Cartão] = @Cartao
GO
CREATE PROCEDURE Vendas_Geral_Troca_Preco_Maior @Mesa int, @Contador int, @Preco money AS
UPDATE [Movimentação] SET [Preço] = @Preco WHERE [Mesa] = @Mesa AND [Contador Inteiros] = @Contador AND [Gerado] = 0
GO
CREATE TABLE [Status Números] ([Número] int, [Terminal] varchar(10), [Tipo] varchar(20), [Data] datetime)
GO
CREATE TABLE [Happy Hour] ([Loja] int, [Código Produto] int, [Desconto] float DEFAULT 0)
GO
CREATE TABLE [Promoções] ([Código Produto] int, [Loja] int, [Hora Inicial] varchar(5), [Hora Final] varchar(5), [Preço Promoção] money)
GO
CREATE TABLE [Clientes] ([Código Cliente] int, [Loja] int, [Saldo Pré Pago] money DEFAULT 0)
GO
CREATE TABLE [Impressos GECF] ([Comando] varchar(10), [Data] datetime, [Computador] varchar(100), [Número] int, [Tipo] varchar(20), [Texto] text, [Descrição] varchar(100), [Impresso] bit DEFAULT 0)
GO
