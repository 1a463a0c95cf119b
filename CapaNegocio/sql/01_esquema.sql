-- Schema of the broker's database, as the business layer (CapaNegocio) uses it.
-- PostgreSQL stands in for the broker's SQL Server.

CREATE TABLE IF NOT EXISTS usuario (
    usuario     varchar(50) PRIMARY KEY,
    activo      boolean NOT NULL DEFAULT true
);

CREATE TABLE IF NOT EXISTS parametro (
    codigo      varchar(10) PRIMARY KEY,
    descripcion varchar(200) NOT NULL DEFAULT '',
    valor       text NOT NULL DEFAULT ''
);

-- One row a line of business: its billing mail is due (pendiente) with the value given.
CREATE TABLE IF NOT EXISTS mail_facturacion (
    ramo        varchar(60) PRIMARY KEY,
    pendiente   boolean NOT NULL DEFAULT false,
    valor       text NOT NULL DEFAULT '',
    fecha       timestamp
);

CREATE TABLE IF NOT EXISTS auditoria_archivo (
    id          serial PRIMARY KEY,
    archivo     varchar(400) NOT NULL,
    estado      varchar(20) NOT NULL,
    usuario     varchar(50),
    fecha       timestamp NOT NULL DEFAULT now()
);

CREATE TABLE IF NOT EXISTS auditoria_correo (
    id           serial PRIMARY KEY,
    emisor       varchar(200),
    destinatario text,
    cc           text,
    asunto       text,
    mensaje      text,
    fecha        timestamp NOT NULL DEFAULT now()
);

-- The policy register.
CREATE TABLE IF NOT EXISTS poliza (
    poliza       varchar(40) PRIMARY KEY,
    cia          varchar(60) NOT NULL DEFAULT '',
    ramo         varchar(60) NOT NULL DEFAULT '',
    placa        varchar(20),
    ruc          varchar(20),
    contratante  varchar(200),
    fecha_desde  date,
    fecha_hasta  date
);

CREATE SEQUENCE IF NOT EXISTS carta_remesa_seq;

-- Renewals, inclusions/exclusions and adjustments recorded against a policy, each with its
-- settlement (liquidacion) and the remittance letter (carta_remesa) it was given.
CREATE TABLE IF NOT EXISTS movimiento (
    id              serial PRIMARY KEY,
    poliza          varchar(40) NOT NULL REFERENCES poliza(poliza) ON UPDATE CASCADE,
    tipo            varchar(30) NOT NULL,
    liquidacion     varchar(60) NOT NULL,
    fecha_desde     date,
    fecha_hasta     date,
    prima           numeric(18,2),
    prima_total     numeric(18,2),
    moneda          varchar(10),
    tiene_emision   varchar(10),
    ramo            varchar(60),
    financiado      varchar(5),
    inicial         numeric(18,2),
    nro_cupon       varchar(20),
    importe_primera_letra numeric(18,2),
    fecha_vencimiento date,
    suma_asegurada  numeric(18,2),
    observacion     text,
    interes         numeric(18,2),
    prima_poliza    numeric(18,2),
    usuario         varchar(50),
    carta_remesa    varchar(20) NOT NULL DEFAULT nextval('carta_remesa_seq')::text,
    fecha           timestamp NOT NULL DEFAULT now(),
    UNIQUE (poliza, liquidacion)
);

-- Files attached to a policy, with their bytes.
CREATE TABLE IF NOT EXISTS adjunto (
    id              serial PRIMARY KEY,
    poliza          varchar(40) NOT NULL REFERENCES poliza(poliza) ON UPDATE CASCADE,
    codigo          varchar(60),
    descripcion     varchar(400),
    clasificacion   varchar(60),
    narchivo        varchar(400) NOT NULL,
    ruta            varchar(1000) NOT NULL,
    adjunto         bytea NOT NULL,
    ambiente        varchar(20),
    usuario         varchar(50),
    fecha           timestamp NOT NULL DEFAULT now()
);

-- Classification rules: the first rule (those naming a creator first, then by id) whose
-- creator text stands in the PDF's creator and whose words (separated by '|') all stand in
-- the PDF's text gives "CIA/RAMO/TIPO/LECTOR"; LECTOR is the reader routine to call.
CREATE TABLE IF NOT EXISTS pelretra_regla (
    id          serial PRIMARY KEY,
    cia         varchar(60) NOT NULL,
    ramo        varchar(60) NOT NULL,
    tipo        varchar(60) NOT NULL,
    creador     varchar(100) NOT NULL DEFAULT '',
    palabras    text NOT NULL,
    lector      varchar(100) NOT NULL
);
