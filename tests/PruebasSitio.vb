Imports System.Text.RegularExpressions
Imports Xunit

''' <summary>
''' Tests in the "sitio" collection share one Sitio, so the site starts only once for them and they
''' do not run in parallel with one another.
''' </summary>
<Collection("sitio")>
Public Class PruebasSitio
    Private ReadOnly m_sitio As Sitio
    Public Sub New(ByVal p_sitio As Sitio)
        m_sitio = p_sitio
    End Sub

    <Fact>
    Public Sub LaPaginaDelEquipoSeSirveConSusAtributos()
        Dim l_nav As New Navegador(m_sitio)
        ' Abrir already fails unless the status is OK, and Texto strips tags, scripts and hidden
        ' fields, so these checks match only visible text.
        Dim l_texto = Navegador.Texto(l_nav.Abrir("/forms/equ/equipo_atributos.aspx?id=1"))
        Assert.Contains("Bomba de agua", l_texto)
        Assert.Contains("Datos generales", l_texto)
    End Sub

    <Fact>
    Public Sub LosScriptsQueNombranLasPaginasSeSirven()
        Dim l_nav As New Navegador(m_sitio)
        Dim l_cliente As New Net.Http.HttpClient
        For Each l_ruta In {"/forms/equ/equipo_atributos.aspx?id=1", "/forms/doc/doc_documento_ot.aspx?id=1", "/forms/gen/buscar.aspx"}
            ' Each src is HTML-decoded and then resolved against the page's own URL, so
            ' "../../js/a.js" on /forms/equ/ becomes /js/a.js.
            Dim l_scripts = Regex.Matches(l_nav.Abrir(l_ruta), "<script[^>]*\ssrc=""([^""]+)""").Select(Function(m) New Uri(New Uri(m_sitio.Url & l_ruta), Net.WebUtility.HtmlDecode(m.Groups(1).Value))).ToArray
            Assert.Contains(l_scripts, Function(u) u.AbsolutePath = "/js/Interfaz/general.js")
            For Each l_uri In l_scripts
                ' The script's URI is the failure message, so a failing test names the script that
                ' did not load.
                Assert.True(l_cliente.GetAsync(l_uri).Result.IsSuccessStatusCode, l_uri.ToString)
            Next
        Next
    End Sub
End Class
