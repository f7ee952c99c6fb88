' Stand-in for the program's sign-in, which is not part of this control: keeps the query values
' usuario, empresa and rol of a request in the Session, where samm_web.web reads them.
Public Class Sesion
    Implements IHttpModule

    Public Sub Init(ByVal p_app As HttpApplication) Implements IHttpModule.Init
        AddHandler p_app.PostAcquireRequestState, AddressOf s_guardar
    End Sub

    Private Sub s_guardar(ByVal sender As Object, ByVal e As EventArgs)
        Dim _ctx = HttpContext.Current
        For Each _clave In {"usuario", "empresa", "rol"}
            If _ctx.Session IsNot Nothing AndAlso _ctx.Request.QueryString(_clave) IsNot Nothing Then _ctx.Session(_clave) = _ctx.Request.QueryString(_clave)
        Next
    End Sub

    Public Sub Dispose() Implements IHttpModule.Dispose
    End Sub

End Class
