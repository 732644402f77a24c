-- TelviVik database: the SIS_* tables and parameter tables that the library's SQL names, with the
-- columns of the INSERTs without column lists in their order. Then the smallest seed for the example.

CREATE TABLE SIS_USUARIO (
    Codigo varchar(64) PRIMARY KEY,
    Senha varchar(25),
    Situacao smallint NOT NULL DEFAULT 0,          -- 1: disabled
    TipoUsuario smallint,                          -- 1: user of modules 9 and 21 (option 9/3)
    SenhaTipoValidade smallint NOT NULL DEFAULT 0, -- 1: permanent password
    SenhaDataAlteracao date,
    SenhaPrazoValidade smallint NOT NULL DEFAULT 30,
    SenhaValidadeMinima smallint NOT NULL DEFAULT 0,
    SenhaTrocaProxAcesso smallint NOT NULL DEFAULT 0,
    DataAcessoAtu date,
    HoraAcessoAtu varchar(8),
    EstacaoAcessoAtu varchar(64),
    TentativasSemSucessoAtu smallint DEFAULT 0,
    DataAcessoAnt date,
    HoraAcessoAnt varchar(8),
    EstacaoAcessoAnt varchar(64),
    TentativasSemSucessoAnt smallint DEFAULT 0
);

CREATE TABLE SIS_ADMIN (
    UserID varchar(64) PRIMARY KEY,
    Senha varchar(25),
    DataAcessoAtu date,
    HoraAcessoAtu varchar(8),
    EstacaoAcessoAtu varchar(64),
    TentativasSemSucessoAtu smallint DEFAULT 0,
    DataAcessoAnt date,
    HoraAcessoAnt varchar(8),
    EstacaoAcessoAnt varchar(64),
    TentativasSemSucessoAnt smallint DEFAULT 0
);

CREATE TABLE SIS_PERFIL (
    Codigo integer PRIMARY KEY,
    Supervisor smallint NOT NULL,  -- 0: supervisor, 2: super manager, otherwise operator
    Privilegios char(4) NOT NULL   -- include, query, change, delete: '1' or '0' each
);

CREATE TABLE SIS_USUARIO_PERFIL (
    CodUsuario varchar(64) NOT NULL,
    CodPerfil integer NOT NULL
);

CREATE TABLE SIS_PERFIL_MODULO (
    CodPerfil integer NOT NULL,
    NroModulo smallint NOT NULL
);

CREATE TABLE SIS_PERFIL_RESTRICAO (
    CodPerfil integer NOT NULL,
    DiaSemana smallint NOT NULL,      -- 1: Sunday .. 7: Saturday
    InicioRestricao char(4) NOT NULL, -- HHMM
    FimRestricao char(4) NOT NULL     -- HHMM
);

CREATE TABLE SIS_USUARIO_HIST_SENHA (
    Codigo varchar(64) NOT NULL,
    DataAlteracao date NOT NULL,
    SenhaAnterior varchar(25)
);

CREATE TABLE SIS_OPCAO_MODULO (
    cfgNroModulo smallint NOT NULL,
    cfgNroOpcao smallint NOT NULL,
    cfgTipo smallint NOT NULL,  -- 0 string, 1 integer, 2 decimal, 3 date
    cfgValorString varchar(255),
    cfgValorInt integer,
    cfgValorDec numeric(18, 4),
    cfgValorData date
);

CREATE TABLE SIS_TRILHA_EXECUCAO (
    audIdUsuario varchar(64),
    audCodEmpresa varchar(3),
    audDataExecucao date,
    audHoraExecucao varchar(8),
    audEstacao varchar(64),
    audModulo smallint,
    audOperacao varchar(255)
);

CREATE TABLE SIS_ESTACAO_TRABALHO (
    NomeEstacao varchar(64) NOT NULL,
    NroEstacao smallint NOT NULL
);

CREATE TABLE PARAMETRO_GLOBAL (
    parGloNroSequencial integer NOT NULL,
    parGloConteudoParam varchar(255)
);

CREATE TABLE PARAMETRO_EMPRESA (
    parEmpCodEmpresa varchar(3) NOT NULL,
    parEmpNroSequencial integer NOT NULL,
    parEmpConteudoParam varchar(255)
);

CREATE TABLE PARAMETRO_FILIAL (
    parFilCodEmpresa varchar(3) NOT NULL,
    parFilNroFilial smallint NOT NULL,
    parFilNroSequencial integer NOT NULL,
    parFilConteudoParam varchar(255)
);

CREATE TABLE EMPRESA ();

-- Seed: one operator profile and one operator who chooses a password at first access.
INSERT INTO SIS_PERFIL (Codigo, Supervisor, Privilegios) VALUES (1, 1, '1100');
INSERT INTO SIS_PERFIL_MODULO (CodPerfil, NroModulo) VALUES (1, 1);
INSERT INTO SIS_USUARIO (Codigo, SenhaTrocaProxAcesso) VALUES ('OPERADOR', 1);
INSERT INTO SIS_USUARIO_PERFIL (CodUsuario, CodPerfil) VALUES ('OPERADOR', 1);
