Namespace samm_web

    Public Class web

        Public Shared Function f_int_usuarioActual() As Integer
            ' Session values come back as Object and are converted implicitly to the declared
            ' return type.
            Return HttpContext.Current.Session("usuario")
        End Function

        Public Shared Function f_str_rolActual() As String
            Return HttpContext.Current.Session("rol")
        End Function

        ''' <summary>
        ''' p_str_tabla does not affect the result.
        ''' </summary>
        Public Shared Function f_str_empresaActual(Optional ByVal p_str_tabla As String = "") As String
            Return HttpContext.Current.Session("empresa")
        End Function

        Public Shared Function f_str_textoDesdeArchivoRecurso(ByVal p_str_archivo As String, ByVal p_str_clave As String) As String
            ' Resources are looked up as samm_componentes.<archivo> in this assembly; GetString
            ' returns Nothing for an unknown key.
            Return New System.Resources.ResourceManager("samm_componentes." & p_str_archivo, GetType(web).Assembly).GetString(p_str_clave)
        End Function

    End Class

End Namespace
