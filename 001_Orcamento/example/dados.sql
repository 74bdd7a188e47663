-- Example data for the schema in ../src/Orcamento.sql: one budget table, COZINHA1.
INSERT INTO TabelasAjusteTipoPeca (TabelaAjuste, TipoMovel, Peca) VALUES (1, 'INF', 'lateral'), (2, 'TOT', 'ptabrir'),
    (3, 'INF', 'cxmoldura'), (4, 'INT', 'totinternos'), (5, 'INF', 'infgavetas'), (6, 'TOT', 'totgavetas'),
    (7, 'INF', 'bases'), (8, 'TOT', 'fundo_gv'), (9, 'INF', 'fundo'), (10, 'INF', 'rodape');
INSERT INTO Pecas (NomeTabela, Tipo, Peça, NomePeca, Material, RevestimentoExt, RevestimentoInt, FitaEsq, FitaAcima, FitaDir, FitaAbaixo, Outros)
    VALUES ('COZINHA1', 'INF', 'lateral', 'Lateral', ' C18C ', 'R3 ', ' ', 'F3', 'F1', '', '', '1');
INSERT INTO Pecas (NomeTabela, Tipo, Peça, NomePeca, Material) VALUES
    ('COZINHA1', 'TOT', 'ptabrir', 'Porta de Abrir', ' C18B '), ('COZINHA1', 'TOT', 'ptbasc', 'Porta Basculante', ' C18B '),
    ('COZINHA1', 'TOT', 'gaveta', 'Frente da Gaveta', ' C18B '), ('COZINHA1', 'INF', 'prateleira', 'Prateleira', ' C18B '),
    ('COZINHA1', 'INT', 'lateral', 'Lateral Interna', ' C18B '), ('COZINHA1', 'INT', 'prateleira', 'Prateleira Interna', ' C18B '),
    ('COZINHA1', 'INT', 'basei', 'Base Interna', ' C18B '), ('COZINHA1', 'INT', 'topo', 'Topo Interno', ' C18B '),
    ('COZINHA1', 'INT', 'fundo', 'Fundo Interno', ' C18B '), ('COZINHA1', 'INF', 'fundo', 'Fundo', ' C18B '),
    ('COZINHA1', 'INF', 'gaveta', 'Frente da Gaveta', ' C18B '), ('COZINHA1', 'INF', 'cont_fre', 'Contra-Frente', ' C18B '),
    ('COZINHA1', 'INF', 'lat_gavi', 'Lateral da Gaveta', ' C18B '), ('COZINHA1', 'INF', 'tras_gav', 'Traseira da Gaveta', ' C18B '),
    ('COZINHA1', 'TOT', 'cont_fre', 'Contra-Frente', ' C18B '), ('COZINHA1', 'INT', 'gaveta', 'Frente da Gaveta Interna', ' C18B '),
    ('COZINHA1', 'INF', 'tampo', 'Tampo', ' C18B '), ('COZINHA1', 'INF', 'espelho', 'Espelho', ' C18B '),
    ('COZINHA1', 'TOT', 'fundo_gv', 'Fundo da Gaveta', ' C18B '), ('COZINHA1', 'INT', 'fundo_gv', 'Fundo da Gaveta Interna', ' C18B ');
INSERT INTO Chapas (Codigo, Descricao, Espessura, Preco, Imagem, Fita) VALUES
    ('C18B', 'MDF Branco 18mm', 18, 120, '', 'F1'), ('C18C', 'MDF Carvalho 18mm', 18, 180, '001_Orcamento/example/carvalho.png', 'F2'),
    ('C15B', 'MDF Branco 15mm', 15, 100, '', 'F1'), ('C18P', 'MDF Preto 18mm', 18, 150, '', 'F9');
INSERT INTO Fitas (Codigo, Descricao, Largura, Preco) VALUES ('F1', 'Fita Branca 22mm', 22, 1.5), ('F2', 'Fita Carvalho 22mm', 22, 2), ('F3', 'Fita Preta 22mm', 22, 2);
INSERT INTO Revestimento (Codigo, Descricao, Preco) VALUES ('R1', 'Laminado Branco', 30), ('R2', 'Laminado Carvalho', 45), ('R3', 'Laminado Preto', 40);
INSERT INTO Outros (Codigo, Descricao, Preco) VALUES ('O1', 'Dobradiça', 12.5), ('O2', 'Puxador', 20), ('O3', 'Corrediça', 35);
INSERT INTO OutrosEscolhidosTabelas (NomeTabela, Codigo, TipoMovel, Descricao, Peca, NomePeca, Valor, Quantidade, ValorTotal, TipoFix, Dist1, Dist2)
    VALUES ('COZINHA1', ' O1', 'INF', 'Dobradiça', 'lateral', 'lateral', 12.5, 2, 25, 'NENHUM', 0, 0);
