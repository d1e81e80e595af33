-- Formularios y búsquedas: WFFormulario.aspx, WFBusquedaForm.aspx, WFListaActividades.aspx.

-- Formularios: cada campo lee y escribe la columna de su tabla en la fila del registro (id).
CREATE TABLE sys_formularios (
    id serial PRIMARY KEY,
    nombre varchar(100) NOT NULL UNIQUE,
    titulo text NOT NULL DEFAULT '',
    ancho integer NOT NULL DEFAULT 600,
    alto integer NOT NULL DEFAULT 300
);

CREATE TABLE sys_formularioscampos (
    id serial PRIMARY KEY,
    formulario integer NOT NULL REFERENCES sys_formularios (id),
    orden integer NOT NULL DEFAULT 0,
    etiqueta text NOT NULL DEFAULT '',
    tipo varchar(20) NOT NULL DEFAULT 'texto', -- texto, memo, fecha
    tamano integer NOT NULL DEFAULT 200,       -- ancho en px
    tabla varchar(100) NOT NULL,
    columna varchar(100) NOT NULL
);

-- Búsquedas sobre una tabla: su formulario de criterios y la consulta de los id, que recibe cada
-- criterio como parámetro @columna (texto vacío, o fecha NULL, si no se da).
CREATE TABLE sys_busquedas (
    id serial PRIMARY KEY,
    tabla varchar(100) NOT NULL,
    texto text NOT NULL,
    formulario varchar(100) NOT NULL,
    sqlids text NOT NULL
);

-- Criterios guardados de las búsquedas de la agenda, una fila por contrato (id).
CREATE TABLE agenda_criterios (
    id integer PRIMARY KEY,
    asunto text,
    estado text,
    desde timestamp,
    hasta timestamp
);

INSERT INTO sys_formularios (id, nombre, titulo, ancho, alto) VALUES
    (1, 'Actividad', '¬Actividad', 500, 260),
    (2, 'BusquedaAgenda', '¬Buscar actividades', 400, 100),
    (3, 'BusquedaAgendaFechas', '¬Buscar actividades por fecha', 400, 100);
SELECT setval('sys_formularios_id_seq', 3);

INSERT INTO sys_formularioscampos (formulario, orden, etiqueta, tipo, tamano, tabla, columna) VALUES
    (1, 1, '¬Asunto', 'texto', 300, 'agenda', 'asunto'),
    (1, 2, '¬Fecha', 'fecha', 150, 'agenda', 'fecha'),
    (1, 3, '¬Estado', 'texto', 150, 'agenda', 'estado'),
    (1, 4, '¬Descripción', 'memo', 300, 'agenda', 'descripcion'),
    (2, 1, '¬Asunto', 'texto', 250, 'agenda_criterios', 'asunto'),
    (2, 2, '¬Estado', 'texto', 150, 'agenda_criterios', 'estado'),
    (3, 1, '¬Desde', 'fecha', 150, 'agenda_criterios', 'desde'),
    (3, 2, '¬Hasta', 'fecha', 150, 'agenda_criterios', 'hasta');

INSERT INTO sys_busquedas (id, tabla, texto, formulario, sqlids) VALUES
    (1, 'Agenda', 'Por asunto y estado', 'BusquedaAgenda',
     'SELECT id FROM agenda WHERE (COALESCE(CAST(@asunto AS text), '''') = '''' OR asunto ILIKE ''%'' || CAST(@asunto AS text) || ''%'')
        AND (COALESCE(CAST(@estado AS text), '''') = '''' OR estado = CAST(@estado AS text)) ORDER BY id'),
    (2, 'Agenda', 'Por fecha', 'BusquedaAgendaFechas',
     'SELECT id FROM agenda WHERE (CAST(@desde AS timestamp) IS NULL OR fecha >= CAST(@desde AS timestamp))
        AND (CAST(@hasta AS timestamp) IS NULL OR fecha < CAST(@hasta AS timestamp) + interval ''1 day'') ORDER BY id');
SELECT setval('sys_busquedas_id_seq', 2);

INSERT INTO agenda (id, contrato, asunto, descripcion, fecha, estado) VALUES
    (101, 1, 'Presupuesto de obra', 'Revisar las partidas', '2024-03-04 10:00', 'pendiente'),
    (102, 1, 'Presupuesto anual', 'Cerrar con dirección', '2024-03-11 09:30', 'pendiente'),
    (103, 2, 'Presupuesto de compras', 'Enviado', '2024-02-20 12:00', 'hecho'),
    (104, 2, 'Reunión de equipo', 'Sala 2', '2024-03-05 16:00', 'pendiente');
SELECT setval('agenda_id_seq', (SELECT max(id) FROM agenda));

