Imports Xunit

<Collection("sitio")>
Public Class PruebasSitio
    Private ReadOnly m_sitio As Sitio
    Public Sub New(ByVal p_sitio As Sitio)
        m_sitio = p_sitio
    End Sub

    <Fact>
    Public Sub LaPaginaDelEquipoSeSirveConSusAtributos()
        Dim l_nav As New Navegador(m_sitio)
        Dim l_texto = Navegador.Texto(l_nav.Abrir("/forms/equ/equipo_atributos.aspx?id=1"))
        Assert.Contains("Bomba de agua", l_texto)
        Assert.Contains("Datos generales", l_texto)
    End Sub
End Class
