-- Stands in for the portal's database (connection "Portal"), which PortalDAL reads
-- through DataBaseBLL. Only the tables and columns its SQL names; no rows. Emission dates are
-- DATE, so the 'yyyy-MM-dd' literals of ToSQL take whole days.

create or replace table perfil_escritorio (
    id_perfil_escritorio int auto_increment primary key,
    cnpj varchar(18),
    liberado smallint
);

create or replace table perfil_cliente (
    id_perfil_cliente int auto_increment primary key,
    id_perfil_escritorio int not null,
    cnpj varchar(18),
    liberado smallint
);

create or replace table cfe (
    id_perfil_cliente int not null,
    chave_cfe varchar(44) not null,
    data_emissao date,
    arquivo_xml longtext
);

create or replace table manifestacaodestinatario (
    id_perfil_cliente int not null,
    chavenfe varchar(44) not null,
    dataemissao date,
    statusdownloadretorno varchar(3),
    xmldownload longtext
);

create or replace table xml_receita (
    id_perfil_cliente int not null,
    chave_nfe varchar(44) not null,
    data_emissao date,
    tipo smallint,
    nfe_retorno_status int,
    nfe_retorno_xml longtext
);

create or replace table nfse (
    id_perfil_cliente int not null,
    codigoverificacao varchar(50) not null,
    dataemissao date,
    arquivoxml longtext
);
