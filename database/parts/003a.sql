-- Parte 003 (issue 5, marco de books). Acuerdo con issue 6: registro eClient -> tabla dbEmpresasENC, eSupplier -> dbProveedoresENC
-- (issue 6 crea esas dos tablas; aquí van sus renglones del registro, cve_bloq 150-249). Contactos: eEndUserENC(NUM_DOC, ClientId, Nombre, Email, Telefono).
INSERT INTO dbBLOQUES (cve_bloq, des_bloq, tab_enc, tab_det, folio, cve_plantilla) VALUES (150, N'eClient', N'dbEmpresasENC', NULL, 0, 150);
INSERT INTO dbBLOQUES (cve_bloq, des_bloq, tab_enc, tab_det, folio, cve_plantilla) VALUES (151, N'eSupplier', N'dbProveedoresENC', NULL, 0, 151);
INSERT INTO dbBLOQUES (cve_bloq, des_bloq, tab_enc, tab_det, folio, cve_plantilla) VALUES (152, N'eSupplierUser', N'eSupplierUserENC', NULL, 0, NULL);
INSERT INTO dbBLOQUES (cve_bloq, des_bloq, tab_enc, tab_det, folio, cve_plantilla) VALUES (153, N'eEndUser', N'eEndUserENC', NULL, 0, NULL);
INSERT INTO dbBLOQUES (cve_bloq, des_bloq, tab_enc, tab_det, folio, cve_plantilla) VALUES (154, N'eBank', N'eBankENC', NULL, 0, NULL);
INSERT INTO dbBLOQUES (cve_bloq, des_bloq, tab_enc, tab_det, folio, cve_plantilla) VALUES (155, N'Agenda_Sistema', N'Agenda_SistemaENC', NULL, 0, NULL);
INSERT INTO dbBLOQUES (cve_bloq, des_bloq, tab_enc, tab_det, folio, cve_plantilla) VALUES (156, N'eCountry', N'eCountryENC', NULL, 0, NULL);
INSERT INTO dbBLOQUES (cve_bloq, des_bloq, tab_enc, tab_det, folio, cve_plantilla) VALUES (157, N'eState', N'eStateENC', NULL, 0, NULL);
INSERT INTO dbBLOQUES (cve_bloq, des_bloq, tab_enc, tab_det, folio, cve_plantilla) VALUES (158, N'eSalesExecutive', N'eSalesExecutiveENC', NULL, 0, NULL);

-- Tablas de encabezado de esos books.
CREATE TABLE eEndUserENC (NUM_DOC INT NOT NULL PRIMARY KEY, ClientId INT NULL, Nombre NVARCHAR(200) NULL, Email NVARCHAR(200) NULL, Telefono NVARCHAR(100) NULL);
CREATE TABLE eSupplierUserENC (NUM_DOC INT NOT NULL PRIMARY KEY, ClientId INT NULL, Nombre NVARCHAR(200) NULL, Email NVARCHAR(200) NULL, Telefono NVARCHAR(100) NULL);
CREATE TABLE eBankENC (NUM_DOC INT NOT NULL PRIMARY KEY, Clave NVARCHAR(10) NULL, NombreCorto NVARCHAR(100) NULL);
CREATE TABLE Agenda_SistemaENC (NUM_DOC INT NOT NULL PRIMARY KEY, ClientId INT NULL, Fecha DATETIME NULL, Asunto NVARCHAR(250) NULL);
CREATE TABLE eCountryENC (NUM_DOC INT NOT NULL PRIMARY KEY, Clave NVARCHAR(10) NULL, Nombre NVARCHAR(100) NULL);
CREATE TABLE eStateENC (NUM_DOC INT NOT NULL PRIMARY KEY, Clave NVARCHAR(10) NULL, Nombre NVARCHAR(100) NULL, IdPais INT NULL);
CREATE TABLE eSalesExecutiveENC (NUM_DOC INT NOT NULL PRIMARY KEY, cveEjecutivo NVARCHAR(50) NULL, Nombre NVARCHAR(200) NULL);

-- Plantillas de los books y sus campos guardados.
CREATE TABLE dbPLANTILLAS (Id INT NOT NULL PRIMARY KEY, Description NVARCHAR(100) NOT NULL, Version NVARCHAR(20) NULL);
CREATE TABLE dbPLANTILLAS_CAMPOS (Id INT NOT NULL PRIMARY KEY, TemplateId INT NOT NULL, FieldName NVARCHAR(100) NOT NULL, SectionType NVARCHAR(1) NULL,
    Description NVARCHAR(200) NULL, FieldType NVARCHAR(20) NULL, Length INT NULL, Hide BIT NULL, HelpId INT NULL, ParentField NVARCHAR(100) NULL,
    FilterField NVARCHAR(100) NULL, BindingField NVARCHAR(100) NULL);
INSERT INTO dbPLANTILLAS (Id, Description, Version) VALUES (150, N'eClient', N'4.7.0.9');
INSERT INTO dbPLANTILLAS (Id, Description, Version) VALUES (151, N'eSupplier', N'4.7.0.9');
INSERT INTO dbPLANTILLAS_CAMPOS (Id, TemplateId, FieldName, SectionType, Description, FieldType, Length, Hide, HelpId, BindingField) VALUES (150, 150, N'IdPais', N'E', N'País', N'NUMERO', 100, 1, 0, NULL);
INSERT INTO dbPLANTILLAS_CAMPOS (Id, TemplateId, FieldName, SectionType, Description, FieldType, Length, Hide, HelpId, BindingField) VALUES (151, 150, N'IdEstado', N'E', N'Estado', N'NUMERO', 100, 1, 0, NULL);
INSERT INTO dbPLANTILLAS_CAMPOS (Id, TemplateId, FieldName, SectionType, Description, FieldType, Length, Hide, HelpId, BindingField) VALUES (152, 150, N'CveCtaContable', N'E', N'Cuenta Contable', N'CLAVE', 50, 1, 0, NULL);
INSERT INTO dbPLANTILLAS_CAMPOS (Id, TemplateId, FieldName, SectionType, Description, FieldType, Length, Hide, HelpId, BindingField) VALUES (153, 150, N'cxpFormaPago', N'E', N'Forma de Pago', N'CLAVE', 100, 1, 0, NULL);
INSERT INTO dbPLANTILLAS_CAMPOS (Id, TemplateId, FieldName, SectionType, Description, FieldType, Length, Hide, HelpId, BindingField) VALUES (154, 150, N'UsoCFDI', N'E', N'Uso CFDI', N'CLAVE', 100, 0, 0, NULL);
INSERT INTO dbPLANTILLAS_CAMPOS (Id, TemplateId, FieldName, SectionType, Description, FieldType, Length, Hide, HelpId, BindingField) VALUES (155, 150, N'cveEjecutivo', N'E', N'Ejecutivo de Ventas', N'CLAVE', 50, 0, 0, N'cveEjecutivo');
INSERT INTO dbPLANTILLAS_CAMPOS (Id, TemplateId, FieldName, SectionType, Description, FieldType, Length, Hide, HelpId, BindingField) VALUES (156, 151, N'CveCtaContable', N'E', N'Cuenta Contable', N'CLAVE', 50, 1, 0, NULL);
INSERT INTO dbPLANTILLAS_CAMPOS (Id, TemplateId, FieldName, SectionType, Description, FieldType, Length, Hide, HelpId, BindingField) VALUES (157, 151, N'cxpFormaPago', N'E', N'Forma de Pago', N'CLAVE', 100, 1, 0, NULL);
INSERT INTO dbPLANTILLAS_CAMPOS (Id, TemplateId, FieldName, SectionType, Description, FieldType, Length, Hide, HelpId, BindingField) VALUES (158, 151, N'UsoCFDI', N'E', N'Uso CFDI', N'CLAVE', 100, 0, 0, NULL);

-- Ayudas, subconjuntos, agendas e integradores (Id asignado como el mayor + 1).
CREATE TABLE dbTAB_EST (Id INT NOT NULL PRIMARY KEY, Description NVARCHAR(100) NOT NULL, Code NVARCHAR(50) NULL, Field1 NVARCHAR(100) NULL, Field2 NVARCHAR(100) NULL,
    Header1 NVARCHAR(100) NULL, Header2 NVARCHAR(100) NULL, TableName NVARCHAR(100) NULL, Status INT NULL);
CREATE TABLE dbSUBCONJUNTOS (Id INT NOT NULL PRIMARY KEY, Code NVARCHAR(50) NOT NULL, Title NVARCHAR(100) NULL, SourceId INT NULL, SourceType INT NULL,
    AllowEdit BIT NULL, AllowNew BIT NULL, DisplayEmailButton BIT NULL, DisplayExcelButton BIT NULL, DisplayPreviewButton BIT NULL);
CREATE TABLE dbAGENDAS (Id INT NOT NULL PRIMARY KEY, BookId INT NULL, Code NVARCHAR(50) NOT NULL, Name NVARCHAR(100) NULL, Description NVARCHAR(250) NULL,
    Help1Id INT NULL, EsAvanzada NVARCHAR(1) NULL);
CREATE TABLE dbINTEGRADORES (Id INT NOT NULL PRIMARY KEY, BookId INT NULL, Clave NVARCHAR(50) NOT NULL, Nombre NVARCHAR(100) NULL, Descripcion NVARCHAR(250) NULL,
    ScheduleId INT NULL, UsarAgenda BIT NULL);
CREATE TABLE dbINTEGRADOR_SUBCONJUNTOS (Id INT NOT NULL PRIMARY KEY, IntegradorId INT NULL, SubconjuntoId INT NULL, SubconjuntoName NVARCHAR(100) NULL);
CREATE TABLE dbINTEGRADOR_PESTANAS (Id INT NOT NULL PRIMARY KEY, BookId INT NULL, IdConfiguracion INT NULL, OrderIndex INT NULL, PageName NVARCHAR(100) NULL,
    PageDescription NVARCHAR(250) NULL, RelationFieldName NVARCHAR(100) NULL, RelationType INT NULL);
