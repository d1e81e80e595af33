-- QueryString2Url.aspx: la URL de cada cadena de consulta (PC_QUERYSTRING2URL).
CREATE TABLE querystring_url (
    querystring text PRIMARY KEY,
    url text NOT NULL
);

CREATE FUNCTION pc_querystring2url(pcontrato integer, pquerystring text, INOUT purl text) AS $$
BEGIN
    SELECT url INTO purl FROM querystring_url WHERE lower(querystring) = lower(pquerystring);
END;
$$ LANGUAGE plpgsql;

INSERT INTO querystring_url (querystring, url) VALUES
    ('inicio=1', 'WFVacia.aspx'),
    ('mensaje=busqueda', 'WFInfo.aspx?msj=msj0002');
