' Builds the form for moving a document to a new state. On the first request it gets the candidate
' target states: either the single state named in the query string, or the states reachable from
' the document's current state, filtered by document type. That one table is bound to the visible
' state list and to four parallel lists (colour, order, description, inventory flag) that share
' the same id values. The same table also drives the report checkboxes, the client array of state
' codes, the reason list and the required-field lists. A chained client-side onchange script is
' then assembled. The currency and repair-order checks at the end change the exchange-rate row and
' can append a further step to that script.
Imports System.Web.UI.WebControls

Partial Public Class controles_doc_pop_cambiarEstado
    Inherits samm_componentes.Componente

    Protected WithEvents drp_estados As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents drp_total As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents drp_colores As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents drp_orden As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents drp_descripcion As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents drp_inventario As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents hdd_motivoSeleccionado As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents pnl_color As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents lbl_descripcion As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lbl_avisoOrden As Global.System.Web.UI.WebControls.Label
    Protected WithEvents drp_motivos As Global.System.Web.UI.HtmlControls.HtmlSelect
    Protected WithEvents rfv_motivoObligatorio As Global.System.Web.UI.WebControls.RequiredFieldValidator
    Protected WithEvents tr_motivo As Global.System.Web.UI.HtmlControls.HtmlTableRow
    Protected WithEvents txt_trm As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents tr_trm As Global.System.Web.UI.HtmlControls.HtmlTableRow
    Protected WithEvents rfv_notas As Global.System.Web.UI.WebControls.RequiredFieldValidator
    Protected WithEvents tr_cancelaPadre As Global.System.Web.UI.HtmlControls.HtmlTableRow
    Protected WithEvents tr_visita As Global.System.Web.UI.HtmlControls.HtmlTableRow
    Protected WithEvents tr_alquiler As Global.System.Web.UI.HtmlControls.HtmlTableRow
    Protected WithEvents tr_remisionALQ As Global.System.Web.UI.HtmlControls.HtmlTableRow
    Protected WithEvents cbl_impresion As Global.System.Web.UI.WebControls.CheckBoxList
    Protected WithEvents lbl_error As Global.System.Web.UI.WebControls.Label
    ''' <summary>
    ''' Set from the first matching traceability row in s_cargarEstados and then passed to
    ''' f_bol_perteneceAUnAlquiler. It stays at the Integer default of 0 when no row matches.
    ''' </summary>
    Protected a_int_alquiler As Integer
    ''' <summary>
    ''' Assigned only when the document's currency is not 1 and its type is not an outgoing one.
    ''' Otherwise it keeps its default of False.
    ''' </summary>
    Protected a_bol_editaMoneda As Boolean

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Val returns 0 for a missing or non-numeric value, so such requests take the branch that
        ' lists the current document's available states. A value such as "5x" gives 5.
        If Not IsPostBack Then s_cargarEstados(Val(Request.QueryString("estado")))
    End Sub

    Private Sub s_cargarEstados(ByVal p_int_estado As Integer)

        'revision estado actual de la OT
        Dim _ot As New capadatos.samm_datos.doc_documento(a_int_idRegistro, samm_web.web.f_int_usuarioActual)
        Dim _dtt As System.Data.DataTable
        Dim _estadoTipoDocumento As New capadatos.samm_datos.doc_estadoTipoDocumento(_ot.a_int_id_estadoTipoDocumento, -1)
        Dim _subtipoDocumento As New capadatos.samm_datos.doc_subtipoDocumento(_ot.a_int_id_subtipoDocumento, -1)
        ' LIKE '4_%' keeps codes of two or more characters that start with 4. Rows must also
        ' target a state that is an active destination of the current state, for the document's
        ' own subtype. The values are concatenated straight into the filter text.
        Dim _dttReportesOT = capadatos.samm_datos.gen_envioCorreo.f_dttgen_envioCorreos(" envioCorreo_codigo like  '4_%'  and estrategia > 0 and id_estadotipodocumento>0 and id_estadotipodocumento in (select id_estadotipodocumento_destino from doc_estadotipodocumento_subtipodocumento where active=1 and id_estadotipodocumento in (" & _ot.a_int_id_estadoTipoDocumento & ")) and id_subTipoDocumento=" & _ot.a_int_id_subtipoDocumento, "", "", samm_web.web.f_str_empresaActual("gen_envioCorreo"))

        'verifica visitas fijas
        Dim _esOTConVisita, _esDocumentoALQ As Boolean
        _esOTConVisita = False : _esDocumentoALQ = False
        Dim _reportes As String = ""
        For Each _reporte As System.Data.DataRow In _dttReportesOT.Rows
            ' Each row adds "|state=report", so two rows give "|7=12|9=15".
            _reportes &= "|" & _reporte("id_estadotipodocumento") & "=" & _reporte("id_reporte")
        Next

        ' Drops only the leading separator, giving "7=12|9=15". The guard keeps Remove from
        ' running on an empty string.
        If _reportes <> "" Then _reportes = _reportes.Remove(0, 1)

        'valida que sea OT y tenga visita fija
        Dim _VisitasFijas As System.Data.DataTable = capadatos.samm_datos.cnt_visitaFija.f_dttcnt_visitaFijas(" active =1 and [id_documento.ot]=" & _ot.a_int_id, "", "", samm_web.web.f_str_empresaActual)
        ' True when at least one active fixed visit points at this document as its OT.
        _esOTConVisita = _VisitasFijas.Rows.Count > 0
        _VisitasFijas = Nothing

        Dim _dttTrazabilidad As System.Data.DataTable = capadatos.samm_datos.equ_trazabilidad.f_dttequ_trazabilidades("[id_documento.alquiler]>0 and id_documento=" & a_int_idRegistro, "", "", samm_web.web.f_str_empresaActual)
        _esDocumentoALQ = _dttTrazabilidad.Rows.Count > 0
        If (_dttTrazabilidad.Rows.Count > 0) Then
            a_int_alquiler = _dttTrazabilidad.Rows(0)("id_documento.alquiler")
        End If
        _dttTrazabilidad = Nothing

        ' The flag's final value comes from this call and replaces the row-count result above.
        _esDocumentoALQ = samm_logica.doc_Alquiler.f_bol_perteneceAUnAlquiler(_ot.a_int_id, a_int_alquiler)

        ' Rows(0) needs at least one matching config row; with none, this line throws.
        Dim _devolverElementos As String = capadatos.samm_datos.gen_config.f_dttgen_configes("modulo = 'documentos' and config='devolverElementosOT'", "eid", "id, config, valor", samm_web.web.f_str_empresaActual).Rows(0).Item("valor").ToString()

        ' Filled only in the repair-order branch near the end, where it lists state ids for
        ' s_estadoCerrada.
        Dim itemsString As String = String.Empty

        If p_int_estado > 0 Then
            ' The single requested state is not filtered by document type. The aliases estado,
            ' codigo, color, orden and descripcion are the column names the bindings and helpers
            ' below read.
            _dtt = capadatos.samm_datos.doc_estadoTipoDocumento.f_dttdoc_estadoTipoDocumentos("id=" & p_int_estado, "", "id,estadoTipoDocumento as estado,estadoTipoDocumento_codigo as codigo,color,orden,descripcion,afectaInventario,observacionesObligatorio,motivoObligatorio", samm_web.web.f_str_empresaActual("doc_estadoTipoDocumento"))
        Else
            ' States available from the document's current state for this user, company table and
            ' role. The next line keeps only rows whose id_tipoDocumento equals the document's
            ' type.
            _dtt = samm_logica.Documento.f_dtt_estadosDocumentoActual(a_int_idRegistro, samm_web.web.f_int_usuarioActual, samm_web.web.f_str_empresaActual("doc_estadoTipoDocumento_subtipodocumento"), samm_web.web.f_str_rolActual)
            _dtt = f_dtt_filtrarXTipoDocumento(_dtt, _ot.a_int_id_tipodocumento)
        End If

        ' Must receive the same table as drp_estados, so every report checkbox belongs to a state
        ' the user can pick.
        s_cargar(_dtt)

        s_cargarCodigosEstadosJavaScript(_dtt)

        ' Every list bound from _dtt uses id as its value and gets a placeholder at index 0. This
        ' keeps all five lists aligned by position and value, so scripts can look up a chosen
        ' state's colour, order, description or inventory flag.
        drp_estados.DataSource = _dtt
        drp_estados.DataTextField = "estado"
        drp_estados.DataValueField = "id"
        drp_estados.DataBind()

        'inserta el valor seleccionado
        drp_estados.Items.Insert(0, New ListItem(Resources.res_controles.seleccione, ""))
        drp_estados.SelectedIndex = 0

        'color
        drp_colores.DataSource = _dtt
        ' The colour placeholder added after binding is white, so no selection shows a neutral
        ' panel.
        drp_colores.DataTextField = "color"
        drp_colores.DataValueField = "id"
        drp_colores.DataBind()
        'inserta el valor seleccionado
        drp_colores.Items.Insert(0, New ListItem("#FFFFFF", ""))
        drp_colores.SelectedIndex = 0

        drp_orden.DataSource = _dtt
        drp_orden.DataTextField = "orden"
        drp_orden.DataValueField = "id"
        drp_orden.DataBind()
        'inserta el valor seleccionado
        drp_orden.Items.Insert(0, New ListItem("0", ""))
        drp_orden.SelectedIndex = 0


        drp_descripcion.DataSource = _dtt
        drp_descripcion.DataTextField = "descripcion"
        drp_descripcion.DataValueField = "id"
        drp_descripcion.DataBind()
        'inserta el valor seleccionado
        drp_descripcion.Items.Insert(0, New ListItem("", ""))
        drp_descripcion.SelectedIndex = 0

        ' afectaInventario is bound as text and is read by mostrarTRM in the onchange script.
        drp_inventario.DataSource = _dtt
        drp_inventario.DataTextField = "afectaInventario"
        drp_inventario.DataValueField = "id"
        drp_inventario.DataBind()
        'inserta el valor seleccionado
        drp_inventario.Items.Insert(0, New ListItem("0", ""))
        drp_inventario.SelectedIndex = 0
        'motivos

        s_cargarMotivos(samm_logica.Miscelanea.f_str_campoToComas(drp_estados.DataSource, "id", ","))

        'aviso del estado de la orden
        lbl_avisoOrden.Style.Item("display") = "none"

        'creando eventos
        ' The handler is appended with &= so any onchange already on the list is kept. The scripts
        ' then run in this order on every change: required-field toggling, reason loading, order
        ' check, colour, description, sections, exchange-rate row, reason count and report
        ' selection. The current state's orden is passed so the chosen state's order can be
        ' compared against it.
        drp_estados.Attributes.Item("onchange") &= "javascript:HabilitarCamposObligatorios('" & drp_estados.ClientID & "','" & _
                            f_str_ObtenerEstadoObligatorio(drp_estados.DataSource, 2) & "','" & _
                            f_str_ObtenerEstadoObligatorio(drp_estados.DataSource, 1) & "','" & _
                            rfv_motivoObligatorio.ClientID & "','" & rfv_notas.ClientID & "');" & _
                            "CargarHijo_v2('" & _
                                drp_estados.ClientID() & "','" & _
                                drp_motivos.ClientID() & "','" & _
                                drp_total.ClientID & "','" & _
                                hdd_motivoSeleccionado.ClientID() & _
                            "');" & _
                            "validarOrdenEstado('" & _
                                drp_estados.ClientID() & "','" & _
                                drp_orden.ClientID & "','" & _
                                lbl_avisoOrden.ClientID & "'," & _
                                _estadoTipoDocumento.a_int_orden & _
                            ");" & _
                            "establecerColorEstado('" & _
                                drp_estados.ClientID() & "','" & _
                                drp_colores.ClientID & "','" & _
                                pnl_color.ClientID & _
                            "');" & _
                            "estableceDescripcionEstado('" & _
                                drp_estados.ClientID() & "','" & _
                                drp_descripcion.ClientID & "','" & _
                                lbl_descripcion.ClientID & _
                            "');" & _
                            "mostrarSeccion('" & _
                                drp_estados.ClientID() & "','" & _
                                tr_cancelaPadre.ClientID & _
                            "','CAN');" & _
                            "mostrarTRM('" & _
                                drp_estados.ClientID() & "','" & _
                                drp_inventario.ClientID & "','" & _
                                tr_trm.ClientID & _
                            "');" & _
                            "validarNumeroDeMotivos('" & drp_motivos.ClientID & "','" & tr_motivo.ClientID & "');" & _
                            "s_seleccionarReporte('" & _
                                drp_estados.ClientID() & "','" & _
                                cbl_impresion.ClientID & "','" & _
                                _reportes & _
                            "');" & _
                            IIf(_subtipoDocumento.a_int_id_tipoDocumento = 2 And _esOTConVisita, _
                                "mostrarSeccion('" & drp_estados.ClientID() & "','" & tr_visita.ClientID & "','CAN');", _
                                " " _
                            ) & _
                            IIf(_subtipoDocumento.a_int_id_tipoDocumento = 2 And _esDocumentoALQ, _
                                "mostrarSeccion('" & drp_estados.ClientID() & "','" & tr_alquiler.ClientID & "','CAN');", _
                                " " _
                            ) & _
                            IIf((_subtipoDocumento.a_int_id_tipoDocumento = 3 Or _subtipoDocumento.a_int_id_tipoDocumento = 6 Or _subtipoDocumento.a_int_id_tipoDocumento = 5 Or _subtipoDocumento.a_int_id_tipoDocumento = 7) And _esDocumentoALQ, _
                                "mostrarSeccion('" & drp_estados.ClientID() & "','" & tr_remisionALQ.ClientID & "','CER');", _
                                " " _
                            )
        ' Plain assignment replaces any earlier handler. The chosen reason's "state|reason" value
        ' is copied into the hidden field so it is posted with the form.
        drp_motivos.Attributes.Item("onchange") = "javascript:MM_findObj('" & hdd_motivoSeleccionado.ClientID & "').value=this.value;"


        'verificar si la moneda de la Cotización es distinta al la del la empresa

        'moneda Ok 
        'propiedades de la TR que contiene la TRM
        If _ot.a_int_id_moneda = 1 Then
            'La moneada del documento es la moneda base
            tr_trm.Visible = False
        ElseIf Not New capadatos.samm_datos.doc_tipoDocumento(_ot.a_int_id_tipodocumento, 1).a_bol_esSalida Then
            'La moneada del documento es distinta a la base
            'el control es entrante de dinero
            txt_trm.Text = New capadatos.samm_datos.gen_moneda(_ot.a_int_id_moneda, 1).a_dbl_cambio
            'verificar si edita la moneda
            Dim _seguridad As New samm_logica.Seguridad
            ' Permissions are loaded for the current role before the check below, which reads
            ' them.
            _seguridad.s_setPermisos(samm_web.web.f_str_rolActual)
            ' The exchange rate stays editable only if the role may edit gen_moneda; otherwise the
            ' box is shown read-only with the currency's rate.
            a_bol_editaMoneda = _seguridad.f_bln_tienePermiso("gen_moneda", "editar")
            txt_trm.Enabled = a_bol_editaMoneda
        Else
            'el control es saliente de dinero
            'la moneda del documento es la base y es un egreso
            tr_trm.Visible = False
        End If

        'Si la OT a cerrar es de reparación y tiene items no agregados a la OT de recolección
        If (_subtipoDocumento.a_int_id_tipoDocumento = 5 And _ot.a_int_id_subtipoDocumento = 12 And _
            New capadatos.samm_datos.doc_documento(_ot.a_int_id_documento, -1).a_int_id_tipodocumento = 2) AndAlso Not samm_logica.Documento.f_bol_itemsPadreEnDocActual(_ot, samm_web.web.f_str_empresaActual) Then

            ' Limits the candidate states to those flagged as affecting inventory, the ones handed
            ' to s_estadoCerrada.
            Dim _filter As String = " afectaInventario='True'"
            Dim _dv As DataView = New DataView(_dtt, _filter, "", DataViewRowState.CurrentRows)

            For Each item As DataRow In _dv.ToTable().Rows
                ' Produces a trailing-comma list such as "4,9,".
                itemsString = itemsString & item("id") & ","
            Next

            If itemsString <> "" Then
                ' Removes the last comma, turning "4,9," into "4,9". An empty list is left as is.
                itemsString = itemsString.Remove(itemsString.LastIndexOf(","), 1)
            End If

            lbl_error.Text = samm_web.web.f_str_textoDesdeArchivoRecurso("res_mensajes", "elementosNoIncluidosOT")

            lbl_error.Visible = True
            ' Visible must be True for the label to be rendered at all, while the inline style
            ' hides it until the client script shows it.
            lbl_error.Attributes("style") = "display:none"
            ' Appended last, so it runs after all earlier steps. Its trailing "return false;" ends
            ' the handler.
            drp_estados.Attributes.Item("onchange") = drp_estados.Attributes("onchange") & "s_estadoCerrada('" & drp_estados.ClientID & "','" & itemsString & "', '" & lbl_error.ClientID & "');return false;"

        End If


    End Sub

    Private Sub s_cargar(ByVal p_dtt As DataTable)
        ' Reads every mail configuration for the company. One checkbox is added per configuration
        ' whose state is in p_dtt, so a state with two configurations gets two checkboxes.
        For Each _reporte As DataRow In capadatos.samm_datos.gen_envioCorreo.f_dttgen_envioCorreos("", "", "", samm_web.web.f_str_empresaActual("gen_envioCorreo")).Rows
            If p_dtt.Select("id=" & _reporte("id_estadotipodocumento")).Length > 0 Then cbl_impresion.Items.Add(New ListItem(_reporte("envioCorreo"), _reporte("id_reporte")))
        Next
    End Sub

    ' codigosEstados: "id=codigo" de cada estado, para mostrarSeccion.
    Private Sub s_cargarCodigosEstadosJavaScript(ByVal p_dtt As DataTable)
        For Each _estado As DataRow In p_dtt.Rows
            ' Each call adds one element to the same client array, for example '7=CAN'. Rows
            ' appear in table order.
            Page.ClientScript.RegisterArrayDeclaration("codigosEstados", "'" & _estado("id") & "=" & _estado("codigo") & "'")
        Next
    End Sub

    Private Function f_dtt_filtrarXTipoDocumento(ByVal p_dtt As DataTable, ByVal p_int_tipoDocumento As Integer) As DataTable
        ' Returns a new table holding only rows whose id_tipoDocumento matches. Row order is kept,
        ' and an empty result binds only the placeholders.
        Return New DataView(p_dtt, "id_tipoDocumento=" & p_int_tipoDocumento, "", DataViewRowState.CurrentRows).ToTable()
    End Function

    ' Valor de cada motivo: "estado|motivo", para CargarHijo_v2.
    Private Sub s_cargarMotivos(ByVal p_str_estados As String)
        ' Reasons come sorted by motivo and are kept only when their state is in the list.
        ' Wrapping both sides in commas stops partial matches: with "3,11", ",3,11," contains
        ' ",11," but not ",1,".
        For Each _motivo As DataRow In capadatos.samm_datos.doc_motivo.f_dttdoc_motivos("", "motivo", "", samm_web.web.f_str_empresaActual).Rows
            If ("," & p_str_estados & ",").Contains("," & _motivo("id_estadoTipoDocumento") & ",") Then drp_total.Items.Add(New ListItem(_motivo("motivo"), _motivo("id_estadoTipoDocumento") & "|" & _motivo("id")))
        Next
    End Sub

    ' Tipo 1: estados que exigen observaciones; 2: que exigen motivo.
    Private Function f_str_ObtenerEstadoObligatorio(ByVal p_dtt As DataTable, ByVal p_int_tipo As Integer) As String
        ' Any type other than 1 filters on motivoObligatorio. The result is the matching ids
        ' joined by commas, or an empty string when no state requires the field.
        Return samm_logica.Miscelanea.f_str_campoToComas(New DataView(p_dtt, IIf(p_int_tipo = 1, "observacionesObligatorio", "motivoObligatorio") & "=True", "", DataViewRowState.CurrentRows).ToTable(), "id", ",")
    End Function

End Class
