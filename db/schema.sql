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

-- The photos and files of the products; the files themselves live on the photo service.
CREATE TABLE foto (
    id INT AUTO_INCREMENT PRIMARY KEY,
    producto_id INT NOT NULL DEFAULT 0,
    baja TINYINT(1) NOT NULL DEFAULT 0
);
