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
