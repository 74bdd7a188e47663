CREATE TABLE Parametros (Codigo NVARCHAR(50), Descricao NVARCHAR(100), Valor INT);
CREATE TABLE CodigoTipo (Codigo NVARCHAR(50), Tipo NVARCHAR(50));
