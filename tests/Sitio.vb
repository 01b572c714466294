Imports System.Net
Imports System.Net.Http
Imports System.Text.RegularExpressions
Imports Xunit

''' <summary>Starts the site with start.sh on a free loopback port over a new database, and stops it at the end.</summary>
Public Class Sitio : Implements IDisposable
    Public ReadOnly Raiz As String
    Public ReadOnly Url As String
    Private ReadOnly m_proceso As Process

    Public Sub New()
        Raiz = AppContext.BaseDirectory
        Do Until IO.File.Exists(IO.Path.Combine(Raiz, "start.sh"))
            Raiz = IO.Path.GetDirectoryName(Raiz)
        Loop
        IO.File.Delete(IO.Path.Combine(Raiz, "src", "App_Data", "samm.db"))
        Dim l_tcp As New Sockets.TcpListener(IPAddress.Loopback, 0)
        l_tcp.Start()
        Dim l_puerto As Integer = CType(l_tcp.LocalEndpoint, IPEndPoint).Port Mod 20000 + 20000
        l_tcp.Stop()
        Url = "http://127.0.0.1:" & l_puerto
        m_proceso = Process.Start(New ProcessStartInfo("bash", "start.sh " & l_puerto) With {.WorkingDirectory = Raiz, .RedirectStandardOutput = True})
        Dim l_cliente As New HttpClient
        For l_int As Integer = 1 To 240
            Try
                If l_cliente.GetAsync(Url & "/forms/gen/buscar.aspx").Result.StatusCode = HttpStatusCode.OK Then Exit Sub
            Catch
            End Try
            Threading.Thread.Sleep(500)
        Next
        m_proceso.Kill(True)
        Throw New Exception("El sitio no respondió en " & Url)
    End Sub

    ''' <summary>The first value that the SQL selects from the site's database.</summary>
    Public Function Consultar(ByVal p_sql As String) As Object
        Using l_cnx As New Microsoft.Data.Sqlite.SqliteConnection("Data Source=" & IO.Path.Combine(Raiz, "src", "App_Data", "samm.db"))
            l_cnx.Open()
            Dim l_cmd = l_cnx.CreateCommand()
            l_cmd.CommandText = p_sql
            Return l_cmd.ExecuteScalar()
        End Using
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        m_proceso.Kill(True)
        m_proceso.WaitForExit()
    End Sub
End Class

<CollectionDefinition("sitio")>
Public Class ColeccionSitio : Implements ICollectionFixture(Of Sitio)
End Class

''' <summary>A browser without script: GET, then postbacks that send the form's fields as the page holds them.</summary>
Public Class Navegador
    Private ReadOnly m_cliente As HttpClient
    Private ReadOnly m_sitio As Sitio
    Public Html As String
    Private m_url As Uri

    Public Sub New(ByVal p_sitio As Sitio)
        m_sitio = p_sitio
        m_cliente = New HttpClient(New HttpClientHandler With {.CookieContainer = New CookieContainer})
    End Sub

    Public Function Abrir(ByVal p_ruta As String) As String
        m_url = New Uri(m_sitio.Url & p_ruta)
        Return Leer(m_cliente.GetAsync(m_url).Result)
    End Function

    Private Function Leer(ByVal p_rsp As HttpResponseMessage) As String
        Html = p_rsp.Content.ReadAsStringAsync().Result
        Assert.True(p_rsp.StatusCode = HttpStatusCode.OK, Texto(Html))
        Return Html
    End Function

    ''' <summary>The form's fields: inputs with their values (checkboxes when ticked), selects with the chosen option, textareas.</summary>
    Public Function Campos() As Dictionary(Of String, String)
        Dim l_dic As New Dictionary(Of String, String)
        For Each l_m As Match In Regex.Matches(Html, "<input\b[^>]*>")
            Dim l_tipo = Atributo(l_m.Value, "type"), l_nombre = Atributo(l_m.Value, "name")
            If l_nombre Is Nothing OrElse l_m.Value.Contains("disabled=") OrElse l_tipo = "image" OrElse l_tipo = "submit" OrElse ((l_tipo = "checkbox" OrElse l_tipo = "radio") AndAlso Not l_m.Value.Contains("checked=""checked""")) Then Continue For
            l_dic(l_nombre) = If(Atributo(l_m.Value, "value"), If(l_tipo = "checkbox", "on", ""))
        Next
        For Each l_m As Match In Regex.Matches(Html, "<select\b[^>]*>(.*?)</select>", RegexOptions.Singleline)
            Dim l_opciones = Regex.Matches(l_m.Groups(1).Value, "<option\b[^>]*>")
            Dim l_elegida = l_opciones.FirstOrDefault(Function(o) o.Value.Contains("selected"))
            If l_elegida Is Nothing AndAlso l_opciones.Count > 0 Then l_elegida = l_opciones(0)
            If Atributo(l_m.Value, "name") IsNot Nothing AndAlso Not l_m.Value.Substring(0, l_m.Value.IndexOf(">")).Contains("disabled") Then l_dic(Atributo(l_m.Value, "name")) = If(l_elegida Is Nothing, "", Atributo(l_elegida.Value, "value"))
        Next
        For Each l_m As Match In Regex.Matches(Html, "<textarea\b[^>]*>(.*?)</textarea>", RegexOptions.Singleline)
            l_dic(Atributo(l_m.Value, "name")) = WebUtility.HtmlDecode(l_m.Groups(1).Value.TrimStart(vbCr, vbLf))
        Next
        Return l_dic
    End Function

    ''' <summary>Posts the form back with the given changes (Nothing removes a field), as the control named in p_objetivo.</summary>
    Public Function Enviar(ByVal p_objetivo As String, ParamArray p_cambios() As String) As String
        Dim l_contenido As New FormUrlEncodedContent(Formulario(p_objetivo, p_cambios))
        Return Leer(m_cliente.PostAsync(m_url, l_contenido).Result)
    End Function

    Private Function Formulario(ByVal p_objetivo As String, ByVal p_cambios() As String) As Dictionary(Of String, String)
        Dim l_dic = Campos()
        l_dic("__EVENTTARGET") = p_objetivo
        For l_int As Integer = 0 To p_cambios.Length - 1 Step 2
            If p_cambios(l_int + 1) Is Nothing Then l_dic.Remove(p_cambios(l_int)) Else l_dic(p_cambios(l_int)) = p_cambios(l_int + 1)
        Next
        m_url = New Uri(m_url, WebUtility.HtmlDecode(Atributo(Regex.Match(Html, "<form\b[^>]*>").Value, "action")))
        Return l_dic
    End Function

    ''' <summary>
    ''' Clicks an image button as the ScriptManager does inside the update panel p_panel: a partial postback, whose
    ''' answer (returned; the page is left as it was) holds only the panels that it refreshes and the scripts.
    ''' </summary>
    Public Function PulsarParcial(ByVal p_panel As String, ByVal p_nombre As String, ParamArray p_cambios() As String) As String
        Dim l_dic = Formulario("", p_cambios.Concat({p_nombre & ".x", "1", p_nombre & ".y", "1", "ctl00$scm", p_panel & "|" & p_nombre, "__ASYNCPOST", "true"}).ToArray)
        Dim l_msj As New HttpRequestMessage(HttpMethod.Post, m_url) With {.Content = New FormUrlEncodedContent(l_dic)}
        l_msj.Headers.Add("X-MicrosoftAjax", "Delta=true")
        Return WebUtility.HtmlDecode(m_cliente.SendAsync(l_msj).Result.Content.ReadAsStringAsync().Result)
    End Function

    ''' <summary>Clicks an image button: its name.x and name.y go with the form.</summary>
    Public Function Pulsar(ByVal p_nombre As String, ParamArray p_cambios() As String) As String
        Return Enviar("", p_cambios.Concat({p_nombre & ".x", "1", p_nombre & ".y", "1"}).ToArray)
    End Function

    ''' <summary>The name of the first field whose name ends with the given end.</summary>
    Public Function Nombre(ByVal p_fin As String) As String
        Dim l_m = Regex.Match(Html, "name=""([^""]*" & Regex.Escape(p_fin) & ")""")
        Assert.True(l_m.Success, "No hay campo " & p_fin)
        Return l_m.Groups(1).Value
    End Function

    ''' <summary>The element whose id ends with the given end, whole (to its first closing tag).</summary>
    Public Function Elemento(ByVal p_fin As String) As String
        Return Regex.Match(Html, "<(\w+)[^>]*id=""[^""]*" & Regex.Escape(p_fin) & """[^>]*>(.*?</\1>)?", RegexOptions.Singleline).Value
    End Function

    ''' <summary>The name prefix of the grid row whose title (lbl_tituloSeccion) is the given text, e.g. "ctl00$cph$atr$grvDatos$ctl02$".</summary>
    Public Function Fila(ByVal p_titulo As String) As String
        Dim l_m = Regex.Match(Html, "id=""(\w+)_lbl_tituloSeccion""[^>]*>(&nbsp;)*" & Regex.Escape(p_titulo) & "<")
        Assert.True(l_m.Success, "No hay fila " & p_titulo)
        Return l_m.Groups(1).Value.Replace("_", "$") & "$"
    End Function

    Public Shared Function Atributo(ByVal p_etiqueta As String, ByVal p_nombre As String) As String
        Dim l_m = Regex.Match(p_etiqueta, "\s" & p_nombre & "=""([^""]*)""")
        Return If(l_m.Success, WebUtility.HtmlDecode(l_m.Groups(1).Value), Nothing)
    End Function

    ''' <summary>The page's text without tags, scripts and hidden fields.</summary>
    Public Shared Function Texto(ByVal p_html As String) As String
        Return WebUtility.HtmlDecode(Regex.Replace(Regex.Replace(p_html, "<script.*?</script>|<style.*?</style>|<[^>]+>", " ", RegexOptions.Singleline), "\s+", " "))
    End Function
End Class
