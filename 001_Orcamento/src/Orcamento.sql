-- Schema of the Orcamento database: the tables EditaMaterial reads and writes, each column at the
-- index the code reads it from.
CREATE TABLE Pecas (NomeTabela nvarchar(50), Tipo nvarchar(50), Peça nvarchar(50), NomePeca nvarchar(50),
    Campo4 nvarchar(50), Campo5 nvarchar(50), Material nvarchar(50), Campo7 nvarchar(50), Campo8 nvarchar(50),
    Campo9 nvarchar(50), Campo10 nvarchar(50), Campo11 nvarchar(50), Campo12 nvarchar(50),
    RevestimentoExt nvarchar(50), RevestimentoInt nvarchar(50), FitaEsq nvarchar(50), FitaAcima nvarchar(50),
    FitaDir nvarchar(50), FitaAbaixo nvarchar(50), Outros nvarchar(50));
CREATE TABLE Chapas (Codigo nvarchar(50), Descricao nvarchar(100), Base float, Altura float, Espessura float,
    Preco float, Desperdicio float, Campo7 nvarchar(50), Campo8 nvarchar(50), Campo9 nvarchar(50),
    Campo10 nvarchar(50), Imagem nvarchar(255), Campo12 nvarchar(50), Fita nvarchar(50));
CREATE TABLE Fitas (Codigo nvarchar(50), Descricao nvarchar(100), Largura float, Espessura float, Preco float);
CREATE TABLE Revestimento (Codigo nvarchar(50), Descricao nvarchar(100), Preco float);
CREATE TABLE Outros (Codigo nvarchar(50), Descricao nvarchar(100), Preco float);
CREATE TABLE OutrosEscolhidosTabelas (NomeTabela nvarchar(50), Codigo nvarchar(50), TipoMovel nvarchar(50),
    Descricao nvarchar(100), Peca nvarchar(50), NomePeca nvarchar(50), Campo6 nvarchar(50), Valor float,
    Quantidade float, ValorTotal float, TipoFix nvarchar(50), Dist1 float, Dist2 float);
CREATE TABLE TabelasAjusteTipoPeca (TabelaAjuste int, TipoMovel nvarchar(50), Peca nvarchar(50));
