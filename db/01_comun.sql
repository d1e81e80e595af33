-- Tablas comunes: configuración de la aplicación, visibilidades, opciones, textos, log,
-- usuarios y empleados.

CREATE TABLE sys_configuracionweb (
    id serial PRIMARY KEY,
    clave varchar(100) NOT NULL,
    valor text NOT NULL DEFAULT '',
    habilitado boolean NOT NULL DEFAULT false,
    dni integer NOT NULL DEFAULT 0,          -- 0: toda la aplicación; otro: ese usuario
    tipo integer NOT NULL DEFAULT 0,         -- cItemConfWeb.eTipo
    modificablexdni boolean NOT NULL DEFAULT false,
    descripcion text NOT NULL DEFAULT ''
);

CREATE TABLE sys_visibilidadesweb (
    id serial PRIMARY KEY,
    clave varchar(100) NOT NULL,
    visible boolean NOT NULL DEFAULT true,
    dni integer NOT NULL DEFAULT 0
);

CREATE TABLE sys_opciones (
    id serial PRIMARY KEY,
    nombre varchar(100) NOT NULL UNIQUE,
    valor text NOT NULL DEFAULT ''
);

CREATE TABLE sys_idioma (
    textoes text PRIMARY KEY,
    textoen text
);

CREATE TABLE sys_log (
    id serial PRIMARY KEY,
    fecha timestamp NOT NULL DEFAULT LOCALTIMESTAMP,
    tipo varchar(50) NOT NULL DEFAULT '',
    mensaje text NOT NULL DEFAULT '',
    usuario varchar(100) NOT NULL DEFAULT '',
    donde varchar(200) NOT NULL DEFAULT ''
);

CREATE TABLE usuarios (
    dni integer PRIMARY KEY,
    alias varchar(100) NOT NULL UNIQUE,
    password varchar(200) NOT NULL DEFAULT '',
    email varchar(200) NOT NULL DEFAULT '',
    superadministrador boolean NOT NULL DEFAULT false,
    cambiarpassword boolean NOT NULL DEFAULT false,
    ultimoacceso timestamp,
    ultimasalida timestamp
);

CREATE TABLE empleados (
    contrato integer PRIMARY KEY,
    dni integer NOT NULL REFERENCES usuarios (dni),
    nombre varchar(100) NOT NULL DEFAULT '',
    apellidos varchar(200) NOT NULL DEFAULT '',
    idioma varchar(10) NOT NULL DEFAULT 'es',
    externo boolean NOT NULL DEFAULT false,
    area integer NOT NULL DEFAULT 0
);

CREATE TABLE areas (
    id integer PRIMARY KEY,
    nombre varchar(100) NOT NULL,
    padre integer
);

CREATE VIEW view_master AS
    SELECT e.contrato, u.alias, u.dni, e.nombre, e.apellidos
    FROM empleados e JOIN usuarios u ON u.dni = e.dni;

CREATE FUNCTION prer_esexterno(pcontrato integer) RETURNS integer AS $$
    SELECT CASE WHEN externo THEN 1 ELSE 0 END FROM empleados WHERE contrato = pcontrato;
$$ LANGUAGE sql;

-- Datos iniciales
INSERT INTO sys_configuracionweb (clave, valor, habilitado, tipo, modificablexdni, descripcion) VALUES
    ('CONFIG_NOMBRE_DE_APLICACION', 'Apunte', true, 2, false, 'Nombre de la aplicación'),
    ('CONFIG_PAGINA_DE_INICIO', './WFVacia.aspx', true, 2, false, 'Página de inicio tras identificarse'),
    ('CONFIG_PAGINA_DE_FIN', '', false, 2, false, 'Página al salir'),
    ('ASPX_DEFWSCONTROL', '', true, 1, false, 'Entrada por DefWSControl.aspx'),
    ('ASPX_DEFALIAS', 'iv-user', true, 2, false, 'Cabecera o campo con el alias del usuario'),
    ('ASPX_DEFAULT', '', true, 1, false, 'Entrada por número de usuario y contraseña'),
    ('CONFIG_DEBUG', '500', true, 3, false, 'Modo depuración'),
    ('SEGURIDAD_SOLO_MENSAJES_CODIFICADOS', '', true, 1, false, 'Solo se muestran mensajes codificados'),
    ('CONFIG_CULTURA', 'es-ES', true, 2, true, 'Cultura del usuario'),
    ('CONFIG_PROCESO_TAMANIO_RESPUESTA', '10', true, 3, false, 'Longitud máxima de una respuesta');

INSERT INTO sys_opciones (nombre, valor) VALUES ('SINC_LOG_APP', 'APUNTE');

INSERT INTO sys_idioma (textoes, textoen) VALUES
    ('La búsqueda no ha producido ningún resultado', 'The search returned no results'),
    ('Se ha producido un error no determinado', 'An undetermined error has occurred'),
    ('La sesión ha finalizado', 'The session has ended'),
    ('El recurso al que intenta acceder no se encuentra o está deshabilitado', 'The resource you are trying to reach is missing or disabled'),
    ('Debido a un tiempo de inactividad la sesión ha caducado. Si quiere continuar deberá identificarse de nuevo', 'Your session has expired after a period of inactivity. To continue, please sign in again'),
    ('Continuar', 'Continue'),
    ('Cerrar', 'Close'),
    ('Mensaje de error', 'Error message'),
    ('Tiene actividades sin leer', 'You have unread activities'),
    ('Crossframe deshabilitado', 'Crossframe disabled'),
    ('No se ha podido identificar al usuario entrante', 'The incoming user could not be identified');

INSERT INTO areas (id, nombre, padre) VALUES (1, 'Dirección', NULL), (2, 'Administración', 1);

INSERT INTO usuarios (dni, alias, password, email, superadministrador) VALUES
    (1001, 'admin', 'admin123', 'admin@apunte.local', true),
    (1002, 'pepe', 'pepe123', 'pepe@apunte.local', false),
    (1003, 'john', 'john123', 'john@apunte.local', false);

INSERT INTO empleados (contrato, dni, nombre, apellidos, idioma, externo, area) VALUES
    (1, 1001, 'Ana', 'Administradora', 'es', false, 1),
    (2, 1002, 'José', 'Pérez', 'es', true, 2),
    (3, 1003, 'John', 'Smith', 'en', false, 2);

-- Usuario de pruebas con un idioma propio
INSERT INTO sys_configuracionweb (clave, valor, habilitado, dni, tipo, modificablexdni) VALUES
    ('CONFIG_CULTURA', 'en-GB', true, 1003, 2, true);

-- Tokens de entrada (DefWSControl, deftk)
CREATE TABLE tokens (
    clave varchar(100) PRIMARY KEY,
    contrato integer NOT NULL,
    tipo varchar(50) NOT NULL DEFAULT 'normal',
    usado boolean NOT NULL DEFAULT false,
    caduca timestamp,
    accion text NOT NULL DEFAULT '',
    servervariables text NOT NULL DEFAULT '',
    creado timestamp NOT NULL DEFAULT LOCALTIMESTAMP
);
