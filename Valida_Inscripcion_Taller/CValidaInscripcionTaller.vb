''' <summary>
''' The workshop rules of an enrolment.
''' </summary>
Public Class CValidaInscripcionTaller
    ''' <summary>
    ''' Connection string for the workshop check; each call builds its own SqlConnection from it and
    ''' closes it in Finally, so no connection stays open between calls.
    ''' </summary>
    Private cadena As String

    Public Sub New(ByVal cadena As String)
        Me.cadena = cadena
    End Sub

    ''' <summary>
    ''' True for a subject that is no workshop. A workshop is refused, with a message, when the
    ''' student already took it with the same professor, or when the professor's group is full:
    ''' under intermediate capacity (obj_cupos 0) its capacidad_intermedia counts, else capacidad.
    ''' </summary>
    Public Function Valida_Inscripcion_Taller2(ByVal clave_materia As String, ByVal carrera_materia As String, ByVal rpe_profesor As String, ByVal ciclo As String, ByVal periodo As String, ByVal clave_unica As String, ByVal plan As Short, ByVal obj_cupos As Integer, _
                                               ByVal autorizado As Boolean, ByVal sin_mensajes As Boolean, ByVal texto As String, ByVal grado As String, ByVal nivel_materia As Short, ByVal por_paquete As Boolean, ByVal tipo As String) As Boolean
        Dim sqlconexion As New SqlConnection(cadena)
        Dim sqldata As New SqlDataAdapter("Consulta_Taller_Inscripcion", sqlconexion)
        sqldata.SelectCommand.CommandType = CommandType.StoredProcedure
        ' clave_unica and clave_materia arrive as strings but go into Int parameters; they are
        ' converted when Fill runs the command, so a non-numeric value fails inside the Try and
        ' refuses.
        sqldata.SelectCommand.Parameters.Add("@clave", SqlDbType.Int).Value = clave_unica
        sqldata.SelectCommand.Parameters.Add("@materia", SqlDbType.Int).Value = clave_materia
        sqldata.SelectCommand.Parameters.Add("@rpe", SqlDbType.VarChar, 10).Value = rpe_profesor
        sqldata.SelectCommand.Parameters.Add("@ciclo", SqlDbType.Char, 9).Value = ciclo
        sqldata.SelectCommand.Parameters.Add("@periodo", SqlDbType.Char, 2).Value = periodo
        sqldata.SelectCommand.Parameters.Add("@plan", SqlDbType.Int).Value = plan
        Try
            Dim ds As New DataSet
            sqldata.Fill(ds)
            ' Table 0 holds the subject's workshop row; when it is empty the subject is no
            ' workshop, so it passes before either refusal check runs.
            If ds.Tables(0).Rows.Count = 0 Then Return True
            For Each anterior As DataRow In ds.Tables(1).Rows
                ' Both keys are trimmed so that trailing spaces cannot hide a match; any earlier
                ' workshop row with this professor refuses.
                If CStr(anterior("rpe_profesor")).Trim = rpe_profesor.Trim Then
                    MessageBox.Show("NO es posible Inscribir TALLER, con el profesor que la llevó la oportunidad anterior." & vbNewLine & vbNewLine & anterior("profesor"), "AVISO", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Return False
                End If
            Next
            For Each grupo As DataRow In ds.Tables(2).Rows
                ' Worked example: with inscritos 20, capacidad_intermedia 20 and capacidad 30,
                ' obj_cupos 0 gives 20 >= 20, which refuses; obj_cupos 1 gives 20 < 30, which
                ' passes. Any nonzero obj_cupos uses capacidad.
                If CInt(grupo("inscritos")) >= CInt(If(obj_cupos = 0, grupo("capacidad_intermedia"), grupo("capacidad"))) Then
                    MessageBox.Show("El TALLER está SATURADO con ese profesor", "AVISO", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Return False
                End If
            Next
            ' Reached when no earlier attempt was with this professor and each of the professor's
            ' groups has room, which includes the case where the professor has no group.
            Return True
        Catch ex As Exception
            ' Any failure, such as a connection error, a missing table or a null cast, shows a
            ' generic error without its message and refuses.
            MessageBox.Show("Ocurrió un error al validar el TALLER", "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        Finally
            ' Finally runs after each Return inside the Try, so the adapter is disposed and the
            ' connection closed on every path.
            sqldata.Dispose()
            sqlconexion.Close()
        End Try
    End Function
End Class
