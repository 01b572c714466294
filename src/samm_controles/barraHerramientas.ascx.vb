' Builds a toolbar of image buttons with text links under them, plus separators, into the first
' row of an HTML table. The commands come from functionality rows keyed on the current page's file
' name. Whether each command is usable depends on the current role's permissions, the
' page-supplied hide and show lists, and a disable-all flag, all kept in ViewState so they survive
' postbacks. Postback-style buttons bubble the command name "Boton" up to OnBubbleEvent, which
' re-raises it as AccionBarra; URL-style entries navigate or open windows through client script
' instead. The host page starts binding through s_enlazar or s_enlazarLimpiar, and a call made
' before this control's Load is deferred to Page_Load.
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.IO
Imports samm_web.web
Imports capaDatos.samm_datos
Imports samm_logica.Miscelanea

Namespace samm_controles
''' <summary>
''' Buttons exist only after s_enlazar or s_enlazarLimpiar runs in the current request, because the
''' toolbar row starts empty and Load rebuilds it only when a deferred bind was requested.
''' </summary>
Public Class controles_barraHerramientas
    Inherits System.Web.UI.UserControl

    ''' <summary>
    ''' Every button and separator cell is appended to Rows(0), so the markup must declare at least
    ''' one row. An empty Rows(0).Controls is how s_enlazarLimpiar tells that the toolbar has not
    ''' been built yet in this request.
    ''' </summary>
    Protected WithEvents tblBotones As HtmlTable
    ''' <summary>
    ''' Shown and bound through s_enlazarEstados only when a_int_idDocumento is above zero;
    ''' otherwise it is hidden.
    ''' </summary>
    Protected WithEvents doc_estado As Global.samm_componentes.controles_doc_doc_estados

    Protected ReadOnly Property Profile() As System.Web.Profile.DefaultProfile
        Get
            Return CType(Context.Profile, System.Web.Profile.DefaultProfile)
        End Get
    End Property
    Protected ReadOnly Property ApplicationInstance() As System.Web.HttpApplication
        Get
            Return Context.ApplicationInstance
        End Get
    End Property


    ''' <summary>
    ''' Pipe-separated entries of the form "command,query", for example
    ''' "archivos,id=5|gen_fact,x=1". Only the text between the first and second comma of an entry
    ''' is used as its query.
    ''' </summary>
    Public Property a_str_parametrosLink() As String
        Get
            Return ViewState("a_str_parametrosLinkBarra")
        End Get
        Set(ByVal value As String)
            ViewState("a_str_parametrosLinkBarra") = value
        End Set
    End Property

    ''' <summary>
    ''' Comma-separated command names that f_bol_mostrarControl turns off even when the role allows
    ''' them. This list is checked before the show list, so a name in both lists ends up off.
    ''' </summary>
    Public Property a_str_ocultarBotonBarra() As String
        Get
            Return ViewState("a_str_ocultarBotonBarra")
        End Get
        Set(ByVal value As String)
            ViewState("a_str_ocultarBotonBarra") = value
        End Set
    End Property

    ''' <summary>
    ''' Comma-separated command names forced on for buttons the role allows, overriding the
    ''' disable-all state. This list cannot turn on a button created with p_bol_enable False,
    ''' because f_bol_mostrarControl returns False first in that case.
    ''' </summary>
    Public Property a_str_mostrarBotonBarra() As String
        Get
            Return ViewState("a_str_mostrarBotonBarra")
        End Get
        Set(ByVal value As String)
            ViewState("a_str_mostrarBotonBarra") = value
        End Set
    End Property

    ''' <summary>
    ''' Requested disable-all state. When it was never set, the ViewState lookup yields Nothing,
    ''' which converts to False.
    ''' </summary>
    Public Property a_bln_inhabilitarTodos() As Boolean
        Get
            Return ViewState("a_bln_inhabilitarTodos")
        End Get
        Set(ByVal value As Boolean)
            ViewState("a_bln_inhabilitarTodos") = value
        End Set
    End Property

    ''' <summary>
    ''' Reads as 0 when never set. The firmar and descargar_pdf scripts embed this id, and the
    ''' tooltip lookup and the document status control run only when it is above zero.
    ''' </summary>
    Public Property a_int_idDocumento() As Integer
        Get
            Return ViewState("a_int_idDocumento")
        End Get
        Set(value As Integer)
            ViewState("a_int_idDocumento") = value
        End Set
    End Property

    ''' <summary>
    ''' The disable-all state the current buttons were built with. s_enlazarLimpiar compares it with
    ''' a_bln_inhabilitarTodos to decide on a rebuild, and f_bol_mostrarControl uses it as the
    ''' default for enabled buttons.
    ''' </summary>
    Private Property m_bol_inhabilitarBotones() As Boolean
        Get
            Return ViewState("m_bol_inhabilitarBotones")
        End Get
        Set(ByVal value As Boolean)
            ViewState("m_bol_inhabilitarBotones") = value
        End Set
    End Property

    ''' <summary>
    ''' Stored in ViewState, so on a postback it is already True from an earlier request once view
    ''' state is loaded. That lets s_enlazar(False) bind at once instead of deferring to Load.
    ''' </summary>
    Private Property m_bol_yaPasoXload() As Boolean
        Get
            Return ViewState("m_bol_yaPasoXload")
        End Get
        Set(ByVal value As Boolean)
            ViewState("m_bol_yaPasoXload") = value
        End Set
    End Property

    ''' <summary>
    ''' The arguments are the CommandEventArgs of the clicked control. CommandArgument is
    ''' "command|nombreControl" for buttons without a URL, and just the command for URL-bound image
    ''' buttons.
    ''' </summary>
    Public Event AccionBarra As EventHandler

    ''' <summary>
    ''' Only commands named "Boton" are consumed. Returning True stops the event from bubbling
    ''' further up to the page; any other event returns False and keeps bubbling.
    ''' </summary>
    Protected Overrides Function OnBubbleEvent(ByVal source As Object, ByVal e As EventArgs) As Boolean
        Dim existeEvento As Boolean = False
        If TypeOf e Is CommandEventArgs Then
            Dim ce As CommandEventArgs = e
            Dim strComando As String = ce.CommandName
            Select Case strComando
                Case "Boton"
                    Me.OnAccionBarra(ce)
                    existeEvento = True
            End Select
        End If
        Return existeEvento
    End Function

    ''' <summary>
    ''' Overridable hook that a derived control can use to act before AccionBarra is raised; the
    ''' arguments are passed on unchanged.
    ''' </summary>
    Protected Overridable Sub OnAccionBarra(ByVal e As EventArgs)
        Dim ce As CommandEventArgs
        If TypeOf e Is CommandEventArgs Then ce = e
        RaiseEvent AccionBarra(Me, e)
    End Sub

    ''' <summary>
    ''' A plain field rather than ViewState, so it is False at the start of every request.
    ''' s_enlazar(False) sets it when called before this control's Load, so that Page_Load performs
    ''' the bind.
    ''' </summary>
    Dim m_bln_enlazarPostback As Boolean = False
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        m_bol_yaPasoXload = True
        If m_bln_enlazarPostback Then
            s_enlazarLimpiar()
        End If
    End Sub

    ''' <summary>
    ''' When the row is empty, it builds the toolbar. The first GET starts with everything disabled,
    ''' and postbacks take the requested flag. When the row is already built, it rebuilds only if
    ''' the flag changed. For example, built with False, then a_bln_inhabilitarTodos set to True,
    ''' leads to a clear and a reload.
    ''' </summary>
    Public Sub s_enlazarLimpiar()
        If tblBotones.Rows(0).Controls.Count = 0 Then
            If Not IsPostBack Then
                ' On the first request every enabled button that is not in a_str_mostrarBotonBarra
                ' comes out off, through f_bol_mostrarControl.
                m_bol_inhabilitarBotones = True
            Else
                m_bol_inhabilitarBotones = a_bln_inhabilitarTodos
            End If

            s_cargarBotonesDesdeBD()
            s_cargarEstadosDocumentos()
        ElseIf m_bol_inhabilitarBotones <> a_bln_inhabilitarTodos Then
            ' The row is cleared before reloading so the rebuilt cells do not sit beside the old
            ' ones with repeated control IDs.
            tblBotones.Rows(0).Controls.Clear()
            m_bol_inhabilitarBotones = a_bln_inhabilitarTodos
            s_cargarBotonesDesdeBD()
            s_cargarEstadosDocumentos()
        End If

    End Sub

    ''' <summary>
    ''' True forces a full rebuild with the current flag and cancels any pending deferred bind.
    ''' False goes through s_enlazarLimpiar, now if Load has already run, otherwise from Page_Load.
    ''' </summary>
    Public Sub s_enlazar(Optional ByVal p_bln_enlazar As Boolean = True)
        If p_bln_enlazar Then
            tblBotones.Rows(0).Controls.Clear()
            m_bol_inhabilitarBotones = a_bln_inhabilitarTodos

            s_cargarBotonesDesdeBD()
            s_cargarEstadosDocumentos()
            m_bln_enlazarPostback = False
        Else
            If m_bol_yaPasoXload Then
                s_enlazarLimpiar()
            Else
                m_bln_enlazarPostback = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Builds a quoted list for an IN filter from the command names in a_str_parametrosLink that
    ''' start with "gen". It starts with "''" so the list is never empty. For example,
    ''' "gen_a,x=1|archivos,id=2|gen_b,y=3" gives "'','gen_a','gen_b'".
    ''' </summary>
    Public Function f_str_comandosEnlazados() As String
        Dim p_str_commandos As String = "''"
        If a_str_parametrosLink <> "" Then
            For Each comando As String In a_str_parametrosLink.Split("|")
                If Left(comando, 3) = "gen" Then
                    p_str_commandos &= ",'" & comando.Split(",")(0) & "'"
                End If
            Next comando
        End If
        Return p_str_commandos
    End Function

    ''' <summary>
    ''' Works in two lookups. The first finds the toolbar functionality row whose nombreControl is
    ''' the page name without ".aspx"; that split ignores case. The second loads that row's child
    ''' buttons and separators sorted by "orden". When no toolbar row matches, nothing is added.
    ''' </summary>
    Private Sub s_cargarBotonesDesdeBD()
        ' Last segment of the page's path, without the query string.
        Dim p_str_nombreControl As String = Request.FilePath.Split("/")(Request.FilePath.Split("/").Length - 1)
        ' The empresa page shares the functionality rows registered under gen_empresa.
        If p_str_nombreControl = "empresa.aspx" Then p_str_nombreControl = "gen_empresa.aspx"
        Dim p_int_idFuncionalidad As Integer
        Dim dtt_botones As DataTable = gui_funcionalidad.f_dttgui_funcionalidades("id_tipofuncionalidad=" & samm_logica.enu_tipoFuncionalidad.ComandoBarraHerramientasEnScript & " and nombreControl='" & Split(p_str_nombreControl, ".aspx", , vbTextCompare)(0).Replace("'", "''") & "'", "", "", "")


        If (dtt_botones.Rows.Count > 0) Then
            ' Only the first matching toolbar row's id is used as the parent for the button query.
            p_int_idFuncionalidad = CType(dtt_botones.Rows(0)("id"), Integer)
            'cargarlos de la base de datos con el perfil
            dtt_botones = gui_funcionalidad.f_dttgui_funcionalidades("(id_tipofuncionalidad=" & samm_logica.enu_tipoFuncionalidad.ComandoEncabezadoEnScript & " or id_tipofuncionalidad=" & samm_logica.enu_tipoFuncionalidad.SeparadorEnBarraHerramientas & ") and id_funcionalidad=" & p_int_idFuncionalidad, "orden", "", "")
            ' On doc_documento_ pages, "gen" commands survive only if the page listed them in
            ' a_str_parametrosLink; all other commands are kept. For example, with only gen_a
            ' linked, gen_b is dropped while guardar stays.
            If (Split(p_str_nombreControl, ".aspx", , vbTextCompare)(0).Contains("doc_documento_")) Then
                Dim view As DataView = New DataView(dtt_botones, "nombreComando not like 'gen%' or nombreComando in (" & f_str_comandosEnlazados() & ")", "", DataViewRowState.CurrentRows)
                dtt_botones = view.ToTable
            End If
            ' Role 1 gets every button created as enabled, with no permission lookup; separators
            ' are drawn for every separator row.
            If CDbl(f_str_rolActual()) = 1 Then
                For Each dr As DataRow In dtt_botones.Rows
                    If dr("id_tipofuncionalidad") = samm_logica.enu_tipoFuncionalidad.ComandoEncabezadoEnScript Then
                        'crear un boton
                        s_crearUnBoton(CType(dr("funcionalidad"), String), CType(dr("urlImagen"), String), CType(dr("nombreComando"), String), CType(dr("url"), String), CType(dr("targetUrl"), String), CType(dr("nombreControl"), String), CType(dr("urlformulario"), String), True, dr("funcionalidad_codigo"))
                    ElseIf dr("id_tipofuncionalidad") = samm_logica.enu_tipoFuncionalidad.SeparadorEnBarraHerramientas Then
                        Call s_crearSeparador(CType(dr("funcionalidad"), String))
                    End If
                Next
            Else
                Dim blnEncontroPermiso As Boolean = False
                Dim blnPaso As Boolean = False
                ' For other roles, a button is enabled only when its id equals some permission
                ' row's id_funcionalidad. Otherwise it is created with p_bol_enable False, which
                ' f_bol_mostrarControl always turns off.
                Dim dtt_botones_componente As DataTable = New samm_logica.Seguridad().f_dtt_permisosBarraHerramientas(f_str_rolActual(), p_int_idFuncionalidad)
                For Each dr As DataRow In dtt_botones.Rows
                    ' blnPaso records that the previous row produced a separator; a separator row
                    ' is drawn when the row before it did not produce one.
                    If dr("id_tipofuncionalidad") = samm_logica.enu_tipoFuncionalidad.SeparadorEnBarraHerramientas And Not blnPaso Then
                        Call s_crearSeparador(CType(dr("funcionalidad"), String))
                        blnPaso = True
                    Else
                        blnPaso = False
                        For Each drPermiso As DataRow In dtt_botones_componente.Rows
                            If dr("id") = drPermiso("id_funcionalidad") Then
                                s_crearUnBoton(CType(dr("funcionalidad"), String), CType(dr("urlImagen"), String), CType(dr("nombreComando"), String), CType(dr("url"), String), CType(dr("targetUrl"), String), CType(dr("nombreControl"), String), CType(dr("urlformulario"), String), True, dr("funcionalidad_codigo"))
                                blnEncontroPermiso = True
                                Exit For
                            End If
                        Next
                        'si despues del for no encontró permiso para este botón, lo crea deshabilitado
                        If Not blnEncontroPermiso Then
                            ' Uses the overload without a report code, so no report lookup is made
                            ' for a denied button.
                            s_crearUnBoton(CType(dr("funcionalidad"), String), CType(dr("urlImagen"), String), CType(dr("nombreComando"), String), CType(dr("url"), String), CType(dr("targetUrl"), String), CType(dr("nombreControl"), String), CType(dr("urlformulario"), String), False)
                        End If
                        blnEncontroPermiso = False
                    End If
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Passes an empty report code, so intIdReporte stays 0 and firmar keeps its normal postback.
    ''' </summary>
    Private Sub s_crearUnBoton(ByVal p_str_texto As String, ByVal p_str_urlImagen As String, ByVal p_str_commando As String, ByVal p_str_urlPagina As String, ByVal p_str_target As String, ByVal p_str_nombreControl As String, ByVal p_str_urlFormulario As String, ByVal p_bol_enable As Boolean)
        s_crearUnBoton(p_str_texto, p_str_urlImagen, p_str_commando, p_str_urlPagina, p_str_target, p_str_nombreControl, p_str_urlFormulario, p_bol_enable, "")
    End Sub

    ''' <summary>
    ''' Each entry becomes a small table, with the image in the first row and the text in the
    ''' second, inside a new cell of the toolbar row. With no page URL, an ImageButton and a
    ''' LinkButton post back and raise AccionBarra. With a URL, the ImageButton runs client script
    ''' ending in "return false" and the text is a HyperLink.
    ''' </summary>
    Private Sub s_crearUnBoton(ByVal p_str_texto As String, ByVal p_str_urlImagen As String, ByVal p_str_commando As String, ByVal p_str_urlPagina As String, ByVal p_str_target As String, ByVal p_str_nombreControl As String, ByVal p_str_urlFormulario As String, ByVal p_bol_enable As Boolean, ByVal p_str_RDLC As String)
        ' When f_bln_ocultarBotones is True, disallowed controls are hidden (Visible False);
        ' otherwise they stay visible but disabled.
        Dim bloquearBotones As Boolean = f_bln_ocultarBotones()
        Dim mostrarControl As Boolean = True

        Dim boton As Control
        Dim lnk As HyperLink
        Dim lnkBoton As LinkButton
        Dim obj_tabl As HtmlTable = New HtmlTable()
        Dim intIdReporte As Integer = 0
        ' The report id is looked up only when a report code was passed; only the firmar command
        ' uses it.
        If Not p_str_RDLC.Equals("") Then
            intIdReporte = reportes.samm_logica.RFI.f_int_idReporteXRDL(p_str_RDLC, f_str_empresaActual("rep_reporte"))
        End If
        obj_tabl.CellPadding = 0
        obj_tabl.CellSpacing = 0
        obj_tabl.Attributes("class") = "lnk_barraHerramientas"

        Dim row_img As HtmlTableRow = New HtmlTableRow
        Dim row_txt As HtmlTableRow = New HtmlTableRow

        Dim cel_img As HtmlTableCell = New HtmlTableCell
        Dim cel_txt As HtmlTableCell = New HtmlTableCell

        ' The page name without ".aspx". This split is case-sensitive, unlike the one in
        ' s_cargarBotonesDesdeBD.
        Dim nombrePagina = Split(Request.FilePath.Split("/")(Request.FilePath.Split("/").Length - 1), ".aspx")(0)

        mostrarControl = f_bol_mostrarControl(p_bol_enable, p_str_commando)

        Dim cel_row1 As New HtmlTableCell
        If p_str_urlPagina = "" Then
            boton = New controles.BotonImagen
            With CType(boton, ImageButton)
                .CausesValidation = False
                .ID = "imb_" & p_str_commando
                .CommandName = "Boton"
                .CommandArgument = p_str_commando & "|" & p_str_nombreControl
                .ToolTip = p_str_texto
                If bloquearBotones Then
                    .Visible = p_bol_enable And mostrarControl
                    If .Visible Then
                        .CssClass = "imb"
                    Else
                        .CssClass = ""
                    End If

                Else
                    .Enabled = p_bol_enable And mostrarControl
                    If .Enabled Then
                        .CssClass = "imb"
                    Else
                        .CssClass = ""
                    End If

                End If
                .ImageUrl = "~/images/botones/" & p_str_urlImagen
                ' When firmar has a report, it opens the signing popup and cancels the postback;
                ' without a report id the button posts back like the others.
                If p_str_commando = "firmar" And intIdReporte > 0 Then
                    .OnClientClick = "javascript: popup_ventanaNuevo('" & nombrePagina & "','firma',null,null,'&qry=r=" & intIdReporte & "|id=" & a_int_idDocumento & "|acep=1');return false;"
                End If
                ' Visibility here overrides the earlier decision. The button is shown when an
                ' active report category matches the document's subtype code and hidden when none
                ' does. If the document is not found, idReporte stays 0 and visibility is left as
                ' it was. The script has no "return false", so the postback still follows.
                If p_str_commando = "descargar_pdf" Then
                    Dim dtt_configRep As DataTable
                    dtt_configRep = capaDatos.samm_datos.doc_documento.f_dttdoc_documentos("id = '" & a_int_idDocumento & "'", "", "", f_str_empresaActual())
                    Dim idReporte As Integer
                    If dtt_configRep.Rows.Count > 0 Then
                        Dim doc_subtipoDocumento_subtipoDocumento_codigo = dtt_configRep.Rows(0).Item("doc_subtipoDocumento_subtipoDocumento_codigo").ToString()
                        Dim dtt_categoriaRep As DataTable
                        dtt_categoriaRep = capaDatos.samm_datos.rep_reporte_categoria.f_dttrep_reporte_categorias("reporte_categoria ='" & doc_subtipoDocumento_subtipoDocumento_codigo & "' and active = 1", "", "", f_str_empresaActual())
                        If dtt_categoriaRep.Rows.Count > 0 Then
                            idReporte = dtt_categoriaRep.Rows(0).Item("id").ToString()
                            .Visible = True
                        Else
                            .Visible = False
                        End If
                    End If
                    .OnClientClick = "javascript:window.open('../../forms/rep/exportarReporte.aspx?r=" & idReporte & "&acep=1&t=doc_documento_salida&key=rfi&id=" & a_int_idDocumento & "&exportPDF=1','_blank')"
                End If
                cel_row1.Controls.Add(boton)
            End With


            row_img.Cells.Add(cel_row1)
            obj_tabl.Rows.Add(row_img)

            ' Carries the same command name and argument as the image button, so clicking either
            ' one raises AccionBarra with identical arguments.
            lnkBoton = New LinkButton
            With lnkBoton
                .CssClass = "lnk_barraHerramientas"
                .CausesValidation = False
                .ID = "lnk_" & p_str_commando
                .CommandName = "Boton"
                .CommandArgument = p_str_commando & "|" & p_str_nombreControl
                .Text = p_str_texto
                If bloquearBotones Then
                    .Visible = p_bol_enable And mostrarControl
                Else
                    .Enabled = p_bol_enable And mostrarControl
                End If

                If p_str_commando = "firmar" And intIdReporte > 0 Then
                    .OnClientClick = "javascript: popup_ventanaNuevo('" & nombrePagina & "','firma',null,null,'&qry=r=" & intIdReporte & "|id=" & a_int_idDocumento & "|acep=1');return false;"
                End If
                ' Repeats both database queries of the image button so the text link gets the same
                ' visibility and export script.
                If p_str_commando = "descargar_pdf" Then
                    Dim dtt_configRep As DataTable
                    dtt_configRep = capaDatos.samm_datos.doc_documento.f_dttdoc_documentos("id = '" & a_int_idDocumento & "'", "", "", f_str_empresaActual())
                    Dim idReporte As Integer
                    If dtt_configRep.Rows.Count > 0 Then
                        Dim doc_subtipoDocumento_subtipoDocumento_codigo = dtt_configRep.Rows(0).Item("doc_subtipoDocumento_subtipoDocumento_codigo").ToString()
                        Dim dtt_categoriaRep As DataTable
                        dtt_categoriaRep = capaDatos.samm_datos.rep_reporte_categoria.f_dttrep_reporte_categorias("reporte_categoria ='" & doc_subtipoDocumento_subtipoDocumento_codigo & "' and active = 1", "", "", f_str_empresaActual())
                        If dtt_categoriaRep.Rows.Count > 0 Then
                            idReporte = dtt_categoriaRep.Rows(0).Item("id").ToString()
                            .Visible = True
                        Else
                            .Visible = False
                        End If
                    End If
                    .OnClientClick = "javascript:window.open('../../forms/rep/exportarReporte.aspx?r=" & idReporte & "&acep=1&t=doc_documento_salida&key=rfi&id=" & a_int_idDocumento & "&exportPDF=1','_blank')"
                End If
            End With

            cel_txt.Controls.Add(lnkBoton)
            row_txt.Cells.Add(cel_txt)
            obj_tabl.Rows.Add(row_txt)
            cel_img.Controls.Add(obj_tabl)
        Else
            ' For "gen" commands with a document, the tooltip lists the destination types the
            ' document can flow to; otherwise it is the button text.
            Dim str_toolTip As String = f_str_tiposDocumentosPermitidos(p_str_commando, p_str_texto)
            boton = New controles.BotonImagen()
            With CType(boton, ImageButton)
                .CausesValidation = False
                .ID = "imb_" & p_str_commando
                .CommandName = "Boton"
                .CommandArgument = p_str_commando
                .ToolTip = str_toolTip
                If bloquearBotones Then
                    .Visible = p_bol_enable And mostrarControl
                    If .Visible Then
                        .CssClass = "imb"
                    Else
                        .CssClass = ""
                    End If

                Else
                    .Enabled = p_bol_enable And mostrarControl
                    If .Enabled Then
                        .CssClass = "imb"
                    Else
                        .CssClass = ""
                    End If

                End If
                .ImageUrl = "~/images/botones/" & p_str_urlImagen
                ' With no form URL: atributosDocumento opens a fixed 400x600 window, "externo"
                ' opens the URL with the API token in a new window, and anything else navigates
                ' this window to "../.." plus URL plus query. With a form URL, popup_ventanaNuevo
                ' receives the merged parameters.
                If p_str_urlFormulario = "" Then
                    If p_str_commando = "atributosDocumento" Then
                        .OnClientClick = "javascript:window.open('" & p_str_urlPagina & f_str_parametro(p_str_commando, False) & "','','scrollbars=1,status=0,toolbar=0,resizable=1,menubar=0,width=400px,height=600px');return false;"
                    Else
                        If p_str_nombreControl = "externo" Then
                            .OnClientClick = "javascript:window.open('" & p_str_urlPagina & f_str_parametrosAuth() & "','_new');return false;"
                        Else
                            .OnClientClick = "document.location.href='../.." & p_str_urlPagina & f_str_parametro(p_str_commando, False) & "';return false;"
                        End If

                    End If
                Else
                    .OnClientClick = "popup_ventanaNuevo('" & p_str_urlFormulario & "','' ,'' ,'' ,'&" & f_str_parametrosUrlVentanaNuevo(p_str_commando, True, p_str_urlPagina) & "');return false;"
                End If
            End With

            cel_row1.Controls.Add(boton)
            row_img.Cells.Add(cel_row1)
            obj_tabl.Rows.Add(row_img)

            lnk = New HyperLink
            With CType(lnk, HyperLink)
                .ID = "lnk_" & p_str_commando
                .ToolTip = str_toolTip
                .CssClass = "lnk_barraHerramientas"
                ' The label gets a file count. If the URL query has "tiar=", the count is limited
                ' to those file types; for example "?a=1&tiar=3,4" filters "id_tipoArchivo in
                ' (3,4)". The literal "archivos" is passed, so the count always uses the
                ' "archivos" entry of a_str_parametrosLink.
                If p_str_commando.StartsWith("archivos") Then
                    If p_str_urlPagina.Split("?").Length > 1 Then
                        For Each str_parametros As String In p_str_urlPagina.Split("?")(1).Split("&")

                            If str_parametros.StartsWith("tiar=") Then
                                .Text = p_str_texto & " (" & f_str_contarArchivos("archivos", "id_tipoArchivo in (" & str_parametros.Replace("tiar=", "") & ")") & ")"
                                Exit For
                            End If
                        Next
                    End If
                    ' A fallback for URLs with no "tiar=" parameter, and also for a "tiar=" whose
                    ' filtered count made the text empty. In both cases the count is unfiltered.
                    If .Text = "" Then .Text = p_str_texto & " (" & f_str_contarArchivos("archivos") & ")"
                Else
                    .Text = p_str_texto

                End If


                If p_str_urlFormulario = "" Then
                    If p_str_commando = "atributosDocumento" Then
                        .NavigateUrl = "javascript:window.open('" & p_str_urlPagina & f_str_parametro(p_str_commando, False) & "','','scrollbars=1,status=0,toolbar=0,resizable=1,menubar=0,width=400px,height=600px');"
                    Else
                        If p_str_nombreControl = "externo" Then
                            .NavigateUrl = p_str_urlPagina & f_str_parametrosAuth()
                        Else
                            ' The text link prefixes the URL with f_str_sitioWeb(), while the
                            ' image button's script uses a relative "../.." prefix.
                            .NavigateUrl = f_str_sitioWeb() & p_str_urlPagina & f_str_parametro(p_str_commando, False)
                        End If

                    End If
                Else
                    .NavigateUrl = "javascript:popup_ventanaNuevo('" & p_str_urlFormulario & "','' ,'' ,'' ,'&" & f_str_parametrosUrlVentanaNuevo(p_str_commando, True, p_str_urlPagina) & "');"
                End If
                .Target = p_str_target
                If bloquearBotones Then
                    .Visible = p_bol_enable And mostrarControl
                Else
                    .Enabled = p_bol_enable And mostrarControl
                End If
            End With

            cel_txt.Controls.Add(lnk)
            row_txt.Cells.Add(cel_txt)
            obj_tabl.Rows.Add(row_txt)
            cel_img.Controls.Add(obj_tabl)
        End If

        ' Cells are appended in creation order, so the toolbar keeps the "orden" sequence of the
        ' query.
        tblBotones.Rows(0).Controls.Add(cel_img)

    End Sub

    ''' <summary>
    ''' Every command starting with "archivos" shares the "archivos" entry. The entry's query comes
    ''' without "?", followed by the URL's own query. For example, entry "archivos,id=7" and URL
    ''' "/f.aspx?tiar=2" give "id=7&amp;tiar=2".
    ''' </summary>
    Private Function f_str_parametrosUrlVentanaNuevo(ByVal p_str_commando As String, ByVal p_bol_popup As String, ByVal p_str_urlPagina As String) As String
        If p_str_commando.StartsWith("archivos") Then p_str_commando = "archivos"

        Dim p As String = f_str_parametro(p_str_commando, True)

        If p_str_urlPagina.Split("?").Length > 1 Then p = p & "&" & p_str_urlPagina.Split("?")(1)

        Return p
    End Function

    ''' <summary>
    ''' Sends the API token in the query string of the external URL. The session id stays on this site.
    ''' </summary>
    Private Function f_str_parametrosAuth() As String
        Return "?t=" & f_str_tokenAPI()
    End Function

    ''' <summary>
    ''' Produces a one-cell table spanning two rows, so it lines up with the two-row button tables.
    ''' The image ID is built from the functionality text.
    ''' </summary>
    Private Sub s_crearSeparador(ByVal p_str_funcionalidad As String)

        'crear en ambos casos el separador
        Dim obj_tab_separador As New HtmlTable
        Dim img_separador As Image
        Dim cel_separador As New HtmlTableCell
        obj_tab_separador.CellPadding = 0
        obj_tab_separador.CellSpacing = 0
        obj_tab_separador.Attributes("class") = "lnk_barraHerramientas"
        Dim row_sep As New HtmlTableRow
        Dim cel_sep As New HtmlTableCell

        img_separador = New Image
        With CType(img_separador, Image)
            .ID = "img_" & p_str_funcionalidad
            .ImageUrl = "~/images/iconos/separadorV.jpg"
        End With

        cel_sep.RowSpan = 2
        cel_sep.Controls.Add(img_separador)
        row_sep.Cells.Add(cel_sep)
        obj_tab_separador.Rows.Add(row_sep)
        cel_separador.Controls.Add(obj_tab_separador)
        tblBotones.Rows(0).Controls.Add(cel_separador)
    End Sub

    ''' <summary>
    ''' Returns the query of the first entry whose name equals the command exactly, with a leading
    ''' "?" unless the popup form is wanted. It returns "" when no entry matches; empty segments
    ''' from a trailing "|" are skipped. For example, "archivos,id=5" gives "?id=5".
    ''' </summary>
    Private Function f_str_parametro(ByVal p_str_nombreComando As String, ByVal p_bol_popup As Boolean) As String
        If a_str_parametrosLink <> "" Then
            For Each s_par As String In a_str_parametrosLink.Split("|")
                If s_par = "" Then Continue For
                If s_par.Split(",")(0) = p_str_nombreComando Then
                    If p_bol_popup Then
                        Return s_par.Split(",")(1)
                    Else
                        Return "?" & s_par.Split(",")(1)
                    End If

                End If
            Next
        End If
        Return ""
    End Function

    ''' <summary>
    ''' Decides in a fixed order. A button that is not enabled gives False; a name in the hide list
    ''' gives False; a name in the show list gives True; otherwise the result is the inverse of
    ''' m_bol_inhabilitarBotones. For example, with the show list "guardar" and disable-all True,
    ''' guardar gives True.
    ''' </summary>
    Private Function f_bol_mostrarControl(ByVal p_bol_enable As Boolean, ByVal p_str_nombreComando As String) As Boolean

        If p_bol_enable Then
            If a_str_ocultarBotonBarra <> "" Then
                For Each s_par As String In a_str_ocultarBotonBarra.Split(",")
                    If s_par = p_str_nombreComando Then
                        Return False
                    End If
                Next
            End If

            If a_str_mostrarBotonBarra <> "" Then
                For Each s_par As String In a_str_mostrarBotonBarra.Split(",")
                    If s_par = p_str_nombreComando Then
                        Return True
                    End If
                Next
            End If

            If m_bol_inhabilitarBotones Then  'Si fue true desde la carga de la pagina
                Return False
            Else
                Return True
            End If

        Else    'Si se encuentra deshabilitado el boton
            Return False
        End If

    End Function

    Private Sub s_cargarEstadosDocumentos()
        If a_int_idDocumento > 0 Then
            doc_estado.Visible = True
            doc_estado.a_int_idDocumento = Me.a_int_idDocumento
            doc_estado.s_enlazarEstados()
        Else
            doc_estado.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Takes the object id from the last "=" piece of the command's query, so "?id=15" points to
    ''' the folder archivos/&lt;page&gt;/15. With a filter, only files also registered in
    ''' gen_archivo under that filter are counted; without one, every file counts. When the folder
    ''' is missing, the count comes from database rows with a null archivoBinario.
    ''' </summary>
    Public Function f_str_contarArchivosCarpeta(ByVal str_commando As String, ByVal p_str_filtro As String) As Integer
        Dim files() As String = Nothing
        Dim intValorCarpeta As Integer = 0
        Dim p_str_nombreControl As String = Request.FilePath.Split("/")(Request.FilePath.Split("/").Length - 1)
        Dim param As String = f_str_parametro(str_commando, False)

        If Directory.Exists(Server.MapPath("../../archivos/" & p_str_nombreControl.Split(".")(0) & "/" & f_str_parametro(str_commando, False).Split("=")(f_str_parametro(str_commando, False).Split("=").Length - 1))) Then
            files = Directory.GetFiles(Server.MapPath("../../archivos/" & p_str_nombreControl.Split(".")(0) & "/" & param.Split("=")(f_str_parametro(str_commando, False).Split("=").Length - 1)))
            If Not String.IsNullOrEmpty(p_str_filtro) AndAlso files.Length > 0 Then
                Dim str_archivo As String
                Dim dtt_bd_archivos As DataTable = capaDatos.samm_datos.gen_archivo.f_dttgen_archivos("tabla='" & p_str_nombreControl.Split(".")(0).Replace("'", "''") & "' AND idObjeto= '" & param.Split("=")(f_str_parametro(str_commando, False).Split("=").Length - 1) & "' AND " & p_str_filtro, "1", "archivo", "01")
                For Each str_archivo In files
                    ' Only the file name part of each path is compared with the archivo column,
                    ' and each matching file adds one.
                    If dtt_bd_archivos.Select("archivo = '" & str_archivo.Split(Path.DirectorySeparatorChar)(str_archivo.Split(Path.DirectorySeparatorChar).Length - 1).Replace("'", "''") & "'").Length > 0 Then
                        intValorCarpeta = intValorCarpeta + 1
                    End If
                Next
            Else
                Return files.Length
            End If
        Else
            If param <> "" Then
                Dim dtt_bd_archivos As DataTable = capaDatos.samm_datos.gen_archivo.f_dttgen_archivos("idObjeto = " & f_str_parametro(str_commando, False).Split("=")(f_str_parametro(str_commando, False).Split("=").Length - 1) & " and tabla='" & p_str_nombreControl.Split(".")(0).Replace("'", "''") & "' and archivoBinario is null", "", "", f_str_empresaActual())
                'recupera los archivos de la base de datos
                intValorCarpeta = dtt_bd_archivos.Rows.Count
            End If
            ' Without a parameter for the command, no query is run and the count is 0.
            Return intValorCarpeta
        End If
        Return intValorCarpeta
    End Function

    ''' <summary>
    ''' Runs one count(id) query for the page and object id, adding " AND " plus the filter only
    ''' when a filter is given. The count is read from the first cell of the first row.
    ''' </summary>
    Public Function f_str_contarArchivosBD(ByVal str_commando As String, ByVal p_str_filtro As String) As Integer
        Dim dtt_bd_archivos As DataTable
        Dim intValorBD As Integer = 0
        Dim param As String = f_str_parametro(str_commando, False)
        Dim p_str_nombreControl As String = Request.FilePath.Split("/")(Request.FilePath.Split("/").Length - 1)

        dtt_bd_archivos = capaDatos.samm_datos.gen_archivo.f_dttgen_archivos("tabla='" & p_str_nombreControl.Split(".")(0).Replace("'", "''") & "' AND idObjeto= '" & param.Split("=")(f_str_parametro(str_commando, False).Split("=").Length - 1) & "'" & IIf(String.IsNullOrEmpty(p_str_filtro), String.Empty, " AND " & p_str_filtro), "1", "count(id)", "01")
        intValorBD = CType(dtt_bd_archivos.Rows(0).Item(0), Integer)

        Return intValorBD
    End Function

    Public Function f_str_determinarUbicacionArchivos() As String
        Dim p_str_valor As String = "" ' 1 para BD o 0 para carpeta
        Dim dtt_config As DataTable
        dtt_config = capaDatos.samm_datos.gen_config.f_dttgen_configes("modulo = 'general' AND config='archivosEnBD'", "eid", "id, config,valor", "01")
        ' Reads the first row of the general/archivosEnBD setting and returns its valor.
        p_str_valor = dtt_config.Rows(0).Item("valor")
        Return p_str_valor
    End Function

    Public Function f_str_contarArchivos(ByVal str_commando As String, Optional ByVal p_str_filtro As String = "") As Integer
        Dim intValorTotal As Integer = 0
        ' Only "1" selects database counting; any other value counts files in the folder.
        If f_str_determinarUbicacionArchivos() = "1" Then
            intValorTotal = f_str_contarArchivosBD(str_commando, p_str_filtro)
        Else
            intValorTotal = f_str_contarArchivosCarpeta(str_commando, p_str_filtro)
        End If

        Return intValorTotal
    End Function

    ''' <summary>
    ''' Looks up document flows whose code matches the command and whose origin matches the
    ''' document's current subtype and state. It joins "prefix: subtype" pairs with line breaks and
    ''' returns the button text when nothing matches.
    ''' </summary>
    Private Function f_str_tiposDocumentosPermitidos(ByVal p_str_commando As String, ByVal p_str_texto As String) As String
        Dim p_str_retorno As String = ""
        If p_str_commando.StartsWith("gen") And a_int_idDocumento > 0 Then
            Dim doc As New doc_documento(a_int_idDocumento, 0)
            Dim dtt_subtiposDoc As DataTable = doc_flujoDocumento.f_dttdoc_flujoDocumentos("flujoDocumento_codigo='" & p_str_commando & "' AND id_subtipoDocumento_origen=" & doc.a_int_id_subtipoDocumento & " AND id_estadotipoDocumento_origen=" & doc.a_int_id_estadoTipoDocumento, "", "id,doc_subtipoDocumento_destino_prefijo as prefijo,doc_subtipoDocumento_destino_subtipoDocumento as subtipo", f_str_empresaActual("doc_flujodocumento"))
            For Each row As DataRow In dtt_subtiposDoc.Rows
                If p_str_retorno = "" Then
                    p_str_retorno = p_str_retorno & row("prefijo") & ": " & row("subtipo")
                Else
                    p_str_retorno = p_str_retorno & vbNewLine & row("prefijo") & ": " & row("subtipo")
                End If
            Next
        End If
        If p_str_retorno = "" Then
            Return p_str_texto
        Else
            Return p_str_retorno
        End If
    End Function

    ''' <summary>
    ''' Joins four parts with "|". These are the comma list of work order numbers ordered by start,
    ''' the first row's trabajos, the earliest start and the total duration. Dates and numbers take
    ''' their default string form, then f_str_limpiarUrl is applied.
    ''' </summary>
    Private Function f_str_detalleReporteTecnico(ByVal p_int_id As Integer) As String
        Dim p_str_retorno As String = ""
        'trae las órdenes de trabajo
        Dim dtt_ots As DataTable = ort_programacion.f_dttort_programaciones("active=1 and id_reportetecnico=" & p_int_id, "desde_fh asc ", "ort_reportetecnico_trabajos as trabajos,doc_documento_ot_prefijo+'-'+cast(doc_documento_ot_documento_numero as varchar(50)) as documento , desde_fh as inicio,  duracion", "")
        p_str_retorno = f_str_campoToComas(dtt_ots, "documento", ",")
        p_str_retorno = p_str_retorno & "|" & dtt_ots.Rows(0).Item("trabajos")
        p_str_retorno = p_str_retorno & "|" & dtt_ots.Compute("min(inicio)", "1=1")
        p_str_retorno = p_str_retorno & "|" & dtt_ots.Compute("sum(duracion)", "1=1")

        Return f_str_limpiarUrl(p_str_retorno)
    End Function

    Private Function f_str_detalleDocumento(ByVal p_int_id As Integer) As String
        Dim p_str_retorno As String = ""
        Dim doc As doc_documento = New doc_documento(p_int_id, -1)
        ' Builds "prefix-number|document|date|closing date" from the document loaded with -1, then
        ' passes it through f_str_limpiarUrl.
        p_str_retorno = doc.a_str_prefijo & "-" & doc.a_int_documento_numero
        p_str_retorno = p_str_retorno & "|" & doc.a_str_documento
        p_str_retorno = p_str_retorno & "|" & doc.a_dat_fecha_fh
        p_str_retorno = p_str_retorno & "|" & doc.a_dat_fechaCierre_ff

        Return f_str_limpiarUrl(p_str_retorno)
    End Function
End Class
End Namespace
