Imports System.Web.UI.WebControls
Imports capadatos.samm_datos

Namespace paginas
''' <summary>Example page: the attributes of the equipment ?id= (a_int_uso = 1), with the page's toolbar.</summary>
Public Class equipo_atributos : Inherits samm_web.FormularioASPX
    Protected WithEvents atr As samm_componentes.controles_general_atributos
    Protected WithEvents lbl_equipo As Label
    Protected WithEvents lbl_accion As Label

    Protected ReadOnly Property barra As samm_controles.controles_barraHerramientas
        Get
            ' The toolbar lives on the master page under the id barra, and each access looks it up
            ' again.
            Return Master.FindControl("barra")
        End Get
    End Property

    Protected Sub Page_Init(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Init
        ' On each postback the toolbar is bound again here in Init, before the page's postback
        ' events are handled.
        If IsPostBack Then barra.s_enlazar(False)
        ' Handlers are not kept between requests, so this one is added on every request. It shows
        ' the pressed button's CommandArgument.
        AddHandler barra.AccionBarra, Sub(s, a) lbl_accion.Text = CType(a, CommandEventArgs).CommandArgument
    End Sub

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        If Not IsPostBack Then
            ' The equipment is read with user -1, only for its name.
            lbl_equipo.Text = New equ_equipo(CInt(Request.QueryString("id")), -1).a_str_equipo
            atr.a_int_uso = 1
            atr.a_int_idRegistro = CInt(Request.QueryString("id"))
            atr.s_enlazar()
            ' A link entry is a name, a comma and its query. For equipment 5 this gives
            ' nuevaOT,subtipo=1&equipo=5.
            barra.a_str_parametrosLink = "nuevaOT,subtipo=1&equipo=" & atr.a_int_idRegistro
            barra.s_enlazar()
        End If
    End Sub
End Class

''' <summary>
''' Example document page, named after its type: ?id= shows a saved work order; ?subtipo=&amp;equipo= starts a
''' new one, stored in archivos/temp/doc_documento_ot_&lt;user&gt;.dat until atributos saves it.
''' </summary>
Public Class doc_documento_ot : Inherits samm_web.FormularioDocumento
    Protected WithEvents atr As samm_componentes.controles_general_atributos
    Protected WithEvents lbl_documento As Label
    Protected WithEvents lbl_accion As Label

    Protected ReadOnly Property barra As samm_controles.controles_barraHerramientas
        Get
            Return Master.FindControl("barra")
        End Get
    End Property

    Protected Sub Page_Init(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Init
        If IsPostBack Then barra.s_enlazar(False)
        AddHandler barra.AccionBarra, Sub(s, a) lbl_accion.Text = CType(a, CommandEventArgs).CommandArgument
    End Sub

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        ' Everything below runs on the first request only; on a postback the controls keep their
        ' own state.
        If IsPostBack Then Exit Sub
        atr.a_int_uso = 2
        'The toolbar's own switches: ?ocultar=, ?mostrar= (command names, comma separated) and ?inhabilitar=1
        barra.a_str_ocultarBotonBarra = Request.QueryString("ocultar")
        barra.a_str_mostrarBotonBarra = Request.QueryString("mostrar")
        ' Only the value 1 disables every button; any other or missing value leaves them enabled.
        barra.a_bln_inhabilitarTodos = Request.QueryString("inhabilitar") = "1"
        If Request.QueryString("id") <> "" Then
            ' A saved document takes the same path as one just created, with action 0.
            s_accionesAlCrearDocumento(0, CInt(Request.QueryString("id")), Nothing)
        Else
            ' A new order, not yet in the database (id 0), for the current user.
            Dim l_doc As New capadatos.samm_datos.doc_documento_ot(samm_web.web.f_int_usuarioActual)
            ' One query gives the subtype's id and prefix, the first state of its type (the lowest
            ' state id), and the next number for the prefix. With OT numbers up to 7 it gives 8,
            ' and with none yet IFNULL makes it 1. An unknown subtipo returns no row, and Rows(0)
            ' throws.
            Dim l_dtr As DataRow = registro.f_dtt_ejecutar("SELECT s.id, s.prefijo, (SELECT MIN(e.id) FROM doc_estadoTipoDocumento e WHERE e.id_tipoDocumento = s.id_tipoDocumento) AS estado, (SELECT IFNULL(MAX(d.documento_numero), 0) + 1 FROM doc_documento d WHERE d.prefijo = s.prefijo) AS numero FROM doc_subtipoDocumento s WHERE s.id = @p0", CInt(Request.QueryString("subtipo"))).Rows(0)
            l_doc.a_int_id_subtipoDocumento = l_dtr("id")
            l_doc.a_str_prefijo = l_dtr("prefijo")
            l_doc.a_int_id_estadoTipoDocumento = l_dtr("estado")
            l_doc.a_int_documento_numero = l_dtr("numero")
            l_doc.a_int_id_equipo = CInt(Request.QueryString("equipo"))
            l_doc.a_str_documento = Request.QueryString("documento")
            ' Now gives both the date and the time of creation.
            l_doc.a_dat_fecha_fh = Now
            ' There is one file per user, so starting a second new order before saving replaces
            ' the first.
            Call New samm_web.Serializador().s_serializar(Server.MapPath("../../archivos/temp/doc_documento_ot_" & samm_web.web.f_int_usuarioActual & ".dat"), l_doc)
            lbl_documento.Text = "(nueva)"
            ' atr and barra are bound without a document id, since the order has none yet.
            atr.s_enlazar()
            barra.s_enlazar()
        End If
    End Sub

    ''' <summary>The page follows the saved document: its number in the title, its attributes and its toolbar.</summary>
    Public Overrides Sub s_accionesAlCrearDocumento(ByVal p_int_accion As Integer, ByVal p_int_idDocumento As Integer, ByVal p_obj_datos As Object)
        ' The document is read again from the database with user -1, so the page shows what was
        ' stored.
        Dim l_doc As New capadatos.samm_datos.doc_documento_ot(p_int_idDocumento, -1)
        ' The title is prefix-number text, for example OT-8 followed by the document text.
        lbl_documento.Text = l_doc.a_str_prefijo & "-" & l_doc.a_int_documento_numero & " " & l_doc.a_str_documento
        atr.a_int_idRegistro = p_int_idDocumento
        ' The attributes are bound only for action 0 on the first request; otherwise they keep the
        ' state they already have.
        If p_int_accion = 0 And Not IsPostBack Then atr.s_enlazar()
        barra.a_int_idDocumento = p_int_idDocumento
        ' Entries are separated by |, and each is a link name, a comma and its query.
        barra.a_str_parametrosLink = "archivos,id=" & p_int_idDocumento & "|genFac,id=" & p_int_idDocumento & "|atributosDocumento,id=" & p_int_idDocumento & "|equipo,id=" & l_doc.a_int_id_equipo
        barra.s_enlazar()
    End Sub
End Class

''' <summary>Example page of the searches: each control's label shows what its Seleccionar delivered.</summary>
Public Class buscar : Inherits samm_web.FormularioASPX
    Protected WithEvents bus_zona, bus_zonaOpcional, bus_equipo, bus_ubicacion, bus_modelo, bus_prioridad, bus_prefijo, bus_solicitante As samm_controles.controles_busquedaAvanzada
    Protected WithEvents lbl_zona, lbl_zonaOpcional, lbl_equipo, lbl_ubicacion, lbl_modelo, lbl_prioridad As Label
    Protected WithEvents txt_fechaLimite, txt_horaLimite, txt_prefijo, txt_solicitante As TextBox
    Protected WithEvents btn_familias, btn_limpiar As Button
    Protected WithEvents bus_repuestos, bus_sucursales As samm_controles.controles_general_busquedaAvanzadaMultiple
    Protected WithEvents lbl_repuestos, lbl_sucursales As Label

    Protected Sub Page_Init(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Init
        bus_zona.a_bln_obligatorio = True
        bus_zonaOpcional.a_str_filtros = "nivel <= 2"
        For Each l_bus As samm_controles.controles_busquedaAvanzada In {bus_zona, bus_zonaOpcional, bus_modelo}
            l_bus.a_bol_postBack = True
        Next
        ' Each search is paired with the label that shows its choice.
        For Each l_par In {Tuple.Create(bus_zona, lbl_zona), Tuple.Create(bus_zonaOpcional, lbl_zonaOpcional), Tuple.Create(bus_equipo, lbl_equipo), Tuple.Create(bus_ubicacion, lbl_ubicacion), Tuple.Create(bus_modelo, lbl_modelo), Tuple.Create(bus_prioridad, lbl_prioridad)}
            ' These are declared inside the loop body, so each handler captures its own control
            ' and label rather than the last pair.
            Dim l_bus = l_par.Item1, l_lbl = l_par.Item2
            AddHandler l_bus.Seleccionar, Sub(s, a) l_lbl.Text = "Seleccionar: " & l_bus.ValorSeleccionado & " " & l_bus.TextoSeleccionado
        Next
        For Each l_par In {Tuple.Create(bus_repuestos, lbl_repuestos), Tuple.Create(bus_sucursales, lbl_sucursales)}
            Dim l_bus = l_par.Item1, l_lbl = l_par.Item2
            ' The multiple searches show their values and their texts with | between them.
            AddHandler l_bus.Seleccionar, Sub(s, a) l_lbl.Text = "Seleccionar: " & l_bus.ValorSeleccionado & " | " & l_bus.TextoSeleccionado
        Next
    End Sub

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        If Not IsPostBack Then
            bus_zonaOpcional.a_bln_habilitaEdicion = True
            bus_zonaOpcional.a_bln_mostrarNuevoConDrop = True
            bus_zonaOpcional.textoBocadillo = "Zona donde está el equipo"
            bus_equipo.a_bln_habilitaEdicion = True
            bus_equipo.a_str_parametros = "origen=buscar"
            'A stored selection and a disabled search: ?zona=, ?equipo=, ?deshabilitar=1 (below: ?ubicacion=, and ?texto=, a caption instead of the search)
            If Request.QueryString("zona") <> "" Then bus_zonaOpcional.ValorSeleccionado = CInt(Request.QueryString("zona"))
            If Request.QueryString("equipo") <> "" Then bus_equipo.ValorSeleccionado = CInt(Request.QueryString("equipo"))
            ' Only 1 disables. The value is set on every first request, so a missing parameter
            ' means enabled.
            bus_zona.a_bol_deshabilitar = Request.QueryString("deshabilitar") = "1"
        End If
    End Sub

    ''' <summary>The helpers need the dropdown bound in this request, which each control does in its own Load.</summary>
    Protected Sub Page_LoadComplete(ByVal sender As Object, ByVal e As EventArgs) Handles Me.LoadComplete
        If Not IsPostBack Then
            If Request.QueryString("texto") <> "" Then bus_zona.a_str_texto = Request.QueryString("texto")
            'A stored location: its tree starts at it, the whole-tree switch off
            If Request.QueryString("ubicacion") <> "" Then bus_ubicacion.a_bol_recursivoTodoelArbol = False : bus_ubicacion.ValorSeleccionado = CInt(Request.QueryString("ubicacion"))
            ' The browser ids of these text boxes are handed over so the controls can reach them
            ' on the client, where server ids differ.
            bus_prefijo.a_str_clientIDTxtPrefijo = txt_prefijo.ClientID
            bus_solicitante.a_str_cargarDatosSolicitante = "1"
            bus_prioridad.a_str_clientIDTxtFechaLimite = txt_fechaLimite.ClientID
            bus_prioridad.a_str_clientIDTxtHoraLimite = txt_horaLimite.ClientID
        End If
    End Sub

    Protected Sub btn_limpiar_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btn_limpiar.Click
        bus_zonaOpcional.s_limpiar()
    End Sub

    Protected Sub btn_familias_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btn_familias.Click
        bus_modelo.s_arbolFamilia()
    End Sub
End Class
End Namespace
