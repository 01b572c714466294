Imports System.Text.RegularExpressions
Imports Xunit

''' <summary>controles_general_busquedaAvanzadaMultiple on the search page.</summary>
<Collection("sitio")>
Public Class PruebasBusquedaMultiple
    Private ReadOnly m_sitio As Sitio
    ''' <summary>
    ''' GRILLA is the grid's prefix. Trimming its trailing "$" gives the grid's own name, which is
    ''' needed as the target for paging events.
    ''' </summary>
    Private Const REPUESTOS As String = "ctl00$cph$bus_repuestos$", GRILLA As String = "ctl00$cph$bus_repuestos$grd_busquedaMultiple$"
    Public Sub New(ByVal p_sitio As Sitio)
        m_sitio = p_sitio
    End Sub

    Private Shared Function Filas(ByVal p_nav As Navegador) As String()
        ' Reads the hidden id label of each rendered row, in page order.
        Return Regex.Matches(p_nav.Html, "_lbl_id"" class=""invisible"">(\d+)<").Select(Function(m) m.Groups(1).Value).ToArray
    End Function

    <Fact>
    Public Sub ElegirVariosConservaLasMarcasEntrePaginasYAceptarLosJunta()
        Dim l_nav As New Navegador(m_sitio)
        l_nav.Abrir("/forms/gen/buscar.aspx")
        l_nav.Pulsar(REPUESTOS & "bti_busqueda")
        Assert.Equal({"1", "2", "3", "4", "5"}, Filas(l_nav))
        ' The checks are posted together with Page$2. Data rows start at ctl02, so ctl02 and ctl04
        ' mark ids 1 and 3 on page 1 before the page changes.
        l_nav.Enviar(GRILLA.TrimEnd("$"c), "__EVENTARGUMENT", "Page$2", GRILLA & "ctl02$chb_seleccionar", "on", GRILLA & "ctl04$chb_seleccionar", "on")
        Assert.Equal({"6", "7", "8", "9", "10"}, Filas(l_nav))
        ' After the page changes, the counter still shows 2, so marks survive paging.
        Assert.Equal("2", Navegador.Texto(l_nav.Elemento("bus_repuestos_lbl_cantidad2")).Trim)
        ' ctl03 on page 2 is id 7, giving 1,3,7. The label cuts the joined names to 30 characters,
        ' while the text box keeps the full text.
        l_nav.Pulsar(REPUESTOS & "imb_aceptar", GRILLA & "ctl03$chb_seleccionar", "on")
        Assert.Equal("Seleccionar: 1,3,7 | Sello mecánico - Empaque de ta", Navegador.Texto(l_nav.Elemento("lbl_repuestos")).Trim)
        Assert.Contains("Sello mecánico - Empaque de tapa - Fusible 10 A", Net.WebUtility.HtmlDecode(Regex.Match(l_nav.Html, "<input[^>]*bus_repuestos\$txt_busqueda[^>]*>").Value))
        l_nav.Pulsar(REPUESTOS & "bti_busqueda")
        Assert.Equal({"1", "3", "7"}, Filas(l_nav))
        Assert.Equal("3", Navegador.Texto(l_nav.Elemento("bus_repuestos_lbl_cantidad2")).Trim)
        ' Reopening the search lists only the three chosen rows, and each one is checked.
        Assert.Equal(3, Regex.Matches(l_nav.Html, "checked=""checked""").Count)
    End Sub

    <Fact>
    Public Sub UnSoloResultadoSeEligeYUnaListaDeCodigosSeleccionaSusRegistros()
        Dim l_nav As New Navegador(m_sitio)
        l_nav.Abrir("/forms/gen/buscar.aspx")
        l_nav.Pulsar(REPUESTOS & "bti_busqueda", REPUESTOS & "txt_busqueda", "Termostato")
        ' A search with a single result selects it immediately, with the same label format as a
        ' manual pick.
        Assert.Equal("Seleccionar: 11 | Termostato", Navegador.Texto(l_nav.Elemento("lbl_repuestos")).Trim)
        Assert.Contains("cerrarPopUnResultado", l_nav.Html)
        ' A list of codes separated by ";" selects those records directly, and no popup table is
        ' rendered.
        l_nav.Enviar(REPUESTOS & "txt_busqueda", REPUESTOS & "txt_busqueda", "R-004;R-010")
        Assert.Equal("Impulsor de bronce - Válvula d", l_nav.Campos()(REPUESTOS & "txt_busqueda"))
        Assert.DoesNotContain("bus_repuestos_tbl_popup""", l_nav.Html)
        l_nav.Pulsar(REPUESTOS & "bti_busqueda")
        l_nav.Pulsar(REPUESTOS & "imb_aceptar")
        Assert.StartsWith("Seleccionar: 4,10 |", Navegador.Texto(l_nav.Elemento("lbl_repuestos")).Trim)
        l_nav.Pulsar(REPUESTOS & "bti_busqueda")
        l_nav.Pulsar(REPUESTOS & "imb_buscar", REPUESTOS & "grd_buscar$ctl01$txt_buscar", "Impulsor", REPUESTOS & "grd_buscar$ctl03$txt_buscar", "")
        ' Filtering by name in the first filter row while clearing the third leaves ids 4 and 10.
        Assert.Equal({"4", "10"}, Filas(l_nav))
        l_nav.Enviar(REPUESTOS & "txt_busqueda", REPUESTOS & "txt_busqueda", "")
        Assert.Equal("", l_nav.Campos()(REPUESTOS & "txt_busqueda"))
        l_nav.Pulsar(REPUESTOS & "bti_busqueda")
        ' Emptying the text box clears the selection, so the counter drops to 0.
        Assert.Equal("0", Navegador.Texto(l_nav.Elemento("bus_repuestos_lbl_cantidad2")).Trim)
        l_nav.Pulsar(REPUESTOS & "imb_buscar", REPUESTOS & "grd_buscar$ctl01$txt_buscar", "Termostato")
        l_nav.Pulsar(REPUESTOS & "bti_busqueda")
        ' After a single-result popup search, reopening emits a script that resets a flag and
        ' schedules llamaUbicarPop.
        Assert.Contains("=false; }window.setTimeout('llamaUbicarPop()', 0);", l_nav.Html)
    End Sub

    <Fact>
    Public Sub AceptarYBuscarEnElPopupLleganALaPaginaEnPostBackParcial()
        Dim l_nav As New Navegador(m_sitio)
        l_nav.Abrir("/forms/gen/buscar.aspx")
        l_nav.Pulsar(REPUESTOS & "bti_busqueda")
        ' Both popup actions post through the control's own UpdatePanel, and the returned delta
        ' must refresh upp_busquedas with the new selection label.
        Assert.Matches("(?s)\|updatePanel\|ctl00_cph_upp_busquedas\|.*Seleccionar: 1,3 \|", l_nav.PulsarParcial(REPUESTOS & "UpdatePanel", REPUESTOS & "imb_aceptar", GRILLA & "ctl02$chb_seleccionar", "on", GRILLA & "ctl04$chb_seleccionar", "on"))
        Assert.Matches("(?s)\|updatePanel\|ctl00_cph_upp_busquedas\|.*Seleccionar: 11 \| Termostato", l_nav.PulsarParcial(REPUESTOS & "UpdatePanel", REPUESTOS & "imb_buscar", REPUESTOS & "grd_buscar$ctl01$txt_buscar", "Termostato"))
    End Sub

    <Fact>
    Public Sub LasColumnasSiguenLosPermisosYLosTitulos()
        Dim l_nav As New Navegador(m_sitio)
        l_nav.Abrir("/forms/gen/buscar.aspx")
        l_nav.Pulsar(REPUESTOS & "bti_busqueda")
        Dim l_encabezado = Regex.Match(l_nav.Html, "<th.*?</tr>", RegexOptions.Singleline).Value
        ' Visible headers come from the grid's titles. Three further columns are rendered with the
        ' invisible class.
        Assert.Equal({"Repuesto", "Código", "Precio de venta", "Existencia"}, Regex.Matches(l_encabezado, "<th scope=""col"">([^<]+)</th>").Select(Function(m) Net.WebUtility.HtmlDecode(m.Groups(1).Value)))
        Assert.Equal(3, Regex.Matches(l_encabezado, "<th class=""invisible""").Count)
        ' The stock figure becomes a link that opens the stock-detail popup for that record.
        Assert.Contains("popup_ventanaNuevo(""cat_detalleExistencias"",""exi"" ,"""" ,"""" ,""&id=1"");' class='lnk_grilla'>5</a>", l_nav.Html)
        Assert.Contains("<td>R-002</td><td>35000</td><td>0</td>", l_nav.Html)
        Assert.Contains("<td>R-003</td><td>8000</td><td>0</td>", l_nav.Html)
        l_nav.Abrir("/forms/gen/buscar.aspx?usuario=2")
        l_nav.Pulsar(REPUESTOS & "bti_busqueda")
        ' User 2 loses the sale-price column, both its header and its values.
        Assert.DoesNotContain("Precio de venta", l_nav.Html)
        Assert.DoesNotContain("<td>35000</td>", l_nav.Html)
    End Sub

    <Fact>
    Public Sub ElClienteSoloVeSusSucursales()
        Dim l_nav As New Navegador(m_sitio)
        l_nav.Abrir("/forms/gen/buscar.aspx?usuario=3")
        l_nav.Pulsar("ctl00$cph$bus_sucursales$bti_busqueda")
        ' User 3 sees only branches 1 and 2, while user 1 sees all four.
        Assert.Equal({"1", "2"}, Filas(l_nav))
        l_nav.Abrir("/forms/gen/buscar.aspx?usuario=1")
        l_nav.Pulsar("ctl00$cph$bus_sucursales$bti_busqueda")
        Assert.Equal({"1", "2", "3", "4"}, Filas(l_nav))
    End Sub
End Class
