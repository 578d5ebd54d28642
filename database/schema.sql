-- Esquema de la base de datos del sistema (T-SQL que aceptan SQL Server y el sustituto de stubs/SqlServer).
-- El mismo script sirve a cada base que abre el código: sistema, Estuder, repositorio Guardata, destino de replicación.

-- Registro de libros: cada libro con su tabla de encabezado, su último folio y su plantilla.
CREATE TABLE dbBLOQUES (
    cve_bloq INT NOT NULL PRIMARY KEY,
    des_bloq NVARCHAR(100) NOT NULL,
    tab_enc NVARCHAR(100) NOT NULL,
    tab_det NVARCHAR(100) NULL,
    folio INT NOT NULL DEFAULT 0,
    cve_plantilla INT NULL
);

-- Configuración del envío de correo.
CREATE TABLE dbCONFIG99 (
    SendingMethod NVARCHAR(20) NULL,
    Credentials NVARCHAR(MAX) NULL,
    NameApp NVARCHAR(100) NULL,
    ApiKey NVARCHAR(200) NULL,
    Sender NVARCHAR(200) NULL
);

-- Parte 001: libro de productos (eProduct) y los libros que su reporte une (eCurrency, eProductCategory).
CREATE TABLE eProductENC (
    NUM_DOC INT NOT NULL PRIMARY KEY,
    Clave NVARCHAR(50) NULL,
    Descripcion NVARCHAR(200) NULL,
    DescripcionLarga NVARCHAR(MAX) NULL,
    IdCategoria INT NULL,
    ValorUnitario DECIMAL(18,4) NULL,
    Impuesto DECIMAL(18,4) NULL,
    IdMoneda INT NULL,
    CveCtaContable NVARCHAR(50) NULL,
    CodigoProducto NVARCHAR(50) NULL,
    Medida NVARCHAR(20) NULL,
    factor_con NVARCHAR(20) NULL,
    Cve_Ingred NVARCHAR(50) NULL,
    PrecioMinimo DECIMAL(18,4) NULL,
    PrecioMaximo DECIMAL(18,4) NULL,
    IEPS DECIMAL(18,4) NULL,
    AfectaExistencia INT NULL,
    ClaveProdServ NVARCHAR(10) NULL,
    ClaveUnidad NVARCHAR(10) NULL,
    Descuento NVARCHAR(20) NULL,
    ValidaCtaContable BIT NULL,
    CostoFijo DECIMAL(18,4) NULL,
    CuentaCompaq INT NULL,
    Esrecurrente BIT NULL,
    impuesto_multid INT NULL,
    ObjetoImp NVARCHAR(2) NULL,
    Empaque NVARCHAR(20) NULL,
    Agrupacion1 NVARCHAR(50) NULL,
    Agrupacion2 NVARCHAR(50) NULL,
    CanEmp DECIMAL(18,4) NULL,
    CanUM DECIMAL(18,4) NULL,
    CantidadMinima DECIMAL(18,4) NULL,
    CantidadMaxima DECIMAL(18,4) NULL,
    PrecioDeVenta2 DECIMAL(18,4) NULL,
    PrecioDeVenta3 DECIMAL(18,4) NULL,
    PrecioDeVenta4 DECIMAL(18,4) NULL,
    Peso DECIMAL(18,4) NULL,
    Impuestos NVARCHAR(50) NULL,
    Impuestos_multid INT NULL,
    Exis_TeorC DECIMAL(18,4) NULL,
    Exis_TeorU DECIMAL(18,4) NULL,
    Ult_Prec DECIMAL(18,4) NULL,
    fha_ent DATETIME NULL,
    Ult_Prsa DECIMAL(18,4) NULL,
    fhaSal DATETIME NULL,
    RazonSocialProveedor NVARCHAR(200) NULL,
    RFCProveedor NVARCHAR(13) NULL,
    DesactivarProducto BIT NULL,
    AgrupadorSAT NVARCHAR(50) NULL
);

CREATE TABLE eCurrencyENC (
    NUM_DOC INT NOT NULL PRIMARY KEY,
    Currency05 NVARCHAR(50) NULL
);

CREATE TABLE eProductCategoryENC (
    NUM_DOC INT NOT NULL PRIMARY KEY,
    Name01 NVARCHAR(100) NULL
);

INSERT INTO dbBLOQUES (cve_bloq, des_bloq, tab_enc, tab_det, folio, cve_plantilla) VALUES (100, N'eProduct', N'eProductENC', NULL, 0, NULL);
INSERT INTO dbBLOQUES (cve_bloq, des_bloq, tab_enc, tab_det, folio, cve_plantilla) VALUES (101, N'eCurrency', N'eCurrencyENC', NULL, 1, NULL);
INSERT INTO dbBLOQUES (cve_bloq, des_bloq, tab_enc, tab_det, folio, cve_plantilla) VALUES (102, N'eProductCategory', N'eProductCategoryENC', NULL, 1, NULL);
INSERT INTO eCurrencyENC (NUM_DOC, Currency05) VALUES (1, N'MXN');
INSERT INTO eProductCategoryENC (NUM_DOC, Name01) VALUES (1, N'General');

-- Parte 003, marco de books: registro de eClient (dbEmpresasENC), eSupplier (dbProveedoresENC) y los books de sus ayudas,
-- plantillas y objetos de interfaz. Contactos: eEndUserENC(NUM_DOC, ClientId, Nombre, Email, Telefono).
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
INSERT INTO dbPLANTILLAS_CAMPOS (Id, TemplateId, FieldName, SectionType, Description, FieldType, Length, Hide, HelpId, BindingField) VALUES (155, 150, N'cveEjecutivo', N'E', N'Ejecutivo de Ventas', N'CLAVE', 50, 0, 1, N'cveEjecutivo');
INSERT INTO dbPLANTILLAS_CAMPOS (Id, TemplateId, FieldName, SectionType, Description, FieldType, Length, Hide, HelpId, BindingField) VALUES (156, 151, N'CveCtaContable', N'E', N'Cuenta Contable', N'CLAVE', 50, 1, 0, NULL);
INSERT INTO dbPLANTILLAS_CAMPOS (Id, TemplateId, FieldName, SectionType, Description, FieldType, Length, Hide, HelpId, BindingField) VALUES (157, 151, N'cxpFormaPago', N'E', N'Forma de Pago', N'CLAVE', 100, 1, 0, NULL);
INSERT INTO dbPLANTILLAS_CAMPOS (Id, TemplateId, FieldName, SectionType, Description, FieldType, Length, Hide, HelpId, BindingField) VALUES (158, 151, N'UsoCFDI', N'E', N'Uso CFDI', N'CLAVE', 100, 0, 0, NULL);

-- Ayudas, subconjuntos, agendas e integradores (Id asignado como el mayor + 1).
CREATE TABLE dbTAB_EST (Id INT NOT NULL PRIMARY KEY, Description NVARCHAR(100) NOT NULL, Code NVARCHAR(50) NULL, Field1 NVARCHAR(100) NULL, Field2 NVARCHAR(100) NULL,
    Header1 NVARCHAR(100) NULL, Header2 NVARCHAR(100) NULL, TableName NVARCHAR(100) NULL, Status INT NULL);
-- La ayuda de ejecutivos del campo cveEjecutivo de eClient, como la crea CLS_EjecutivoVentasBAL.GetOrCreateHelpCveEjecutivo.
INSERT INTO dbTAB_EST (Id, Description, Code, Field1, Field2, Header1, Header2, TableName, Status) VALUES (1, N'AYUDA-EjecutivosVentas', N'AF4-158', N'cveEjecutivo', N'Nombre', N'Clave', N'Ejecutivo', N'eSalesExecutiveENC', 1);
CREATE TABLE dbSUBCONJUNTOS (Id INT NOT NULL PRIMARY KEY, Code NVARCHAR(50) NOT NULL, Title NVARCHAR(100) NULL, SourceId INT NULL, SourceType INT NULL,
    AllowEdit BIT NULL, AllowNew BIT NULL, DisplayEmailButton BIT NULL, DisplayExcelButton BIT NULL, DisplayPreviewButton BIT NULL);
CREATE TABLE dbAGENDAS (Id INT NOT NULL PRIMARY KEY, BookId INT NULL, Code NVARCHAR(50) NOT NULL, Name NVARCHAR(100) NULL, Description NVARCHAR(250) NULL,
    Help1Id INT NULL, EsAvanzada NVARCHAR(1) NULL);
CREATE TABLE dbINTEGRADORES (Id INT NOT NULL PRIMARY KEY, BookId INT NULL, Clave NVARCHAR(50) NOT NULL, Nombre NVARCHAR(100) NULL, Descripcion NVARCHAR(250) NULL,
    ScheduleId INT NULL, UsarAgenda BIT NULL);
CREATE TABLE dbINTEGRADOR_SUBCONJUNTOS (Id INT NOT NULL PRIMARY KEY, IntegradorId INT NULL, SubconjuntoId INT NULL, SubconjuntoName NVARCHAR(100) NULL);
CREATE TABLE dbINTEGRADOR_PESTANAS (Id INT NOT NULL PRIMARY KEY, BookId INT NULL, IdConfiguracion INT NULL, OrderIndex INT NULL, PageName NVARCHAR(100) NULL,
    PageDescription NVARCHAR(250) NULL, RelationFieldName NVARCHAR(100) NULL, RelationType INT NULL);

-- Parte 003, clientes y proveedores: tablas de encabezado de eClient (dbEmpresasENC) y eSupplier (dbProveedoresENC), una columna por campo del template;
-- producción y estadísticas de cada hotel por cliente (reportes del árbol de clientes) y clientes de cada campaña (búsqueda).
CREATE TABLE dbEmpresasENC (
    NUM_DOC INT NOT NULL PRIMARY KEY,
    EsEmiFact INT NULL,
    CveSATRegimenFiscal NVARCHAR(10) NULL,
    DescDepartamento NVARCHAR(255) NULL,
    Departamento NVARCHAR(255) NULL,
    DescCtaContable NVARCHAR(255) NULL,
    RFC NVARCHAR(20) NULL,
    NombreComercial NVARCHAR(300) NULL,
    RazonSocial NVARCHAR(300) NULL,
    Calle NVARCHAR(500) NULL,
    NoExterior NVARCHAR(300) NULL,
    NoInterior NVARCHAR(300) NULL,
    Referencia NVARCHAR(300) NULL,
    Colonia NVARCHAR(300) NULL,
    Localidad NVARCHAR(300) NULL,
    Municipio NVARCHAR(300) NULL,
    Estado NVARCHAR(300) NULL,
    Pais NVARCHAR(300) NULL,
    CodigoPostal NVARCHAR(100) NULL,
    ResidenciaFiscal NVARCHAR(100) NULL,
    NumRegIdTrib NVARCHAR(100) NULL,
    UsoCFDI NVARCHAR(100) NULL,
    Telefono NVARCHAR(100) NULL,
    Fax NVARCHAR(100) NULL,
    Email NVARCHAR(500) NULL,
    Web NVARCHAR(255) NULL,
    Observaciones NVARCHAR(250) NULL,
    ClaveCliente NVARCHAR(50) NULL,
    ClaveProveedor NVARCHAR(50) NULL,
    Clave NVARCHAR(4) NULL,
    ParentId INT NULL,
    IsActive INT NULL,
    RFCType INT NULL,
    CoreBusinessId INT NULL,
    ExecutiveId INT NULL,
    MarketSegmentId INT NULL,
    IdPais INT NULL,
    IdEstado INT NULL,
    Telefono2 NVARCHAR(100) NULL,
    StatusId INT NULL,
    CveCtaContable NVARCHAR(50) NULL,
    RefCliente NVARCHAR(50) NULL,
    cxpFormaPago NVARCHAR(100) NULL,
    DiasCredito INT NULL,
    CtaDestSAT NVARCHAR(50) NULL,
    BancoDestNalSAT NVARCHAR(50) NULL,
    BancoDestExtranjeroSAT NVARCHAR(150) NULL,
    CveCtaContableExtra NVARCHAR(50) NULL,
    CveDeptoContableExtra NVARCHAR(50) NULL,
    NumCtaPago NVARCHAR(50) NULL,
    AgrupadorSAT NVARCHAR(10) NULL,
    ValidaCtaContable BIT NULL,
    CtaMonedaExtran NVARCHAR(10) NULL,
    CtaComplementar NVARCHAR(10) NULL,
    Grupo NVARCHAR(50) NULL,
    CveFlujoPagosClientes NVARCHAR(50) NULL,
    CveFlujoPagosProv NVARCHAR(50) NULL,
    ValInterna NVARCHAR(100) NULL,
    cveEjecutivo NVARCHAR(50) NULL,
    RegimenFiscalReceptor NVARCHAR(100) NULL
);

CREATE TABLE dbProveedoresENC (
    NUM_DOC INT NOT NULL PRIMARY KEY,
    DescDepartamento NVARCHAR(255) NULL,
    Departamento NVARCHAR(255) NULL,
    DescCtaContable NVARCHAR(255) NULL,
    RFC NVARCHAR(20) NULL,
    NombreComercial NVARCHAR(300) NULL,
    RazonSocial NVARCHAR(300) NULL,
    Calle NVARCHAR(500) NULL,
    NoExterior NVARCHAR(300) NULL,
    NoInterior NVARCHAR(300) NULL,
    Referencia NVARCHAR(300) NULL,
    Colonia NVARCHAR(300) NULL,
    Localidad NVARCHAR(300) NULL,
    Municipio NVARCHAR(300) NULL,
    Estado NVARCHAR(300) NULL,
    Pais NVARCHAR(300) NULL,
    CodigoPostal NVARCHAR(100) NULL,
    ResidenciaFiscal NVARCHAR(100) NULL,
    NumRegIdTrib NVARCHAR(100) NULL,
    UsoCFDI NVARCHAR(100) NULL,
    Telefono NVARCHAR(100) NULL,
    Fax NVARCHAR(100) NULL,
    Email NVARCHAR(500) NULL,
    Web NVARCHAR(255) NULL,
    Observaciones NVARCHAR(250) NULL,
    ClaveCliente NVARCHAR(50) NULL,
    ClaveProveedor NVARCHAR(50) NULL,
    Clave NVARCHAR(4) NULL,
    ParentId INT NULL,
    IsActive INT NULL,
    RFCType INT NULL,
    CoreBusinessId INT NULL,
    ExecutiveId INT NULL,
    MarketSegmentId INT NULL,
    IdPais INT NULL,
    IdEstado INT NULL,
    Telefono2 NVARCHAR(100) NULL,
    StatusId INT NULL,
    CveCtaContable NVARCHAR(50) NULL,
    RefCliente NVARCHAR(50) NULL,
    cxpFormaPago NVARCHAR(100) NULL,
    DiasCredito INT NULL,
    CtaDestSAT NVARCHAR(50) NULL,
    BancoDestNalSAT NVARCHAR(50) NULL,
    BancoDestExtranjeroSAT NVARCHAR(150) NULL,
    CveCtaContableExtra NVARCHAR(50) NULL,
    CveDeptoContableExtra NVARCHAR(50) NULL,
    NumCtaPago NVARCHAR(50) NULL,
    AgrupadorSAT NVARCHAR(10) NULL,
    ValidaCtaContable BIT NULL,
    CtaMonedaExtran NVARCHAR(10) NULL,
    CtaComplementar NVARCHAR(10) NULL,
    Grupo NVARCHAR(50) NULL,
    CveFlujoPagosClientes NVARCHAR(50) NULL,
    CveFlujoPagosProv NVARCHAR(50) NULL,
    ValInterna NVARCHAR(100) NULL,
    cveEjecutivo NVARCHAR(50) NULL,
    RegimenFiscalReceptor NVARCHAR(100) NULL
);

CREATE TABLE dbProduccionClientes (
    HotelId INT NOT NULL,
    ClientId INT NOT NULL,
    Fecha DATETIME NOT NULL,
    CuartosNoche INT NOT NULL,
    Ingreso DECIMAL(18,2) NOT NULL
);

CREATE TABLE dbEstadisticaClientes (
    HotelId INT NOT NULL,
    ClientId INT NOT NULL,
    FechaCierre DATETIME NOT NULL,
    StatCode NVARCHAR(20) NOT NULL,
    Valor DECIMAL(18,2) NOT NULL
);

CREATE TABLE dbCampanasClientes (
    CampaignId INT NOT NULL,
    ClientId INT NOT NULL
);

-- Parte 003, contabilidad electrónica y repositorio Guardata, proyectos, CRM de hoteles y books del back end destino.
CREATE TABLE eConfigGralENC (
    NUM_DOC INT NOT NULL PRIMARY KEY,
    IdProyectoGuardata INT NULL,
    PathProyectoGuardata NVARCHAR(260) NULL,
    CveCtaMayorClientes NVARCHAR(50) NULL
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
    OriEmp INT NULL,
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
    oriemp BIT NULL,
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
INSERT INTO eConfigGralENC (NUM_DOC, IdProyectoGuardata, PathProyectoGuardata, CveCtaMayorClientes) VALUES (1, 1, N'guardata', N'105.01');

-- Parte 004: usuarios, menú y permisos (exportación a Excel); botones, elementos de Minetra y variables de sesión (procesos).
CREATE TABLE dbUSUARIOS (
    id INT NOT NULL PRIMARY KEY,
    inicpw NVARCHAR(10) NOT NULL,
    nombre NVARCHAR(100) NULL,
    puesto NVARCHAR(20) NULL,
    grupo NVARCHAR(20) NULL
);

-- Árbol del menú: IDPADRE00 = 0 es un módulo (sección); CLAVES00 ordena las columnas.
CREATE TABLE dbMENU (
    ID INT NOT NULL PRIMARY KEY,
    IDPADRE00 INT NOT NULL DEFAULT 0,
    OPCION00 NVARCHAR(100) NOT NULL,
    CLAVES00 NVARCHAR(50) NULL
);

-- Permiso de una opción: Tipo U usuario (Clave = inicpw), P puesto, G grupo; Permiso 1 = concedido.
CREATE TABLE dbPERMISOS (
    ID_ITEM INT NOT NULL,
    Tipo NVARCHAR(1) NOT NULL,
    Clave NVARCHAR(20) NOT NULL,
    Permiso INT NOT NULL DEFAULT 1,
    PRIMARY KEY (ID_ITEM, Tipo, Clave)
);

-- Botones de una sección de programa: Tipo 1 programa, 2 elemento de Minetra (TipoElemento, IdElemento), 3 ensamblado.
CREATE TABLE dbBOTONES (
    Id INT IDENTITY(1,1) PRIMARY KEY,
    Programa NVARCHAR(100) NOT NULL,
    Seccion NVARCHAR(100) NOT NULL,
    Nombre NVARCHAR(100) NOT NULL,
    Tipo INT NOT NULL,
    RutaExe NVARCHAR(260) NULL,
    ParametrosExe NVARCHAR(500) NULL,
    TipoElemento INT NOT NULL DEFAULT 0,
    IdElemento INT NOT NULL DEFAULT 0,
    ParametrosMinetra NVARCHAR(500) NULL
);

-- Elementos de Minetra: la sentencia recibe @SessionId, @Folio o los parámetros del botón.
CREATE TABLE dbELEMENTOS (
    Id INT NOT NULL PRIMARY KEY,
    Nombre NVARCHAR(100) NOT NULL,
    Sentencia NVARCHAR(MAX) NOT NULL
);

CREATE TABLE dbSESIONES (
    SessionId INT IDENTITY(1,1) PRIMARY KEY,
    Fecha DATETIME NOT NULL
);

CREATE TABLE dbSESS_VARS (
    SessionId INT NOT NULL,
    Nombre NVARCHAR(200) NOT NULL,
    Valor NVARCHAR(MAX) NULL
);

INSERT INTO dbUSUARIOS (id, inicpw, nombre, puesto, grupo) VALUES (2, 'JPR', N'Juan Pérez', 'COMP', 'ADM');
INSERT INTO dbUSUARIOS (id, inicpw, nombre, puesto, grupo) VALUES (1, 'ABC', N'Ana Beltrán', 'VEND', 'VTAS');

INSERT INTO dbMENU (ID, IDPADRE00, OPCION00, CLAVES00) VALUES (1, 0, 'Ventas', 'VTA');
INSERT INTO dbMENU (ID, IDPADRE00, OPCION00, CLAVES00) VALUES (2, 1, N'Facturación', 'VTA-01');
INSERT INTO dbMENU (ID, IDPADRE00, OPCION00, CLAVES00) VALUES (3, 2, 'Facturas', 'VTA-01-01');
INSERT INTO dbMENU (ID, IDPADRE00, OPCION00, CLAVES00) VALUES (4, 2, N'Notas de crédito', 'VTA-01-02');
INSERT INTO dbMENU (ID, IDPADRE00, OPCION00, CLAVES00) VALUES (5, 1, 'Clientes', 'VTA-02');
INSERT INTO dbMENU (ID, IDPADRE00, OPCION00, CLAVES00) VALUES (6, 0, 'Compras', 'COM');
INSERT INTO dbMENU (ID, IDPADRE00, OPCION00, CLAVES00) VALUES (7, 6, 'Proveedores', 'COM-01');
INSERT INTO dbMENU (ID, IDPADRE00, OPCION00, CLAVES00) VALUES (8, 6, N'Órdenes', 'COM-02');

INSERT INTO dbPERMISOS (ID_ITEM, Tipo, Clave, Permiso) VALUES (3, 'U', 'ABC', 1);
INSERT INTO dbPERMISOS (ID_ITEM, Tipo, Clave, Permiso) VALUES (5, 'P', 'VEND', 1);
INSERT INTO dbPERMISOS (ID_ITEM, Tipo, Clave, Permiso) VALUES (4, 'G', 'VTAS', 2);
INSERT INTO dbPERMISOS (ID_ITEM, Tipo, Clave, Permiso) VALUES (7, 'U', 'JPR', 1);
INSERT INTO dbPERMISOS (ID_ITEM, Tipo, Clave, Permiso) VALUES (3, 'U', 'JPR', 0);
INSERT INTO dbPERMISOS (ID_ITEM, Tipo, Clave, Permiso) VALUES (8, 'G', 'ADM', 1);

INSERT INTO dbELEMENTOS (Id, Nombre, Sentencia) VALUES (1, N'Variables de sesión', 'SELECT Nombre, Valor FROM dbSESS_VARS WHERE SessionId = @SessionId ORDER BY Nombre');
INSERT INTO dbELEMENTOS (Id, Nombre, Sentencia) VALUES (2, N'Opción del menú', 'SELECT ID, OPCION00 FROM dbMENU WHERE ID = @Folio OR @Folio = 0 ORDER BY ID');
INSERT INTO dbELEMENTOS (Id, Nombre, Sentencia) VALUES (3, 'Opciones por clave', 'SELECT ID, OPCION00 FROM dbMENU WHERE CLAVES00 = @CLAVE');
INSERT INTO dbELEMENTOS (Id, Nombre, Sentencia) VALUES (4, N'Módulos', 'SELECT ID, OPCION00 FROM dbMENU WHERE IDPADRE00 = 0');
INSERT INTO dbELEMENTOS (Id, Nombre, Sentencia) VALUES (5, N'Marcar sesión procesada', 'UPDATE dbSESS_VARS SET Valor = ''PROCESADO'' WHERE SessionId = @SessionId');

-- Parte 005: la configuración del envío de correo (por SMTP; ApiKey y Sender de SendGrid; Credentials y NameApp del cliente OAuth de Google).
INSERT INTO dbCONFIG99 (SendingMethod, Credentials, NameApp, ApiKey, Sender)
VALUES ('SMTP', '{"installed":{"client_id":"minetra","client_secret":"minetra"}}', 'MINETRA', 'SG.minetra', 'sistema@minetra.test');

-- Parte 002 (xBook): catálogo de cuentas contables, los books que leen los hooks, el elemento que abre la póliza y el emisor que lee GarberexConsultSF.
CREATE TABLE eCuentasContablesENC (NUM_DOC INT NOT NULL PRIMARY KEY, CveCtaContable NVARCHAR(50) NULL, Descripcion NVARCHAR(300) NULL,
    CveCtaMayor NVARCHAR(50) NULL, Categoria NVARCHAR(50) NULL, Temporal NVARCHAR(1) NULL);
CREATE TABLE ePrefacturaENC (NUM_DOC INT NOT NULL PRIMARY KEY, Pais NVARCHAR(100) NULL, Estado NVARCHAR(100) NULL);
CREATE TABLE eOrdenProyectoENC (NUM_DOC INT NOT NULL PRIMARY KEY, Descripcion NVARCHAR(300) NULL);
CREATE TABLE eFacturaENC (NUM_DOC INT NOT NULL PRIMARY KEY, CveCliente NVARCHAR(50) NULL, RFC NVARCHAR(20) NULL, Total DECIMAL(18,2) NULL,
    UUID NVARCHAR(36) NULL, Fecha DATETIME NULL);
CREATE TABLE eTraspasoENC (NUM_DOC INT NOT NULL PRIMARY KEY, Almacen NVARCHAR(50) NULL);
CREATE TABLE ePagoENC (NUM_DOC INT NOT NULL PRIMARY KEY, FolioFactura INT NULL, Fecha DATETIME NULL, Importe DECIMAL(18,2) NULL);
CREATE TABLE ePolizaPacienteENC (NUM_DOC INT NOT NULL PRIMARY KEY, Paciente NVARCHAR(200) NULL, ListaDePrecio INT NULL);
CREATE TABLE eBeneficiarioENC (NUM_DOC INT NOT NULL PRIMARY KEY, Titular NVARCHAR(50) NULL, Dependiente NVARCHAR(50) NULL);
CREATE TABLE eMatriculaENC (NUM_DOC INT NOT NULL PRIMARY KEY, Matricula INT NULL, Nombre NVARCHAR(200) NULL);

INSERT INTO dbBLOQUES (cve_bloq, des_bloq, tab_enc, tab_det, folio, cve_plantilla) VALUES (350, N'eCuentasContables', N'eCuentasContablesENC', NULL, 2, NULL);
INSERT INTO dbBLOQUES (cve_bloq, des_bloq, tab_enc, tab_det, folio, cve_plantilla) VALUES (351, N'ePrefactura', N'ePrefacturaENC', NULL, 1, NULL);
INSERT INTO dbBLOQUES (cve_bloq, des_bloq, tab_enc, tab_det, folio, cve_plantilla) VALUES (352, N'eOrdenProyecto', N'eOrdenProyectoENC', NULL, 1, NULL);
INSERT INTO dbBLOQUES (cve_bloq, des_bloq, tab_enc, tab_det, folio, cve_plantilla) VALUES (353, N'eFactura', N'eFacturaENC', NULL, 1, NULL);
INSERT INTO dbBLOQUES (cve_bloq, des_bloq, tab_enc, tab_det, folio, cve_plantilla) VALUES (354, N'eTraspaso', N'eTraspasoENC', NULL, 1, NULL);
INSERT INTO dbBLOQUES (cve_bloq, des_bloq, tab_enc, tab_det, folio, cve_plantilla) VALUES (355, N'ePago', N'ePagoENC', NULL, 1, NULL);
INSERT INTO dbBLOQUES (cve_bloq, des_bloq, tab_enc, tab_det, folio, cve_plantilla) VALUES (356, N'ePolizaPaciente', N'ePolizaPacienteENC', NULL, 1, NULL);
INSERT INTO dbBLOQUES (cve_bloq, des_bloq, tab_enc, tab_det, folio, cve_plantilla) VALUES (357, N'eBeneficiario', N'eBeneficiarioENC', NULL, 1, NULL);
INSERT INTO dbBLOQUES (cve_bloq, des_bloq, tab_enc, tab_det, folio, cve_plantilla) VALUES (358, N'eMatricula', N'eMatriculaENC', NULL, 1, NULL);

INSERT INTO eCuentasContablesENC (NUM_DOC, CveCtaContable, Descripcion, CveCtaMayor, Categoria, Temporal) VALUES (1, N'105', N'Clientes', N'', N'Activo', N'N');
INSERT INTO eCuentasContablesENC (NUM_DOC, CveCtaContable, Descripcion, CveCtaMayor, Categoria, Temporal) VALUES (2, N'105.01', N'Clientes nacionales', N'105', N'Activo', N'N');
INSERT INTO ePrefacturaENC (NUM_DOC, Pais, Estado) VALUES (1, N'México', N'Nuevo León');
INSERT INTO eOrdenProyectoENC (NUM_DOC, Descripcion) VALUES (1, N'Instalación del sistema de riego');
INSERT INTO eFacturaENC (NUM_DOC, CveCliente, RFC, Total, UUID, Fecha) VALUES (1, N'C001', N'XAXX010101000', 1160.00, N'6F1C2A3B-4D5E-4F60-8A9B-0C1D2E3F4A5B', '2024-05-10');
INSERT INTO eTraspasoENC (NUM_DOC, Almacen) VALUES (1, N'Central');
INSERT INTO ePagoENC (NUM_DOC, FolioFactura, Fecha, Importe) VALUES (1, 1, '2024-05-20', 580.00);
INSERT INTO ePolizaPacienteENC (NUM_DOC, Paciente, ListaDePrecio) VALUES (1, N'Ana López', 2);
INSERT INTO eBeneficiarioENC (NUM_DOC, Titular, Dependiente) VALUES (1, N'Ana López', N'Luis López');
INSERT INTO eMatriculaENC (NUM_DOC, Matricula, Nombre) VALUES (1, 1, N'Ana López');

INSERT INTO dbELEMENTOS (Id, Nombre, Sentencia) VALUES (356, N'Póliza del paciente', 'SELECT * FROM ePolizaPacienteENC WHERE NUM_DOC = @NUM_DOC');
INSERT INTO dbEmpresasENC (NUM_DOC, EsEmiFact, CveSATRegimenFiscal, RFC, RazonSocial) VALUES (1, 1, N'601', N'EKU9003173C9', N'Empresa emisora');
