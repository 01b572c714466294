Imports System.Text.RegularExpressions
Imports Xunit

''' <summary>controles_busquedaAvanzada on the search page.</summary>
<Collection("sitio")>
Public Class PruebasBusqueda
    Private ReadOnly m_sitio As Sitio
    ''' <summary>
    ''' Posted-name prefixes of the four search controls. Each is joined to an inner control name
    ''' such as drpListado or txt_busqueda.
    ''' </summary>
    Private Const ZONA As String = "ctl00$cph$bus_zona$", OPCIONAL As String = "ctl00$cph$bus_zonaOpcional$", EQUIPO As String = "ctl00$cph$bus_equipo$", UBICACION As String = "ctl00$cph$bus_ubicacion$"
    Public Sub New(ByVal p_sitio As Sitio)
        m_sitio = p_sitio
    End Sub

    Private Shared Function Opciones(ByVal p_nav As Navegador, ByVal p_fin As String) As String()
        ' Turns each option into "value=decoded text", for example "2=..Antioquia". An option
        ' without a value attribute, or whose text contains a tag, is skipped.
        Return Regex.Matches(p_nav.Elemento(p_fin), "<option[^>]*value=""([^""]*)""[^>]*>([^<]*)<").Select(Function(m) m.Groups(1).Value & "=" & Net.WebUtility.HtmlDecode(m.Groups(2).Value)).ToArray
    End Function

    Private Shared Function PopupAbierto(ByVal p_nav As Navegador, ByVal p_control As String) As Boolean
        ' The popup counts as open when its table is rendered. Its id is the control prefix with
        ' "$" replaced by "_", so EQUIPO gives ctl00_cph_bus_equipo_tbl_popup.
        Return p_nav.Html.Contains("<table id=""" & p_control.Replace("$", "_") & "tbl_popup""")
    End Function

    <Fact>
    Public Sub LaListaOrdenaLaJerarquiaYCambiarlaSelecciona()
        Dim l_nav As New Navegador(m_sitio)
        l_nav.Abrir("/forms/gen/buscar.aspx")
        ' Each level adds ".." under its parent, and siblings sort by name, so Envigado (4) comes
        ' before Medellín (3). Option 20 is excluded because the hidden-link test inserts that
        ' zone and never removes it.
        Assert.Equal({"=-- Seleccione --", "1=Colombia", "2=..Antioquia", "4=....Envigado", "3=....Medellín", "5=..Cundinamarca", "6=....Bogotá"}, Opciones(l_nav, "bus_zona_drpListado").Where(Function(o) Not o.StartsWith("20=")))
        ' The optional list's placeholder has value 0, while the required list's placeholder has
        ' an empty value.
        Assert.Equal("0=-- Seleccione --", Opciones(l_nav, "bus_zonaOpcional_drpListado")(0))
        ' Posting the list as its own event target with value 4 selects it. The label then shows
        ' "Seleccionar: id text".
        l_nav.Enviar(ZONA & "drpListado", ZONA & "drpListado", "4")
        Assert.Equal("Seleccionar: 4 ....Envigado", Navegador.Texto(l_nav.Elemento("lbl_zona")).Trim)
        l_nav.Enviar(OPCIONAL & "drpListado", OPCIONAL & "drpListado", "2")
        Assert.Equal("Seleccionar: 2 ..Antioquia", Navegador.Texto(l_nav.Elemento("lbl_zonaOpcional")).Trim)
        l_nav.Enviar("ctl00$cph$btn_limpiar")
        Dim l_lista = l_nav.Elemento("bus_zonaOpcional_drpListado")
        ' Only the part from the first option onward is searched, so attributes on the select tag
        ' itself do not count as a selection.
        Assert.DoesNotContain("selected=", l_lista.Substring(l_lista.IndexOf("<option")))
    End Sub

    <Theory>
    <InlineData("3", "(Modificado) Medellín")>
    <InlineData("7", "(Eliminado) Zona retirada")>
    Public Sub LaSeleccionQueElFiltroDejaFueraSeMarca(ByVal p_zona As String, ByVal p_texto As String)
        Dim l_nav As New Navegador(m_sitio)
        l_nav.Abrir("/forms/gen/buscar.aspx?zona=" & p_zona)
        Assert.Contains(p_zona & "=" & p_texto, Opciones(l_nav, "bus_zonaOpcional_drpListado"))
        Assert.DoesNotContain("6=....Bogotá", Opciones(l_nav, "bus_zonaOpcional_drpListado"))
    End Sub

    <Fact>
    Public Sub ElTextoYLaDeshabilitacion()
        Dim l_nav As New Navegador(m_sitio)
        l_nav.Abrir("/forms/gen/buscar.aspx?texto=Solo%20lectura&deshabilitar=1")
        Dim l_panel = l_nav.Elemento("bus_zona_pnl_control")
        ' A texto value replaces the dropdown with plain text, even when disabling is also
        ' requested.
        Assert.Contains("Solo lectura", Navegador.Texto(l_panel))
        Assert.DoesNotContain("<select", l_panel)
        l_nav.Abrir("/forms/gen/buscar.aspx?deshabilitar=1")
        ' With deshabilitar alone, the select is still rendered but carries a disabled attribute.
        Assert.Contains("disabled", Regex.Match(l_nav.Html, "<select[^>]*bus_zona\$drpListado[^>]*>").Value)
    End Sub

    <Fact>
    Public Sub LaBusquedaPruebaCadaColumnaYAceptaUnaSolaCoincidencia()
        Dim l_nav As New Navegador(m_sitio)
        l_nav.Abrir("/forms/gen/buscar.aspx")
        Assert.Contains(EQUIPO & "txt_busqueda", l_nav.Html)
        ' "Caldera" matches exactly one equipment, so it is selected at once and no popup opens.
        l_nav.Pulsar(EQUIPO & "imb_busqueda", EQUIPO & "txt_busqueda", "Caldera")
        Assert.Equal("Seleccionar: 3 Caldera", Navegador.Texto(l_nav.Elemento("lbl_equipo")).Trim)
        Assert.False(PopupAbierto(l_nav, EQUIPO))
        l_nav.Pulsar(EQUIPO & "imb_busqueda", EQUIPO & "txt_busqueda", "S-101")
        ' "S-101" matches several rows, so the popup opens. The search text lands in the third
        ' filter row (ctl03), and three EQ-01x equipment are listed.
        Assert.True(PopupAbierto(l_nav, EQUIPO))
        Assert.Equal("S-101", l_nav.Campos()(EQUIPO & "grd_buscar$ctl03$txt_buscar"))
        Assert.Equal({"Chiller", "Ventilador industrial", "Banda transportadora"}, Regex.Matches(l_nav.Html, "<td>(\w[^<]*)</td><td>EQ-01\d</td>").Select(Function(m) m.Groups(1).Value))
        ' Select$1 is the zero-based grid row, so it picks the second row, Ventilador industrial
        ' with id 11, and closes the popup.
        l_nav.Enviar(EQUIPO & "grilla$grv_datos", "__EVENTARGUMENT", "Select$1")
        Assert.Equal("Seleccionar: 11 Ventilador industrial", Navegador.Texto(l_nav.Elemento("lbl_equipo")).Trim)
        Assert.False(PopupAbierto(l_nav, EQUIPO))
    End Sub

    <Fact>
    Public Sub SinCoincidenciasElPopupQuedaComoEmpiezaYSePuedeDeseleccionar()
        Dim l_nav As New Navegador(m_sitio)
        l_nav.Abrir("/forms/gen/buscar.aspx?equipo=13")
        ' A stored selection whose record is deleted still shows in the text box, marked
        ' (Eliminado).
        Assert.Equal("(Eliminado) Prensa", l_nav.Campos()(EQUIPO & "txt_busqueda"))
        l_nav.Pulsar(EQUIPO & "imb_busqueda", EQUIPO & "txt_busqueda", "zzz")
        Assert.True(PopupAbierto(l_nav, EQUIPO))
        ' With no match, the text goes into the first filter row, the other two stay empty, and no
        ' result grid is rendered.
        Assert.Equal({"zzz", "", ""}, {1, 2, 3}.Select(Function(i) l_nav.Campos()(EQUIPO & "grd_buscar$ctl0" & i & "$txt_buscar")))
        Assert.DoesNotContain("grilla_grv_datos", l_nav.Html)
        l_nav.Pulsar(EQUIPO & "imb_deseleccionar")
        ' Deselecting resets the id to 0 and empties the text box.
        Assert.Equal("Seleccionar: 0", Navegador.Texto(l_nav.Elemento("lbl_equipo")).Trim)
        Assert.Equal("", l_nav.Campos()(EQUIPO & "txt_busqueda"))
        Assert.False(PopupAbierto(l_nav, EQUIPO))
    End Sub

    <Fact>
    Public Sub ElArbolSeLlenaAlAbrirYSeleccionarMuestraLaRuta()
        Dim l_nav As New Navegador(m_sitio)
        l_nav.Abrir("/forms/gen/buscar.aspx")
        ' Opening the tree loads only the top level, so Edificio A is absent until its node is
        ' expanded.
        l_nav.Pulsar(UBICACION & "imb_busquedaArbol")
        Assert.Contains(">Planta principal<", l_nav.Html)
        ' The new-record button passes the control's client id as nx.
        Assert.Contains("popup_ventanaNuevo('gen_ubicacion','','','','&nx=ctl00_cph_bus_ubicacion');", Net.WebUtility.HtmlDecode(l_nav.Elemento("bus_ubicacion_imb_nuevo")))
        Assert.DoesNotContain(">Edificio A<", l_nav.Html)
        ' "ec|path" expands a node and "sel|path" selects one. The path is a chain of zero-based
        ' child indexes, so 0_1_0_1 reaches Piso 2 A (id 5) under Edificio A.
        l_nav.Enviar(UBICACION & "trv", "__EVENTARGUMENT", "ec|0_1")
        Assert.Contains(">Edificio A<", l_nav.Html)
        l_nav.Enviar(UBICACION & "trv", "__EVENTARGUMENT", "ec|0_1_0")
        Assert.Contains(">Piso 2 A<", l_nav.Html)
        l_nav.Enviar(UBICACION & "trv", "__EVENTARGUMENT", "sel|0_1_0_1")
        Assert.Equal("Seleccionar: 5 Piso 2 A", Navegador.Texto(l_nav.Elemento("lbl_ubicacion")).Trim)
        Assert.Equal("//Planta principal/Edificio A/Piso 2 A", Navegador.Texto(l_nav.Elemento("bus_ubicacion_lbl_path")).Trim)
        l_nav.Pulsar(UBICACION & "imb_busquedaArbol")
        ' Reopening after a selection still shows Bodega norte.
        Assert.Contains(">Bodega norte<", l_nav.Html)
    End Sub

    <Fact>
    Public Sub ElArbolDeFamiliasLlegaALosModelos()
        Dim l_nav As New Navegador(m_sitio)
        l_nav.Abrir("/forms/gen/buscar.aspx")
        l_nav.Enviar("", "ctl00$cph$btn_familias", "Por familias")
        Dim l_arbol = Navegador.Texto(l_nav.Html)
        Assert.Matches("Bombas .*Bombas centrífugas .*Bomba centrífuga 2 HP .*Bomba centrífuga 5 HP .*Motores .*Motor trifásico 10 HP", l_arbol)
        ' "sel|1_0" picks the first child of the second top node, the 10 HP motor model with id 3.
        l_nav.Enviar("ctl00$cph$bus_modelo$trv", "__EVENTARGUMENT", "sel|1_0")
        Assert.Equal("Seleccionar: 3 Motor trifásico 10 HP", Navegador.Texto(l_nav.Elemento("lbl_modelo")).Trim)
        ' No client toggle script is emitted for this tree.
        Assert.DoesNotContain("TreeView_ToggleExpand", l_nav.Html)
        ' With every family's eid changed, the Bombas family disappears, so the family tree
        ' depends on eid. Finally restores '01'.
        m_sitio.Consultar("update gen_familia set eid = '02'")
        Try
            l_nav.Abrir("/forms/gen/buscar.aspx")
            l_nav.Enviar("", "ctl00$cph$btn_familias", "Por familias")
            Assert.DoesNotContain(">Bombas<", l_nav.Html)
        Finally
            m_sitio.Consultar("update gen_familia set eid = '01'")
        End Try
    End Sub

    <Fact>
    Public Sub ConUnaUbicacionGuardadaElArbolEmpiezaEnElla()
        Dim l_nav As New Navegador(m_sitio)
        l_nav.Abrir("/forms/gen/buscar.aspx?ubicacion=2")
        ' A saved location fills the text box. Opening the tree then starts at that node (Edificio
        ' A) instead of the root.
        Assert.Equal("Edificio A", l_nav.Campos()(UBICACION & "txt_busqueda"))
        l_nav.Pulsar(UBICACION & "imb_busquedaArbol")
        Assert.Matches("(?s)>Edificio A<.*>Piso 1 A<.*>Piso 2 A<", l_nav.Html)
        Assert.DoesNotContain(">Planta principal<", l_nav.Html)
    End Sub

    <Fact>
    Public Sub LosAyudantesDelClienteLlevanSusDatos()
        Dim l_nav As New Navegador(m_sitio)
        l_nav.Abrir("/forms/gen/buscar.aspx")
        ' The hidden aux list maps each prefix id to its code, so the client script can read the
        ' code for the chosen id.
        Assert.Equal({"3=FAC", "1=OTC", "2=OTP"}, Opciones(l_nav, "bus_prefijo_drp_aux"))
        Assert.Contains("establecerPrefijo(", l_nav.Elemento("bus_prefijo_drpListado"))
        Assert.Contains("cargarDatosSolicitante(", l_nav.Elemento("bus_solicitante_drpListado"))
        Dim l_limite = Now.AddHours(24)
        ' For priority 2, the hidden list holds the due date 24 hours from now.
        Assert.Contains("2=" & l_limite.ToString("dd/MM/yyyy"), Opciones(l_nav, "bus_prioridad_drp_auxFecha"))
        Assert.Contains("establecerFechaLimite(", l_nav.Elemento("bus_prioridad_drpListado"))
        Assert.Contains("s_mostrarBocadillo(event,'Zona donde está el equipo')", Net.WebUtility.HtmlDecode(l_nav.Elemento("bus_zonaOpcional_drpListado")))
        Assert.Contains("popup_ventanaNuevo('gen_zona'", Net.WebUtility.HtmlDecode(l_nav.Html))
        Assert.Contains("ejecutarEdicion('ctl00_cph_bus_zonaOpcional_hdd_id','gen_zona'", Net.WebUtility.HtmlDecode(l_nav.Html))
        Assert.Contains("function s_busquedaAvanzada_ctl00_cph_bus_zonaOpcional()", l_nav.Html)
        Assert.Contains("shortcut.add('esc'", l_nav.Html)
        ' PulsarParcial posts through upp_busquedas and returns the delta text, which must carry
        ' the popup placement script and the onchange handler again.
        Dim l_delta = l_nav.PulsarParcial("ctl00$cph$upp_busquedas", EQUIPO & "imb_busqueda", EQUIPO & "txt_busqueda", "EQ-00")
        Assert.Contains("|updatePanel|ctl00_cph_upp_busquedas|", l_delta)
        Assert.Contains("ubicarPop('ctl00_cph_bus_equipo_tbl_popup'", l_delta)
        ' Other attributes may come before onchange, so the regex skips any attribute pairs until
        ' it reaches onchange.
        Assert.Matches("(?i)<select name=""[^""]*bus_prioridad\$drpListado""(\s+(?!onchange)\w+=""[^""]*"")*\s+onchange=""javascript:establecerFechaLimite\(", l_delta)
        l_nav.Abrir("/forms/gen/buscar.aspx?usuario=2&zona=2")
        ' User 2 gets the tab-editing variant, which passes the site's base URL plus /forms/gen.
        Assert.Contains("ejecutarEdicionpestana('ctl00_cph_bus_zonaOpcional_hdd_id','" & m_sitio.Url & "/forms/gen','gen_zona'", Net.WebUtility.HtmlDecode(l_nav.Html))
        ' The client scripts that the controls call by name must be defined in
        ' busquedaAvanzada.js, which is fetched straight from the site.
        Dim l_script = New Net.Http.HttpClient().GetStringAsync(m_sitio.Url & "/js/Interfaz/busquedaAvanzada.js").Result
        For Each l_funcion In {"establecerPrefijo", "establecerFechaLimite", "cerrarPop", "ubicarPop", "dragStart", "ejecutarEdicionpestana"}
            Assert.Contains("function " & l_funcion & "(", l_script)
        Next
    End Sub

    <Fact>
    Public Sub ElEnlaceOcultoSeleccionaElRegistroNuevoYElPopupGuardaSuLugar()
        ' "insert or ignore" lets the test run again without failing on the existing id 20. The
        ' row stays afterwards, which is why the dropdown-order test filters it out.
        m_sitio.Consultar("insert or ignore into gen_zona (id, zona, id_zona, nivel) values (20, 'Caldas', 1, 2)")
        Dim l_nav As New Navegador(m_sitio)
        l_nav.Abrir("/forms/gen/buscar.aspx")
        ' The hidden link posts the new record's id through hdd_id, and that record becomes the
        ' selection.
        l_nav.Enviar(OPCIONAL & "lnk_nuevoDrp", OPCIONAL & "hdd_id", "20")
        Assert.Equal("Seleccionar: 20 ..Caldas", Navegador.Texto(l_nav.Elemento("lbl_zonaOpcional")).Trim)
        l_nav.Pulsar(EQUIPO & "imb_busqueda", EQUIPO & "txt_busqueda", "EQ-00")
        Assert.Contains("ubicarPop('ctl00_cph_bus_equipo_tbl_popup'", Net.WebUtility.HtmlDecode(l_nav.Html))
        ' The popup position posted in the hidden fields comes back as the table's left and top
        ' style.
        l_nav.Pulsar(EQUIPO & "imb_buscar", EQUIPO & "hdd_tbl_posX", "120px", EQUIPO & "hdd_tbl_posY", "80px")
        Assert.Matches("left:\s*120px;\s*top:\s*80px", l_nav.Elemento("bus_equipo_tbl_popup"))
        ' Posting hdd_estadoPop as 1 closes the popup.
        l_nav.Enviar("", EQUIPO & "hdd_estadoPop", "1")
        Assert.False(PopupAbierto(l_nav, EQUIPO))
    End Sub
End Class
