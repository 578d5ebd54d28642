-- Parte 002 (xBook): catálogo de cuentas contables y los books que leen los hooks; columnas de eClient y eConfigGral que lee xBook
-- (sus tablas las crean 003b/003c: al unir en schema.sql, estos ALTER van después de ellas) y el elemento que abre la póliza.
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

ALTER TABLE dbEmpresasENC ADD EsEmiFact INT NULL;
ALTER TABLE dbEmpresasENC ADD CveSATRegimenFiscal NVARCHAR(10) NULL;
ALTER TABLE eConfigGralENC ADD CveCtaMayorClientes NVARCHAR(50) NULL;
UPDATE eConfigGralENC SET CveCtaMayorClientes = N'105.01' WHERE NUM_DOC = 1;
INSERT INTO dbELEMENTOS (Id, Nombre, Sentencia) VALUES (356, N'Póliza del paciente', 'SELECT * FROM ePolizaPacienteENC WHERE NUM_DOC = @NUM_DOC');
