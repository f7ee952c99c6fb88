Namespace samm_logica

    Public Class Documento

        ' Transiciones activas del estado actual, en el subtipo del documento, para el rol.
        Public Shared Function f_dtt_estadosDocumentoActual(ByVal p_int_documento As Integer, ByVal p_int_usuario As Integer, ByVal p_str_empresa As String, ByVal p_str_rol As String) As DataTable
            ' Starts from the document's current state and subtype, keeps the active transitions
            ' for the empresa and rol, and returns the target states ordered by orden, with
            ' estadoTipoDocumento and estadoTipoDocumento_codigo repeated as estado and codigo;
            ' @p0 is the document, @p1 the empresa and @p2 the rol.
            Return capadatos.samm_datos.datos.f_dtt_consultar("select e.*,e.estadoTipoDocumento as estado,e.estadoTipoDocumento_codigo as codigo from doc_documento d join doc_estadotipodocumento_subtipodocumento t on t.id_estadotipodocumento=d.id_estadoTipoDocumento and t.id_subtipodocumento=d.id_subtipoDocumento" & _
                " join doc_estadoTipoDocumento e on e.id=t.id_estadotipodocumento_destino where d.id=@p0 and t.eid=@p1 and t.rol=@p2 and t.active=1 order by e.orden", p_int_documento, p_str_empresa, p_str_rol)
        End Function

        Public Shared Function f_bol_itemsPadreEnDocActual(ByVal p_ot As capadatos.samm_datos.doc_documento, ByVal p_str_empresa As String) As Boolean
            ' Counts the parent document's items in the empresa whose element is absent from this
            ' document, so True means every parent element is present; a parent with no items also
            ' gives True.
            Return capadatos.samm_datos.datos.f_dtt_consultar("select count(*) from doc_item where id_documento=@p0 and eid=@p1 and id_elemento not in (select id_elemento from doc_item where id_documento=@p2)", p_ot.a_int_id_documento, p_str_empresa, p_ot.a_int_id).Rows(0)(0) = 0
        End Function

    End Class

    Public Class doc_Alquiler

        ' True si el alquiler es el padre del documento, o el padre de este...
        Public Shared Function f_bol_perteneceAUnAlquiler(ByVal p_int_documento As Integer, ByVal p_int_alquiler As Integer) As Boolean
            ' The walk starts at the document's parent, not at the document, and stops at parent
            ' id 0. Example: document 9 with parent 5, whose parent is 2, returns True for
            ' alquiler 2 on the second step.
            Dim _padre As Integer = New capadatos.samm_datos.doc_documento(p_int_documento, -1).a_int_id_documento
            Do While _padre > 0
                If _padre = p_int_alquiler Then Return True
                _padre = New capadatos.samm_datos.doc_documento(_padre, -1).a_int_id_documento
            Loop
            Return False
        End Function

    End Class

    Public Class Miscelanea

        ''' <summary>
        ''' Joins one column of every row as text; an empty table gives "", and rows 3 and 4 joined
        ''' with ", " give "3, 4".
        ''' </summary>
        Public Shared Function f_str_campoToComas(ByVal p_dtt_fuente As DataTable, ByVal p_str_campo As String, ByVal p_str_separador As String) As String
            Dim _valores As New List(Of String)
            For Each _drw As DataRow In p_dtt_fuente.Rows
                _valores.Add(_drw(p_str_campo).ToString())
            Next
            Return String.Join(p_str_separador, _valores)
        End Function

    End Class

    Public Class Seguridad
        Private a_dtt_permisos As DataTable

        ''' <summary>
        ''' Must run before f_bln_tienePermiso, which filters the table cached here in memory.
        ''' </summary>
        Public Sub s_setPermisos(ByVal p_str_rol As String)
            a_dtt_permisos = capadatos.samm_datos.datos.f_dtt_consultar("select tabla, accion from seg_permiso where rol=@p0", p_str_rol)
        End Sub

        Public Function f_bln_tienePermiso(ByVal p_str_tabla As String, ByVal p_str_accion As String) As Boolean
            Return a_dtt_permisos.Select("tabla='" & p_str_tabla & "' and accion='" & p_str_accion & "'").Length > 0
        End Function

    End Class

End Namespace
