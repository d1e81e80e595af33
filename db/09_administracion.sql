-- Administración: consola SQL (WFSelectorGeneral), página de configuración (WFConfigVisib) y
-- esquema XML.

ALTER TABLE sys_visibilidadesweb ADD COLUMN descripcion text NOT NULL DEFAULT '';
ALTER TABLE sys_opciones ADD COLUMN texto text NOT NULL DEFAULT '';

INSERT INTO sys_configuracionweb (clave, valor, habilitado, tipo, modificablexdni, descripcion) VALUES
    ('CONFIG_UTIL_SELECTOR_GENERAL', '', true, 1, false, 'Consola SQL para el superadministrador'),
    ('CONFIG_UTIL_PAGINA_CONFIGURACION', '', true, 1, false, 'Página de configuración'),
    ('CONFIG_ESQUEMAXML_VERSION', '1', true, 3, false, 'Versión del esquema XML (1, 3, 4)'),
    ('CONFIG_FIRMA_CORREO', '', false, 3, true, 'Firma de los correos del usuario');

INSERT INTO sys_visibilidadesweb (clave, visible, descripcion) VALUES
    ('VIS_MENU_AYUDA', true, 'Menú de ayuda');

UPDATE sys_opciones SET texto = 'Aplicación en el registro de sincronización' WHERE nombre = 'SINC_LOG_APP';
