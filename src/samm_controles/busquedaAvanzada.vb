Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports capadatos.samm_datos
Imports samm_logica

Namespace samm_controles
''' <summary>Base of the searches: the table, its filters, its search columns and the criteria grid grd_buscar.</summary>
Public MustInherit Class busquedaAvanzada : Inherits UserControl
    ''' <summary>
    ''' Raised through OnSeleccionar, which derived controls and pages can call.
    ''' </summary>
    Public Event Seleccionar As EventHandler

    ''' <summary>
    ''' ViewState keeps values across postbacks, and an unset key gives the default. A property
    ''' therefore reads the same on the first request as after a postback.
    ''' </summary>
    Private Function f_obj_leerViewState(ByVal p_str_clave As String, ByVal p_obj_defecto As Object) As Object
        Return If(ViewState(p_str_clave) Is Nothing, p_obj_defecto, ViewState(p_str_clave))
    End Function

    Public Property a_str_tabla As String
        Get
            Return f_obj_leerViewState("a_str_tabla", "")
        End Get
        Set(ByVal value As String)
            ViewState("a_str_tabla") = value
        End Set
    End Property
    ''' <summary>The search columns, comma separated; Nothing takes the main columns of the table.</summary>
    Public Property a_str_campo As String
        Get
            ' There is no default, so an unset value reads as Nothing, which f_dtt_buscar treats
            ' like "".
            Return ViewState("a_str_campo")
        End Get
        Set(ByVal value As String)
            ViewState("a_str_campo") = value
        End Set
    End Property
    Public Property a_str_filtros As String
        Get
            Return f_obj_leerViewState("a_str_filtros", "")
        End Get
        Set(ByVal value As String)
            ViewState("a_str_filtros") = value
        End Set
    End Property
    Public Property a_str_filtroTemporal As String
        Get
            Return f_obj_leerViewState("a_str_filtroTemporal", "")
        End Get
        Set(ByVal value As String)
            ViewState("a_str_filtroTemporal") = value
        End Set
    End Property
    Public Property a_str_camposGrilla As String
        Get
            Return f_obj_leerViewState("a_str_camposGrilla", "")
        End Get
        Set(ByVal value As String)
            ViewState("a_str_camposGrilla") = value
        End Set
    End Property
    Public Property a_str_grupoValidacion As String
        Get
            Return f_obj_leerViewState("a_str_grupoValidacion", "")
        End Get
        Set(ByVal value As String)
            ViewState("a_str_grupoValidacion") = value
        End Set
    End Property
    Public Property a_int_nivelXDefecto As Integer
        Get
            Return f_obj_leerViewState("a_int_nivelXDefecto", 0)
        End Get
        Set(ByVal value As Integer)
            ViewState("a_int_nivelXDefecto") = value
        End Set
    End Property
    Public Property CssClass As String
        Get
            Return f_obj_leerViewState("CssClass", "")
        End Get
        Set(ByVal value As String)
            ViewState("CssClass") = value
        End Set
    End Property
    Public Overridable Property a_bln_obligatorio As Boolean
        Get
            Return f_obj_leerViewState("a_bln_obligatorio", False)
        End Get
        Set(ByVal value As Boolean)
            ViewState("a_bln_obligatorio") = value
        End Set
    End Property
    Public Overridable Property ValorSeleccionado As Integer
        Get
            ' -1 means nothing is selected.
            Return f_obj_leerViewState("ValorSeleccionado", -1)
        End Get
        Set(ByVal value As Integer)
            ViewState("ValorSeleccionado") = value
        End Set
    End Property
    Public Overridable Property a_bol_postBack As Boolean
        Get
            Return f_obj_leerViewState("a_bol_postBack", False)
        End Get
        Set(ByVal value As Boolean)
            ViewState("a_bol_postBack") = value
        End Set
    End Property

    ''' <summary>The text column first, then up to two more text columns of the table (not id, id_..., active, eid).</summary>
    Protected ReadOnly Property m_str_columnasPrincipales As String
        Get
            ' The list is worked out once and kept in ViewState. An empty result is worked out
            ' again on the next read.
            If CStr(ViewState("m_str_columnasPrincipales")) = "" Then
                ' The text column goes first, even when the view has no such column.
                Dim l_lst As New List(Of String) From {f_str_campoBusqueda()}
                For Each l_dtr As DataRow In columnas.f_dtt_columnas(a_str_tabla).Rows
                    Dim l_str As String = l_dtr("columna")
                    ' Keys, foreign keys, active and eid are skipped, and only columns whose type
                    ' is empty or contains TEXT are taken, up to three names. For gen_zona, a view
                    ' with id, zona, id_zona, nivel INTEGER, nombre TEXT, codigo TEXT and active
                    ' gives "zona,nombre,codigo".
                    If l_lst.Count < 3 AndAlso Not l_lst.Contains(l_str) AndAlso l_str <> "id" AndAlso Not l_str.StartsWith("id_") AndAlso l_str <> "active" AndAlso l_str <> "eid" AndAlso (l_dtr("tipo") = "" OrElse l_dtr("tipo").ToString.ToUpper.Contains("TEXT")) Then l_lst.Add(l_str)
                Next
                ViewState("m_str_columnasPrincipales") = String.Join(",", l_lst)
            End If
            Return ViewState("m_str_columnasPrincipales")
        End Get
    End Property

    Public MustOverride Sub s_enlazar()
    Public MustOverride Sub s_cambiarEstilos(ByVal p_str_cssClass As String)

    Public Sub OnSeleccionar(ByVal sender As Object, ByVal e As EventArgs)
        ' Public so that derived controls and the page can raise the event from outside the class.
        RaiseEvent Seleccionar(sender, e)
    End Sub

    ''' <summary>The control's filters and the given condition, joined with "and".</summary>
    Public Function f_str_evaluaFiltros(ByVal p_str_condicion As String) As String
        ' Each non-empty part is bracketed so that an "or" inside one stays within it. "nivel <=
        ' 2" and "[zona] like '%a%'" give "(nivel <= 2) and ([zona] like '%a%')"; if every part is
        ' empty the result is "".
        Dim l_lst As New List(Of String)
        For Each l_str As String In {a_str_filtros, a_str_filtroTemporal, p_str_condicion}
            If l_str <> "" Then l_lst.Add("(" & l_str & ")")
        Next
        Return String.Join(" and ", l_lst)
    End Function

    ''' <summary>Whether the filter limits equipment to those of a visit contract.</summary>
    Public Function f_str_verificarFiltroContratoVisita(ByVal p_str_filtro As String) As Boolean
        ' The test ignores case and holds only for the equ_equipo table.
        Return a_str_tabla = "equ_equipo" AndAlso p_str_filtro.ToLower.Contains("contratovisita")
    End Function

    ''' <summary>The grid's fields: a_str_camposGrilla, else every column of the table but active and eid.</summary>
    Public Function f_str_camposMostrar() As String
        ' A list that has been set is used as it stands.
        If a_str_camposGrilla <> "" Then Return a_str_camposGrilla
        Dim l_lst As New List(Of String)
        For Each l_dtr As DataRow In columnas.f_dtt_columnas(a_str_tabla).Rows
            ' A column name holding a dot is bracketed so that SQL does not read it as
            ' table.column: catalogo.equipo becomes [catalogo.equipo].
            If l_dtr("columna") <> "active" And l_dtr("columna") <> "eid" Then l_lst.Add(If(l_dtr("columna").ToString.Contains("."), "[" & l_dtr("columna") & "]", l_dtr("columna")))
        Next
        Return String.Join(", ", l_lst)
    End Function

    ''' <summary>The text column: the table's name without its module (gen_zona: zona, cat_catalogo.equipo: catalogo.equipo).</summary>
    Public Function f_str_campoBusqueda() As String
        ' A name without an underscore gives IndexOf -1 and is returned whole.
        Return a_str_tabla.Substring(a_str_tabla.IndexOf("_") + 1)
    End Function

    Public Function f_bln_esRecursivo() As Boolean
        ' The table is recursive when the view has a column named id_ plus the text column, such
        ' as id_zona for gen_zona. Doubling any quote keeps the DataTable expression valid.
        Return columnas.f_dtt_columnas(a_str_tabla).Select("columna = 'id_" & f_str_campoBusqueda().Replace("'", "''") & "'").Length > 0
    End Function

    ''' <summary>The parent column of a recursive table; with True as ",[column]" for a field list, followed by the level column where the table has one (gen_zona's hierarchy starts at a level); "" when not recursive.</summary>
    Public Function f_str_campoRecursivo(Optional ByVal p_bln_lista As Boolean = False) As String
        If Not f_bln_esRecursivo() Then Return ""
        ' For gen_zona with a nivel column, True gives ",[id_zona],[nivel]" and False gives
        ' "id_zona".
        Return If(p_bln_lista, ",[id_" & f_str_campoBusqueda() & "]" & If(registro.f_bol_tieneColumna("view_" & a_str_tabla.Replace(".", "_"), "nivel"), ",[nivel]", ""), "id_" & f_str_campoBusqueda())
    End Function

    ''' <summary>The criteria rows of grd_buscar, one per search column, with the text in row p_int_posicion (1-based); joined columns (with "_") choose from a list.</summary>
    Public Function f_dtt_buscar(ByVal p_str_texto As String, ByVal p_int_posicion As Integer) As DataTable
        Dim l_dtt As New DataTable("buscar")
        l_dtt.Columns.Add("campo")
        l_dtt.Columns.Add("titulo")
        l_dtt.Columns.Add("valor")
        l_dtt.Columns.Add("lista", GetType(Boolean))
        l_dtt.Columns.Add("texto", GetType(Boolean))
        ' An empty or unset a_str_campo falls back to the main columns.
        For Each l_str As String In If(a_str_campo Is Nothing OrElse a_str_campo = "", m_str_columnasPrincipales, a_str_campo).Split(",")
            ' Only the row at p_int_posicion - 1 gets the text, so 0 or a position past the last
            ' column puts it nowhere. A name with "_", such as id_zona, is a list and every other
            ' name a text box, so lista and texto are always opposite.
            l_dtt.Rows.Add(l_str, samm_web.web.f_str_textoRecurso(l_str, a_str_tabla, True), If(l_dtt.Rows.Count = p_int_posicion - 1, p_str_texto, ""), l_str.Contains("_"), Not l_str.Contains("_"))
        Next
        Return l_dtt
    End Function

    ''' <summary>The filter of the criteria in the grid: "like" for texts, "=" for list choices.</summary>
    Public Function f_str_obtenerFiltro(ByVal p_grv As GridView) As String
        Dim l_lst As New List(Of String)
        For Each l_grw As GridViewRow In p_grv.Rows
            ' The grid needs campo and lista among its DataKeyNames, which the rows of
            ' f_dtt_buscar supply.
            Dim l_str_campo As String = p_grv.DataKeys(l_grw.RowIndex)("campo")
            If p_grv.DataKeys(l_grw.RowIndex)("lista") Then
                Dim l_drp As DropDownList = l_grw.FindControl("drp_buscar")
                ' Doubling quotes keeps a value such as O'Brien inside its literal, as [campo] =
                ' 'O''Brien'. An empty choice adds no condition.
                If l_drp.SelectedValue <> "" Then l_lst.Add("[" & l_str_campo & "] = '" & l_drp.SelectedValue.Replace("'", "''") & "'")
            Else
                Dim l_txt As TextBox = l_grw.FindControl("txt_buscar")
                ' Text criteria match anywhere in the column. Empty text adds nothing, and when
                ' every criterion is empty the result is "".
                If l_txt.Text <> "" Then l_lst.Add("[" & l_str_campo & "] like '%" & l_txt.Text.Replace("'", "''") & "%'")
            End If
        Next
        Return String.Join(" and ", l_lst)
    End Function

    Public Function f_dtt_busquedaAvanzada(ByVal p_grv As GridView) As DataTable
        ' The grid's criteria are joined to the control's fixed and temporary filters, read over
        ' the grid's fields, for the current company of the table.
        Return Aplicacion.f_dtt_datosXtabla(a_str_tabla, f_str_evaluaFiltros(f_str_obtenerFiltro(p_grv)), f_str_camposMostrar(), samm_web.web.f_str_empresaActual(a_str_tabla))
    End Function

    ''' <summary>Fills the lists of the criteria rows with the values that the results hold, keeping the choice.</summary>
    Public Sub s_enlazarDropBuscar(ByVal p_dtt As DataTable, ByVal p_grv As GridView)
        For Each l_grw As GridViewRow In p_grv.Rows
            Dim l_str_campo As String = p_grv.DataKeys(l_grw.RowIndex)("campo")
            Dim l_drp As DropDownList = l_grw.FindControl("drp_buscar")
            ' Only list rows are refilled, and only when the results have that column; otherwise
            ' the list keeps its items.
            If p_grv.DataKeys(l_grw.RowIndex)("lista") AndAlso p_dtt IsNot Nothing AndAlso p_dtt.Columns.Contains(l_str_campo) Then
                ' The current choice is read before the list is cleared so that it can be
                ' restored.
                Dim l_str_valor As String = l_drp.SelectedValue
                l_drp.Items.Clear()
                ' The empty first item means no filter.
                l_drp.Items.Add("")
                For Each l_dtr As DataRow In New DataView(p_dtt).ToTable(True, l_str_campo).Rows
                    ' ToTable(True) gives distinct values, but a NULL and an empty text both print
                    ' as "". This check keeps the list free of repeats, including the empty first
                    ' item.
                    If l_drp.Items.FindByValue(l_dtr(0).ToString) Is Nothing Then l_drp.Items.Add(l_dtr(0).ToString)
                Next
                ' A choice absent from the new results is dropped, leaving the empty item
                ' selected.
                If l_drp.Items.FindByValue(l_str_valor) IsNot Nothing Then l_drp.SelectedValue = l_str_valor
            End If
        Next
    End Sub

    ''' <summary>The rows of the tree: id, text and parent, by text.</summary>
    Public Function f_dtt_datosXtabla_Arbol(ByVal p_str_tabla As String, ByVal p_str_filtro As String) As DataTable
        ' Asks for id, the text column and, on recursive tables, the parent and the level, then
        ' sorts by the text column through the DataView.
        Return New DataView(Aplicacion.f_dtt_datosXtabla(p_str_tabla, p_str_filtro, "id, [" & f_str_campoBusqueda() & "]" & f_str_campoRecursivo(True), samm_web.web.f_str_empresaActual(p_str_tabla)), "", "[" & f_str_campoBusqueda() & "]", DataViewRowState.CurrentRows).ToTable
    End Function
End Class

''' <summary>The date and time input; FechaSeleccionada is the text to store ("00:00" when empty) and takes a DateTime.</summary>
Public Class fechaAvanzada : Inherits UserControl
    Protected WithEvents txt_fecha As TextBox
    Protected WithEvents txt_hora As TextBox

    Public Property FechaSeleccionada As Object
        Get
            ' A date d with no time gives "d 00:00", and when both are empty Trim leaves "00:00".
            Return Trim(txt_fecha.Text & " " & If(txt_hora.Text = "", "00:00", txt_hora.Text))
        End Get
        Set(ByVal value As Object)
            ' CDate throws for a value that is not a date.
            Dim l_dat As DateTime = CDate(value)
            ' A DateTime at or before the cutoff, such as one never set, shows as empty, and the
            ' time is cleared along with it.
            txt_fecha.Text = If(l_dat <= New DateTime(1900, 1, 1), "", l_dat.ToString("dd/MM/yyyy"))
            txt_hora.Text = If(txt_fecha.Text = "", "", l_dat.ToString("HH:mm"))
        End Set
    End Property
End Class
End Namespace

Public Class controles_general_fechaAvanzada : Inherits samm_controles.fechaAvanzada
End Class

Namespace controles
Public Class BotonImagen : Inherits ImageButton
End Class
End Namespace

''' <summary>The result grid of the popup search; pages by f_int_numeroRegistrosGrilla and raises Seleccionar when a row is picked.</summary>
Public Class controles_grilla : Inherits UserControl
    Protected WithEvents grv_datos As GridView
    Public Event Seleccionar As EventHandler

    Public Property a_bln_mostrarSeleccionador As Boolean
        Get
            ' Shows the grid's select column.
            Return grv_datos.AutoGenerateSelectButton
        End Get
        Set(ByVal value As Boolean)
            grv_datos.AutoGenerateSelectButton = value
        End Set
    End Property
    Public Property a_int_valorSeleccionado As Integer
        Get
            ' 0 until a row is picked.
            Return If(ViewState("a_int_valorSeleccionado") Is Nothing, 0, ViewState("a_int_valorSeleccionado"))
        End Get
        Set(ByVal value As Integer)
            ViewState("a_int_valorSeleccionado") = value
        End Set
    End Property
    Public Property a_int_indiceSeleccionado As Integer
        Get
            Return grv_datos.SelectedIndex
        End Get
        Set(ByVal value As Integer)
            grv_datos.SelectedIndex = value
        End Set
    End Property

    Public Function f_dtt_tabla() As DataTable
        Return ViewState("f_dtt_tabla")
    End Function

    Public Sub s_enlazar(ByVal p_dtt As DataTable, ByVal p_bln_mantenerPagina As Boolean)
        ' The table is kept in ViewState so paging can bind again without a new query.
        ViewState("f_dtt_tabla") = p_dtt
        ' New data starts at page one, while paging passes True to stay on the page just chosen.
        If Not p_bln_mantenerPagina Then grv_datos.PageIndex = 0
        ' The page size comes from the site's setting on every bind.
        grv_datos.PageSize = samm_web.web.f_int_numeroRegistrosGrilla
        grv_datos.DataSource = p_dtt
        grv_datos.DataBind()
    End Sub

    Protected Sub grv_datos_PageIndexChanging(ByVal sender As Object, ByVal e As GridViewPageEventArgs) Handles grv_datos.PageIndexChanging
        grv_datos.PageIndex = e.NewPageIndex
        ' The selection is a row index within the page, so it is cleared when the page changes.
        grv_datos.SelectedIndex = -1
        s_enlazar(f_dtt_tabla, True)
    End Sub

    Protected Sub grv_datos_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles grv_datos.SelectedIndexChanged
        ' The grid needs id among its DataKeyNames. The value is stored before Seleccionar is
        ' raised so that handlers can read it.
        a_int_valorSeleccionado = grv_datos.DataKeys(grv_datos.SelectedIndex)("id")
        RaiseEvent Seleccionar(Me, e)
    End Sub
End Class

Namespace samm_componentes
Public MustInherit Class Componente : Inherits UserControl
    ''' <summary>Whether the current role has the permission accion on pagina.</summary>
    Public Function f_bln_validarPermiso(ByVal p_str_pagina As String, ByVal p_str_accion As String, ByVal p_bln_mostrarMensaje As Boolean) As Boolean
        ' The current session's role and permissions table decide.
        Return New samm_logica.Seguridad(samm_web.web.f_str_rolActual, samm_web.web.f_dtt_permisos).f_bln_tienePermiso(p_str_pagina, p_str_accion)
    End Function

    Public MustOverride Sub OnAceptar(ByVal sender As Object, ByVal e As EventArgs)
End Class

''' <summary>The states of the document's type, its current one marked.</summary>
Public Class controles_doc_doc_estados : Inherits UserControl
    Protected WithEvents lit_estados As Literal

    Public Property a_int_idDocumento As Integer
        Get
            ' CInt of an unset key gives 0.
            Return CInt(ViewState("a_int_idDocumento"))
        End Get
        Set(ByVal value As Integer)
            ViewState("a_int_idDocumento") = value
        End Set
    End Property

    Public Sub s_enlazarEstados()
        Dim l_doc As New doc_documento(a_int_idDocumento, -1)
        Dim l_lst As New List(Of String)
        ' These are the active states of the type of the document's subtype, in their orden; the
        ' subtype comes from the stored document.
        For Each l_dtr As DataRow In registro.f_dtt_ejecutar("SELECT e.id, e.estadoTipoDocumento FROM doc_estadoTipoDocumento e JOIN doc_subtipoDocumento s ON s.id_tipoDocumento = e.id_tipoDocumento WHERE s.id = @p0 AND e.active = 1 ORDER BY e.orden", l_doc.a_int_id_subtipoDocumento).Rows
            ' Names are HTML-encoded because they go into a Literal, and the current state gets
            ' the class estadoActual.
            l_lst.Add("<span class=""" & If(l_dtr("id") = l_doc.a_int_id_estadoTipoDocumento, "estadoActual", "estado") & """>" & System.Web.HttpUtility.HtmlEncode(l_dtr("estadoTipoDocumento")) & "</span>")
        Next
        ' &gt; renders as > between the states.
        lit_estados.Text = String.Join(" &gt; ", l_lst)
    End Sub
End Class
End Namespace

Namespace Resources
Friend Class res_mensajes
    ''' <summary>
    ''' Built once for the class, reading the resources of the App_GlobalResources assembly.
    ''' </summary>
    Private Shared ReadOnly m_rsm As New System.Resources.ResourceManager("Resources.res_mensajes", System.Reflection.Assembly.Load("App_GlobalResources"))
    Friend Shared ReadOnly Property camposObligatorios As String
        Get
            ' GetString uses the current UI culture and returns Nothing for a missing key.
            Return m_rsm.GetString("camposObligatorios")
        End Get
    End Property
End Class

Friend Class res_controles
    Private Shared ReadOnly m_rsm As New System.Resources.ResourceManager("Resources.res_controles", System.Reflection.Assembly.Load("App_GlobalResources"))
    Friend Shared ReadOnly Property seleccione As String
        Get
            Return m_rsm.GetString("seleccione")
        End Get
    End Property
    Friend Shared ReadOnly Property seleccioneLista As String
        Get
            Return m_rsm.GetString("seleccioneLista")
        End Get
    End Property
    Friend Shared ReadOnly Property noExiste As String
        Get
            Return m_rsm.GetString("noExiste")
        End Get
    End Property
End Class
End Namespace
