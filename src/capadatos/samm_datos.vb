Imports System.Reflection
Imports System.Web.Hosting
Imports Mono.Data.Sqlite

Namespace capadatos.samm_datos
''' <summary>
''' Base of the table classes: a row of a table of the SQLite database (SQL Server's place here).
''' Each property a_int_x, a_str_x, a_bol_x, a_dat_x stands for the column x of the table.
''' </summary>
<Serializable>
Public MustInherit Class registro
    ''' <summary>
    ''' The row's key. 0 marks a row not yet in the database, and f_strInsertar sets it from the id
    ''' SQLite assigns.
    ''' </summary>
    Public Property a_int_id As Integer
    ''' <summary>
    ''' Its initializer runs before the loading constructor's body. A loaded row therefore takes its
    ''' stored value, and a new row is inserted as active.
    ''' </summary>
    Public Property a_bol_active As Boolean = True
    ''' <summary>
    ''' The user given to the constructors; the pages pass -1 when they only read a row.
    ''' </summary>
    Protected m_int_usuario As Integer

    ''' <summary>
    ''' Leaves every property at its default (id 0, active True) and loads nothing.
    ''' </summary>
    Protected Sub New()
    End Sub

    ''' <summary>
    ''' A new row: nothing is read, and the id stays 0 until f_strInsertar.
    ''' </summary>
    Protected Sub New(ByVal p_int_usuario As Integer)
        m_int_usuario = p_int_usuario
    End Sub

    ''' <summary>
    ''' Loads the row with this id into each a_ property that has a column of that name. It runs
    ''' before the derived classes' own property initializers, so a derived property given an
    ''' initializer would overwrite the loaded value.
    ''' </summary>
    Protected Sub New(ByVal p_int_id As Integer, ByVal p_int_usuario As Integer)
        m_int_usuario = p_int_usuario
        ' Id 0 means a new row, as with the one-argument constructor.
        If p_int_id = 0 Then Exit Sub
        ' f_str_tabla is overridable and is called here, before any derived constructor body has
        ' run. An override must therefore not rely on state set there; the overrides in this code
        ' return constants.
        Dim l_dtt As DataTable = f_dtt_ejecutar("SELECT * FROM [" & f_str_tabla() & "] WHERE id = @p0", p_int_id)
        ' An id with no row leaves every property at its default without an error, and a_int_id
        ' then stays 0.
        If l_dtt.Rows.Count = 0 Then Exit Sub
        For Each l_prp As PropertyInfo In f_lst_propiedades(l_dtt.Columns)
            Dim l_obj As Object = l_dtt.Rows(0)(f_str_columna(l_prp))
            ' A NULL column keeps the property's default. Other values go through CTypeDynamic
            ' because SQLite hands back its own types, for example an Int64 for an INTEGER column
            ' that the property holds as Integer.
            If l_obj IsNot DBNull.Value Then l_prp.SetValue(Me, CTypeDynamic(l_obj, l_prp.PropertyType))
        Next
    End Sub

    ''' <summary>The table: the class name, with a dot before the kind of a sub-table (doc_documento_ot: doc_documento.ot).</summary>
    Protected Overridable Function f_str_tabla() As String
        Dim l_str As String = Me.GetType.Name
        ' This is the index of the second underscore. With one underscore or none, IndexOf returns
        ' -1 and the name is used whole.
        Dim l_int As Integer = l_str.IndexOf("_", l_str.IndexOf("_") + 1)
        ' doc_documento_ot has underscores at 3 and 13, giving doc_documento.ot. gen_config has a
        ' single underscore and stays gen_config. cat_catalogo_equipo gives cat_catalogo.equipo.
        Return If(l_int > 0, l_str.Substring(0, l_int) & "." & l_str.Substring(l_int + 1), l_str)
    End Function

    Private Shared Function f_str_columna(ByVal p_prp As PropertyInfo) As String
        ' Each of the prefixes a_int_, a_str_, a_bol_ and a_dat_ is six characters long, so
        ' a_int_id_equipo maps to the column id_equipo.
        Return p_prp.Name.Substring(6)
    End Function

    Private Function f_lst_propiedades(ByVal p_dcc As DataColumnCollection) As List(Of PropertyInfo)
        Dim l_lst As New List(Of PropertyInfo)
        For Each l_prp As PropertyInfo In Me.GetType.GetProperties()
            ' GetProperties includes inherited public properties, so the base's a_int_id and
            ' a_bol_active are matched too. The length test keeps Substring(6) from failing on a
            ' bare prefix. A property whose column the table lacks is skipped rather than failing.
            If l_prp.Name.StartsWith("a_") AndAlso l_prp.Name.Length > 6 AndAlso p_dcc.Contains(f_str_columna(l_prp)) Then l_lst.Add(l_prp)
        Next
        Return l_lst
    End Function

    ''' <summary>The value to write: a text never set is written as "" (the properties of a loaded row are set after the base constructor, so they carry no initial values).</summary>
    Private Function f_obj_valor(ByVal p_prp As PropertyInfo) As Object
        ' Other types are passed as they are, so a DateTime never set goes out as its default
        ' value and a Boolean as False.
        Return If(p_prp.PropertyType Is GetType(String), If(CStr(p_prp.GetValue(Me)), ""), p_prp.GetValue(Me))
    End Function

    Public Function f_strInsertar(ByVal p_str_licencia As String, ByVal p_str_empresa As String, ByVal p_obj_transaccion As Object) As String
        Try
            ' WHERE 0 selects no row but still returns the table's columns, and those columns
            ' decide what is written.
            Dim l_dcc As DataColumnCollection = f_dtt_ejecutar("SELECT * FROM [" & f_str_tabla() & "] WHERE 0").Columns
            Dim l_lst_valores As New List(Of Object), l_str_columnas As String = "", l_str_valores As String = ""
            For Each l_prp As PropertyInfo In f_lst_propiedades(l_dcc)
                ' The id is left out so that SQLite assigns it.
                If l_prp.Name <> "a_int_id" Then
                    l_str_columnas &= ",[" & f_str_columna(l_prp) & "]"
                    ' Parameter numbers follow the list's count, so the n-th value added is @pn,
                    ' the numbering f_dtt_ejecutar binds. With columns a and b this gives
                    ' "[a],[b]" and "@p0,@p1".
                    l_str_valores &= ",@p" & l_lst_valores.Count
                    l_lst_valores.Add(f_obj_valor(l_prp))
                End If
            Next
            ' eid has no a_ property. It is filled from the company argument, and only when the
            ' table has that column.
            If l_dcc.Contains("eid") Then
                l_str_columnas &= ",eid"
                l_str_valores &= ",@p" & l_lst_valores.Count
                l_lst_valores.Add(p_str_empresa)
            End If
            ' Substring(1) drops the leading comma. The INSERT and the SELECT run in one command
            ' on one connection, which last_insert_rowid needs because it reports the last insert
            ' of its own connection. On failure a_int_id keeps its value.
            a_int_id = CInt(f_dtt_ejecutar("INSERT INTO [" & f_str_tabla() & "] (" & l_str_columnas.Substring(1) & ") VALUES (" & l_str_valores.Substring(1) & "); SELECT last_insert_rowid()", l_lst_valores.ToArray).Rows(0)(0))
            ' "" means success. On any exception the message is returned instead of thrown, so
            ' callers must test the result.
            Return ""
        Catch ex As Exception
            Return ex.Message
        End Try
    End Function

    Public Function f_strActualizar(ByVal p_obj_transaccion As Object) As String
        Try
            ' The id goes first so that it is @p0 for the WHERE clause. The columns then start at
            ' @p1, as in "[a]=@p1,[b]=@p2".
            Dim l_lst_valores As New List(Of Object) From {a_int_id}, l_str_columnas As String = ""
            For Each l_prp As PropertyInfo In f_lst_propiedades(f_dtt_ejecutar("SELECT * FROM [" & f_str_tabla() & "] WHERE 0").Columns)
                ' The id is never rewritten, and eid is not in the property list, so the row keeps
                ' its company.
                If l_prp.Name <> "a_int_id" Then
                    l_str_columnas &= ",[" & f_str_columna(l_prp) & "]=@p" & l_lst_valores.Count
                    l_lst_valores.Add(f_obj_valor(l_prp))
                End If
            Next
            ' An id with no row updates nothing and still returns "".
            f_dtt_ejecutar("UPDATE [" & f_str_tabla() & "] SET " & l_str_columnas.Substring(1) & " WHERE id=@p0", l_lst_valores.ToArray)
            Return ""
        Catch ex As Exception
            Return ex.Message
        End Try
    End Function

    Public Function f_strActivar(ByVal p_obj_transaccion As Object) As String
        Try
            ' Only the active column is written, from a_bol_active; the rest of the row is left as
            ' it is.
            f_dtt_ejecutar("UPDATE [" & f_str_tabla() & "] SET active=@p1 WHERE id=@p0", a_int_id, a_bol_active)
            Return ""
        Catch ex As Exception
            Return ex.Message
        End Try
    End Function

    ''' <summary>The connection; the database file is created from the shipped script when it is missing.</summary>
    Public Shared Function f_cnx_abrir() As SqliteConnection
        ' appSettings baseDatos holds a virtual path, which is mapped to the file on disk.
        Dim l_str_ruta As String = HostingEnvironment.MapPath(System.Configuration.ConfigurationManager.AppSettings("baseDatos"))
        ' The test comes before Open because opening a SQLite connection creates a missing file,
        ' after which a new database could not be told from an old one.
        Dim l_bol_crear As Boolean = Not IO.File.Exists(l_str_ruta)
        ' The connection string samm carries the placeholder {ruta}, which is replaced by the
        ' file's path.
        Dim l_cnx As New SqliteConnection(System.Configuration.ConfigurationManager.ConnectionStrings("samm").ConnectionString.Replace("{ruta}", l_str_ruta))
        l_cnx.Open()
        If l_bol_crear Then
            ' The whole script named by appSettings scriptBaseDatos runs as one command, on the
            ' first connection that finds the file missing.
            Using l_cmd As New SqliteCommand(IO.File.ReadAllText(HostingEnvironment.MapPath(System.Configuration.ConfigurationManager.AppSettings("scriptBaseDatos"))), l_cnx)
                l_cmd.ExecuteNonQuery()
            End Using
        End If
        ' The connection is returned open; f_dtt_ejecutar disposes it at the end of each call.
        Return l_cnx
    End Function

    ''' <summary>Runs SQL whose values come as parameters @p0, @p1, ... and returns what it selects.</summary>
    Public Shared Function f_dtt_ejecutar(ByVal p_str_sql As String, ByVal ParamArray p_obj_valores() As Object) As DataTable
        Dim l_dtt As New DataTable
        ' Every database call in the process takes this one lock. Statements, and the first-run
        ' script, therefore never run at the same time on separate connections.
        SyncLock GetType(registro)
            ' Each call opens a new connection and disposes it at the end, so each call also
            ' checks the file again.
            Using l_cnx As SqliteConnection = f_cnx_abrir(), l_cmd As New SqliteCommand(p_str_sql, l_cnx)
                For l_int As Integer = 0 To p_obj_valores.Length - 1
                    ' Values are bound by position: the first value is @p0 and the second @p1.
                    l_cmd.Parameters.AddWithValue("@p" & l_int, p_obj_valores(l_int))
                Next
                Using l_dap As New SqliteDataAdapter(l_cmd)
                    ' The table receives the statement's result rows; for a statement that selects
                    ' nothing it comes back empty.
                    l_dap.Fill(l_dtt)
                End Using
            End Using
        End SyncLock
        Return l_dtt
    End Function

    ''' <summary>SELECT campos (all when empty) FROM the table's view WHERE filtro, of the company when given and the table has one, ORDER BY orden.</summary>
    Public Shared Function f_dtt_consultar(ByVal p_str_tabla As String, ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_campos As String, ByVal p_str_empresa As String) As DataTable
        ' Reads go to a view: doc_documento reads view_doc_documento, and cat_catalogo.equipo
        ' reads view_cat_catalogo_equipo.
        Dim l_str_vista As String = "view_" & p_str_tabla.Replace(".", "_")
        ' An empty filter becomes 1=1, so the company condition can always follow with AND.
        Dim l_str_sql As String = "SELECT " & If(p_str_campos = "", "*", p_str_campos) & " FROM [" & l_str_vista & "] WHERE (" & If(p_str_filtro = "", "1=1", p_str_filtro) & ")"
        ' The company is applied only when one is given and the view has an eid column. Otherwise
        ' rows of every company come back.
        If p_str_empresa <> "" AndAlso f_bol_tieneColumna(l_str_vista, "eid") Then l_str_sql &= " AND eid = @p0"
        If p_str_orden <> "" Then l_str_sql &= " ORDER BY " & p_str_orden
        ' The company is always passed as @p0, but it is used only when the condition above was
        ' added.
        Dim l_dtt As DataTable = f_dtt_ejecutar(l_str_sql, p_str_empresa)
        ' The result is named after the table as given, not after the view.
        l_dtt.TableName = p_str_tabla
        Return l_dtt
    End Function

    Public Shared Function f_bol_tieneColumna(ByVal p_str_tabla As String, ByVal p_str_columna As String) As Boolean
        Return f_dtt_ejecutar("SELECT 1 FROM pragma_table_info(@p0) WHERE name = @p1", p_str_tabla, p_str_columna).Rows.Count > 0
    End Function
End Class

Public Class columnas
    ''' <summary>A row per column of the table, in the field columna.</summary>
    Public Shared Function f_dtt_columnas(ByVal p_str_tabla As String) As DataTable
        ' This describes the view, not the table. tipo is the declared type, which SQLite leaves
        ' empty for columns computed in a view.
        Return registro.f_dtt_ejecutar("SELECT name AS columna, type AS tipo FROM pragma_table_info(@p0)", "view_" & p_str_tabla.Replace(".", "_"))
    End Function
End Class

<Serializable>
Public Class doc_documento : Inherits registro
    ''' <summary>
    ''' Maps to the column id_estadoTipoDocumento, just as every a_ property maps to the rest of its
    ''' name.
    ''' </summary>
    Public Property a_int_id_estadoTipoDocumento As Integer
    Public Property a_int_id_subtipoDocumento As Integer
    Public Property a_str_prefijo As String
    Public Property a_int_documento_numero As Integer
    Public Property a_str_documento As String
    ''' <summary>
    ''' Maps to the column fecha_fh; a DateTime left unset is written as its default value.
    ''' </summary>
    Public Property a_dat_fecha_fh As DateTime
    Public Property a_dat_fechaCierre_ff As DateTime
    ''' <summary>
    ''' Loads nothing; the derived kinds that declare no constructor build on this one.
    ''' </summary>
    Protected Sub New()
    End Sub
    Public Sub New(ByVal p_int_usuario As Integer)
        MyBase.New(p_int_usuario)
    End Sub
    Public Sub New(ByVal p_int_id As Integer, ByVal p_int_usuario As Integer)
        MyBase.New(p_int_id, p_int_usuario)
    End Sub
    ''' <summary>Every kind of document is a row of doc_documento.</summary>
    Protected Overrides Function f_str_tabla() As String
        ' Without this override, f_str_tabla would give doc_documento_ot the table
        ' doc_documento.ot. With it, every kind reads and writes doc_documento.
        Return "doc_documento"
    End Function
    Public Shared Function f_dttdoc_documentos(ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_campos As String, ByVal p_str_empresa As String) As DataTable
        ' Rows come from view_doc_documento, with all kinds of document together.
        Return f_dtt_consultar("doc_documento", p_str_filtro, p_str_orden, p_str_campos, p_str_empresa)
    End Function
End Class

''' <summary>The kinds of documents that are tied to an equipment and a branch.</summary>
<Serializable>
Public Class doc_documento_equipo : Inherits doc_documento
    ''' <summary>
    ''' Written only where doc_documento has an id_equipo column, since properties without a column
    ''' are skipped.
    ''' </summary>
    Public Property a_int_id_equipo As Integer
    Public Property a_int_id_sucursal As Integer
    Protected Sub New()
    End Sub
    Public Sub New(ByVal p_int_usuario As Integer)
        MyBase.New(p_int_usuario)
    End Sub
    Public Sub New(ByVal p_int_id As Integer, ByVal p_int_usuario As Integer)
        MyBase.New(p_int_id, p_int_usuario)
    End Sub
End Class

''' <summary>
''' It declares no constructor, so it has only the implicit parameterless one, which cannot load a
''' row or take a user.
''' </summary>
<Serializable>
Public Class doc_documento_solicitud : Inherits doc_documento_equipo
End Class

<Serializable>
Public Class doc_documento_ot : Inherits doc_documento_equipo
    Public Sub New(ByVal p_int_usuario As Integer)
        MyBase.New(p_int_usuario)
    End Sub
    Public Sub New(ByVal p_int_id As Integer, ByVal p_int_usuario As Integer)
        MyBase.New(p_int_id, p_int_usuario)
    End Sub
End Class

<Serializable>
Public Class doc_documento_cotizacion : Inherits doc_documento_equipo
End Class

<Serializable>
Public Class doc_documento_salida : Inherits doc_documento
End Class

<Serializable>
Public Class doc_documento_entrada : Inherits doc_documento
End Class

<Serializable>
Public Class doc_documento_ordenCompra : Inherits doc_documento
End Class

<Serializable>
Public Class doc_documento_requisicion : Inherits doc_documento
End Class

<Serializable>
Public Class doc_documento_traslado : Inherits doc_documento
End Class

<Serializable>
Public Class doc_estadoTipoDocumento : Inherits registro
    Public Property a_bol_editaDocumento As Boolean
    Public Property a_int_id_tipoDocumento As Integer
    ''' <summary>
    ''' It has only the loading constructor, so rows of this table are read through this class, not
    ''' created.
    ''' </summary>
    Public Sub New(ByVal p_int_id As Integer, ByVal p_int_usuario As Integer)
        MyBase.New(p_int_id, p_int_usuario)
    End Sub
    Public Shared Function f_dttdoc_estadoTipoDocumentos(ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_campos As String, ByVal p_str_empresa As String) As DataTable
        Return f_dtt_consultar("doc_estadoTipoDocumento", p_str_filtro, p_str_orden, p_str_campos, p_str_empresa)
    End Function
End Class

<Serializable>
Public Class doc_documentoAtributo : Inherits registro
    Public Property a_int_id_atributo As Integer
    Public Property a_int_id_documento As Integer
    Public Property a_int_id_opcionAtributo As Integer
    Public Property a_str_documentoAtributo As String
    Public Sub New(ByVal p_int_usuario As Integer)
        MyBase.New(p_int_usuario)
    End Sub
    Public Sub New(ByVal p_int_id As Integer, ByVal p_int_usuario As Integer)
        MyBase.New(p_int_id, p_int_usuario)
    End Sub
    Public Shared Function f_dttdoc_documentoAtributos(ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_campos As String, ByVal p_str_empresa As String) As DataTable
        Return f_dtt_consultar("doc_documentoAtributo", p_str_filtro, p_str_orden, p_str_campos, p_str_empresa)
    End Function
End Class

<Serializable>
Public Class equ_equipoAtributo : Inherits registro
    Public Property a_int_id_atributo As Integer
    Public Property a_int_id_equipo As Integer
    Public Property a_int_id_opcionAtributo As Integer
    Public Property a_str_equipoAtributo As String
    Public Sub New(ByVal p_int_usuario As Integer)
        MyBase.New(p_int_usuario)
    End Sub
    Public Sub New(ByVal p_int_id As Integer, ByVal p_int_usuario As Integer)
        MyBase.New(p_int_id, p_int_usuario)
    End Sub
    Public Shared Function f_dttequ_equipoAtributos(ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_campos As String, ByVal p_str_empresa As String) As DataTable
        Return f_dtt_consultar("equ_equipoAtributo", p_str_filtro, p_str_orden, p_str_campos, p_str_empresa)
    End Function
End Class

<Serializable>
Public Class equ_opcionAtributo : Inherits registro
    ''' <summary>
    ''' Its objects carry only id and active; the class adds just the query over
    ''' view_equ_opcionAtributo.
    ''' </summary>
    Public Shared Function f_dttequ_opcionAtributos(ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_campos As String, ByVal p_str_empresa As String) As DataTable
        Return f_dtt_consultar("equ_opcionAtributo", p_str_filtro, p_str_orden, p_str_campos, p_str_empresa)
    End Function
End Class

<Serializable>
Public Class equ_equipo : Inherits registro
    Public Property a_str_equipo As String
    Public Sub New(ByVal p_int_id As Integer, ByVal p_int_usuario As Integer)
        MyBase.New(p_int_id, p_int_usuario)
    End Sub
    Public Shared Function f_dttequ_equipos(ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_campos As String, ByVal p_str_empresa As String) As DataTable
        Return f_dtt_consultar("equ_equipo", p_str_filtro, p_str_orden, p_str_campos, p_str_empresa)
    End Function
End Class

<Serializable>
Public Class gen_config : Inherits registro
    Public Property a_str_valor As String
    Public Sub New(ByVal p_int_id As Integer, ByVal p_int_usuario As Integer)
        MyBase.New(p_int_id, p_int_usuario)
    End Sub
    Public Shared Function f_dttgen_configes(ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_campos As String, ByVal p_str_empresa As String) As DataTable
        Return f_dtt_consultar("gen_config", p_str_filtro, p_str_orden, p_str_campos, p_str_empresa)
    End Function
End Class

<Serializable>
Public Class doc_prioridadDocumento : Inherits registro
    Public Property a_int_tiempoRespuesta As Integer
    Public Sub New(ByVal p_int_id As Integer, ByVal p_int_usuario As Integer)
        MyBase.New(p_int_id, p_int_usuario)
    End Sub
    Public Shared Function f_dttdoc_prioridadDocumentos(ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_campos As String, ByVal p_str_empresa As String) As DataTable
        Return f_dtt_consultar("doc_prioridadDocumento", p_str_filtro, p_str_orden, p_str_campos, p_str_empresa)
    End Function
End Class

<Serializable>
Public Class gen_familia : Inherits registro
    Public Shared Function f_dttgen_familias(ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_campos As String, ByVal p_str_empresa As String) As DataTable
        Return f_dtt_consultar("gen_familia", p_str_filtro, p_str_orden, p_str_campos, p_str_empresa)
    End Function
End Class

<Serializable>
Public Class cat_catalogo_equipo : Inherits registro
    Public Shared Function f_dttcat_catalogo_equipos(ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_campos As String, ByVal p_str_empresa As String) As DataTable
        ' The table name carries the dot, so the view read is view_cat_catalogo_equipo.
        Return f_dtt_consultar("cat_catalogo.equipo", p_str_filtro, p_str_orden, p_str_campos, p_str_empresa)
    End Function
End Class

<Serializable>
Public Class gui_funcionalidad : Inherits registro
    Public Shared Function f_dttgui_funcionalidades(ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_campos As String, ByVal p_str_empresa As String) As DataTable
        Return f_dtt_consultar("gui_funcionalidad", p_str_filtro, p_str_orden, p_str_campos, p_str_empresa)
    End Function
End Class

<Serializable>
Public Class rep_reporte_categoria : Inherits registro
    Public Shared Function f_dttrep_reporte_categorias(ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_campos As String, ByVal p_str_empresa As String) As DataTable
        Return f_dtt_consultar("rep_reporte_categoria", p_str_filtro, p_str_orden, p_str_campos, p_str_empresa)
    End Function
End Class

<Serializable>
Public Class gen_archivo : Inherits registro
    Public Shared Function f_dttgen_archivos(ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_campos As String, ByVal p_str_empresa As String) As DataTable
        Return f_dtt_consultar("gen_archivo", p_str_filtro, p_str_orden, p_str_campos, p_str_empresa)
    End Function
End Class

<Serializable>
Public Class doc_flujoDocumento : Inherits registro
    Public Shared Function f_dttdoc_flujoDocumentos(ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_campos As String, ByVal p_str_empresa As String) As DataTable
        Return f_dtt_consultar("doc_flujoDocumento", p_str_filtro, p_str_orden, p_str_campos, p_str_empresa)
    End Function
End Class

<Serializable>
Public Class ort_programacion : Inherits registro
    Public Shared Function f_dttort_programaciones(ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_campos As String, ByVal p_str_empresa As String) As DataTable
        Return f_dtt_consultar("ort_programacion", p_str_filtro, p_str_orden, p_str_campos, p_str_empresa)
    End Function
End Class
End Namespace
