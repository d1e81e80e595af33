// WFBusquedaForm.aspx: ajusta al contenido el marco de la página padre que la contiene.
function RedimensionaPaginaPadre() {
    var id = document.getElementById('HiddenNombreIFRameContenedorDeEstaPagina');
    if (!id || !id.value || !window.parent || window.parent === window) return;
    var f = window.parent.document.getElementById(id.value);
    if (f) f.style.height = document.body.scrollHeight + 'px';
}
