// Lo que hace cambiarEstado.ascx al elegir un estado. Las listas ocultas van alineadas con la de estados.
function MM_findObj(n) { return document.getElementById(n) || document.getElementsByName(n)[0]; }

// El texto de la lista oculta en la posición del estado elegido.
function f_alineado(estados, lista) { return MM_findObj(lista).options[MM_findObj(estados).selectedIndex].text; }

function f_mostrar(id, ver) { var o = MM_findObj(id); if (o) o.style.display = ver ? '' : 'none'; }

function f_enLista(estados, ids) { var e = MM_findObj(estados).value; return e != '' && (',' + ids + ',').indexOf(',' + e + ',') >= 0; }

function HabilitarCamposObligatorios(estados, idsMotivo, idsNotas, rfvMotivo, rfvNotas) {
    if (MM_findObj(rfvMotivo)) MM_findObj(rfvMotivo)._enabled = f_enLista(estados, idsMotivo);
    if (MM_findObj(rfvNotas)) MM_findObj(rfvNotas)._enabled = f_enLista(estados, idsNotas);
}

function CargarHijo_v2(estados, motivos, total, hidden) {
    var e = MM_findObj(estados).value, hijo = MM_findObj(motivos), todos = MM_findObj(total).options;
    hijo.options.length = 0;
    for (var i = 0; i < todos.length; i++)
        if (todos[i].value.split('|')[0] == e) hijo.add(new Option(todos[i].text, todos[i].value.split('|')[1]));
    MM_findObj(hidden).value = hijo.value;
}

function validarOrdenEstado(estados, orden, aviso, ordenActual) {
    f_mostrar(aviso, MM_findObj(estados).value != '' && f_alineado(estados, orden) * 1 < ordenActual);
}

function establecerColorEstado(estados, colores, panel) { MM_findObj(panel).style.backgroundColor = f_alineado(estados, colores); }

function estableceDescripcionEstado(estados, descripciones, label) { MM_findObj(label).textContent = f_alineado(estados, descripciones); }

function mostrarSeccion(estados, fila, codigo) {
    f_mostrar(fila, window.codigosEstados && codigosEstados.indexOf(MM_findObj(estados).value + '=' + codigo) >= 0);
}

function mostrarTRM(estados, inventario, fila) { f_mostrar(fila, f_alineado(estados, inventario) == 'True'); }

function validarNumeroDeMotivos(motivos, fila) { f_mostrar(fila, MM_findObj(motivos).options.length > 0); }

// Marca el reporte que pares ("estado=reporte|estado=reporte") da al estado elegido y desmarca los otros.
function s_seleccionarReporte(estados, lista, pares) {
    var e = MM_findObj(estados).value, casillas = MM_findObj(lista) ? MM_findObj(lista).getElementsByTagName('input') : [];
    for (var i = 0; i < casillas.length; i++)
        casillas[i].checked = ('|' + pares + '|').indexOf('|' + e + '=' + casillas[i].value + '|') >= 0;
}

function s_estadoCerrada(estados, ids, error) { f_mostrar(error, f_enLista(estados, ids)); }
