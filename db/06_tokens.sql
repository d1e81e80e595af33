-- Tokens de prueba (deftk), enlaces (WFPreviewAgenda) y agenda (WFProcesoPrint y los formularios de db/10_formularios.sql).
CREATE TABLE enlaces (
    id serial PRIMARY KEY,
    tk varchar(100),
    querystring text NOT NULL DEFAULT ''
);

CREATE TABLE agenda (
    id serial PRIMARY KEY,
    contrato integer NOT NULL,
    asunto text NOT NULL DEFAULT '',
    descripcion text NOT NULL DEFAULT '',
    fecha timestamp,
    estado text NOT NULL DEFAULT ''
);

INSERT INTO tokens (clave, contrato, tipo, usado, caduca, accion) VALUES
    ('tk-normal', 2, 'normal', false, LOCALTIMESTAMP + interval '1 year', './WFVacia.aspx'),
    ('tk-otro-contrato', 1, 'normal', false, LOCALTIMESTAMP + interval '1 year', './WFVacia.aspx'),
    ('tk-sso', 2, 'sso', false, NULL, ''),
    ('tk-bakup', 2, 'bakup', false, NULL, ''),
    ('tk-regla', 3, 'normal', false, NULL, ''),
    ('tk-usado', 2, 'normal', true, NULL, './WFVacia.aspx'),
    ('tk-caducado', 2, 'normal', false, LOCALTIMESTAMP - interval '1 day', './WFVacia.aspx');

INSERT INTO enlaces (tk, querystring) VALUES
    ('tk-sso', ''),
    (NULL, 'IdContrato=2&IdAgenda=1');

INSERT INTO agenda (contrato, asunto, descripcion, fecha, estado) VALUES
    (2, 'Revisión del contrato', 'Reunión con el cliente para revisar el contrato', '2024-03-15 10:30', 'Pendiente'),
    (1, 'Cierre del trimestre', 'Preparar el informe del trimestre', '2024-03-31 09:00', 'Hecho');

INSERT INTO sys_idioma (textoes, textoen) VALUES
    ('TOKENCONTROL No Existe', 'The token does not exist'),
    ('TOKENCONTROL Token usado', 'The token has already been used'),
    ('TOKENCONTROL Token caducado', 'The token has expired'),
    ('TOKENCONTROL Acceso no permitido', 'Access not allowed');
