' Lets a form pick one record from a table in one of two modes. When the filtered record count is
' at or below the configured maximum, the choice is a drop-down list. Above it, the choice is a
' text box backed by a popup search grid. s_enlazar picks the mode and stores it in view state as
' a_bol_muchosRegistros, and most members branch on that flag. Picks from the drop-down, the grid,
' the tree, a new-record postback or the deselect button all go through s_aceptar, which sets
' ValorSeleccionado and raises the selection event. For tables with a parent column, the popup can
' also show an on-demand tree, and s_arbolFamilia builds a separate family/model tree. Much of the
' behaviour is emitted as client script that calls functions in the registered busquedaAvanzada.js
' and names child controls by their ClientID.
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports samm_logica
Imports samm_web

Namespace samm_controles
Public Class controles_busquedaAvanzada : Inherits busquedaAvanzada
    Dim m_rsm_recursos As System.Resources.ResourceManager
    ''' <summary>
    ''' Script that focuses the first input of the search grid, built by grd_buscar_RowDataBound
    ''' while the grid binds. A later selection or search in the same request registers it. It is a
    ''' plain field, so it is empty at the start of each request until a bind fills it.
    ''' </summary>
    Dim m_str_focoPopup As String = ""
    ''' <summary>
    ''' Recomputed from the current filters on every bind. When True, f_dtt_esRecursivo returns the
    ''' rows in their original flat order instead of rebuilding the hierarchy.
    ''' </summary>
    Dim m_bol_esEquipoVisitaContrato As Boolean = False
    ''' <summary>
    ''' One-based row of grd_buscar that imb_busqueda_Click is currently trying. At 1,
    ''' s_mostrarControles rebuilds the grid. Above 1, it moves the search text one row down. It is
    ''' a plain field, so every request starts again at 1.
    ''' </summary>
    Dim m_int_posicionBusquedaGrilla As Integer = 1
    ''' <summary>
    ''' 0 means no family level, 1 means sub-families, 2 means models. It starts at 1, so a family node expanded on a
    ''' later postback loads its sub-families, or else its models.
    ''' </summary>
    Dim m_bol_arbolFamilia As Integer = 1
    ''' <summary>
    ''' Family code of the last family row read. s_crearNodosModelos reloads it from the expanded
    ''' node's id before querying models, so earlier values do not leak into the model list.
    ''' </summary>
    Dim m_str_modelo As String = ""
    ''' <summary>
    ''' True while the tree shows the record hierarchy. Kept in view state, so nodes expanded on later postbacks
    ''' still populate from the records.
    ''' </summary>
    Private Property m_bol_tipoArbol As Boolean
        Get
            Return CBool(ViewState("m_bol_tipoArbol"))
        End Get
        Set(ByVal value As Boolean)
            ViewState("m_bol_tipoArbol") = value
        End Set
    End Property

#Region "Propiedades"
    ''' <summary>
    ''' True shows the img_completoSincierre image in place of the close button; False shows the
    ''' close button and hides the image.
    ''' </summary>
    Public Property a_bol_ocultarBtnBusqAvan() As Boolean
        Get
            Return ViewState("a_bol_ocultarBtnBusqAvan")
        End Get
        Set(value As Boolean)
            ViewState("a_bol_ocultarBtnBusqAvan") = value
            If value Then
                Me.img_completoSincierre.Visible = True
                Me.btiCerrar.Visible = False
            Else
                Me.img_completoSincierre.Visible = False
                Me.btiCerrar.Visible = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' Has no backing store and simply proxies the tree button's visibility. s_controlesRecursivo
    ''' and s_establecerValorSeleccionado also set that visibility, so a value set here can be
    ''' overwritten by a later bind or selection.
    ''' </summary>
    Public Property a_bol_recursivArbol() As Boolean
        Get
            Return imb_busquedaArbol.Visible
        End Get
        Set(value As Boolean)
            imb_busquedaArbol.Visible = value
        End Set
    End Property
    ''' <summary>
    ''' In drop-down mode, keeps the value of the "select" placeholder in line with the required
    ''' flag: required uses "", optional uses "0", matching f_str_valorSeleccione. For example, a
    ''' list holding a "0" item becomes "" when set to True, and an "" item becomes "0" when set to
    ''' False, so the required-field validator treats the placeholder as empty only when a value is
    ''' mandatory.
    ''' </summary>
    Public Overrides Property a_bln_obligatorio() As Boolean
        Get
            Return ViewState("a_bln_obligatorio")
        End Get
        Set(ByVal p_bol_valor As Boolean)
            ViewState("a_bln_obligatorio") = p_bol_valor

            If Not a_bol_muchosRegistros Then
                'validar los cambios de obligatorio en un slect que no tiene seleccionar
                Dim l_lisAux As ListItem = Me.drpListado.Items.FindByValue("")

                If l_lisAux Is Nothing Then
                    l_lisAux = Me.drpListado.Items.FindByValue("0")
                    If Not l_lisAux Is Nothing And p_bol_valor Then
                        l_lisAux.Value = ""
                    End If
                ElseIf Not p_bol_valor Then
                    l_lisAux.Value = "0"
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' True when s_enlazar found more rows than f_int_maximosRegistrosEnBusquedaAvanzada, which
    ''' selects text-box-plus-popup mode. False selects drop-down mode. It is kept in view state so
    ''' postbacks keep the mode chosen on the first bind.
    ''' </summary>
    Private Property a_bol_muchosRegistros() As Boolean
        Get
            Return ViewState("a_bol_muchosRegistros")
        End Get
        Set(ByVal p_bol_valor As Boolean)
            ViewState("a_bol_muchosRegistros") = p_bol_valor
        End Set
    End Property
    ''' <summary>
    ''' The getter works the value out from the controls on every read through
    ''' f_int_retornarValorSeleccionado. The setter stores the raw id in view state, refreshes every
    ''' display of the selection, and then re-evaluates the tree and path controls, because these
    ''' depend on whether a positive value is now selected.
    ''' </summary>
    Public Overrides Property ValorSeleccionado() As Integer
        Get
            Return f_int_retornarValorSeleccionado()
        End Get
        Set(ByVal p_int_valorSeleccionado As Integer)
            ViewState("ValorSeleccionado") = p_int_valorSeleccionado
            s_establecerValorSeleccionado(p_int_valorSeleccionado)
            s_controlesRecursivo()
        End Set
    End Property
    ''' <summary>
    ''' Returns the text box text in popup mode and the selected item's text in drop-down mode.
    ''' </summary>
    Public ReadOnly Property TextoSeleccionado() As String
        Get
            If a_bol_muchosRegistros Then
                Return Me.txt_buscado.Text
            Else
                Return Me.drpListado.SelectedItem.Text
            End If
        End Get
    End Property
    ''' <summary>
    ''' A non-empty text switches the control into label mode: it shows the text and hides every
    ''' search input. An empty text hides the label and shows the inputs for the current mode again.
    ''' </summary>
    Public Property a_str_texto() As String
        Get
            Return ViewState("a_str_texto")
        End Get
        Set(ByVal value As String)
            ViewState("a_str_texto") = value
            If value = "" Then
                lbl.Visible = False
                s_mostrarBusqueda(True)
            Else
                s_enlazarLabel()
            End If
        End Set
    End Property
    Public Property a_str_hidenSeleccionado() As String
        Get
            Return ViewState("a_str_hidenSeleccionado")
        End Get
        Set(ByVal p_str_valor As String)
            ViewState("a_str_hidenSeleccionado") = p_str_valor
        End Set
    End Property
    ''' <summary>
    ''' Rebuilds both new-record click scripts with the parameters placed before the nx argument,
    ''' which carries this control's ClientID. a_str_tabla must already be set, because its dots are
    ''' replaced to form the table argument. s_inicializarcontroles rebuilds the same scripts on
    ''' each load, with a leading "&amp;" before the parameters.
    ''' </summary>
    Public Property a_str_parametros() As String
        Get
            Return ViewState("a_str_parametros")
        End Get
        Set(ByVal p_str_parametros As String)
            imb_nuevo.OnClientClick = "establecerHdd('" & hdd_id.ClientID & "');popup_ventanaNuevo('" & Me.a_str_tabla.Replace(".", "_") & "','','','','" & p_str_parametros & "&nx=" & Me.ClientID.Replace("/", "_") & "');return false;"
            imb_nuevoDRP.OnClientClick = "establecerHdd('" & hdd_id.ClientID & "');popup_ventanaNuevo('" & Me.a_str_tabla.Replace(".", "_") & "','','','','" & p_str_parametros & "&nx=" & Me.ClientID.Replace("/", "_") & "');return false;"
            ViewState("a_str_parametros") = p_str_parametros
        End Set
    End Property

    ''' <summary>
    ''' Maps straight onto the drop-down's AutoPostBack, so the drop-down's own state keeps the
    ''' value rather than a separate view state key.
    ''' </summary>
    Public Overrides Property a_bol_postBack() As Boolean
        Get
            Return Me.drpListado.AutoPostBack
        End Get
        Set(ByVal p_bln_valor As Boolean)
            Me.drpListado.AutoPostBack = p_bln_valor
        End Set
    End Property
    ''' <summary>
    ''' Attaches the help bubble to whichever input the current mode uses, so it should be set after
    ''' s_enlazar has chosen the mode. Clearing the text blanks only the onclick and onfocus
    ''' handlers.
    ''' </summary>
    Public Property textoBocadillo() As String
        Get
            Return ViewState("textoBocadillo")
        End Get
        Set(ByVal p_str_texto As String)
            If p_str_texto <> "" Then
                s_establecerToolTipAyuda(p_str_texto)
            Else
                s_quitarToolTipAyuda()
            End If
            ViewState("textoBocadillo") = p_str_texto
        End Set
    End Property
    ''' <summary>
    ''' The stored flag is inverted before it reaches s_habilitarControles. s_enlazar reads it so
    ''' that validators stay off on a disabled control.
    ''' </summary>
    Public Property a_bol_deshabilitar() As Boolean
        Get
            Return ViewState("a_bol_deshabilitar")
        End Get
        Set(ByVal p_bln_valor As Boolean)
            s_habilitarControles(Not p_bln_valor)
            ViewState("a_bol_deshabilitar") = p_bln_valor
        End Set
    End Property
    Public Property a_bln_mostrarNuevoConDrop() As Boolean
        Get
            Return ViewState("a_bln_mostrarNuevoConDrop")
        End Get
        Set(ByVal p_bol_valor As Boolean)
            ViewState("a_bln_mostrarNuevoConDrop") = p_bol_valor
        End Set
    End Property
    ''' <summary>
    ''' The stored value is the requested flag ANDed with the current role's "editar" permission on
    ''' a_str_tabla, so setting True can read back False. The result then decides whether the edit
    ''' scripts are wired.
    ''' </summary>
    Public Property a_bln_habilitaEdicion() As Boolean
        Get
            Return ViewState("a_bln_habilitaEdicion")
        End Get
        Set(ByVal p_bol_valor As Boolean)
            ' The permission check needs a_str_tabla to be set before this property.
            Dim l_sgr_seg As New samm_logica.Seguridad(samm_web.web.f_str_rolActual, samm_web.web.f_dtt_permisos)
            ViewState("a_bln_habilitaEdicion") = p_bol_valor And l_sgr_seg.f_bln_tienePermiso(a_str_tabla, "editar")
            s_scriptParaEdicion(ViewState("a_bln_habilitaEdicion"))
        End Set
    End Property
    ''' <summary>
    ''' Set only by s_controlesRecursivo. s_establecerValorSeleccionado reads it to decide whether
    ''' to fill the path label and whether to look for child records.
    ''' </summary>
    Private Property a_bol_recursivo() As Boolean
        Get
            Return ViewState("a_bol_recursivo")
        End Get
        Set(ByVal value As Boolean)
            ViewState("a_bol_recursivo") = value
        End Set
    End Property
    ''' <summary>
    ''' True makes the tree start from parent 0 instead of the selected record, and lets the tree
    ''' button show even when nothing is selected.
    ''' </summary>
    Public Property a_bol_recursivoTodoelArbol() As Boolean
        Get
            Return ViewState("a_bol_recursivoTodoelArbol")
        End Get
        Set(ByVal value As Boolean)
            ViewState("a_bol_recursivoTodoelArbol") = value
        End Set
    End Property
    ''' <summary>
    ''' Reads and writes the drop-down's onchange attribute directly. s_enlazarPrefijos,
    ''' s_enlazarCargarDatosSolicitante, s_enlazarFechasAuxiliares, s_scriptParaEdicion and
    ''' s_enlazarDropDownPrincipal also replace, append to or remove that same handler, so the order
    ''' in which these are set decides the final script.
    ''' </summary>
    Public Property a_str_onClientDropChange() As String
        Get
            Return IIf(drpListado.Attributes("onchange") Is Nothing, "", drpListado.Attributes("onchange"))
        End Get
        Set(value As String)
            drpListado.Attributes("onchange") = value
        End Set
    End Property
    ''' <summary>
    ''' True turns off hierarchy ordering and the tree even when the table has a parent column.
    ''' </summary>
    Public Property a_bol_omitirRecursividad() As Boolean
        Get
            Return ViewState("a_bol_omitirRecursividad")
        End Get
        Set(ByVal value As Boolean)
            ViewState("a_bol_omitirRecursividad") = value
        End Set
    End Property
    ''' <summary>
    ''' Used when the drop-down's current item is the "no existe" entry: if True, the placeholder is
    ''' selected and the "no existe" item is removed instead of being kept.
    ''' </summary>
    Public Property a_NObol_guardarNoExiste() As Boolean
        Get
            Return ViewState("a_NObol_guardarNoExiste")
        End Get
        Set(ByVal value As Boolean)
            ViewState("a_NObol_guardarNoExiste") = value
        End Set
    End Property
    ''' <summary>
    ''' Client id of a text box that receives the chosen row's prefix. Setting it rebinds the hidden
    ''' prefix list, which needs the drop-down's DataSource from the current request; otherwise the
    ''' change handler is removed.
    ''' </summary>
    Public Property a_str_clientIDTxtPrefijo() As String
        Get
            Return ViewState("a_str_clientIDTxtPrefijo")
        End Get
        Set(ByVal p_str_valor As String)
            ViewState("a_str_clientIDTxtPrefijo") = p_str_valor
            s_enlazarPrefijos()
        End Set
    End Property
    Public Property a_str_clientIDTxtFechaActual() As String
        Get
            Return ViewState("a_str_clientIDTxtFechaActual")
        End Get
        Set(ByVal p_str_valor As String)
            ' Stored only. s_enlazarFechasAuxiliares reads it when a_str_clientIDTxtHoraLimite or
            ' a_int_idEquipoPrioridad is set, so set it before those.
            ViewState("a_str_clientIDTxtFechaActual") = p_str_valor
        End Set
    End Property
    Public Property a_str_clientIDTxtHoraActual() As String
        Get
            Return ViewState("a_str_clientIDTxtHoraActual")
        End Get
        Set(ByVal p_str_valor As String)
            ' A non-empty value makes s_enlazarFechasAuxiliares use the response-time variant
            ' instead of precomputed deadlines.
            ViewState("a_str_clientIDTxtHoraActual") = p_str_valor
        End Set
    End Property
    Public Property a_str_clientIDTxtFechaLimite() As String
        Get
            Return ViewState("a_str_clientIDTxtFechaLimite")
        End Get
        Set(ByVal p_str_valor As String)
            ViewState("a_str_clientIDTxtFechaLimite") = p_str_valor
        End Set
    End Property
    ''' <summary>
    ''' Setting this triggers the deadline wiring, so the current-date, current-time and limit-date
    ''' ids should already be set. An empty value removes the change handler.
    ''' </summary>
    Public Property a_str_clientIDTxtHoraLimite() As String
        Get
            Return ViewState("a_str_clientIDTxtHoraLimite")
        End Get
        Set(ByVal p_str_valor As String)
            ViewState("a_str_clientIDTxtHoraLimite") = p_str_valor
            s_enlazarFechasAuxiliares()
        End Set
    End Property
    ''' <summary>
    ''' Equipment id passed to the deadline calculation and to the client functions. Setting it also
    ''' rebuilds the deadline wiring.
    ''' </summary>
    Public Property a_int_idEquipoPrioridad() As Integer
        Get
            Return ViewState("a_int_idEquipoPrioridad")
        End Get
        Set(ByVal p_int_valor As Integer)
            ViewState("a_int_idEquipoPrioridad") = p_int_valor
            s_enlazarFechasAuxiliares()
        End Set
    End Property

    ''' <summary>
    ''' ClientID of whichever input the current mode shows, for other controls' scripts to
    ''' reference.
    ''' </summary>
    Public ReadOnly Property a_str_clientID() As String
        Get
            If Me.drpListado.Visible Then
                Return Me.drpListado.ClientID
            Else
                Return txt_busqueda.ClientID
            End If
        End Get
    End Property
    ''' <summary>
    ''' ClientID of the validator that matches the visible input.
    ''' </summary>
    Public ReadOnly Property a_str_ClienteIDValidador() As String
        Get
            If Me.drpListado.Visible Then
                Return rfvListado.ClientID
            Else
                Return rfv_buscado.ClientID
            End If
        End Get
    End Property
    ''' <summary>
    ''' Comma-separated columns that f_str_modificaTextoDrop joins into each drop-down item's text.
    ''' </summary>
    Public Property a_str_camposDrop() As String
        Get
            Return ViewState("a_str_camposDrop")
        End Get
        Set(ByVal value As String)
            ViewState("a_str_camposDrop") = value
        End Set
    End Property
    ''' <summary>
    ''' Any non-empty value wires the client call that loads requester data when the drop-down
    ''' changes. An empty value removes the handler.
    ''' </summary>
    Public Property a_str_cargarDatosSolicitante() As String
        Get
            Return ViewState("a_str_cargarDatosSolicitante")
        End Get
        Set(ByVal p_str_valor As String)
            ViewState("a_str_cargarDatosSolicitante") = p_str_valor
            s_enlazarCargarDatosSolicitante()
        End Set
    End Property
#End Region

#Region "Eventos"
    Protected Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Init
        ' Loads the res_metadata resources from the App_GlobalResources assembly once per request.
        m_rsm_recursos = New System.Resources.ResourceManager("Resources.res_metadata", System.Reflection.Assembly.Load("App_GlobalResources"))
    End Sub

    ''' <summary>
    ''' Client scripts are rebuilt on every request because they embed child ClientIDs. Data is
    ''' bound only on the first request and only when visible; postbacks rely on view state. The
    ''' version query string on the script include changes the URL whenever the application version
    ''' changes.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        s_inicializarcontroles()

        If Not IsPostBack Then
            ScriptManager.RegisterClientScriptInclude(Page, GetType(System.Web.UI.Page), "busquedaAvanzada", "../../js/Interfaz/busquedaAvanzada.js?" & samm_logica.Aplicacion.f_str_version)

            If Me.Visible Then
                s_enlazar()
            End If
        End If

        ' While the popup is open, its position is restored from the hidden fields or from the
        ' master page's shared popup list.
        If Me.tbl_popup.Visible Then
            s_establecerValoresTabla()
        End If
    End Sub

    ''' <summary>
    ''' Acts only when the drop-down itself caused the postback. SelectedIndexChanged can also be
    ''' raised when another control posts back after the selection changed on the client. An empty
    ''' value is accepted as -1.
    ''' </summary>
    Protected Sub drpListado_SelectedIndexChanged(sender As Object, e As EventArgs) Handles drpListado.SelectedIndexChanged
        If Page.Request.Form("__EVENTTARGET") = drpListado.UniqueID Then
            s_aceptar(IIf(drpListado.SelectedValue = "", -1, drpListado.SelectedValue))

            If m_str_focoPopup <> "" Then
                ScriptManager.RegisterClientScriptBlock(Me, Me.GetType, "FocusScript" & Me.ClientID, m_str_focoPopup, True)
            ElseIf Me.tbl_popup.Visible Then
                Me.drpListado.Focus()
            End If
        End If

    End Sub

    ''' <summary>
    ''' Tries the search text in successive criteria rows. For example, with three grid rows and
    ''' text "abc" matching nothing: the first pass fills the grid and searches; position 2 moves
    ''' "abc" from row 0 to row 1 and searches; position 3 moves it to row 2; position 4 exceeds the
    ''' row count, so the text goes back to row 0, the last row is cleared and the results are
    ''' emptied. A single match accepts and ends the loop.
    ''' </summary>
    Protected Sub imb_busqueda_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles imb_busqueda.Click
        Dim l_bol_ciclo As Boolean

        Me.s_mostrarpopup()
        Me.tbl_grilla.Visible = True
        Me.tbl_arbol.Visible = False

        l_bol_ciclo = True

        While l_bol_ciclo
            Me.s_mostrarBusqueda(True)
            ' True only when the search returned no rows, which is the signal to try the next
            ' criteria row.
            l_bol_ciclo = Me.f_bln_buscar
            m_int_posicionBusquedaGrilla = m_int_posicionBusquedaGrilla + 1

            If m_int_posicionBusquedaGrilla > Me.grd_buscar.Rows.Count And l_bol_ciclo Then

                l_bol_ciclo = False

                CType(Me.grd_buscar.Rows(0).FindControl("txt_buscar"), TextBox).Text = CType(Me.grd_buscar.Rows(Me.grd_buscar.Rows.Count - 1).FindControl("txt_buscar"), TextBox).Text
                CType(Me.grd_buscar.Rows(Me.grd_buscar.Rows.Count - 1).FindControl("txt_buscar"), TextBox).Text = ""
                Me.grilla.s_enlazar(New DataTable, False)

            End If
        End While

        ' The popup is still open unless a single match was accepted. On the new-record form it is
        ' maximised, and the search drop-downs are refilled from the result table.
        If Me.tbl_popup.Visible Then
            If Me.Request.Url.PathAndQuery.Contains("/formNuevo.aspx") Then
                ScriptManager.RegisterStartupScript(Me, Me.GetType, "maximiza", "s_maximizar()", True)
            End If

            s_enlazarDropBuscar(Me.grilla.f_dtt_tabla, Me.grd_buscar)
        End If

    End Sub

    ''' <summary>
    ''' Runs the popup search with the criteria as typed. An empty result clears the grid. Focus is
    ''' put back on the search button through a deferred script.
    ''' </summary>
    Protected Sub imb_buscar_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles imb_buscar.Click
        Dim l_bol_buscar As Boolean

        l_bol_buscar = f_bln_buscar()

        If l_bol_buscar Then
            Me.grilla.s_enlazar(New DataTable, False)
        End If

        Dim l_str_script As String
        l_str_script = "window.setTimeout('focoImb_buscar()', 0);" & _
        "function focoImb_buscar(){try {document.getElementById('" & Me.imb_buscar.ClientID & "').focus();} catch (ex) {}}"

        ScriptManager.RegisterStartupScript(Me, Me.GetType, "FocusScript" & Me.ClientID, l_str_script, True)

    End Sub

    Protected Sub grilla_Seleccionar(ByVal sender As Object, ByVal e As System.EventArgs) Handles grilla.Seleccionar
        ' Takes the grid's selected id and sends it through the common acceptance path.
        s_aceptar(Me.grilla.a_int_valorSeleccionado)
    End Sub

    Protected Sub imb_busquedaArbol_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles imb_busquedaArbol.Click

        ' The record tree is rooted at the selected record, so without one it opens only in
        ' whole-tree mode.
        If Me.a_bol_recursivoTodoelArbol Or Me.ValorSeleccionado > 0 Then
            Me.tbl_grilla.Visible = False
            Me.tbl_arbol.Visible = True
            s_mostrarpopup()

            s_enlazarArbol()
        End If

    End Sub

#End Region

#Region "Sub y Funciones"
    ''' <summary>
    ''' Rebuilds the client click scripts that embed this control's ClientID and table name.
    ''' </summary>
    Sub s_inicializarcontroles()
        If Me.a_str_parametros <> "" Then
            imb_nuevo.OnClientClick = "establecerHdd('" & hdd_id.ClientID & "');popup_ventanaNuevo('" & Me.a_str_tabla.Replace(".", "_") & "','','','','&" & Me.a_str_parametros & "&nx=" & Me.ClientID & "');return false;"
            imb_nuevoDRP.OnClientClick = "establecerHdd('" & hdd_id.ClientID & "');popup_ventanaNuevo('" & Me.a_str_tabla.Replace(".", "_") & "','','','','&" & Me.a_str_parametros & "&nx=" & Me.ClientID & "');return false;"
        Else
            imb_nuevo.OnClientClick = "establecerHdd('" & hdd_id.ClientID & "');popup_ventanaNuevo('" & Me.a_str_tabla.Replace(".", "_") & "','','','','&nx=" & Me.ClientID & "');return false;"
            imb_nuevoDRP.OnClientClick = "establecerHdd('" & hdd_id.ClientID & "');popup_ventanaNuevo('" & Me.a_str_tabla.Replace(".", "_") & "','','','','&nx=" & Me.ClientID & "');return false;"
        End If

        ' Dragging the title bar moves the popup on the client.
        Me.tr_barratitulo.Attributes("onmousedown") = "javascript:dragStart(event, '" & Me.tbl_popup.ClientID & "')"

        ' Saves the page scroll position as "x|y" in a hidden field before the search posts back.
        imb_busqueda.OnClientClick = "javascript: MM_findObj('" + hddPosicionScroll.ClientID + "').value=getXTotal()+'|'+getYTotal();"

        imb_edita.OnClientClick = "return false;"

        ' Runs only while the close button has no client click yet. It wires the close button and
        ' the Esc shortcut to cerrarPop and declares the pCerrado<id> flag, with dots and slashes
        ' in the id turned into underscores so the name is a valid script identifier.
        If Me.btiCerrar.OnClientClick = "" Then
            Me.btiCerrar.OnClientClick = "javascript:pCerrado" & Me.ClientID.Replace(".", "_").Replace("/", "_") & "=cerrarPop('" & Me.divModal_bus.ClientID & "','" & Me.tbl_popup.ClientID & "','" & Me.hdd_estadoPop.ClientID & "',pCerrado" & Me.ClientID.Replace(".", "_").Replace("/", "_") & ");return false;"
            ScriptManager.RegisterStartupScript(Page, Me.Page.GetType, "cp" & ClientID.Replace(".", "_").Replace("/", "_"), "shortcut.add('esc',function() {pCerrado" & Me.ClientID.Replace(".", "_").Replace("/", "_") & "=cerrarPop('" & Me.divModal_bus.ClientID & "','" & Me.tbl_popup.ClientID & "','" & Me.hdd_estadoPop.ClientID & "',pCerrado" & Me.ClientID.Replace(".", "_").Replace("/", "_") & ");});", True)
            ScriptManager.RegisterStartupScript(Page, Me.Page.GetType, "cb1" & Me.ClientID.Replace("/", "_").Replace(".", "_"), "var pCerrado" & Me.ClientID.Replace("/", "_").Replace(".", "_") & "=true;", True)
        End If

        imb_busqueda.Attributes.Add("onkeypress", "javascript:eventoClick()")
    End Sub

    ''' <summary>
    ''' "" for a required control and "0" for an optional one. This is the placeholder value that
    ''' a_bln_obligatorio keeps on the list.
    ''' </summary>
    Private Function f_str_valorSeleccione() As String
        If Me.a_bln_obligatorio Then
            Return ""
        Else
            Return "0"
        End If
    End Function

    ''' <summary>
    ''' Counts the records that pass the filters and chooses the mode. Above the maximum it switches
    ''' to popup mode; otherwise it rebuilds the drop-down. The validator block after that decides
    ''' the final validator state, so a validator ends up enabled only for the visible input of a
    ''' required, enabled control.
    ''' </summary>
    Public Overrides Sub s_enlazar()
        Dim l_str_filtros As String
        Dim l_int_numRegistros As Integer
        Dim l_str_camposMostrar As String

        l_str_filtros = f_str_evaluaFiltros("")
        m_bol_esEquipoVisitaContrato = f_str_verificarFiltroContratoVisita(l_str_filtros)
        l_int_numRegistros = samm_web.web.f_int_numRegistros(Me.a_str_tabla, l_str_filtros)

        If l_int_numRegistros > samm_web.web.f_int_maximosRegistrosEnBusquedaAvanzada Then
            Me.a_bol_muchosRegistros = True

            Me.grilla.a_bln_mostrarSeleccionador = True

            Me.s_mostrarBusqueda(True)
            s_controlesRecursivo()
            Me.rfv_buscado.Enabled = Me.a_bln_obligatorio
            Me.rfvListado.Visible = False
        Else
            'Esto lo hago porque existe la posibilidad de querer dejar de hacer busqueda avanzada por DropDownlist y volver hacerlo por muchos registros
            s_enlazarDropDownPrincipal()
        End If

        Me.rfv_buscado.Enabled = False
        Me.rfvListado.Enabled = False

        Me.rfv_buscado.Visible = False
        Me.rfvListado.Visible = False

        Me.rfv_buscado.ValidationGroup = ""
        Me.rfvListado.ValidationGroup = ""

        If Me.a_bln_obligatorio And Not Me.a_bol_deshabilitar Then

            If Me.txt_buscado.Visible Then
                Me.rfv_buscado.Enabled = True
                Me.rfv_buscado.Visible = True
                Me.rfv_buscado.ValidationGroup = Me.a_str_grupoValidacion
            End If

            If Me.drpListado.Visible Then
                Me.rfvListado.Enabled = True
                Me.rfvListado.Visible = True
                Me.rfvListado.ValidationGroup = Me.a_str_grupoValidacion
            End If
        End If

        l_str_camposMostrar = f_str_camposMostrar()

        ' For catalog tables, if the role lacks the "verValores" permission on "doc_documento.ot",
        ' the price column is removed from the grid columns. For "cat_catalogo.equipo" the column
        ' name becomes "cat_catalogo_equipo_precioVenta". The removal matches only when ", " comes
        ' directly before it.
        If Me.a_str_tabla.StartsWith("cat_catalogo") Then
            Dim l_seg_seguridad As New samm_logica.Seguridad(samm_web.web.f_str_rolActual, samm_web.web.f_dtt_permisos())
            Dim l_str_tablaPermisos As String

            l_str_tablaPermisos = Me.a_str_tabla

            If Not l_seg_seguridad.f_bol_tienePermisoCatalogo(l_seg_seguridad.a_int_idPerfil, "doc_documento.ot", "verValores") Then

                If Me.a_str_tabla = "cat_catalogo" Then
                    If l_str_camposMostrar.Contains("precioVenta") Then
                        l_str_camposMostrar = l_str_camposMostrar.Replace(", precioVenta", "")
                        Me.a_str_camposGrilla = l_str_camposMostrar
                    End If
                Else
                    l_str_tablaPermisos = l_str_tablaPermisos.Replace(".", "_")

                    If l_str_camposMostrar.Contains(l_str_tablaPermisos & "_precioVenta") Then
                        l_str_camposMostrar = l_str_camposMostrar.Replace(", " & l_str_tablaPermisos & "_precioVenta", "")
                        Me.a_str_camposGrilla = l_str_camposMostrar
                    End If

                End If


            End If

        End If

        ' Pressing Enter in the text box triggers the search button's client click.
        txt_busqueda.Attributes.Add("onkeypress", "s_asignaEventoEnterBUS(event,'" & imb_busqueda.ClientID & "');")

        ' Registers the client function that posts back through lnk_nuevoDrp.
        s_scriptPostBack()

    End Sub

    ''' <summary>
    ''' When a_str_camposDrop is set, re-queries id, those columns and the recursive column, sorted
    ''' by the search field, and overwrites p_str_campo with the non-id values joined by commas. For
    ''' example, codigo "A1" and nombre "Pump" become "A1,Pump". Rows are paired by position and
    ''' changed only when the ids match, so reordered or inserted rows keep their text. The column
    ''' name is returned unchanged for use as DataTextField.
    ''' </summary>
    Public Function f_str_modificaTextoDrop(ByRef p_dtt_final As DataTable, ByVal p_str_campo As String) As String
        Dim l_str_filtros As String

        l_str_filtros = f_str_evaluaFiltros("")

        m_bol_esEquipoVisitaContrato = f_str_verificarFiltroContratoVisita(l_str_filtros)

        If Me.a_str_camposDrop <> "" Then
            Dim l_dtv_dataView As DataView
            Dim l_dtt_tabla As DataTable
            Dim l_str_valor As String
            Dim l_int_registro As Integer

            l_dtv_dataView = New DataView(Aplicacion.f_dtt_datosXtabla(Me.a_str_tabla, l_str_filtros, "id," & _
                                                               Me.a_str_camposDrop & _
                                                               Me.f_str_campoRecursivo(True), _
                                                                samm_web.web.f_str_empresaActual), _
                                                                        "", "[" & Me.f_str_campoBusqueda & "]", _
                                                                        DataViewRowState.CurrentRows)
            l_dtt_tabla = l_dtv_dataView.ToTable

            For l_int_registro = 0 To l_dtt_tabla.Rows.Count - 1
                l_str_valor = ""
                If l_int_registro < p_dtt_final.Rows.Count And l_int_registro < l_dtt_tabla.Rows.Count Then
                    If l_dtt_tabla.Rows(l_int_registro)("id") = p_dtt_final.Rows(l_int_registro)("id") Then
                        For Each l_dcl_columna As DataColumn In l_dtt_tabla.Columns
                            If l_dcl_columna.ColumnName <> "id" Then
                                l_str_valor &= CType((l_dtt_tabla.Rows(l_int_registro)(l_dcl_columna.ColumnName) & ","), Object)
                            End If
                        Next

                        If l_str_valor.EndsWith(",") Then l_str_valor = l_str_valor.Remove(l_str_valor.Length - 1, 1)

                        p_dtt_final.Rows(l_int_registro)(p_str_campo) = l_str_valor
                    End If
                End If
            Next

        End If

        Return p_str_campo
    End Function

    ''' <summary>
    ''' Builds the drop-down from id, the search field and the recursive column, sorted by the
    ''' search field. The steps are: copy the rows into a table with integer text columns made into
    ''' strings, reorder them by hierarchy, keep the current selection visible even if it is now
    ''' filtered out, then bind and add the placeholder and "no existe" items.
    ''' </summary>
    Private Sub s_enlazarDropDownPrincipal()
        drpListado.Dispose()

        Dim l_dtv_final As DataView
        Dim l_dtt_final As DataTable
        Dim l_str_filtros As String

        l_str_filtros = f_str_evaluaFiltros("")
        m_bol_esEquipoVisitaContrato = f_str_verificarFiltroContratoVisita(l_str_filtros)

        l_dtv_final = New DataView(Aplicacion.f_dtt_datosXtabla(Me.a_str_tabla, l_str_filtros, _
                                                                    "id,[" & f_str_campoBusqueda() & _
                                                                    "]" & _
                                                                    Me.f_str_campoRecursivo(True), _
                                                                samm_web.web.f_str_empresaActual), _
                                                                        "", "[" & Me.f_str_campoBusqueda & "]", _
                                                                        DataViewRowState.CurrentRows)

        l_dtt_final = New DataTable
        Dim l_dcl_columnas As DataColumn
        Dim l_drw_filas As DataRow
        Dim l_dcl_valor As DataColumn
        Dim l_str_campoBusquedaDatatype As String
        Dim l_drw_noEsta As DataRow
        Dim l_bol_esMod As Boolean
        Dim l_int_ListRemove As Integer
        Dim l_str_val As String


        'aca hago esto para saber con mamgoria si se completaron datos con casillas en blanco. Si es una int, deberia ser._
        For Each l_dcl_columnas In l_dtv_final.ToTable.Columns
            ' Non-id integer columns become strings so that they can hold the text labels added
            ' below. The id column keeps its type so that Select("id=...") keeps working.
            If l_dcl_columnas.ColumnName <> "id" And l_dcl_columnas.DataType.ToString() = GetType(Integer).ToString Then
                l_dtt_final.Columns.Add(l_dcl_columnas.ColumnName, GetType(String))
            Else
                l_dtt_final.Columns.Add(l_dcl_columnas.ColumnName, l_dcl_columnas.DataType)
            End If
        Next

        For Each l_drw_filas In l_dtv_final.ToTable.Rows
            l_dtt_final.Rows.Add(l_dtt_final.NewRow)
            For Each l_dcl_valor In l_dtv_final.ToTable.Columns
                If l_dcl_valor.ColumnName <> "id" Then
                    l_dtt_final.Rows(l_dtt_final.Rows.Count - 1)(l_dcl_valor.ColumnName) = CType(l_drw_filas(l_dcl_valor.ColumnName), String)
                Else
                    l_dtt_final.Rows(l_dtt_final.Rows.Count - 1)(l_dcl_valor.ColumnName) = l_drw_filas(l_dcl_valor.ColumnName)
                End If
            Next
        Next
        ' The mode flag must be False before s_controlesRecursivo and f_dtt_esRecursivo run,
        ' because both read it, and the reordering applies only in drop-down mode.
        Me.a_bol_muchosRegistros = False
        s_controlesRecursivo()
        l_dtt_final = f_dtt_esRecursivo(l_dtt_final)
        Me.s_mostrarBusqueda(True)

        With Me.drpListado
            ' These are string comparisons. "5" passes, while "", "0" and "-1" do not, so only a
            ' real current selection is checked against the new rows.
            If .SelectedValue > "0" Then 'si el valor no pertenece a seleccione
                If l_dtt_final.Select("id=" & .SelectedValue).Length = 0 Then 'se busca el valor seleccionado en el datasource

                    l_drw_noEsta = l_dtt_final.NewRow()
                    l_drw_noEsta("id") = .SelectedValue

                    If l_dtt_final.Columns(f_str_campoBusqueda).DataType.Name = "Int32" Then
                        l_drw_noEsta(f_str_campoBusqueda) = System.DBNull.Value
                    Else

                        l_bol_esMod = False
                        ' Looks up the stored text of a selection the filters no longer return. It
                        ' is labelled "modificado" or "eliminado" depending on the flag this call
                        ' sets, so the user still sees what is selected.
                        l_str_val = Aplicacion.f_str_campoxRegistro(CType(l_drw_noEsta("id"), Integer), Me.a_str_tabla, Me.f_str_campoBusqueda, l_bol_esMod)
                        If l_bol_esMod Then
                            l_drw_noEsta(f_str_campoBusqueda) = samm_web.web.f_str_textoDesdeArchivoRecurso("res_controles", "modificado") & " " & l_str_val
                        Else
                            l_drw_noEsta(f_str_campoBusqueda) = samm_web.web.f_str_textoDesdeArchivoRecurso("res_controles", "eliminado") & " " & l_str_val
                        End If

                    End If

                    l_dtt_final.Rows.Add(l_drw_noEsta)
                End If
            End If

            l_str_campoBusquedaDatatype = f_str_modificaTextoDrop(l_dtt_final, f_str_campoBusqueda)
            .DataSource = l_dtt_final
            .DataTextField = l_str_campoBusquedaDatatype
            .DataValueField = "id"
            .AutoPostBack = Me.a_bol_postBack

            ' When a value is already selected, the list is bound and the placeholder added. A
            ' selection of 0 gets its placeholder as a data row before the bind, so it is not
            ' inserted again after it.
            If l_dtt_final.Rows.Count > 0 Then
                If .SelectedValue <> "" Then
                    If .SelectedValue = 0 Then
                        Dim l_dtw_filaSeleccione As DataRow = l_dtt_final.NewRow
                        l_dtw_filaSeleccione("id") = .SelectedValue
                        l_dtw_filaSeleccione(f_str_campoBusqueda) = Resources.res_controles.seleccione
                        l_dtt_final.Rows.InsertAt(l_dtw_filaSeleccione, 0)
                        .SelectedValue = "0"
                    End If

                    l_str_val = .SelectedValue
                    .DataBind()

                    l_int_ListRemove = -1

                    ' SelectedIndex is read before the placeholder goes in at index 0, so the
                    ' stored index ends up one above the original item. The later removal
                    ' therefore checks that index first and then the last item.
                    If .SelectedItem.Text = Resources.res_controles.noExiste And Me.a_NObol_guardarNoExiste Then
                        If l_str_val > "0" Then
                            l_int_ListRemove = .SelectedIndex
                            .Items.Insert(0, New System.Web.UI.WebControls.ListItem(Resources.res_controles.seleccione, ""))
                            l_str_val = ""
                        End If
                    Else
                        If l_str_val > "0" Then
                            .Items.Insert(0, New System.Web.UI.WebControls.ListItem(Resources.res_controles.seleccione, f_str_valorSeleccione()))
                        End If
                    End If

                    'hago esto para agregar en el no existe en caso de ser necesario. No uso el _
                    'insert de arriba porque si se crea el DT con el drp generado, es difcil de leer
                    If l_str_val > "0" And .Items.FindByValue(l_str_val) Is Nothing Then
                        .Items.Add(New System.Web.UI.WebControls.ListItem(Resources.res_controles.noExiste, l_str_val))

                    End If

                    .SelectedValue = l_str_val

                    If l_int_ListRemove <> -1 Then
                        If .Items(l_int_ListRemove).Text = Resources.res_controles.noExiste Then
                            .Items.RemoveAt(l_int_ListRemove)
                        ElseIf .Items(.Items.Count - 1).Text = Resources.res_controles.noExiste Then
                            .Items.RemoveAt(.Items.Count - 1)
                        End If
                    End If

                Else
                    ' With no selection, the list is emptied and rebound, then the placeholder is
                    ' put first.
                    .ClearSelection()
                    .Items.Clear()
                    .SelectedValue = Nothing
                    .DataBind()

                    .Items.Insert(0, New System.Web.UI.WebControls.ListItem(Resources.res_controles.seleccione, f_str_valorSeleccione()))

                End If
            Else
                ' No rows leaves an empty list with no placeholder.
                .Items.Clear()
            End If

            ' Appends a call that copies the selection into hdi_drpselect.
            ' f_int_retornarValorSeleccionado prefers that hidden value, and PreRender hands it to
            ' the page popup.
            If Me.a_str_hidenSeleccionado <> "" Then
                If .Attributes("onchange") IsNot Nothing AndAlso .Attributes("onchange") <> "" Then 'Esto me permite concatenarle funcionalidades
                    .Attributes("onchange") = .Attributes("onchange") & " ; s_asignardrpseleccionado('" & drpListado.ClientID & "','" & hdi_drpselect.ClientID & "','" & Me.a_str_hidenSeleccionado & "');"
                Else
                    .Attributes("onchange") = "javascript:s_asignardrpseleccionado('" & drpListado.ClientID & "','" & hdi_drpselect.ClientID & "','" & Me.a_str_hidenSeleccionado & "');"

                End If
            End If

        End With

        Me.rfvListado.Enabled = Me.a_bln_obligatorio
        Me.rfv_buscado.Visible = False

    End Sub

    ''' <summary>
    ''' Binds a hidden list with the same rows but the "prefijo" column as text, so the client
    ''' handler can look up the chosen id's prefix. The DataSource is not kept across postbacks, so
    ''' this works only after a bind in the same request. It replaces any existing change handler.
    ''' </summary>
    Private Sub s_enlazarPrefijos()

        If Me.a_str_clientIDTxtPrefijo = "" Then
            Me.drpListado.Attributes.Remove("onChange")
            Exit Sub
        End If

        If Not Me.drpListado.DataSource Is Nothing Then
            drp_aux.Visible = True
            drp_aux.DataSource = Me.drpListado.DataSource
            drp_aux.DataTextField = "prefijo"
            drp_aux.DataValueField = "id"
            drp_aux.DataBind()

            Me.drpListado.Attributes("onChange") = "javascript:" & _
                                                    "establecerPrefijo('" & _
                                                    Me.drpListado.ClientID & "','" & _
                                                    Me.drp_aux.ClientID & "','" & _
                                                    Me.a_str_clientIDTxtPrefijo & _
                                                    "');return false;"
        Else
            Me.drpListado.Attributes.Remove("onChange")
        End If
    End Sub

    ''' <summary>
    ''' Puts the requester-data call at the front of the change handler. A handler that starts with
    ''' "javascript:" loses those 11 characters and is kept after the new call; for example
    ''' "javascript:foo();" becomes "javascript:cargarDatosSolicitante(...);foo();". Any other
    ''' handler is replaced.
    ''' </summary>
    Private Sub s_enlazarCargarDatosSolicitante()

        If Me.a_str_cargarDatosSolicitante = "" Then
            Me.drpListado.Attributes.Remove("onChange")
            Exit Sub
        End If

        If Not Me.drpListado.DataSource Is Nothing Then
            If Me.drpListado.Attributes("onChange") IsNot Nothing AndAlso Me.drpListado.Attributes("onChange").StartsWith("javascript:") Then
                Me.drpListado.Attributes("onChange") = Me.drpListado.Attributes("onChange").Substring(11, Me.drpListado.Attributes("onChange").Length - 11)
                Me.drpListado.Attributes("onChange") = "javascript:cargarDatosSolicitante('0','" & _
                                                Me.drpListado.ClientID & "','" & samm_web.web.f_int_usuarioActual & "','" & samm_web.web.f_str_empresaActual & "');" & _
                                                Me.drpListado.Attributes("onChange")
            Else
                Me.drpListado.Attributes("onChange") = "javascript:cargarDatosSolicitante('0','" & _
                                                    Me.drpListado.ClientID & "','" & samm_web.web.f_int_usuarioActual & "','" & samm_web.web.f_str_empresaActual & "');return false;"
            End If
        Else
            Me.drpListado.Attributes.Remove("onChange")
        End If
    End Sub

    ''' <summary>
    ''' Two variants. If a current-time text box id is set, a hidden list carries each priority's
    ''' response time and the client computes the deadline. Otherwise deadlines are computed on the
    ''' server now and split into hidden date and time lists. An existing handler has the call
    ''' appended to it instead of being replaced.
    ''' </summary>
    Private Sub s_enlazarFechasAuxiliares()
        If Me.a_str_clientIDTxtHoraLimite = "" Then
            Me.drpListado.Attributes.Remove("onChange")
            Exit Sub
        End If

        If Not Me.drpListado.DataSource Is Nothing Then

            'Este if se hace para saber si la tabla tiene fechas automaticas o si tiene que tomar el tiempomenoage de documento o lo que se haya pasado
            If Me.a_str_clientIDTxtHoraActual <> "" Then

                Me.drp_auxHora.Visible = True
                Me.drp_auxHora.DataSource = f_dtt_tiempoRespuestaPrioridad(Me.drpListado.DataSource)
                Me.drp_auxHora.DataTextField = "tiempoRespuesta"
                Me.drp_auxHora.DataValueField = "id"
                Me.drp_auxHora.DataBind()

                If Me.drpListado.Attributes("onchange") IsNot Nothing AndAlso Me.drpListado.Attributes("onchange") <> "" Then
                    Me.drpListado.Attributes("onChange") = Me.drpListado.Attributes("onChange") & "establecerFechaLimiteFechaActual('" & _
                                                            Me.drpListado.ClientID & "','" & _
                                                            Me.drp_auxHora.ClientID & "','" & _
                                                            Me.a_str_clientIDTxtFechaActual & "','" & _
                                                            Me.a_str_clientIDTxtHoraActual & "','" & _
                                                            Me.a_str_clientIDTxtFechaLimite & "','" & _
                                                            Me.a_str_clientIDTxtHoraLimite & "'," & _
                                                            Me.a_int_idEquipoPrioridad & ");return false;"
                Else
                    Me.drpListado.Attributes("onChange") = "javascript:establecerFechaLimiteFechaActual('" & _
                                                            Me.drpListado.ClientID & "','" & _
                                                            Me.drp_auxHora.ClientID & "','" & _
                                                            Me.a_str_clientIDTxtFechaActual & "','" & _
                                                            Me.a_str_clientIDTxtHoraActual & "','" & _
                                                            Me.a_str_clientIDTxtFechaLimite & "','" & _
                                                            Me.a_str_clientIDTxtHoraLimite & "'," & _
                                                            Me.a_int_idEquipoPrioridad & ");return false;"
                End If
            Else

                Me.drp_auxFecha.Visible = True
                Me.drp_auxFecha.DataSource = f_dtt_fechasPrioridad(Me.drpListado.DataSource)
                Me.drp_auxFecha.DataTextField = "fechaLimite"
                Me.drp_auxFecha.DataValueField = "id"
                Me.drp_auxFecha.DataBind()

                Me.drp_auxHora.Visible = True
                Me.drp_auxHora.DataSource = Me.drp_auxFecha.DataSource
                Me.drp_auxHora.DataTextField = "horaLimite"
                Me.drp_auxHora.DataValueField = "id"
                Me.drp_auxHora.DataBind()

                If Me.drpListado.Attributes("onchange") IsNot Nothing AndAlso Me.drpListado.Attributes("onchange") <> "" Then
                    Me.drpListado.Attributes("onChange") = Me.drpListado.Attributes("onChange") & "establecerFechaLimite('" & _
                                                            Me.drpListado.ClientID & "','" & _
                                                            Me.drp_auxFecha.ClientID & "','" & _
                                                            Me.drp_auxHora.ClientID & "','" & _
                                                            Me.a_str_clientIDTxtFechaLimite & "','" & _
                                                            Me.a_str_clientIDTxtHoraLimite & "'," & _
                                                            Me.a_int_idEquipoPrioridad & ");return false;"
                Else
                    Me.drpListado.Attributes("onChange") = "javascript:establecerFechaLimite('" & _
                                                            Me.drpListado.ClientID & "','" & _
                                                            Me.drp_auxFecha.ClientID & "','" & _
                                                            Me.drp_auxHora.ClientID & "','" & _
                                                            Me.a_str_clientIDTxtFechaLimite & "','" & _
                                                            Me.a_str_clientIDTxtHoraLimite & "'," & _
                                                            Me.a_int_idEquipoPrioridad & ");return false;"
                End If
            End If
        Else
            Me.drpListado.Attributes.Remove("onChange")
        End If
    End Sub

    ''' <summary>
    ''' Changes the passed table in place, so the drop-down's own data source gains the two columns.
    ''' Each priority id gets a deadline from now for equipment a_int_idEquipoPrioridad. The time is
    ''' formatted first, because the next line replaces fechaLimite with a date-only string.
    ''' </summary>
    Private Function f_dtt_fechasPrioridad(ByVal p_dtt As DataTable) As DataTable
        'Se completa el p_dtt con los valores de fecha y hora dependiendo de la prioridad

        If Not p_dtt.Columns.Contains("fechaLimite") Then
            p_dtt.Columns.Add(New DataColumn("fechaLimite", GetType(String)))
        End If

        If Not p_dtt.Columns.Contains("horaLimite") Then
            p_dtt.Columns.Add(New DataColumn("horaLimite", GetType(String)))
        End If

        For Each l_drw_registro As DataRow In p_dtt.Rows
            l_drw_registro("fechaLimite") = samm_logica.Documento.f_dat_fechaLimite(l_drw_registro("id"), Now, New capadatos.samm_datos.equ_equipo(Me.a_int_idEquipoPrioridad, -1))
            l_drw_registro("horaLimite") = FormatDateTime(l_drw_registro("fechaLimite"), DateFormat.ShortTime)
            l_drw_registro("fechaLimite") = FormatDateTime(l_drw_registro("fechaLimite"), DateFormat.ShortDate)
        Next

        Return p_dtt
    End Function

    ''' <summary>
    ''' Builds an id list such as "3,5,8" and loads id and tiempoRespuesta for those priorities. An
    ''' empty source returns a new empty table without querying.
    ''' </summary>
    Private Function f_dtt_tiempoRespuestaPrioridad(ByVal p_dtt As DataTable) As DataTable
        Dim l_str_idPrioridad As String

        l_str_idPrioridad = samm_logica.Miscelanea.f_str_campoToComas(p_dtt, "id", ",")

        Dim l_dtt_prioridades As New DataTable
        If Not l_str_idPrioridad = "" Then
            l_dtt_prioridades = capadatos.samm_datos.doc_prioridadDocumento.f_dttdoc_prioridadDocumentos("id in (" & l_str_idPrioridad & ")", "", "id, tiempoRespuesta", samm_web.web.f_str_empresaActual("doc_prioridadDocumentos"))
        End If

        Return l_dtt_prioridades
    End Function

    ''' <summary>
    ''' Shows the fixed text and hides every search input.
    ''' </summary>
    Sub s_enlazarLabel()
        Me.lbl.Text = Me.a_str_texto
        Me.lbl.Visible = True
        Me.s_mostrarBusqueda(False)
    End Sub

    ''' <summary>
    ''' Drops the temporary filter, rebinds, and then clears the selection with -1, which also
    ''' blanks the texts and hides the edit buttons.
    ''' </summary>
    Sub s_limpiar()
        Me.lbl.Visible = False
        Me.a_str_filtroTemporal = ""
        Me.s_enlazar()
        Me.ValorSeleccionado = -1
    End Sub

    ''' <summary>
    ''' True shows the inputs for the current mode and hides the other mode's inputs; False hides
    ''' every search input for label mode.
    ''' </summary>
    Private Sub s_mostrarBusqueda(ByVal p_bol_visible As Boolean)

        If p_bol_visible Then
            If Me.a_bol_muchosRegistros Then
                drpListado.Visible = False
                imb_nuevoDRP.Visible = False
                imb_editaDRP.Visible = False
                Me.rfvListado.Visible = False

                s_mostrarControles()
            Else
                s_ocultarControles()
                drpListado.Visible = True
                imb_nuevoDRP.Visible = Me.a_bln_mostrarNuevoConDrop
                imb_editaDRP.Visible = Me.a_bln_habilitaEdicion
                Me.rfvListado.Visible = True
            End If
        Else

            imb_busqueda.Visible = False
            imb_busquedaArbol.Visible = False
            txt_busqueda.Visible = False
            txt_buscado.Visible = False
            drpListado.Visible = False
            imb_nuevoDRP.Visible = False
            imb_editaDRP.Visible = False
            Me.rfvListado.Visible = False

        End If
    End Sub

    ''' <summary>
    ''' Resets the closed-state hidden field to 0, because PreRender hides the popup when it reads
    ''' 1. The deferred script marks the popup open on the client and positions it using the master
    ''' page's shared popup field and this control's position fields.
    ''' </summary>
    Private Sub s_mostrarpopup()
        Me.hdd_estadoPop.Value = 0
        Me.Session("cerrarPop") = False
        tbl_popup.Visible = True
        tbl_popup.Style("display") = ""
        Me.divModal_bus.Style("display") = ""
        Me.divModal_bus.Visible = True

        ScriptManager.RegisterStartupScript(Me, Me.GetType, "", _
         "function " & _
         "llamaUbicarPop()" & _
         "{try {" & _
         "pCerrado" & Me.ClientID.Replace("/", "_").Replace(".", "_") & "=false; " & _
         "ubicarPop('" & Me.tbl_popup.ClientID & "','" & _
         CType(Me.Page.Master, samm_web.MasterPage).s_clientHiddenPOPUP & "','" & _
         Me.hdd_tbl_posX.ClientID & "','" & _
         Me.hdd_tbl_posY.ClientID & "');" & _
         "} catch (ex) {alert(ex)}}" & _
         "window.setTimeout('llamaUbicarPop()', 0);", True)
    End Sub

    ''' <summary>
    ''' Clearing the stored X/Y makes the next opening recompute the position. PreRender passes
    ''' False so the client close does not steal focus.
    ''' </summary>
    Private Sub s_ocultarpopup(Optional ByVal p_bln_focoLupitaAfuera As Boolean = True)
        tbl_popup.Style("display") = "none"
        tbl_popup.Visible = False
        Me.divModal_bus.Style("display") = "none"
        Me.hdd_tbl_visible.Value = "none"
        Me.hdd_tbl_posX.Value = ""
        Me.hdd_tbl_posY.Value = ""
        Me.divModal_bus.Visible = False


        If p_bln_focoLupitaAfuera Then
            ScriptManager.RegisterStartupScript(Me, Me.GetType, "f_close" & Me.ClientID, " if(  document.getElementById('" & imb_busqueda.ClientID & "') != null) { document.getElementById('" & imb_busqueda.ClientID & "').focus();}", True)
        End If

    End Sub


    ''' <summary>
    ''' Shows the given id in every input. Positive ids always pass the string test against "" or
    ''' "0", because their text starts with a digit from 1 to 9. Ids of zero or below clear the
    ''' texts, the selection and the edit buttons.
    ''' </summary>
    Private Sub s_establecerValorSeleccionado(ByVal p_int_valorseleccionado As Integer)


        txt_busqueda.CssClass = "txt_formulario" & Me.CssClass

        If p_int_valorseleccionado > 0 And CStr(p_int_valorseleccionado) > f_str_valorSeleccione() Then
            Dim l_str_campoBusqueda As String

            l_str_campoBusqueda = Me.f_str_campoBusqueda
            Dim l_dtt_tabla As DataTable = Aplicacion.f_dtt_datosXtabla(Me.a_str_tabla, "id=" & p_int_valorseleccionado, "id,[" & _
                                                       l_str_campoBusqueda & "]", samm_web.web.f_str_empresaActual)

            ' No row means the record no longer matches the table query, so its stored text is
            ' shown with the "eliminado" label.
            If l_dtt_tabla.Rows.Count > 0 Then
                txt_busqueda.Text = l_dtt_tabla.Rows(0)(l_str_campoBusqueda)
                txt_buscado.Text = l_dtt_tabla.Rows(0)(l_str_campoBusqueda)

                txt_busqueda.CssClass = "txt_busSeleccionado"
            Else
                Dim l_str_val As String
                l_str_val = Aplicacion.f_str_campoxRegistro(p_int_valorseleccionado, Me.a_str_tabla, l_str_campoBusqueda)
                txt_busqueda.Text = samm_web.web.f_str_textoDesdeArchivoRecurso("res_controles", "eliminado") & " " & l_str_val
                txt_buscado.Text = samm_web.web.f_str_textoDesdeArchivoRecurso("res_controles", "eliminado") & " " & l_str_val
            End If

            grilla.a_int_valorSeleccionado = p_int_valorseleccionado

            If Me.a_bol_recursivo Then
                lbl_path.Text = f_str_pathNodoSeleccionado()
            Else
                lbl_path.Text = ""
            End If

            ' Adds an item for a selection the list lacks, labelled "modificado" or "eliminado",
            ' so the SelectedValue assignment finds a match.
            If Me.drpListado.Items.FindByValue(p_int_valorseleccionado) Is Nothing Then
                'Esto se pone para que aparezca en el DP no lo usa el arbol eliminaria el modificado
                Dim l_bol_esMod As Boolean, l_str_val As String
                l_bol_esMod = False
                l_str_val = Aplicacion.f_str_campoxRegistro(p_int_valorseleccionado, Me.a_str_tabla, f_str_campoBusqueda, l_bol_esMod)
                If l_bol_esMod Then
                    Me.drpListado.Items.Add(New ListItem(samm_web.web.f_str_textoDesdeArchivoRecurso("res_controles", "modificado") & " " & l_str_val, p_int_valorseleccionado))
                Else
                    Me.drpListado.Items.Add(New ListItem(samm_web.web.f_str_textoDesdeArchivoRecurso("res_controles", "eliminado") & " " & l_str_val, p_int_valorseleccionado))
                End If
            End If

            Me.drpListado.SelectedValue = p_int_valorseleccionado
            hdd_id.Value = p_int_valorseleccionado

            imb_editaDRP.Style("display") = ""
            imb_edita.Style("display") = ""

            imb_editaDRP.OnClientClick = "ejecutarEdicion('" & hdd_id.ClientID & "','" & Me.a_str_tabla.Replace(".", "_") & "','" & Me.ClientID.Replace("/", "_") & "')"
            imb_edita.OnClientClick = "ejecutarEdicion('" & hdd_id.ClientID & "','" & Me.a_str_tabla.Replace(".", "_") & "','" & Me.ClientID.Replace("/", "_") & "')"

            ' In text-box mode on a recursive table, the tree button shows only when the record
            ' has children and fewer than f_int_numeroRegistrosGrilla of them. The parent column
            ' is "id_" plus the table name after its first four characters; for example "gen_zona"
            ' gives "id_zona". With no children, the button keeps its current visibility.
            If txt_busqueda.Visible Then
                If Me.a_bol_recursivo Then
                    l_dtt_tabla = Aplicacion.f_dtt_datosXtabla(Me.a_str_tabla, "id_" & Me.a_str_tabla.Substring(4) & "=" & p_int_valorseleccionado, "id,[" & _
                                                                    l_str_campoBusqueda & "]", samm_web.web.f_str_empresaActual)

                    If l_dtt_tabla.Rows.Count <> 0 Then
                        imb_busquedaArbol.Visible = l_dtt_tabla.Rows.Count < samm_web.web.f_int_numeroRegistrosGrilla
                    End If
                Else
                    imb_busquedaArbol.Visible = False
                End If
            End If
        Else
            imb_editaDRP.Style("display") = "none"
            imb_edita.Style("display") = "none"
            txt_busqueda.Text = ""
            txt_buscado.Text = ""
            drpListado.ClearSelection()
            imb_busquedaArbol.Visible = Me.a_bol_recursivoTodoelArbol
        End If

        ' The final edit scripts depend on the DespliegueCRUDPestana preference. When it is set
        ' and True, editing opens through ejecutarEdicionpestana at the site's forms folder named
        ' by the table prefix; for example "gen_zona" gives ".../forms/gen". Otherwise
        ' ejecutarEdicion runs and "return false" stops the postback.
        If samm_web.web.f_str_leerPreferencia(enu_preferencias.DespliegueCRUDPestana.ToString) <> "" Then
            If Not CType(samm_web.web.f_str_leerPreferencia(enu_preferencias.DespliegueCRUDPestana.ToString), Boolean) = True Then
                imb_editaDRP.OnClientClick = "ejecutarEdicion('" & hdd_id.ClientID & "','" & Me.a_str_tabla.Replace(".", "_") & "','" & Me.ClientID.Replace("/", "_") & "');return false;"
                imb_edita.OnClientClick = "ejecutarEdicion('" & hdd_id.ClientID & "','" & Me.a_str_tabla.Replace(".", "_") & "','" & Me.ClientID.Replace("/", "_") & "');return false;"
            Else
                imb_editaDRP.OnClientClick = "ejecutarEdicionpestana('" & hdd_id.ClientID & "','" & samm_web.web.f_str_sitioWeb & "/" & "forms/" & Me.a_str_tabla.Split("_")(0) & "','" & Me.a_str_tabla & "','" & Me.ClientID.Replace("/", "_") & "')"
                imb_edita.OnClientClick = "ejecutarEdicionpestana('" & hdd_id.ClientID & "','" & samm_web.web.f_str_sitioWeb & "/" & "forms/" & Me.a_str_tabla.Split("_")(0) & "','" & Me.a_str_tabla & "','" & Me.ClientID.Replace("/", "_") & "')"
            End If
        Else
            imb_editaDRP.OnClientClick = "ejecutarEdicion('" & hdd_id.ClientID & "','" & Me.a_str_tabla.Replace(".", "_") & "','" & Me.ClientID.Replace("/", "_") & "');return false;"
            imb_edita.OnClientClick = "ejecutarEdicion('" & hdd_id.ClientID & "','" & Me.a_str_tabla.Replace(".", "_") & "','" & Me.ClientID.Replace("/", "_") & "');return false;"
        End If

    End Sub

    ''' <summary>
    ''' In popup mode, returns the stored view state id, with negatives reported as -1. In drop-down
    ''' mode, the hidden selection wins when it is numeric: first it is refreshed from the page
    ''' popup's "UniqueID|value" entry when that entry names this control. After that, for the
    ''' "_bus" style an optional control treats "0" as no selection; for example, an optional list
    ''' on the placeholder returns -1.
    ''' </summary>
    Private Function f_int_retornarValorSeleccionado() As Integer

        If Me.a_bol_muchosRegistros Then
            Return IIf(ViewState("ValorSeleccionado") >= 0, ViewState("ValorSeleccionado"), -1)
        Else
            If TypeOf Page Is samm_web.FormularioASPX AndAlso CType(Page, samm_web.FormularioASPX).popup IsNot Nothing AndAlso CType(Page, samm_web.FormularioASPX).popup.a_str_valorbus IsNot Nothing Then
                If CType(Page, samm_web.FormularioASPX).popup.a_str_valorbus <> "" And CType(Page, samm_web.FormularioASPX).popup.a_str_valorbus.Split("|")(0) = Me.UniqueID Then
                    Me.hdi_drpselect.Value = CType(Page, samm_web.FormularioASPX).popup.a_str_valorbus.Split("|")(1)
                End If
            End If

            If IsNumeric(Me.hdi_drpselect.Value) Then
                Return Me.hdi_drpselect.Value
            End If

            If Me.CssClass = "_bus" Then
                If Me.a_bln_obligatorio Then
                    Return IIf(Me.drpListado.SelectedValue <> "", Me.drpListado.SelectedValue, -1)
                Else
                    Return IIf(Me.drpListado.SelectedValue <> "0" And Me.drpListado.SelectedValue <> "", Me.drpListado.SelectedValue, -1)
                End If
            ElseIf IsNumeric(Me.hdi_drpselect.Value) Then
                Return Me.hdi_drpselect.Value
            Else
                Return IIf(Me.drpListado.SelectedValue <> "", Me.drpListado.SelectedValue, -1)
            End If


        End If

    End Function


    ''' <summary>
    ''' At position 1, shows the inputs and, in popup mode, rebuilds the criteria grid from the text
    ''' box. The "no existe" and "eliminado" texts are not used as search text. At later positions
    ''' it only moves the search text down one row for the next attempt.
    ''' </summary>
    Private Sub s_mostrarControles()

        If m_int_posicionBusquedaGrilla = 1 Then

            imb_busqueda.Visible = True
            imb_edita.Visible = Me.a_bln_habilitaEdicion
            txt_busqueda.Visible = True
            txt_buscado.Visible = True

            If Me.a_bol_muchosRegistros Then
                Dim l_str_cod, l_str_err As String
                l_str_cod = ""
                l_str_err = samm_web.web.f_str_textoDesdeArchivoRecurso("res_controles", "eliminado")
                If Not (Me.txt_busqueda.Text = Resources.res_controles.noExiste Or Me.txt_busqueda.Text.Contains(l_str_err) And l_str_err <> "") Then
                    l_str_cod = Me.txt_busqueda.Text
                End If
                Me.grd_buscar.DataSource = f_dtt_buscar(l_str_cod, m_int_posicionBusquedaGrilla)
                grd_buscar.DataBind()
                Me.s_cambiarEstilos(Me.CssClass)
            End If
        ElseIf Me.a_bol_muchosRegistros Then
            If Me.grd_buscar.Rows.Count >= m_int_posicionBusquedaGrilla Then
                Dim l_str_cod As String


                ' Position p moves the text from row p-2 to row p-1; for example, position 2 moves
                ' row 0's text into row 1 and clears row 0.
                l_str_cod = CType(Me.grd_buscar.Rows(m_int_posicionBusquedaGrilla - 2).FindControl("txt_buscar"), TextBox).Text
                CType(Me.grd_buscar.Rows(m_int_posicionBusquedaGrilla - 1).FindControl("txt_buscar"), TextBox).Text = l_str_cod
                CType(Me.grd_buscar.Rows(m_int_posicionBusquedaGrilla - 2).FindControl("txt_buscar"), TextBox).Text = ""

            End If
        End If
    End Sub

    ''' <summary>
    ''' Hides the popup-mode inputs. The criteria grid is hidden only when the mode flag is still
    ''' True.
    ''' </summary>
    Private Sub s_ocultarControles()

        imb_busqueda.Visible = False
        imb_edita.Visible = False
        imb_busquedaArbol.Visible = False
        txt_busqueda.Visible = False
        txt_buscado.Visible = False

        If Me.a_bol_muchosRegistros Then
            Me.grd_buscar.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' In popup mode the text box is highlighted when a value is selected, and each criteria input
    ''' takes the suffix; for example "_bus" gives "txt_formulario_bus" and "drp_bus". In drop-down
    ''' mode only the list is restyled.
    ''' </summary>
    Public Overrides Sub s_cambiarEstilos(ByVal p_str_cssClass As String)

        If Me.a_bol_muchosRegistros Then
            If Me.ValorSeleccionado > 0 Then
                txt_busqueda.CssClass = "txt_busSeleccionado"
            Else
                txt_busqueda.CssClass = "txt_formulario" & p_str_cssClass
            End If

            Dim l_grf_fila As GridViewRow
            Dim l_grf_txtBusqueda As TextBox
            Dim l_drp_buscar As DropDownList

            For Each l_grf_fila In grd_buscar.Rows
                l_grf_txtBusqueda = CType(l_grf_fila.FindControl("txt_buscar"), TextBox)
                l_drp_buscar = CType(l_grf_fila.FindControl("drp_buscar"), DropDownList)

                l_grf_txtBusqueda.CssClass = "txt_formulario" & p_str_cssClass
                l_drp_buscar.CssClass = "drp" & p_str_cssClass
            Next

        Else
            drpListado.CssClass = "drp" & p_str_cssClass
        End If

    End Sub

    ''' <summary>
    ''' Attaches the bubble to the input of the current mode. The help text goes into a
    ''' single-quoted script argument exactly as given.
    ''' </summary>
    Private Sub s_establecerToolTipAyuda(ByVal p_str_ayuda As String)

        If Me.a_bol_muchosRegistros Then
            Me.txt_busqueda.Attributes("onclick") = "javascript:s_mostrarBocadillo(event,'" & p_str_ayuda & "')"
            Me.txt_busqueda.Attributes("onfocus") = "javascript:s_mostrarBocadillo(event,'" & p_str_ayuda & "')"
            Me.txt_busqueda.Attributes("onblur") = "javascript: ocultar('tbl_bocadillo');"
            Me.txt_busqueda.Attributes("onkeypress") = "javascript: ocultar('tbl_bocadillo');"
        Else
            Me.drpListado.Attributes("onclick") = "javascript:s_mostrarBocadillo(event,'" & p_str_ayuda & "')"
            Me.drpListado.Attributes("onfocus") = "javascript:s_mostrarBocadillo(event,'" & p_str_ayuda & "')"
            Me.drpListado.Attributes("onblur") = "javascript: ocultar('tbl_bocadillo');"
            Me.drpListado.Attributes("onkeypress") = "javascript: ocultar('tbl_bocadillo');"
        End If
    End Sub

    Private Sub s_quitarToolTipAyuda()

        If Me.a_bol_muchosRegistros Then
            Me.txt_busqueda.Attributes("onclick") = ""
            Me.txt_busqueda.Attributes("onfocus") = ""
        Else
            Me.drpListado.Attributes("onclick") = ""
            Me.drpListado.Attributes("onfocus") = ""
        End If
    End Sub

    ''' <summary>
    ''' True enables every input and validator and makes the text box editable. a_bol_deshabilitar
    ''' passes the negation of its own value.
    ''' </summary>
    Private Sub s_habilitarControles(ByVal p_bol_deshabilitar As Boolean)

        Me.drpListado.Enabled = p_bol_deshabilitar
        Me.imb_nuevoDRP.Enabled = p_bol_deshabilitar
        Me.imb_editaDRP.Enabled = p_bol_deshabilitar
        Me.rfv_buscado.Enabled = p_bol_deshabilitar
        Me.rfvListado.Enabled = p_bol_deshabilitar
        Me.txt_busqueda.ReadOnly = Not p_bol_deshabilitar
        Me.imb_busqueda.Enabled = p_bol_deshabilitar
        Me.imb_edita.Enabled = p_bol_deshabilitar
        Me.imb_busquedaArbol.Enabled = p_bol_deshabilitar

    End Sub

    ''' <summary>
    ''' Returns True only for an empty result, which lets the caller try the next criteria row.
    ''' Exactly one row that differs from the current value is accepted at once. Otherwise the
    ''' results are bound with the current value pre-selected; for example, current id 7 among ids
    ''' 3, 7, 9 selects index 1.
    ''' </summary>
    Private Function f_bln_buscar() As Boolean
        Dim l_dtt_grilla As DataTable
        Dim l_str_script As String
        Dim l_int_posicionFila As Integer
        Dim l_drw_fila As DataRow

        l_dtt_grilla = f_dtt_busquedaAvanzada(grd_buscar)

        If l_dtt_grilla.Rows.Count = 0 Then
            Return True
        End If

        If l_dtt_grilla.Rows.Count = 1 And Me.ValorSeleccionado <> l_dtt_grilla.Rows(0)("id") Then
            s_aceptar(l_dtt_grilla.Rows(0)("id"))
            l_str_script = "window.setTimeout('focoImb_buscar()', 0);" & _
                    "function focoImb_buscar(){try {document.getElementById('" & Me.imb_busqueda.ClientID & "').focus();} catch (ex) {}}"

            ScriptManager.RegisterStartupScript(Me, Me.GetType, "FocusScriptF" & Me.ClientID, l_str_script, True)
            Return False
        End If

        If Me.ValorSeleccionado > 0 Then
            l_int_posicionFila = 0
            For Each l_drw_fila In l_dtt_grilla.Rows
                If l_drw_fila("id") = Me.ValorSeleccionado Then
                    Me.grilla.a_int_indiceSeleccionado = l_int_posicionFila
                    Exit For
                End If
                l_int_posicionFila = l_int_posicionFila + 1
            Next
        End If

        Me.grilla.s_enlazar(l_dtt_grilla, False)
        s_controlesRecursivo()

        If m_str_focoPopup <> "" Then
            ScriptManager.RegisterClientScriptBlock(Me, Me.GetType, "FocusScript" & Me.ClientID, m_str_focoPopup, True)
        ElseIf Me.tbl_popup.Visible Then
            Me.imb_buscar.Focus()
        End If
        Return False
    End Function

    ''' <summary>
    ''' In popup mode the popup is hidden first, then the value is set, which refreshes the display,
    ''' and then the event is raised. The event carries the grid's selected value, which the setter
    ''' updates only for positive ids.
    ''' </summary>
    Private Sub s_aceptar(ByVal p_int_idValorSeleccionado As Integer)
        If a_bol_muchosRegistros Then
            Me.s_ocultarpopup(True)
        End If

        Me.ValorSeleccionado = p_int_idValorSeleccionado
        Me.lbl_buscado.Text = ""
        Me.OnSeleccionar(Me, New System.Web.UI.WebControls.CommandEventArgs("Seleccionada", Me.grilla.a_int_valorSeleccionado))
    End Sub

    Public Sub s_limpiarColumnasPrincipales()
        ' Resets the stored list of main columns to empty.
        ViewState("m_str_columnasPrincipales") = ""
    End Sub

    ''' <summary>
    ''' True only when the table has a parent column named "id_" plus the table name after four
    ''' characters, a positive value is selected, and at least one row points to it as parent.
    ''' </summary>
    Private Function f_bln_registroActualConHijos() As Boolean
        Dim l_int_id As Integer
        Dim l_dtt_columnas As DataTable
        Dim l_dtv_columna As DataView
        Dim l_dtt_datos As DataTable

        l_int_id = Me.ValorSeleccionado

        l_dtt_columnas = capadatos.samm_datos.columnas.f_dtt_columnas(Me.a_str_tabla)

        l_dtv_columna = New DataView(l_dtt_columnas, _
                                     "columna= 'id_" & Me.a_str_tabla.Substring(4, Me.a_str_tabla.Length - 4) & "'", Nothing, _
                                     DataViewRowState.CurrentRows)


        l_dtt_datos = New DataTable

        If l_dtv_columna.Count > 0 Then
            If l_int_id > 0 Then

                l_dtt_datos = Aplicacion.f_dtt_datosXtabla(Me.a_str_tabla, "id_" & Me.a_str_tabla.Substring(4, Me.a_str_tabla.Length - 4) & "=" & l_int_id, "id", samm_web.web.f_str_empresaActual(Me.a_str_tabla))

                If l_dtt_datos.Rows.Count > 0 Then
                    Return True
                Else
                    Return False
                End If
            Else

                Return False

            End If
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Turns on path and tree handling when the table is recursive and recursion is not suppressed.
    ''' In drop-down mode the tree button is always hidden. In popup mode it depends on whole-tree
    ''' mode only while nothing is selected.
    ''' </summary>
    Private Sub s_controlesRecursivo()
        If Me.f_bln_esRecursivo And Not Me.a_bol_omitirRecursividad Then
            Me.a_bol_recursivo = True
            Me.lbl_path.Visible = True
            If Me.a_bol_muchosRegistros Then
                If Me.ValorSeleccionado <= 0 Then
                    Me.imb_busquedaArbol.Visible = Me.a_bol_recursivoTodoelArbol
                End If
            Else
                Me.imb_busquedaArbol.Visible = False
            End If
        Else
            Me.a_bol_recursivo = False
            Me.lbl_path.Visible = False
            Me.imb_busquedaArbol.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' In drop-down mode on a recursive table, returns rows in depth-first order with ".." added to
    ''' the search text per level. For example, A (parent 0), B (parent A) and C (parent B) become
    ''' "A", "..B", "....C". The roots are the lowest parent value present, or 0 when there are no
    ''' rows, so rows whose parent chain does not reach a root are left out.
    ''' </summary>
    Private Function f_dtt_esRecursivo(ByVal p_dtt As DataTable) As DataTable
        Dim l_tbl_noRecursiva As DataTable
        Dim l_ali_padre As ArrayList
        Dim l_dtv_lista As DataView
        Dim l_int_registro As Integer
        Dim l_tbl_lista As DataTable
        Dim l_str_campo As String
        Dim l_rows_result() As DataRow
        Dim l_str_filt As String
        Dim l_dtt_aux As DataTable
        Dim l_rw_fila As DataRow
        Dim l_rw_select As DataRow
        Dim l_int_ciclo As Integer

        If Me.f_bln_esRecursivo() And Not Me.a_bol_omitirRecursividad Then
            If Not Me.a_bol_muchosRegistros Then
                l_tbl_noRecursiva = New DataTable
                l_tbl_noRecursiva = p_dtt.Copy
                If Not Me.m_bol_esEquipoVisitaContrato Then
                    l_tbl_noRecursiva.Rows.Clear()

                    ' For zones, each distinct parent of the rows at the default level becomes a
                    ' root. The list of parents already seen stops the same subtree from being
                    ' added twice.
                    If Me.a_str_tabla = "gen_zona" Then
                        l_dtv_lista = New DataView(p_dtt, "nivel=" & Me.a_int_nivelXDefecto, "", DataViewRowState.CurrentRows)
                        l_ali_padre = New ArrayList

                        For l_int_registro = 0 To l_dtv_lista.Count - 1
                            If Not l_ali_padre.Contains(l_dtv_lista(l_int_registro)("id_zona")) Then
                                s_crearHijos(l_dtv_lista(l_int_registro)("id_zona"), l_tbl_noRecursiva, p_dtt, "id_zona", "")

                                l_ali_padre.Add(l_dtv_lista(l_int_registro)("id_zona"))
                            End If

                        Next
                    Else

                        l_dtv_lista = New DataView(p_dtt, "", f_str_campoRecursivo(), DataViewRowState.CurrentRows)

                        l_tbl_lista = l_dtv_lista.ToTable

                        l_str_campo = f_str_campoRecursivo()

                        If l_tbl_lista.Rows.Count > 0 Then
                            s_crearHijos(l_tbl_lista.Rows(0)(l_str_campo), l_tbl_noRecursiva, p_dtt, l_str_campo, "")
                        Else
                            s_crearHijos(0, l_tbl_noRecursiva, p_dtt, l_str_campo, "")
                        End If

                        ' For a client user on branches, rows left out by the hierarchy are
                        ' appended after it, using a filter such as "id <>1 and id <>2". When the
                        ' ordered table is empty the filter is blank and every row is appended.
                        If samm_web.web.f_bln_esCliente And Me.a_str_tabla = "ter_sucursal" Then  'El id del cliente. Y si el cliente tiene mas de una sucursal?
                            l_dtt_aux = p_dtt.Copy
                            l_str_filt = ""
                            l_int_ciclo = 1
                            For Each l_rw_fila In l_tbl_noRecursiva.Rows
                                If l_tbl_noRecursiva.Rows.Count = l_int_ciclo Then
                                    l_str_filt &= " id <>" & l_rw_fila("id").ToString
                                Else
                                    l_str_filt &= " id <>" & l_rw_fila("id").ToString & " and"
                                End If
                                l_int_ciclo = l_int_ciclo + 1
                            Next
                            l_rows_result = l_dtt_aux.Select(l_str_filt)

                            For Each l_rw_select In l_rows_result
                                l_tbl_noRecursiva.ImportRow(l_rw_select)
                            Next

                        End If

                    End If
                End If

                Return l_tbl_noRecursiva
            End If
        End If
        Return p_dtt
    End Function

    ''' <summary>
    ''' Recursive depth-first copy: each row whose parent column equals p_int_padre is added, then
    ''' its own children follow with the prefix extended by "..". Only the string search column gets
    ''' the prefix.
    ''' </summary>
    Private Sub s_crearHijos(ByVal p_int_padre As Integer, ByRef p_dtt_ordenado As DataTable, ByVal p_dtt As DataTable, ByVal p_str_colRecursiva As String, ByVal p_str_puntos As String)
        Dim l_dtv_datos As DataView
        Dim l_fil_fila, l_fil_nueva As DataRow
        Dim l_col_colum As DataColumn
        l_dtv_datos = New DataView(p_dtt, p_str_colRecursiva & "=" & p_int_padre, "", DataViewRowState.CurrentRows)

        For Each l_fil_fila In l_dtv_datos.ToTable.Rows
            l_fil_nueva = p_dtt_ordenado.NewRow
            For Each l_col_colum In p_dtt.Columns
                If l_col_colum.DataType.ToString.Contains("String") AndAlso l_col_colum.ColumnName = f_str_campoBusqueda Then
                    l_fil_nueva(l_col_colum.ColumnName) = p_str_puntos & l_fil_fila(l_col_colum.ColumnName)
                Else
                    l_fil_nueva(l_col_colum.ColumnName) = l_fil_fila(l_col_colum.ColumnName)
                End If
            Next
            p_dtt_ordenado.Rows.Add(l_fil_nueva)

            s_crearHijos(l_fil_fila("id"), p_dtt_ordenado, p_dtt, p_str_colRecursiva, p_str_puntos & "..")
        Next

    End Sub

    ''' <summary>
    ''' Resets every other node to selectable and makes the chosen node non-selectable, so clicking
    ''' it again raises no new selection. Then its value is accepted.
    ''' </summary>
    Protected Sub trv_SelectedNodeChanged(sender As Object, e As EventArgs) Handles trv.SelectedNodeChanged
        If Me.trv.SelectedNode Is Nothing Then Exit Sub
        s_hablilitarNodos(Me.trv.Nodes)
        Me.trv.SelectedNode.SelectAction = TreeNodeSelectAction.None

        s_aceptar(Me.trv.SelectedNode.Value)
    End Sub
    ''' <summary>
    ''' m_bol_tipoArbol picks the record hierarchy. Otherwise m_bol_arbolFamilia picks the family
    ''' tree level: 1 loads sub-families and 2 loads equipment models. The family fields are plain
    ''' fields, so on every request the level starts at 1 and the models are those of the node's own family.
    ''' </summary>
    Protected Sub s_enlazarNodo(sender As Object, e As TreeNodeEventArgs) Handles trv.TreeNodePopulate
        If m_bol_tipoArbol Then
            ' The expanded node's value is the parent id whose children are loaded.
            s_crearNodos(e.Node.ChildNodes, CInt(e.Node.Value))
        Else
            If m_bol_arbolFamilia = 1 Then
                s_crearNodosSubFamilias(e.Node)
            End If
            If m_bol_arbolFamilia = 2 Then
                s_crearNodosModelos(e.Node)
            End If
        End If

    End Sub
    ''' <summary>
    ''' The root is the selected record, or 0 in whole-tree mode. After building, the path label and
    ''' the node expansion follow the tree's current selection.
    ''' </summary>
    Private Sub s_enlazarArbol()
        Dim l_int_padre As Integer

        l_int_padre = IIf(Me.ValorSeleccionado > 0 And Not Me.a_bol_recursivoTodoelArbol, Me.ValorSeleccionado, 0)
        s_crearArbol(l_int_padre)
        lbl_path.Text = f_str_pathNodoSeleccionado()
        s_ocultarInnecesarios()
    End Sub
    ''' <summary>
    ''' Switches population to the record hierarchy and clears the previous tree. It then adds one
    ''' populate-on-demand root whose text is the current selection text, or blank in whole-tree
    ''' mode, so s_enlazarNodo loads its children when it expands.
    ''' </summary>
    Private Sub s_crearArbol(ByVal p_int_valorNodo As Integer)
        Me.m_bol_tipoArbol = True
        ' Mono's Nodes.Clear keeps the selected node, whose path is no longer in the tree; clearing it raises
        ' SelectedNodeChanged, which then finds no node.
        If Me.trv.SelectedNode IsNot Nothing Then Me.trv.SelectedNode.Selected = False
        Me.trv.Nodes.Clear()

        If Me.trv.Nodes.Count = 0 Then
            Dim l_nod_Nodo As TreeNode

            l_nod_Nodo = New TreeNode(IIf(Not Me.a_bol_recursivoTodoelArbol, Me.txt_buscado.Text, ""), p_int_valorNodo)
            l_nod_Nodo.SelectAction = TreeNodeSelectAction.SelectExpand
            l_nod_Nodo.PopulateOnDemand = True
            l_nod_Nodo.Expand()

            Me.trv.Nodes.Add(l_nod_Nodo)
        End If
    End Sub
    ''' <summary>
    ''' Builds the family tree and shows it in the popup in place of the search grid.
    ''' </summary>
    Sub s_arbolFamilia()
        s_crearArbol()
        Me.tbl_grilla.Visible = False
        Me.tbl_arbol.Visible = True
        s_mostrarpopup()
    End Sub
    ''' <summary>
    ''' Builds the family roots only when the tree is empty, so repeated calls keep the nodes
    ''' already there. The roots are families without a parent that either have catalog equipment or
    ''' are the parent of another family. Names longer than 53 characters are cut, with the full
    ''' name in the tooltip. An empty result hides the tree.
    ''' </summary>
    Private Sub s_crearArbol()
        Me.m_bol_tipoArbol = False

        If Me.trv.Nodes.Count = 0 Then
            Dim l_dtt_tabla As DataTable
            Dim l_nod_Nodo As TreeNode

            l_dtt_tabla = capadatos.samm_datos.gen_familia.f_dttgen_familias("familia in (select familia from view_gen_familia where familia_codigo in (select cat_catalogo_equipo_gen_familia_familia_codigo from view_cat_catalogo_equipo) or familia in (select gen_familia_padre_familia from view_gen_familia where gen_familia_padre_familia <> ''))" & _
                                                                   " and gen_familia_padre_familia=''", _
                                                                   "", _
                                                                   "id, familia,  gen_familia_padre_familia, familia_codigo", _
                                                                   IIf(samm_logica.Aplicacion.f_bol_tablaMultiempresa("gen_familia"), samm_web.web.f_str_empresaActual, ""))

            If l_dtt_tabla.Rows.Count = 0 Then
                Me.trv.Visible = False
            End If

            For Each l_drw_Fila As DataRow In l_dtt_tabla.Rows
                l_nod_Nodo = New TreeNode(l_drw_Fila("familia"), l_drw_Fila("id"))
                Me.m_str_modelo = l_drw_Fila("familia_codigo")

                If l_nod_Nodo.Text.Length > 53 Then
                    l_nod_Nodo.ToolTip = l_nod_Nodo.Text
                    l_nod_Nodo.Text = Left(l_nod_Nodo.Text, 53)
                End If

                l_nod_Nodo.SelectAction = TreeNodeSelectAction.None
                l_nod_Nodo.PopulateOnDemand = True

                Me.trv.Nodes.Add(l_nod_Nodo)
                m_bol_arbolFamilia = 1
                l_nod_Nodo.Expand()
            Next

            If Me.trv.Nodes.Count > 0 Then Me.trv.Nodes(0).Expand()

        End If
    End Sub

    ''' <summary>
    ''' Loads the families whose parent name equals the node's display text, with quotes doubled in
    ''' the filter. Zero children sets the level to 2 so models load next; any child sets it back to
    ''' 1.
    ''' </summary>
    Private Sub s_crearNodosSubFamilias(ByVal p_node As TreeNode)
        Dim l_dtt_tabla As DataTable
        Dim l_nod_Nodo As TreeNode

        l_dtt_tabla = capadatos.samm_datos.gen_familia.f_dttgen_familias("gen_familia_padre_familia='" & p_node.Text.Replace("'", "''") & "'", _
                                                                         "", _
                                                                        "id, familia,  gen_familia_padre_familia, familia_codigo", _
                                                                        IIf(samm_logica.Aplicacion.f_bol_tablaMultiempresa("gen_familia"), samm_web.web.f_str_empresaActual, ""))

        If l_dtt_tabla.Rows.Count = 0 Then
            m_bol_arbolFamilia = 2
        End If

        For Each l_drw_Fila As DataRow In l_dtt_tabla.Rows
            l_nod_Nodo = New TreeNode(l_drw_Fila("familia"), l_drw_Fila("id"))
            Me.m_str_modelo = l_drw_Fila("familia_codigo")
            If l_nod_Nodo.Text.Length > 53 Then
                l_nod_Nodo.ToolTip = l_nod_Nodo.Text
                l_nod_Nodo.Text = Left(l_nod_Nodo.Text, 53)
            End If

            l_nod_Nodo.SelectAction = TreeNodeSelectAction.None
            l_nod_Nodo.PopulateOnDemand = True

            p_node.ChildNodes.Add(l_nod_Nodo)
            m_bol_arbolFamilia = 1
            l_nod_Nodo.Expand()
        Next

        Me.trv.Nodes(0).Expand()

    End Sub
    ''' <summary>
    ''' Reads the family code for the node's id through a parameterized query, which expects that id
    ''' to exist, then lists that family's catalog equipment. These are selectable leaf nodes whose
    ''' choice reaches s_aceptar with the equipment id. Names longer than 47 characters are cut,
    ''' with the full name in the tooltip.
    ''' </summary>
    Private Sub s_crearNodosModelos(ByVal p_node As TreeNode)
        Dim l_dtt_tabla As DataTable
        Dim l_nod_Nodo As TreeNode

        Me.m_str_modelo = capadatos.samm_datos.registro.f_dtt_ejecutar("SELECT familia_codigo FROM gen_familia WHERE id = @p0", p_node.Value).Rows(0)("familia_codigo")
        l_dtt_tabla = capadatos.samm_datos.cat_catalogo_equipo.f_dttcat_catalogo_equipos("cat_catalogo_equipo_gen_familia_familia_codigo='" & Me.m_str_modelo.ToString().Replace("'", "''") & "'", _
                                                                     "", _
                                                                     "id, [catalogo.equipo]", _
                                                                      samm_web.web.f_str_empresaActual("cat_catalogo.equipo"))

        For Each l_drw_Fila As DataRow In l_dtt_tabla.Rows
            l_nod_Nodo = New TreeNode(l_drw_Fila("catalogo.equipo"), l_drw_Fila("id"))

            If l_nod_Nodo.Text.Length > 47 Then
                l_nod_Nodo.ToolTip = l_nod_Nodo.Text
                l_nod_Nodo.Text = Left(l_nod_Nodo.Text, 47)
            End If
            m_bol_arbolFamilia = 0
            l_nod_Nodo.SelectAction = TreeNodeSelectAction.Select
            p_node.ChildNodes.Add(l_nod_Nodo)
            m_bol_arbolFamilia = 0
        Next
    End Sub

    ''' <summary>
    ''' Stretches the modal overlay to the page size, 25 pixels narrower than the full width, and
    ''' shows it.
    ''' </summary>
    Protected Sub s_ubicarDiv()

        ScriptManager.RegisterClientScriptBlock(Me, Me.GetType, "divCargScript2", _
        "window.setTimeout('u_pop()', 0);" & _
        "function u_pop()" & _
        "{try {" & _
        "document.getElementById('" & Me.divModal_bus.ClientID & "').style.width=(getXTotal() - 25)+'px';" & _
        "document.getElementById('" & Me.divModal_bus.ClientID & "').style.display='block';" & _
        "document.getElementById('" & Me.divModal_bus.ClientID & "').style.height=getYTotal()+'px';} catch (ex) {}}", True)

    End Sub

    ''' <summary>
    ''' Loads the children of a parent id through the control's filters. Each child can populate on
    ''' demand and is left collapsed. The node matching the current value is pre-selected, so the
    ''' path functions can find it.
    ''' </summary>
    Private Sub s_crearNodos(ByVal p_tnc_nodos As System.Web.UI.WebControls.TreeNodeCollection, ByVal p_int_value As Integer)
        Dim l_dtv_datos As DataView
        l_dtv_datos = New DataView(Me.f_dtt_datosXtabla_Arbol(Me.a_str_tabla, Me.f_str_evaluaFiltros(Me.f_str_campoRecursivo & "=" & p_int_value)))
        Dim l_bte_contador As Short
        For l_bte_contador = 0 To l_dtv_datos.Count - 1
            Dim l_nod_nodo As New TreeNode(l_dtv_datos(l_bte_contador)(f_str_campoBusqueda), l_dtv_datos(l_bte_contador)("id"))
            l_nod_nodo.SelectAction = TreeNodeSelectAction.Select
            l_nod_nodo.PopulateOnDemand = True
            l_nod_nodo.Expand()
            l_nod_nodo.Collapse()
            If l_nod_nodo.Value = Me.ValorSeleccionado Then l_nod_nodo.Select()
            p_tnc_nodos.Add(l_nod_nodo)
        Next
    End Sub
    ''' <summary>
    ''' Recursively makes every node except the current value selectable again.
    ''' </summary>
    Private Sub s_hablilitarNodos(ByVal p_nodes As TreeNodeCollection)
        For Each l_nod_nodo As TreeNode In p_nodes
            If l_nod_nodo.Value <> Me.ValorSeleccionado Then
                l_nod_nodo.SelectAction = TreeNodeSelectAction.Select
            End If
            s_hablilitarNodos(l_nod_nodo.ChildNodes)
        Next
    End Sub
    ''' <summary>
    ''' Collapses everything, then expands each ancestor along the selected node's ValuePath, and
    ''' finally collapses the selected node itself. For example, "0/12/40" expands "0", "0/12" and
    ''' "0/12/40", then collapses "0/12/40".
    ''' </summary>
    Private Sub s_ocultarInnecesarios()
        If Not trv.SelectedNode Is Nothing Then
            trv.CollapseAll()
            Dim l_str_rutaValores As String
            l_str_rutaValores = trv.SelectedNode.ValuePath
            Dim l_str_Valor As String = ""

            For Each j As String In l_str_rutaValores.Split("/")
                If l_str_Valor = "" Then
                    l_str_Valor &= j
                Else
                    l_str_Valor &= "/" & j
                End If
                Dim l_nod_padre As TreeNode = Me.trv.FindNode(l_str_Valor)
                l_nod_padre.Expand()
            Next

            Dim l_nod_ultimo As TreeNode = Me.trv.FindNode(l_str_Valor)
            l_nod_ultimo.Collapse()
        End If
    End Sub

    ''' <summary>
    ''' Joins the text of each node along the selected node's ValuePath with "/" in front of each,
    ''' giving something like "/Root/Zone A/Site 3". In whole-tree mode the root text is blank, so
    ''' the result starts with "//".
    ''' </summary>
    Public Function f_str_pathNodoSeleccionado() As String
        If Me.trv.SelectedNode IsNot Nothing Then
            Dim l_str_rutaValores As String
            l_str_rutaValores = Me.trv.SelectedNode.ValuePath
            Dim l_str_Valor As String = ""
            Dim l_str_Path As String = ""
            For Each j As String In l_str_rutaValores.Split("/")
                If l_str_Valor = "" Then
                    l_str_Valor &= j
                Else
                    l_str_Valor &= "/" & j
                End If
                Dim l_nod_padre As TreeNode = Me.trv.FindNode(l_str_Valor)
                l_str_Path &= "/" & l_nod_padre.Text
            Next
            Return l_str_Path
        Else
            Return ""
        End If
    End Function

    ''' <summary>
    ''' Posted back by the s_busquedaAvanzada_&lt;id&gt; client function after a record is created
    ''' in the new-record window, which stores its id in hdd_id. Rebinding first lets the new record
    ''' be found before it is accepted.
    ''' </summary>
    Protected Sub lnk_nuevoDrp_Click(sender As Object, e As EventArgs) Handles lnk_nuevoDrp.Click
        Me.s_enlazar()
        Me.s_aceptar(CType(Me.hdd_id.Value, Integer))
    End Sub
    ''' <summary>
    ''' Registers a client function, named after this control's ClientID with dots and slashes
    ''' turned into underscores, whose body posts back through lnk_nuevoDrp.
    ''' </summary>
    Private Sub s_scriptPostBack()
        ScriptManager.RegisterClientScriptBlock(Me, Me.GetType, "lnkCargScript1" & Me.ClientID, "function s_busquedaAvanzada_" & _
                                                Me.ClientID.Replace("/", "_").Replace(".", "_") & "()" & "{" & _
                                                Me.Page.ClientScript.GetPostBackClientHyperlink(Me.lnk_nuevoDrp, "") & "}", True)
    End Sub

    ''' <summary>
    ''' Clears to the "no selection" value for the mode: -1 when required, 0 when optional. It then
    ''' closes the popup and raises the selection event.
    ''' </summary>
    Protected Sub imb_deseleccionar_Click(sender As Object, e As ImageClickEventArgs) Handles imb_deseleccionar.Click
        If f_str_valorSeleccione() = "" Then
            Me.ValorSeleccionado = -1
        Else
            Me.ValorSeleccionado = 0
        End If
        s_ocultarpopup()
        s_aceptar(Me.ValorSeleccionado)
    End Sub

    ''' <summary>
    ''' Only for the first data row while the popup is open. The focus script targets that row's
    ''' visible text box, which also gets Enter wired to the popup search, or else its drop-down.
    ''' The 500 ms delay runs the focus after the page has loaded.
    ''' </summary>
    Protected Sub grd_buscar_RowDataBound(sender As Object, e As GridViewRowEventArgs) Handles grd_buscar.RowDataBound
        If tbl_popup.Visible Then
            If e.Row.RowType = DataControlRowType.DataRow Then
                Dim l_str_nombreFuncion As String = "DoFocus" & Me.ClientID.Replace("/", "_").Replace(".", "_")
                If e.Row.RowIndex = 0 Then
                    If CType(e.Row.FindControl("txt_buscar"), TextBox).Visible Then
                        CType(e.Row.FindControl("txt_buscar"), TextBox).Attributes.Add("onkeypress", "s_asignaEventoEnterBUS(event,'" & imb_buscar.ClientID & "');")
                        m_str_focoPopup = "window.setTimeout('" & l_str_nombreFuncion & "()', 500);" & _
                    "function " & l_str_nombreFuncion & "(){try {document.getElementById('" & CType(e.Row.FindControl("txt_buscar"), TextBox).ClientID & "').focus();} catch (ex) {}}"
                    ElseIf CType(e.Row.FindControl("drp_buscar"), DropDownList).Visible Then
                        m_str_focoPopup = "window.setTimeout('" & l_str_nombreFuncion & "()', 500);" & _
                    "function " & l_str_nombreFuncion & "(){try {document.getElementById('" & CType(e.Row.FindControl("drp_buscar"), DropDownList).ClientID & "').focus();} catch (ex) {}}"
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Uses the stored X/Y when present. Otherwise it reads the master page list
    ''' "clientId@left,top|...": the entry for this popup supplies left and top, and the other
    ''' distinct entries are written back. For example, "a@10,20|b@5,6|" read by popup "a" sets left
    ''' 10, top 20 and leaves "b@5,6|".
    ''' </summary>
    Private Sub s_establecerValoresTabla()

        If Me.hdd_tbl_posX.Value <> "" Then
            tbl_popup.Style("display") = ""
            tbl_popup.Style("left") = hdd_tbl_posX.Value
            tbl_popup.Style("top") = hdd_tbl_posY.Value
        Else
            Dim l_str_POPUP As String
            Dim l_str_PopupExclusivo As String

            l_str_POPUP = CType(Me.Page.Master, samm_web.MasterPage).f_hdd_HiddenPOPUP
            l_str_PopupExclusivo = ""

            If l_str_POPUP <> "" Then
                For Each l_str_pop As String In l_str_POPUP.Split("|")
                    If tbl_popup.ClientID = l_str_pop.Split("@")(0) Then
                        tbl_popup.Style("display") = ""
                        tbl_popup.Style("left") = l_str_pop.Split("@")(1).Split(",")(0)
                        tbl_popup.Style("top") = l_str_pop.Split("@")(1).Split(",")(1).Split("|")(0)
                    ElseIf l_str_pop <> "" And Not l_str_PopupExclusivo.Contains(l_str_pop) Then
                        l_str_PopupExclusivo &= l_str_pop & "|"
                    End If
                Next

                CType(Me.Page.Master, samm_web.MasterPage).s_establecerHiddenPOPUP(l_str_PopupExclusivo)
            End If
        End If
    End Sub

    ''' <summary>
    ''' When editing is on, appends establecerSeleccionEnHdd to the change handler with no
    ''' separator, so an existing handler must end with ";". The edit buttons show only for a
    ''' positive selection. The final click scripts are then chosen by the DespliegueCRUDPestana
    ''' preference, in the same way as in s_establecerValorSeleccionado.
    ''' </summary>
    Private Sub s_scriptParaEdicion(p_bol_edicion As Boolean)

        If p_bol_edicion Then
            If Me.drpListado.Attributes("onChange") = "" Then
                Me.drpListado.Attributes("onChange") = "establecerSeleccionEnHdd('" & _
                            hdd_id.ClientID & "','" & _
                            Me.drpListado.ClientID & "','" & _
                            Me.imb_edita.ClientID & "','" & _
                            Me.imb_editaDRP.ClientID & "')"
            Else
                Me.drpListado.Attributes("onChange") &= "establecerSeleccionEnHdd('" & _
                            hdd_id.ClientID & "','" & _
                            Me.drpListado.ClientID & "','" & _
                            Me.imb_edita.ClientID & "','" & _
                            Me.imb_editaDRP.ClientID & "')"
            End If

            If Me.ValorSeleccionado > 0 Then
                imb_editaDRP.Style("display") = ""
                imb_edita.Style("display") = ""
            Else
                imb_editaDRP.Style("display") = "none"
                imb_edita.Style("display") = "none"

            End If

            Me.imb_editaDRP.OnClientClick = "ejecutarEdicion('" & hdd_id.ClientID & "','" & Me.a_str_tabla.Replace(".", "_") & "','" & Me.ClientID.Replace("/", "_") & "');return false;"
            Me.imb_edita.OnClientClick = "ejecutarEdicion('" & hdd_id.ClientID & "','" & Me.a_str_tabla.Replace(".", "_") & "','" & Me.ClientID.Replace("/", "_") & "');return false;"

        End If


        If samm_web.web.f_str_leerPreferencia(enu_preferencias.DespliegueCRUDPestana.ToString) <> "" Then
            If Not CType(samm_web.web.f_str_leerPreferencia(enu_preferencias.DespliegueCRUDPestana.ToString), Boolean) = True Then
                Me.imb_editaDRP.OnClientClick = "ejecutarEdicion('" & hdd_id.ClientID & "','" & Me.a_str_tabla.Replace(".", "_") & "','" & Me.ClientID.Replace("/", "_") & "');return false;"
                Me.imb_edita.OnClientClick = "ejecutarEdicion('" & hdd_id.ClientID & "','" & Me.a_str_tabla.Replace(".", "_") & "','" & Me.ClientID.Replace("/", "_") & "');return false;"
            Else
                Me.imb_editaDRP.OnClientClick = "ejecutarEdicionpestana('" & hdd_id.ClientID & "','" & samm_web.web.f_str_sitioWeb & "/" & "forms/" & Me.a_str_tabla.Split("_")(0) & "','" & Me.a_str_tabla & "','" & Me.ClientID.Replace("/", "_") & "')"
                Me.imb_edita.OnClientClick = "ejecutarEdicionpestana('" & hdd_id.ClientID & "','" & samm_web.web.f_str_sitioWeb & "/" & "forms/" & Me.a_str_tabla.Split("_")(0) & "','" & Me.a_str_tabla & "','" & Me.ClientID.Replace("/", "_") & "')"
            End If
        Else

            Me.imb_editaDRP.OnClientClick = "ejecutarEdicion('" & hdd_id.ClientID & "','" & Me.a_str_tabla.Replace(".", "_") & "','" & Me.ClientID.Replace("/", "_") & "');return false;"
            Me.imb_edita.OnClientClick = "ejecutarEdicion('" & hdd_id.ClientID & "','" & Me.a_str_tabla.Replace(".", "_") & "','" & Me.ClientID.Replace("/", "_") & "');return false;"

        End If

    End Sub

    ''' <summary>
    ''' Lets the hosting page run the popup search from server code, only in popup mode. It passes
    ''' no sender or arguments to the click handler.
    ''' </summary>
    Public Sub s_clickBusqueda()
        If Me.a_bol_muchosRegistros Then
            imb_busqueda_Click(Nothing, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Stores the hidden drop-down selection on the page popup as "UniqueID|value" so a later
    ''' request can recover it. Closes the popup without moving focus if the client marked it
    ''' closed. Refreshes the search drop-downs while the popup stays open.
    ''' </summary>
    Protected Sub Page_PreRender(sender As Object, e As EventArgs) Handles Me.PreRender
        If Me.hdi_drpselect.Value <> "" Then
            If TypeOf Me.Page Is samm_web.FormularioASPX AndAlso CType(Me.Page, samm_web.FormularioASPX).popup IsNot Nothing Then
                CType(Me.Page, samm_web.FormularioASPX).popup.a_str_valorbus = Me.UniqueID & "|" & Me.hdi_drpselect.Value
            End If
        End If

        If hdd_estadoPop.Value = 1 Then
            Me.s_ocultarpopup(False)
        End If

        If Me.tbl_popup.Visible Then
            s_enlazarDropBuscar(Me.grilla.f_dtt_tabla, Me.grd_buscar)
        End If

    End Sub

#End Region


End Class
End Namespace
