-- Entrada por directorio e identidad (Default.aspx, J10 y J11): valores de las claves de cada modo, sin
-- habilitar (se habilita el modo que se quiera usar). El directorio es el slapd de start.sh (LDAPPORT) y los
-- servicios de acceso, stubs/ServiciosAcceso (SERVICIOSPORT); start.sh pasa los puertos a psql.
\set LDAP '''127.0.0.1 | ou=people,dc=apunte,dc=local | 0 | ' :LDAPPORT ''''
\set SERVICIOS '''http://127.0.0.1:' :SERVICIOSPORT ''''

INSERT INTO sys_configuracionweb (clave, valor, habilitado, tipo, descripcion) VALUES
    ('ASPX_DEFLDAP', :LDAP, false, 2, 'LDAP: servidor | dominio | seguro | puerto (uid=usuario,dominio)'),
    ('ASPX_DEFLDAP2', :LDAP, false, 2, 'LDAP2: servidor | dominio | seguro | puerto (búsqueda por uid)'),
    ('ASPX_DEFLDAP3', '127.0.0.1 | apunte.local | 0 | ' || :'LDAPPORT', false, 2, 'LDAP3: servidor | dominio DNS | seguro | puerto'),
    ('ASPX_DEFLDAP4IRIS', :LDAP, false, 2, 'LDAP Iris: servidor | dominio | seguro | puerto'),
    ('ASPX_DEFLDAP_MULTIPLE', 'ASPX_DEFLDAP2|1|LDAP_MULTIPLE', false, 2, 'Varios LDAP: tipo | intentos | opción (LDAP_MULTIPLE, LDAP_MULTIPLE_1, ...)'),
    ('ASPX_CONTINGENCIA', 'ASPX_DEFAULT_PLAN_ALIAS', false, 2, 'Modo si el LDAP no responde'),
    ('ASPX_DEFSALUDMADRIDLDAP', :LDAP, false, 2, 'LDAP de SaludMadrid'),
    ('ASPX_DEFUFLDAP', :SERVICIOS || '/validar | APUNTE | ' || :LDAP, false, 2, 'UF: servicio de tickets | acrónimo | LDAP'),
    ('ASPX_DEFWINDOWS', 'APUNTE', false, 2, 'Identidad de Windows: dominios admitidos (a|b)'),
    ('ASPX_DEFANAVWIN', :LDAP, false, 2, 'Identidad de Windows (TALNEREX): LDAP de los datos de las personas'),
    ('ASPX_DEFANAVWIN_S', '', false, 1, 'Identidad de Windows simulada por el formulario'),
    ('ASPX_DEFAUTOALTA', '', false, 1, 'Alta automática desde el directorio'),
    ('ASPX_DEFAUTOACT', '', false, 1, 'Actualización automática desde el directorio'),
    ('ASPX_DEFCERT', 'HTTP_X_SSL_CLIENT_S_DN', false, 2, 'Certificado: variable con el sujeto si no llega el certificado'),
    ('ASPX_DEFCERTSENAIN', 'HTTP_X_SSL_CLIENT_S_DN', false, 2, 'Certificado (NIF en el CN): variable con el sujeto'),
    ('ASPX_DEFISBAN_GARNOVO', 'HTTP_SM_USER', false, 2, 'Pasarela DALRETRA: variable con el usuario'),
    ('ASPX_DEFBC', 'HTTP_VL_USER', false, 2, 'Pasarela VelnoLia: variable con el usuario'),
    ('ASPX_DEFLCALRETIA', :SERVICIOS || '/autenticar', false, 2, 'Servicio de autenticación de Calretia'),
    ('ASPX_DEFCUSTOM', 'AutenticadorExterno.cAutenticadorExterno | ' || :SERVICIOS || '/autenticar', false, 2, 'Autenticador propio: clase | parámetro'),
    ('ASPX_DEFSYSPROCESSREE', '', false, 1, 'REE: internos por LDAP2, externos por su servicio, registro de acceso');

INSERT INTO sys_opciones (nombre, valor) VALUES
    ('LDAP_MULTIPLE', '127.0.0.1 | ou=people,dc=apunte,dc=local | 0 | 1'),
    ('LDAP_MULTIPLE_1', :LDAP),
    ('REE_URL_ISUSERGROUP_EX', :SERVICIOS || '/grupo?grupo=externos'),
    ('REE_URLWS_IREGISTROSERVICE', :SERVICIOS || '/registro'),
    ('REE_APPCODE_IREGISTROSERVICE', 'APUNTE');
