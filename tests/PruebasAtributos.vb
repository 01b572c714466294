Imports Xunit

''' <summary>atributos on the equipment page (a_int_uso = 1) and on the work order page (a_int_uso = 2).</summary>
<Collection("sitio")>
Public Class PruebasAtributos
    ''' <summary>
    ''' Fixture of the "sitio" xUnit collection, which xUnit shares across every test class in that
    ''' collection, so a row written here is still there for the other classes' tests.
    ''' </summary>
    Private ReadOnly m_sitio As Sitio
    ''' <summary>
    ''' Posted name of the attribute control's accept button. Every Pulsar call in this class sends
    ''' it as the button, followed by name/value pairs for the fields.
    ''' </summary>
    Private Const ACEPTAR As String = "ctl00$cph$atr$btiAceptar"
    Public Sub New(ByVal p_sitio As Sitio)
        m_sitio = p_sitio
    End Sub

    ''' <summary>
    ''' Runs a scalar query against the site database and converts the result with Convert.ToString,
    ''' so numbers come back as text such as "30". A Nothing or DBNull result becomes an empty
    ''' string, which the new-order test's Assert.NotEmpty relies on.
    ''' </summary>
    Private Function Valor(ByVal p_sql As String) As String
        Return Convert.ToString(m_sitio.Consultar(p_sql))
    End Function

    ''' <summary>
    ''' Each Fila result is used as a prefix and joined to a control's own name, such as
    ''' txtValorNumerico or drpValor, to build the posted field names.
    ''' </summary>
    <Fact>
    Public Sub ElEquipoMuestraSusValoresYAceptarLosGuarda()
        Dim l_nav As New Navegador(m_sitio)
        l_nav.Abrir("/forms/equ/equipo_atributos.aspx?id=1")
        Dim l_campos = l_nav.Campos()
        Dim l_potencia = l_nav.Fila("Potencia"), l_color = l_nav.Fila("Color"), l_accesorios = l_nav.Fila("Accesorios"), l_obs = l_nav.Fila("Observaciones")
        Assert.Equal("25", l_campos(l_potencia & "txtValorNumerico"))
        Assert.Equal("10", l_campos(l_potencia & "txt_ValorNumericoDef"))
        Assert.Equal("1", l_campos(l_color & "drpValor"))
        Assert.Equal("10/02/2023", l_campos(l_nav.Fila("Fecha de compra") & "fecValor$txt_fecha"))
        Assert.Equal("Equipo nuevo", l_campos(l_obs & "txlValor"))
        ' Keeps the chbValores fields of the Accesorios row and takes the last character of each
        ' key as the item index, so the expected set is items 0 and 1. Reading one character only
        ' works while the list has fewer than ten items.
        Assert.Equal({"0", "1"}, l_campos.Where(Function(c) c.Key.StartsWith(l_accesorios & "chbValores$")).Select(Function(c) c.Key.Substring(c.Key.Length - 1)))
        Assert.Contains("CargarDatos(", l_nav.Html)
        Assert.Empty(Navegador.Texto(l_nav.Elemento("lbl_MensajeObli")).Trim)
        ' A Nothing value unchecks item 1 and "on" checks item 2, while item 0 stays checked. The
        ' queries below trace this to options 4 and 6 active and option 5 inactive for attribute
        ' 3.
        l_nav.Pulsar(ACEPTAR, l_potencia & "txtValorNumerico", "30", l_color & "drpValor", "2", l_accesorios & "chbValores$1", Nothing, l_accesorios & "chbValores$2", "on", l_nav.Fila("Lote") & "drpValor", "9", l_nav.Fila("Montaje") & "drpValor", "8", l_obs & "txlValor", "Revisado")
        Assert.Equal("30", Valor("select equipoAtributo from equ_equipoAtributo where id_equipo = 1 and id_atributo = 4 and active = 1"))
        Assert.Equal("2", Valor("select id_opcionAtributo from equ_equipoAtributo where id_equipo = 1 and id_atributo = 2 and active = 1"))
        ' This query has no active filter, so it reads whatever row the Observaciones text was
        ' saved to.
        Assert.Equal("Revisado", Valor("select equipoAtributo from equ_equipoAtributo where id_equipo = 1 and id_atributo = 6"))
        Assert.Equal("4,6", Valor("select group_concat(id_opcionAtributo) from (select id_opcionAtributo from equ_equipoAtributo where id_equipo = 1 and id_atributo = 3 and active = 1 order by 1)"))
        ' Unchecking an option keeps its row and sets active to 0 instead of deleting it.
        Assert.Equal("0", Valor("select active from equ_equipoAtributo where id_equipo = 1 and id_opcionAtributo = 5"))
        ' Both dropdown values posted for Lote and Montaje must be saved as active rows under
        ' attributes 8 and 9.
        Assert.Equal("8,9", Valor("select group_concat(id_opcionAtributo) from (select id_opcionAtributo from equ_equipoAtributo where id_equipo = 1 and id_atributo in (8, 9) and active = 1 order by 1)"))
        ' Campos is read again after the post, so this checks the value the page shows now, not
        ' the value it first loaded.
        Assert.Equal("30", l_nav.Campos()(l_nav.Fila("Potencia") & "txtValorNumerico"))
        l_nav.Pulsar(ACEPTAR, l_accesorios & "chbValores$1", "on")
        ' Checking option 5 again must leave exactly one active row for it, with no second active
        ' copy.
        Assert.Equal("1", Valor("select count(*) from equ_equipoAtributo where id_equipo = 1 and id_opcionAtributo = 5 and active = 1"))
    End Sub

    ''' <summary>
    ''' Equipment 2 is expected to lack mandatory values. User 2 may not edit it.
    ''' </summary>
    <Fact>
    Public Sub SinValoresObligatoriosAvisaYSinPermisoNoSePuedeAceptar()
        Dim l_nav As New Navegador(m_sitio)
        l_nav.Abrir("/forms/equ/equipo_atributos.aspx?id=2")
        Assert.Contains("Hay campos obligatorios sin valor", Navegador.Texto(l_nav.Elemento("lbl_MensajeObli")))
        ' For the default user the warning shows but the button still works, so missing mandatory
        ' values alone do not disable Accept.
        Assert.DoesNotContain("disabled=""disabled""", l_nav.Elemento("btiAceptar"))
        l_nav.Abrir("/forms/equ/equipo_atributos.aspx?id=2&usuario=2")
        Assert.Contains("disabled=""disabled""", l_nav.Elemento("btiAceptar"))
        ' The disabled button is posted directly anyway. The zero-row count then shows that the
        ' server itself refuses the save.
        l_nav.Pulsar(ACEPTAR, l_nav.Fila("Potencia") & "txtValorNumerico", "7")
        Assert.Equal("0", Valor("select count(*) from equ_equipoAtributo where id_equipo = 2"))
    End Sub

    ''' <summary>
    ''' Work order attributes are stored in doc_documentoAtributo, keyed by id_documento, instead of
    ''' the equipment table.
    ''' </summary>
    <Fact>
    Public Sub LaOrdenGuardadaMuestraYGuardaSusAtributos()
        Dim l_nav As New Navegador(m_sitio)
        l_nav.Abrir("/forms/doc/doc_documento_ot.aspx?id=1")
        Assert.Contains("OTC-1 Revisión de la bomba", Navegador.Texto(l_nav.Html))
        Dim l_horas = l_nav.Fila("Horas"), l_prioridad = l_nav.Fila("Prioridad del cliente"), l_trabajos = l_nav.Fila("Trabajos")
        Assert.Equal("3", l_nav.Campos()(l_horas & "txtValorNumerico"))
        Assert.Equal("11", l_nav.Campos()(l_prioridad & "drpValor"))
        ' Trabajos pairs a checkbox list with one shared description box, txtDescList. Checking
        ' item 1 stores option 14 together with "ajuste fino" in the same row.
        l_nav.Pulsar(ACEPTAR, l_horas & "txtValorNumerico", "8", l_prioridad & "drpValor", "12", l_trabajos & "chbValores$1", "on", l_trabajos & "txtDescList", "ajuste fino", l_nav.Fila("Fecha de visita") & "fecValor$txt_fecha", "20/12/2026")
        Assert.Equal("8", Valor("select documentoAtributo from doc_documentoAtributo where id_documento = 1 and id_atributo = 13"))
        Assert.Equal("12", Valor("select id_opcionAtributo from doc_documentoAtributo where id_documento = 1 and id_atributo = 11"))
        ' The row is read as option and text joined by "|", so one assertion checks both columns.
        Assert.Equal("14|ajuste fino", Valor("select id_opcionAtributo || '|' || documentoAtributo from doc_documentoAtributo where id_documento = 1 and id_atributo = 12 and active = 1"))
        l_nav.Pulsar(ACEPTAR, l_trabajos & "chbValores$0", "on", l_trabajos & "txtDescList", "ambos")
        ' After item 0 is checked with a new description, both active rows carry "ambos". The one
        ' description therefore applies to every checked option.
        Assert.Equal("13|ambos,14|ambos", Valor("select group_concat(o) from (select id_opcionAtributo || '|' || documentoAtributo as o from doc_documentoAtributo where id_documento = 1 and id_atributo = 12 and active = 1 order by 1)"))
        l_nav.Pulsar(ACEPTAR, l_trabajos & "chbValores$0", Nothing)
        ' An uncheck followed by a recheck must reactivate option 13 instead of adding a second
        ' active row. The count of exactly 1 below checks this.
        l_nav.Pulsar(ACEPTAR, l_trabajos & "chbValores$0", "on")
        Assert.Equal("1", Valor("select count(*) from doc_documentoAtributo where id_documento = 1 and id_opcionAtributo = 13 and active = 1"))
        ' Only the start of the stored value is compared, so any text saved after the posted date
        ' does not affect the result.
        Assert.StartsWith("20/12/2026", Valor("select documentoAtributo from doc_documentoAtributo where id_documento = 1 and id_atributo = 10"))
    End Sub

    <Theory>
    <InlineData("/forms/doc/doc_documento_ot.aspx?id=2", "el estado Cerrada no permite editar")>
    <InlineData("/forms/doc/doc_documento_ot.aspx?id=3&usuario=2", "el rol 2 no tiene editarinfoadicional")>
    Public Sub AceptarSeDeshabilitaPorEstadoOPermiso(ByVal p_ruta As String, ByVal p_motivo As String)
        Dim l_nav As New Navegador(m_sitio)
        l_nav.Abrir(p_ruta)
        Assert.True(l_nav.Elemento("btiAceptar").Contains("disabled=""disabled"""), p_motivo)
    End Sub

    <Fact>
    Public Sub LaOrdenNuevaSeCreaConSusAtributos()
        Dim l_nav As New Navegador(m_sitio)
        ' With no id, the page builds a new order from subtipo, equipo and documento.
        l_nav.Abrir("/forms/doc/doc_documento_ot.aspx?subtipo=1&equipo=3&documento=Orden%20de%20prueba")
        Dim l_temp = IO.Path.Combine(m_sitio.Raiz, "src", "archivos", "temp", "doc_documento_ot_1.dat")
        ' A temporary .dat file for the page must exist while the document is still being created.
        Assert.True(IO.File.Exists(l_temp))
        Assert.Contains("Creando el documento", Navegador.Texto(l_nav.Html))
        Assert.Contains("Prioridad del cliente", Navegador.Texto(l_nav.Html))
        l_nav.Pulsar(ACEPTAR, l_nav.Fila("Horas") & "txtValorNumerico", "4", l_nav.Fila("Prioridad del cliente") & "drpValor", "11")
        ' The new order is found by its name. The NotEmpty check comes first because later queries
        ' splice l_id directly into their SQL.
        Dim l_id = Valor("select id from doc_documento where documento = 'Orden de prueba'")
        Assert.NotEmpty(l_id)
        ' Saving must delete the temporary file.
        Assert.False(IO.File.Exists(l_temp))
        ' Saving must also link the new document to equipment 3 in equ_trazabilidad.
        Assert.Equal("3", Valor("select id_equipo from equ_trazabilidad where id_documento = " & l_id))
        Assert.Equal("4", Valor("select documentoAtributo from doc_documentoAtributo where id_atributo = 13 and id_documento = " & l_id))
        Dim l_texto = Navegador.Texto(l_nav.Html)
        Assert.Contains("Orden de prueba", l_texto)
        Assert.DoesNotContain("Creando el documento", l_texto)
        ' The state element's text and the page text are joined, so "Abierta" may appear in either
        ' one.
        Assert.Contains("Abierta", Navegador.Texto(l_nav.Elemento("doc_estado")) & l_texto)
    End Sub

    <Theory>
    <InlineData("www.fabricante.com", "http://www.fabricante.com")>
    <InlineData("fabricante.com/manual", "http://fabricante.com/manual")>
    <InlineData("ftp://192.0.2.10/manual.pdf", "ftp://192.0.2.10/manual.pdf")>
    <InlineData("https://fabricante.com", "https://fabricante.com")>
    <InlineData("esto no es una url", Nothing)>
    Public Sub LaUrlValidaTieneSuEnlace(ByVal p_url As String, ByVal p_enlace As String)
        Dim l_nav As New Navegador(m_sitio)
        l_nav.Abrir("/forms/equ/equipo_atributos.aspx?id=4")
        l_nav.Pulsar(ACEPTAR, l_nav.Fila("Manual") & "txtValor", p_url)
        ' ctl07_hypLink is a generated id, so this lookup depends on where the Manual row falls
        ' among the page's controls.
        Assert.Equal(p_enlace, Navegador.Atributo(l_nav.Elemento("ctl07_hypLink"), "href"))
        ' The pattern used for the check is stored in gen_config under expresionURL. This asserts
        ' only how that stored value starts.
        Assert.StartsWith("(^(http", Valor("select valor from gen_config where config = 'expresionURL'"))
    End Sub
End Class
