-- SubirficheroaBBDD.aspx: tamaño del bloque de lectura de la descarga y una tabla que recibe ficheros.
INSERT INTO sys_configuracionweb (clave, valor, habilitado, tipo, modificablexdni, descripcion) VALUES
    ('CONFIG_SUBIRFICHEROABBDD', '4096', true, 2, false, 'Bytes por bloque al subir un fichero a la base de datos');

CREATE TABLE documentos (
    id integer PRIMARY KEY,
    descripcion text NOT NULL DEFAULT '',
    nombre varchar(255),
    fichero bytea
);

INSERT INTO documentos (id, descripcion) VALUES
    (1, 'Documento de prueba'),
    (2, 'Otro documento');
