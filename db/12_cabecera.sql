-- Cabecera de la aplicación (WUCCabeceraPrincipal3): repositorios, lanzadores, menú fácil y auditoría.

-- Repositorios: las pestañas de la cabecera; padre los anida. tipo es un cRepositorio.eTipo; un
-- repositorio Accion ejecuta el botón boton del formulario formulario sobre el registro idregistro.
CREATE TABLE repositorios (
    id varchar(50) PRIMARY KEY,
    padre varchar(50) REFERENCES repositorios (id),
    orden integer NOT NULL DEFAULT 0,
    nombre text NOT NULL,
    nombreinterno text NOT NULL DEFAULT '',
    descripcion text NOT NULL DEFAULT '',
    tipo varchar(30) NOT NULL DEFAULT 'Proceso',
    desarrollo boolean NOT NULL DEFAULT false,
    idimagen text NOT NULL DEFAULT '',
    cssclass text NOT NULL DEFAULT '',
    columna integer NOT NULL DEFAULT 0,
    modopresentacionhijos varchar(30) NOT NULL DEFAULT '',
    formulario varchar(100) NOT NULL DEFAULT '',
    boton varchar(50) NOT NULL DEFAULT '',
    idregistro varchar(50) NOT NULL DEFAULT '',
    visible boolean NOT NULL DEFAULT true,
    prohibido boolean NOT NULL DEFAULT false
);

-- Lo que un usuario ve y puede hacer en un repositorio, si no es lo del repositorio.
CREATE TABLE repositorios_acceso (
    repositorio varchar(50) NOT NULL REFERENCES repositorios (id),
    dni integer NOT NULL,
    visible boolean NOT NULL DEFAULT true,
    prohibido boolean NOT NULL DEFAULT false,
    PRIMARY KEY (repositorio, dni)
);

CREATE TABLE auditoria (
    id serial PRIMARY KEY,
    fecha timestamp NOT NULL DEFAULT LOCALTIMESTAMP,
    accion varchar(50) NOT NULL,
    objeto varchar(50) NOT NULL,
    idobjeto varchar(50) NOT NULL,
    dni integer NOT NULL
);

-- Botones de los formularios: su cálculo OnClick (y OnLoad), una función por línea: MENSAJE(texto),
-- IRA(url); en OnLoad ETIQUETA(texto), OCULTAR().
CREATE TABLE sys_formulariosbotones (
    id serial PRIMARY KEY,
    formulario integer NOT NULL REFERENCES sys_formularios (id),
    orden integer NOT NULL DEFAULT 0,
    titulo text NOT NULL DEFAULT '',
    cssclass text NOT NULL DEFAULT '',
    msjayuda text NOT NULL DEFAULT '',
    msjconfirm text NOT NULL DEFAULT '',
    calculo_onclick text NOT NULL DEFAULT '',
    calculo_onload text NOT NULL DEFAULT ''
);

-- Menú fácil: una ventana, un título, casillas (sqlcarga) y botones (atributo de primer vistazo, o
-- botón de un formulario con formulario, boton y padre). Colores #rrggbb; -1 sin curvatura o tamaño.
CREATE TABLE menufacil (
    id serial PRIMARY KEY,
    tipo varchar(10) NOT NULL, -- ventana, titulo, check, boton
    texto text NOT NULL DEFAULT '',
    colorfondo varchar(20) NOT NULL DEFAULT '',
    colorborde varchar(20) NOT NULL DEFAULT '',
    colortexto varchar(20) NOT NULL DEFAULT '',
    curvatura integer NOT NULL DEFAULT -1,
    izquierda numeric NOT NULL DEFAULT 0,
    superior numeric NOT NULL DEFAULT 0,
    ancho numeric NOT NULL DEFAULT 0,
    alto numeric NOT NULL DEFAULT 0,
    textotamano numeric NOT NULL DEFAULT -1,
    valortamano numeric NOT NULL DEFAULT -1,
    sqlcarga text NOT NULL DEFAULT '',
    atributo varchar(50) NOT NULL DEFAULT '',
    repositorio varchar(50) NOT NULL DEFAULT '',
    formulario integer,
    boton integer,
    padre integer
);

INSERT INTO sys_formularios (id, nombre, titulo) VALUES
    (10, 'panelcontrol.lanzadores', '¬Aplicaciones'),
    (11, 'panelcontrol.cabecera', '¬Cabecera');
SELECT setval('sys_formularios_id_seq', (SELECT max(id) FROM sys_formularios));

INSERT INTO sys_formulariosbotones (id, formulario, orden, titulo, msjayuda, calculo_onclick, calculo_onload) VALUES
    (1, 10, 1, '¬Avisar', '¬Muestra un aviso', 'MENSAJE(¬Lanzador ejecutado)', ''),
    (2, 10, 2, '¬Oculto', '', 'MENSAJE(¬No se ve)', 'OCULTAR()'),
    (3, 11, 1, '¬Agenda', '¬Abre la agenda', 'IRA(./WFVacia.aspx)', '');
SELECT setval('sys_formulariosbotones_id_seq', (SELECT max(id) FROM sys_formulariosbotones));

INSERT INTO repositorios (id, padre, orden, nombre, descripcion, tipo, formulario, boton, idregistro, visible, prohibido, desarrollo) VALUES
    ('1', NULL, 1, '¬Agenda', '¬Actividades de la agenda', 'PrimerVistazo', '', '', '', true, false, false),
    ('2', NULL, 2, '¬Procesos', '', 'Proceso', '', '', '', true, false, false),
    ('21', '2', 1, '¬Altas', '', 'Proceso', '', '', '', true, false, false),
    ('22', '2', 2, '¬Bajas', '', 'Proceso', '', '', '', true, false, false),
    ('3', NULL, 3, '¬Recalcular', '', 'Accion', 'panelcontrol.lanzadores', 'B1', '1', true, false, false),
    ('4', NULL, 4, '¬Archivo', '', 'Proceso', '', '', '', false, false, false),
    ('DEV1', NULL, 1, '¬Diseño', '', 'Sistema_Desarrollo', '', '', '', true, false, true);

-- pepe no ve Procesos
INSERT INTO repositorios_acceso (repositorio, dni, visible, prohibido) VALUES ('2', 1002, false, false);

INSERT INTO menufacil (tipo, texto, colorfondo, colorborde, curvatura, izquierda, superior, ancho, alto, atributo, repositorio) VALUES
    ('ventana', '', '#ffffff', '#336699', 6, 20, 10, 60, 0, '', ''),
    ('titulo', '¬Menú Fácil', '#336699', '', -1, 0, 0, 0, 10, '', ''),
    ('boton', '¬Agenda', '#eeeeee', '', 4, 10, 20, 25, 20, '1', '1');

INSERT INTO sys_configuracionweb (clave, valor, habilitado, tipo, modificablexdni, descripcion) VALUES
    ('CONFIG_CABECERATAB_NOMBREUSUARIO', '', true, 1, false, 'Nombre del usuario en la cabecera (valor: texto en su lugar)'),
    ('CONFIG_CABECERATAB_ACCOUNTINFO', '', true, 1, false, 'Información de la cuenta al pulsar el nombre'),
    ('CONFIG_CABECERATAB_TITULOAPLIC', 'Apunte', true, 2, false, 'Título de la aplicación en la cabecera'),
    ('CONFIG_CABECERATAB_TITULOCONT', '', true, 1, false, 'Título del contenido en la cabecera'),
    ('CONFIG_CABECERATAB_LOGOUT', '', true, 1, false, 'Enlace de desconexión en la cabecera'),
    ('CONFIG_CABECERATAB_AYUDA', '', false, 2, false, 'Dirección de la ayuda'),
    ('CONFIG_TIMEZONE', 'Europe/Madrid', true, 2, true, 'Huso horario del usuario'),
    ('CONFIG_PANELCONTROL_LANZADORES', 'panelcontrol.lanzadores', true, 2, false, 'Formulario de los lanzadores'),
    ('CONFIG_PANELCONTROL_CABECERA', 'panelcontrol.cabecera', true, 2, false, 'Formulario de los lanzadores de la cabecera'),
    ('CONFIG_MENUFACIL', '', false, 1, false, 'Menú fácil'),
    ('CONFIG_AVISOS_SIN_LEER_SEGUNDOS', '60', true, 3, false, 'Segundos entre consultas de avisos sin leer');
