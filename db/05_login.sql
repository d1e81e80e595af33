-- Entrada en la aplicación (Default.aspx, DefaultNew.aspx, defforgot.aspx): registro de accesos,
-- desarrolladores, contraseña olvidada y claves de configuración de la entrada.

CREATE TABLE registro_accesos (
    id serial PRIMARY KEY,
    fecha timestamp NOT NULL DEFAULT LOCALTIMESTAMP,
    alias varchar(100) NOT NULL DEFAULT '',
    nombre varchar(200) NOT NULL DEFAULT '',
    ip varchar(50) NOT NULL DEFAULT ''
);

CREATE TABLE desarrolladores (
    usuario varchar(100) PRIMARY KEY,
    password varchar(200) NOT NULL,
    nombre varchar(200) NOT NULL DEFAULT ''
);

-- Correo saliente: sustituye al envío de correo de la base de datos, que aquí no tiene servidor de
-- correo; cada fila es un correo que se habría enviado.
CREATE TABLE correo_saliente (
    id serial PRIMARY KEY,
    fecha timestamp NOT NULL DEFAULT LOCALTIMESTAMP,
    para varchar(200) NOT NULL,
    asunto varchar(200) NOT NULL,
    texto text NOT NULL
);

-- PLAN_PC_REESTABLECERPASSWORD: el usuario del e-mail, alias o DNI recibe por correo una contraseña
-- temporal, que tendrá que cambiar al entrar.
-- Devuelve (error, mensaje): error true si no se ha podido.
CREATE FUNCTION plan_pc_reestablecerpassword(pemail text) RETURNS TABLE (error boolean, mensaje text) AS $$
DECLARE
    pdni integer;
    pcorreo text;
    ptemporal text := substr(md5(random()::text), 1, 10);
BEGIN
    SELECT dni, email INTO pdni, pcorreo FROM usuarios
        WHERE lower(email) = lower(trim(pemail)) OR lower(alias) = lower(trim(pemail)) OR dni::text = trim(pemail);
    IF NOT FOUND THEN
        RETURN QUERY SELECT true, '¬No hay ningún usuario con ese eMail'::text;
    ELSE
        UPDATE usuarios SET password = ptemporal, cambiarpassword = true WHERE dni = pdni;
        INSERT INTO correo_saliente (para, asunto, texto) VALUES (pcorreo, 'Contraseña temporal',
            'Su contraseña temporal es ' || ptemporal || '. Al entrar se le pedirá que la cambie.');
        RETURN QUERY SELECT false, '¬Se le ha enviado un correo con las instrucciones para reestablecer la contraseña'::text;
    END IF;
END;
$$ LANGUAGE plpgsql;

INSERT INTO desarrolladores (usuario, password, nombre) VALUES ('dev', 'dev123', 'Desarrollador de pruebas');

INSERT INTO usuarios (dni, alias, password, email, cambiarpassword) VALUES
    (1104, 'nuevo', '', 'nuevo@apunte.local', false),
    (1105, 'caducado', 'caducado123', 'caducado@apunte.local', true),
    (1106, 'maria', 'maria123', 'maria@apunte.local', false);

INSERT INTO sys_configuracionweb (clave, valor, habilitado, tipo, modificablexdni, descripcion) VALUES
    ('ASPX_DEFAULTNEW', '', true, 1, false, 'Cambio de contraseña (DefaultNew.aspx)'),
    ('ASPX_RESTABLECERPASSWORD', 'PLAN_PC_REESTABLECERPASSWORD|mail', true, 3, false, 'Contraseña olvidada: procedimiento|mail o user'),
    ('LOGIN_MAXCHARLOGIN', '50', true, 3, false, 'Longitud máxima del usuario'),
    ('LOGIN_MAXCHARPASSWORD', '50', true, 3, false, 'Longitud máxima de la contraseña'),
    ('LOGIN_NEWPASSWORD_LONGITUDMINIMA', '8', true, 3, false, 'Longitud mínima de una contraseña nueva'),
    ('LOGIN_NEWPASSWORD_NIVELDECOMPLEJIDAD', '3', true, 3, false, 'Clases de caracteres (minúsculas, mayúsculas, números, símbolos) de una contraseña nueva'),
    ('LOGIN_CARACTERESVALIDOS', '', true, 3, false, 'Caracteres admitidos en el usuario'),
    ('LOGIN_TXTTITULO', 'Apunte', true, 3, false, 'Título de la página de entrada'),
    ('LOGIN_TXTCAMBIOPASSWORD', '¬La contraseña nueva debe tener al menos 8 caracteres, con mayúsculas, minúsculas y números', true, 3, false, 'Instrucciones del cambio de contraseña'),
    ('LOGIN_RECORDARPASSWORD_MINUTOS', '43200', true, 3, false, 'Minutos que se recuerdan las credenciales'),
    ('LOGIN_RECORDARPASSWORD_MOSTRAR', '', false, 1, false, 'Casilla Recordar de la entrada'),
    ('LOGIN_ENCRIPTARPASSWORD', '', false, 1, false, 'La contraseña viaja ofuscada'),
    ('ASPX_DEFAULT_PLAN_ALIAS', '', false, 1, false, 'Entrada por alias y contraseña'),
    ('ASPX_FORZARCAMBIOPASSWORD', '', false, 1, false, 'Cambio de contraseña obligado a los usuarios marcados'),
    ('ASPX_REGISTRO_ACCESO', 'BD', false, 3, false, 'Registro de los accesos (BD: tabla registro_accesos)'),
    ('ASPX_CAPTCHA', '123456|5|alphabetic', false, 3, false, 'Captcha: sal|longitud|alphabetic, numeric o alphanumeric'),
    ('ASPX_LUGARACCESOVARIABLE', '', false, 1, false, 'Selector de base de datos (?lugaraccesovariable)'),
    ('CONFIG_DESARROLLO', '', false, 1, false, 'Entrada de desarrolladores (?desarrollo)'),
    ('ASPX_DEFNVMODE', '1002', false, 3, false, 'Usuario por defecto (DNI)'),
    ('ASPX_DEFALIASNVMODE', '', false, 1, false, 'Entrada por alias de cabecera o usuario por defecto'),
    ('ASPX_DISABLED', '', false, 1, false, 'Entrada deshabilitada'),
    ('ASPX_DEFPLANTOKEN', '', false, 3, false, 'Dirección a la que se lleva la entrada'),
    ('ASPX_DEFMEDIATALDAP', '', false, 1, false, 'Entrada MEDIATA LDAP (acceso prohibido)'),
    ('ASPX_KEEPCURRENTSESSION', '', false, 1, false, 'Reutilizar la sesión abierta'),
    ('ASPX_DEFLINKGOOGLE', '', false, 3, false, 'Enlace de entrada con Google'),
    ('CONFIG_ABRIR_APLICACION_EN_NUEVA_VENTANA', '', false, 1, false, 'Abrir la aplicación en una ventana nueva'),
    ('SEGURIDAD_NOIFRAME', '', false, 1, false, 'Las páginas de entrada no se muestran dentro de un marco');

INSERT INTO sys_idioma (textoes, textoen) VALUES
    ('Iniciar sesión', 'Sign in'),
    ('Usuario', 'User'),
    ('Password', 'Password'),
    ('Aceptar', 'OK'),
    ('Cambiar Password', 'Change password'),
    ('Modificar Password', 'Change password'),
    ('Recordar', 'Remember me'),
    ('¿Olvidó su contraseña?', 'Forgot your password?'),
    ('Nueva Password', 'New password'),
    ('Confirmar password', 'Confirm password'),
    ('Usuario o contraseña incorrectos', 'Wrong user or password'),
    ('El usuario debe ser un dato numérico', 'The user must be a number'),
    ('El usuario no tiene acceso a la aplicación', 'The user has no access to the application'),
    ('No hay ningún usuario con ese eMail', 'There is no user with that e-mail'),
    ('Se le ha enviado un correo con las instrucciones para reestablecer la contraseña', 'An e-mail with the instructions to reset the password has been sent to you')
ON CONFLICT DO NOTHING;

-- DefWSControl toma iv-user sin la clave; habilitada, la entrada de Default.aspx sería por cabecera.
UPDATE sys_configuracionweb SET habilitado = false WHERE clave = 'ASPX_DEFALIAS' AND dni = 0;
