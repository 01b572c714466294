Imports System
Imports System.Collections
Imports System.Data
Imports System.Web.HttpContext
Imports System.Linq
Imports System.Text.RegularExpressions
Imports samm_web
Imports System.web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports capadatos
Imports samm_datos
Imports samm_Logica
Imports samm_controles

Namespace samm_componentes
Partial Class controles_general_atributos
    Inherits Componente

    'Variables que almacenan los datos id, uso, cantidad de defecto
    Private m_obj_documento As Object
    ''' <summary>
    ''' Counts the rows bound so far that carry a non-empty default value. s_cargarDefecto only ever
    ''' increases it and shows the "load all" button once it is above zero. Nothing resets it, so a
    ''' second bind in the same request starts from the earlier total.
    ''' </summary>
    Private a_int_cantidadDefecto As Integer = 0
    ''' <summary>
    ''' Holds the active attribute rows (id, id_opcionatributo) of the current record. The two save
    ''' functions load it once, the first time a multiple-selection row is saved, and the
    ''' s_guardarMultiple* methods filter it. In document mode it is filled from
    ''' doc_documentoAtributo even though the name says equipment.
    ''' </summary>
    Private m_dtt_atributosEquipo As DataTable
    ''' <summary>
    ''' Id of the record whose attributes are shown: the equipment in mode 1, the document in mode
    ''' 2. It lives in ViewState so it survives postbacks. A missing entry converts to 0, which mode
    ''' 2 reads as a document that has not been saved yet.
    ''' </summary>
    Public Property a_int_idRegistro() As Integer
        Get
            Return ViewState("a_int_idRegistro")
        End Get
        Set(ByVal Value As Integer)
            ViewState("a_int_idRegistro") = Value
        End Set
    End Property

    ''' <summary>
    ''' Selects the data source and the save path: 1 works on equipment attributes and 2 on document
    ''' attributes. s_enlazar and btiAceptar_Click do nothing for any other value. It is kept in
    ''' ViewState like a_int_idRegistro.
    ''' </summary>
    Public Property a_int_uso() As Integer
        Get
            Return ViewState("a_int_uso")
        End Get
        Set(ByVal Value As Integer)
            ViewState("a_int_uso") = Value
        End Set
    End Property
    ''' <summary>
    ''' Entry point that binds the grid for the current mode and then sets whether the save button
    ''' is enabled. btiAceptar_Click calls it again after saving, so the grid always shows what was
    ''' just stored.
    ''' </summary>
    Public Sub s_enlazar()
        ' The "creation form" notice is hidden on every bind and shown again only on the
        ' new-document path below.
        lbl_modo.Visible = False
        If a_int_uso = 1 Then
            s_cargarAtributos()
            s_validarEditaEquipos()
        ElseIf a_int_uso = 2 Then 'Cargado de datos desde pedido y formularios de documentos
            ' Id 0 in mode 2 means the document is still being created. The temp path is the
            ' page-name segment running from "doc_" up to ".aspx", then "_" and the user id. For
            ' example, ".../doc_documento_ot.aspx?id=0" with user 7 gives
            ' archivos/temp/doc_documento_ot_7.dat. If that file is missing, the grid is not bound
            ' and the button keeps its previous state.
            If a_int_idRegistro = 0 Then
                'Determina si se creando un nuevo documento
                Dim ls_ruta As String = HttpContext.Current.Server.MapPath("../../archivos/temp/") + Request.RawUrl.Substring(Request.RawUrl.IndexOf("doc_"), Request.RawUrl.IndexOf(".aspx") - Request.RawUrl.IndexOf("doc_")) + "_" + CStr(samm_web.web.f_int_usuarioActual) + ".dat"
                ' The file holds the serialized document the form is creating. Its presence is the
                ' only sign that there is something to attach attributes to.
                If IO.File.Exists(ls_ruta) Then
                    s_cargarAtributosXSubtipo()
                    lbl_modo.Text = samm_web.web.f_str_textoDesdeArchivoRecurso("res_mensajes", "formularioCreacion")
                    lbl_modo.Visible = True
                    ' On this path the button is enabled without the state or permission checks
                    ' used for saved documents.
                    btiAceptar.Enabled = True
                End If
            Else
                ' An existing document is bound from its stored attributes, then the edit gates
                ' are applied.
                s_cargarAtributosXDoc()
                s_validarEditaDocumento()
            End If
        End If
    
    End Sub
    ''' <summary>
    ''' Applies two gates in order. First, the state of the document type must allow editing. Only
    ''' then is the "editarinfoadicional" permission for the current page checked.
    ''' </summary>
    Private Sub s_validarEditaDocumento()
        Dim ldc_documento As New capadatos.samm_datos.doc_documento(a_int_idRegistro, CInt(web.f_str_empresaActual("doc_documento")))
        Dim eDocumento As New capadatos.samm_datos.doc_estadoTipoDocumento(ldc_documento.a_int_id_estadoTipoDocumento, -1)
        ' If the state forbids editing, the button stays disabled and the permission lookup is
        ' skipped.
        btiAceptar.Enabled = eDocumento.a_bol_editaDocumento
        If eDocumento.a_bol_editaDocumento Then
            ' The permission object name is the last "/" segment of RawUrl cut at ".aspx". For
            ' example, "/app/docs/doc_documento_ot.aspx?id=5" gives "doc_documento_ot".
            btiAceptar.Enabled = f_bln_validarPermiso(Split(Request.RawUrl.Split("/")(Request.RawUrl.Split("/").Length - 1), ".aspx")(0), "editarinfoadicional", False)
        End If

    End Sub
    ''' <summary>
    ''' Equipment mode needs the "editar" permission on equ_equipoAtributo. Document state plays no
    ''' part here.
    ''' </summary>
    Private Sub s_validarEditaEquipos()
        'Validar si tiene permiso para editar los atributos
        btiAceptar.Enabled = f_bln_validarPermiso("equ_equipoAtributo", "editar", False)
    End Sub

    ''' <summary>
    ''' Binds the equipment's attributes and counts the required attributes that have no value yet.
    ''' When any are found, the validation summary header shows the required-fields message.
    ''' </summary>
    Public Sub s_cargarAtributos()

        Dim ldtt_datos As Data.DataTable
        Dim li_int_totalObl As Integer
        Dim ldtr_fila As Data.DataRow
        With grvDatos

            ' The data source is read back as a DataTable on the next line. f_dtt_caracteristicas
            ' therefore has to return a DataTable, or the assignment fails.
            .DataSource = samm_logica.Equipo.f_dtt_caracteristicas(a_int_idRegistro, web.f_str_empresaActual("cat_atributo"))
            ldtt_datos = .DataSource
            li_int_totalObl = 0
            For Each ldtr_fila In ldtt_datos.Rows
                ' Only rows that pass Miscelanea.f_bol_esDBNULL on id_atributo and whose
                ' obligatorio is 1 or True are counted. Section rows are skipped this way.
                If Not samm_logica.Miscelanea.f_bol_esDBNULL(ldtr_fila("id_atributo").GetType) AndAlso (ldtr_fila("obligatorio") = 1 Or ldtr_fila("obligatorio") = True) Then
                    ' An empty string or Nothing in valor counts as missing. For example, two
                    ' required rows with empty values give a total of 2.
                    If ldtr_fila("valor") = ("") Or ldtr_fila("valor") Is Nothing Then
                        li_int_totalObl = li_int_totalObl + 1
                    End If
                End If
            Next
            ' The header is set only when the count is positive. Otherwise only lbl_MensajeObli is
            ' cleared, and the summary header keeps whatever it held.
            If li_int_totalObl > 0 Then
                vlsFormulario.HeaderText = Resources.res_mensajes.camposObligatorios
            Else
                lbl_MensajeObli.Text = ""
            End If
            ' DataBind raises RowDataBound for each row, so s_colocarValores and s_cargarDefecto
            ' run inside this call, once per data row.
            .DataBind()
        End With
    End Sub
    ''' <summary>
    ''' Binds the saved attribute values of an existing document. Row layout is then done by the
    ''' same RowDataBound handler used in equipment mode.
    ''' </summary>
    Public Sub s_cargarAtributosXDoc()
        With grvDatos
            .DataSource = samm_logica.Documento.f_dtt_caracteristicas(a_int_idRegistro, web.f_str_empresaActual("cat_atributo"))
            .DataBind()
        End With
    End Sub
    ''' <summary>
    ''' For a document still being created, it reads the serialized object from the temp file to get
    ''' its subtype. It then binds the attributes defined for that subtype. The deserialized object
    ''' is kept in m_obj_documento.
    ''' </summary>
    Public Sub s_cargarAtributosXSubtipo()
        Dim lint_idSubtipo As Integer = 0
        Dim ser As New Serializador
        Dim ls_ruta As String = HttpContext.Current.Server.MapPath("../../archivos/temp/") + Request.RawUrl.Substring(Request.RawUrl.IndexOf("doc_"), Request.RawUrl.IndexOf(".aspx") - Request.RawUrl.IndexOf("doc_")) + "_" + CStr(samm_web.web.f_int_usuarioActual) + ".dat"
        m_obj_documento = ser.f_bol_desSerializar(ls_ruta)
        ' The deserialized object must be a doc_documento, or a type derived from it, for this
        ' cast to succeed.
        lint_idSubtipo = CType(m_obj_documento, capadatos.samm_datos.doc_documento).a_int_id_subtipoDocumento
        With grvDatos
            .DataSource = samm_logica.Documento.f_dtt_caracteristicasXSubtipo(lint_idSubtipo, web.f_str_empresaActual("cat_atributo"))
            .DataBind()
        End With
    End Sub
    ''' <summary>
    ''' Reconciles one equipment checkbox list with the cached rows in m_dtt_atributosEquipo. A
    ''' checked option with no row is inserted, and a checked option with a row has its observations
    ''' updated using the cached id. Every row of an unchecked option is collected and deactivated
    ''' at the end. The cache must be loaded first, which f_str_guardarDato does.
    ''' </summary>
    Public Sub s_guardarMultipleSeleccionConID(ByVal p_chb As CheckBoxList, ByVal p_int_idAtributo As Integer, ByVal p_txt_observaciones As TextBox)
        Dim larr_idsEliminar As New ArrayList

        Dim ldtv_atributosEquipoFiltro As New DataView(m_dtt_atributosEquipo)
        Dim leqa_atributo As capadatos.samm_datos.equ_equipoAtributo
        For Each litm_opcion As ListItem In p_chb.Items
            ' The filter matches on option id only, not on attribute id. CInt throws if an item
            ' value is not numeric.
            ldtv_atributosEquipoFiltro.RowFilter = "id_opcionatributo=" & CInt(litm_opcion.Value)

            If litm_opcion.Selected Then
                If ldtv_atributosEquipoFiltro.Count = 0 Then
                    leqa_atributo = New capadatos.samm_datos.equ_equipoAtributo(0, web.f_int_usuarioActual)
                    leqa_atributo.a_int_id_atributo = p_int_idAtributo
                    leqa_atributo.a_int_id_equipo = Me.a_int_idRegistro
                    leqa_atributo.a_int_id_opcionAtributo = CInt(litm_opcion.Value)
                    leqa_atributo.a_str_equipoAtributo = p_txt_observaciones.Text
                    lbl_mensaje.Text &= leqa_atributo.f_strInsertar(web.f_str_licencia(True), samm_web.web.f_str_empresaActual("equ_equipo"), Nothing)
                Else
                    ' The id comes straight from the first cached row matching the option, so no
                    ' extra database read is made.
                    leqa_atributo = New capadatos.samm_datos.equ_equipoAtributo(CInt(ldtv_atributosEquipoFiltro.Item(0)("id")), web.f_int_usuarioActual)
                    leqa_atributo.a_str_equipoAtributo = p_txt_observaciones.Text
                    lbl_mensaje.Text &= leqa_atributo.f_strActualizar(Nothing)
                End If
            Else
                ' Every matching row is collected, so duplicate rows for one unchecked option are
                ' all deactivated.
                For i As Integer = 0 To ldtv_atributosEquipoFiltro.Count - 1
                    larr_idsEliminar.Add(ldtv_atributosEquipoFiltro.Item(i)("id"))
                Next
            End If
        Next
        ' Deactivation waits until the loop ends, so the DataView filter is never applied to a set
        ' that is changing. Each result string is appended to lbl_mensaje.
        For Each lint_idEliminar As Integer In larr_idsEliminar
            leqa_atributo = New capadatos.samm_datos.equ_equipoAtributo(lint_idEliminar, web.f_int_usuarioActual)
            ' Removal is a soft delete: the row is marked inactive and written with f_strActivar
            ' rather than deleted.
            leqa_atributo.a_bol_active = False
            lbl_mensaje.Text &= leqa_atributo.f_strActivar(Nothing)
        Next

    End Sub
    ''' <summary>
    ''' Same reconciliation as s_guardarMultipleSeleccionConID, but the update branch looks the row
    ''' id up again in the database. The lookup filters on equipment, active flag, attribute and
    ''' option instead of reusing the cached id.
    ''' </summary>
    Public Sub s_guardarMultipleSeleccion(ByVal p_chb As CheckBoxList, ByVal p_int_idAtributo As Integer, ByVal p_txt_observaciones As TextBox)
        Dim larr_idsEliminar As New ArrayList

        Dim ldtv_atributosEquipoFiltro As New DataView(m_dtt_atributosEquipo)
        Dim leqa_atributo As capadatos.samm_datos.equ_equipoAtributo
        For Each litm_opcion As ListItem In p_chb.Items
            ldtv_atributosEquipoFiltro.RowFilter = "id_opcionatributo=" & CInt(litm_opcion.Value)

            If litm_opcion.Selected Then
                If ldtv_atributosEquipoFiltro.Count = 0 Then
                    leqa_atributo = New capadatos.samm_datos.equ_equipoAtributo(0, web.f_int_usuarioActual)
                    leqa_atributo.a_int_id_atributo = p_int_idAtributo
                    leqa_atributo.a_int_id_equipo = Me.a_int_idRegistro
                    leqa_atributo.a_int_id_opcionAtributo = CInt(litm_opcion.Value)
                    leqa_atributo.a_str_equipoAtributo = p_txt_observaciones.Text
                    lbl_mensaje.Text &= leqa_atributo.f_strInsertar(web.f_str_licencia(True), samm_web.web.f_str_empresaActual("equ_equipo"), Nothing)
                Else
                    ' Rows(0) on the next line assumes this query returns at least one row for the
                    ' option that the cache reported as existing.
                    Dim ldtt_equAtributo As Data.DataTable = capadatos.samm_datos.equ_equipoAtributo.f_dttequ_equipoAtributos("id_equipo= " & Me.a_int_idRegistro & " AND active = 1 and id_atributo=" & p_int_idAtributo & " and id_opcionAtributo=" & CInt(litm_opcion.Value) & "", "id_opcionAtributo", "id, equipoAtributo", web.f_str_empresaActual("equ_equipo"))
                    leqa_atributo = New capadatos.samm_datos.equ_equipoAtributo(CInt(ldtt_equAtributo.Rows(0)("id")), web.f_int_usuarioActual)
                    leqa_atributo.a_str_equipoAtributo = p_txt_observaciones.Text
                    lbl_mensaje.Text &= leqa_atributo.f_strActualizar(Nothing)
                End If
            Else
                For i As Integer = 0 To ldtv_atributosEquipoFiltro.Count - 1
                    larr_idsEliminar.Add(ldtv_atributosEquipoFiltro.Item(i)("id"))
                Next
            End If
        Next
        For Each lint_idEliminar As Integer In larr_idsEliminar
            leqa_atributo = New capadatos.samm_datos.equ_equipoAtributo(lint_idEliminar, web.f_int_usuarioActual)
            leqa_atributo.a_bol_active = False
            lbl_mensaje.Text &= leqa_atributo.f_strActivar(Nothing)
        Next

    End Sub


    ''' <summary>
    ''' Document version of the reconciliation. It works on doc_documentoAtributo rows and uses the
    ''' document's active attribute rows that f_str_guardarDatoDoc caches in m_dtt_atributosEquipo.
    ''' </summary>
    Public Sub s_guardarMultipleSeleccionDoc(ByVal p_chb As CheckBoxList, ByVal p_int_idAtributo As Integer, ByVal p_txt_observaciones As TextBox)
        Dim larr_idsEliminar As New ArrayList

        Dim ldtv_atributosEquipoFiltro As New DataView(m_dtt_atributosEquipo)
        Dim leqa_atributo As capadatos.samm_datos.doc_documentoAtributo
        For Each litm_opcion As ListItem In p_chb.Items
            ldtv_atributosEquipoFiltro.RowFilter = "id_opcionatributo=" & CInt(litm_opcion.Value)

            If litm_opcion.Selected Then
                If ldtv_atributosEquipoFiltro.Count = 0 Then
                    leqa_atributo = New capadatos.samm_datos.doc_documentoAtributo(0, web.f_int_usuarioActual)
                    leqa_atributo.a_int_id_atributo = p_int_idAtributo
                    leqa_atributo.a_int_id_documento = Me.a_int_idRegistro
                    leqa_atributo.a_int_id_opcionAtributo = CInt(litm_opcion.Value)
                    leqa_atributo.a_str_documentoAtributo = p_txt_observaciones.Text
                    lbl_mensaje.Text &= leqa_atributo.f_strInsertar(web.f_str_licencia(True), samm_web.web.f_str_empresaActual("[doc_documento.cotizacion]"), Nothing)
                Else
                    ' As in the equipment variant, the id is looked up again by document,
                    ' attribute and option, and the first returned row is used.
                    Dim ldtt_opcAtributo As Data.DataTable = capadatos.samm_datos.doc_documentoAtributo.f_dttdoc_documentoAtributos("id_documento= " & Me.a_int_idRegistro & " AND active = 1 and id_atributo=" & p_int_idAtributo & " and id_opcionAtributo=" & CInt(litm_opcion.Value) & "", "id_opcionAtributo", "id, documentoAtributo", web.f_str_empresaActual("equ_equipo"))
                    leqa_atributo = New capadatos.samm_datos.doc_documentoAtributo(CInt(ldtt_opcAtributo.Rows(0)("id")), web.f_int_usuarioActual)
                    leqa_atributo.a_str_documentoAtributo = p_txt_observaciones.Text
                    lbl_mensaje.Text &= leqa_atributo.f_strActualizar(Nothing)
                End If
            Else
                For i As Integer = 0 To ldtv_atributosEquipoFiltro.Count - 1
                    larr_idsEliminar.Add(ldtv_atributosEquipoFiltro.Item(i)("id"))
                Next
            End If
        Next
        ' Unchecked options are deactivated after all inserts and updates, in the same soft-delete
        ' way as for equipment.
        For Each lint_idEliminar As Integer In larr_idsEliminar
            leqa_atributo = New capadatos.samm_datos.doc_documentoAtributo(lint_idEliminar, web.f_int_usuarioActual)
            leqa_atributo.a_bol_active = False
            lbl_mensaje.Text &= leqa_atributo.f_strActivar(Nothing)
        Next
    End Sub


    ''' <summary>
    ''' Runs for each data row during DataBind. s_colocarValores goes first and s_cargarDefecto
    ''' second. Where both change Cells(0).ColumnSpan or the Cells(1) style, the settings from
    ''' s_cargarDefecto are the ones kept.
    ''' </summary>
    Protected Sub dtlDatos_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewRowEventArgs) Handles grvDatos.RowDataBound
        'Si es una fila de datos
        If e.Row.RowType = DataControlRowType.DataRow Then
            s_colocarValores(e.Row)
            s_cargarDefecto(e.Row)
        End If
    End Sub
    ''' <summary>
    ''' Reads the URL-validation expression from the general configuration (config 'expresionURL',
    ''' module 'general'). Only id and valor are returned.
    ''' </summary>
    Public Function f_obtenerExpresion() As DataTable
        'buscar la expersión regular de las url en la tabla de config
        Dim ldtt_resultado As DataTable = capadatos.samm_datos.gen_config.f_dttgen_configes("config = 'expresionURL' and modulo = 'general'", "", "id,valor", samm_web.web.f_str_empresaActual())
        Return ldtt_resultado
    End Function
    ''' <summary>
    ''' Returns the trimmed input if it matches the configured expression, and an empty string
    ''' otherwise. The configuration is queried again on every call, so each URL checked costs one
    ''' read.
    ''' </summary>
    Public Function f_procesarURL(ByVal s_URL As String) As String
        Dim b_tiene_url As Boolean = False
        Dim s_expresion_nueva As String = ""
        Dim mtch As Match
        Dim regexURL As Regex
        'obtener expresion regular desde tabla de configuarcion
        Dim s_expresionComp As DataTable = f_obtenerExpresion()
        ' If several configuration rows come back, the expression from the last one is used.
        For Each row As DataRow In s_expresionComp.Rows
            ' A blank stored value is replaced with the built-in expression below and saved to the
            ' configuration row. Later calls then read it from the table instead of writing it
            ' again.
            If row("valor").trim(" ") = "" Then
                ' SI NO ESTÁ, ACTUALIZAR EL REGISTRO CON UNA EXPRESIÓN BÁSICA
                Dim s_expresion As New capadatos.samm_datos.gen_config(CInt(row("id")), samm_web.web.f_int_usuarioActual)
                s_expresion.a_str_valor = "(^(http:\/\/www\.|https:\/\/www\.|http:\/\/|https:\/\/|www\.)?[a-z0-9]+([\.\-]{1}[a-z0-9]+)?\.(co|com+(^[\.]*)?|edu+(^[\.]*)?|gov+(^[\.]*)?|net+(^[\.]*)?|org+(^[\.]*)?|biz+(^[\.]*)?|info+(^[\.]*)?|us+(^[\.]*)?|ca+(^[\.]*)?|uk+(^[\.]*)?|mx+(^[\.]*)?|es+(^[\.]*)?|gl+(^[\.]*)?|tv+(^[\.]*)?|be+(^[\.]*)?)(:[0-9]{1,5})?(\/.*)?|^(http:\/\/|https:\/\/|ftp:\/\/)?(0*([0-9]|[1-8][0-9]|9[0-9]|1[0-9]{2}|2[0-4][0-9]|25[0-5])\.0*([0-9]|[1-8][0-9]|9[0-9]|1[0-9]{2}|2[0-4][0-9]|25[0-5])\.0*([0-9]|[1-8][0-9]|9[0-9]|1[0-9]{2}|2[0-4][0-9]|25[0-5])\.0*([0-9]|[1-8][0-9]|9[0-9]|1[0-9]{2}|2[0-4][0-9]|25[0-5]))(:[0-9]{1,10})?(\/.*)?|^(http:\/\/www\.|https:\/\/www\.|http:\/\/|https:\/\/|www\.)?localhost(:[0-9]{1,10})?(\/.*)?)$"
                s_expresion.f_strActualizar(Nothing)
                s_expresion_nueva = s_expresion.a_str_valor
            Else
                ' Spaces are removed from the stored expression before it is compiled.
                s_expresion_nueva = row("valor").Replace(" ", "")
            End If
        Next
        s_URL = s_URL.Trim(" ")
        'inicializar la función de validación con la expresión regular
        regexURL = New Regex(s_expresion_nueva, RegexOptions.IgnoreCase)
        ' Matching runs on a lowercased copy (also case-insensitive), but the returned string
        ' keeps its original casing.
        mtch = regexURL.Match(s_URL.ToLower)

        ' Any capture counts as valid. Otherwise the input is replaced by an empty string.
        If mtch.Captures.Count > 0 Then
            b_tiene_url = True
        End If

        If Not b_tiene_url Then
            s_URL = ""
        End If
        Return s_URL
    End Function

    ''' <summary>
    ''' Input with no space is checked as a single URL and returned without separators. Input with
    ''' spaces is split on each space, and every piece is checked and followed by "|". For example,
    ''' "a b" where a passes and b fails gives "a||".
    ''' </summary>
    Public Function f_validarURL(ByVal s_URL As String) As String
        Dim b_tiene_url As Boolean = False
        If Not s_URL.Contains(" ") Then
            s_URL = f_procesarURL(s_URL)
        Else
            ' Consecutive spaces produce empty pieces, and those also go through f_procesarURL.
            Dim ls_urlMultiple() As String = s_URL.Split(" ")
            Dim ls_urlDato As String
            s_URL = ""
            For Each ls_urlDato In ls_urlMultiple
                s_URL &= f_procesarURL(ls_urlDato) & "|"
            Next
        End If
        Return s_URL
    End Function


    ''' <summary>
    ''' Shows, beside each attribute's editable control, a read-only control holding its default
    ''' value. It also wires the "set" button so the browser copies the default into the editable
    ''' control without a postback. It counts rows that have defaults and shows the grid-wide "load
    ''' all" button once one is found.
    ''' </summary>
    Public Sub s_cargarDefecto(ByVal p_dtr_fila As System.Web.UI.WebControls.GridViewRow)
       

        Dim lbt_botonEstablecer As controles.BotonImagen
        Dim lbt_botonCargarTodo As controles.BotonImagen
        Dim ls_valorDefecto As String = ""
        Dim lchb_valoresDefecto As CheckBoxList
        Dim lchb_trae As CheckBoxList
        Dim lddl_lista As DropDownList
        Dim lddl_valoresTrae As DropDownList
        Dim lfec_fechaDef As controles_general_fechaAvanzada
        Dim lfec_fechaTrae As controles_general_fechaAvanzada
        Dim lhyp_url As HyperLink
        Dim ls_urlValidada As String = ""
        Dim ltxl_lista As TextBox
        Dim ltxt_texto As TextBox
        Dim ltxl_textoDef As TextBox
        Dim ltxt_textoDef As TextBox
        Dim ltxt_numeroDef As TextBox
        Dim ltxt_numero As TextBox
        Dim lb_mostrarCargar As Boolean
        ' The saved option id, or 0 when the column is DBNull. In the condition below, 0 marks a
        ' row without a selected option.
        Dim li_valDef As Integer = IIf(p_dtr_fila.DataItem("id_opcionatributo").GetType.ToString.ToLower = "system.dbnull", 0, p_dtr_fila.DataItem("id_opcionatributo"))

        'Elementos del atributo que almacena el valor por defecto
        ltxt_textoDef = CType(p_dtr_fila.FindControl("txt_valorDef"), TextBox)
        ltxl_textoDef = CType(p_dtr_fila.FindControl("txl_valorDef"), TextBox)
        lddl_lista = CType(p_dtr_fila.FindControl("drp_valorDef"), DropDownList)
        lddl_valoresTrae = CType(p_dtr_fila.FindControl("drpValor"), DropDownList)
        lchb_valoresDefecto = CType(p_dtr_fila.FindControl("chb_ValoresDef"), CheckBoxList)
        lchb_trae = CType(p_dtr_fila.FindControl("chbValores"), CheckBoxList)
        ltxt_numeroDef = CType(p_dtr_fila.FindControl("txt_ValorNumericoDef"), TextBox)
        lfec_fechaDef = CType(p_dtr_fila.FindControl("fec_valorDef"), controles_general_fechaAvanzada)
        lfec_fechaTrae = CType(p_dtr_fila.FindControl("fecvalor"), controles_general_fechaAvanzada)
        'Elementos del atributo que almacena el nuevo valor
        lbt_botonEstablecer = CType(p_dtr_fila.FindControl("bti_cargar"), controles.BotonImagen)
        lhyp_url = CType(p_dtr_fila.FindControl("hypLink"), HyperLink)
        ltxl_lista = CType(p_dtr_fila.FindControl("txlValor"), TextBox)
        ltxt_texto = CType(p_dtr_fila.FindControl("txtValor"), TextBox)
        ltxt_numero = CType(p_dtr_fila.FindControl("txtValorNumerico"), TextBox)
        lbt_botonCargarTodo = CType(p_dtr_fila.FindControl("bti_cargarTodo"), controles.BotonImagen)

        'verifica si la fila tiene asignado un id
        lb_mostrarCargar = True
        'verifica que la fila no sea una sección
        If (li_valDef = 0 Or p_dtr_fila.DataItem("cat_atributo_id_seccionAtributo").GetType.ToString = "System.DBNull") Or (Not p_dtr_fila.DataItem("cat_atributo_id_seccionAtributo").GetType.ToString = "System.DBNull" And p_dtr_fila.DataItem("id_Atributo").ToString = "0") Then
            'Es una sección entonces no tiene seleccionar
            lhyp_url.Visible = False
            ltxt_textoDef.Visible = False
            ltxl_textoDef.Visible = False
            lddl_lista.Visible = False
            lchb_valoresDefecto.Visible = False
            ltxt_numeroDef.Visible = False
            lfec_fechaDef.Visible = False
            ' This cell layout replaces the ColumnSpan 2 and hidden second cell that
            ' s_colocarValores set for section rows, because this method runs after it.
            p_dtr_fila.Cells(0).ColumnSpan = 1
            p_dtr_fila.Cells(1).Style("display") = "align=center"
            p_dtr_fila.Cells(1).Style("align") = "center"
            lbt_botonEstablecer.Visible = False
            ' Only the first grid row wires the "load all" button. The script asks for
            ' confirmation with the overwrite message, then calls the client function CargarDatos
            ' with the grid's client id and the value 7.
            If (p_dtr_fila.RowIndex = 0) Then
                Dim li_total As Integer = 7
                lbt_botonCargarTodo.OnClientClick = "javascript:if(confirm('" & samm_Logica.Aplicacion.f_str_textoRecurso("res_mensajes", "sobreescribirdatos") & "')){CargarDatos('" & Me.grvDatos.ClientID & "','" & CStr(li_total) & "');}else{}return false;"
            End If
        End If
        'Si no tiene opción o no tiene valor asignado
        If p_dtr_fila.DataItem("valorDefecto").GetType.ToString.ToLower <> "system.dbnull" Then

            ls_valorDefecto = CType(p_dtr_fila.DataItem("valorDefecto"), String)
            If ls_valorDefecto = "" Then
                lb_mostrarCargar = False
            Else
                lbt_botonEstablecer.Visible = True

            End If
        Else
            ls_valorDefecto = ""
            lb_mostrarCargar = False
        End If
        ' Each row with a usable default increases the counter that decides the visibility of the
        ' "load all" button at the end.
        If lb_mostrarCargar Then
            a_int_cantidadDefecto += 1
        End If
        'si no está visible no hay un valor por defecto
        If p_dtr_fila.DataItem("cat_atributo_id_tipoAtributo").GetType.ToString <> "System.DBNull" Then

            Select Case CType(p_dtr_fila.DataItem("cat_atributo_id_tipoAtributo"), Integer)
                Case enum_atributo_idTipo.numerico
                    lhyp_url.Visible = False
                    lbt_botonEstablecer.Visible = lb_mostrarCargar
                    ltxl_textoDef.Visible = False
                    ltxt_textoDef.Visible = False
                    lddl_lista.Visible = False
                    lchb_valoresDefecto.Visible = False
                    ltxt_numeroDef.Visible = lb_mostrarCargar
                    lfec_fechaDef.Visible = False
                    ltxt_numeroDef.Text = ls_valorDefecto
                    ' The click copies the numeric default into the editable numeric box in the
                    ' browser. The trailing "return false" stops the postback.
                    lbt_botonEstablecer.OnClientClick = "document.getElementById('" & ltxt_numero.ClientID & "').value=document.getElementById('" & ltxt_numeroDef.ClientID & "').value;return false;"

                Case enum_atributo_idTipo.extension
                    ' The row's current value, not its default, is validated for the link. The "|"
                    ' separators are turned into spaces only to test for emptiness. For example,
                    ' "x|" becomes "x ", which is non-empty.
                    ls_urlValidada = f_validarURL(p_dtr_fila.DataItem("valor")).Replace("|", " ")
                    If ls_urlValidada.Trim(" ") <> "" Then
                        ' The value is validated a second time to keep the "|"-separated form for
                        ' splitting, which means a second configuration read per URL.
                        ls_urlValidada = f_validarURL(p_dtr_fila.DataItem("valor"))

                        lhyp_url.Visible = True
                        lhyp_url.Style.Add("position", "absolute")
                        For Each url As String In ls_urlValidada.Trim(" ").Split("|")
                            If url <> "" Then
                                If Not url.ToLower.StartsWith("www.") AndAlso Not url.ToLower.StartsWith("http") Then
                                    If url.ToLower.StartsWith("ftp://") Then
                                        lhyp_url.NavigateUrl = url
                                    Else
                                        lhyp_url.NavigateUrl = "http://" & url
                                    End If
                                ElseIf url.ToLower.StartsWith("www.") Then
                                    lhyp_url.NavigateUrl = "http://" & url
                                Else
                                    lhyp_url.NavigateUrl = url
                                End If
                                ' Only the first non-empty valid URL becomes the link target, even
                                ' when several were entered.
                                Exit For
                            End If
                        Next

                    End If
                    ltxt_textoDef.Visible = lb_mostrarCargar
                    lbt_botonEstablecer.Visible = lb_mostrarCargar
                    ltxl_textoDef.Visible = False
                    lddl_lista.Visible = False
                    lchb_valoresDefecto.Visible = False
                    ltxt_numeroDef.Visible = False
                    lfec_fechaDef.Visible = False
                    ltxt_textoDef.Text = ls_valorDefecto
                    lbt_botonEstablecer.OnClientClick = "document.getElementById('" & ltxt_texto.ClientID & "').value=document.getElementById('" & ltxt_textoDef.ClientID & "').value;return false;"
                Case enum_atributo_idTipo.textoMulti
                    lhyp_url.Visible = False
                    ltxl_textoDef.Visible = lb_mostrarCargar
                    lbt_botonEstablecer.Visible = lb_mostrarCargar
                    ltxt_textoDef.Visible = False
                    lddl_lista.Visible = False
                    lchb_valoresDefecto.Visible = False
                    ltxt_numeroDef.Visible = False
                    lfec_fechaDef.Visible = False
                    ltxl_textoDef.Text = ls_valorDefecto
                    lbt_botonEstablecer.OnClientClick = "document.getElementById('" & ltxl_lista.ClientID & "').value=document.getElementById('" & ltxl_textoDef.ClientID & "').value;return false;"
                ' This branch does not touch the hyperlink, so it keeps the visibility set by
                ' s_colocarValores or the block above.
                Case enum_atributo_idTipo.autoconsecutivo
                    ltxt_textoDef.Visible = lb_mostrarCargar
                    lbt_botonEstablecer.Visible = lb_mostrarCargar
                    ltxl_textoDef.Visible = False
                    lddl_lista.Visible = False
                    lchb_valoresDefecto.Visible = False
                    ltxt_numeroDef.Visible = False
                    lfec_fechaDef.Visible = False
                    ltxt_textoDef.Text = ls_valorDefecto
                    lbt_botonEstablecer.OnClientClick = "document.getElementById('" & ltxt_texto.ClientID & "').value=document.getElementById('" & ltxt_textoDef.ClientID & "').value;return false;"
                ' The default dropdown is filled with the same options as the editable one. For
                ' required attributes the placeholder value is "", and for optional ones it is
                ' "0".
                Case enum_atributo_idTipo.listas, enum_atributo_idTipo.extensionLista, enum_atributo_idTipo.consecutivo
                    lbt_botonEstablecer.Visible = lb_mostrarCargar
                    'Mostrar el control de la lista 
                    ltxl_textoDef.Visible = False

                    lddl_lista.Visible = lb_mostrarCargar
                    'Cargar la lista con sus respectvos valores
                    s_bindControl(p_dtr_fila.DataItem("id_atributo"), lddl_lista, p_dtr_fila.DataItem("obligatorio"))
                    'Colocar el valor por defecto
                    lchb_valoresDefecto.Visible = False
                    
                    ltxt_numeroDef.Visible = False
                    lfec_fechaDef.Visible = False
                    ' The default is selected only when it parses as a number, since dropdown
                    ' values are option ids.
                    If Long.TryParse(ls_valorDefecto, 0) Then
                        lddl_lista.SelectedValue = Convert.ToInt64(ls_valorDefecto)
                    End If
                    ' The click copies the selected option id from the default dropdown to the
                    ' editable dropdown in the browser.
                    lbt_botonEstablecer.OnClientClick = "document.getElementById('" & lddl_valoresTrae.ClientID & "').value=document.getElementById('" & lddl_lista.ClientID & "').value;return false;"

                Case enum_atributo_idTipo.fecha

                    ' The date control renders several text inputs inside its "_dv_fecha"
                    ' container. The click copies the value of each default input to the input at
                    ' the same position in the editable control, so both must render the same
                    ' inputs in the same order. An empty default or "-1" leaves the default
                    ' control unset.
                    lbt_botonEstablecer.Visible = lb_mostrarCargar
                    ltxl_textoDef.Visible = False
                    lddl_lista.Visible = False
                    lchb_valoresDefecto.Visible = False
                    ltxt_numeroDef.Visible = False
                    lfec_fechaDef.Visible = lb_mostrarCargar
                    If ls_valorDefecto <> "" And ls_valorDefecto <> "-1" Then
                        'Cargar el valor por defecto
                        lfec_fechaDef.FechaSeleccionada = cargarFecha(ls_valorDefecto)
                    End If
                    'Colocar el valor por defecto
                    lbt_botonEstablecer.OnClientClick = "var i  = 0; $('#" & lfec_fechaDef.ClientID & "_dv_fecha input[type=text]').each(function(){ var dato = $('#" & lfec_fechaTrae.ClientID & "_dv_fecha input[type=text]')[i]['id'];  var valor = $('#" & lfec_fechaDef.ClientID & "_dv_fecha input[type=text]')[i]['value'];  $('#'+dato+'').val(valor); " & _
                       "    i++; });" & _
                    "return false;"

                ' Stored defaults are split on "||" or "&&". For example, "12||15&&20" gives 12,
                ' 15 and 20, and each one that matches an option value is checked.
                Case enum_atributo_idTipo.listaMultiple
                    lbt_botonEstablecer.Visible = lb_mostrarCargar
                    ltxl_textoDef.Visible = False
                    ltxt_textoDef.Visible = False
                    lddl_lista.Visible = False
                    lchb_valoresDefecto.Visible = lb_mostrarCargar
                    ltxt_numeroDef.Visible = False
                    lfec_fechaDef.Visible = False
                    'Cargar la lista 
                    s_bindControl(CInt(p_dtr_fila.DataItem("id_atributo")), lchb_valoresDefecto)
                    'Seleccionar los valores por defecto
                    Dim ls_expresiones As String() = New String(1) {"||", "&&"}
                    Dim lls_valoresDefecto As String() = ls_valorDefecto.Split(ls_expresiones, StringSplitOptions.None)
                    For i As Integer = 0 To lls_valoresDefecto.Length - 1
                        'alternativa para buscar por codigo
                        If lchb_valoresDefecto.Items.FindByValue(lls_valoresDefecto(i)) IsNot Nothing Then
                            lchb_valoresDefecto.Items.FindByValue(lls_valoresDefecto(i)).Selected = True
                        End If

                    Next
                    ' For each checked default box, the click checks the box at the same index in
                    ' the editable list and never clears any. This works because both lists are
                    ' filled by s_bindControl from the same options ordered by "orden".
                    lbt_botonEstablecer.OnClientClick = "var i  = 0; $('#" & lchb_valoresDefecto.ClientID & " input[type=checkbox]').each(function(){    if (this.checked) { var dato = $('#" & lchb_trae.ClientID & " input[type=checkbox]')[i]['id'];  $('#'+dato+'').prop('checked', true); }    i++; });" & _
                       "return false;"

                ' Unknown types show no default controls and no "set" button.
                Case Else
                    lhyp_url.Visible = False
                    ltxt_textoDef.Visible = False
                    ltxl_textoDef.Visible = False
                    lddl_lista.Visible = False
                    lchb_valoresDefecto.Visible = False
                    ltxt_numeroDef.Visible = False
                    lfec_fechaDef.Visible = False
                    lbt_botonEstablecer.Visible = False

            End Select

        End If
        ' The existing comment explains why the row is found through the parent. For example, a
        ' row with RowIndex 3 at position 4 among the parent's controls points to position 1, the
        ' first data row. Because the counter accumulates, the button is made visible from the
        ' first row that has a default onward.
        If a_int_cantidadDefecto > 0 Then
            'Row 0 of the grid, taken from the table being bound: grvDatos.Rows is filled only once the binding ends
            lbt_botonCargarTodo = p_dtr_fila.Parent.Controls(p_dtr_fila.Parent.Controls.IndexOf(p_dtr_fila) - p_dtr_fila.RowIndex).FindControl("bti_cargarTodo")
            lbt_botonCargarTodo.Visible = True
        End If

    End Sub
    ''' <summary>
    ''' The default is split on "/", and a one-character first part gets a leading zero, so "5"
    ''' becomes "05". Parsing with DateTime.Parse follows the current culture, and only input with
    ''' exactly three parts is parsed.
    ''' </summary>
    Function cargarFecha(ByVal fecha As String) As DateTime
        Dim fecha_div As String()
        fecha_div = Split(fecha, "/")
        Dim nuevafecha As String
        If Len(fecha_div(0)) = 1 Then
            fecha_div(0) = "0" & fecha_div(0)
        End If
        If fecha_div.Length = 3 Then
            nuevafecha = String.Concat(fecha_div(0), "/", fecha_div(1), "/", fecha_div(2))
            Return DateTime.Parse(nuevafecha)
        End If
    End Function

    ''' <summary>
    ''' Selecciona y muestra el control en el que se ubica el dato y del respectivo color depende de como se ha guardado anteriormente
    ''' </summary>
    ''' <param name="p_dtr_fila">Fila a cargar el dato</param>
    ''' <remarks></remarks>
    Public Sub s_colocarValores(ByVal p_dtr_fila As System.Web.UI.WebControls.GridViewRow)
        Dim ltxt_texto As TextBox
        Dim ltxl_textoLista As TextBox
        Dim lddl_opcion As DropDownList
        Dim lhyp_url As HyperLink
        Dim lchb_valores As CheckBoxList
        Dim ltxt_numeroLista As TextBox
        Dim lfec_fecha As controles_general_fechaAvanzada
        Dim llbl_idAtributo As Label
        Dim ltxt_descListaMulti As TextBox
        Dim lbl_unidad As Label
        Dim ls_valor As String = ""
        ' VALOR POR DEFECTO
        Dim li_valDef As Integer = IIf(p_dtr_fila.DataItem("id_opcionatributo").GetType.ToString.ToLower = "system.dbnull", 0, p_dtr_fila.DataItem("id_opcionatributo"))

        ltxt_texto = CType(p_dtr_fila.FindControl("txtValor"), TextBox)
        ltxl_textoLista = CType(p_dtr_fila.FindControl("txlValor"), TextBox)
        lddl_opcion = CType(p_dtr_fila.FindControl("drpValor"), DropDownList)
        lhyp_url = CType(p_dtr_fila.FindControl("hypLink"), HyperLink)
        lchb_valores = CType(p_dtr_fila.FindControl("chbValores"), CheckBoxList)
        ltxt_numeroLista = CType(p_dtr_fila.FindControl("txtValorNumerico"), TextBox)
        lfec_fecha = CType(p_dtr_fila.FindControl("fecValor"), controles_general_fechaAvanzada)
        llbl_idAtributo = CType(p_dtr_fila.FindControl("lblIdAtributo"), Label)
        ltxt_descListaMulti = CType(p_dtr_fila.FindControl("txtDescList"), TextBox)
        lbl_unidad = CType(p_dtr_fila.FindControl("lbl_unidad"), Label)
        'verifica que la fila no sea una sección
        If p_dtr_fila.DataItem("cat_atributo_id_seccionAtributo").GetType.ToString = "System.DBNull" Or (Not p_dtr_fila.DataItem("cat_atributo_id_seccionAtributo").GetType.ToString = "System.DBNull" And p_dtr_fila.DataItem("id_Atributo").ToString = "0") Then
            'ES una sección
            ltxt_texto.Visible = False
            ' Section rows hide every value control and clear lblIdAtributo. btiAceptar_Click
            ' relies on that empty label to skip them when saving.
            ltxl_textoLista.Visible = False
            lddl_opcion.Visible = False
            lchb_valores.Visible = False
            ltxt_numeroLista.Visible = False
            lfec_fecha.Visible = False
            ltxt_descListaMulti.Visible = False
            llbl_idAtributo.Text = ""

            ' The title cell spans both columns and the value cell is hidden. s_cargarDefecto may
            ' then change this layout, because it runs afterwards.
            p_dtr_fila.Cells(0).ColumnSpan = 2

            p_dtr_fila.Cells(1).Style("display") = "none"


            CType(p_dtr_fila.FindControl("lbl_tituloSeccion"), Label).CssClass = "lbl_tituloResaltado"
        Else
            'VARIABLES
            ls_valor = p_dtr_fila.DataItem("valor")
            ' A non-empty attribute id here marks the row as savable for btiAceptar_Click and
            ' gives the id used by both save functions.
            llbl_idAtributo.Text = p_dtr_fila.DataItem("id_atributo")
            lbl_unidad.Text = p_dtr_fila.DataItem("unidad") & "     "
            ' The description box starts with the row's value. The multiple-list branch below
            ' overwrites it with the "atributo" column.
            ltxt_descListaMulti.Text = p_dtr_fila.DataItem("valor")
            CType(p_dtr_fila.FindControl("lbl_tituloSeccion"), Label).CssClass = "lbl_inf"
            CType(p_dtr_fila.FindControl("lbl_tituloSeccion"), Label).Text = "&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;" & CType(p_dtr_fila.FindControl("lbl_tituloSeccion"), Label).Text
            Select Case CType(p_dtr_fila.DataItem("cat_atributo_id_tipoAtributo"), Integer)
                Case enum_atributo_idTipo.fecha
                    ltxl_textoLista.Visible = False
                    ltxt_texto.Visible = False
                    lddl_opcion.Visible = False
                    lchb_valores.Visible = False
                    ltxt_numeroLista.Visible = False
                    lfec_fecha.Visible = True
                    ' TryParse writes into the FechaSeleccionada property through VB's ByRef
                    ' copy-back. An unparsable value therefore leaves DateTime.MinValue in it.
                    DateTime.TryParse(ls_valor, lfec_fecha.FechaSeleccionada)
                    ltxt_descListaMulti.Visible = False
                ' After binding, the dropdown selects the saved option id li_valDef. The
                ' description box is shown with a placeholder for free text that goes with the
                ' choice.
                Case enum_atributo_idTipo.listas, enum_atributo_idTipo.extensionLista, enum_atributo_idTipo.consecutivo
                    ltxl_textoLista.Visible = False
                    ltxt_texto.Visible = False
                    lddl_opcion.Visible = True
                    lchb_valores.Visible = False
                    ltxt_numeroLista.Visible = False
                    lfec_fecha.Visible = False
                    'Cargar el listado con sus valores derespectivos
                    s_bindControl(p_dtr_fila.DataItem("id_atributo"), lddl_opcion, p_dtr_fila.DataItem("obligatorio"))
                    'Seleccionar el valor nuevo o el respectivo valor por defecto
                    lddl_opcion.SelectedValue = li_valDef
                    ltxt_descListaMulti.Visible = True
                    ltxt_descListaMulti.Attributes.Add("placeholder", web.f_str_textoDesdeArchivoRecurso("res_etiquetas_doc", "ph_detalle"))
                Case enum_atributo_idTipo.listaMultiple
                    ltxl_textoLista.Visible = False
                    ltxt_texto.Visible = False
                    lddl_opcion.Visible = False
                    lchb_valores.Visible = True
                    ltxt_numeroLista.Visible = False
                    lfec_fecha.Visible = False

                    s_bindControl(CInt(p_dtr_fila.DataItem("id_atributo")), lchb_valores)

                    Dim ls_expresiones As String() = New String(1) {"||", "&&"}
                    ' The saved value is split on "||" or "&&", and every piece that matches an
                    ' option id is checked.
                    Dim lls_valoresDefecto As String() = ls_valor.Split(ls_expresiones, StringSplitOptions.None)

                    For i As Integer = 0 To lls_valoresDefecto.Length - 1
                        'alternativa para buscar por codigo
                        If lchb_valores.Items.FindByValue(lls_valoresDefecto(i)) IsNot Nothing Then
                            lchb_valores.Items.FindByValue(lls_valoresDefecto(i)).Selected = True
                        End If
                    Next
                    ltxt_descListaMulti.Visible = True
                    ' For multiple lists, the box shows the "atributo" column, which is saved back
                    ' as the observations text of each selected option.
                    ls_valor = p_dtr_fila.DataItem("atributo").ToString
                    ltxt_descListaMulti.Text = ls_valor
                Case enum_atributo_idTipo.numerico
                    ltxl_textoLista.Visible = False
                    ltxt_texto.Visible = False
                    lddl_opcion.Visible = False
                    lchb_valores.Visible = False
                    ltxt_numeroLista.Visible = True
                    lfec_fecha.Visible = False
                    ' Keypresses are filtered by the client function pulsaNumero, which is given
                    ' the current culture's decimal separator, so the accepted decimal character
                    ' follows the server culture.
                    ltxt_numeroLista.Attributes("onkeypress") = "javascript:return pulsaNumero(event,this.id,true,false,'" & System.Globalization.CultureInfo.CurrentCulture.NumberFormat.CurrencyDecimalSeparator & "');"
                    ltxt_numeroLista.Text = ls_valor
                    ltxt_descListaMulti.Visible = False
                Case enum_atributo_idTipo.extension
                    ltxl_textoLista.Visible = False
                    ltxt_texto.Visible = True
                    lhyp_url.Visible = True
                    lddl_opcion.Visible = False
                    lchb_valores.Visible = False
                    ltxt_numeroLista.Visible = False
                    lfec_fecha.Visible = False
                    ltxt_texto.Text = ls_valor
                    ltxt_descListaMulti.Visible = False
                Case enum_atributo_idTipo.textoMulti
                    ltxl_textoLista.Visible = True
                    lhyp_url.Visible = True
                    ltxt_texto.Visible = False
                    lddl_opcion.Visible = False
                    lchb_valores.Visible = False
                    ltxt_numeroLista.Visible = False
                    lfec_fecha.Visible = False
                    ltxl_textoLista.Text = ls_valor
                    ltxt_descListaMulti.Visible = False
                Case enum_atributo_idTipo.autoconsecutivo
                    ltxt_texto.Text = ls_valor
                    ltxt_texto.Visible = True
                    ' Auto-numbered values are shown grey and read-only. In equipment mode the
                    ' Case Else in f_str_guardarDato stores an empty string for this type.
                    ltxt_texto.Style("background") = "rgb(200,200,200)"
                    ltxt_texto.ReadOnly = True
                    lhyp_url.Visible = False
                    ltxl_textoLista.Visible = False
                    lddl_opcion.Visible = False
                    lchb_valores.Visible = False
                    ltxt_numeroLista.Visible = False
                    lfec_fecha.Visible = False
                    ltxt_descListaMulti.Visible = False
                Case Else
                    ltxt_texto.Visible = False
                    lhyp_url.Visible = False
                    ltxl_textoLista.Visible = False
                    lddl_opcion.Visible = False
                    lchb_valores.Visible = False
                    ltxt_numeroLista.Visible = False
                    lfec_fecha.Visible = False
                    ltxt_descListaMulti.Visible = False
            End Select
        End If

    End Sub
    'Dedicado a seleccionar el ddl de 
    Public Sub s_bindControl(ByVal p_id_atributo As Integer, ByVal p_drp As DropDownList, ByVal p_bol_obligatorio As Boolean)
        ' Options for the attribute are ordered by "orden", with value "id" and text
        ' "opcionatributo". The placeholder at index 0 has value "" when the attribute is required
        ' and "0" otherwise. The save functions turn any non-numeric selection into option 0.
        p_drp.DataSource = capadatos.samm_datos.equ_opcionAtributo.f_dttequ_opcionAtributos("id_atributo=" & p_id_atributo, "orden", "id,opcionAtributo", web.f_str_empresaActual("opcionAtributo"))
        p_drp.DataTextField = "opcionatributo"
        p_drp.DataValueField = "id"
        p_drp.DataBind()
        p_drp.Items.Insert(0, New ListItem(Resources.res_controles.seleccioneLista, IIf(p_bol_obligatorio, "", "0")))

    End Sub
    ''' <summary>
    ''' Checkbox overload: same query and ordering but no placeholder item, so item positions line
    ''' up with s_cargarDefecto's copy script.
    ''' </summary>
    Public Sub s_bindControl(ByVal p_id_atributo As Integer, ByVal p_chb As CheckBoxList)
        p_chb.DataSource = capadatos.samm_datos.equ_opcionAtributo.f_dttequ_opcionAtributos("id_atributo=" & p_id_atributo, "orden", "id,opcionAtributo", web.f_str_empresaActual("opcionAtributo"))
        p_chb.DataValueField = "id"
        p_chb.DataTextField = "opcionatributo"
        p_chb.DataBind()

    End Sub
    ''' <summary>
    ''' Determina la forma de guardar segun el tipo de dato
    ''' </summary>
    ''' <param name="p_fila">la interfaz donde se pone o se saca la información</param>
    ''' <returns>retorna si actualiza o inserta a nivel de sintaxis</returns>
    ''' <remarks></remarks>
    Public Function f_str_guardarDato(ByVal p_fila As GridViewRow) As String
        'Definir variables
        Dim llbl_tipoDato As Label = p_fila.FindControl("lbl_tipoAtributo")
        ' lbl_id holds the existing equipment-attribute row id. When it is empty, a new entity is
        ' created and inserted below.
        Dim llbl_id As Label = p_fila.FindControl("lbl_id")
        Dim llbl_idAtributo As Label = p_fila.FindControl("lblIdAtributo")
        Dim leqa_datoActual As capadatos.samm_datos.equ_equipoAtributo

        Dim ls_consulta As String = ""
        'Si existe el id del documento actualizará, sino insertará

        If llbl_id.Text <> "" Then
            leqa_datoActual = New capadatos.samm_datos.equ_equipoAtributo(CInt(llbl_id.Text), web.f_int_usuarioActual)
        Else
            leqa_datoActual = New capadatos.samm_datos.equ_equipoAtributo(web.f_int_usuarioActual)
        End If
        ' Snapshot of "text|option" before the edit, for example "abc|0". The update further down
        ' is issued only when this differs after the new value is applied.
        Dim ls_valorViejo As String = leqa_datoActual.a_str_equipoAtributo & "|" & leqa_datoActual.a_int_id_opcionAtributo
        leqa_datoActual.a_int_id_equipo = Me.a_int_idRegistro
        leqa_datoActual.a_int_id_atributo = CInt(llbl_idAtributo.Text)
        'Capturar el valor a guardar segun el tipo del dato
        Select Case CInt(llbl_tipoDato.Text)
            Case enum_atributo_idTipo.fecha
                Dim l_fec_fecha As controles_general_fechaAvanzada = CType(p_fila.FindControl("fecValor"), controles_general_fechaAvanzada)
                ' The selected date is stored as text. The value "00:00" is treated as no date and
                ' replaced by the fixed DateTime built on the next line.
                leqa_datoActual.a_str_equipoAtributo = l_fec_fecha.FechaSeleccionada
                If leqa_datoActual.a_str_equipoAtributo = "00:00" Then
                    leqa_datoActual.a_str_equipoAtributo = New DateTime(1900, 1, 1)
                End If

            Case enum_atributo_idTipo.listas, enum_atributo_idTipo.extensionLista, enum_atributo_idTipo.consecutivo
                Dim l_drp_lista As DropDownList = CType(p_fila.FindControl("drpValor"), DropDownList)

                'Se carga el id del opcAtributo
                leqa_datoActual.a_int_id_opcionAtributo = IIf(IsNumeric(l_drp_lista.SelectedValue), l_drp_lista.SelectedValue, 0)

            Case enum_atributo_idTipo.listaMultiple
                'Carga los atributos en ciclos.
                Dim l_chb_listaMulti As CheckBoxList = CType(p_fila.FindControl("chbValores"), CheckBoxList)
                Dim l_txt_observaciones As TextBox = CType(p_fila.FindControl("txtDescList"), TextBox)

                ' The cache is loaded at most once per control instance and covers all active rows
                ' of the equipment. Later multiple-list rows in the same save reuse it.
                If m_dtt_atributosEquipo Is Nothing Then
                    m_dtt_atributosEquipo = capadatos.samm_datos.equ_equipoAtributo.f_dttequ_equipoAtributos("id_equipo=" & Me.a_int_idRegistro & " AND active = 1", "", "id,id_opcionatributo", web.f_str_empresaActual("equ_equipo"))

                End If

                ' Multiple selections are written here and their messages are appended to
                ' lbl_mensaje. btiAceptar_Click later assigns lbl_mensaje.Text with the
                ' concatenated results, which replaces those appended messages.
                s_guardarMultipleSeleccionConID(l_chb_listaMulti, CInt(llbl_idAtributo.Text), l_txt_observaciones)
            Case enum_atributo_idTipo.numerico
                Dim l_txt_numero As TextBox = CType(p_fila.FindControl("txtValorNumerico"), TextBox)
                leqa_datoActual.a_str_equipoAtributo = l_txt_numero.Text

            Case enum_atributo_idTipo.extension
                Dim l_txt_url As TextBox = CType(p_fila.FindControl("txtValor"), TextBox)
                leqa_datoActual.a_str_equipoAtributo = l_txt_url.Text

            Case enum_atributo_idTipo.textoMulti
                Dim l_txt_texto As TextBox = CType(p_fila.FindControl("txlvalor"), TextBox)
                leqa_datoActual.a_str_equipoAtributo = l_txt_texto.Text

            Case Else
                leqa_datoActual.a_str_equipoAtributo = ""
        End Select

        ' A new row is inserted only when there is something to store: non-empty text or an option
        ' id above 0. For example, an empty numeric box on a row never saved produces no insert.
        If leqa_datoActual.a_int_id = 0 And enum_atributo_idTipo.listaMultiple <> CInt(llbl_tipoDato.Text) Then
            If leqa_datoActual.a_str_equipoAtributo <> "" Or leqa_datoActual.a_int_id_opcionAtributo > 0 Then
                ls_consulta = leqa_datoActual.f_strInsertar(web.f_str_licencia(True), samm_web.web.f_str_empresaActual("equ_equipoAtributo"), Nothing)

            End If
        Else
            ' An existing row is updated only when "text|option" changed. For example, "abc|0"
            ' edited to "abd|0" triggers an update, and an unchanged value returns an empty
            ' string.
            If ls_valorViejo <> leqa_datoActual.a_str_equipoAtributo & "|" & leqa_datoActual.a_int_id_opcionAtributo And enum_atributo_idTipo.listaMultiple <> CInt(llbl_tipoDato.Text) Then
                ls_consulta = leqa_datoActual.f_strActualizar(Nothing)
            End If
        End If
        Return ls_consulta
    End Function
    ''' <summary>
    ''' Saves one grid row as a document attribute. The stored field is chosen by which controls
    ''' s_colocarValores made visible. Later checks override earlier ones in this order: text box,
    ''' description box, numeric box, date, multiline text.
    ''' </summary>
    Public Function f_str_guardarDatoDoc(ByVal p_fila As GridViewRow) As String
        'Definir variables
        Dim ltxt_valor As TextBox = p_fila.FindControl("txtValor")
        Dim ddl_valor As DropDownList = p_fila.FindControl("drpValor")
        Dim chb_valor As CheckBoxList = p_fila.FindControl("chbValores")
        Dim ltxt_valorNumerico As TextBox = p_fila.FindControl("txtValorNumerico")
        Dim llbl_idAtributo As Label = p_fila.FindControl("lblIdAtributo")
        Dim ltxl_textoMulti As TextBox = p_fila.FindControl("txlValor")
        Dim fec_fecha As controles_general_fechaAvanzada = p_fila.FindControl("fecValor")
        Dim ltxt_DescListaMulti As TextBox = p_fila.FindControl("txtDescList")
        Dim leqa_datoActual As capadatos.samm_datos.doc_documentoAtributo

        Dim ls_consulta As String = ""
        'Si existe el id del documento actualizará, sino insertará

        If llbl_idAtributo.Text <> "" Then
            ' The existing row is found by document and attribute alone, and the first id returned
            ' is reused. With no match, a new entity is built and inserted below.
            Dim ldtt_datos As DataTable = capadatos.samm_datos.doc_documentoAtributo.f_dttdoc_documentoAtributos("id_documento = " & a_int_idRegistro & " and id_atributo = " & CInt(llbl_idAtributo.Text), "", "id", "")
            If ldtt_datos.Rows.Count > 0 Then
                leqa_datoActual = New capadatos.samm_datos.doc_documentoAtributo(CInt(ldtt_datos.Rows(0).Item("id")), web.f_int_usuarioActual)
            Else
                leqa_datoActual = New capadatos.samm_datos.doc_documentoAtributo(web.f_int_usuarioActual)
            End If
            leqa_datoActual.a_int_id_atributo = CInt(llbl_idAtributo.Text)
            leqa_datoActual.a_int_id_documento = Me.a_int_idRegistro
            If ltxt_valor.Visible Then
                leqa_datoActual.a_str_documentoAtributo = ltxt_valor.Text
            End If

            If ltxt_DescListaMulti.Visible Then
                leqa_datoActual.a_str_documentoAtributo = ltxt_DescListaMulti.Text
            End If

            If ddl_valor.Visible Then
                ' For list rows, the option id comes from the dropdown while the visible
                ' description box supplies the text.
                leqa_datoActual.a_int_id_opcionAtributo = IIf(IsNumeric(ddl_valor.SelectedValue), ddl_valor.SelectedValue, 0)
            End If

            If ltxt_valorNumerico.Visible Then
                leqa_datoActual.a_str_documentoAtributo = ltxt_valorNumerico.Text
            End If

            If fec_fecha.Visible Then
                leqa_datoActual.a_str_documentoAtributo = CType(fec_fecha, samm_controles.fechaAvanzada).FechaSeleccionada
            End If
            ' The "00:00" no-date check is applied to whatever text was picked, not only to date
            ' rows.
            If leqa_datoActual.a_str_documentoAtributo = "00:00" Then
                leqa_datoActual.a_str_documentoAtributo = New DateTime(1900, 1, 1)
            End If
            If ltxl_textoMulti.Visible Then
                leqa_datoActual.a_str_documentoAtributo = ltxl_textoMulti.Text
            End If

            ' Multiple lists are reconciled through s_guardarMultipleSeleccionDoc. Every other row
            ' is inserted when new, or updated with no change check, unlike the equipment path.
            If chb_valor.Visible Then


                If m_dtt_atributosEquipo Is Nothing Then
                    m_dtt_atributosEquipo = capadatos.samm_datos.doc_documentoAtributo.f_dttdoc_documentoAtributos("id_documento=" & Me.a_int_idRegistro & " AND active = 1", "", "id,id_opcionatributo", web.f_str_empresaActual("doc_documento"))
                End If

                s_guardarMultipleSeleccionDoc(chb_valor, CInt(llbl_idAtributo.Text), ltxt_DescListaMulti)
            ElseIf leqa_datoActual.a_int_id = 0 Then
                ls_consulta = leqa_datoActual.f_strInsertar(web.f_str_licencia(True), samm_web.web.f_str_empresaActual("doc_documentoAtributo"), Nothing)

            Else
                ls_consulta = leqa_datoActual.f_strActualizar(Nothing)
            End If
        End If
        Return ls_consulta

    End Function
    ''' <summary>
    ''' Saves every non-section row for the current mode, collects the returned messages in
    ''' lbl_mensaje, and rebinds the grid.
    ''' </summary>
    Protected Sub btiAceptar_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btiAceptar.Click
        Dim ls_query As String = ""
        If a_int_uso = 1 Then
            ' Section rows are recognised by the empty lblIdAtributo left by s_colocarValores.
            For Each l_fila As GridViewRow In grvDatos.Rows
                Dim llbl_idAtributo As Label = l_fila.FindControl("lblIdAtributo")
                'Si esta fila no es una sección
                If llbl_idAtributo.Text <> "" Then
                    ls_query &= f_str_guardarDato(l_fila)
                End If
            Next
            lbl_mensaje.Text = ls_query
        ElseIf a_int_uso = 2 Then
            ' A new document is created from the temp file before its attributes are saved.
            ' s_guardarDocumento sets a_int_idRegistro, which the attribute rows need as their
            ' document id.
            If a_int_idRegistro = 0 Then
                Dim ser As New Serializador
                Dim ls_ruta As String = HttpContext.Current.Server.MapPath("../../archivos/temp/") + Request.RawUrl.Substring(Request.RawUrl.IndexOf("doc_"), Request.RawUrl.IndexOf(".aspx") - Request.RawUrl.IndexOf("doc_")) + "_" + CStr(samm_web.web.f_int_usuarioActual) + ".dat"
                m_obj_documento = ser.f_bol_desSerializar(ls_ruta)
                ' Must run before the loop. It also deletes the temp file, so the rebind at the
                ' end takes the existing-document path.
                s_guardarDocumento(m_obj_documento)
                'Se carga luego de guardar el documento para que se asignen los atributos que contenga la creación del documento ya que en ese momento entran a la tabla de equ_atributos
                For Each l_fila As GridViewRow In grvDatos.Rows
                    ls_query &= f_str_guardarDatoDoc(l_fila)
                    lbl_mensaje.Text = ls_query
                Next
                ' The parent is notified with the new document id as the command argument.
                RaiseEvent aceptar(Me, New System.Web.UI.WebControls.CommandEventArgs("", a_int_idRegistro))
                ' The master page must contain an UpdatePanel named "upp_barra". It is refreshed
                ' so the page reflects the created document.
                CType(Page.Master.FindControl("upp_barra"), UpdatePanel).Update()
            Else
                For Each l_fila As GridViewRow In grvDatos.Rows
                    ls_query &= f_str_guardarDatoDoc(l_fila)
                Next

                lbl_mensaje.Text = ls_query
            End If
        End If
        ' The rebind runs after saving. In mode 2 the id is now non-zero, so the grid reloads from
        ' the stored document attributes.
        s_enlazar()
    End Sub
    ''' <summary>
    ''' Inserts the deserialized document using the concrete type chosen by the page name. It stores
    ''' the new id in a_int_idRegistro, runs the page's creation actions, and deletes the temp file.
    ''' </summary>
    Public Sub s_guardarDocumento(ByVal p_obj As Object)
        Dim ls_nomQuerystring As String
        Dim lrutaArchivo As String
        Dim doc_solicitud As capadatos.samm_datos.doc_documento_solicitud
        Dim doc_ot As capadatos.samm_datos.doc_documento_ot
        Dim doc_cotizacion As capadatos.samm_datos.doc_documento_cotizacion
        Dim doc_salida As capadatos.samm_datos.doc_documento_salida
        Dim doc_entrada As capadatos.samm_datos.doc_documento_entrada
        Dim doc_ordenCompra As capadatos.samm_datos.doc_documento_ordenCompra
        Dim doc_requisicion As capadatos.samm_datos.doc_documento_requisicion
        Dim doc_traslado As capadatos.samm_datos.doc_documento_traslado

        ' The page name is the RawUrl segment running from "doc_" up to ".aspx", the same segment
        ' used to build the temp file name.
        ls_nomQuerystring = Request.RawUrl.Substring(Request.RawUrl.IndexOf("doc_"), Request.RawUrl.IndexOf(".aspx") - Request.RawUrl.IndexOf("doc_"))
        Select Case ls_nomQuerystring
            Case "doc_documento_solicitud"
                doc_solicitud = CType(p_obj, capadatos.samm_datos.doc_documento_solicitud)
                doc_solicitud.f_strInsertar(web.f_str_licencia(True), samm_web.web.f_str_empresaActual(), Nothing)
                a_int_idRegistro = doc_solicitud.a_int_id
                ' Requests, work orders and quotations also record the new document in their
                ' equipment's traceability. The other document types skip this step.
                samm_Logica.Equipo.f_str_actualizarTrazabilidadDocumento(doc_solicitud.a_int_id, doc_solicitud.a_int_id_equipo, CInt(samm_web.web.f_str_empresaActual("equ_trazabilidad")), samm_web.web.f_str_licencia(True), web.f_int_usuarioActual(), doc_solicitud.a_int_id_sucursal)
            Case "doc_documento_ot"
                doc_ot = CType(p_obj, capadatos.samm_datos.doc_documento_ot)
                doc_ot.f_strInsertar(web.f_str_licencia(True), samm_web.web.f_str_empresaActual(), Nothing)
                a_int_idRegistro = doc_ot.a_int_id
                samm_Logica.Equipo.f_str_actualizarTrazabilidadDocumento(doc_ot.a_int_id, doc_ot.a_int_id_equipo, CInt(samm_web.web.f_str_empresaActual("equ_trazabilidad")), samm_web.web.f_str_licencia(True), web.f_int_usuarioActual(), doc_ot.a_int_id_sucursal)

            Case "doc_documento_cotizacion"
                doc_cotizacion = CType(p_obj, capadatos.samm_datos.doc_documento_cotizacion)
                doc_cotizacion.f_strInsertar(web.f_str_licencia(True), samm_web.web.f_str_empresaActual(), Nothing)
                a_int_idRegistro = doc_cotizacion.a_int_id
                samm_Logica.Equipo.f_str_actualizarTrazabilidadDocumento(doc_cotizacion.a_int_id, doc_cotizacion.a_int_id_equipo, CInt(samm_web.web.f_str_empresaActual("equ_trazabilidad")), samm_web.web.f_str_licencia(True), web.f_int_usuarioActual(), doc_cotizacion.a_int_id_sucursal)

            Case "doc_documento_salida"
                doc_salida = CType(p_obj, capadatos.samm_datos.doc_documento_salida)
                doc_salida.f_strInsertar(web.f_str_licencia(True), samm_web.web.f_str_empresaActual(), Nothing)
                a_int_idRegistro = doc_salida.a_int_id
            Case "doc_documento_entrada"
                doc_entrada = CType(p_obj, capadatos.samm_datos.doc_documento_entrada)
                doc_entrada.f_strInsertar(web.f_str_licencia(True), samm_web.web.f_str_empresaActual(), Nothing)
                a_int_idRegistro = doc_entrada.a_int_id
            Case "doc_documento_ordenCompra"
                doc_ordenCompra = CType(p_obj, capadatos.samm_datos.doc_documento_ordenCompra)
                doc_ordenCompra.f_strInsertar(web.f_str_licencia(True), samm_web.web.f_str_empresaActual(), Nothing)
                a_int_idRegistro = doc_ordenCompra.a_int_id
            Case "doc_documento_requisicion"
                doc_requisicion = CType(p_obj, capadatos.samm_datos.doc_documento_requisicion)
                doc_requisicion.f_strInsertar(web.f_str_licencia(True), samm_web.web.f_str_empresaActual(), Nothing)
                a_int_idRegistro = doc_requisicion.a_int_id
            Case "doc_documento_traslado"
                doc_traslado = CType(p_obj, capadatos.samm_datos.doc_documento_traslado)
                doc_traslado.f_strInsertar(web.f_str_licencia(True), samm_web.web.f_str_empresaActual(), Nothing)
                a_int_idRegistro = doc_traslado.a_int_id
        End Select
        'Actualiza etiquetas en documentos 
        CType(Page, FormularioDocumento).s_accionesAlCrearDocumento(0, a_int_idRegistro, Nothing)
        ' The temp file is deleted after the insert, so s_enlazar no longer sees a pending
        ' document for this user and page.
        lrutaArchivo = HttpContext.Current.Server.MapPath("../../archivos/temp/") + Request.RawUrl.Substring(Request.RawUrl.IndexOf("doc_"), Request.RawUrl.IndexOf(".aspx") - Request.RawUrl.IndexOf("doc_")) + "_" + CStr(samm_web.web.f_int_usuarioActual) + ".dat"
        If System.IO.File.Exists(lrutaArchivo) Then
            System.IO.File.Delete(lrutaArchivo)
        End If
    End Sub
    Public Event aceptar As EventHandler

    ''' <summary>
    ''' Lets code holding this control as a Componente raise the same aceptar event that
    ''' btiAceptar_Click raises after creating a document.
    ''' </summary>
    Public Overrides Sub OnAceptar(ByVal sender As Object, ByVal e As System.EventArgs)
        RaiseEvent aceptar(sender, e)
    End Sub
End Class
End Namespace
