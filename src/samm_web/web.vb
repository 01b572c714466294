' The web helpers of the program (module web), the master page, the page bases, Serializador, and Ingreso: a
' stand-in for the program's sign-in, which is not rebuilt here.
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Configuration
Imports capadatos.samm_datos
Imports samm_logica

Namespace samm_web
''' <summary>What the pages and controls ask of the signed-in user, the settings and the resources.</summary>
Public Module web
    Private ReadOnly Property Sesion As SessionState.HttpSessionState
        Get
            Return HttpContext.Current.Session
        End Get
    End Property

    Public Function f_int_usuarioActual() As Integer
        Return CInt(Sesion("usuario"))
    End Function

    Public Function f_str_rolActual() As String
        Return CStr(Sesion("rol"))
    End Function

    ''' <summary>The permissions (tabla, accion) of the current role.</summary>
    Public Function f_dtt_permisos() As DataTable
        Return registro.f_dtt_ejecutar("SELECT tabla, accion FROM seg_permiso WHERE id_rol = @p0", f_str_rolActual)
    End Function

    Public Function f_bln_esCliente() As Boolean
        Return CBool(Sesion("esCliente"))
    End Function

    Public Function f_int_clienteAutenticado() As Integer
        Return CInt(Sesion("cliente"))
    End Function

    Public Function f_str_empresaActual(Optional ByVal p_str_tabla As String = "") As String
        Return CStr(Sesion("empresa"))
    End Function

    Public Function f_str_licencia(ByVal p_bln_actual As Boolean) As String
        Return ConfigurationManager.AppSettings("licencia")
    End Function

    Public Function f_str_textoDesdeArchivoRecurso(ByVal p_str_archivo As String, ByVal p_str_clave As String) As String
        Return Aplicacion.f_str_textoRecurso(p_str_archivo, p_str_clave)
    End Function

    ''' <summary>The caption of a column in res_metadata; "" hides it. Without a caption: the column's name when p_bln_nombreSinTexto, else "".</summary>
    Public Function f_str_textoRecurso(ByVal p_str_columna As String, ByVal p_str_tabla As String, ByVal p_bln_nombreSinTexto As Boolean) As String
        Dim l_obj As Object = HttpContext.GetGlobalResourceObject("res_metadata", HttpUtility.HtmlDecode(p_str_columna))
        If l_obj Is Nothing Then Return If(p_bln_nombreSinTexto, p_str_columna, "")
        Return CStr(l_obj)
    End Function

    Public Function f_int_numRegistros(ByVal p_str_tabla As String, ByVal p_str_filtro As String) As Integer
        Return CInt(Aplicacion.f_dtt_datosXtabla(p_str_tabla, p_str_filtro, "count(*)", f_str_empresaActual(p_str_tabla)).Rows(0)(0))
    End Function

    Public Function f_int_maximosRegistrosEnBusquedaAvanzada() As Integer
        Return CInt(ConfigurationManager.AppSettings("maximosRegistrosEnBusquedaAvanzada"))
    End Function

    Public Function f_int_numeroRegistrosGrilla() As Integer
        Return CInt(ConfigurationManager.AppSettings("numeroRegistrosGrilla"))
    End Function

    ''' <summary>The user's preference, "" when unset.</summary>
    Public Function f_str_leerPreferencia(ByVal p_str_nombre As String) As String
        Dim l_dtt As DataTable = registro.f_dtt_ejecutar("SELECT valor FROM gen_preferencia WHERE id_usuario = @p0 AND preferencia = @p1", f_int_usuarioActual, p_str_nombre)
        Return If(l_dtt.Rows.Count > 0, l_dtt.Rows(0)(0).ToString, "")
    End Function

    Public Function f_str_sitioWeb() As String
        Return HttpContext.Current.Request.Url.GetLeftPart(UriPartial.Authority) & HttpContext.Current.Request.ApplicationPath.TrimEnd("/"c)
    End Function

    Public Function f_str_tokenAPI() As String
        Return CStr(Sesion("tokenAPI"))
    End Function

    ''' <summary>Whether the toolbar hides, rather than disables, what the role may not use (config ocultarBotones = 1).</summary>
    Public Function f_bln_ocultarBotones() As Boolean
        Return Aplicacion.f_str_parametroGeneral("ocultarBotones", "general", f_str_empresaActual) = "1"
    End Function
End Module

''' <summary>
''' Stand-in for the program's sign-in, which is not rebuilt here: it puts the user of seg_usuario in the
''' session (user 1 unless the query string names another with ?usuario=).
''' </summary>
Public Class Ingreso
    Public Shared Sub s_ingresar(ByVal p_int_usuario As Integer)
        Dim l_dtt As DataTable = registro.f_dtt_ejecutar("SELECT id, id_rol, eid, esCliente, id_tercero FROM seg_usuario WHERE id = @p0 AND active = 1", p_int_usuario)
        If l_dtt.Rows.Count = 0 Then Throw New HttpException(403, "Usuario no válido")
        With HttpContext.Current.Session
            .Item("usuario") = CInt(l_dtt.Rows(0)("id"))
            .Item("rol") = l_dtt.Rows(0)("id_rol").ToString
            .Item("empresa") = l_dtt.Rows(0)("eid").ToString
            .Item("esCliente") = CBool(l_dtt.Rows(0)("esCliente"))
            .Item("cliente") = CInt(If(IsDBNull(l_dtt.Rows(0)("id_tercero")), 0, l_dtt.Rows(0)("id_tercero")))
            .Item("tokenAPI") = Guid.NewGuid.ToString("N")
        End With
    End Sub
End Class

Public Class MasterPage : Inherits System.Web.UI.MasterPage
    Protected WithEvents hdd_popup As HiddenField

    ''' <summary>The client id of the hidden field that keeps the popups' positions ("clientId@left,top|...").</summary>
    Public Function s_clientHiddenPOPUP() As String
        Return hdd_popup.ClientID
    End Function

    Public Function f_hdd_HiddenPOPUP() As String
        Return hdd_popup.Value
    End Function

    Public Sub s_establecerHiddenPOPUP(ByVal p_str_valor As String)
        hdd_popup.Value = p_str_valor
    End Sub
End Class

''' <summary>What a popup search hands on across postbacks, kept in the page's view state.</summary>
Public Class Popup
    Private m_vsb As StateBag
    Public Sub New(ByVal p_vsb As StateBag)
        m_vsb = p_vsb
    End Sub
    Public Property a_str_valorbus As String
        Get
            Return CStr(m_vsb("a_str_valorbus"))
        End Get
        Set(ByVal value As String)
            m_vsb("a_str_valorbus") = value
        End Set
    End Property
End Class

Public Class FormularioASPX : Inherits Page
    Public popup As Popup

    Protected Overrides Sub OnPreInit(ByVal e As EventArgs)
        popup = New Popup(ViewState)
        If Request.QueryString("usuario") <> "" Then
            Ingreso.s_ingresar(CInt(Request.QueryString("usuario")))
        ElseIf Session("usuario") Is Nothing Then
            Ingreso.s_ingresar(1)
        End If
        MyBase.OnPreInit(e)
    End Sub

    ''' <summary>Mono's writer indents inside a textarea too, which would add tabs to the text on every postback: this one writes no indentation.</summary>
    Protected Overrides Function CreateHtmlTextWriter(ByVal p_wrt As IO.TextWriter) As HtmlTextWriter
        Return New EscritorSinSangria(p_wrt)
    End Function

    Private Class EscritorSinSangria : Inherits HtmlTextWriter
        Public Sub New(ByVal p_wrt As IO.TextWriter)
            MyBase.New(p_wrt)
        End Sub
        Protected Overrides Sub OutputTabs()
        End Sub
    End Class
End Class

Public MustInherit Class FormularioDocumento : Inherits FormularioASPX
    ''' <summary>What the page does once the document being created has been saved under p_int_idDocumento.</summary>
    Public MustOverride Sub s_accionesAlCrearDocumento(ByVal p_int_accion As Integer, ByVal p_int_idDocumento As Integer, ByVal p_obj_datos As Object)
End Class

Public Class Serializador
    Public Function f_bol_desSerializar(ByVal p_str_ruta As String) As Object
        Using l_fst As New IO.FileStream(p_str_ruta, IO.FileMode.Open, IO.FileAccess.Read)
            Return New Runtime.Serialization.Formatters.Binary.BinaryFormatter().Deserialize(l_fst)
        End Using
    End Function

    Public Sub s_serializar(ByVal p_str_ruta As String, ByVal p_obj As Object)
        IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(p_str_ruta))
        Using l_fst As New IO.FileStream(p_str_ruta, IO.FileMode.Create)
            Call New Runtime.Serialization.Formatters.Binary.BinaryFormatter().Serialize(l_fst, p_obj)
        End Using
    End Sub
End Class
End Namespace
