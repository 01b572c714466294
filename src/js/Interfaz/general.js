// Client functions of the site that the controls' scripts call (toolbar, atributos, bubbles).
function popup_ventanaNuevo(tabla, modo, ancho, alto, parametros) {
    // Opens the table's form of the larger application in a window.
    return window.open('../../forms/' + tabla.split('_')[0] + '/' + tabla + '.aspx?m=' + (modo || '') + (parametros || ''), tabla, 'scrollbars=1,resizable=1,width=' + (ancho || 800) + ',height=' + (alto || 600));
}
function MM_findObj(n) { return document.getElementById(n) || document.getElementsByName(n)[0] || null; }
function MM_swapImage(id, x, src) {
    var o = MM_findObj(id); if (!o) return;
    window.MM_sr = window.MM_sr || []; window.MM_sr.push([o, o.src]); o.src = src;
}
function MM_swapImgRestore() { var a = window.MM_sr || []; while (a.length) { var p = a.pop(); p[0].src = p[1]; } }
function ocultar(id) { var o = MM_findObj(id); if (o) o.style.display = 'none'; }
function s_mostrarBocadillo(e, texto) {
    var t = MM_findObj('tbl_bocadillo');
    if (!t) { t = document.createElement('div'); t.id = 'tbl_bocadillo'; t.className = 'bocadillo'; document.body.appendChild(t); }
    t.innerHTML = texto; t.style.display = 'block'; t.style.position = 'absolute';
    t.style.left = (e.pageX || 0) + 10 + 'px'; t.style.top = (e.pageY || 0) + 10 + 'px';
}
function pulsaNumero(e, id, decimales, negativos, separador) {
    var c = String.fromCharCode(e.which || e.keyCode), v = MM_findObj(id).value;
    if (c >= '0' && c <= '9') return true;
    if (decimales && c == separador && v.indexOf(separador) < 0) return true;
    if (negativos && c == '-' && v.length == 0) return true;
    return (e.which || e.keyCode) < 32;
}
function CargarDatos(grilla, total) {
    // Copies every default value into its field: the per-row buttons hold the copy.
    $('#' + grilla + ' input[id$="bti_cargar"]').each(function () { if (this.onclick) this.onclick(); });
}
