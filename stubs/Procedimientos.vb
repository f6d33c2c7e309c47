' STAND-IN: the stored procedures of the school's SQL Server database, computed from the tables of
' a data file (a DataSet XML, escolar.xml) that is loaded at start. What the writing procedures add
' or change stays in memory for as long as the server runs.

Public Class Procedimientos
    ''' <summary>The tables of the data file, with what the writing procedures changed.</summary>
    Public ReadOnly Tablas As New DataSet
    ''' <summary>The local port the server listens on.</summary>
    Public Puerto As Integer

    Public Sub New(ByVal archivo As String)
        Tablas.ReadXml(archivo)
    End Sub

    ''' <summary>
    ''' Runs one procedure and returns its result tables. An unknown procedure, like a failing one,
    ''' throws, and the client gets the message as a SqlException.
    ''' </summary>
    Public Function Ejecuta(ByVal nombre As String, ByVal p As Dictionary(Of String, Object)) As List(Of DataTable)
        SyncLock Tablas
            Select Case nombre
                Case "Consulta_GruposxCicloxPeriodoxCarreraxHoraxDia2"
                    Return {TablaGrupos(Grupos(p, "")), Talleres(""), UltimoTaller(p, ""), Cupos()}.ToList()
                Case "Consulta_Grupos_Inscripcion"
                    Return {TablaGrupos(Grupos(p, Texto(p, "@materia"))), Talleres(Texto(p, "@materia")), UltimoTaller(p, Texto(p, "@materia")), Cupos(), Kardex(p), CuposxMateria(p)}.ToList()
                Case "Busca_Capacidades_Materia_ComunxGrupo"
                    Return CapacidadesComunes(p)
                Case "Consulta_Num_Inscritos_Materia_Grupo2"
                    Return {NumInscritos(p)}.ToList()
                Case "Consulta_InscripcionesxClaveUnica"
                    Return {Inscripciones(p)}.ToList()
                Case "Consulta_Autorizaciones_Materias"
                    Return {Copia(Renglones("autorizacion_rev").Where(Function(r) Campo(r, "clave_unica") = Texto(p, "@clave")), "clave_materia_inscribir", "clave_materia_revalidada", "profesor", "materia", "clave_ciclo_escolar", "periodo", "fecha_autorizacion"), _
                            Copia(Renglones("autorizacion").Where(Function(r) Campo(r, "clave_unica") = Texto(p, "@clave")), "clave_materia", "profesor", "materia", "nombre", "clave_ciclo_escolar", "periodo", "fecha_autorizacion", "clave_tipo_autorizacion#")}.ToList()
                Case "Inserta_Inscripcion"
                    Return {InsertaInscripcion(p)}.ToList()
                Case "Actualiza_Inscripcion"
                    Return {ActualizaInscripcion(p)}.ToList()
                Case "Inserta_ListaEspera"
                    Tablas.Tables("lista_espera").Rows.Add(Nueva("lista_espera", "clave_unica", Texto(p, "@clave"), "clave_materia", Texto(p, "@materia"), "ciclo", Texto(p, "@ciclo"), _
                                                             "periodo", Texto(p, "@periodo"), "motivo", Texto(p, "@motivo"), "usuario", Texto(p, "@usuario")))
                    Return New List(Of DataTable)
                Case "Ordena_Sobrecupo_AutorizacionAlumnos"
                    Dim sobrecupo As DataRow = Renglones("sobrecupo").FirstOrDefault(Function(r) EsGrupo(r, Texto(p, "@materia"), Texto(p, "@grupo"), p))
                    Return {Una("Sobrecupo#", If(sobrecupo Is Nothing, "0", Campo(sobrecupo, "sobrecupo"))), Una("Solicitudes#", If(sobrecupo Is Nothing, "0", Campo(sobrecupo, "solicitudes")))}.ToList()
                Case "Consulta_Proceso_Calendario"
                    Return {Copia(Renglones("calendario").Where(Function(r) CDate(Campo(r, "inicio")) <= CDate(p("@fecha")) AndAlso CDate(p("@fecha")) <= CDate(Campo(r, "fin"))), "id_proceso#")}.ToList()
                Case "Consulta_Kardex_Materia"
                    Return {Kardex(p)}.ToList()
                Case "Consulta_Taller_Inscripcion"
                    Return TallerInscripcion(p)
                Case "Consulta_Grupos_Ingles"
                    Return GruposIngles(p)
            End Select
        End SyncLock
        Throw New InvalidOperationException("No existe el procedimiento almacenado '" & nombre & "'")
    End Function

#Region "TABLAS"
    Private Function Renglones(ByVal tabla As String) As IEnumerable(Of DataRow)
        If Not Tablas.Tables.Contains(tabla) Then Return New DataRow() {}
        Return Tablas.Tables(tabla).Rows.Cast(Of DataRow)()
    End Function

    Private Shared Function Campo(ByVal renglon As DataRow, ByVal columna As String) As String
        If Not renglon.Table.Columns.Contains(columna) OrElse renglon.IsNull(columna) Then Return ""
        Return CStr(renglon(columna))
    End Function

    Private Shared Function Texto(ByVal p As Dictionary(Of String, Object), ByVal nombre As String) As String
        Return If(p.ContainsKey(nombre) AndAlso p(nombre) IsNot DBNull.Value, CStr(p(nombre)), "")
    End Function

    ''' <summary>
    ''' An empty result table. A column name ending in "#" is Integer and one ending in "?"
    ''' Boolean; the others are text.
    ''' </summary>
    Private Shared Function Tabla(ByVal ParamArray columnas() As String) As DataTable
        Tabla = New DataTable
        For Each columna As String In columnas
            Tabla.Columns.Add(columna.TrimEnd("#"c, "?"c), If(columna.EndsWith("#"), GetType(Integer), If(columna.EndsWith("?"), GetType(Boolean), GetType(String))))
        Next
    End Function

    Private Shared Function Una(ByVal columna As String, ByVal valor As Object) As DataTable
        Una = Tabla(columna)
        Una.Rows.Add(valor)
    End Function

    ''' <summary>
    ''' A result table with the named columns of the given rows.
    ''' </summary>
    Private Shared Function Copia(ByVal origen As IEnumerable(Of DataRow), ByVal ParamArray columnas() As String) As DataTable
        Copia = Tabla(columnas)
        For Each renglon As DataRow In origen
            Dim nuevo As DataRow = Copia.NewRow()
            For Each columna As DataColumn In Copia.Columns
                If Campo(renglon, columna.ColumnName) <> "" Then nuevo(columna) = Campo(renglon, columna.ColumnName)
            Next
            Copia.Rows.Add(nuevo)
        Next
    End Function

    ''' <summary>
    ''' A new row of a data table from name/value pairs.
    ''' </summary>
    Private Function Nueva(ByVal tabla As String, ByVal ParamArray pares() As String) As DataRow
        Dim renglon As DataRow = Tablas.Tables(tabla).NewRow()
        For i As Integer = 0 To pares.Length - 1 Step 2
            renglon(pares(i)) = pares(i + 1)
        Next
        Return renglon
    End Function
#End Region

#Region "GRUPOS"
    Private Shared Function EsGrupo(ByVal renglon As DataRow, ByVal materia As String, ByVal grupo As String, ByVal p As Dictionary(Of String, Object)) As Boolean
        Return Campo(renglon, "clave_materia") = materia AndAlso Campo(renglon, "clave_grupo") = grupo AndAlso _
               Campo(renglon, "ciclo") = Texto(p, "@ciclo") AndAlso Campo(renglon, "periodo") = Texto(p, "@periodo")
    End Function

    ''' <summary>
    ''' The schedule rows of the cycle's groups for the career (its own, and the common ones it
    ''' shares), of one subject when materia is given, and of one group when @grupo is.
    ''' </summary>
    Private Function Grupos(ByVal p As Dictionary(Of String, Object), ByVal materia As String) As IEnumerable(Of DataRow)
        Return Renglones("grupo").Where(Function(g) Campo(g, "ciclo") = Texto(p, "@ciclo") AndAlso Campo(g, "periodo") = Texto(p, "@periodo") AndAlso _
                                            Campo(g, "plan") = Texto(p, "@plan") AndAlso (materia = "" OrElse Campo(g, "clave_materia") = materia) AndAlso _
                                            (Texto(p, "@grupo") = "" OrElse Campo(g, "clave_grupo") = Texto(p, "@grupo")) AndAlso _
                                            (Campo(g, "clave_carrera_materia") = Texto(p, "@carrera") OrElse _
                                             Renglones("comun").Any(Function(c) Campo(c, "clave_materia") = Campo(g, "clave_materia") AndAlso Campo(c, "clave_grupo") = Campo(g, "clave_grupo") AndAlso Campo(c, "clave_carrera") = Texto(p, "@carrera"))))
    End Function

    Private Function NombreMateria(ByVal materia As String) As String
        Dim encontrada As DataRow = Renglones("materia").FirstOrDefault(Function(m) Campo(m, "clave_materia") = materia)
        Return If(encontrada Is Nothing, "", Campo(encontrada, "nombre"))
    End Function

    Private Function TablaGrupos(ByVal grupos As IEnumerable(Of DataRow)) As DataTable
        TablaGrupos = Copia(grupos, "clave_materia", "clave_grupo", "cve_gpo", "materia", "rpe_profesor", "profesor", "dias", "horario", "hora_inicio#", "hora_final#", "salon", "capacidad#", _
                            "capacidad_intermedia#", "clave_carrera_materia", "clave_paquete", "vigencia_inicial", "vigencia_final", "modular?", "ingles?")
        For Each grupo As DataRow In TablaGrupos.Rows
            grupo("cve_gpo") = grupo("clave_materia") & "-" & grupo("clave_grupo")
            grupo("materia") = NombreMateria(grupo("clave_materia"))
            grupo("horario") = grupo("hora_inicio") & ".00-" & grupo("hora_final") & ".00"
        Next
    End Function

    Private Function Talleres(ByVal materia As String) As DataTable
        Return Copia(Renglones("taller").Where(Function(t) materia = "" OrElse Campo(t, "clave_materia") = materia), "clave_materia", "nivel#")
    End Function

    Private Function Cupos() As DataTable
        Return Copia(Renglones("cupo"), "nivel_materia#", "cupo_total_activo#")
    End Function

    ''' <summary>
    ''' The student's kardex rows of workshops (of one when materia is given), newest first.
    ''' </summary>
    Private Function UltimoTaller(ByVal p As Dictionary(Of String, Object), ByVal materia As String) As DataTable
        Dim claves_taller As IEnumerable(Of String) = Talleres(materia).Rows.Cast(Of DataRow).Select(Function(t) CStr(t("clave_materia")))
        Return Copia(Renglones("kardex").Where(Function(k) Campo(k, "clave_unica") = Texto(p, "@clave") AndAlso claves_taller.Contains(Campo(k, "clave_materia")) AndAlso Campo(k, "rpe_profesor") <> "") _
                                        .OrderByDescending(Function(k) Campo(k, "clave_ciclo_escolar") & Campo(k, "periodo")), "clave_materia", "rpe_profesor", "profesor")
    End Function

    Private Function Kardex(ByVal p As Dictionary(Of String, Object)) As DataTable
        Return Copia(Renglones("kardex").Where(Function(k) Campo(k, "clave_unica") = Texto(p, "@clave") AndAlso Campo(k, "clave_materia") = Texto(p, "@materia")) _
                                        .OrderBy(Function(k) Campo(k, "clave_ciclo_escolar") & Campo(k, "periodo")), "clave_tipo_examen#", "clave_ciclo_escolar", "periodo", "numero_oportunidad#")
    End Function

    Private Function CuposxMateria(ByVal p As Dictionary(Of String, Object)) As DataTable
        Return Copia(Renglones("comun").Where(Function(c) Campo(c, "clave_materia") = Texto(p, "@materia") AndAlso Campo(c, "clave_carrera") = Texto(p, "@carrera")), "clave_materia", "clave_grupo", "cupoxMateria#")
    End Function

    ''' <summary>
    ''' The enrolled students of a group, of one career when carrera is given.
    ''' </summary>
    Private Function Inscritos(ByVal materia As String, ByVal grupo As String, ByVal p As Dictionary(Of String, Object), Optional ByVal carrera As String = "") As Integer
        Return Renglones("inscripcion").Count(Function(i) EsGrupo(i, materia, grupo, p) AndAlso Campo(i, "edo") = "1" AndAlso (carrera = "" OrElse Campo(i, "carrera") = carrera))
    End Function

    ''' <summary>
    ''' Flag table (1 common, 0 not, -1 when the subject has no groups in the cycle); for a common
    ''' subject, the capacities and enrolled of the career's groups and the capacities of every
    ''' career.
    ''' </summary>
    Private Function CapacidadesComunes(ByVal p As Dictionary(Of String, Object)) As List(Of DataTable)
        Dim materia As String = Texto(p, "@materia")
        If Not Renglones("grupo").Any(Function(g) Campo(g, "clave_materia") = materia AndAlso Campo(g, "ciclo") = Texto(p, "@ciclo") AndAlso Campo(g, "periodo") = Texto(p, "@periodo")) Then Return {Una("resultado#", -1)}.ToList()
        Dim comunes As IEnumerable(Of DataRow) = Renglones("comun").Where(Function(c) Campo(c, "clave_materia") = materia AndAlso (Texto(p, "@grupo") = "" OrElse Campo(c, "clave_grupo") = Texto(p, "@grupo")))
        If Not comunes.Any() Then Return {Una("resultado#", 0)}.ToList()
        Dim carrera As DataTable = Copia(comunes.Where(Function(c) Campo(c, "clave_carrera") = Texto(p, "@carrera")), "clave_grupo", "cupoxMateria#", "inscritosxcarrera#")
        For Each grupo As DataRow In carrera.Rows
            grupo("inscritosxcarrera") = Inscritos(materia, grupo("clave_grupo"), p, Texto(p, "@carrera"))
        Next
        Return {Una("resultado#", 1), carrera, Copia(comunes, "clave_grupo", "clave_carrera", "cupoxMateria#")}.ToList()
    End Function

    ''' <summary>
    ''' Enrolled count of each group of the subject that has any; -1 for a subject not in the
    ''' catalogue.
    ''' </summary>
    Private Function NumInscritos(ByVal p As Dictionary(Of String, Object)) As DataTable
        Dim materia As String = Texto(p, "@clave")
        If NombreMateria(materia) = "" Then Return Una("clave_materia#", -1)
        NumInscritos = Tabla("clave_materia", "clave_grupo", "inscritos#")
        For Each grupo As String In Renglones("inscripcion").Where(Function(i) Campo(i, "clave_materia") = materia AndAlso Campo(i, "edo") = "1").Select(Function(i) Campo(i, "clave_grupo")).Distinct()
            If Inscritos(materia, grupo, p) > 0 Then NumInscritos.Rows.Add(materia, grupo, Inscritos(materia, grupo, p))
        Next
    End Function
#End Region

#Region "INSCRIPCIONES"
    ''' <summary>
    ''' The student's enrolments of the cycle, one row a schedule row of the enrolled group.
    ''' </summary>
    Private Function Inscripciones(ByVal p As Dictionary(Of String, Object)) As DataTable
        Inscripciones = Tabla("clave_materia", "clave_grupo", "dias", "hora_inicio#", "hora_final#", "vigencia_inicial", "vigencia_final", "modular?", "nombre_materia")
        For Each inscripcion As DataRow In Renglones("inscripcion").Where(Function(i) Campo(i, "clave_unica") = Texto(p, "@clave") AndAlso EsGrupo(i, Campo(i, "clave_materia"), Campo(i, "clave_grupo"), p) AndAlso Campo(i, "edo") = "1")
            For Each horario As DataRow In Renglones("grupo").Where(Function(g) EsGrupo(g, Campo(inscripcion, "clave_materia"), Campo(inscripcion, "clave_grupo"), p))
                Inscripciones.Rows.Add(Campo(horario, "clave_materia"), Campo(horario, "clave_grupo"), Campo(horario, "dias"), Campo(horario, "hora_inicio"), Campo(horario, "hora_final"), _
                                       Campo(horario, "vigencia_inicial"), Campo(horario, "vigencia_final"), Campo(horario, "modular"), NombreMateria(Campo(horario, "clave_materia")))
            Next
        Next
    End Function

    Private Shared Function Resultado(ByVal valor As Integer, ByVal mensaje As String) As DataTable
        Resultado = Tabla("resultado#", "mensaje")
        Resultado.Rows.Add(valor, mensaje)
    End Function

    ''' <summary>
    ''' Refuses a subject the student already has enrolled in the cycle and a group whose enrolled
    ''' count has reached @cupo; else writes the enrolment.
    ''' </summary>
    Private Function InsertaInscripcion(ByVal p As Dictionary(Of String, Object)) As DataTable
        Dim materia As String = Texto(p, "@materia"), grupo As String = Texto(p, "@grupo")
        If Renglones("inscripcion").Any(Function(i) Campo(i, "clave_unica") = Texto(p, "@clave") AndAlso EsGrupo(i, materia, Campo(i, "clave_grupo"), p) AndAlso Campo(i, "edo") = "1") Then
            Return Resultado(0, "La materia " & NombreMateria(materia) & " ya está inscrita")
        End If
        If Inscritos(materia, grupo, p) >= CInt(p("@cupo")) Then Return Resultado(0, "El grupo " & materia & "-" & grupo & " ya está SATURADO")
        Tablas.Tables("inscripcion").Rows.Add(Nueva("inscripcion", "clave_unica", Texto(p, "@clave"), "clave_materia", materia, "clave_grupo", grupo, "ciclo", Texto(p, "@ciclo"), _
                                                 "periodo", Texto(p, "@periodo"), "edo", "1", "carrera", Texto(p, "@carrera"), "revalidada", Texto(p, "@revalidada"), _
                                                 "paquete", Texto(p, "@paquete"), "usuario", Texto(p, "@usuario"), "modalidad", Texto(p, "@modalidad")))
        Return Resultado(1, "")
    End Function

    ''' <summary>
    ''' Turns the student's pending request of the subject into an enrolment in @grupo, unless the
    ''' group is full.
    ''' </summary>
    Private Function ActualizaInscripcion(ByVal p As Dictionary(Of String, Object)) As DataTable
        Dim materia As String = Texto(p, "@materia"), grupo As String = Texto(p, "@grupo")
        Dim solicitud As DataRow = Renglones("inscripcion").FirstOrDefault(Function(i) Campo(i, "clave_unica") = Texto(p, "@clave") AndAlso Campo(i, "clave_materia") = materia AndAlso _
                                                                               Campo(i, "ciclo") = Texto(p, "@ciclo") AndAlso Campo(i, "periodo") = Texto(p, "@periodo") AndAlso Campo(i, "edo") = "0")
        If solicitud Is Nothing Then Return Resultado(0, "No existe solicitud de la materia " & NombreMateria(materia))
        Dim horario As DataRow = Renglones("grupo").FirstOrDefault(Function(g) EsGrupo(g, materia, grupo, p))
        If horario Is Nothing OrElse Inscritos(materia, grupo, p) >= CInt(Campo(horario, "capacidad")) Then Return Resultado(0, "El grupo " & materia & "-" & grupo & " ya está SATURADO")
        solicitud("clave_grupo") = grupo
        solicitud("edo") = Texto(p, "@edo")
        Return Resultado(1, "")
    End Function

    ''' <summary>
    ''' 0 the workshop (empty for a subject that is none), 1 the student's earlier workshops of the
    ''' subject with their professors, 2 the professor's group with its capacities and enrolled.
    ''' </summary>
    Private Function TallerInscripcion(ByVal p As Dictionary(Of String, Object)) As List(Of DataTable)
        Dim materia As String = Texto(p, "@materia")
        Dim grupos As DataTable = Copia(Renglones("grupo").Where(Function(g) EsGrupo(g, materia, Campo(g, "clave_grupo"), p) AndAlso Campo(g, "rpe_profesor") = Texto(p, "@rpe")) _
                                        .GroupBy(Function(g) Campo(g, "clave_grupo")).Select(Function(g) g.First()), "clave_grupo", "capacidad#", "capacidad_intermedia#", "inscritos#")
        For Each grupo As DataRow In grupos.Rows
            grupo("inscritos") = Inscritos(materia, grupo("clave_grupo"), p)
        Next
        Return {Talleres(materia), UltimoTaller(p, materia), grupos}.ToList()
    End Function

    ''' <summary>
    ''' 0 the English department's answer (101 for a student it does not know), 1 the groups it
    ''' offers the student, one row a day/hour entry.
    ''' </summary>
    Private Function GruposIngles(ByVal p As Dictionary(Of String, Object)) As List(Of DataTable)
        Dim alumno As DataRow = Renglones("alumno").FirstOrDefault(Function(a) Campo(a, "clave_unica") = Texto(p, "@clave"))
        Dim respuesta As DataTable = Tabla("codigo#", "mensaje")
        If alumno Is Nothing Then respuesta.Rows.Add(101, "Alumno no registrado") Else respuesta.Rows.Add(Campo(alumno, "codigo_dui"), Campo(alumno, "mensaje_dui"))
        Return {respuesta, Copia(Renglones("ingles").Where(Function(i) alumno IsNot Nothing AndAlso Campo(i, "clave_unica") = Texto(p, "@clave")), _
                                 "clave#", "materia", "grupo", "id#", "ubicacion", "dias", "horai", "horaf")}.ToList()
    End Function
#End Region

End Class
