// Client functions of the search controls.
function establecerHdd(hdd) { window.hdd_nuevo = hdd; }
function ejecutarEdicion(hdd, tabla, control) {
    return popup_ventanaNuevo(tabla, 'editar', null, null, '&id=' + MM_findObj(hdd).value + '&nx=' + control);
}
function ejecutarEdicionpestana(hdd, url, tabla, control) {
    return window.open(url + '/' + tabla.replace(/\./g, '_') + '.aspx?id=' + MM_findObj(hdd).value + '&nx=' + control, '_blank');
}
function establecerSeleccionEnHdd(hdd, drp, edita, editaDrp) {
    var v = MM_findObj(drp).value, ver = (v != '' && v != '0') ? '' : 'none';
    MM_findObj(hdd).value = v;
    [edita, editaDrp].forEach(function (id) { var o = MM_findObj(id); if (o) o.style.display = ver; });
}
function s_asignardrpseleccionado(drp, hdi, hidden) {
    MM_findObj(hdi).value = MM_findObj(drp).value;
    var h = MM_findObj(hidden); if (h) h.value = MM_findObj(drp).value;
}
function f_textoPorId(drpAux, id) {
    var o = MM_findObj(drpAux);
    for (var i = 0; i < o.options.length; i++) if (o.options[i].value == id) return o.options[i].text;
    return '';
}
function establecerPrefijo(drp, drpAux, txt) { MM_findObj(txt).value = f_textoPorId(drpAux, MM_findObj(drp).value); }
function establecerFechaLimite(drp, drpFecha, drpHora, txtFecha, txtHora, equipo) {
    var id = MM_findObj(drp).value;
    MM_findObj(txtFecha).value = f_textoPorId(drpFecha, id);
    MM_findObj(txtHora).value = f_textoPorId(drpHora, id);
}
function establecerFechaLimiteFechaActual(drp, drpHora, txtFechaActual, txtHoraActual, txtFecha, txtHora, equipo) {
    // The limit is the current date and time plus the priority's response time (hours).
    var p = MM_findObj(txtFechaActual).value.split('/'), h = (MM_findObj(txtHoraActual).value || '00:00').split(':');
    var d = new Date(p[2], p[1] - 1, p[0], h[0], h[1]);
    d.setHours(d.getHours() + parseInt(f_textoPorId(drpHora, MM_findObj(drp).value) || '0', 10));
    function dos(n) { return (n < 10 ? '0' : '') + n; }
    MM_findObj(txtFecha).value = dos(d.getDate()) + '/' + dos(d.getMonth() + 1) + '/' + d.getFullYear();
    MM_findObj(txtHora).value = dos(d.getHours()) + ':' + dos(d.getMinutes());
}
function cargarDatosSolicitante(modo, drp, usuario, empresa) {
    var o = MM_findObj('txt_solicitante'); if (o) o.value = MM_findObj(drp).options[MM_findObj(drp).selectedIndex].text;
}
function getXTotal() { return Math.max(document.documentElement.scrollWidth, window.innerWidth); }
function getYTotal() { return Math.max(document.documentElement.scrollHeight, window.innerHeight); }
function cerrarPop(modal, tabla, hdd, cerrado) {
    if (cerrado) return true;
    [modal, tabla].forEach(function (id) { var o = MM_findObj(id); if (o) o.style.display = 'none'; });
    MM_findObj(hdd).value = '1';
    return true;
}
function ubicarPop(tabla, hddPopup, hddX, hddY) {
    var t = MM_findObj(tabla); if (!t) return;
    t.style.position = 'absolute'; t.style.display = '';
    if (!t.style.left) { t.style.left = Math.max(20, (window.innerWidth - t.offsetWidth) / 2) + 'px'; t.style.top = (window.scrollY + 60) + 'px'; }
    window.pop_guardar = function () {
        MM_findObj(hddX).value = t.style.left; MM_findObj(hddY).value = t.style.top;
        var h = MM_findObj(hddPopup), lista = h.value.split('|').filter(function (s) { return s && s.split('@')[0] != tabla; });
        lista.push(tabla + '@' + t.style.left + ',' + t.style.top); h.value = lista.join('|');
    };
    window.pop_guardar();
}
function dragStart(e, tabla) {
    var t = MM_findObj(tabla), x = e.clientX - t.offsetLeft, y = e.clientY - t.offsetTop;
    function mover(ev) { t.style.left = (ev.clientX - x) + 'px'; t.style.top = (ev.clientY - y) + 'px'; }
    function soltar() { document.removeEventListener('mousemove', mover); document.removeEventListener('mouseup', soltar); if (window.pop_guardar) window.pop_guardar(); }
    document.addEventListener('mousemove', mover); document.addEventListener('mouseup', soltar);
}
var shortcut = {
    add: function (tecla, funcion) {
        document.addEventListener('keydown', function (e) { if ((e.key || '').toLowerCase() == (tecla == 'esc' ? 'escape' : tecla)) funcion(); });
    }
};
function eventoClick() { var e = window.event; if (e && e.keyCode == 13 && e.target && e.target.click) e.target.click(); }
function s_asignaEventoEnterBUS(e, boton) {
    if ((e.which || e.keyCode) == 13) { e.preventDefault ? e.preventDefault() : e.returnValue = false; MM_findObj(boton).click(); return false; }
    return true;
}
function s_maximizar() { window.moveTo(0, 0); window.resizeTo(screen.availWidth, screen.availHeight); }
function sumarTodoSeleccionado(marcado, cuenta, filas, chb) {
    // Ticking the header ticks every row of the page: the counter gains the rows that were not ticked.
    var n = parseInt(cuenta, 10) || 0, grilla = chb.closest('table');
    grilla.querySelectorAll('input[type=checkbox]').forEach(function (c) { if (c !== chb && c.checked != marcado) n += marcado ? 1 : -1; });
    return Math.max(n, 0);
}
function validar_checkBox(marcado, cuenta) { var n = parseInt(cuenta, 10) || 0; return marcado ? n + 1 : Math.max(n - 1, 0); }
function s_checkTodo(chb, filas) { chb.closest('table').querySelectorAll('input[type=checkbox]').forEach(function (c) { c.checked = chb.checked; }); }
function s_mostrarBocadilloBusquedaAvanzadaMultiple(e, texto, tabla, celda) {
    MM_findObj(celda).innerText = texto;
    var t = MM_findObj(tabla); t.style.display = ''; t.style.position = 'absolute';
    t.style.left = (e.target.offsetLeft) + 'px'; t.style.top = (e.target.offsetTop + e.target.offsetHeight) + 'px';
}
function ocultar_bocadilloBusquedaAvanzadaMultiple(tabla) { ocultar(tabla); }
