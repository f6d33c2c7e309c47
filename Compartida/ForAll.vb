Imports Calcular_Ciclo_Periodo

''' <summary>
''' Types and routines shared by the enrolment dialogs: the lists the host keeps in memory and the
''' stored procedures of the school database.
''' </summary>
Public Class ForAll

#Region "ENUMERACIONES"
    Public Enum EDOMATERIAS
        MATERIA_USADO_POR_PRE_INSCRIPCION
    End Enum

    ''' <summary>
    ''' NINGUNO (zero) means there is no enrolment to compare against.
    ''' </summary>
    Public Enum EDO_INSCRIPCION
        NINGUNO
        INSCRITA
    End Enum

    Public Enum TIPO_MODALIDAD_PRE
        NINGUNO = 0
        AUTORIZA_PROFE = 1
        MATERIA_ELECTIVA_OPTATIVA = 5
        MATERIA_NO_PROGRAMADA_CON_CLAVE = 6
    End Enum

    Public Enum TIPOS_PROCESOS
        INSCRIPCION
    End Enum

    Public Enum TIPOS_MATERIAS
        NORMAL
    End Enum

    Public Enum MODALIDAD
        NORMAL
    End Enum

    Public Enum PROCESO_CALENDARIO
        NINGUNO
        INSCRIPCION
        ALTAS_BAJAS
    End Enum

    Public Enum LOGTRAMITE
        NINGUNO
        INSCRIPCION
        ALTA
    End Enum

    Public Enum LOGAPLICACION
        PREINSCRIPCION
    End Enum

    Public Enum LOGPROCESO
        INSCRIPCION
    End Enum

    ''' <summary>
    ''' Zero is a plain enrolment; any other value is an enrolment made under an authorization.
    ''' </summary>
    Public Enum INSCRIPCIONES_AUTORIZACIONES
        NINGUNA
        TEMPORAL_POR_INDICACIONES
        PERSONAL_POR_INDICACIONES
    End Enum

    Public Enum PROCESO_REALIZAR
        INSCRIPCION
    End Enum

    ''' <summary>
    ''' Why a subject could not be enrolled, as written to the wait list.
    ''' </summary>
    Public Enum EVITA_INSCRIBIR
        PUEDE_INCSCRIBIR = 0
        EMPALMADAS = 1
        SATURADAS = 2
        SATURADAS_EMPALMADAS = 3
    End Enum
#End Region

#Region "ESTRUCTURAS"
    Public Structure MAT_PRE_INSCRITAA
        Dim ClaveMateriaPlan As String
        Dim ClaveMateria As String
        Dim Autorizada As Short
        Dim TipoMateriaRevalidacionNormal As TIPOS_MATERIAS
        Dim Incluyente As Boolean
        Dim ModalidadPreinscripcion As TIPO_MODALIDAD_PRE
        Dim Nivel As Short
    End Structure

    ''' <summary>
    ''' Clave is the subject taken; CLaveRevalidada is the subject it revalidates.
    ''' </summary>
    Public Structure MAT_REV_USADAA
        Private clave_materia As String
        Private clave_revalidada As String
        Private edo As EDOMATERIAS
        Private tipo_materia As TIPOS_MATERIAS
        Private incluyente As Boolean

        Public Sub New(ByVal clave As String, ByVal clave_revalidada As String, ByVal edo As EDOMATERIAS, ByVal tipo_materia As TIPOS_MATERIAS, ByVal incluyente As Boolean)
            clave_materia = clave
            Me.clave_revalidada = clave_revalidada
            Me.edo = edo
            Me.tipo_materia = tipo_materia
            Me.incluyente = incluyente
        End Sub

        Public ReadOnly Property Clave() As String
            Get
                Return clave_materia
            End Get
        End Property

        Public ReadOnly Property CLaveRevalidada() As String
            Get
                Return clave_revalidada
            End Get
        End Property
    End Structure

    Public Structure MAT_REV_PRE
        Private clave_revalidada As String

        Public Function Regresa_ClaveRevalidada() As String
            Return clave_revalidada
        End Function
    End Structure

    Public Structure MAT_REVALIDADAA
        Dim MateriaRevalidada As String
        Dim Plan As Short
        Dim MateriaLlevada As String
    End Structure

    ''' <summary>
    ''' One schedule row of the group marked for enrolment.
    ''' </summary>
    Public Structure GRUPO_INSCRITO
        Public ReadOnly clave_materia As String
        Public ReadOnly clave_grupo As String
        Private hora_inicio, hora_final, dias, texto, vigencia_i, vigencia_f As String
        Private modular As Boolean

        Public Sub New(ByVal clave_materia As String, ByVal clave_grupo As String, ByVal hora_inicio As String, ByVal hora_final As String, ByVal dias As String, ByVal texto As String, ByVal vigencia_i As String, ByVal vigencia_f As String, ByVal modular As Boolean)
            Me.clave_materia = clave_materia
            Me.clave_grupo = clave_grupo
            Me.hora_inicio = hora_inicio
            Me.hora_final = hora_final
            Me.dias = dias
            Me.texto = texto
            Me.vigencia_i = vigencia_i
            Me.vigencia_f = vigencia_f
            Me.modular = modular
        End Sub

        Public Function Regresa_Hora_Inicio() As String
            Return hora_inicio
        End Function

        Public Function Regresa_Hora_Final() As String
            Return hora_final
        End Function

        Public Function Regresa_Dias() As String
            Return dias
        End Function

        Public Function Regresa_vigencia_i() As String
            Return vigencia_i
        End Function

        Public Function Regresa_vigencia_f() As String
            Return vigencia_f
        End Function

        Public Function Regresa_modular() As Boolean
            Return modular
        End Function
    End Structure

    ''' <summary>
    ''' An element of list_materias: the subjects of the student's plan.
    ''' </summary>
    Public Class MATERIA
        Public ClaveMateria As String
        Public Nombre As String
        Public TipoMateria As TIPOS_MATERIAS
    End Class

    ''' <summary>
    ''' An element of list_matinscritas: a subject the student has enrolled.
    ''' </summary>
    Public Class MAT_INSCRITA
        Public ClaveMateria As String
        Public ClaveGrupo As String
        Public ClavePaquete As String
        Public ClaveRevalidada As String
        Public Nivel As Short
        Public Edo As Short
        Public TipoProceso As TIPOS_PROCESOS
    End Class

    ''' <summary>
    ''' An element of list_mat_solicita_alta: a subject with a pending enrolment request.
    ''' </summary>
    Public Class MAT_SOLICITA_ALTA
        Public ClaveMateria As String
        Public Usada As Boolean
    End Class
#End Region

#Region "LISTAS EN MEMORIA"
    ''' <summary>
    ''' True when an entry from index inicio on was taken as the subject clave_materia.
    ''' </summary>
    Public Function Existe_Materia_lmaterias_revalidadas(ByVal clave_materia As String, ByVal lmaterias_revalidadas As ArrayList, ByVal inicio As Short) As Boolean
        If lmaterias_revalidadas Is Nothing Then Return False
        For index As Integer = inicio To lmaterias_revalidadas.Count - 1
            If CType(lmaterias_revalidadas(index), MAT_REV_USADAA).Clave = clave_materia Then Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' True when the subject has a pending request that was not used yet.
    ''' </summary>
    Public Function Existe_Materia_Lista_Solicitadas(ByVal list_mat_solicita_alta As ArrayList, ByVal clave_materia As String) As Boolean
        If list_mat_solicita_alta Is Nothing Then Return False
        For Each solicitud As MAT_SOLICITA_ALTA In list_mat_solicita_alta
            If solicitud.ClaveMateria = clave_materia AndAlso Not solicitud.Usada Then Return True
        Next
        Return False
    End Function

    Public Function MarcarUsada_Lista_Mat_Solicita_Altas(ByVal list_mat_solicita_alta As ArrayList, ByVal clave_materia As String, ByVal usada As Boolean) As ArrayList
        For Each solicitud As MAT_SOLICITA_ALTA In list_mat_solicita_alta
            If solicitud.ClaveMateria = clave_materia Then solicitud.Usada = usada
        Next
        Return list_mat_solicita_alta
    End Function

    ''' <summary>
    ''' Sets the state and the revalidated key of the enrolled subject. list_rev is where the key
    ''' was found; an empty key leaves the stored one.
    ''' </summary>
    Public Function Cambiar_Edo_Inscripcion_List_Mat_Inscritas(ByVal list_matinscritas As ArrayList, ByVal clave_materia As String, ByVal edo As Short, ByVal clave_revalidada As String, ByVal list_rev As ArrayList) As ArrayList
        If list_matinscritas Is Nothing Then Return Nothing
        For Each inscrita As MAT_INSCRITA In list_matinscritas
            If inscrita.ClaveMateria = clave_materia Then
                inscrita.Edo = edo
                If clave_revalidada <> "" Then inscrita.ClaveRevalidada = clave_revalidada
            End If
        Next
        Return list_matinscritas
    End Function

    ''' <summary>
    ''' Adds the subject to the enrolled list, or moves it to the new group when it is already
    ''' there. The level comes from the pre-enrolment entry of the subject, and the revalidated key
    ''' from the revalidation list.
    ''' </summary>
    Public Sub Inserta_materia_lMaterias_Inscritas(ByVal clave_materia As String, ByRef list_matinscritas As ArrayList, ByVal list_mat_preinscritas As ArrayList, ByVal tipo_proceso As TIPOS_PROCESOS, ByVal list_rev As ArrayList, ByVal clave_paquete As String, ByVal clave_grupo As String)
        If list_matinscritas Is Nothing Then list_matinscritas = New ArrayList
        Dim inscrita As MAT_INSCRITA = Nothing
        For Each existente As MAT_INSCRITA In list_matinscritas
            If existente.ClaveMateria = clave_materia Then inscrita = existente
        Next
        If inscrita Is Nothing Then
            inscrita = New MAT_INSCRITA With {.ClaveMateria = clave_materia, .ClaveRevalidada = ""}
            list_matinscritas.Add(inscrita)
        End If
        inscrita.ClaveGrupo = clave_grupo
        inscrita.ClavePaquete = clave_paquete
        inscrita.TipoProceso = tipo_proceso
        If list_mat_preinscritas IsNot Nothing Then
            For Each preinscrita As MAT_PRE_INSCRITAA In list_mat_preinscritas
                If preinscrita.ClaveMateria = clave_materia OrElse preinscrita.ClaveMateriaPlan = clave_materia Then inscrita.Nivel = preinscrita.Nivel
            Next
        End If
        If list_rev IsNot Nothing Then
            For Each revalidada As MAT_REV_USADAA In list_rev
                If revalidada.Clave = clave_materia Then inscrita.ClaveRevalidada = revalidada.CLaveRevalidada
            Next
        End If
    End Sub

    Private Function Busca_Materia(ByVal clave_materia As String, ByVal list_materias As ArrayList) As MATERIA
        If list_materias IsNot Nothing Then
            For Each materia As MATERIA In list_materias
                If materia.ClaveMateria = clave_materia Then Return materia
            Next
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' The subject's name, or "" when it is not in the list.
    ''' </summary>
    Public Function Busca_Nombre_Materia2(ByVal clave_materia As String, ByVal list_materias As ArrayList) As String
        Dim materia As MATERIA = Busca_Materia(clave_materia, list_materias)
        Return If(materia Is Nothing, "", materia.Nombre)
    End Function

    Public Function Busca_ClaveTipoMateria(ByVal clave_materia As String, ByVal list_materias As ArrayList) As TIPOS_MATERIAS
        Dim materia As MATERIA = Busca_Materia(clave_materia, list_materias)
        Return If(materia Is Nothing, TIPOS_MATERIAS.NORMAL, materia.TipoMateria)
    End Function

    ''' <summary>
    ''' The capacity of the group for the career, from the capacity-per-subject table of the groups
    ''' query. encontro says whether the table has a row for the group.
    ''' </summary>
    Public Function RegresaCupoxMateria(ByVal dt_cupos As DataTable, ByVal grupo As DataRow, ByRef encontro As Boolean) As Integer
        encontro = False
        If dt_cupos IsNot Nothing Then
            For Each cupo As DataRow In dt_cupos.Rows
                If CStr(cupo("clave_materia")) = CStr(grupo("clave_materia")) AndAlso CStr(cupo("clave_grupo")) = CStr(grupo("clave_grupo")) Then
                    encontro = True
                    Return CInt(cupo("cupoxMateria"))
                End If
            Next
        End If
        Return 0
    End Function

    ''' <summary>
    ''' Adds "clave_materia|clave_grupo" of every group taught in English to lista.
    ''' </summary>
    Public Function Regresa_Materias_Ingles(ByVal dt_grupos As DataTable, ByVal lista As ArrayList) As ArrayList
        For Each grupo As DataRow In dt_grupos.Rows
            If CBool(grupo("ingles")) AndAlso Not lista.Contains(grupo("clave_materia") & "|" & grupo("clave_grupo")) Then
                lista.Add(grupo("clave_materia") & "|" & grupo("clave_grupo"))
            End If
        Next
        Return lista
    End Function

    ''' <summary>
    ''' The text shown after the professor's name: it marks a group taught in English.
    ''' </summary>
    Public Function Regresa_Texto_Materia_Aceptar(ByVal clave_materia As String, ByVal clave_grupo As String, ByVal lista As ArrayList) As String
        Return If(lista.Contains(clave_materia & "|" & clave_grupo), " (Idioma inglés)", "")
    End Function

    ''' <summary>
    ''' First (inicio) or last day of the cycle's period: period "01" runs from August to January,
    ''' any other from February to July of the cycle's second year.
    ''' </summary>
    Public Function CalcularVigenciasIngles(ByVal inicio As Boolean, ByVal cicloEscolar As CicloEscolar) As String
        Dim anio As Integer = CInt(cicloEscolar.Ciclo.Substring(0, 4))
        Dim primer_dia As Date = If(cicloEscolar.Periodo = "01", New Date(anio, 8, 1), New Date(anio + 1, 2, 1))
        Return If(inicio, primer_dia, primer_dia.AddMonths(6).AddDays(-1)).ToString("yyyy-MM-dd")
    End Function

    Public Function RetornaLogTramite(ByVal proceso As PROCESO_CALENDARIO) As LOGTRAMITE
        Select Case proceso
            Case PROCESO_CALENDARIO.INSCRIPCION
                Return LOGTRAMITE.INSCRIPCION
            Case PROCESO_CALENDARIO.ALTAS_BAJAS
                Return LOGTRAMITE.ALTA
        End Select
        Return LOGTRAMITE.NINGUNO
    End Function
#End Region

#Region "BASE DE DATOS"
    Private Shared Function Parametro(ByVal nombre As String, ByVal tipo As SqlDbType, ByVal valor As Object, Optional ByVal tamano As Integer = 0) As SqlParameter
        Parametro = New SqlParameter(nombre, tipo, tamano)
        Parametro.Value = valor
    End Function

    Private Shared Function ParametrosCiclo(ByVal cicloEscolar As CicloEscolar) As SqlParameter()
        Return {Parametro("@ciclo", SqlDbType.Char, cicloEscolar.Ciclo, 9), Parametro("@periodo", SqlDbType.Char, cicloEscolar.Periodo, 2)}
    End Function

    ''' <summary>
    ''' Runs the stored procedure and fills a DataSet with its result tables. The connection is
    ''' opened and closed here unless the caller already holds it open.
    ''' </summary>
    Private Shared Function Ejecuta_Procedimiento(ByVal sqlconexion As SqlConnection, ByVal procedimiento As String, ByVal ParamArray parametros() As SqlParameter) As DataSet
        Dim sqldata As New SqlDataAdapter(procedimiento, sqlconexion)
        sqldata.SelectCommand.CommandType = CommandType.StoredProcedure
        sqldata.SelectCommand.Parameters.AddRange(parametros)
        Dim abrir As Boolean = sqlconexion.State <> ConnectionState.Open
        Try
            If abrir Then sqlconexion.Open()
            Ejecuta_Procedimiento = New DataSet
            sqldata.Fill(Ejecuta_Procedimiento)
        Finally
            If abrir Then sqlconexion.Close()
            sqldata.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' The student's enrolments of the cycle: clave_materia, clave_grupo, dias, hora_inicio,
    ''' hora_final, vigencia_inicial, vigencia_final, modular and nombre_materia. An empty table
    ''' means none; an error sets hubo_error and mensaje and returns Nothing.
    ''' </summary>
    Public Function Consulta_InscripcionesxClaveUnica_BD(ByVal clave_unica As String, ByVal cicloEscolar As CicloEscolar, ByRef hubo_error As Boolean, ByRef mensaje As String, ByVal plan As Short, ByVal carrera As String, ByVal generacion As Short, ByVal cadena As String) As DataTable
        Dim ciclo() As SqlParameter = ParametrosCiclo(cicloEscolar)
        Try
            Return Ejecuta_Procedimiento(New SqlConnection(cadena), "Consulta_InscripcionesxClaveUnica", _
                Parametro("@clave", SqlDbType.Int, clave_unica), ciclo(0), ciclo(1), _
                Parametro("@plan", SqlDbType.Int, plan), Parametro("@carrera", SqlDbType.Char, carrera, 3), Parametro("@generacion", SqlDbType.Int, generacion)).Tables(0)
        Catch ex As Exception
            hubo_error = True
            mensaje = "Ocurrió un error al consultar la inscripción: " & ex.Message
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' The groups of a subject: 0 groups, 1 workshops, 2 last workshop enrolled, 3 capacity mode,
    ''' 4 the student's kardex of the subject, 5 capacity per subject and career. Returns Nothing
    ''' with a message when the subject has no groups, and sets hubo_error on a failed query. An
    ''' empty clave_grupo asks for every group.
    ''' </summary>
    Public Function Consulta_Grupos_Inscripcion_BD(ByVal clave_materia As String, ByVal cicloEscolar As CicloEscolar, ByRef hubo_error As Boolean, ByVal carrera As String, ByVal comun As Short, ByVal nivel As Short, ByRef mensaje As String, ByVal clave_unica As String, ByVal plan As Short, ByVal generacion As Short, ByVal clave_grupo As String, ByVal sqlconexion As SqlConnection) As DataSet
        Dim ciclo() As SqlParameter = ParametrosCiclo(cicloEscolar)
        Try
            Dim ds As DataSet = Ejecuta_Procedimiento(sqlconexion, "Consulta_Grupos_Inscripcion", _
                Parametro("@materia", SqlDbType.Int, clave_materia), ciclo(0), ciclo(1), Parametro("@carrera", SqlDbType.Char, carrera, 3), _
                Parametro("@clave", SqlDbType.Int, clave_unica), Parametro("@plan", SqlDbType.Int, plan), Parametro("@generacion", SqlDbType.Int, generacion), _
                Parametro("@grupo", SqlDbType.VarChar, clave_grupo, 3))
            If ds.Tables(0).Rows.Count > 0 Then Return ds
            mensaje = "NO existen grupos de la materia " & clave_materia & " en el ciclo " & cicloEscolar.Ciclo & "-" & cicloEscolar.Periodo
        Catch ex As Exception
            hubo_error = True
            mensaje = "Ocurrió un error al consultar los grupos: " & ex.Message
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Capacities per career of a subject common to several careers. The first cell is 1 for a
    ''' common subject (the whole DataSet is returned), 0 for one that is not (Nothing) and -1 for
    ''' an error (Nothing and hubo_error). An empty clave_grupo asks for every group.
    ''' </summary>
    Public Function Busca_Capacidades_Materia_comun_BD(ByVal clave_materia As String, ByVal cicloEscolar As CicloEscolar, ByRef hubo_error As Boolean, ByVal carrera As String, ByVal plan As Short, ByVal cadena As String, ByVal clave_grupo As String) As DataSet
        Dim ciclo() As SqlParameter = ParametrosCiclo(cicloEscolar)
        Try
            Dim ds As DataSet = Ejecuta_Procedimiento(New SqlConnection(cadena), "Busca_Capacidades_Materia_ComunxGrupo", _
                Parametro("@plan", SqlDbType.Int, plan), ciclo(0), ciclo(1), Parametro("@carrera", SqlDbType.Char, carrera, 3), _
                Parametro("@materia", SqlDbType.Int, clave_materia), Parametro("@grupo", SqlDbType.Char, clave_grupo, 3))
            Select Case CInt(ds.Tables(0).Rows(0)(0))
                Case 1
                    Return ds
                Case -1
                    hubo_error = True
            End Select
        Catch ex As Exception
            hubo_error = True
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Writes a wait-list entry for the subject, with the reason it could not be enrolled.
    ''' </summary>
    Public Function Inserta_ListaEspera_BD(ByVal clave_unica As String, ByVal clave_materia As String, ByVal cicloEscolar As CicloEscolar, ByVal activa As Boolean, ByVal motivo As EVITA_INSCRIBIR, ByVal plan As Short, ByVal carrera As String, ByVal generacion As Short, ByVal sqlconexion As SqlConnection, ByVal usuario As String) As Boolean
        Dim ciclo() As SqlParameter = ParametrosCiclo(cicloEscolar)
        Try
            Ejecuta_Procedimiento(sqlconexion, "Inserta_ListaEspera", Parametro("@clave", SqlDbType.Int, clave_unica), Parametro("@materia", SqlDbType.Int, clave_materia), _
                ciclo(0), ciclo(1), Parametro("@activa", SqlDbType.Bit, activa), Parametro("@motivo", SqlDbType.Int, motivo), Parametro("@plan", SqlDbType.Int, plan), _
                Parametro("@carrera", SqlDbType.Char, carrera, 3), Parametro("@generacion", SqlDbType.Int, generacion), Parametro("@usuario", SqlDbType.VarChar, usuario, 30))
            Return True
        Catch ex As Exception
            MessageBox.Show("Ocurrió un error al registrar la lista de espera", "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The student's authorizations: 0 by revalidation (clave_materia_inscribir,
    ''' clave_materia_revalidada, profesor, materia, clave_ciclo_escolar, periodo,
    ''' fecha_autorizacion), 1 the others (clave_materia, profesor, materia, nombre,
    ''' clave_ciclo_escolar, periodo, fecha_autorizacion, clave_tipo_autorizacion).
    ''' </summary>
    Public Function Consulta_Autorizaciones_Materias_BD(ByVal clave_unica As String, ByVal cicloEscolar As CicloEscolar, ByVal sqlconexion As SqlConnection, ByVal plan As Short, ByVal carrera As String, ByVal generacion As Short, ByRef [error] As String) As DataSet
        Dim ciclo() As SqlParameter = ParametrosCiclo(cicloEscolar)
        Try
            Return Ejecuta_Procedimiento(sqlconexion, "Consulta_Autorizaciones_Materias", Parametro("@clave", SqlDbType.Int, clave_unica), ciclo(0), ciclo(1), _
                Parametro("@plan", SqlDbType.Int, plan), Parametro("@carrera", SqlDbType.Char, carrera, 3), Parametro("@generacion", SqlDbType.Int, generacion))
        Catch ex As Exception
            [error] = "Ocurrió un error al consultar las autorizaciones"
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Runs a writing procedure whose answer is one row (resultado, mensaje): resultado 1 is
    ''' success, anything else a refusal explained by mensaje.
    ''' </summary>
    Private Shared Function Ejecuta_Escritura(ByRef mensaje As String, ByVal sqlconexion As SqlConnection, ByVal procedimiento As String, ByVal ParamArray parametros() As SqlParameter) As Boolean
        Try
            Dim respuesta As DataRow = Ejecuta_Procedimiento(sqlconexion, procedimiento, parametros).Tables(0).Rows(0)
            If CInt(respuesta("resultado")) = 1 Then Return True
            mensaje = CStr(respuesta("mensaje"))
        Catch ex As Exception
            mensaje = "Ocurrió un error al guardar la inscripción: " & ex.Message
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Turns the student's pending enrolment request of the subject into an enrolment in
    ''' clave_grupo with state edo.
    ''' </summary>
    Public Function Actualiza_inscripcion_BD(ByVal clave_unica As String, ByVal clave_materia As String, ByVal cicloEscolar As CicloEscolar, ByVal carrera_materia As String, ByVal sqlconexion As SqlConnection, ByVal edo As Short, ByVal clave_grupo As String, ByVal nivel As Short, ByRef mensaje As String, ByVal plan As Short, ByVal generacion As Short) As Boolean
        Dim ciclo() As SqlParameter = ParametrosCiclo(cicloEscolar)
        Return Ejecuta_Escritura(mensaje, sqlconexion, "Actualiza_Inscripcion", Parametro("@clave", SqlDbType.Int, clave_unica), Parametro("@materia", SqlDbType.Int, clave_materia), _
            ciclo(0), ciclo(1), Parametro("@carrera_materia", SqlDbType.Char, carrera_materia, 3), Parametro("@edo", SqlDbType.Int, edo), Parametro("@grupo", SqlDbType.Char, clave_grupo, 3), _
            Parametro("@nivel", SqlDbType.Int, nivel), Parametro("@plan", SqlDbType.Int, plan), Parametro("@generacion", SqlDbType.Int, generacion))
    End Function

    ''' <summary>
    ''' Enrols the student in the group. The database refuses, with mensaje, a group whose
    ''' enrolled count has reached cupo and a subject already enrolled in the cycle.
    ''' </summary>
    Public Function Inserta_inscripcion_BD(ByVal clave_unica As String, ByVal clave_materia As String, ByVal clave_grupo As String, ByVal cicloEscolar As CicloEscolar, ByVal carrera As String, ByVal cupo As Long, ByVal nivel As Short, ByVal tipo_modalidad As TIPO_MODALIDAD_PRE, _
                                           ByVal sqlconexion As SqlConnection, ByVal es_comun As Boolean, ByVal usuario As String, ByVal plan As Short, ByVal generacion As Short, ByVal aplicacion As LOGAPLICACION, _
                                           ByVal tramite As LOGTRAMITE, ByVal proceso As LOGPROCESO, ByVal proceso_calendario As PROCESO_CALENDARIO, ByVal carrera_materia As String, ByVal clave_materia_revalidada As String, _
                                           ByVal tipo_electiva As Short, ByVal clave_paquete As String, ByVal ingles As Boolean, ByRef mensaje As String, ByVal autorizacion As Boolean) As Boolean
        Dim ciclo() As SqlParameter = ParametrosCiclo(cicloEscolar)
        Return Ejecuta_Escritura(mensaje, sqlconexion, "Inserta_Inscripcion", Parametro("@clave", SqlDbType.Int, clave_unica), Parametro("@materia", SqlDbType.Int, clave_materia), _
            Parametro("@grupo", SqlDbType.Char, clave_grupo, 3), ciclo(0), ciclo(1), Parametro("@carrera", SqlDbType.Char, carrera, 3), Parametro("@cupo", SqlDbType.Int, cupo), _
            Parametro("@nivel", SqlDbType.Int, nivel), Parametro("@modalidad", SqlDbType.Int, tipo_modalidad), Parametro("@comun", SqlDbType.Bit, es_comun), _
            Parametro("@usuario", SqlDbType.VarChar, usuario, 30), Parametro("@plan", SqlDbType.Int, plan), Parametro("@generacion", SqlDbType.Int, generacion), _
            Parametro("@aplicacion", SqlDbType.Int, aplicacion), Parametro("@tramite", SqlDbType.Int, tramite), Parametro("@proceso", SqlDbType.Int, proceso), _
            Parametro("@calendario", SqlDbType.Int, proceso_calendario), Parametro("@carrera_materia", SqlDbType.Char, carrera_materia, 3), _
            Parametro("@revalidada", SqlDbType.VarChar, clave_materia_revalidada, 10), Parametro("@electiva", SqlDbType.Int, tipo_electiva), _
            Parametro("@paquete", SqlDbType.VarChar, clave_paquete, 10), Parametro("@ingles", SqlDbType.Bit, ingles), Parametro("@autorizacion", SqlDbType.Bit, autorizacion))
    End Function

    ''' <summary>
    ''' Overbooking of a group: table 0 Sobrecupo (places granted above capacity), table 1
    ''' Solicitudes (requests waiting). An error is handed back in mensaje.
    ''' </summary>
    Public Function Ordena_Sobrecupo_AutorizacionAlumnos_DB(ByVal clave_materia As String, ByVal clave_grupo As String, ByVal ciclo As String, ByVal periodo As String, ByVal sqlconexion As SqlConnection, ByRef mensaje As String) As DataSet
        Try
            Return Ejecuta_Procedimiento(sqlconexion, "Ordena_Sobrecupo_AutorizacionAlumnos", Parametro("@materia", SqlDbType.Int, clave_materia), _
                Parametro("@grupo", SqlDbType.Char, clave_grupo, 3), Parametro("@ciclo", SqlDbType.Char, ciclo, 9), Parametro("@periodo", SqlDbType.Char, periodo, 2))
        Catch ex As Exception
            mensaje = "Ocurrió un error al consultar el sobrecupo: " & ex.Message
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' The calendar process in force on fecha, NINGUNO when none is or the query fails.
    ''' </summary>
    Public Function RetornaProcesoCalendarioActual(ByVal sqlconexion As SqlConnection, ByVal fecha As Date) As PROCESO_CALENDARIO
        Try
            Dim procesos As DataTable = Ejecuta_Procedimiento(sqlconexion, "Consulta_Proceso_Calendario", Parametro("@fecha", SqlDbType.DateTime, fecha)).Tables(0)
            If procesos.Rows.Count > 0 Then Return CType(procesos.Rows(0)("id_proceso"), PROCESO_CALENDARIO)
        Catch ex As Exception
        End Try
        Return PROCESO_CALENDARIO.NINGUNO
    End Function
#End Region

End Class
