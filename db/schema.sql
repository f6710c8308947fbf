-- Schema of the library database that 002_ServicioAcervo2 and 003_ServicioAlumnos read and write:
-- every schema, table, column, sequence, function and text search configuration their SQL names.
CREATE TEXT SEARCH CONFIGURATION espanol (COPY = spanish);

CREATE SCHEMA config_siabuc;
CREATE SCHEMA catalogos;
CREATE SCHEMA analisis;
CREATE SCHEMA prestamo;

CREATE TABLE config_siabuc.configuracion (
    descripcion varchar(50) PRIMARY KEY,
    valor varchar(255)
);
-- Whether Saturdays and Sundays count as days when a reservation's end date is worked out.
INSERT INTO config_siabuc.configuracion (descripcion, valor) VALUES ('SABADOS', 'false');
INSERT INTO config_siabuc.configuracion (descripcion, valor) VALUES ('DOMINGOS', 'false');

CREATE TABLE catalogos.bibliotecas (
    idbiblioteca integer PRIMARY KEY,
    nombre varchar(150) NOT NULL,
    nombrecorto varchar(50)
);

CREATE TABLE catalogos.tiposmateriales (
    idtipomaterial integer PRIMARY KEY,
    nombre varchar(100) NOT NULL
);

CREATE TABLE catalogos.escuelas (
    idescuela integer PRIMARY KEY,
    nombre varchar(150) NOT NULL,
    idbiblioteca integer REFERENCES catalogos.bibliotecas
);

CREATE TABLE catalogos.grupos (
    no_grupo integer PRIMARY KEY,
    descripcion varchar(100) NOT NULL,
    reservaciones integer NOT NULL DEFAULT 0,
    dias_reservacion integer NOT NULL DEFAULT 1,
    dias_prestamo integer NOT NULL DEFAULT 7,
    renovaciones integer NOT NULL DEFAULT 0,
    monto_multa integer NOT NULL DEFAULT 0
);

CREATE TABLE catalogos.usuarios (
    no_cuenta varchar(30) PRIMARY KEY,
    nombre varchar(150) NOT NULL,
    nip varchar(30),
    no_grupo integer REFERENCES catalogos.grupos,
    idescuela integer REFERENCES catalogos.escuelas,
    correo varchar(100),
    domicilio varchar(150),
    colonia varchar(100),
    ciudad_estado varchar(100),
    cod_pos varchar(10),
    telefono varchar(30),
    notas text,
    inicio_vigencia timestamp,
    fin_vigencia timestamp,
    reserva_actuales integer NOT NULL DEFAULT 0,
    analista varchar(30)
);

CREATE TABLE catalogos.usuariosweb (
    usuario varchar(50) PRIMARY KEY,
    contrasenia varchar(255),
    salt varchar(255)
);

CREATE TABLE catalogos.restricciones (
    id_restriccion integer PRIMARY KEY,
    tipo_restriccion varchar(10),
    descripcion varchar(150),
    f_final timestamp,
    dias_prestamo integer,
    no_renovaciones integer,
    multa integer
);

CREATE TABLE catalogos.ctrl_restricciones (
    id_restriccion integer REFERENCES catalogos.restricciones,
    no_adqui varchar(30)
);

CREATE TABLE analisis.fichas (
    idficha bigint PRIMARY KEY,
    ficha_no bigint,
    tipoficha char(1),
    titulo text,
    autor text,
    clasificacion varchar(100),
    isbn varchar(50),
    idbiblioteca integer REFERENCES catalogos.bibliotecas,
    idtipomaterial integer REFERENCES catalogos.tiposmateriales,
    idholding bigint
);

-- Issues of a serial (material 16): each holding hangs from the serial's record.
CREATE TABLE analisis.holdings (
    idholding bigint PRIMARY KEY,
    idficha bigint REFERENCES analisis.fichas,
    anio integer,
    vol integer,
    num integer
);

CREATE TABLE analisis.ejemplares (
    idejemplar bigserial PRIMARY KEY,
    idficha bigint REFERENCES analisis.fichas,
    ficha_no bigint,
    no_adqui varchar(30) NOT NULL,
    fechaingreso timestamp,
    idbiblioteca integer REFERENCES catalogos.bibliotecas,
    idescuela integer,
    idcoleccion integer,
    accesible integer,
    analista varchar(30),
    ejemplar integer,
    volumen integer,
    tomo integer,
    revanio integer,
    revvol integer,
    revnum integer,
    revejemplar integer,
    revnumespecial varchar(50),
    revnotaejemplar varchar(150),
    idtipomaterial integer,
    esmatcomp boolean NOT NULL DEFAULT false,
    idmatcomp integer,
    idholding bigint
);

-- MARC fields of each record; tipo is the field searched (1 title, 2 author, 3 subject, 4 ISBN,
-- 5 publisher, 6 series, 7 call number, 8 notes) and idxfti its text-search vector.
CREATE TABLE analisis.etiquetasmarc (
    idficha bigint REFERENCES analisis.fichas,
    numetiqueta integer NOT NULL,
    subcampo char(1) NOT NULL,
    jerarquia integer NOT NULL DEFAULT 0,
    posicion integer NOT NULL DEFAULT 0,
    indicador1 char(1),
    indicador2 char(1),
    contenido text,
    etiquetasinfo text,
    tipo integer,
    idxfti tsvector GENERATED ALWAYS AS (to_tsvector('espanol'::regconfig, coalesce(contenido, ''))) STORED
);
CREATE INDEX etiquetasmarc_idxfti ON analisis.etiquetasmarc USING gin (idxfti);

CREATE TABLE prestamo.prestamos (
    idprestamo bigserial PRIMARY KEY,
    no_adqui varchar(30) NOT NULL,
    no_cuenta varchar(30) REFERENCES catalogos.usuarios,
    idbiblioteca integer,
    titulo text,
    autor text,
    clasificacion varchar(100),
    tipo_material integer,
    tipo_prestamo varchar(20) NOT NULL,
    f_prestamo timestamp,
    f_entrega timestamp,
    renovaciones integer NOT NULL DEFAULT 0,
    folio_renovacion bigint,
    analista_renovo varchar(30)
);

CREATE TABLE prestamo.devoluciones (
    no_adqui varchar(30) NOT NULL,
    no_cuenta varchar(30),
    titulo text,
    clasificacion varchar(100),
    tipo_material integer,
    tipo_prestamo varchar(20),
    f_prestamo timestamp,
    f_entrega timestamp,
    f_devolucion timestamp,
    renovaciones integer NOT NULL DEFAULT 0
);

CREATE TABLE prestamo.renovaciones (
    idrenovacion bigserial PRIMARY KEY,
    idprestamo bigint,
    analista varchar(30),
    fecha timestamp
);

CREATE TABLE prestamo.reservaciones (
    idreservacion bigserial PRIMARY KEY,
    no_adqui varchar(30) NOT NULL,
    no_cuenta varchar(30),
    idbiblioteca integer,
    fecha_inicio date,
    fecha_fin date,
    titulo text,
    autor text,
    clasificacion varchar(100),
    usuario varchar(150),
    analista_reservo varchar(30),
    analista_consumo varchar(30),
    web boolean NOT NULL DEFAULT false,
    activa boolean NOT NULL DEFAULT true,
    observaciones text
);

CREATE TABLE prestamo.bloqueos (
    no_cuenta varchar(30),
    f_bloqueo timestamp,
    f_final timestamp,
    f_devolucion timestamp,
    monto integer,
    observaciones text,
    activo boolean NOT NULL DEFAULT true
);

CREATE TABLE prestamo.no_laborables (
    dia date PRIMARY KEY
);

-- State of a copy in a library: NO_EXISTE, the loan's type when lent, RESERVADO or DISPONIBLE.
CREATE FUNCTION prestamo.checa_ejemplar2(p_no_adqui text, p_idbiblioteca bigint) RETURNS text
LANGUAGE sql STABLE AS $$
    SELECT CASE
        WHEN NOT EXISTS (SELECT 1 FROM analisis.ejemplares
                         WHERE no_adqui = p_no_adqui AND idbiblioteca = p_idbiblioteca) THEN 'NO_EXISTE'
        WHEN EXISTS (SELECT 1 FROM prestamo.prestamos WHERE no_adqui = p_no_adqui)
            THEN (SELECT tipo_prestamo FROM prestamo.prestamos WHERE no_adqui = p_no_adqui LIMIT 1)
        WHEN EXISTS (SELECT 1 FROM prestamo.reservaciones WHERE no_adqui = p_no_adqui AND activa)
            THEN 'RESERVADO'
        ELSE 'DISPONIBLE'
    END
$$;
