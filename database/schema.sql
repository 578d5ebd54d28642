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
