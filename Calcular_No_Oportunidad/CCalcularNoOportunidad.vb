''' <summary>
''' Works out which attempt at a subject the student is about to enrol, from the kardex.
''' </summary>
Public Class CCalcularNoOportunidad
    Private clave_unica, clave_materia, ciclo, periodo, cadena, carrera As String
    Private tipo, plan, maximo As Short

    Public Sub New(ByVal clave_unica As String, ByVal clave_materia As String, ByVal ciclo As String, ByVal periodo As String, ByVal cadena As String, ByVal tipo As Short, ByVal carrera As String, ByVal plan As Short, ByVal maximo As Short)
        Me.clave_unica = clave_unica
        Me.clave_materia = clave_materia
        Me.ciclo = ciclo
        Me.periodo = periodo
        Me.cadena = cadena
        Me.tipo = tipo
        Me.carrera = carrera
        Me.plan = plan
        Me.maximo = maximo
    End Sub

    ''' <summary>
    ''' Reads the student's kardex rows of the subject and sets oportunidad to the attempt being
    ''' enrolled (see Cuenta_Oportunidad). A failed query leaves oportunidad at 0 and says why in
    ''' msgerror.
    ''' </summary>
    Public Sub Calcula_Oportunidad_Nueva(ByVal texto As String, ByRef oportunidad As Short, ByRef op_kard As Short, ByRef msgerror As String, ByVal generacion As Short)
        Dim sqlconexion As New SqlConnection(cadena)
        Dim sqldata As New SqlDataAdapter("Consulta_Kardex_Materia", sqlconexion)
        sqldata.SelectCommand.CommandType = CommandType.StoredProcedure
        sqldata.SelectCommand.Parameters.Add("@clave", SqlDbType.Int).Value = clave_unica
        sqldata.SelectCommand.Parameters.Add("@materia", SqlDbType.Int).Value = clave_materia
        sqldata.SelectCommand.Parameters.Add("@plan", SqlDbType.Int).Value = plan
        sqldata.SelectCommand.Parameters.Add("@carrera", SqlDbType.Char, 3).Value = carrera
        sqldata.SelectCommand.Parameters.Add("@generacion", SqlDbType.Int).Value = generacion
        Try
            Dim dt_kardex As New DataTable
            sqldata.Fill(dt_kardex)
            oportunidad = Cuenta_Oportunidad(dt_kardex, op_kard)
            If oportunidad < 1 Then msgerror = "La materia ya no puede inscribirse: se agotaron sus oportunidades"
        Catch ex As Exception
            oportunidad = 0
            msgerror = "Ocurrió un error al consultar el kardex: " & ex.Message
        Finally
            sqldata.Dispose()
            sqlconexion.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Counts attempts in kardex rows ordered by cycle and period. An ordinary exam (1) always
    ''' counts; an extraordinary (2) or special (3) one counts only when its cycle and period
    ''' differ from the last counted row; regularization (4) does not count. No attempt gives 1, one
    ''' gives 2, two give -1 (no right left) and three or more are returned as counted. op_kard ends
    ''' as numero_oportunidad of the last counted row.
    ''' </summary>
    Public Shared Function Cuenta_Oportunidad(ByVal dt_kardex As DataTable, ByRef op_kard As Short) As Short
        Dim contadas As Short = 0
        Dim ciclo_ultimo As String = "", periodo_ultimo As String = ""
        op_kard = 0
        For Each renglon As DataRow In dt_kardex.Rows
            Dim tipo_examen As Short = CShort(renglon("clave_tipo_examen"))
            Dim misma_oportunidad As Boolean = ciclo_ultimo = CStr(renglon("clave_ciclo_escolar")) AndAlso periodo_ultimo = CStr(renglon("periodo"))
            If tipo_examen = 1 OrElse ((tipo_examen = 2 OrElse tipo_examen = 3) AndAlso Not misma_oportunidad) Then
                ciclo_ultimo = CStr(renglon("clave_ciclo_escolar"))
                periodo_ultimo = CStr(renglon("periodo"))
                op_kard = CShort(renglon("numero_oportunidad"))
                contadas += 1
            End If
        Next
        Select Case contadas
            Case 0, 1
                Return contadas + 1
            Case 2
                Return -1
        End Select
        Return contadas
    End Function
End Class
