-- Parte 003 (issues 7 y 8): contabilidad electrónica y repositorio Guardata, proyectos, CRM de hoteles y books del back end destino.
CREATE TABLE eConfigGralENC (
    NUM_DOC INT NOT NULL PRIMARY KEY,
    IdProyectoGuardata INT NULL,
    PathProyectoGuardata NVARCHAR(260) NULL
);

CREATE TABLE epolizaENC (
    NUM_DOC INT NOT NULL PRIMARY KEY,
    IDGUARDATA INT NULL
);

-- Proyectos de Guardata con licencia en este sistema (CHK_NET CLS_Project.GetProjectFromSys).
CREATE TABLE chkProyectos (
    IdProyecto INT NOT NULL PRIMARY KEY,
    EbookServer NVARCHAR(100) NULL,
    EbookUser NVARCHAR(100) NULL,
    EbookPassword NVARCHAR(100) NULL,
    EbookDatabase NVARCHAR(100) NULL,
    PasswordServer NVARCHAR(100) NULL,
    PasswordUser NVARCHAR(100) NULL,
    PasswordPassword NVARCHAR(100) NULL,
    PasswordDatabase NVARCHAR(100) NULL
);

-- Repositorio Guardata: comprobantes (columnas de CLS_gMaestraInfo.DataBaseFieldName) y sus grupos.
CREATE TABLE gMaestraENC (
    Num_Doc INT NOT NULL PRIMARY KEY,
    IdPDF INT NULL,
    AgrupacionId INT NULL,
    Anio INT NULL,
    Mes NVARCHAR(20) NULL,
    Cancelado BIT NULL,
    FechaTimbrado NVARCHAR(30) NULL,
    Origen NVARCHAR(50) NULL,
    UUID NVARCHAR(36) NULL,
    Serie NVARCHAR(25) NULL,
    Folio NVARCHAR(40) NULL,
    RFCEmisor NVARCHAR(13) NULL,
    RFCReceptor NVARCHAR(13) NULL,
    RazonSocialEmisor NVARCHAR(200) NULL,
    RazonSocialReceptor NVARCHAR(200) NULL,
    Subtotal FLOAT NULL,
    Iva FLOAT NULL,
    Total FLOAT NULL,
    Xml NVARCHAR(MAX) NULL,
    TipoComprobante NVARCHAR(10) NULL,
    Moneda NVARCHAR(10) NULL
);

CREATE TABLE gGruposComprobantesENC (
    NUM_DOC INT NOT NULL PRIMARY KEY,
    GruposNombreId NVARCHAR(50) NULL,
    IdgMaestra INT NULL
);

-- CRM local: hoteles, sus compañías (campos de CLS_HotelCompanyInfo) y la relación hotel-compañía.
CREATE TABLE crmHotelENC (
    NUM_DOC INT NOT NULL PRIMARY KEY,
    Nombre NVARCHAR(100) NULL
);

CREATE TABLE crmHotelCompanyENC (
    NUM_DOC INT NOT NULL PRIMARY KEY,
    OriEmp INT NULL
,
    CveCia NVARCHAR(100) NULL,
    NomCia NVARCHAR(100) NULL,
    TypTab NVARCHAR(100) NULL,
    Otro19 NVARCHAR(100) NULL,
    Otro20 NVARCHAR(100) NULL,
    Ciudad NVARCHAR(100) NULL,
    CodPos NVARCHAR(100) NULL,
    Coloni NVARCHAR(100) NULL,
    Direcc NVARCHAR(100) NULL,
    Email NVARCHAR(100) NULL,
    Estado NVARCHAR(100) NULL,
    Fax NVARCHAR(100) NULL,
    Pais NVARCHAR(100) NULL,
    RazonS NVARCHAR(100) NULL,
    RFC NVARCHAR(100) NULL,
    Telefo NVARCHAR(100) NULL,
    FolCed NVARCHAR(100) NULL,
    Conta1 NVARCHAR(100) NULL,
    Conta2 NVARCHAR(100) NULL,
    Conta3 NVARCHAR(100) NULL,
    PuesC1 NVARCHAR(100) NULL,
    PuesC2 NVARCHAR(100) NULL,
    PuesC3 NVARCHAR(100) NULL,
    Email1 NVARCHAR(100) NULL,
    Email2 NVARCHAR(100) NULL,
    Email3 NVARCHAR(100) NULL,
    ExtC1 NVARCHAR(100) NULL,
    ExtC2 NVARCHAR(100) NULL,
    ExtC3 NVARCHAR(100) NULL,
    TelC1 NVARCHAR(100) NULL,
    TelC2 NVARCHAR(100) NULL,
    TelC3 NVARCHAR(100) NULL,
    CvSeme NVARCHAR(100) NULL
);

CREATE TABLE crmHotelCompanyRelationENC (
    NUM_DOC INT NOT NULL PRIMARY KEY,
    IdHotel INT NULL,
    IdCompany INT NULL
);

-- Books del back end MINETRA destino que replica CLS_HotelCompanyBAL.
CREATE TABLE F_TAB_EST (
    NUM_DOC INT NOT NULL PRIMARY KEY,
    oriemp BIT NULL
,
    clave NVARCHAR(100) NULL,
    desc1 NVARCHAR(100) NULL,
    typtab NVARCHAR(100) NULL,
    otro19 NVARCHAR(100) NULL,
    otro20 NVARCHAR(100) NULL
);

CREATE TABLE F_TABCIA73 (
    NUM_DOC INT NOT NULL PRIMARY KEY,
    cvecia73 NVARCHAR(100) NULL,
    nomcia73 NVARCHAR(100) NULL,
    typtab73 NVARCHAR(100) NULL,
    ciudad73 NVARCHAR(100) NULL,
    codpos73 NVARCHAR(100) NULL,
    coloni73 NVARCHAR(100) NULL,
    direcc73 NVARCHAR(100) NULL,
    email_73 NVARCHAR(100) NULL,
    estado73 NVARCHAR(100) NULL,
    fax___73 NVARCHAR(100) NULL,
    pais__73 NVARCHAR(100) NULL,
    razons73 NVARCHAR(100) NULL,
    rfc___73 NVARCHAR(100) NULL,
    telefo73 NVARCHAR(100) NULL,
    folced73 NVARCHAR(100) NULL,
    conta173 NVARCHAR(100) NULL,
    conta273 NVARCHAR(100) NULL,
    conta373 NVARCHAR(100) NULL,
    puesc173 NVARCHAR(100) NULL,
    puesc273 NVARCHAR(100) NULL,
    puesc373 NVARCHAR(100) NULL,
    email173 NVARCHAR(100) NULL,
    email273 NVARCHAR(100) NULL,
    email373 NVARCHAR(100) NULL,
    extc1_73 NVARCHAR(100) NULL,
    extc2_73 NVARCHAR(100) NULL,
    extc3_73 NVARCHAR(100) NULL,
    telc1_73 NVARCHAR(100) NULL,
    telc2_73 NVARCHAR(100) NULL,
    telc3_73 NVARCHAR(100) NULL,
    cvseme73 NVARCHAR(100) NULL,
    status73 NVARCHAR(100) NULL
);

INSERT INTO dbBLOQUES (cve_bloq, des_bloq, tab_enc, tab_det, folio, cve_plantilla) VALUES (250, N'eConfigGral', N'eConfigGralENC', NULL, 1, NULL);
INSERT INTO dbBLOQUES (cve_bloq, des_bloq, tab_enc, tab_det, folio, cve_plantilla) VALUES (251, N'epoliza', N'epolizaENC', NULL, 0, NULL);
INSERT INTO dbBLOQUES (cve_bloq, des_bloq, tab_enc, tab_det, folio, cve_plantilla) VALUES (252, N'gMaestra', N'gMaestraENC', NULL, 0, NULL);
INSERT INTO dbBLOQUES (cve_bloq, des_bloq, tab_enc, tab_det, folio, cve_plantilla) VALUES (253, N'gGruposComprobantes', N'gGruposComprobantesENC', NULL, 0, NULL);
INSERT INTO dbBLOQUES (cve_bloq, des_bloq, tab_enc, tab_det, folio, cve_plantilla) VALUES (254, N'crmHotel', N'crmHotelENC', NULL, 0, NULL);
INSERT INTO dbBLOQUES (cve_bloq, des_bloq, tab_enc, tab_det, folio, cve_plantilla) VALUES (255, N'crmHotelCompany', N'crmHotelCompanyENC', NULL, 0, NULL);
INSERT INTO dbBLOQUES (cve_bloq, des_bloq, tab_enc, tab_det, folio, cve_plantilla) VALUES (256, N'crmHotelCompanyRelation', N'crmHotelCompanyRelationENC', NULL, 0, NULL);
INSERT INTO dbBLOQUES (cve_bloq, des_bloq, tab_enc, tab_det, folio, cve_plantilla) VALUES (257, N'F_TAB_EST', N'F_TAB_EST', NULL, 0, NULL);
INSERT INTO dbBLOQUES (cve_bloq, des_bloq, tab_enc, tab_det, folio, cve_plantilla) VALUES (258, N'F_TABCIA73', N'F_TABCIA73', NULL, 0, NULL);
INSERT INTO eConfigGralENC (NUM_DOC, IdProyectoGuardata, PathProyectoGuardata) VALUES (1, 1, N'guardata');
