-- The tables of the ERP that the library reads and writes, in their plainest form.

CREATE TABLE parametro (
    id INT AUTO_INCREMENT PRIMARY KEY,
    nombre VARCHAR(150) NOT NULL,
    valor TEXT NOT NULL,
    descripcion TEXT NOT NULL,
    tipo INT NOT NULL DEFAULT 0,
    acceso INT NOT NULL DEFAULT 0,
    grupo VARCHAR(100) NOT NULL DEFAULT '',
    sucursal_id INT NOT NULL DEFAULT 0,
    UNIQUE KEY (nombre, sucursal_id)
);

-- The extra values of any entity row: one row per key.
CREATE TABLE adicional (
    tabla VARCHAR(64) NOT NULL,
    registro_id INT NOT NULL,
    clave VARCHAR(100) NOT NULL,
    valor TEXT NOT NULL,
    PRIMARY KEY (tabla, registro_id, clave)
);

-- Route sheets: the deliveries of one trip, each to a branch of a client.
CREATE TABLE hoja_ruta (
    id INT AUTO_INCREMENT PRIMARY KEY,
    nro INT NOT NULL DEFAULT 0,
    fechahora DATETIME NOT NULL DEFAULT '1900-01-01'
);

CREATE TABLE hoja_ruta_comprobante (
    id INT AUTO_INCREMENT PRIMARY KEY,
    hoja_ruta_id INT NOT NULL,
    cliente_sucursal_id INT NOT NULL
);

CREATE TABLE cliente (
    id INT AUTO_INCREMENT PRIMARY KEY,
    entidad_id INT NOT NULL DEFAULT 0
);

-- A branch (delivery address) of a client, with its place on the map.
CREATE TABLE cliente_sucursal (
    id INT AUTO_INCREMENT PRIMARY KEY,
    cliente_id INT NOT NULL DEFAULT 0,
    nombre VARCHAR(150) NOT NULL DEFAULT '',
    direccion VARCHAR(250) NOT NULL DEFAULT '',
    latitud DOUBLE NOT NULL DEFAULT 0,
    longitud DOUBLE NOT NULL DEFAULT 0
);

-- The phones of a person (entidad).
CREATE TABLE telefono (
    id INT AUTO_INCREMENT PRIMARY KEY,
    entidad_id INT NOT NULL,
    cod_area VARCHAR(10) NOT NULL DEFAULT '',
    numero VARCHAR(30) NOT NULL DEFAULT '',
    tipo VARCHAR(30) NOT NULL DEFAULT ''
);

CREATE TABLE entidad (
    id INT AUTO_INCREMENT PRIMARY KEY,
    apellido VARCHAR(100) NOT NULL DEFAULT '',
    nombre VARCHAR(100) NOT NULL DEFAULT ''
);

CREATE TABLE vehiculo (
    id INT AUTO_INCREMENT PRIMARY KEY,
    chapa VARCHAR(20) NOT NULL DEFAULT ''
);

CREATE TABLE orden (
    id INT AUTO_INCREMENT PRIMARY KEY,
    nro_orden VARCHAR(20) NOT NULL DEFAULT ''
);

CREATE TABLE equipo (
    id INT AUTO_INCREMENT PRIMARY KEY,
    descripcion VARCHAR(200) NOT NULL DEFAULT ''
);

-- The photos and files of the products; the files themselves live on the photo service.
CREATE TABLE foto (
    id INT AUTO_INCREMENT PRIMARY KEY,
    producto_id INT NOT NULL DEFAULT 0,
    baja TINYINT(1) NOT NULL DEFAULT 0
);
