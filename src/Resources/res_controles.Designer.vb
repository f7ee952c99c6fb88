Namespace Resources

    Public Class res_controles

        Public Shared ReadOnly Property seleccione() As String
            Get
                Return samm_web.web.f_str_textoDesdeArchivoRecurso("res_controles", "seleccione")
            End Get
        End Property

    End Class

End Namespace
