-- Licencias: solicitudes de licencia (con la licencia por proyectos que las atiende) y la licencia
-- por instalación. Ninguna licencia se da de alta aquí: solo valen las firmadas por el fabricante.

CREATE TABLE sys_licrequest (
    id varchar(32) PRIMARY KEY,
    creada timestamp NOT NULL DEFAULT LOCALTIMESTAMP,
    fechasolicitud timestamp,
    solicitud text NOT NULL DEFAULT '',
    usuario varchar(200) NOT NULL DEFAULT '',
    licencia text NOT NULL DEFAULT '',
    fechacarga timestamp,
    err text NOT NULL DEFAULT ''
);

CREATE TABLE sys_licencia (
    id varchar(32) PRIMARY KEY,
    licencia text NOT NULL,
    fechacarga timestamp
);

-- Uso que limita la licencia (procesos del año y sus fases)
CREATE TABLE procesos (
    id serial PRIMARY KEY,
    nombre varchar(200) NOT NULL DEFAULT '',
    fechaalta timestamp NOT NULL DEFAULT LOCALTIMESTAMP
);

CREATE TABLE procesos_fases (
    id serial PRIMARY KEY,
    proceso integer NOT NULL REFERENCES procesos (id),
    nombre varchar(200) NOT NULL DEFAULT ''
);

INSERT INTO sys_configuracionweb (clave, valor, habilitado, tipo, modificablexdni, descripcion) VALUES
    ('ASPX_WFLICENCIA', '', true, 1, false, 'Página de licencias (WFLicencia.aspx)');

INSERT INTO sys_idioma (textoes, textoen) VALUES
    ('No hay licencia', 'There is no licence'),
    ('El fichero de licencia no tiene un formato válido', 'The licence file is not in a valid format'),
    ('La licencia no ha podido validarse: la firma no es del fabricante', 'The licence could not be validated: the signature is not from the maker'),
    ('La licencia ha caducado', 'The licence has expired'),
    ('Se han sobrepasado los límites de la licencia', 'The licence limits have been exceeded')
ON CONFLICT DO NOTHING;
