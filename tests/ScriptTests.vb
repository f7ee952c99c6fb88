''' <summary>Elige estados en el pop-up abierto en Chromium sin ventana, como lo haría el usuario.</summary>
Public Class ScriptTests

    <Fact>
    Public Sub ElegirUnEstadoMuestraLoQueLeCorresponde()
        ' Runs the Chromium binary from /usr/bin without a window; the Using block quits the
        ' browser even when an assertion fails.
        Dim _opciones As New Chrome.ChromeOptions With {.BinaryLocation = "/usr/bin/chromium"}
        _opciones.AddArguments("--headless", "--no-sandbox")
        Using _navegador As New Chrome.ChromeDriver(Chrome.ChromeDriverService.CreateDefaultService("/usr/bin"), _opciones)
            Dim _elemento = Function(p_str_id As String) _navegador.FindElement(By.Id("ctl_cambiarEstado_" & p_str_id))
            ' Da las filas y avisos a la vista tras elegir el estado.
            Dim _elegir = Function(p_str_documento As String, p_str_estado As String)
                              ' Reloads only for a different document: "id=1&" does not match a
                              ' URL with id=12, and repeated picks on one document keep the page
                              ' and its earlier choices.
                              If Not _navegador.Url.Contains("id=" & p_str_documento & "&") Then _navegador.Navigate().GoToUrl("http://127.0.0.1:8080/pop.aspx?id=" & p_str_documento & "&usuario=1&empresa=1&rol=admin")
                              _elemento("drp_estados").FindElement(By.CssSelector("[value='" & p_str_estado & "']")).Click()
                              ' Clicking the option runs its onchange; the result lists the ids of
                              ' visible rows with an id and of labels ending in Orden or error,
                              ' minus the 18-character prefix ctl_cambiarEstado_.
                              Return String.Join(",", _navegador.FindElements(By.CssSelector("tr[id],[id$=Orden],[id$=error]")).Where(Function(e) e.Displayed).Select(Function(e) e.GetAttribute("id").Substring(18)))
                          End Function

            Assert.Equal("lbl_avisoOrden", _elegir("1", "1"))
            Assert.Equal("rgba(255, 255, 153, 1)", _elemento("pnl_color").GetCssValue("background-color"))
            Assert.Equal("", _elegir("1", "4"))
            ' State 4 enables the notes validator and checks only print option 11.
            Assert.Equal(True, _navegador.ExecuteScript("return ctl_cambiarEstado_rfv_notas._enabled"))
            Assert.Equal("11", String.Join(",", _navegador.FindElements(By.CssSelector("[id$=impresion] :checked")).Select(Function(e) e.GetDomProperty("value"))))
            Assert.Equal("tr_motivo,tr_cancelaPadre,tr_visita,tr_alquiler", _elegir("1", "3"))
            Assert.Equal("Se anula", _elemento("lbl_descripcion").Text)
            ' State 3 makes the reason obligatory instead of the notes, and picking a reason
            ' copies its value into the hidden field.
            Assert.Equal(True, _navegador.ExecuteScript("return ctl_cambiarEstado_rfv_motivoObligatorio._enabled && !ctl_cambiarEstado_rfv_notas._enabled"))
            _elemento("drp_motivos").FindElement(By.CssSelector("[value='1']")).Click()
            Assert.Equal("1", _elemento("hdd_motivoSeleccionado").GetDomProperty("value"))
            ' Clearing the choice hides every section again.
            Assert.Equal("", _elegir("1", ""))
            Assert.Equal("tr_trm", _elegir("2", "4"))
            Assert.Equal("lbl_avisoOrden", _elegir("2", "1"))
            Assert.Equal("tr_remisionALQ", _elegir("3", "6"))
            Assert.Equal("lbl_error", _elegir("5", "9"))
            Assert.Equal("", _elegir("5", "8"))
        End Using
    End Sub

End Class
