Namespace capadatos.samm_datos

    ''' <summary>
    ''' Shared data access: every query goes through f_dtt_consultar, which builds its command from
    ''' the provider named in the "samm" connection string.
    ''' </summary>
    Public Class datos

        ' Los valores van como parámetros @p0, @p1...
        Public Shared Function f_dtt_consultar(ByVal p_str_sql As String, ByVal ParamArray p_obj_valores() As Object) As DataTable
            ' The provider name in the config entry picks the DbProviderFactory, so the
            ' connection, command, parameters and adapter all come from one provider.
            Dim _cnx = ConfigurationManager.ConnectionStrings("samm")
            Dim _fabrica = DbProviderFactories.GetFactory(_cnx.ProviderName)
            Dim _adaptador = _fabrica.CreateDataAdapter()
            _adaptador.SelectCommand = _fabrica.CreateCommand()
            With _adaptador.SelectCommand
                .Connection = _fabrica.CreateConnection()
                .Connection.ConnectionString = _cnx.ConnectionString
                .CommandText = p_str_sql
                ' Values bind by position: p_obj_valores(0) becomes @p0 and p_obj_valores(1)
                ' becomes @p1; with no values the command has no parameters.
                For i As Integer = 0 To p_obj_valores.Length - 1
                    Dim _par = .CreateParameter()
                    _par.ParameterName = "@p" & i
                    _par.Value = p_obj_valores(i)
                    .Parameters.Add(_par)
                Next
            End With
            Dim _dtt As New DataTable
            ' Fill opens the closed connection itself and closes it again afterwards, so no
            ' explicit Open or Close is needed.
            _adaptador.Fill(_dtt)
            Return _dtt
        End Function

        ' Filas de la empresa que cumplen el filtro; todos los campos si no se dan.
        Public Shared Function f_dtt_listar(ByVal p_str_tabla As String, ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_campos As String, ByVal p_str_empresa As String) As DataTable
            ' Empresa is always @p0, and the filter sits in parentheses so an OR inside it stays
            ' under the eid condition. Example: table t, filter "a=1 or b=2", order "nombre" and
            ' no fields give select * from t where eid=@p0 and (a=1 or b=2) order by nombre.
            Return f_dtt_consultar("select " & IIf(p_str_campos = "", "*", p_str_campos) & " from " & p_str_tabla & " where eid=@p0" & IIf(p_str_filtro = "", "", " and (" & p_str_filtro & ")") & IIf(p_str_orden = "", "", " order by " & p_str_orden), p_str_empresa)
        End Function

        ' Cada campo a_xxx_nombre del registro toma la columna "nombre" de la tabla de igual nombre que su clase.
        Public Shared Sub s_cargar(ByVal p_obj_registro As Object, ByVal p_int_id As Integer)
            ' The table queried has the exact name of the object's class, so doc_documento reads
            ' table doc_documento; with no matching row the fields keep their defaults, and with
            ' several rows the last one wins.
            For Each _drw As DataRow In f_dtt_consultar("select * from " & p_obj_registro.GetType().Name & " where id=@p0", p_int_id).Rows
                For Each _campo In p_obj_registro.GetType().GetFields()
                    ' Substring(6) drops the six-character prefix such as a_int_ or a_dbl_, so
                    ' a_int_id_moneda reads column id_moneda and a_dbl_cambio reads cambio; fields
                    ' with no matching column are left untouched.
                    If _drw.Table.Columns.Contains(_campo.Name.Substring(6)) Then _campo.SetValue(p_obj_registro, Convert.ChangeType(_drw(_campo.Name.Substring(6)), _campo.FieldType))
                Next
            Next
        End Sub

    End Class

    ''' <summary>
    ''' One row of doc_documento, filled by column name in the constructor; a_int_id_documento holds
    ''' the parent document id that doc_Alquiler follows upward.
    ''' </summary>
    Public Class doc_documento
        Public a_int_id, a_int_id_estadoTipoDocumento, a_int_id_subtipoDocumento, a_int_id_tipodocumento, a_int_id_moneda, a_int_id_documento As Integer

        Public Sub New(ByVal p_int_id As Integer, ByVal p_int_usuario As Integer)
            datos.s_cargar(Me, p_int_id)
        End Sub
    End Class

    Public Class doc_estadoTipoDocumento
        Public a_int_orden As Integer

        Public Sub New(ByVal p_int_id As Integer, ByVal p_int_usuario As Integer)
            datos.s_cargar(Me, p_int_id)
        End Sub

        ''' <summary>
        ''' Lists the empresa's states through f_dtt_listar, so the filter and order text go into
        ''' the SQL as given.
        ''' </summary>
        Public Shared Function f_dttdoc_estadoTipoDocumentos(ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_campos As String, ByVal p_str_empresa As String) As DataTable
            Return datos.f_dtt_listar("doc_estadoTipoDocumento", p_str_filtro, p_str_orden, p_str_campos, p_str_empresa)
        End Function
    End Class

    Public Class doc_subtipoDocumento
        Public a_int_id_tipoDocumento As Integer

        Public Sub New(ByVal p_int_id As Integer, ByVal p_int_usuario As Integer)
            datos.s_cargar(Me, p_int_id)
        End Sub
    End Class

    Public Class doc_tipoDocumento
        Public a_bol_esSalida As Boolean

        Public Sub New(ByVal p_int_id As Integer, ByVal p_int_usuario As Integer)
            datos.s_cargar(Me, p_int_id)
        End Sub
    End Class

    ''' <summary>
    ''' Exchange rate of a currency, read from its cambio column.
    ''' </summary>
    Public Class gen_moneda
        Public a_dbl_cambio As Double

        Public Sub New(ByVal p_int_id As Integer, ByVal p_int_usuario As Integer)
            datos.s_cargar(Me, p_int_id)
        End Sub
    End Class

    ''' <summary>
    ''' This and the following list classes only fix the table name passed to f_dtt_listar.
    ''' </summary>
    Public Class gen_envioCorreo
        Public Shared Function f_dttgen_envioCorreos(ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_campos As String, ByVal p_str_empresa As String) As DataTable
            Return datos.f_dtt_listar("gen_envioCorreo", p_str_filtro, p_str_orden, p_str_campos, p_str_empresa)
        End Function
    End Class

    Public Class cnt_visitaFija
        Public Shared Function f_dttcnt_visitaFijas(ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_campos As String, ByVal p_str_empresa As String) As DataTable
            Return datos.f_dtt_listar("cnt_visitaFija", p_str_filtro, p_str_orden, p_str_campos, p_str_empresa)
        End Function
    End Class

    Public Class equ_trazabilidad
        Public Shared Function f_dttequ_trazabilidades(ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_campos As String, ByVal p_str_empresa As String) As DataTable
            Return datos.f_dtt_listar("equ_trazabilidad", p_str_filtro, p_str_orden, p_str_campos, p_str_empresa)
        End Function
    End Class

    Public Class gen_config
        Public Shared Function f_dttgen_configes(ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_campos As String, ByVal p_str_empresa As String) As DataTable
            Return datos.f_dtt_listar("gen_config", p_str_filtro, p_str_orden, p_str_campos, p_str_empresa)
        End Function
    End Class

    Public Class doc_motivo
        Public Shared Function f_dttdoc_motivos(ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_campos As String, ByVal p_str_empresa As String) As DataTable
            Return datos.f_dtt_listar("doc_motivo", p_str_filtro, p_str_orden, p_str_campos, p_str_empresa)
        End Function
    End Class

End Namespace
