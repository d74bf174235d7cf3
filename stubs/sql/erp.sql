-- Stands in for the host ERP's database (connection "ERP"), which ComumDAL reads through
-- DataBaseDAL.QuerySimples. Only the tables, columns and functions its SQL names; no rows.

create or replace table tabaux (
    tabela varchar(40) not null,
    codigo varchar(10),
    descricao varchar(100)
);

create or replace table naturezasnew (
    natureza varchar(10) primary key,
    operacaodevolucao smallint
);

create or replace table empresas (
    empresa varchar(6) not null,
    exercicio smallint not null,
    cnpj varchar(18),
    idempregador varchar(20),
    razaosocial varchar(150),
    matriz varchar(6),
    planoproprio char(1),
    tipocontabil varchar(10),
    spedpiscofins varchar(10),
    tcentrocusto smallint,
    contabilizaret smallint,
    primary key (empresa, exercicio)
);

create or replace table municipios (
    municipio varchar(7) primary key,
    nome varchar(100)
);

create or replace table fornecedores (
    empresa varchar(6) not null,
    fornecedor int not null,
    razaosocial varchar(150),
    primary key (empresa, fornecedor)
);

create or replace table clientes (
    empresa varchar(6) not null,
    cliente int not null,
    razaosocial varchar(150),
    primary key (empresa, cliente)
);

-- competencia is "MMyyyy"; fechado is non-zero once the period is closed.
create or replace table empresacompetencias (
    empresa varchar(6) not null,
    competencia varchar(6) not null,
    tipolucro varchar(10),
    fechado smallint,
    primary key (empresa, competencia)
);

create or replace table gdsystriggers (
    table_ varchar(64) not null,
    trigger_ varchar(64) not null
);

delimiter //

-- The text with its accented letters and cedillas replaced by plain ones.
create or replace function gd_semacento(ptexto varchar(1000)) returns varchar(1000) deterministic
begin
    declare strDe varchar(50) default 'áàãâäéèêëíìîïóòõôöúùûüçñÁÀÃÂÄÉÈÊËÍÌÎÏÓÒÕÔÖÚÙÛÜÇÑ';
    declare strPara varchar(50) default 'aaaaaeeeeiiiiooooouuuucnAAAAAEEEEIIIIOOOOOUUUUCN';
    declare i int default 1;
    while i <= char_length(strDe) do
        set ptexto = replace(ptexto, substr(strDe, i, 1), substr(strPara, i, 1));
        set i = i + 1;
    end while;
    return ptexto;
end //

-- The field when it is filled, otherwise the default.
create or replace function gd_returnfield(pcampo varchar(255), ppadrao varchar(255)) returns varchar(255) deterministic
begin
    return coalesce(nullif(pcampo, ''), ppadrao);
end //

-- 1 when the company's period is closed and so is that of every branch (matriz = company).
create or replace function gd_filiaismesfechado(pempresa varchar(6), pcompetencia varchar(6)) returns smallint reads sql data
begin
    return exists (select 1 from empresacompetencias ec where ec.empresa = pempresa and ec.competencia = pcompetencia and coalesce(ec.fechado, 0) <> 0)
        and not exists (select 1 from empresas f left join empresacompetencias ec on ec.empresa = f.empresa and ec.competencia = pcompetencia
                        where f.matriz = pempresa and f.exercicio = right(pcompetencia, 4) and coalesce(ec.fechado, 0) = 0);
end //

-- The company whose register holds the suppliers (or clients) of a company in an exercicio:
-- its matrix, or the company itself when it has none.
create or replace function gd_empresafornecedor(pempresa varchar(6), pexercicio smallint) returns varchar(6) reads sql data
begin
    return coalesce((select gd_returnfield(e.matriz, e.empresa) from empresas e where e.empresa = pempresa and e.exercicio = pexercicio), pempresa);
end //

create or replace function gd_empresacliente(pempresa varchar(6), pexercicio smallint) returns varchar(6) reads sql data
begin
    return gd_empresafornecedor(pempresa, pexercicio);
end //

delimiter ;
