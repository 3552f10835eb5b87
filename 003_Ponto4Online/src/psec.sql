-- Esquema do banco psec.dat (SQLite): as tabelas e colunas que o servidor, o ClienteGPRS e o
-- ComunicacaoPrimmeAcesso usam. O passo de início (iniciar.sh) cria psec.dat a partir deste arquivo.

CREATE TABLE configs (
    nome TEXT PRIMARY KEY,
    valor TEXT
);

CREATE TABLE equipamentos (
    id INTEGER PRIMARY KEY,
    codigo INTEGER NOT NULL,
    descricao TEXT,
    tipo INTEGER NOT NULL,
    versao_epron INTEGER,
    tipo_com INTEGER NOT NULL DEFAULT 1,
    on_line BOOLEAN NOT NULL DEFAULT 1,
    catraca BOOLEAN NOT NULL DEFAULT 0,
    controlar_giro BOOLEAN NOT NULL DEFAULT 0,
    porta_com INTEGER,
    ip TEXT
);

-- id = equipamentos.tipo dos relógios de terceiros (100 em diante)
CREATE TABLE equipamentos_modelos (
    id INTEGER PRIMARY KEY,
    marca TEXT NOT NULL,
    descricao TEXT
);

CREATE TABLE funcionarios (
    id INTEGER PRIMARY KEY,
    n_identificador TEXT,
    nome TEXT,
    pis TEXT
);

CREATE TABLE funcionarios_digitais (
    id INTEGER PRIMARY KEY,
    funcionario_id INTEGER NOT NULL REFERENCES funcionarios(id),
    dedo INTEGER,
    template BLOB,
    template_memo TEXT,
    template_codigo TEXT,
    template_qualidade INTEGER,
    master BOOLEAN NOT NULL DEFAULT 0,
    tipo_biometria INTEGER
);

-- Ponto4DLL: batidas importadas (clsREGS_OFFLINE.ImportaBatidas) e acessos negados (AcessosNegados)
CREATE TABLE batidas (
    id INTEGER PRIMARY KEY,
    funcionario_id INTEGER NOT NULL REFERENCES funcionarios(id),
    data DATETIME NOT NULL,
    hora TEXT NOT NULL,
    equipamento_id INTEGER,
    saida BOOLEAN NOT NULL DEFAULT 0,
    funcao TEXT,
    nsr TEXT
);

CREATE TABLE acessos_negados (
    id INTEGER PRIMARY KEY,
    n_identificador TEXT,
    data DATETIME NOT NULL,
    hora TEXT NOT NULL,
    mensagem TEXT,
    equipamento_id INTEGER,
    saida BOOLEAN NOT NULL DEFAULT 0
);

INSERT INTO configs (nome, valor) VALUES ('IPServidor', '127.0.0.1');
INSERT INTO configs (nome, valor) VALUES ('IPServidorManual', 'TRUE');

-- Relógios Dimep e Madis Rodbel (WatchCommOnline): os modelos (equipamentos.tipo) e a empresa que
-- EnviarEmpresaMadisDimep manda ao relógio (a primeira por id).
INSERT INTO equipamentos_modelos (id, marca, descricao) VALUES (100, 'DIMEP', 'Relógio Dimep');
INSERT INTO equipamentos_modelos (id, marca, descricao) VALUES (101, 'MADIS RODBEL', 'Relógio Madis Rodbel');

CREATE TABLE empresas (
    id INTEGER PRIMARY KEY,
    razao_social TEXT NOT NULL,
    local TEXT,
    documento TEXT,
    cei TEXT,
    tipo INTEGER NOT NULL DEFAULT 0
);
