-- Stand-in data: a small sample of the CEP database (Jet file and the CEP SQL Server catalog),
-- only the tables and columns that CEP and CEP.PlanoMaquina query. Make the file with:
--   sqlite3 stubs/Dados/CEP.db < stubs/Dados/CEP.sql
CREATE TABLE LOG_FAIXA_UF (UFE_SG TEXT PRIMARY KEY, UFE_NO TEXT, UFE_CEP_INI TEXT, UFE_CEP_FIM TEXT);
INSERT INTO LOG_FAIXA_UF VALUES
('AC','Acre','69900000','69999999'),('AL','Alagoas','57000000','57999999'),
('AM','Amazonas','69000000','69299999'),('AP','Amapá','68900000','68999999'),
('BA','Bahia','40000000','48999999'),('CE','Ceará','60000000','63999999'),
('DF','Distrito Federal','70000000','72799999'),('ES','Espírito Santo','29000000','29999999'),
('GO','Goiás','72800000','76799999'),('MA','Maranhão','65000000','65999999'),
('MG','Minas Gerais','30000000','39999999'),('MS','Mato Grosso do Sul','79000000','79999999'),
('MT','Mato Grosso','78000000','78899999'),('PA','Pará','66000000','68899999'),
('PB','Paraíba','58000000','58999999'),('PE','Pernambuco','50000000','56999999'),
('PI','Piauí','64000000','64999999'),('PR','Paraná','80000000','87999999'),
('RJ','Rio de Janeiro','20000000','28999999'),('RN','Rio Grande do Norte','59000000','59999999'),
('RO','Rondônia','76800000','76999999'),('RR','Roraima','69300000','69399999'),
('RS','Rio Grande do Sul','90000000','99999999'),('SC','Santa Catarina','88000000','89999999'),
('SE','Sergipe','49000000','49999999'),('SP','São Paulo','01000000','19999999'),
('TO','Tocantins','77000000','77999999');

CREATE TABLE LOG_LOCALIDADE (LOC_NU_SEQUENCIAL INTEGER PRIMARY KEY, LOC_NO TEXT, LOC_NOSUB TEXT,
  UFE_SG TEXT, CEP TEXT);
INSERT INTO LOG_LOCALIDADE VALUES
(7043,'Rio de Janeiro','Rio de Janeiro','RJ','20000000'),
(6915,'Niterói','Niterói','RJ','24000000'),
(6970,'Petrópolis','Petrópolis','RJ','25600000'),
(9668,'São Paulo','São Paulo','SP','01000000'),
(8886,'Campinas','Campinas','SP','13000000');

CREATE TABLE LOG_BAIRRO (BAI_NU_SEQUENCIAL INTEGER PRIMARY KEY, UFE_SG TEXT, LOC_NU_SEQUENCIAL INTEGER,
  BAI_NO TEXT, BAI_NO_ABREV TEXT);
INSERT INTO LOG_BAIRRO VALUES
(12175,'RJ',7043,'Centro','Centro'),
(12180,'RJ',7043,'Cidade Nova','Cid Nova'),
(12205,'RJ',7043,'Copacabana','Copacabana'),
(12254,'RJ',7043,'Ipanema','Ipanema'),
(12343,'RJ',7043,'Tijuca','Tijuca'),
(11880,'RJ',6915,'Icaraí','Icaraí'),
(11870,'RJ',6915,'Centro','Centro'),
(11960,'RJ',6970,'Centro','Centro'),
(11975,'RJ',6970,'Valparaíso','Valparaíso'),
(1007,'SP',9668,'Sé','Sé'),
(1017,'SP',9668,'Bela Vista','B Vista'),
(1133,'SP',9668,'Pinheiros','Pinheiros'),
(2380,'SP',8886,'Centro','Centro'),
(2391,'SP',8886,'Cambuí','Cambuí');

CREATE TABLE LOG_LOGRADOURO (LOG_NU_SEQUENCIAL INTEGER PRIMARY KEY, UFE_SG TEXT, LOC_NU_SEQUENCIAL INTEGER,
  LOG_NO TEXT, LOG_NO_SEM_ACENTO TEXT, LOG_TIPO_LOGRADOURO TEXT, LOG_COMPLEMENTO TEXT,
  BAI_NU_SEQUENCIAL_INI INTEGER, BAI_NU_SEQUENCIAL_FIM INTEGER, CEP TEXT);
INSERT INTO LOG_LOGRADOURO VALUES
(400101,'RJ',7043,'Rio Branco','Rio Branco','Avenida','- até 99/100',12175,NULL,'20040020'),
(400102,'RJ',7043,'Rio Branco','Rio Branco','Avenida','- de 101/102 ao fim',12175,NULL,'20090003'),
(400103,'RJ',7043,'Primeiro de Março','Primeiro de Marco','Rua',NULL,12175,NULL,'20010000'),
(400104,'RJ',7043,'São José','Sao Jose','Rua',NULL,12175,NULL,'20010020'),
(400105,'RJ',7043,'Presidente Vargas','Presidente Vargas','Avenida',NULL,12175,12180,'20071000'),
(400106,'RJ',7043,'Mauá','Maua','Praça',NULL,12175,NULL,'20081240'),
(400107,'RJ',7043,'Nossa Senhora de Copacabana','Nossa Senhora de Copacabana','Avenida',NULL,12205,NULL,'22020001'),
(400108,'RJ',7043,'Barata Ribeiro','Barata Ribeiro','Rua',NULL,12205,NULL,'22011001'),
(400109,'RJ',7043,'Visconde de Pirajá','Visconde de Piraja','Rua',NULL,12254,NULL,'22410002'),
(400110,'RJ',7043,'Conde de Bonfim','Conde de Bonfim','Rua',NULL,12343,NULL,'20520050'),
(400111,'RJ',7043,'São Francisco Xavier','Sao Francisco Xavier','Rua',NULL,12343,NULL,'20550011'),
(400112,'RJ',6915,'Moreira César','Moreira Cesar','Rua',NULL,11880,NULL,'24230050'),
(400113,'RJ',6915,'Amaral Peixoto','Amaral Peixoto','Avenida',NULL,11870,NULL,'24020071'),
(400114,'RJ',6970,'do Imperador','do Imperador','Rua',NULL,11960,NULL,'25620000'),
(400115,'RJ',6970,'Washington Luiz','Washington Luiz','Avenida',NULL,11975,NULL,'25685000'),
(400201,'SP',9668,'Direita','Direita','Rua',NULL,1007,NULL,'01002000'),
(400202,'SP',9668,'Paulista','Paulista','Avenida','- até 610 - lado par',1017,NULL,'01310000'),
(400203,'SP',9668,'Augusta','Augusta','Rua',NULL,1017,1133,'01304001'),
(400204,'SP',9668,'Teodoro Sampaio','Teodoro Sampaio','Rua',NULL,1133,NULL,'05405000'),
(400205,'SP',8886,'Barão de Jaguara','Barao de Jaguara','Rua',NULL,2380,NULL,'13015001'),
(400206,'SP',8886,'Coronel Quirino','Coronel Quirino','Rua',NULL,2391,NULL,'13025001');

CREATE TABLE PLCentralizadoresBribetro (Id INTEGER PRIMARY KEY, Nome TEXT);
INSERT INTO PLCentralizadoresBribetro VALUES (10,'CTC BENFICA'),(20,'CTC CIDADE NOVA'),(30,'CTC NOVA IGUAÇU');

CREATE TABLE PLDirecoesBribetro (Id INTEGER PRIMARY KEY, DR TEXT, Inicio TEXT, Fim TEXT, Etiqueta TEXT,
  Centralizador TEXT);
INSERT INTO PLDirecoesBribetro VALUES
(1,'RJ','20000-000','20699-999','CIDADE NOVA - CID / LOCAL','CTC CIDADE NOVA'),
(2,'RJ','20700-000','21999-999','BENFICA A / LOCAL','CTC BENFICA'),
(3,'RJ','22000-000','22599-999','CIDADE NOVA - CID / LOCAL','CTC CIDADE NOVA'),
(4,'RJ','22600-000','23799-999','BENFICA B / LOCAL','CTC BENFICA'),
(5,'RJ','24000-000','24999-999','CIDADE NOVA - TTO A / LOCAL','CTC CIDADE NOVA'),
(6,'RJ','25000-000','26649-999','NOVA IGUAÇU / LOCAL','CTC NOVA IGUAÇU'),
(7,'RJ','26650-000','28999-999','NOVA IGUAÇU / ESTADUAL','CTC NOVA IGUAÇU');
