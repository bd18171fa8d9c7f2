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

-- Points of sale (tills) of the branch; their Mercado Pago ids are extra values (adicional).
CREATE TABLE pto_vta (
    id INT AUTO_INCREMENT PRIMARY KEY,
    nro INT NOT NULL DEFAULT 0,
    descripcion VARCHAR(150) NOT NULL DEFAULT ''
);

-- People and companies (a client's name is that of its entidad).
CREATE TABLE entidad (
    id INT AUTO_INCREMENT PRIMARY KEY,
    apeynom VARCHAR(200) NOT NULL DEFAULT ''
);

CREATE TABLE cliente (
    id INT AUTO_INCREMENT PRIMARY KEY,
    entidad_id INT NOT NULL DEFAULT 0
);

CREATE TABLE factura (
    id INT AUTO_INCREMENT PRIMARY KEY,
    nro_factura VARCHAR(30) NOT NULL DEFAULT '',
    pto_vta_id INT NOT NULL DEFAULT 0,
    cliente_id INT NOT NULL DEFAULT 0
);

CREATE TABLE recibo (
    id INT AUTO_INCREMENT PRIMARY KEY,
    nro_recibo VARCHAR(30) NOT NULL DEFAULT '',
    pto_vta_id INT NOT NULL DEFAULT 0,
    cliente_id INT NOT NULL DEFAULT 0
);
