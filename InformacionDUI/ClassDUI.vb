''' <summary>
''' The English groups that the English department offers a student.
''' </summary>
Public Class ClassDUI

    Public Structure DIASXHORAINGLES
        ''' <summary>Days as digits; horai and horaf as "HH:MM".</summary>
        Dim dias, horai, horaf As String
    End Structure

    Public Structure GRUPOSINGLES
        Dim clave As Integer
        Dim materia, grupo As String
        Dim id As Integer
        Dim ubicacion As String
        Dim lista_DIASXHORAINGLES As List(Of DIASXHORAINGLES)
    End Structure

    ''' <summary>
    ''' The department's answer: codigo 0 is success; 101 to 105, 107 and 109 are refusals
    ''' explained by mensaje.
    ''' </summary>
    Public Structure info
        Dim codigo As Integer
        Dim mensaje As String
    End Structure

    ''' <summary>
    ''' Reads the groups offered to the student, one entry a group with its day/hour rows. A failed
    ''' query leaves the list empty and says why in msgError.
    ''' </summary>
    Public Function PruebaGruposDisponiblesV3(ByVal clave_unica As Integer, ByVal facultad As String, ByRef informacion As info, ByVal prueba As Boolean, ByRef msgError As String, ByVal sqlconexion As SqlConnection) As List(Of GRUPOSINGLES)
        Dim grupos As New List(Of GRUPOSINGLES)
        Dim sqldata As New SqlDataAdapter("Consulta_Grupos_Ingles", sqlconexion)
        sqldata.SelectCommand.CommandType = CommandType.StoredProcedure
        sqldata.SelectCommand.Parameters.Add("@clave", SqlDbType.Int).Value = clave_unica
        sqldata.SelectCommand.Parameters.Add("@facultad", SqlDbType.Char, 3).Value = facultad
        Try
            Dim ds As New DataSet
            sqldata.Fill(ds)
            informacion.codigo = CInt(ds.Tables(0).Rows(0)("codigo"))
            informacion.mensaje = CStr(ds.Tables(0).Rows(0)("mensaje"))
            For Each renglon As DataRow In ds.Tables(1).Rows
                Dim indice As Integer = grupos.FindIndex(Function(g) g.id = CInt(renglon("id")))
                If indice < 0 Then
                    grupos.Add(New GRUPOSINGLES With {.clave = CInt(renglon("clave")), .materia = CStr(renglon("materia")), .grupo = CStr(renglon("grupo")), _
                                                      .id = CInt(renglon("id")), .ubicacion = CStr(renglon("ubicacion")), .lista_DIASXHORAINGLES = New List(Of DIASXHORAINGLES)})
                    indice = grupos.Count - 1
                End If
                grupos(indice).lista_DIASXHORAINGLES.Add(New DIASXHORAINGLES With {.dias = CStr(renglon("dias")), .horai = CStr(renglon("horai")), .horaf = CStr(renglon("horaf"))})
            Next
        Catch ex As Exception
            msgError = "Ocurrió un error al consultar los grupos de inglés: " & ex.Message
        Finally
            sqldata.Dispose()
            sqlconexion.Close()
        End Try
        Return grupos
    End Function
End Class
