Imports System.Text.RegularExpressions
Imports Xunit

''' <summary>controles_barraHerramientas in the master page of the work order and equipment pages.</summary>
<Collection("sitio")>
Public Class PruebasBarra
    ''' <summary>
    ''' Fixture shared by the "sitio" collection. Tests that change gen_config or gui_funcionalidad
    ''' undo the change in Finally so other classes see the original values.
    ''' </summary>
    Private ReadOnly m_sitio As Sitio
    Public Sub New(ByVal p_sitio As Sitio)
        m_sitio = p_sitio
    End Sub

    ''' <summary>
    ''' Cuts the page from the toolbar table's opening tag to the first "&lt;/div&gt;" after it.
    ''' Botones and the counter assertions scan only this slice, so buttons elsewhere on the page
    ''' are ignored.
    ''' </summary>
    Private Shared Function Barra(ByVal p_nav As Navegador) As String
        Dim l_inicio = p_nav.Html.IndexOf("<table id=""ctl00_barra_tblBotones""")
        Return p_nav.Html.Substring(l_inicio, p_nav.Html.IndexOf("</div>", l_inicio) - l_inicio)
    End Function

    ''' <summary>The toolbar's image buttons and separators in order, a disabled button with "-" in front.</summary>
    Private Shared Function Botones(ByVal p_nav As Navegador) As String()
        ' Group 3 matches a separator image and becomes "|". Otherwise group 1 is the button name,
        ' with "-" in front when " disabled" directly follows the name attribute. For example, an
        ' input named ctl00$barra$imb_anular followed by " disabled" gives "-anular".
        Return Regex.Matches(Barra(p_nav), "<input type=""image"" name=""ctl00\$barra\$imb_(\w+)""( disabled)?|id=""ctl00_barra_img_(\w+)""").Select(Function(m) If(m.Groups(3).Success, "|", If(m.Groups(2).Success, "-", "") & m.Groups(1).Value)).ToArray
    End Function

    Private Shared Function Html(ByVal p_nav As Navegador, ByVal p_fin As String) As String
        ' Decodes HTML entities so the expected script fragments can be written with plain quotes
        ' and ampersands.
        Return Net.WebUtility.HtmlDecode(p_nav.Elemento(p_fin))
    End Function

    <Fact>
    Public Sub LaBarraSeArmaParaLaPaginaYElRol()
        Dim l_nav As New Navegador(m_sitio)
        l_nav.Abrir("/forms/doc/doc_documento_ot.aspx?id=1")
        Assert.Equal({"guardar", "anular", "|", "atributosDocumento", "ayuda", "equipo", "genFac", "|", "archivos", "archivosFotos", "firmar", "descargar_pdf"}, Botones(l_nav))
        ' The file counters come from the bar's text: three files and two photos for order 1.
        Assert.Matches("Archivos \(3\) .*Fotos \(2\)", Navegador.Texto(Barra(l_nav)))
        ' For the document-generation button, the title lists one "prefix: name" pair per line,
        ' joined with vbNewLine.
        Assert.Equal("FAC: Factura de venta" & vbNewLine & "COT: Cotización de servicio", Navegador.Atributo(l_nav.Elemento("ctl00_barra_imb_genFac"), "title"))
        Assert.Contains("window.open('../../forms/doc/doc_documento_ot.aspx?id=1','',", Html(l_nav, "lnk_atributosDocumento"))
        Assert.Contains("href=""" & m_sitio.Url & "/forms/equ/equipo_atributos.aspx?id=1""", Html(l_nav, "lnk_equipo"))
        Assert.Matches("href=""https://ayuda.samm.example/manual\?t=\w+""", Html(l_nav, "lnk_ayuda"))
        Assert.Contains("popup_ventanaNuevo('gen_archivo','' ,'' ,'' ,'&id=1&tiar=2')", Html(l_nav, "imb_archivosFotos"))
        Assert.Contains("popup_ventanaNuevo('doc_documento_ot','firma',null,null,'&qry=r=7|id=1|acep=1');return false;", Html(l_nav, "imb_firmar"))
        Assert.Contains("exportarReporte.aspx?r=4&", Html(l_nav, "imb_descargar_pdf"))
        Assert.Contains("estadoActual"">Abierta<", l_nav.Elemento("barra_doc_estado") & l_nav.Html)
        l_nav.Pulsar("ctl00$barra$imb_guardar")
        ' A posted image button and a link postback (Enviar) both report their action in
        ' lbl_accion as "action|formulario".
        Assert.Equal("guardar|formulario", Navegador.Texto(l_nav.Elemento("lbl_accion")).Trim)
        l_nav.Enviar("ctl00$barra$lnk_anular")
        Assert.Equal("anular|formulario", Navegador.Texto(l_nav.Elemento("lbl_accion")).Trim)
        l_nav.Abrir("/forms/doc/doc_documento_ot.aspx?id=1&nota=a/b")
        ' An extra query value containing a slash must not break the signing script or the
        ' counters.
        Assert.Contains("popup_ventanaNuevo('doc_documento_ot','firma',", Html(l_nav, "imb_firmar"))
        Assert.Matches("Archivos \(3\) .*Fotos \(2\)", Navegador.Texto(Barra(l_nav)))
        l_nav.Abrir("/forms/doc/doc_documento_ot.aspx?id=3&usuario=2")
        ' User 2 on order 3 gets disabled buttons instead of missing ones, except descargar_pdf,
        ' which is absent.
        Assert.Equal({"guardar", "-anular", "|", "atributosDocumento", "-ayuda", "-equipo", "-genFac", "|", "archivos", "-archivosFotos", "-firmar"}, Botones(l_nav))
        ' In the same case, the generation button's title falls back to "Generar documento".
        Assert.Equal("Generar documento", Navegador.Atributo(l_nav.Elemento("ctl00_barra_imb_genFac"), "title"))
        l_nav.Abrir("/forms/equ/equipo_atributos.aspx?id=1&usuario=2")
        ' On the equipment page, user 2 sees only guardar, one separator and a disabled nuevaOT.
        Assert.Equal({"guardar", "|", "-nuevaOT"}, Botones(l_nav))
    End Sub

    <Fact>
    Public Sub ElClicParcialMuestraLaAccionYNuevaOrdenAbreUnaOrdenDelEquipo()
        Dim l_nav As New Navegador(m_sitio)
        l_nav.Abrir("/forms/equ/equipo_atributos.aspx?id=1")
        ' A partial postback returns an update-panel delta. The regex looks for the
        ' ctl00_cph_upp_accion panel carrying the same "guardar|formulario" text as a full post.
        Assert.Matches("\|updatePanel\|ctl00_cph_upp_accion\|[^|]*guardar\|formulario", l_nav.PulsarParcial("ctl00$upp_barra", "ctl00$barra$imb_guardar"))
        ' The nuevaOT href is absolute, so it is reduced to path and query before Abrir.
        l_nav.Abrir(New Uri(Navegador.Atributo(l_nav.Elemento("lnk_nuevaOT"), "href")).PathAndQuery)
        Assert.Contains("Creando el documento", Navegador.Texto(l_nav.Html))
        Assert.Contains("Prioridad del cliente", Navegador.Texto(l_nav.Html))
    End Sub

    <Fact>
    Public Sub OcultarMostrarEInhabilitarTodos()
        Dim l_nav As New Navegador(m_sitio)
        l_nav.Abrir("/forms/doc/doc_documento_ot.aspx?id=1&usuario=1&ocultar=anular,guardar&mostrar=guardar,firmar&inhabilitar=1")
        ' With inhabilitar=1 every button is disabled except firmar, which is named only in
        ' mostrar. guardar, named in both ocultar and mostrar, ends up disabled.
        Assert.Equal({"-guardar", "-anular", "|", "-atributosDocumento", "-ayuda", "-equipo", "-genFac", "|", "-archivos", "-archivosFotos", "firmar", "-descargar_pdf"}, Botones(l_nav))
        l_nav.Abrir("/forms/doc/doc_documento_ot.aspx?id=1&ocultar=anular")
        ' Without ocultarBotones, a button listed in ocultar stays in the bar and is only
        ' disabled.
        Assert.Equal({"guardar", "-anular", "|", "atributosDocumento", "ayuda", "equipo", "genFac", "|", "archivos", "archivosFotos", "firmar", "descargar_pdf"}, Botones(l_nav))
        m_sitio.Consultar("update gen_config set valor = '1' where config = 'ocultarBotones'")
        Try
            l_nav.Abrir("/forms/doc/doc_documento_ot.aspx?id=1&usuario=2")
            ' With ocultarBotones set to 1, the buttons user 2 cannot use are left out entirely,
            ' along with their separator, instead of shown disabled.
            Assert.Equal({"guardar", "|", "atributosDocumento", "|", "archivos", "descargar_pdf"}, Botones(l_nav))
        Finally
            m_sitio.Consultar("update gen_config set valor = '0' where config = 'ocultarBotones'")
        End Try
    End Sub

    <Fact>
    Public Sub LosArchivosSeCuentanEnLaCarpetaSegunLaConfiguracion()
        ' With archivosEnBD set to 0, files are counted in the folder, and order 1 shows one photo
        ' instead of the two it shows from the database.
        m_sitio.Consultar("update gen_config set valor = '0' where config = 'archivosEnBD'")
        Try
            Dim l_nav As New Navegador(m_sitio)
            l_nav.Abrir("/forms/doc/doc_documento_ot.aspx?id=1&usuario=1")
            Assert.Matches("Archivos \(3\) .*Fotos \(1\)", Navegador.Texto(Barra(l_nav)))
            l_nav.Abrir("/forms/doc/doc_documento_ot.aspx?id=3")
            Assert.Matches("Archivos \(0\) .*Fotos \(0\)", Navegador.Texto(Barra(l_nav)))
            ' A query string added to functionality 19's url must not change the counts.
            m_sitio.Consultar("update gui_funcionalidad set url = '/forms/gen/archivos.aspx?orden=1' where id = 19")
            l_nav.Abrir("/forms/doc/doc_documento_ot.aspx?id=1")
            Assert.Matches("Archivos \(3\) .*Fotos \(1\)", Navegador.Texto(Barra(l_nav)))
        Finally
            m_sitio.Consultar("update gen_config set valor = '1' where config = 'archivosEnBD'")
            m_sitio.Consultar("update gui_funcionalidad set url = '/forms/gen/archivos.aspx' where id = 19")
        End Try
    End Sub
End Class
