Imports Compartida

''' <summary>
''' The library's database members against the stand-in: what each returns from the data, and
''' their refusals.
''' </summary>
Public Class BaseDeDatosTests
    ''' <summary>
    ''' xUnit builds a new instance of the class for each test, so each test gets its own server:
    ''' NuevaBase passes port 0, loads the data file afresh and returns a connection string for the
    ''' port it got. Pooling=false gives each SqlConnection its own session.
    ''' </summary>
    Private ReadOnly cadena As String = NuevaBase()
    Private ReadOnly f As New ForAll

    ''' <summary>
    ''' Inscribe fixes every argument of Inserta_inscripcion_BD except student, subject, group and
    ''' capacity. It returns the library's verdict, and the refusal text comes back through mensaje.
    ''' Each call passes a new SqlConnection built from cadena.
    ''' </summary>
    Private Function Inscribe(ByVal alumno As String, ByVal materia As String, ByVal grupo As String, ByVal cupo As Integer, ByRef mensaje As String) As Boolean
        Return f.Inserta_inscripcion_BD(alumno, materia, grupo, Ciclo, "001", cupo, 0, 0, New SqlConnection(cadena), False, "prueba", 2013, 2024, 0, 0, 0, 0, "001", "", 0, "", False, mensaje, False)
    End Function

    ''' <summary>
    ''' Inscripciones uses the same query as Base.Inscritas but keeps the raw rows, so tests can
    ''' read columns and count duplicates that Inscritas would collapse with Distinct.
    ''' </summary>
    Private Function Inscripciones() As DataTable
        Return f.Consulta_InscripcionesxClaveUnica_BD(ALUMNO, Ciclo, False, "", 2013, "001", 2024, cadena)
    End Function

    <Fact>
    Public Sub Inscribir_se_lee_despues_y_rechaza_repetida_y_grupo_lleno()
        ' This is the starting state from the data file. The student already holds these two
        ' enrolments before any test writes.
        Assert.Equal({"1003-001", "1009-001"}, Inscritas(cadena))
        Dim mensaje As String = ""
        Assert.True(Inscribe(ALUMNO, "1001", "003", 30, mensaje))
        Dim nuevas As DataRow() = Inscripciones().Select("clave_materia = '1001'")
        ' A single insert yields two rows for subject 1001 on reading back, which is why Inscritas
        ' needs Distinct to get one entry per enrolment.
        Assert.Equal(2, nuevas.Length)
        Assert.Equal("CALCULO I", nuevas(0)("nombre_materia"))

        ' Asking for another group of a subject the student now holds is refused, with a message
        ' saying the subject is already enrolled.
        Assert.False(Inscribe(ALUMNO, "1001", "001", 30, mensaje))
        Assert.Contains("ya está inscrita", mensaje)
        ' With a capacity of 2 passed for 1002-001, the insert is refused and the message reports
        ' the group as full (SATURADO).
        Assert.False(Inscribe(ALUMNO, "1002", "001", 2, mensaje))
        Assert.Contains("SATURADO", mensaje)
    End Sub

    <Fact>
    Public Sub Solicitud_pendiente_se_actualiza_una_vez()
        Dim mensaje As String = ""
        ' The first update of the pending request for 1005 succeeds and turns it into an enrolment
        ' visible in the student's list.
        Assert.True(f.Actualiza_inscripcion_BD(ALUMNO, "1005", Ciclo, "002", New SqlConnection(cadena), 1, "001", 0, mensaje, 2013, 2024))
        Assert.Contains("1005", Inscripciones().Rows.Cast(Of DataRow).Select(Function(r) CStr(r("clave_materia"))))
        ' The same update again fails because no pending request is left. This shows the request
        ' is used up by the first call.
        Assert.False(f.Actualiza_inscripcion_BD(ALUMNO, "1005", Ciclo, "002", New SqlConnection(cadena), 1, "001", 0, mensaje, 2013, 2024))
        Assert.Contains("No existe solicitud", mensaje)
    End Sub

    <Fact>
    Public Sub Grupos_de_una_materia_y_sin_grupos()
        Dim hubo_error As Boolean, mensaje As String = ""
        Dim ds As DataSet = f.Consulta_Grupos_Inscripcion_BD("1004", Ciclo, hubo_error, "001", 0, 0, mensaje, ALUMNO, 2013, 2024, "", New SqlConnection(cadena))
        ' The groups query returns six tables. Table 0 lists the groups with cve_gpo as
        ' "materia-grupo" and the schedule already formatted as a range. Later tables carry level,
        ' teacher and active capacity.
        Assert.Equal(6, ds.Tables.Count)
        Assert.Equal({"1004-001", "1004-002"}, ds.Tables(0).Rows.Cast(Of DataRow).Select(Function(r) CStr(r("cve_gpo"))).ToArray())
        Assert.Equal("11.00-13.00", ds.Tables(0).Rows(0)("horario"))
        Assert.Equal(1, ds.Tables(1).Rows(0)("nivel"))
        Assert.Equal("500", ds.Tables(2).Rows(0)("rpe_profesor"))
        Assert.Equal(0, ds.Tables(3).Rows(0)("cupo_total_activo"))

        ' A subject without groups gives Nothing with hubo_error still False and an explanatory
        ' message. Callers tell "no groups" from a failure by the flag, not by the Nothing.
        Assert.Null(f.Consulta_Grupos_Inscripcion_BD("1010", Ciclo, hubo_error, "001", 0, 0, mensaje, ALUMNO, 2013, 2024, "", New SqlConnection(cadena)))
        Assert.False(hubo_error)
        Assert.Contains("NO existen grupos", mensaje)
    End Sub

    <Fact>
    Public Sub Capacidades_de_materia_comun_y_bandera_de_error()
        Dim hubo_error As Boolean
        ' Capacities for the common subject 1005 come back in table 1: 20 places per subject and 1
        ' enrolled. Table 2 holds two rows.
        Dim ds As DataSet = f.Busca_Capacidades_Materia_comun_BD("1005", Ciclo, hubo_error, "002", 2013, cadena, "")
        Assert.Equal(20, ds.Tables(1).Rows(0)("cupoxMateria"))
        Assert.Equal(1, ds.Tables(1).Rows(0)("inscritosxcarrera"))
        Assert.Equal(2, ds.Tables(2).Rows.Count)
        Dim grupos As DataSet = f.Consulta_Grupos_Inscripcion_BD("1005", Ciclo, hubo_error, "001", 0, 0, "", ALUMNO, 2013, 2024, "", New SqlConnection(cadena))
        Dim encontro As Boolean
        ' RegresaCupoxMateria, reading table 5 of the groups result for the first group, must
        ' arrive at the same 20 as the capacities query.
        Assert.Equal(20, f.RegresaCupoxMateria(grupos.Tables(5), grupos.Tables(0).Rows(0), encontro))
        Assert.False(hubo_error)

        ' Both calls return Nothing, and only the flag tells them apart. 1001 yields no result
        ' without error, while 1010 sets hubo_error.
        Assert.Null(f.Busca_Capacidades_Materia_comun_BD("1001", Ciclo, hubo_error, "001", 2013, cadena, ""))
        Assert.False(hubo_error)
        Assert.Null(f.Busca_Capacidades_Materia_comun_BD("1010", Ciclo, hubo_error, "001", 2013, cadena, ""))
        Assert.True(hubo_error)
    End Sub

    <Fact>
    Public Sub Inscritos_por_grupo_y_materia_desconocida()
        Dim hubo_error As Boolean, dt As DataTable = Nothing
        ' The result comes back through the ByRef dt. Here group 001 of 1002 counts 2 enrolled.
        MCompartido.Consulta_Inscritos_Materia_Grupo_BD("1002", Ciclo, hubo_error, New SqlConnection(cadena), dt, 2013, "001", 2024)
        Assert.False(hubo_error)
        Assert.Equal(2, dt.Rows(0)("inscritos"))
        ' For an unknown subject the flag is set and dt is reset to Nothing, so the table from the
        ' previous call does not survive.
        MCompartido.Consulta_Inscritos_Materia_Grupo_BD("9999", Ciclo, hubo_error, New SqlConnection(cadena), dt, 2013, "001", 2024)
        Assert.True(hubo_error)
        Assert.Null(dt)
    End Sub

    <Fact>
    Public Sub Autorizaciones_sobrecupo_lista_de_espera_y_calendario()
        Dim mensaje As String = ""
        Dim autorizaciones As DataSet = f.Consulta_Autorizaciones_Materias_BD(ALUMNO, Ciclo, New SqlConnection(cadena), 2013, "001", 2024, mensaje)
        Assert.Equal("1010", autorizaciones.Tables(0).Rows(0)("clave_materia_revalidada"))
        Assert.Equal(1, autorizaciones.Tables(1).Rows(0)("clave_tipo_autorizacion"))

        ' Unlike the other calls, this one takes cycle and period as separate strings rather than
        ' the CicloEscolar object.
        Dim sobrecupo As DataSet = f.Ordena_Sobrecupo_AutorizacionAlumnos_DB("1001", "001", Ciclo.Ciclo, Ciclo.Periodo, New SqlConnection(cadena), mensaje)
        Assert.Equal(2, sobrecupo.Tables(0).Rows(0)("Sobrecupo"))
        Assert.Equal(5, sobrecupo.Tables(1).Rows(0)("Solicitudes"))

        Assert.True(f.Inserta_ListaEspera_BD(ALUMNO, "1030", Ciclo, True, ForAll.EVITA_INSCRIBIR.SATURADAS, 2013, "001", 2024, New SqlConnection(cadena), "xxx"))
        ' The test expects the data file's calendar to place today in the enrolment process, and 1
        ' January 2030 in no process.
        Assert.Equal(ForAll.PROCESO_CALENDARIO.INSCRIPCION, f.RetornaProcesoCalendarioActual(New SqlConnection(cadena), Date.Today))
        Assert.Equal(ForAll.PROCESO_CALENDARIO.NINGUNO, f.RetornaProcesoCalendarioActual(New SqlConnection(cadena), New Date(2030, 1, 1)))
    End Sub

    <Fact>
    Public Sub Procedimiento_desconocido_llega_como_SqlException()
        ' The library is bypassed here. A raw stored-procedure command goes out as an RPC, and the
        ' server's error token for an unserved procedure must surface as a SqlException whose
        ' message names the procedure.
        Using conexion As New SqlConnection(cadena), comando As New SqlCommand("No_Existe", conexion)
            comando.CommandType = CommandType.StoredProcedure
            conexion.Open()
            Assert.Contains("No_Existe", Assert.Throws(Of SqlException)(Sub() comando.ExecuteNonQuery()).Message)
        End Using
    End Sub

    <Fact>
    Public Sub Oportunidad_del_kardex()
        Dim oportunidad As Short, op_kard As Short, msgerror As String = ""
        Dim calculo As New Calcular_No_Oportunidad.CCalcularNoOportunidad(ALUMNO, "1006", Ciclo.Ciclo, Ciclo.Periodo, cadena, 1, "001", 2013, 3)
        calculo.Calcula_Oportunidad_Nueva("", oportunidad, op_kard, msgerror, 2024)
        Assert.Equal(3S, oportunidad)
        Assert.Equal(3S, op_kard)
        ' Port 1 with a 2-second timeout is expected to refuse the connection. The calculation
        ' then reports opportunity 0 and an error message mentioning the kardex, instead of
        ' throwing.
        Dim sin_base As New Calcular_No_Oportunidad.CCalcularNoOportunidad(ALUMNO, "1006", Ciclo.Ciclo, Ciclo.Periodo, "Data Source=127.0.0.1,1;Connect Timeout=2", 1, "001", 2013, 3)
        sin_base.Calcula_Oportunidad_Nueva("", oportunidad, op_kard, msgerror, 2024)
        Assert.Equal(0S, oportunidad)
        Assert.Contains("kardex", msgerror)
    End Sub

    <Fact>
    Public Sub Empalmes_con_la_inscripcion()
        Dim verifica As New Verifica_Empalmes.CVerificaEmpalmes(cadena)
        ' Verifica_Empalme returns the names of clashing subjects, each followed by a line break,
        ' and an empty string when nothing clashes.
        Assert.Equal("HISTORIA" & vbNewLine, verifica.Verifica_Empalme("7", "9", "13", ALUMNO, Ciclo.Ciclo, Ciclo.Periodo, 1, 2013, "001", 2024, "2026-08-01", "2027-01-31", False))
        Assert.Equal("", verifica.Verifica_Empalme("7", "8", "1", ALUMNO, Ciclo.Ciclo, Ciclo.Periodo, 1, 2013, "001", 2024, "2026-08-01", "2027-01-31", False))
        Assert.Equal("", verifica.Verifica_Empalme("7", "9", "6", ALUMNO, Ciclo.Ciclo, Ciclo.Periodo, 1, 2013, "001", 2024, "2026-08-01", "2027-01-31", False))
    End Sub

    <Fact>
    Public Sub Taller_con_el_mismo_profesor_o_lleno()
        Dim valida As New Valida_Inscripcion_Taller.CValidaInscripcionTaller(cadena)
        ' Operador collects the messages the library shows while it is alive. The asserts below
        ' read them in the order they appeared.
        Using operador As New Operador()
            Assert.True(valida.Valida_Inscripcion_Taller2("1001", "001", "101", Ciclo.Ciclo, Ciclo.Periodo, ALUMNO, 2013, 0, False, False, "", "", 0, False, "NORMAL"))
            Assert.True(valida.Valida_Inscripcion_Taller2("1004", "001", "600", Ciclo.Ciclo, Ciclo.Periodo, ALUMNO, 2013, 1, False, False, "", "", 0, False, "NORMAL"))
            ' The same call as the previous line, but with teacher 500 instead of 600, is refused.
            ' Its message is the first one captured.
            Assert.False(valida.Valida_Inscripcion_Taller2("1004", "001", "500", Ciclo.Ciclo, Ciclo.Periodo, ALUMNO, 2013, 1, False, False, "", "", 0, False, "NORMAL"))
            ' Another student fills the workshop group 1004-002, after which the check for
            ' 1004-001 that passed before is refused as full.
            Assert.True(Inscribe("200001", "1004", "002", 20, ""))
            Assert.False(valida.Valida_Inscripcion_Taller2("1004", "001", "600", Ciclo.Ciclo, Ciclo.Periodo, ALUMNO, 2013, 0, False, False, "", "", 0, False, "NORMAL"))
            Assert.Contains("OSCAR LUNA", operador.Mensajes(0))
            Assert.Contains("SATURADO", operador.Mensajes(1))
        End Using
    End Sub

    <Fact>
    Public Sub Grupos_de_ingles_y_alumno_desconocido()
        Dim dui As New InformacionDUI.ClassDUI, informacion As InformacionDUI.ClassDUI.info, msg As String = ""
        ' The student number goes as an integer. On success informacion.codigo is 0 and each group
        ' carries its list of day/hour entries.
        Dim grupos As List(Of InformacionDUI.ClassDUI.GRUPOSINGLES) = dui.PruebaGruposDisponiblesV3(123456, "015", informacion, False, msg, New SqlConnection(cadena))
        Assert.Equal(0, informacion.codigo)
        Assert.Equal({"I01", "I02"}, grupos.Select(Function(g) g.grupo).ToArray())
        Assert.Equal(2, grupos(0).lista_DIASXHORAINGLES.Count)
        Assert.Equal("13:00", grupos(0).lista_DIASXHORAINGLES(0).horai)
        ' For an unknown student the result is an empty list, not Nothing, and codigo becomes 101.
        Assert.Empty(dui.PruebaGruposDisponiblesV3(999, "015", informacion, False, msg, New SqlConnection(cadena)))
        Assert.Equal(101, informacion.codigo)
    End Sub
End Class
