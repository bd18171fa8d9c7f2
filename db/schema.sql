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
    entidad_id INT NOT NULL DEFAULT 0,
    sucursal_id INT NOT NULL DEFAULT 0,
    profesion_id INT NOT NULL DEFAULT 0,
    ocupacion_id INT NOT NULL DEFAULT 0,
    fecha_alta DATETIME NOT NULL DEFAULT '1900-01-01',
    legajo VARCHAR(50) NOT NULL DEFAULT ''
);

-- A branch (delivery address) of a client, with its place on the map.
CREATE TABLE cliente_sucursal (
    id INT AUTO_INCREMENT PRIMARY KEY,
    cliente_id INT NOT NULL DEFAULT 0,
    nombre VARCHAR(150) NOT NULL DEFAULT '',
    direccion VARCHAR(250) NOT NULL DEFAULT '',
    latitud DOUBLE NOT NULL DEFAULT 0,
    longitud DOUBLE NOT NULL DEFAULT 0,
    localidad_id INT NOT NULL DEFAULT 0,
    observaciones VARCHAR(500) NOT NULL DEFAULT '',
    zona_id INT NOT NULL DEFAULT 0
);

-- The phones of a person (entidad).
CREATE TABLE telefono (
    id INT AUTO_INCREMENT PRIMARY KEY,
    entidad_id INT NOT NULL,
    cod_area VARCHAR(10) NOT NULL DEFAULT '',
    numero VARCHAR(30) NOT NULL DEFAULT '',
    tipo VARCHAR(30) NOT NULL DEFAULT '',
    observaciones VARCHAR(250) NOT NULL DEFAULT ''
);

-- People and companies (a client's name is that of its entidad).
CREATE TABLE entidad (
    id INT AUTO_INCREMENT PRIMARY KEY,
    apellido VARCHAR(100) NOT NULL DEFAULT '',
    nombre VARCHAR(100) NOT NULL DEFAULT '',
    iva VARCHAR(50) NOT NULL DEFAULT '',
    tipo_documento VARCHAR(20) NOT NULL DEFAULT '',
    nro_documento VARCHAR(20) NOT NULL DEFAULT '',
    cuil VARCHAR(20) NOT NULL DEFAULT '',
    tienemail TINYINT(1) NOT NULL DEFAULT 0,
    tienetelefono TINYINT(1) NOT NULL DEFAULT 0,
    domicilio VARCHAR(250) NOT NULL DEFAULT '',
    localidad_id INT NOT NULL DEFAULT 0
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
    baja TINYINT(1) NOT NULL DEFAULT 0,
    orden INT NOT NULL DEFAULT 0,
    foto LONGBLOB NULL,
    foto_real LONGBLOB NULL
);

-- The catalogue, places, users and stock that the store sync sends to the web store. The web ids
-- and the other v...Adic values of these rows are extra values (table adicional).
CREATE TABLE rubro (
    id INT AUTO_INCREMENT PRIMARY KEY,
    descripcion VARCHAR(150) NOT NULL DEFAULT '',
    orden INT NOT NULL DEFAULT 0,
    rubro_padre_id INT NOT NULL DEFAULT 0
);

CREATE TABLE marca (
    id INT AUTO_INCREMENT PRIMARY KEY,
    descripcion VARCHAR(150) NOT NULL DEFAULT '',
    baja TINYINT(1) NOT NULL DEFAULT 0
);

CREATE TABLE pais (
    id INT AUTO_INCREMENT PRIMARY KEY,
    nombre VARCHAR(100) NOT NULL DEFAULT ''
);

CREATE TABLE provincia (
    id INT AUTO_INCREMENT PRIMARY KEY,
    nombre VARCHAR(100) NOT NULL DEFAULT '',
    pais_id INT NOT NULL DEFAULT 0
);

CREATE TABLE localidad (
    id INT AUTO_INCREMENT PRIMARY KEY,
    nombre VARCHAR(100) NOT NULL DEFAULT '',
    cp VARCHAR(20) NOT NULL DEFAULT '',
    provincia_id INT NOT NULL DEFAULT 0
);

CREATE TABLE sucursal (
    id INT AUTO_INCREMENT PRIMARY KEY,
    nombre VARCHAR(100) NOT NULL DEFAULT '',
    telefono VARCHAR(50) NOT NULL DEFAULT '',
    direccion VARCHAR(150) NOT NULL DEFAULT '',
    localidad_id INT NOT NULL DEFAULT 0,
    nro INT NOT NULL DEFAULT 0,
    activa TINYINT(1) NOT NULL DEFAULT 1
);

CREATE TABLE sector (
    id INT AUTO_INCREMENT PRIMARY KEY,
    tipo VARCHAR(50) NOT NULL DEFAULT '',
    sucursal_id INT NOT NULL DEFAULT 0
);

CREATE TABLE deposito (
    id INT AUTO_INCREMENT PRIMARY KEY,
    nombre VARCHAR(100) NOT NULL DEFAULT '',
    sector_id INT NOT NULL DEFAULT 0
);

CREATE TABLE mail (
    id INT AUTO_INCREMENT PRIMARY KEY,
    entidad_id INT NOT NULL DEFAULT 0,
    direccion VARCHAR(100) NOT NULL DEFAULT '',
    dominio VARCHAR(100) NOT NULL DEFAULT '',
    contacto VARCHAR(250) NOT NULL DEFAULT ''
);

CREATE TABLE usuario (
    id INT AUTO_INCREMENT PRIMARY KEY,
    sistema VARCHAR(50) NOT NULL DEFAULT '',
    activo TINYINT(1) NOT NULL DEFAULT 1,
    entidad_id INT NOT NULL DEFAULT 0,
    usuario VARCHAR(150) NOT NULL DEFAULT '',
    password VARCHAR(150) NOT NULL DEFAULT '',
    superusuario TINYINT(1) NOT NULL DEFAULT 0,
    acceso INT NOT NULL DEFAULT 0
);

CREATE TABLE carrito (
    id INT AUTO_INCREMENT PRIMARY KEY
);

CREATE TABLE promocion_categoria (
    id INT AUTO_INCREMENT PRIMARY KEY,
    descripcion VARCHAR(150) NOT NULL DEFAULT '',
    id_web INT NOT NULL DEFAULT 0,
    baja TINYINT(1) NOT NULL DEFAULT 0
);

CREATE TABLE promocion (
    id INT AUTO_INCREMENT PRIMARY KEY,
    descripcion VARCHAR(150) NOT NULL DEFAULT '',
    tipo VARCHAR(50) NOT NULL DEFAULT '',
    fecha_inicio DATETIME NOT NULL DEFAULT '1900-01-01',
    fecha_fin DATETIME NOT NULL DEFAULT '1900-01-01',
    dada_de_baja TINYINT(1) NOT NULL DEFAULT 0
);

CREATE TABLE promocion_linea (
    id INT AUTO_INCREMENT PRIMARY KEY,
    promocion_id INT NOT NULL DEFAULT 0,
    descripcion VARCHAR(150) NOT NULL DEFAULT '',
    aplicable VARCHAR(50) NOT NULL DEFAULT '',
    codigo VARCHAR(50) NOT NULL DEFAULT '',
    tipo VARCHAR(50) NOT NULL DEFAULT '',
    descuento DECIMAL(18,4) NOT NULL DEFAULT 0,
    tope DECIMAL(18,4) NOT NULL DEFAULT 0,
    producto_id INT NOT NULL DEFAULT 0,
    entidad_id INT NOT NULL DEFAULT 0,
    promocion_categoria_id INT NOT NULL DEFAULT 0,
    inicio_promo DATETIME NOT NULL DEFAULT '1900-01-01',
    dada_de_baja TINYINT(1) NOT NULL DEFAULT 0
);

CREATE TABLE producto (
    id INT AUTO_INCREMENT PRIMARY KEY,
    descripcion VARCHAR(200) NOT NULL DEFAULT '',
    detalles TEXT NOT NULL DEFAULT '',
    cod_bar VARCHAR(50) NOT NULL DEFAULT '',
    seo_titulo VARCHAR(200) NOT NULL DEFAULT '',
    seo_descripcion VARCHAR(500) NOT NULL DEFAULT '',
    tags VARCHAR(500) NOT NULL DEFAULT '',
    precio_vta DECIMAL(18,4) NOT NULL DEFAULT 0,
    es_bbb TINYINT(1) NOT NULL DEFAULT 0,
    es_novedad TINYINT(1) NOT NULL DEFAULT 0,
    es_destacado TINYINT(1) NOT NULL DEFAULT 0,
    padre_producto_id INT NOT NULL DEFAULT 0,
    marca_id INT NOT NULL DEFAULT 0,
    rubro_id INT NOT NULL DEFAULT 0,
    es_producto_stk TINYINT(1) NOT NULL DEFAULT 0,
    unidad_fraccion DECIMAL(18,4) NOT NULL DEFAULT 1,
    activo TINYINT(1) NOT NULL DEFAULT 1
);

CREATE TABLE producto_lote (
    id INT AUTO_INCREMENT PRIMARY KEY,
    producto_id INT NOT NULL DEFAULT 0,
    vencimiento DATETIME NOT NULL DEFAULT '1900-01-01'
);

CREATE TABLE producto_sucursal (
    id INT AUTO_INCREMENT PRIMARY KEY,
    producto_id INT NOT NULL DEFAULT 0,
    sucursal_id INT NOT NULL DEFAULT 0,
    cantidad_limite DECIMAL(18,4) NOT NULL DEFAULT 0,
    stock_reserva DECIMAL(18,4) NOT NULL DEFAULT 0
);

CREATE TABLE producto_cantidad (
    id INT AUTO_INCREMENT PRIMARY KEY,
    producto_id INT NOT NULL DEFAULT 0,
    deposito_id INT NOT NULL DEFAULT 0,
    cantidad DECIMAL(18,4) NOT NULL DEFAULT 0
);

CREATE TABLE producto_stk (
    id INT AUTO_INCREMENT PRIMARY KEY,
    producto_id INT NOT NULL DEFAULT 0,
    deposito_id INT NOT NULL DEFAULT 0,
    cantidad DECIMAL(18,4) NOT NULL DEFAULT 0
);

CREATE TABLE combo (
    id INT AUTO_INCREMENT PRIMARY KEY,
    producto_id INT NOT NULL DEFAULT 0
);

CREATE TABLE combo_producto (
    id INT AUTO_INCREMENT PRIMARY KEY,
    combo_id INT NOT NULL DEFAULT 0,
    producto_id INT NOT NULL DEFAULT 0,
    cantidad DECIMAL(18,4) NOT NULL DEFAULT 1
);

CREATE TABLE propiedad (
    id INT AUTO_INCREMENT PRIMARY KEY,
    nombre VARCHAR(150) NOT NULL DEFAULT '',
    visibilidad VARCHAR(150) NOT NULL DEFAULT '',
    activo TINYINT(1) NOT NULL DEFAULT 1
);

CREATE TABLE propiedad_valor (
    id INT AUTO_INCREMENT PRIMARY KEY,
    propiedad_id INT NOT NULL DEFAULT 0,
    nombre VARCHAR(150) NOT NULL DEFAULT ''
);

CREATE TABLE propiedad_producto (
    id INT AUTO_INCREMENT PRIMARY KEY,
    producto_id INT NOT NULL DEFAULT 0,
    propiedad_id INT NOT NULL DEFAULT 0,
    propiedad_valor_id INT NOT NULL DEFAULT 0,
    valor VARCHAR(200) NOT NULL DEFAULT ''
);

-- Points of sale (tills) of the branch; their Mercado Pago ids are extra values (adicional).
CREATE TABLE pto_vta (
    id INT AUTO_INCREMENT PRIMARY KEY,
    nro VARCHAR(10) NOT NULL DEFAULT '',
    descripcion VARCHAR(150) NOT NULL DEFAULT '',
    sucursal_id INT NOT NULL DEFAULT 0,
    orden INT NOT NULL DEFAULT 0,
    conciliado TINYINT(1) NOT NULL DEFAULT 0,
    es_fiscal TINYINT(1) NOT NULL DEFAULT 0,
    fe_webservice TINYINT(1) NOT NULL DEFAULT 0
);

CREATE TABLE factura (
    id INT AUTO_INCREMENT PRIMARY KEY,
    nro_factura VARCHAR(30) NOT NULL DEFAULT '',
    pto_vta_id INT NOT NULL DEFAULT 0,
    cliente_id INT NOT NULL DEFAULT 0,
    tipo VARCHAR(5) NOT NULL DEFAULT '',
    fecha DATETIME NOT NULL DEFAULT '1900-01-01',
    vencimiento DATETIME NOT NULL DEFAULT '1900-01-01',
    entidad_id INT NOT NULL DEFAULT 0,
    sucursal_id INT NOT NULL DEFAULT 0,
    pagado TINYINT(1) NOT NULL DEFAULT 0,
    conciliado TINYINT(1) NOT NULL DEFAULT 0,
    id_web INT NOT NULL DEFAULT 0,
    tipo_factura VARCHAR(30) NOT NULL DEFAULT '',
    proceso_id INT NOT NULL DEFAULT 0
);

CREATE TABLE recibo (
    id INT AUTO_INCREMENT PRIMARY KEY,
    nro_recibo VARCHAR(30) NOT NULL DEFAULT '',
    pto_vta_id INT NOT NULL DEFAULT 0,
    cliente_id INT NOT NULL DEFAULT 0,
    conciliado TINYINT(1) NOT NULL DEFAULT 0,
    fechahora DATETIME NOT NULL DEFAULT '1900-01-01',
    sucursal_id INT NOT NULL DEFAULT 0,
    tipo VARCHAR(5) NOT NULL DEFAULT '',
    tipo_recibo VARCHAR(30) NOT NULL DEFAULT '',
    usuario_id INT NOT NULL DEFAULT 0,
    observaciones VARCHAR(500) NOT NULL DEFAULT '',
    proceso_id INT NOT NULL DEFAULT 0
);

-- The payments of invoices and receipts; those made through a payment platform have a
-- pago_digital, whose nro_cupon is the platform's payment id.
CREATE TABLE pago (
    id INT AUTO_INCREMENT PRIMARY KEY,
    factura_id INT NOT NULL DEFAULT 0,
    recibo_id INT NOT NULL DEFAULT 0,
    forma_pago_id INT NOT NULL DEFAULT 0,
    importe DECIMAL(18,4) NOT NULL DEFAULT 0,
    proceso_id INT NOT NULL DEFAULT 0,
    response TEXT NOT NULL DEFAULT '',
    cotizacion DECIMAL(18,6) NOT NULL DEFAULT 1
);

CREATE TABLE recibo_linea (
    id INT AUTO_INCREMENT PRIMARY KEY,
    recibo_id INT NOT NULL DEFAULT 0,
    factura_id INT NOT NULL DEFAULT 0,
    comprobante VARCHAR(30) NOT NULL DEFAULT '',
    descripcion VARCHAR(250) NOT NULL DEFAULT '',
    importe DECIMAL(18,4) NOT NULL DEFAULT 0,
    cuenta_id INT NOT NULL DEFAULT 0,
    moneda_id INT NOT NULL DEFAULT 0,
    vencimiento DATETIME NOT NULL DEFAULT '1900-01-01'
);

CREATE TABLE forma_pago (
    id INT AUTO_INCREMENT PRIMARY KEY,
    cuenta_id INT NOT NULL DEFAULT 0
);

-- The card data of a payment, its account data, and the cards taken (by BIN).
CREATE TABLE PagoTarjeta (
    id INT AUTO_INCREMENT PRIMARY KEY,
    pago_id INT NOT NULL DEFAULT 0,
    fecha DATETIME NOT NULL DEFAULT '1900-01-01',
    vencimiento DATETIME NOT NULL DEFAULT '1900-01-01',
    tarjeta_banco_id INT NOT NULL DEFAULT 0,
    lote_id INT NOT NULL DEFAULT 0
);

CREATE TABLE PagoCtaCte (
    id INT AUTO_INCREMENT PRIMARY KEY,
    pago_id INT NOT NULL DEFAULT 0,
    vencimiento DATETIME NOT NULL DEFAULT '1900-01-01'
);

CREATE TABLE tarjeta_banco (
    id INT AUTO_INCREMENT PRIMARY KEY,
    codigo VARCHAR(10) NOT NULL DEFAULT ''
);

-- Delivery zones: the rectangle of the map that each one covers.
CREATE TABLE zona (
    id INT AUTO_INCREMENT PRIMARY KEY,
    latitud_min DOUBLE NOT NULL DEFAULT 0,
    latitud_max DOUBLE NOT NULL DEFAULT 0,
    longitud_min DOUBLE NOT NULL DEFAULT 0,
    longitud_max DOUBLE NOT NULL DEFAULT 0
);

-- Mail templates by category, each sent from an address (mail) with its SMTP account.
CREATE TABLE salutacion (
    id INT AUTO_INCREMENT PRIMARY KEY,
    categoria VARCHAR(100) NOT NULL DEFAULT '',
    asunto VARCHAR(250) NOT NULL DEFAULT '',
    mensaje TEXT NOT NULL DEFAULT '',
    mail_id INT NOT NULL DEFAULT 0
);

CREATE TABLE proceso (
    id INT AUTO_INCREMENT PRIMARY KEY,
    proceso_cat_id INT NOT NULL DEFAULT 0
);

CREATE TABLE factura_linea (
    id INT AUTO_INCREMENT PRIMARY KEY,
    factura_id INT NOT NULL DEFAULT 0,
    descripcion VARCHAR(200) NOT NULL DEFAULT '',
    cantidad DECIMAL(18,4) NOT NULL DEFAULT 0,
    precio_unitario DECIMAL(18,4) NOT NULL DEFAULT 0
);

CREATE TABLE pago_digital (
    id INT AUTO_INCREMENT PRIMARY KEY,
    pago_id INT NOT NULL DEFAULT 0,
    importe_bruto DECIMAL(18,4) NOT NULL DEFAULT 0,
    importe_comision DECIMAL(18,4) NOT NULL DEFAULT 0,
    fecha_pago DATETIME NOT NULL DEFAULT '1900-01-01',
    nro_cupon VARCHAR(100) NOT NULL DEFAULT '',
    json TEXT NOT NULL DEFAULT ''
);

-- The contracts of the clients and their services (paid by PagoTIC subscription).
CREATE TABLE contrato (
    id INT AUTO_INCREMENT PRIMARY KEY,
    cliente_id INT NOT NULL DEFAULT 0
);

CREATE TABLE contrato_servicio (
    id INT AUTO_INCREMENT PRIMARY KEY,
    contrato_id INT NOT NULL DEFAULT 0,
    descripcion VARCHAR(200) NOT NULL DEFAULT '',
    importe DECIMAL(18,4) NOT NULL DEFAULT 0
);
