// WFFormulario.aspx y páginas con cabecera: cierre con aviso de cambios sin grabar, ajuste del marco que lo contiene y menú fácil.
function ConfirmarCambiosAntesDeCerrar(idTocado, preguntar, mensaje) {
    var t = document.getElementById(idTocado);
    return !(preguntar && t && t.value === '1') || confirm(mensaje);
}
function ConfirmarCambiosAntesDeCerrar_TK(idTocado, preguntar, mensaje, url) {
    return ConfirmarCambiosAntesDeCerrar(idTocado, preguntar, mensaje);
}
function AjustarTamanoComponentesPagina() { }
function RedimensionaIframe(idIframe) {
    var r = document.getElementById('HiddenInfo_RedimensionarIframe');
    if (!idIframe || (r && r.value === '0') || !window.parent || window.parent === window) return;
    var f = window.parent.document.getElementById(idIframe);
    if (f) f.style.height = document.body.scrollHeight + 'px';
}
function menuFacil_Abrir() {
    document.getElementById('menuFacil_ventana').style.display = 'block';
}
function menuFacil_Cerrar() {
    document.getElementById('menuFacil_ventana').style.display = 'none';
}
