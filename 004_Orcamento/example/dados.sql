INSERT INTO Parametros (Codigo, Descricao, Valor) VALUES ('Tampos', 'Deixar os tampos fora da lista', 1);
INSERT INTO CodigoTipo (Codigo, Tipo) VALUES ('AER', 'Aereo');
INSERT INTO CodigoTipo (Codigo, Tipo) VALUES ('PUX', 'Puxador');
