''' <summary>
''' Checks a group's timetable against the student's enrolment.
''' </summary>
Public Class CVerificaEmpalmes
    Private cadena As String

    Public Sub New(ByVal cadena As String)
        Me.cadena = cadena
    End Sub

    ''' <summary>
    ''' The names of the enrolled subjects that share a day with the group and overlap its hours,
    ''' one a line, or "" when none does. Touching ends do not clash, and two modular groups clash
    ''' only when their date ranges overlap too.
    ''' </summary>
    Public Function Verifica_Empalme(ByVal hora_inicio As String, ByVal hora_final As String, ByVal dias As String, ByVal clave_unica As String, ByVal ciclo As String, ByVal periodo As String, ByVal tipo As Short, ByVal plan As Short, ByVal carrera As String, ByVal generacion As Short, ByVal vigencia_i As String, ByVal vigencia_f As String, ByVal modular As Boolean) As String
        Dim sqlconexion As New SqlConnection(cadena)
        Dim sqldata As New SqlDataAdapter("Consulta_InscripcionesxClaveUnica", sqlconexion)
        sqldata.SelectCommand.CommandType = CommandType.StoredProcedure
        sqldata.SelectCommand.Parameters.Add("@clave", SqlDbType.Int).Value = clave_unica
        sqldata.SelectCommand.Parameters.Add("@ciclo", SqlDbType.Char, 9).Value = ciclo
        sqldata.SelectCommand.Parameters.Add("@periodo", SqlDbType.Char, 2).Value = periodo
        sqldata.SelectCommand.Parameters.Add("@plan", SqlDbType.Int).Value = plan
        sqldata.SelectCommand.Parameters.Add("@carrera", SqlDbType.Char, 3).Value = carrera
        sqldata.SelectCommand.Parameters.Add("@generacion", SqlDbType.Int).Value = generacion
        Dim empalmes As String = ""
        Try
            Dim dt_inscripciones As New DataTable
            sqldata.Fill(dt_inscripciones)
            For Each inscrita As DataRow In dt_inscripciones.Rows
                If Not CStr(inscrita("dias")).Intersect(dias).Any() Then Continue For
                If CDbl(hora_final) <= CDbl(inscrita("hora_inicio")) OrElse CDbl(hora_inicio) >= CDbl(inscrita("hora_final")) Then Continue For
                If modular AndAlso CBool(inscrita("modular")) AndAlso _
                   (CDate(inscrita("vigencia_inicial")) > CDate(vigencia_f) OrElse CDate(inscrita("vigencia_final")) < CDate(vigencia_i)) Then Continue For
                empalmes &= inscrita("nombre_materia") & vbNewLine
            Next
        Catch ex As Exception
            empalmes = "Ocurrió un error al verificar los empalmes: " & ex.Message
        Finally
            sqldata.Dispose()
            sqlconexion.Close()
        End Try
        Return empalmes
    End Function
End Class
