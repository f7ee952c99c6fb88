''' <summary>Abre el pop-up en el sitio servido por run.sh, como lo haría el usuario 1 de la empresa 1.</summary>
Public Class PopTests

    ''' <summary>
    ''' One client serves every request of every test.
    ''' </summary>
    Private Shared ReadOnly a_cliente As New Http.HttpClient

    ''' <summary>El HTML decodificado, sin el prefijo "ctl_cambiarEstado_" de los ids.</summary>
    Private Shared Function f_str_pop(ByVal p_str_consulta As String) As String
        ' .Result waits synchronously for the page; usuario and empresa are fixed to 1, so each
        ' test adds only the document, rol and estado.
        Return WebUtility.HtmlDecode(a_cliente.GetStringAsync("http://127.0.0.1:8080/pop.aspx?usuario=1&empresa=1&" & p_str_consulta).Result).Replace("ctl_cambiarEstado_", "")
    End Function

    ''' <summary>Las opciones de la lista como "valor=texto|valor=texto".</summary>
    Private Shared Function f_str_lista(ByVal p_str_html As String, ByVal p_str_id As String) As String
        ' Singleline lets the lazy match cross line breaks and stop at the list's own </select>.
        Dim _lista = Regex.Match(p_str_html, "id=""" & p_str_id & """.*?</select>", RegexOptions.Singleline).Value
        ' Example: <option value="3">Cancelada< yields 3=Cancelada, and the empty placeholder
        ' option yields =Seleccione....
        Return String.Join("|", Regex.Matches(_lista, "value=""([^""]*)"">([^<]*)<").Select(Function(m) m.Groups(1).Value & "=" & m.Groups(2).Value))
    End Function

    Private Shared Function f_str_onchange(ByVal p_str_html As String) As String
        ' Gives "" when the list has no onchange attribute.
        Return Regex.Match(p_str_html, "id=""drp_estados"" onchange=""([^""]*)""").Groups(1).Value
    End Function

    <Fact>
    Public Sub ListaLosEstadosALosQueLlevaElEstadoActualParaElRol()
        Dim _html = f_str_pop("id=1&rol=admin")
        ' As admin, document 1 may go to states 1, 3 and 4; as tecnico, state 3 is missing.
        Assert.Equal("=Seleccione...|1=Abierta|3=Cancelada|4=Cerrada", f_str_lista(_html, "drp_estados"))
        Assert.Matches("(?s)id=""cbl_impresion"".*value=""10"".*value=""11"".*value=""12"".*</table>", _html)
        Dim _onchange = f_str_onchange(_html)
        ' The onchange ties each state to a print option, 3 to 10 and 4 to 11, and shows the visit
        ' and rental rows only for code CAN.
        Assert.Contains("'cbl_impresion','3=10|4=11');mostrarSeccion('drp_estados','tr_visita','CAN');mostrarSeccion('drp_estados','tr_alquiler','CAN'); ", _onchange)
        Assert.DoesNotContain("s_estadoCerrada", _onchange)
        Assert.Equal("=Seleccione...|1=Abierta|4=Cerrada", f_str_lista(f_str_pop("id=1&rol=tecnico"), "drp_estados"))
    End Sub

    <Fact>
    Public Sub ConEstadoListaSoloEseEstado()
        Assert.Equal("=Seleccione...|3=Cancelada", f_str_lista(f_str_pop("id=1&rol=admin&estado=3"), "drp_estados"))
        ' An empty estado value behaves as if none were given.
        Assert.Equal("=Seleccione...|1=Abierta|3=Cancelada|4=Cerrada", f_str_lista(f_str_pop("id=1&rol=admin&estado="), "drp_estados"))
    End Sub

    <Fact>
    Public Sub TasaDeCambioSoloEnMonedaExtranjeraDeEntrada()
        Assert.DoesNotContain("id=""tr_trm""", f_str_pop("id=1&rol=admin"))
        Dim _html = f_str_pop("id=2&rol=admin")
        ' Document 2 shows the rate 4000.5, editable for admin and disabled for tecnico; documents
        ' 1 and 3 show no rate row.
        Assert.Contains("value=""4000.5"" name=""ctl_cambiarEstado$txt_trm"" id=""txt_trm""", _html)
        Assert.DoesNotContain("tr_visita", f_str_onchange(_html))
        Assert.DoesNotContain("tr_alquiler", f_str_onchange(_html))
        Assert.Contains("value=""4000.5"" name=""ctl_cambiarEstado$txt_trm"" disabled=""disabled""", f_str_pop("id=2&rol=tecnico"))
        _html = f_str_pop("id=3&rol=admin")
        Assert.DoesNotContain("id=""tr_trm""", _html)
        Assert.EndsWith("mostrarSeccion('drp_estados','tr_remisionALQ','CER');", f_str_onchange(_html))
    End Sub

    <Fact>
    Public Sub ReparacionSinLosElementosDelPadreAvisaAlAfectarInventario()
        Dim _html = f_str_pop("id=5&rol=admin")
        Assert.Contains("<span id=""lbl_error"" style=""display:none"">La OT no tiene todos los elementos de su padre", _html)
        ' Document 5 gets a hidden error label, and its onchange calls s_estadoCerrada for state 9
        ' and returns false; documents 1, 2, 3 and 7 get no label.
        Assert.EndsWith("s_estadoCerrada('drp_estados','9', 'lbl_error');return false;", f_str_onchange(_html))
        For Each _documento In {"1", "2", "3", "7"}
            Assert.DoesNotContain("lbl_error", f_str_pop("id=" & _documento & "&rol=admin"))
        Next
    End Sub

End Class
