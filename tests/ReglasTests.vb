Imports Compartida

''' <summary>
''' The rules that need no database: timetable clashes, the in-memory lists of ForAll and the
''' counting of attempts.
''' </summary>
Public Class ReglasTests

    ''' <summary>
    ''' Builds a detached row with the shared column set from Crea_Columnas_DataTablexCodigo,
    ''' standing for a subject already enrolled; hours go in as strings, and the validity and
    ''' modular values default unless a case overrides them.
    ''' </summary>
    Private Shared Function Inscrita(ByVal inicio As Integer, ByVal fin As Integer, Optional ByVal modular As Boolean = False, Optional ByVal vigencia_i As String = "2026-08-01", Optional ByVal vigencia_f As String = "2026-09-30") As DataRow
        Dim dt As DataTable = MCompartido.Crea_Columnas_DataTablexCodigo()
        Dim dr As DataRow = dt.NewRow()
        dr("hora_inicio") = CStr(inicio) : dr("hora_final") = CStr(fin)
        dr("vigencia_inicial") = vigencia_i : dr("vigencia_final") = vigencia_f : dr("modular") = modular
        Return dr
    End Function

    ''' <summary>
    ''' Builds the candidate group as a real grid row, since Existe_Horario_Empalmado reads it by
    ''' the POS_DATAGRID indexes; the grid gets one column for each index from 0 to MODULAR, so
    ''' every index written below must not exceed MODULAR.
    ''' </summary>
    Private Shared Function Grupo(ByVal inicio As Integer, ByVal fin As Integer, Optional ByVal modular As Boolean = False, Optional ByVal vigencia_i As String = "2026-08-01", Optional ByVal vigencia_f As String = "2026-09-30") As DataGridViewRow
        Dim dgv As New DataGridView
        For i As Integer = 0 To MCompartido.POS_DATAGRID.MODULAR
            dgv.Columns.Add("c" & i, "c" & i)
        Next
        ' Rows.Add() returns the index of the new row, and that index fetches the row back from
        ' the grid.
        Dim renglon As DataGridViewRow = dgv.Rows(dgv.Rows.Add())
        renglon.Cells(MCompartido.POS_DATAGRID.HINI).Value = CStr(inicio)
        renglon.Cells(MCompartido.POS_DATAGRID.HFIN).Value = CStr(fin)
        renglon.Cells(MCompartido.POS_DATAGRID.VIGENCIA_I).Value = vigencia_i
        renglon.Cells(MCompartido.POS_DATAGRID.VIGENCIA_F).Value = vigencia_f
        renglon.Cells(MCompartido.POS_DATAGRID.MODULAR).Value = modular
        Return renglon
    End Function

    ''' <summary>
    ''' The first pair of hours is the enrolled subject and the second the group; for example, 7–9
    ''' against 9–11 only touch at 9 and give ESTA_DESPUES_HORA_FINAL, while 7–9 against 8–10 share
    ''' one hour and give ABARCA_UNA_HORA.
    ''' </summary>
    <Theory>
    <InlineData(7, 9, 9, 11, MCompartido.HORA.ESTA_DESPUES_HORA_FINAL)>
    <InlineData(9, 11, 7, 9, MCompartido.HORA.ESTA_ANTES_HORA_INICIAL)>
    <InlineData(7, 9, 7, 9, MCompartido.HORA.ESTA_IGUAL)>
    <InlineData(7, 11, 8, 10, MCompartido.HORA.ESTA_ENMEDIO)>
    <InlineData(8, 10, 7, 11, MCompartido.HORA.ESTA_ANTES_HORA_INICIAL_DESPUES_HORA_FINAL)>
    <InlineData(7, 9, 8, 10, MCompartido.HORA.ABARCA_UNA_HORA)>
    Public Sub Existe_Horario_Empalmado_clasifica_las_horas(ByVal m_ini As Integer, ByVal m_fin As Integer, ByVal x_ini As Integer, ByVal x_fin As Integer, ByVal esperado As Integer)
        ' Attribute arguments arrive as Integer, so the expected value is cast back to HORA to
        ' compare with the enum the method returns.
        Assert.Equal(CType(esperado, MCompartido.HORA), MCompartido.Existe_Horario_Empalmado(Inscrita(m_ini, m_fin), Grupo(x_ini, x_fin)))
    End Sub

    <Fact>
    Public Sub Modulares_solo_empalman_si_sus_fechas_se_cruzan()
        ' Both are modular with the same hours, but the group's dates start after the enrolled
        ' subject's end, so no clash is reported.
        Assert.Equal(MCompartido.HORA.ESTA_FUERA_HORAS, MCompartido.Existe_Horario_Empalmado(Inscrita(7, 9, True), Grupo(7, 9, True, "2026-10-01", "2026-11-30")))
        ' The group's range now starts inside the enrolled range, and the identical hours count as
        ' a clash.
        Assert.Equal(MCompartido.HORA.ESTA_IGUAL, MCompartido.Existe_Horario_Empalmado(Inscrita(7, 9, True), Grupo(7, 9, True, "2026-09-01", "2026-11-30")))
        ' With a non-modular enrolled subject, the non-overlapping dates are not enough to avoid
        ' the clash.
        Assert.Equal(MCompartido.HORA.ESTA_IGUAL, MCompartido.Existe_Horario_Empalmado(Inscrita(7, 9, False), Grupo(7, 9, True, "2026-10-01", "2026-11-30")))
    End Sub

    <Fact>
    Public Sub Existe_Dias_busca_un_dia_comun()
        ' "135" and "24 5" share the day 5; an empty day string never matches.
        Assert.True(MCompartido.Existe_Dias("135", "24 5"))
        Assert.False(MCompartido.Existe_Dias("135", "24"))
        Assert.False(MCompartido.Existe_Dias("135", ""))
    End Sub

    <Fact>
    Public Sub Listas_de_revalidadas_y_solicitadas()
        Dim f As New ForAll
        Dim revalidadas As New ArrayList From {New ForAll.MAT_REV_USADAA("100", "200", 0, 0, False), New ForAll.MAT_REV_USADAA("300", "400", 0, 0, False)}
        Assert.True(f.Existe_Materia_lmaterias_revalidadas("300", revalidadas, 0))
        ' "100" is in the list yet is not found when the third argument is 1, while the entries
        ' were built with zeros.
        Assert.False(f.Existe_Materia_lmaterias_revalidadas("100", revalidadas, 1))
        ' "400" is only the second value of an entry, and the lookup does not match on it.
        Assert.False(f.Existe_Materia_lmaterias_revalidadas("400", revalidadas, 0))
        Assert.False(f.Existe_Materia_lmaterias_revalidadas("100", Nothing, 0))

        Dim solicitadas As New ArrayList From {New ForAll.MAT_SOLICITA_ALTA With {.ClaveMateria = "100"}}
        Assert.True(f.Existe_Materia_Lista_Solicitadas(solicitadas, "100"))
        ' Once an entry is marked as used, the existence check no longer sees it.
        f.MarcarUsada_Lista_Mat_Solicita_Altas(solicitadas, "100", True)
        Assert.False(f.Existe_Materia_Lista_Solicitadas(solicitadas, "100"))
    End Sub

    <Fact>
    Public Sub Inscritas_agrega_una_vez_y_cambia_el_estado()
        Dim f As New ForAll
        Dim inscritas As ArrayList = Nothing
        Dim preinscritas As New ArrayList From {New ForAll.MAT_PRE_INSCRITAA With {.ClaveMateria = "100", .ClaveMateriaPlan = "100", .Nivel = 3}}
        Dim revalidadas As New ArrayList From {New ForAll.MAT_REV_USADAA("100", "900", 0, 0, False)}
        ' inscritas starts as Nothing and still holds one entry after the calls, so the method
        ' creates the list through the reference it receives.
        f.Inserta_materia_lMaterias_Inscritas("100", inscritas, preinscritas, 0, revalidadas, "XX", "001")
        ' The repeated subject does not add a second entry; it replaces the group, and it keeps
        ' the revalidated key from the first call even though this call passes Nothing.
        f.Inserta_materia_lMaterias_Inscritas("100", inscritas, preinscritas, 0, Nothing, "XX", "002")
        Assert.Equal(1, inscritas.Count)
        Dim inscrita As ForAll.MAT_INSCRITA = inscritas(0)
        Assert.Equal("002", inscrita.ClaveGrupo)
        Assert.Equal(3S, inscrita.Nivel)
        Assert.Equal("900", inscrita.ClaveRevalidada)
        ' inscrita was read before this call and still sees the new state, so MAT_INSCRITA behaves
        ' as a reference type; the empty key and Nothing leave ClaveRevalidada as it was.
        f.Cambiar_Edo_Inscripcion_List_Mat_Inscritas(inscritas, "100", 1, "", Nothing)
        Assert.Equal(1S, inscrita.Edo)
        Assert.Equal("900", inscrita.ClaveRevalidada)
    End Sub

    <Fact>
    Public Sub Materias_cupos_e_ingles()
        Dim f As New ForAll
        Dim materias As New ArrayList From {New ForAll.MATERIA With {.ClaveMateria = "100", .Nombre = "CALCULO"}}
        Assert.Equal("CALCULO", f.Busca_Nombre_Materia2("100", materias))
        Assert.Equal("", f.Busca_Nombre_Materia2("200", materias))

        Dim grupos As New DataTable
        grupos.Columns.Add("clave_materia") : grupos.Columns.Add("clave_grupo") : grupos.Columns.Add("ingles", GetType(Boolean))
        grupos.Rows.Add("100", "001", False) : grupos.Rows.Add("100", "002", True)
        Dim cupos As New DataTable
        cupos.Columns.Add("clave_materia") : cupos.Columns.Add("clave_grupo") : cupos.Columns.Add("cupoxMateria", GetType(Integer))
        cupos.Rows.Add("100", "002", 12)
        Dim encontro As Boolean
        ' The quota is matched on both subject and group: the 002 row finds 12 and sets encontro
        ' through its reference.
        Assert.Equal(12, f.RegresaCupoxMateria(cupos, grupos.Rows(1), encontro))
        Assert.True(encontro)
        ' Group 001 has no quota row, so the result is 0 and encontro is reset to False.
        Assert.Equal(0, f.RegresaCupoxMateria(cupos, grupos.Rows(0), encontro))
        Assert.False(encontro)

        ' Only the group whose ingles column is True gets the English text.
        Dim ingles As ArrayList = f.Regresa_Materias_Ingles(grupos, New ArrayList)
        Assert.Contains("Idioma inglés", f.Regresa_Texto_Materia_Aceptar("100", "002", ingles))
        Assert.Equal("", f.Regresa_Texto_Materia_Aceptar("100", "001", ingles))
    End Sub

    <Fact>
    Public Sub Vigencias_del_periodo_y_tramite()
        Dim f As New ForAll
        Dim primero As New Calcular_Ciclo_Periodo.CicloEscolar With {.Ciclo = "2026-2027", .Periodo = "01"}
        Dim segundo As New Calcular_Ciclo_Periodo.CicloEscolar With {.Ciclo = "2026-2027", .Periodo = "02"}
        ' True asks for the start of the period and False for its end; period 01 spans the two
        ' years of the cycle, while period 02 falls within its second year.
        Assert.Equal("2026-08-01", f.CalcularVigenciasIngles(True, primero))
        Assert.Equal("2027-01-31", f.CalcularVigenciasIngles(False, primero))
        Assert.Equal("2027-02-01", f.CalcularVigenciasIngles(True, segundo))
        Assert.Equal("2027-07-31", f.CalcularVigenciasIngles(False, segundo))
        Assert.Equal(ForAll.LOGTRAMITE.INSCRIPCION, f.RetornaLogTramite(ForAll.PROCESO_CALENDARIO.INSCRIPCION))
        Assert.Equal(ForAll.LOGTRAMITE.NINGUNO, f.RetornaLogTramite(ForAll.PROCESO_CALENDARIO.NINGUNO))
    End Sub

    <Theory>
    <InlineData("", 1, 0)>
    <InlineData("1:2025-2026:01:1,2:2025-2026:01:1,4:2025-2026:01:1", 2, 1)>
    <InlineData("1:2024-2025:01:1,2:2025-2026:01:2", -1, 2)>
    <InlineData("1:2024-2025:01:1,3:2024-2025:02:2,1:2025-2026:01:3", 3, 3)>
    Public Sub Cuenta_las_oportunidades_del_kardex(ByVal renglones As String, ByVal esperada As Short, ByVal op_kard_esperada As Short)
        Dim kardex As New DataTable
        For Each columna As String In {"clave_tipo_examen", "clave_ciclo_escolar", "periodo", "numero_oportunidad"}
            kardex.Columns.Add(columna)
        Next
        ' RemoveEmptyEntries makes the empty case an empty kardex; each entry's fields fill the
        ' four text columns in order.
        For Each renglon As String In renglones.Split({","c}, StringSplitOptions.RemoveEmptyEntries)
            kardex.Rows.Add(renglon.Split(":"c))
        Next
        Dim op_kard As Short
        ' In every case op_kard ends up as the largest numero_oportunidad in the rows, or 0 with
        ' no rows.
        Assert.Equal(esperada, Calcular_No_Oportunidad.CCalcularNoOportunidad.Cuenta_Oportunidad(kardex, op_kard))
        Assert.Equal(op_kard_esperada, op_kard)
    End Sub
End Class
