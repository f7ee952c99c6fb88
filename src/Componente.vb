''' <summary>
''' Record id for this control, parsed by Val from the query value "id"; 0 when absent.
''' </summary>
Public Class Componente
    Inherits System.Web.UI.UserControl

    Public ReadOnly Property a_int_idRegistro() As Integer
        Get
            Return Val(Request.QueryString("id"))
        End Get
    End Property

End Class
