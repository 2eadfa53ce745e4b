-- The tables that CRTPES reads, with a few sample person types for the example.
DROP TABLE IF EXISTS TIPO_PESSOA;
DROP TABLE IF EXISTS PARAMETRO_EMPRESA;

-- tppTipoFisJur and tppPesFisCadastro: 1 means yes.
CREATE TABLE TIPO_PESSOA (
    tppCodTipoPessoa CHAR(2) PRIMARY KEY,
    tppDenominacao VARCHAR(60),
    tppTipoFisJur SMALLINT,
    tppPesFisCadastro SMALLINT,
    tppCodAgrupMatr VARCHAR(10),
    tppCodRetencao VARCHAR(10)
);

CREATE TABLE PARAMETRO_EMPRESA (
    parEmpCodEmpresa VARCHAR(10),
    parEmpNroSequencial INTEGER,
    parEmpConteudoParam VARCHAR(255),
    PRIMARY KEY (parEmpCodEmpresa, parEmpNroSequencial)
);

INSERT INTO TIPO_PESSOA VALUES
    ('AU', 'Autônomo', 1, 0, '02', '0588'),
    ('ES', 'Estrangeiro', 1, 1, '04', '0473'),
    ('PF', 'Pessoa Física', 1, 1, '01', '0561'),
    ('PJ', 'Pessoa Jurídica', 0, 1, '03', '1708');
