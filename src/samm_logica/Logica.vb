Imports System.Web
Imports capadatos.samm_datos

Namespace samm_logica
Public Enum enu_tipoFuncionalidad
    ComandoBarraHerramientasEnScript = 1
    ComandoEncabezadoEnScript = 2
    SeparadorEnBarraHerramientas = 3
End Enum

''' <summary>
''' The numbers are the id_tipoAtributo values read by f_dtt_atributos, which concatenates
''' listaMultiple into its SQL as the number 5, so renumbering a member changes which attributes are
''' read as multiple lists.
''' </summary>
Public Enum enum_atributo_idTipo
    fecha = 1
    listas = 2
    numerico = 3
    extension = 4
    listaMultiple = 5
    textoMulti = 6
    autoconsecutivo = 7
    extensionLista = 8
    consecutivo = 9
End Enum

''' <summary>
''' Members have no explicit values, and their names are used through ToString as the config key in
''' view_gen_config (see f_dat_fechaLimite), so renaming a member changes the key that is looked up.
''' </summary>
Public Enum enu_config
    tiempoMinutosEsGeneradoEnSLA
    tipoTiempoPredefinido
    CARACTER_SEPARADOR_BUSQUEDA_MULTIPLE
End Enum

Public Enum enu_preferencias
    DespliegueCRUDPestana
End Enum

Public Enum enu_tipoConsulta
    IGUAL
End Enum

Public Class Aplicacion
    ''' <summary>The active rows of the table that the filter finds.</summary>
    Public Shared Function f_dtt_datosXtabla(ByVal p_str_tabla As String, ByVal p_str_filtro As String, ByVal p_str_campos As String, ByVal p_str_empresa As String) As DataTable
        ' An empty filter gives just "active = 1"; otherwise the filter is wrapped in parentheses
        ' so an OR inside it stays apart from the active condition, e.g. "a=1 OR b=2" becomes
        ' "(a=1 OR b=2) AND active = 1".
        Return registro.f_dtt_consultar(p_str_tabla, If(p_str_filtro = "", "", "(" & p_str_filtro & ") AND ") & "active = 1", "", p_str_campos, p_str_empresa)
    End Function

    ''' <summary>The value of a row whatever the filter; esModificado tells a row that is still active (modified) from a deleted one.</summary>
    Public Shared Function f_str_campoxRegistro(ByVal p_int_id As Integer, ByVal p_str_tabla As String, ByVal p_str_campo As String, Optional ByRef p_bol_esModificado As Boolean = False) As String
        ' The view name comes from the table name with dots turned into underscores, e.g.
        ' "doc.documento" reads view_doc_documento; the field is selected first, so Rows(0)(0)
        ' below is its value.
        Dim l_dtt As DataTable = registro.f_dtt_ejecutar("SELECT [" & p_str_campo & "], active FROM [view_" & p_str_tabla.Replace(".", "_") & "] WHERE id = @p0", p_int_id)
        ' This is set before returning, so the ByRef flag is False both when no row matches and
        ' when the row is inactive.
        p_bol_esModificado = l_dtt.Rows.Count > 0 AndAlso CBool(l_dtt.Rows(0)("active"))
        ' A missing id returns "" instead of throwing.
        Return If(l_dtt.Rows.Count > 0, l_dtt.Rows(0)(0).ToString, "")
    End Function

    Public Shared Function f_bol_tablaMultiempresa(ByVal p_str_tabla As String) As Boolean
        ' A table counts as multi-company when its view has an eid column, the same column the
        ' other queries use to filter by company.
        Return registro.f_bol_tieneColumna("view_" & p_str_tabla.Replace(".", "_"), "eid")
    End Function

    Public Shared Function f_str_version() As String
        Return GetType(Aplicacion).Assembly.GetName.Version.ToString
    End Function

    Public Shared Function f_str_textoRecurso(ByVal p_str_archivo As String, ByVal p_str_clave As String) As String
        Return CStr(HttpContext.GetGlobalResourceObject(p_str_archivo, p_str_clave))
    End Function

    Public Shared Function f_str_parametroGeneral(ByVal p_str_config As String, ByVal p_str_modulo As String, ByVal p_str_empresa As String) As String
        Dim l_dtt As DataTable = registro.f_dtt_ejecutar("SELECT valor FROM view_gen_config WHERE config = @p0 AND modulo = @p1 AND eid = @p2", p_str_config, p_str_modulo, p_str_empresa)
        ' With no row for this config, module and company, the result is "", so callers comparing
        ' it with texts such as "minutos" or "1" take their other branch.
        Return If(l_dtt.Rows.Count > 0, l_dtt.Rows(0)(0).ToString, "")
    End Function
End Class

Public Class Equipo
    ''' <summary>The sections and, under each, the attributes with the values of the equipment or document; titulo is the caption, and a multiple list has its ticked options (joined by GROUP_CONCAT) in valor and its description in atributo.</summary>
    Friend Shared Function f_dtt_atributos(ByVal p_str_valores As String, ByVal p_str_llave As String, ByVal p_str_condicion As String, ByVal p_int_id As Integer, ByVal p_str_empresa As String) As DataTable
        ' The value column is the table name minus its first four characters, e.g.
        ' "equ_equipoAtributo" reads column equipoAtributo. The subquery groups the values by
        ' attribute into one row, taking the MAX value and option and joining every option id with
        ' '||'. The UNION adds one caption row per section that has matching active attributes,
        ' with o2 = -1. ORDER BY 12, 13 sorts on o1, o2, so each caption comes before its
        ' section's attributes whose order is non-negative. p_str_condicion appears twice and may
        ' use @p0 and @p1.
        Return registro.f_dtt_ejecutar("SELECT v.id, a.id AS id_atributo, a.atributo AS titulo, CASE WHEN a.id_tipoAtributo = " & enum_atributo_idTipo.listaMultiple & " THEN IFNULL(v.valor, '') ELSE a.atributo END AS atributo, a.obligatorio, CASE WHEN a.id_tipoAtributo = " & enum_atributo_idTipo.listaMultiple & " THEN IFNULL(v.opciones, '') ELSE IFNULL(v.valor, '') END AS valor, a.valorDefecto, a.unidad, v.id_opcionAtributo AS id_opcionatributo, a.id_seccionAtributo AS cat_atributo_id_seccionAtributo, a.id_tipoAtributo AS cat_atributo_id_tipoAtributo, s.orden AS o1, a.orden AS o2 " &
            "FROM cat_atributo a JOIN cat_seccionAtributo s ON s.id = a.id_seccionAtributo LEFT JOIN (SELECT id_atributo, MAX(id) AS id, MAX(" & p_str_valores.Substring(4) & ") AS valor, MAX(id_opcionAtributo) AS id_opcionAtributo, GROUP_CONCAT(id_opcionAtributo, '||') AS opciones " &
            "FROM " & p_str_valores & " WHERE active = 1 AND " & p_str_llave & " = @p0 GROUP BY id_atributo) v ON v.id_atributo = a.id WHERE a.active = 1 AND a.eid = @p1 AND " & p_str_condicion & " UNION ALL " &
            "SELECT NULL, 0, s.seccionAtributo, s.seccionAtributo, 0, '', NULL, '', NULL, NULL, NULL, s.orden, -1 FROM cat_seccionAtributo s WHERE s.id IN (SELECT a.id_seccionAtributo FROM cat_atributo a WHERE a.active = 1 AND a.eid = @p1 AND " & p_str_condicion & ") ORDER BY 12, 13", p_int_id, p_str_empresa)
    End Function

    Public Shared Function f_dtt_caracteristicas(ByVal p_int_idEquipo As Integer, ByVal p_str_empresa As String) As DataTable
        ' Equipment values live in equ_equipoAtributo keyed by id_equipo, and uso = 1 selects the
        ' attributes used for equipment.
        Return f_dtt_atributos("equ_equipoAtributo", "id_equipo", "a.uso = 1", p_int_idEquipo, p_str_empresa)
    End Function

    Public Shared Function f_str_actualizarTrazabilidadDocumento(ByVal p_int_idDocumento As Integer, ByVal p_int_idEquipo As Integer, ByVal p_int_empresa As Integer, ByVal p_str_licencia As String, ByVal p_int_usuario As Integer, ByVal p_int_idSucursal As Integer) As String
        Try
            ' The company is written as two-digit text, e.g. 3 becomes "03"; the date is the
            ' server's local Now.
            registro.f_dtt_ejecutar("INSERT INTO equ_trazabilidad (id_documento, id_equipo, id_sucursal, fecha, usuario, eid) VALUES (@p0, @p1, @p2, @p3, @p4, @p5)", p_int_idDocumento, p_int_idEquipo, p_int_idSucursal, Now, p_int_usuario, Format(p_int_empresa, "00"))
            Return ""
        Catch ex As Exception
            ' A failure comes back as its message instead of being thrown, so "" means the row was
            ' inserted and callers must check the text.
            Return ex.Message
        End Try
    End Function
End Class

Public Class Documento
    Public Shared Function f_dtt_caracteristicas(ByVal p_int_idDocumento As Integer, ByVal p_str_empresa As String) As DataTable
        ' The subquery finds the document's own subtype through @p0, the same id that
        ' f_dtt_atributos matches against id_documento, so one id selects both the attribute set
        ' and its values.
        Return Equipo.f_dtt_atributos("doc_documentoAtributo", "id_documento", "a.uso = 2 AND a.id_subtipoDocumento = (SELECT id_subtipoDocumento FROM doc_documento WHERE id = @p0)", p_int_idDocumento, p_str_empresa)
    End Function

    Public Shared Function f_dtt_caracteristicasXSubtipo(ByVal p_int_idSubtipo As Integer, ByVal p_str_empresa As String) As DataTable
        ' With "0" as the key column, the inner condition becomes 0 = @p0 with @p0 the subtype id,
        ' so for a nonzero subtype no stored values join and each attribute comes back with an
        ' empty value.
        Return Equipo.f_dtt_atributos("doc_documentoAtributo", "0", "a.uso = 2 AND a.id_subtipoDocumento = @p0", p_int_idSubtipo, p_str_empresa)
    End Function

    ''' <summary>The date plus the priority's response time, in minutes when the config tipoTiempoPredefinido says so, else in hours.</summary>
    Public Shared Function f_dat_fechaLimite(ByVal p_int_idPrioridad As Integer, ByVal p_dat_fecha As DateTime, ByVal p_equ_equipo As equ_equipo) As DateTime
        Dim l_int_tiempo As Integer = New doc_prioridadDocumento(p_int_idPrioridad, -1).a_int_tiempoRespuesta
        ' Only the exact text "minutos" switches to minutes; any other value, including "" when
        ' the config is missing, means hours, e.g. a time of 4 from 10:00 gives 14:00, or 10:04
        ' with minutos. The company comes from the session.
        If Aplicacion.f_str_parametroGeneral(enu_config.tipoTiempoPredefinido.ToString, "documentos", samm_web.web.f_str_empresaActual) = "minutos" Then Return p_dat_fecha.AddMinutes(l_int_tiempo)
        Return p_dat_fecha.AddHours(l_int_tiempo)
    End Function
End Class

Public Class Miscelanea
    Public Shared Function f_bol_esDBNULL(ByVal p_typ_tipo As Type) As Boolean
        ' True only for the exact DBNull type, e.g. the type of an empty DataRow cell.
        Return p_typ_tipo Is GetType(DBNull)
    End Function

    Public Shared Function f_str_campoToComas(ByVal p_dtt As DataTable, ByVal p_str_campo As String, ByVal p_str_separador As String) As String
        Dim l_lst As New List(Of String)
        For Each l_dtr As DataRow In p_dtt.Rows
            ' A DBNull cell adds an empty string, so the result still has one entry per row; an
            ' empty table gives "".
            l_lst.Add(l_dtr(p_str_campo).ToString)
        Next
        Return String.Join(p_str_separador, l_lst)
    End Function

    Public Shared Function f_int_repeticiones(ByVal p_str_texto As String, ByVal p_arr_lista As ArrayList) As Integer
        Dim l_int As Integer = 0
        For Each l_obj As Object In p_arr_lista
            ' Each item goes through CStr before an exact comparison; an item that is Nothing
            ' compares equal to "" under VB string rules.
            If CStr(l_obj) = p_str_texto Then l_int += 1
        Next
        Return l_int
    End Function

    Public Shared Function f_str_limpiarUrl(ByVal p_str_texto As String) As String
        ' Spaces become + and reserved characters are escaped, e.g. "a b&c" gives "a+b%26c".
        Return HttpUtility.UrlEncode(p_str_texto)
    End Function
End Class

Public Class Seguridad
    Private m_str_rol As String
    Private m_dtt_permisos As DataTable

    Public Sub New()
    End Sub

    ''' <summary>
    ''' The table needs tabla and accion columns for f_bln_tienePermiso; the parameterless
    ''' constructor leaves it Nothing, so that method needs this constructor.
    ''' </summary>
    Public Sub New(ByVal p_str_rol As String, ByVal p_dtt_permisos As DataTable)
        m_str_rol = p_str_rol
        m_dtt_permisos = p_dtt_permisos
    End Sub

    ''' <summary>The profile of the role.</summary>
    Public ReadOnly Property a_int_idPerfil As Integer
        Get
            ' The database is queried on every read; nothing is cached.
            Dim l_dtt As DataTable = registro.f_dtt_ejecutar("SELECT id_perfil FROM seg_rol WHERE id = @p0", m_str_rol)
            Return If(l_dtt.Rows.Count > 0, l_dtt.Rows(0)(0), 0)
        End Get
    End Property

    Public Function f_bln_tienePermiso(ByVal p_str_tabla As String, ByVal p_str_accion As String) As Boolean
        ' The DataTable.Select syntax uses single-quoted literals, so quotes are doubled, e.g.
        ' O'Brien becomes 'O''Brien'; any matching row grants the permission.
        Return m_dtt_permisos.Select("tabla = '" & p_str_tabla.Replace("'", "''") & "' AND accion = '" & p_str_accion.Replace("'", "''") & "'").Length > 0
    End Function

    Public Function f_bol_tienePermisoCatalogo(ByVal p_int_idPerfil As Integer, ByVal p_str_tabla As String, ByVal p_str_accion As String) As Boolean
        ' This reads the profile permissions straight from the database and does not look at the
        ' table given to the constructor.
        Return registro.f_dtt_ejecutar("SELECT 1 FROM seg_perfilPermiso WHERE id_perfil = @p0 AND tabla = @p1 AND accion = @p2", p_int_idPerfil, p_str_tabla, p_str_accion).Rows.Count > 0
    End Function

    ''' <summary>The buttons of the toolbar idFuncionalidad that the role may use, in the field id_funcionalidad.</summary>
    Public Function f_dtt_permisosBarraHerramientas(ByVal p_str_rol As String, ByVal p_int_idFuncionalidad As Integer) As DataTable
        ' The argument matches the parent column f.id_funcionalidad, while the returned
        ' p.id_funcionalidad is the child's id, so the rows are the toolbar's items that are
        ' granted to the role.
        Return registro.f_dtt_ejecutar("SELECT p.id_funcionalidad FROM seg_permisoFuncionalidad p JOIN gui_funcionalidad f ON f.id = p.id_funcionalidad WHERE p.id_rol = @p0 AND f.id_funcionalidad = @p1", p_str_rol, p_int_idFuncionalidad)
    End Function

    ''' <summary>Makes a typed text safe inside a quoted SQL value: quotes doubled, comment and statement marks dropped when p_bol_limpiar.</summary>
    Public Shared Function f_str_AsegurarSQL(ByVal p_str_texto As String, ByVal p_bol_limpiar As Boolean, ByVal p_enu_tipo As enu_tipoConsulta) As String
        ' The marks are dropped before quotes are doubled, e.g. "a'--b;" becomes "a''b".
        If p_bol_limpiar Then p_str_texto = p_str_texto.Replace("--", "").Replace(";", "")
        Return p_str_texto.Replace("'", "''")
    End Function
End Class
End Namespace

Namespace reportes.samm_logica
Public Class RFI
    ''' <summary>The id of the active report with that RDLC code, 0 when there is none.</summary>
    Public Shared Function f_int_idReporteXRDL(ByVal p_str_codigo As String, ByVal p_str_empresa As String) As Integer
        Dim l_dtt As DataTable = registro.f_dtt_ejecutar("SELECT id FROM rep_reporte WHERE codigo = @p0 AND active = 1 AND eid = @p1", p_str_codigo, p_str_empresa)
        Return If(l_dtt.Rows.Count > 0, l_dtt.Rows(0)(0), 0)
    End Function
End Class
End Namespace

Namespace samcore
Public Interface IUsuario
    Function f_str_filtroSucursal(ByVal p_str_campo As String, ByVal p_bol_esCliente As Boolean, ByVal p_int_usuario As Integer, ByVal p_str_empresa As String, ByVal p_int_cliente As Integer) As String
End Interface

Public Class FabricaUsuario
    Public Shared Function f_obtenerUsuario() As IUsuario
        ' Callers reach the branch filter only through IUsuario, and each call returns a new
        ' Usuario.
        Return New Usuario
    End Function
End Class

Public Class Usuario : Implements IUsuario
    ''' <summary>The filter of the branches that a client may see: those of his own client (third party).</summary>
    Public Function f_str_filtroSucursal(ByVal p_str_campo As String, ByVal p_bol_esCliente As Boolean, ByVal p_int_usuario As Integer, ByVal p_str_empresa As String, ByVal p_int_cliente As Integer) As String Implements IUsuario.f_str_filtroSucursal
        ' A user who is not a client gets "", meaning no restriction, so callers must handle an
        ' empty filter.
        If Not p_bol_esCliente Then Return ""
        ' For example, field id_sucursal, client 7 and company "01" give [id_sucursal] in (select
        ' id from view_ter_sucursal where id_tercero = 7 and eid = '01'); an empty company leaves
        ' out the eid clause.
        Return "[" & p_str_campo & "] in (select id from view_ter_sucursal where id_tercero = " & p_int_cliente & If(p_str_empresa = "", "", " and eid = '" & p_str_empresa.Replace("'", "''") & "'") & ")"
    End Function
End Class
End Namespace
