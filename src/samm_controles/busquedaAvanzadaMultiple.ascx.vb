' Provides a multi-select lookup for the table in a_str_tabla. A text box shows the display texts
' of the chosen records, and a popup holds a criteria grid (grd_buscar) and a paged results grid
' with checkboxes (grd_busquedaMultiple). The chosen ids live in ViewState as a comma-separated
' string in ValorSeleccionado, and its setter rebuilds the pipe-joined display text from the
' database. Opening a search, paging and accepting all merge the current page's checkbox states
' into that string, through s_tomarSeleccionadorActuales and then s_retornarValorSeleccionado,
' before the grid is rebound. Whether the popup is open is shared with client script through
' hidden fields, and the per-control JavaScript flag pCerrado<clientId> is set by the scripts
' registered here.
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Data
Imports samm_logica

Namespace samm_controles
Partial Class controles_general_busquedaAvanzadaMultiple
    Inherits busquedaAvanzada

    Private m_rsm_recursos As System.Resources.ResourceManager

    ''' <summary>
    ''' Kept in ViewState, so it reads False until it is first set. The setter shows exactly one of
    ''' the two controls: the plain image when the close button is hidden, and the close button
    ''' otherwise.
    ''' </summary>
    Public Property a_bol_ocultarBtn() As Boolean
        Get
            Return CBool(ViewState("a_bol_ocultarBtn"))
        End Get
        Set(value As Boolean)
            ViewState("a_bol_ocultarBtn") = value
            If value Then
                img_completoSincierre.Visible = True
                bti_cerrar.Visible = False
            Else
                img_completoSincierre.Visible = False
                bti_cerrar.Visible = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Holds the selected ids as a comma-separated string, for example "4,7,9". The setter keeps
    ''' the visible text in step with the ids by querying the display texts, or clears the text when
    ''' the value is empty.
    ''' </summary>
    Public Overloads Property ValorSeleccionado() As String
        Get
            ' The fallback applies only while the ViewState key has never been set, not when it
            ' holds "". The hidden field carries the id that s_busquedaAvanzada auto-selects when
            ' a search returns a single row.
            If ViewState("ValorSeleccionado") Is Nothing And hdd_valorSeleccionado_unresultado.Value <> "" Then
                Return hdd_valorSeleccionado_unresultado.Value
            End If
            Return ViewState("ValorSeleccionado")
        End Get
        Set(value As String)
            ViewState("ValorSeleccionado") = value
            If value <> "" Then
                If a_str_campo = "" Then
                    s_columnasPrincipales()
                End If
                ' Assigning TextoSeleccionado runs s_textoBocadillo, which may shorten the
                ' displayed text to 30 characters and attach the tooltip handlers.
                TextoSeleccionado = a_str_textoSeleccionado
            Else
                TextoSeleccionado = ""
            End If
        End Set
    End Property

    ''' <summary>
    ''' Queries the database on every read, through f_str_calcularTextos, for the display field of
    ''' each current id, joined with "|".
    ''' </summary>
    Public ReadOnly Property a_str_textoSeleccionado() As String
        Get
            Return f_str_calcularTextos(ValorSeleccionado)
        End Get

    End Property

    ''' <summary>
    ''' Returns the text box contents as they are displayed, which can be the 30-character
    ''' truncation with " - " separators. The full text is kept in TextoSeleccionadoBocadillo.
    ''' </summary>
    Public Overloads Property TextoSeleccionado() As String
        Get
            Return txt_busqueda.Text
        End Get
        Set(value As String)
            txt_busqueda.Text = value
            s_textoBocadillo()
        End Set
    End Property

    Public Property TextoSeleccionadoBocadillo() As String
        Get
            Return ViewState("TextoSeleccionadoBocadillo")
        End Get
        Set(value As String)
            ViewState("TextoSeleccionadoBocadillo") = value

        End Set
    End Property

    ''' <summary>
    ''' Set to 0 twice in s_busquedaAvanzada. There it is shown as the selected count when no ids
    ''' are stored.
    ''' </summary>
    Public Property cuentaValorSeleccionadoActual() As Integer
        Get
            Return CInt(ViewState("cuentaValorSeleccionadoActual"))
        End Get
        Set(value As Integer)
            ViewState("cuentaValorSeleccionadoActual") = value
        End Set
    End Property

#Region "Propiedades"
    ''' <summary>
    ''' Builds the client click for the "new record" button. The script first records hdd_id's
    ''' client id, then opens the new-record window for the table name with dots turned into
    ''' underscores ("cat_catalogo.repuesto" becomes "cat_catalogo_repuesto"). It passes the
    ''' parameters followed by "&amp;nx=" and this control's client id. An empty value clears the
    ''' handler, so the next s_inicializarcontroles installs its default one.
    ''' </summary>
    Public WriteOnly Property a_str_parametros() As String
        Set(p_valor As String)
            If p_valor <> "" Then
                imb_nuevo.OnClientClick = "establecerHdd('" + hdd_id.ClientID +
                    "');popup_ventanaNuevo('" + a_str_tabla.Replace(".", "_") +
                    "','','','','" + p_valor + "&nx=" +
                    Me.ClientID.Replace("/", "_") + "');return false;"
            Else

                imb_nuevo.OnClientClick = ""

            End If
        End Set
    End Property

    ''' <summary>
    ''' Not stored separately: it reads and writes the inverse of imb_aceptar.Enabled.
    ''' </summary>
    Public Property a_bol_deshabilitar() As Boolean
        Get
            Return Not imb_aceptar.Enabled
        End Get
        Set(value As Boolean)
            imb_aceptar.Enabled = Not value

        End Set
    End Property

    ''' <summary>
    ''' Always reports True, and assignments are ignored.
    ''' </summary>
    Public Overloads Overrides Property a_bol_postBack() As Boolean

        Get
            Return True
        End Get
        Set(value As Boolean)
        End Set
    End Property

    ''' <summary>
    ''' Set True after a criteria search or a page change with a selection, and False after an
    ''' accept that leaves a selection.
    ''' </summary>
    Private Property a_bln_agregar() As Boolean

        Get
            Return CBool(ViewState("a_bln_agregar"))
        End Get
        Set(value As Boolean)
            ViewState("a_bln_agregar") = value
        End Set
    End Property

    ''' <summary>
    ''' Once True, this is never set back to False in this class. While it is True,
    ''' s_busquedaAvanzada re-adds selected ids that are missing from the rebuilt grid page.
    ''' </summary>
    Private Property a_bln_correccion() As Boolean
        Get
            Return CBool(ViewState("a_bln_correccion"))
        End Get
        Set(value As Boolean)
            ViewState("a_bln_correccion") = value
        End Set
    End Property

#End Region


#Region "Eventos"

    '********************************************************
    'Nombre:        Page_Init
    'Fecha:         Julio 5,2009
    'Modificado:    Enero 23,2009
    'Objetivo:      Reinicia el modo oculto
    'Observaciones: 
    '*******************************************************}
    Protected Sub Page_Init(sender As Object, e As EventArgs) Handles MyBase.Init
        ' Does nothing when no table is configured. On the first request the controls are prepared
        ' here, and Page_Load prepares them again on every request.
        If a_str_tabla <> "" Then
            If Not IsPostBack Then
                s_inicializarcontroles()
            End If

        End If
    End Sub

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If a_str_tabla <> "" Then
            ' Runs on every request. The guards inside keep any existing client handlers, and they
            ' append "s_maximizar();" only once.
            s_inicializarcontroles()
            If Not IsPostBack Then
                ' The application version is added as a query string, so the script URL changes
                ' whenever the version changes.
                ScriptManager.RegisterClientScriptInclude(Page, GetType(Page), "busquedaAvanzada", "../../js/Interfaz/busquedaAvanzada.js?" & samm_logica.Aplicacion.f_str_version())
                s_columnasPrincipales()
                s_enlazar()
            End If
            ' After a postback an open popup is rebuilt, so its saved screen position is applied
            ' again.
            If tbl_popup.Visible Then
                s_establecerValoresTabla()
            End If
        End If
    End Sub

#Region "Botones"

    ''' <summary>
    ''' Shows the count from before this search as the number of comma-separated parts, so "4,7,9"
    ''' shows 3. It then opens the popup and searches, and finally puts focus back on the search
    ''' button through a startup script unique to this control.
    ''' </summary>
    Protected Sub bti_busqueda_Click(sender As Object, e As ImageClickEventArgs) Handles bti_busqueda.Click
        'RESULTADO ANTERIO DEL CONTEO
        If ValorSeleccionado = "" Then
            lbl_cantidad2.Text = "0"
        Else
            lbl_cantidad2.Text = "" & ValorSeleccionado.Split(",").Length
        End If
        s_clickBusqueda()
        Dim s_str_script As String = "window.setTimeout('focoImb_buscarm()', 0);function focoImb_buscarm(){try {document.getElementById('" & bti_busqueda.ClientID & "').focus();} catch (ex) {}}"
        ScriptManager.RegisterStartupScript(Me, Me.GetType(), "FocusScript" & Me.ClientID, s_str_script, True)
    End Sub

    Protected Sub imb_buscar_Click(sender As Object, e As ImageClickEventArgs) Handles imb_buscar.Click
        ' The checked rows of the current grid are folded into ValorSeleccionado first, because
        ' the search that follows rebinds the grid and loses the checkbox states.
        s_retornarValorSeleccionado()
        s_busquedaAvanzada()
        a_bln_agregar = True
    End Sub

    Protected Sub imb_aceptar_Click(sender As Object, e As ImageClickEventArgs) Handles imb_aceptar.Click
        s_aceptar()
    End Sub

    Protected Sub grd_busquedaMultiple_PageIndexChanging(sender As Object, e As GridViewPageEventArgs) Handles grd_busquedaMultiple.PageIndexChanging
        ' Checkbox states exist only for the page on screen, so they are stored before the page
        ' index changes. a_bln_correccion makes the rebind keep ids that sit on other pages.
        a_bln_correccion = True
        s_tomarSeleccionadorActuales()
        s_retornarValorSeleccionado()
        If ValorSeleccionado <> "" Then
            a_bln_agregar = True
        End If
        grd_busquedaMultiple.PageIndex = e.NewPageIndex
        s_busquedaAvanzada()
    End Sub

    Protected Sub grd_busquedaMultiple_RowDataBound(sender As Object, e As GridViewRowEventArgs) Handles grd_busquedaMultiple.RowDataBound
        ' The cast works because s_busquedaAvanzada always binds a DataTable (dv.ToTable()). This
        ' event fires once per grid row, and the loop below rescans the whole source table each
        ' time.
        Dim m_dtt_origen As DataTable = CType(grd_busquedaMultiple.DataSource, DataTable)
        Dim m_int_columnaEXI As Integer
        Dim m_int_columnaID As Integer

        For Each m_dtr As DataRow In m_dtt_origen.Rows
            If m_dtt_origen.Columns.Contains("cat_catalogo_bodega_existencia") Then
                If m_dtr("cat_catalogo_bodega_existencia") Is DBNull.Value Then
                    ' Null stock becomes 0, so the repuesto link code further down always gets a
                    ' number when it parses the cell text.
                    m_dtr("cat_catalogo_bodega_existencia") = 0
                End If
            End If
        Next

        If e.Row.RowType = DataControlRowType.Header Then

            'Se muestra la cabecera
            For I As Integer = 1 To e.Row.Cells.Count - 1
                ' Columns whose names start with "id_" are hidden. Every other header is replaced
                ' by its resource text for the table, and a header with no resource text is hidden
                ' too.
                If Left(e.Row.Cells(I).Text, 3) = "id_" Then
                    e.Row.Cells(I).CssClass = "invisible"
                Else

                    e.Row.Cells(I).Text = samm_web.web.f_str_textoRecurso(e.Row.Cells(I).Text, CType(grd_busquedaMultiple.DataSource, DataTable).TableName, False)
                    If e.Row.Cells(I).Text = "" Then
                        e.Row.Cells(I).CssClass = "invisible"
                    End If
                End If
            Next
        End If

        If e.Row.RowType = DataControlRowType.DataRow Then
            'Se acomodan las filas para tomar el estilo de las columnas.
            For I As Integer = 1 To e.Row.Cells.Count - 1
                ' Data rows copy the hidden state from the header row, which is bound before any
                ' data row.
                If grd_busquedaMultiple.HeaderRow.Cells(I).CssClass = "invisible" Then
                    e.Row.Cells(I).CssClass = "invisible"
                End If
            Next
        End If

        ' For spare parts, a non-zero stock cell becomes a link that opens the stock-detail window
        ' for that row's id. For example, if "cat_catalogo_bodega_existencia" is column 5 and "id"
        ' is column 0, cell 6 links using the text of cell 1.
        If a_str_tabla = "cat_catalogo.repuesto" Then
            'SECCION DE BODEGA
            For intB As Integer = 0 To m_dtt_origen.Columns.Count - 1
                Dim dc = m_dtt_origen.Columns(intB)
                If dc.ColumnName = "cat_catalogo_bodega_existencia" Then
                    m_int_columnaEXI = intB
                End If
                If dc.ColumnName = "id" Then
                    m_int_columnaID = intB
                End If
            Next
            If e.Row.RowType = DataControlRowType.DataRow Then
                If CInt(e.Row.Cells(m_int_columnaEXI + 1).Text) <> 0 Then
                    e.Row.Cells(m_int_columnaEXI + 1).Text = "<a href='javascript:popup_ventanaNuevo(""cat_detalleExistencias"",""exi"" ,"""" ,"""" ,""&id=" + e.Row.Cells(m_int_columnaID + 1).Text + """);' class='lnk_grilla'>" & e.Row.Cells(m_int_columnaEXI + 1).Text & "</a>"
                End If
            End If
            'SECCION DE BODEGA
        End If

    End Sub

#End Region

#End Region

#Region "Metodos"

    ''' <summary>
    ''' Folds in the page's checkboxes, rebuilds value and text, and closes the popup. It raises
    ''' Onseleccionar even when nothing is selected, and only marks the box as selected when ids
    ''' remain.
    ''' </summary>
    Private Sub s_aceptar()
        s_tomarSeleccionadorActuales()
        s_retornarValorSeleccionado()
        s_ocultarpopup()
        If ValorSeleccionado <> "" Then
            txt_busqueda.CssClass = "txt_busSeleccionado"
        End If
        Onseleccionar(Me, New System.EventArgs())
        If ValorSeleccionado <> "" Then
            a_bln_agregar = False
            a_bln_correccion = True
        End If
    End Sub

    ''' <summary>
    ''' Opens the popup, binds the criteria grid, runs the search and rebuilds the criteria
    ''' dropdowns from the result table.
    ''' </summary>
    Public Sub s_clickBusqueda()
        s_mostrarpopup()
        s_mostrarBusqueda()

        s_busquedaAvanzada()
        s_enlazarDropBuscar(CType(grd_busquedaMultiple.DataSource, DataTable), grd_buscar)
        ' A single-result search has already selected its row and stored the id in the hidden
        ' field. In that case the popup is closed at once and the field is cleared.
        If hdd_valorSeleccionado_unresultado.Value <> "" Then
            s_ocultarpopup()
            hdd_valorSeleccionado_unresultado.Value = ""
        End If
    End Sub

    ''' <summary>
    ''' Turns "|" into " - " and keeps the full string for the tooltip. For example, a 45-character
    ''' text shows its first 30 characters, and focus or blur shows or hides the full text. Texts of
    ''' 30 characters or fewer clear both handlers.
    ''' </summary>
    Public Sub s_textoBocadillo()
        Dim m_str_texto As String
        Dim m_int_tamanoBocadillo As Integer
        m_str_texto = txt_busqueda.Text.Replace("|", " - ")
        TextoSeleccionadoBocadillo = m_str_texto
        m_int_tamanoBocadillo = 30
        If m_str_texto.Length > m_int_tamanoBocadillo Then
            'Bocadillo
            txt_busqueda.Attributes("onfocus") = "javascript:s_mostrarBocadilloBusquedaAvanzadaMultiple(event,'" + System.Web.HttpUtility.JavaScriptStringEncode(m_str_texto) + "','" + tbl_bocadilloBusquedaAvanzadaMultiple.ClientID + "','" + td_textoBocadillo.ClientID + "')"
            txt_busqueda.Attributes("onblur") = "javascript: ocultar_bocadilloBusquedaAvanzadaMultiple('" + tbl_bocadilloBusquedaAvanzadaMultiple.ClientID + "');"
            txt_busqueda.Text = Left(m_str_texto, m_int_tamanoBocadillo)
        Else
            txt_busqueda.Attributes("onfocus") = ""
            txt_busqueda.Attributes("onblur") = ""
            txt_busqueda.Text = m_str_texto
        End If
    End Sub

    Public Sub s_inicializarcontroles()
        If imb_nuevo.OnClientClick = "" Then
            ' Only a default is set here. A handler already built by a_str_parametros is left as
            ' it is.
            imb_nuevo.OnClientClick = "popup_ventanaNuevo('" + a_str_tabla.Replace(".", "_") + "');return false;"
        End If

        tr_barratitulo.Attributes("onmousedown") = "javascript:dragStart(event, '" & tbl_popup.ClientID & "')"
        imb_aceptar.Attributes.Add("onmouseout", "MM_swapImgRestore();")
        imb_aceptar.Attributes.Add("onmouseover", "MM_swapImage('" & imb_aceptar.ClientID & "','','../../images/botones_rol/aceptar.png',1);")

        ' Only on formNuevo.aspx pages, the search button also calls s_maximizar, and the Contains
        ' check prevents appending it twice.
        If Me.Request.Url.PathAndQuery.Contains("/formNuevo.aspx") And Not bti_busqueda.OnClientClick.Contains("s_maximizar();") Then
            bti_busqueda.OnClientClick += "s_maximizar();"
        End If
        ' The close button and the Esc shortcut both call cerrarPop and store its result in
        ' pCerrado<clientId>, with "." and "/" replaced by "_". The same name is set to false by
        ' s_mostrarpopup and starts as true through the block registered below.
        If bti_cerrar.OnClientClick = "" Then
            bti_cerrar.OnClientClick = "javascript:pCerrado" + Me.ClientID.Replace(".", "_").Replace("/", "_") + "=cerrarPop('" &
            divModal_bus.ClientID & "','" &
            tbl_popup.ClientID & "','" &
            hdd_estadoPop.ClientID & "',pCerrado" &
            Me.ClientID.Replace(".", "_").Replace("/", "_") & ");return false;"
            ScriptManager.RegisterStartupScript(Me.Page, Page.GetType(), "cp" + Me.ClientID.Replace(".", "_").Replace("/", "_"), "shortcut.add('esc',function() {pCerrado" + Me.ClientID.Replace(".", "_").Replace("/", "_") + "=cerrarPop('" &
            divModal_bus.ClientID & "','" &
            tbl_popup.ClientID & "','" &
            hdd_estadoPop.ClientID & "',pCerrado" &
            Me.ClientID.Replace(".", "_").Replace("/", "_") & ");});", True)

            ScriptManager.RegisterStartupScript(Me.Page, Me.Page.GetType(), "cb1" & Me.ClientID.Replace("/", "_").Replace(".", "_"), "var pCerrado" + Me.ClientID.Replace("/", "_").Replace(".", "_") & "=true;", True)
        End If
        bti_busqueda.Attributes.Add("onkeypress", "javascript:eventoClick()")
    End Sub

    Overrides Sub s_enlazar()
        ' The required-field validator follows a_bln_obligatorio. The group and message are set
        ' only when the field is required.
        If a_bln_obligatorio Then
            rfv_buscado.ValidationGroup = a_str_grupoValidacion
            rfv_buscado.ErrorMessage = Resources.res_mensajes.camposObligatorios
        End If
        rfv_buscado.Enabled = a_bln_obligatorio
        rfv_buscado.Visible = a_bln_obligatorio
        Dim m_str_campos As String = f_str_camposMostrar()

        ' For client users of ter_sucursal with no filters yet, a branch filter is built from the
        ' user, the client and the current company. The company is passed only when the table is
        ' multi-company, and the same filter is stored in both filter properties.
        If a_str_tabla = "ter_sucursal" Then
            Dim lc_bool_esCliente As Boolean = samm_web.web.f_bln_esCliente()
            If lc_bool_esCliente Then
                If a_str_filtros = "" Then
                    Dim lc_str_empresa As String = IIf(Aplicacion.f_bol_tablaMultiempresa("ter_sucursal"), samm_web.web.f_str_empresaActual, "")
                    Dim lc_str_campo As String = "id"
                    Dim lc_int_cliente As Integer = samm_web.web.f_int_clienteAutenticado
                    Dim lc_usuario As samcore.IUsuario = samcore.FabricaUsuario.f_obtenerUsuario()
                    a_str_filtros = lc_usuario.f_str_filtroSucursal(lc_str_campo, lc_bool_esCliente, samm_web.web.f_int_usuarioActual, lc_str_empresa, lc_int_cliente)
                    a_str_filtroTemporal = lc_usuario.f_str_filtroSucursal(lc_str_campo, lc_bool_esCliente, samm_web.web.f_int_usuarioActual, lc_str_empresa, lc_int_cliente)
                End If

            End If
        End If
        'Se oculta el precio que se muestra en la grilla si el usuario no tiene permiso para ver valores
        If a_str_tabla.StartsWith("cat_catalogo") Then
            Dim seg As New samm_logica.Seguridad(CInt(samm_web.web.f_str_rolActual), samm_web.web.f_dtt_permisos)
            Dim vstatablaPrecio = a_str_tabla
            ' Without the "verValores" permission on "doc_documento.ot", the price column is taken
            ' out of the grid fields. The match is on the text ", precioVenta", so the field is
            ' dropped where it follows another field in the list.
            If Not seg.f_bol_tienePermisoCatalogo(seg.a_int_idPerfil, "doc_documento.ot", "verValores") Then
                If a_str_tabla = "cat_catalogo" Then

                    If m_str_campos.Contains("precioVenta") Then
                        m_str_campos = m_str_campos.Replace(", precioVenta", "")
                        a_str_camposGrilla = m_str_campos
                    End If
                Else
                    ' For a table such as "cat_catalogo.repuesto", the field removed is ",
                    ' cat_catalogo_repuesto_precioVenta".
                    vstatablaPrecio = vstatablaPrecio.Replace(".", "_")
                    If m_str_campos.Contains(vstatablaPrecio + "_precioVenta") Then
                        m_str_campos = m_str_campos.Replace(", " & vstatablaPrecio + "_precioVenta", "")
                        a_str_camposGrilla = m_str_campos
                    End If
                End If
            End If
        End If
        ' Registers the client function that posts back through lnk_nuevoDrp, which is handled by
        ' lnk_nuevoDrp_Click.
        s_scriptPostBack()
        'scritp para el enter
        txt_busqueda.Attributes.Add("onkeypress", "s_asignaEventoEnterBUS(event,'" & bti_busqueda.ClientID & "');")
    End Sub

    Public Sub s_limpiar()
        ' Going through the setter also empties the text box.
        ValorSeleccionado = ""
        s_mostrarBusqueda()

    End Sub

    Private Sub s_mostrarBusqueda()
        txt_busqueda.Visible = True
        txt_buscado.Visible = True
        ' The criteria grid is bound from the current text after it passes through
        ' Seguridad.f_str_AsegurarSQL, and is then restyled with the control's CssClass.
        grd_buscar.DataSource = f_dtt_buscar(Seguridad.f_str_AsegurarSQL(txt_busqueda.Text, True, enu_tipoConsulta.IGUAL), 1)
        grd_buscar.DataBind()
        s_cambiarEstilos(CssClass)

    End Sub

    Private Sub s_mostrarpopup()
        ' Setting the state to 0 stops Page_PreRender from closing the popup in this same request.
        hdd_estadoPop.Value = 0
        Session("cerrarPop") = False
        tbl_popup.Visible = True
        divModal_bus.Visible = True
        divModal_bus.Style("display") = ""
        lbl_cantidad.Text = samm_web.web.f_str_textoDesdeArchivoRecurso("res_etiquetas", "cantidadSeleccionados")
        ' Normally a script positions the popup and marks it open on the client. While a
        ' single-result selection is pending, the script only marks it open, since that popup is
        ' about to close.
        If hdd_valorSeleccionado_unresultado.Value = "" Then
            ScriptManager.RegisterStartupScript(Me, Me.GetType, "FocusScript", "function llamaUbicarPop(){try {pCerrado" & Me.ClientID.Replace("/", "_").Replace(".", "_") & "=false; ubicarPop('" & tbl_popup.ClientID & "','" & DirectCast(Page.Master, samm_web.MasterPage).s_clientHiddenPOPUP & "','" & hdd_tbl_posX.ClientID & "','" & hdd_tbl_posY.ClientID & "');} catch (ex) {alert(ex)}}window.setTimeout('llamaUbicarPop()', 0);", True)
        Else
            ScriptManager.RegisterStartupScript(Me, Me.GetType, "FocusScript", "function llamaUbicarPop(){pCerrado" & Me.ClientID.Replace("/", "_").Replace(".", "_") & "=false; }window.setTimeout('llamaUbicarPop()', 0);", True)
        End If
    End Sub

    ''' <summary>
    ''' Also clears the saved position, so the next opening positions the popup again.
    ''' </summary>
    Private Sub s_ocultarpopup()

        hdd_estadoPop.Value = 0
        tbl_popup.Style("display") = "none"
        tbl_popup.Visible = False
        divModal_bus.Style("display") = "none"
        hdd_tbl_visible.Value = "none"
        hdd_tbl_posX.Value = ""
        hdd_tbl_posY.Value = ""
        divModal_bus.Visible = False
    End Sub

    ''' <summary>
    ''' Searches with the criteria grid. When nothing matches, the first row's text is moved down
    ''' one criteria row at a time and the search is retried. For example, with 3 rows and "abc" in
    ''' row 0 and no match, "abc" moves to row 1, then to row 2, and the loop stops there. The text
    ''' boxes are left showing where the text ended up.
    ''' </summary>
    Private Function f_dtt_busquedaVariosCriterios() As DataTable
        Dim m_dtt As DataTable = f_dtt_busquedaAvanzada(grd_buscar)
        Dim m_bol_existe As Boolean = m_dtt.Rows.Count = 0
        Dim cont As Integer = 1
        Dim m_str_dato As String = ""
        If grd_buscar.Rows.Count > 0 Then
            m_str_dato = CType(grd_buscar.Rows(0).FindControl("txt_buscar"), TextBox).Text
        End If

        While m_bol_existe And cont < grd_buscar.Rows.Count
            CType(grd_buscar.Rows(cont - 1).FindControl("txt_buscar"), TextBox).Text = ""
            CType(grd_buscar.Rows(cont).FindControl("txt_buscar"), TextBox).Text = m_str_dato
            m_dtt = f_dtt_busquedaAvanzada(grd_buscar)
            m_bol_existe = m_dtt.Rows.Count = 0
            cont += 1
        End While

        Return m_dtt
    End Function

    Private Sub s_busquedaAvanzada()
        Dim m_dtc As DataColumn
        Dim m_dtt_avanzada As DataTable = f_dtt_busquedaVariosCriterios()
        Dim dv As DataView
        'Se cargan los hidden
        Dim m_str_seleccionado As String = ""

        Dim m_bln_existe As Boolean
        'Se cargan los hidden al grid
        If ValorSeleccionado <> "" Then
            Dim m_dtr_filaEncontradaSeleccionado As DataRow
            ' Only numeric ids reach the "id in (...)" filter, through f_str_idsSeguros.
            Dim m_dt_seleccionado As DataTable = samm_logica.Aplicacion.f_dtt_datosXtabla(a_str_tabla, "id in (" & f_str_idsSeguros(ValorSeleccionado) & ")", "", samm_web.web.f_str_empresaActual)
            For Each m_dtr_filaSeleccionado As DataRow In m_dt_seleccionado.Rows
                m_str_seleccionado &= m_dtr_filaSeleccionado("id") & "|"
            Next
            m_bln_existe = False
            For Each m_dtr_filaSeleccionado As DataRow In m_dt_seleccionado.Rows
                For Each m_dtr_filaEncontradaSeleccionado In m_dtt_avanzada.Rows
                    If m_dtr_filaSeleccionado("id") = m_dtr_filaEncontradaSeleccionado("id") Then
                        m_bln_existe = True
                    End If
                Next
                ' Selected records missing from the search results are appended. Only the columns
                ' that both tables share are copied.
                If Not m_bln_existe Then
                    m_dtt_avanzada.Rows.Add(m_dtt_avanzada.NewRow)
                    For Each m_dtc_columna As DataColumn In m_dtt_avanzada.Columns
                        If m_dt_seleccionado.Columns.Contains(m_dtc_columna.ColumnName) Then
                            m_dtt_avanzada.Rows(m_dtt_avanzada.Rows.Count - 1)(m_dtc_columna.ColumnName) = m_dtr_filaSeleccionado(m_dtc_columna.ColumnName)
                        End If
                    Next
                End If
                m_bln_existe = False
            Next
        End If
        ' Every row starts with 1, and already-selected ids are set to 0. The ascending sort
        ' therefore lists selected records first.
        m_dtc = m_dtt_avanzada.Columns.Add("seleccionado", Type.GetType("System.Int32"))
        For Each drwFila As DataRow In m_dtt_avanzada.Rows
            drwFila("seleccionado") = 1
        Next


        For Each l_dtr As DataRow In m_dtt_avanzada.Rows
            For Each StrFila As String In m_str_seleccionado.Split("|")
                If CType(l_dtr("id"), String) = StrFila Then
                    l_dtr("seleccionado") = 0
                End If
            Next

        Next
        dv = New DataView(m_dtt_avanzada)
        dv.Sort = "seleccionado"
        grd_busquedaMultiple.DataSource = dv.ToTable()
        grd_busquedaMultiple.DataBind()
        cuentaValorSeleccionadoActual = 0

        'Se verifica si el resultado de la busqueda avanzada representa un solo resultado:
        If (grd_busquedaMultiple.Rows.Count = 1) And ValorSeleccionado = "" And grd_busquedaMultiple.PageCount = 1 Then
            'si es así ...
            CType(grd_busquedaMultiple.Rows(0).FindControl("chb_seleccionar"), CheckBox).Checked = True
            lbl_cantidad2.Text = CInt(IsNumeric(lbl_cantidad2)) + 1
            ' One row on one page with nothing selected yet counts as the choice: the row is
            ' checked and stored, the event is raised and the id is kept in the hidden field. The
            ' client then copies the text into the box and closes the popup after 10 ms.
            s_retornarValorSeleccionado()
            Onseleccionar(Me, Nothing)
            hdd_valorSeleccionado_unresultado.Value = ValorSeleccionado
            txt_busqueda.CssClass = "txt_busSeleccionado"
            ScriptManager.RegisterStartupScript(Me, Me.GetType, "CloseScript", "function cerrarPopUnResultado(){document.getElementById('" & txt_busqueda.ClientID & "').value='" & System.Web.HttpUtility.JavaScriptStringEncode(txt_busqueda.Text) & "';cerrarPop('" &
            divModal_bus.ClientID & "','" &
            tbl_popup.ClientID & "','" &
            hdd_estadoPop.ClientID & "',false);};window.setTimeout('cerrarPopUnResultado()', 10);", True)
        Else
            hdd_valorSeleccionado_unresultado.Value = ""
        End If

        'Si se tiene mas de un resultado podemos seleccionar el enlistado 
        'y el buscador deberá mostrar la cantidad de coincidencias
        If grd_busquedaMultiple.Rows.Count > 0 Then
            ' The header checkbox updates the count label through sumarTodoSeleccionado and checks
            ' every row, and each row's checkbox updates the label through validar_checkBox. The
            ' row count passed is that of the page on screen.
            CType(grd_busquedaMultiple.HeaderRow.FindControl("chb_seleccionar"), CheckBox).Attributes("onclick") = "document.getElementById('" & lbl_cantidad2.ClientID & "').innerHTML= sumarTodoSeleccionado(document.getElementById('" & CType(grd_busquedaMultiple.HeaderRow.FindControl("chb_seleccionar"), CheckBox).ClientID & "').checked,document.getElementById('" & lbl_cantidad2.ClientID & "').innerHTML," & grd_busquedaMultiple.Rows.Count & ",this);s_checkTodo(this," & grd_busquedaMultiple.Rows.Count & ");"
            For Each fila As GridViewRow In grd_busquedaMultiple.Rows
                CType(fila.FindControl("chb_seleccionar"), CheckBox).Attributes("onclick") = "document.getElementById('" & lbl_cantidad2.ClientID & "').innerHTML= validar_checkBox(document.getElementById('" & CType(fila.FindControl("chb_seleccionar"), CheckBox).ClientID & "').checked,document.getElementById('" & lbl_cantidad2.ClientID & "').innerHTML);"
            Next

            If ValorSeleccionado <> "" Then
                ' Rows of this page whose ids are selected are checked again. The label then shows
                ' how many selected ids were found in the table.
                Dim m_dtt_filasSeleccionado As DataTable = samm_logica.Aplicacion.f_dtt_datosXtabla(a_str_tabla, "id in (" & f_str_idsSeguros(ValorSeleccionado) & ")", "", samm_web.web.f_str_empresaActual)
                For Each m_dtr_filasSeleccionado As DataRow In m_dtt_filasSeleccionado.Rows
                    Dim m_bln_encontrada As Boolean = False
                    For Each fila As GridViewRow In grd_busquedaMultiple.Rows
                        If CType(fila.FindControl("lbl_id"), Label).Text = m_dtr_filasSeleccionado("id") Then
                            CType(fila.FindControl("chb_seleccionar"), CheckBox).Checked = True
                            m_bln_encontrada = True
                        End If
                    Next
                    ' When correcting after a page change, ids found in the table but not on this
                    ' page are appended, unless the list already contains them.
                    If Not m_bln_encontrada And a_bln_correccion And Array.IndexOf(ValorSeleccionado.Split(","), CStr(m_dtr_filasSeleccionado("id"))) < 0 Then
                        If ValorSeleccionado <> "" Then
                            ValorSeleccionado &= "," & m_dtr_filasSeleccionado("id")
                        Else
                            ValorSeleccionado = m_dtr_filasSeleccionado("id")
                        End If
                    End If
                Next
                lbl_cantidad2.Text = m_dtt_filasSeleccionado.Rows.Count

            Else
                ' cuentaValorSeleccionadoActual was set to 0 above, so with no selection the label
                ' shows 0.
                lbl_cantidad2.Text = cuentaValorSeleccionadoActual
            End If
        End If
        cuentaValorSeleccionadoActual = 0
        ' Schedules a call, 500 ms later, to the DoFocus<clientId> function that
        ' grd_buscar_RowDataBound defines under the same script key.
        ScriptManager.RegisterClientScriptBlock(Me, Me.GetType(), "FocusScript", "window.setTimeout('DoFocus" & Me.ClientID.Replace("/", "_").Replace(".", "_") & "()', 500);", True)
    End Sub

    ''' <summary>
    ''' Works on the table passed in and returns that same table. Columns named "id" or containing
    ''' "id_" keep their names. Every other column is renamed to its resource text, unless a column
    ''' with that name already exists, and columns with empty resource text are dropped.
    ''' </summary>
    Public Function f_dtt_asignarNombreColumnas(p_dtt As DataTable) As DataTable
        f_dtt_asignarNombreColumnas = p_dtt

        Dim m_arr_auxiliar As New ArrayList

        For Each m_dtc As DataColumn In f_dtt_asignarNombreColumnas.Columns
            Dim m_str_nombreColumna As String = m_dtc.ColumnName
            If m_str_nombreColumna = "id" Then
            ElseIf m_str_nombreColumna.Contains("id_") Then
            Else
                'Se obtiene el texto de la columna.
                m_str_nombreColumna = samm_web.web.f_str_textoRecurso(m_dtc.ColumnName, a_str_tabla, True)
                'Si el texto es vacio se elimina la columna
                If m_str_nombreColumna = "" Then
                    m_arr_auxiliar.Add(m_dtc)
                Else
                    'Si la columna no existe, se renombra
                    If Not f_dtt_asignarNombreColumnas.Columns.Contains(m_str_nombreColumna) Then
                        m_dtc.ColumnName = m_str_nombreColumna
                    End If
                    f_dtt_asignarNombreColumnas.AcceptChanges()
                End If
            End If
        Next

        'Se eliminan las columnas desechadas
        For Each m_dtc As DataColumn In m_arr_auxiliar
            f_dtt_asignarNombreColumnas.Columns.Remove(m_dtc)
        Next
        f_dtt_asignarNombreColumnas.AcceptChanges()
    End Function

    Public Overrides Sub s_cambiarEstilos(p_str_cssClass As String)
        ' The class name is used as a suffix. For "X", text boxes get "txt_formularioX" and
        ' dropdowns get "drpX".
        txt_busqueda.CssClass = "txt_formulario" & p_str_cssClass
        ''' GRID BUSCAR
        ''' CICLO PARA REPARAR LA ASLIDA DE LA GRILLA... ANTERIORMENTE GrdViewRow
        For Each l_grdr As GridViewRow In grd_buscar.Rows
            Dim m_tb As TextBox = CType(l_grdr.FindControl("txt_buscar"), TextBox)
            Dim m_drp As DropDownList = CType(l_grdr.FindControl("drp_buscar"), DropDownList)
            m_tb.CssClass = "txt_formulario" & p_str_cssClass
            m_drp.CssClass = "drp" & p_str_cssClass
        Next
    End Sub

#Region "privado"

    Private Sub s_ocultarControles(ByVal p_int_numeroColumnas As Integer)

        bti_busqueda.Visible = False
        txt_busqueda.Visible = False
        txt_buscado.Visible = False
        grd_buscar.Visible = False
        rfv_buscado.Visible = False
    End Sub

    Private Sub s_columnasPrincipales()
        Dim m_str_columnas As String = m_str_columnasPrincipales
    End Sub

    Private Sub s_retornarValorSeleccionado()
        Dim m_bol_hayAnterior As Boolean
        Dim m_arr_seleccionados As New ArrayList
        ' Starts from the stored ids, skipping empty entries and duplicates, so ids selected on
        ' other pages are kept.
        If ValorSeleccionado IsNot Nothing Then
            If ValorSeleccionado <> "" Then
                For Each m_str_id As String In ValorSeleccionado.Split(",")
                    If m_str_id <> "" Then
                        If Not m_arr_seleccionados.Contains(m_str_id) Then
                            m_arr_seleccionados.Add(m_str_id)
                        End If
                    End If
                Next
            End If
        End If

        m_bol_hayAnterior = False
        Dim m_str_seleccionado As String = ""
        txt_busqueda.Text = ""
        ' The DataView holds id plus the display field for the rows that match the criteria grid,
        ' and is filtered per checked id below.
        Dim dv As New DataView(Aplicacion.f_dtt_datosXtabla(a_str_tabla, f_str_obtenerFiltro(grd_buscar), "id," & "[" & f_str_campoBusqueda() & "]", samm_web.web.f_str_empresaActual), "", "", DataViewRowState.CurrentRows)
        For Each m_dtrw As GridViewRow In grd_busquedaMultiple.Rows
            Dim m_chb_seleccionar As CheckBox = CType(m_dtrw.FindControl("chb_seleccionar"), CheckBox)
            If m_chb_seleccionar.Checked Then
                Dim m_int_cantidadRepeticiones As Integer = 0
                ' A checked id is appended only when Miscelanea.f_int_repeticiones returns 0 for
                ' it against the ids already gathered in this loop.
                Dim m_int_repeticion As Integer = Miscelanea.f_int_repeticiones(CType(grd_busquedaMultiple.Rows(m_dtrw.RowIndex).FindControl("lbl_id"), Label).Text, New ArrayList(m_str_seleccionado.Split(",")))
                If m_int_cantidadRepeticiones = m_int_repeticion Then

                    ' A separator goes before every id except the first. m_bol_hayAnterior also
                    ' becomes True for checked rows that were skipped.
                    If m_bol_hayAnterior Then
                        m_str_seleccionado &= ","
                        txt_busqueda.Text &= "|"
                        m_bol_hayAnterior = True
                    End If

                    m_str_seleccionado &= CType(grd_busquedaMultiple.Rows(m_dtrw.RowIndex).FindControl("lbl_id"), Label).Text
                    dv.RowFilter = "id" & "=" & CType(grd_busquedaMultiple.Rows(m_dtrw.RowIndex).FindControl("lbl_id"), Label).Text
                    If dv.ToTable().Rows.Count > 0 Then
                        txt_busqueda.Text &= dv.ToTable().Rows(0)(f_str_campoBusqueda())
                    End If
                End If
                m_bol_hayAnterior = True
            End If
        Next

        For Each m_str_id1 As String In m_str_seleccionado.Split(",")
            If m_str_id1 <> "" Then
                If Not m_arr_seleccionados.Contains(m_str_id1) Then
                    m_arr_seleccionados.Add(m_str_id1)
                End If
            End If
        Next

        'm_arr_seleccionados tiene todo lo que deseamos

        m_str_seleccionado = ""
        'todo lo que contine los hiden se agrega
        For Each m_str_id As String In m_arr_seleccionados
            m_str_seleccionado &= m_str_id & ","

        Next

        ' An id left in hdd_id is added once and then cleared, so it is not added again on the
        ' next call.
        If hdd_id.Value <> "" Then

            m_str_seleccionado &= hdd_id.Value & ","
            hdd_id.Value = ""
        End If

        ' Drops the trailing comma, so "4,7," becomes "4,7".
        If m_str_seleccionado <> "" Then
            'quita la última coma
            m_str_seleccionado = m_str_seleccionado.Remove(m_str_seleccionado.LastIndexOf(","), 1)
        End If
        ' This goes through the ValorSeleccionado setter, which replaces txt_busqueda's text with
        ' the database texts of all the ids.
        ValorSeleccionado = m_str_seleccionado

    End Sub

    '******************************************************************************
    'Nombre:            s_calcularTextos
    'Argumentos:        p_str
    'Retorno:           n/a
    'Fecha Creación:    enero 28, 2009
    'Fecha Modificación:
    'Llamada de:        s_imprmir_Mouse y Page load
    'Llama:             Aplicacion.f_dtt_datosXtabla
    '******************************************************************************
    Function f_str_calcularTextos(ByVal p_str As String) As String
        Dim m_str_textosSeleccionados As String
        ' Reads the display field of the numeric ids in p_str and joins the values with "|".
        m_str_textosSeleccionados = samm_logica.Miscelanea.f_str_campoToComas(Aplicacion.f_dtt_datosXtabla(a_str_tabla, "id in (" & f_str_idsSeguros(p_str) & ")", "[" & f_str_campoBusqueda() & "]", samm_web.web.f_str_empresaActual), f_str_campoBusqueda(), "|")
        Return m_str_textosSeleccionados
    End Function

    ''' <summary>
    ''' Deja en la lista separada por comas solo los id numéricos
    ''' </summary>
    Private Function f_str_idsSeguros(ByVal p_str As String) As String
        ' Keeps only the entries that Long.TryParse accepts after trimming, written back in
        ' normalized form. For example, " 12,abc,007" becomes "12,7". Nothing or "" returns "".
        Dim m_lst_ids As New List(Of String)
        If p_str IsNot Nothing Then
            For Each m_str_id As String In p_str.Split(","c)
                Dim m_lng_id As Long
                If Long.TryParse(m_str_id.Trim(), m_lng_id) Then
                    m_lst_ids.Add(m_lng_id.ToString())
                End If
            Next
        End If
        Return String.Join(",", m_lst_ids)
    End Function

    ''' <summary>
    ''' Merges the visible page into the stored ids: checked rows are added and unchecked rows are
    ''' removed, and ids on other pages stay. For example, with "4,7" stored and a page showing 7
    ''' unchecked and 9 checked, the result is "4,9".
    ''' </summary>
    Private Sub s_tomarSeleccionadorActuales()
        Dim m_chb_seleccionar As CheckBox = Nothing
        Dim m_lbl As Label = Nothing
        Dim m_arr_seleccionados As New ArrayList
        Dim m_str_seleccionado As String = ""

        If ValorSeleccionado IsNot Nothing Then
            If ValorSeleccionado <> "" Then
                For Each m_str_id As String In ValorSeleccionado.Split(",")
                    If m_str_id <> "" Then
                        If Not m_arr_seleccionados.Contains(m_str_id) Then
                            m_arr_seleccionados.Add(m_str_id)
                        End If
                    End If
                Next
            End If
        End If

        For Each m_dtrw As GridViewRow In grd_busquedaMultiple.Rows

            m_chb_seleccionar = CType(m_dtrw.FindControl("chb_seleccionar"), CheckBox)
            m_lbl = CType(m_dtrw.FindControl("lbl_id"), Label)
            If m_chb_seleccionar.Checked Then
                If m_lbl.Text <> "" Then
                    If Not m_arr_seleccionados.Contains(m_lbl.Text) Then
                        m_arr_seleccionados.Add(m_lbl.Text)
                    End If
                End If
            Else
                If m_arr_seleccionados.Contains(m_lbl.Text) Then
                    m_arr_seleccionados.Remove(m_lbl.Text)
                End If
            End If
        Next

        For Each m_str_id1 As String In m_arr_seleccionados
            m_str_seleccionado &= m_str_id1 & ","
        Next

        If m_str_seleccionado <> "" Then
            'quita la última coma
            m_str_seleccionado = m_str_seleccionado.Remove(m_str_seleccionado.LastIndexOf(","), 1)
        End If

        ValorSeleccionado = m_str_seleccionado

    End Sub

    Private Sub s_scriptPostBack()
        ' Defines s_busquedaAvanzada_<clientId>, whose body posts back as a click of lnk_nuevoDrp.
        ScriptManager.RegisterClientScriptBlock(Me, Me.GetType, "lnkCargScript1" & Me.ClientID, "function s_busquedaAvanzada_" & Me.ClientID.Replace("/", "_").Replace(".", "_") & "(){" & Page.ClientScript.GetPostBackClientHyperlink(lnk_nuevoDrp, "") & "}", True)
    End Sub

#End Region
#End Region


#Region "busqueda"
    ''' <summary>
    ''' Devuelve caractere que se utilizará para separar los id's
    ''' UT 657
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function f_str_obtenerCaracteBusqueda() As String
        Dim objPath As String = String.Empty
        ' Reads the company's general parameter for the separator used when several codes are
        ' typed into the search box.
        objPath = samm_logica.Aplicacion.f_str_parametroGeneral(enu_config.CARACTER_SEPARADOR_BUSQUEDA_MULTIPLE.ToString(), "otros", samm_web.web.f_str_empresaActual)
        Return objPath

    End Function

    ''' <summary>
    ''' Obtiene el o los id que se utilizaron para buscar
    ''' </summary>
    ''' <remarks>
    ''' Lunes, 23 de Enero de 2012
    ''' Ut-657
    ''' </remarks>
    Private Sub s_obtenerIdBusqueda()

        Dim dtDatos As DataTable
        Dim objStringColumn As String = String.Empty
        Dim objWhere = String.Empty
        Dim objSb As New System.Text.StringBuilder

        'obtener el caracter que se usa para separar los ID
        'Obtenemos el string con los ids 
        For Each objStr As String In txt_busqueda.Text.Split(CChar(f_str_obtenerCaracteBusqueda()))
            If Not objStr.Equals(String.Empty) Then
                objSb.Append(",")
                objSb.Append("'" & objStr.Replace("'", "''") & "'")
            End If
        Next

        If objSb.Length > 0 Then
            objSb = objSb.Remove(0, 1)
            ' a_str_campo is used unless it is Nothing. Otherwise the main columns are used.
            objStringColumn = IIf(a_str_campo Is Nothing, m_str_columnasPrincipales, a_str_campo)

            For Each objStr As String In objStringColumn.Split(",")
                If Not objStr.Equals(String.Empty) Then
                    ' One IN clause is built per column, and the leading "or " is then cut off.
                    ' For the columns "codigo,nombre", the result is "[codigo] in ('A1','B2')or
                    ' [nombre] in ('A1','B2')".
                    objWhere = objWhere & "or [" & objStr & "] in (" & objSb.ToString() & ")"
                End If
            Next
            objWhere = objWhere.Remove(0, 3)

            dtDatos = samm_logica.Aplicacion.f_dtt_datosXtabla(a_str_tabla, objWhere, "id", samm_web.web.f_str_empresaActual)
            ' Every matching id becomes the selection, and the setter refreshes the text.
            ValorSeleccionado = samm_logica.Miscelanea.f_str_campoToComas(dtDatos, "id", ",")
        End If

    End Sub
#End Region

    Protected Sub grd_buscar_RowDataBound(sender As Object, e As GridViewRowEventArgs) Handles grd_buscar.RowDataBound

        If e.Row.RowType = DataControlRowType.DataRow Then
            ' Only the first criteria row is wired. Enter in its text box triggers imb_buscar, and
            ' focus goes to whichever of its text box or dropdown is visible.
            If e.Row.RowIndex = 0 Then
                If e.Row.FindControl("txt_buscar").Visible Then
                    CType(e.Row.FindControl("txt_buscar"), TextBox).Attributes.Add("onkeypress", "s_asignaEventoEnterBUS(event,'" & imb_buscar.ClientID & "');")
                    ScriptManager.RegisterClientScriptBlock(Me, Me.GetType(), "FocusScript", "window.setTimeout('DoFocus" & Me.ClientID.Replace("/", "_").Replace(".", "_") & "()', 500);function DoFocus" & Me.ClientID.Replace("/", "_").Replace(".", "_") & "(){try {document.getElementById('" & CType(e.Row.FindControl("txt_buscar"), TextBox).ClientID & "').focus();} catch (ex) {}}", True)
                ElseIf e.Row.FindControl("drp_buscar").Visible Then
                    ScriptManager.RegisterClientScriptBlock(Me, Me.GetType(), "FocusScript", "window.setTimeout('DoFocus" & Me.ClientID.Replace("/", "_").Replace(".", "_") & "()', 500);function DoFocus" & Me.ClientID.Replace("/", "_").Replace(".", "_") & "(){try {document.getElementById('" & CType(e.Row.FindControl("drp_buscar"), DropDownList).ClientID & "').focus();} catch (ex) {}}", True)
                End If
            End If
        End If

    End Sub

    Private Sub s_establecerValoresTabla()
        ' A position saved in the hidden fields is applied first. Otherwise the master page's
        ' string is read, with entries like "tblA@10px,20px|tblB@5px,6px".
        If hdd_tbl_posX.Value <> "" Then
            tbl_popup.Style("display") = ""
            tbl_popup.Style("left") = hdd_tbl_posX.Value
            tbl_popup.Style("top") = hdd_tbl_posY.Value

        Else
            Dim m_str_hiddenPOPUP As String = DirectCast(Page.Master, samm_web.MasterPage).f_hdd_HiddenPOPUP
            Dim m_str_strAux As String = ""
            If m_str_hiddenPOPUP <> "" Then
                For Each m_str_tabla As String In m_str_hiddenPOPUP.Split("|")
                    ' The matching entry sets left and top. The other distinct entries are
                    ' collected and written back, so for tblA the master keeps "tblB@5px,6px|".
                    If tbl_popup.ClientID = m_str_tabla.Split("@")(0) Then
                        tbl_popup.Style("display") = ""
                        tbl_popup.Style("left") = m_str_tabla.Split("@")(1).Split(",")(0)
                        tbl_popup.Style("top") = m_str_tabla.Split("@")(1).Split(",")(1).Split("|")(0)
                    ElseIf m_str_tabla <> "" And Not m_str_strAux.Contains(m_str_tabla) Then
                        m_str_strAux &= m_str_tabla & "|"
                    End If
                Next
                DirectCast(Page.Master, samm_web.MasterPage).s_establecerHiddenPOPUP(m_str_strAux)
            End If
        End If
    End Sub

    Protected Sub Page_PreRender(sender As Object, e As EventArgs) Handles Me.PreRender
        ' A posted state of 1 closes the popup on the server before rendering.
        If hdd_estadoPop.Value = 1 Then
            s_ocultarpopup()
        End If

    End Sub


    Protected Sub lnk_nuevoDrp_Click(sender As Object, e As EventArgs) Handles lnk_nuevoDrp.Click
        ' Reached through the client function from s_scriptPostBack. It re-applies the binding
        ' setup and then accepts the current checkboxes.
        s_enlazar()
        s_aceptar()
    End Sub

    Public Sub s_deshabilitar_bti_busqueda()
        bti_busqueda.Enabled = False
        txt_busqueda.Enabled = False
    End Sub

    ''' <summary>
    ''' Evento que se dispara cuando el contenido que hay en el txt_buscar cambia
    ''' UT. 657
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks>
    ''' </remarks>
    Protected Sub txt_busqueda_TextChanged(sender As Object, e As EventArgs) Handles txt_busqueda.TextChanged

        ' The last text is kept per control in Session, so an unchanged text does nothing here,
        ' apart from storing the text again at the end.
        If Session("ultimoTexto_" & Me.ClientID) <> txt_busqueda.Text Then
            Dim bol_unaBusqueda As Boolean = True
            ' A text containing the separator is treated as a list of codes and matched directly.
            ' If that finds ids, the popup is closed after the search.
            If txt_busqueda.Text <> String.Empty And txt_busqueda.Text.Contains(f_str_obtenerCaracteBusqueda()) Then
                s_obtenerIdBusqueda()
                If Not ValorSeleccionado.Equals(String.Empty) Then
                    bol_unaBusqueda = False
                End If
            ElseIf txt_busqueda.Text = String.Empty Then
                ' Nothing clears the ViewState entry and the text. The getter may then fall back
                ' to the single-result hidden field.
                ValorSeleccionado = Nothing
                bol_unaBusqueda = False
            End If
            ' The click handler does not use its arguments, so it can be called with Nothing to
            ' run the usual count, search and focus steps.
            bti_busqueda_Click(Nothing, Nothing)
            If Not bol_unaBusqueda Then
                s_ocultarpopup()
            End If
        End If
        Session("ultimoTexto_" & Me.ClientID) = txt_busqueda.Text
    End Sub
End Class
End Namespace
