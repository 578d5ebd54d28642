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
