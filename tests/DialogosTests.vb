Imports Compartida

''' <summary>
''' Each job through its dialog as the example host opens it, against the stand-in, with the
''' Operador acting as the user.
''' </summary>
Public Class DialogosTests
    ''' <summary>
    ''' NuevaBase fills base through its ByRef parameter inside the initializer of cadena. This lets
    ''' tests edit base.Tablas directly to change the data the next dialog will read.
    ''' </summary>
    Private base As EscolarStub.Procedimientos
    Private ReadOnly cadena As String = NuevaBase(base)

    ''' <summary>
    ''' The per-subject dialog names its grid DGVConfirmar and the other dialogs use dgv_confirmar.
    ''' An explicit name overrides both, for the dialog that has two grids.
    ''' </summary>
    Private Shared Function Grid(ByVal dialogo As Form, Optional ByVal nombre As String = "") As DataGridView
        If nombre = "" Then nombre = If(TypeOf dialogo Is FMateriaInscribirxMateria, "DGVConfirmar", "dgv_confirmar")
        Return Operador.Control(Of DataGridView)(dialogo, nombre)
    End Function

    ''' <summary>
    ''' Finds the row index for a group key. First throws when no row matches, which fails the test
    ''' instead of marking a wrong row.
    ''' </summary>
    Private Shared Function Renglon(ByVal dgv As DataGridView, ByVal cve_gpo As String) As Integer
        Return dgv.Rows.Cast(Of DataGridViewRow).First(Function(r) CStr(r.Cells("cve_gpo").Value) = cve_gpo).Index
    End Function

    ''' <summary>
    ''' Returns a step for Operador that resolves the grid only when it runs against the open
    ''' dialog, not when the step is built.
    ''' </summary>
    Private Shared Function Marca(ByVal cve_gpo As String, Optional ByVal grid As String = "") As Action(Of Form)
        Return Sub(d)
                   Dim dgv As DataGridView = DialogosTests.Grid(d, grid)
                   Operador.Marca(dgv, Renglon(dgv, cve_gpo))
               End Sub
    End Function

    Private Shared Function Encabezado(Optional ByVal grid As String = "") As Action(Of Form)
        Return Sub(d) Operador.Encabezado(DialogosTests.Grid(d, grid))
    End Function

    ''' <summary>
    ''' A step that clicks the named button of the open dialog through PerformClick.
    ''' </summary>
    Private Shared Function Pulsa(ByVal boton As String) As Action(Of Form)
        Return Sub(d) Operador.Control(Of Button)(d, boton).PerformClick()
    End Function

    <Fact>
    Public Sub Por_hora_lista_con_colores_pide_marcar_e_inscribe()
        Dim colores As New Dictionary(Of String, Color)
        ' The first step records each group's row colour as the dialog lists them. The first click
        ' on b_inscribir, with nothing marked, must only prompt to mark a group. The second click
        ' enrols 1001-002.
        Using operador As New Operador(Sub(d) colores = Grid(d).Rows.Cast(Of DataGridViewRow).ToDictionary(Function(r) CStr(r.Cells("cve_gpo").Value), Function(r) r.DefaultCellStyle.BackColor),
                                       Encabezado(), Pulsa("b_inscribir"), Marca("1001-002"), Pulsa("b_inscribir"))
            ' AbreDialogo opens the dialog chosen by the arguments (here by day/hour slot) and
            ' returns a summary of what it handed back.
            Dim resultado As String = Ejemplo.AbreDialogo({"hora", "1", "7"}, cadena)
            Assert.Equal("inscribio=True grupos=1001-002 inscritas=1001-002:1", resultado)
            Assert.Equal({"Favor de marcar el grupo a INSCRIBIR", "La materia fue inscrita correctamente"}, operador.Mensajes)
        End Using
        Assert.Equal(Color.Red, colores("1001-001"))
        Assert.Equal(Color.LightGray, colores("1002-001"))
        Assert.Equal(Color.MediumSpringGreen, colores("1003-002"))
        Assert.Equal(Color.Empty, colores("1001-002"))
        Assert.Contains("1001-002", Inscritas(cadena))
        ' Without any workshop in the data the slot still lists its groups.
        base.Tablas.Tables("taller").Clear()
        ' The capture step replaces colores with a new dictionary. Clearing the old one ensures
        ' the assertion below fails, rather than reading stale colours, if the step does not run.
        colores.Clear()
        Using operador As New Operador(Sub(d) colores = Grid(d).Rows.Cast(Of DataGridViewRow).ToDictionary(Function(r) CStr(r.Cells("cve_gpo").Value), Function(r) r.DefaultCellStyle.BackColor))
            Ejemplo.AbreDialogo({"hora", "1", "7"}, cadena)
        End Using
        ' With the taller table emptied, the group enrolled in the first opening is listed again,
        ' now in the colour 1003-002 had before.
        Assert.Equal(Color.MediumSpringGreen, colores("1001-002"))
    End Sub

    <Fact>
    Public Sub Por_hora_una_solicitud_pendiente_se_actualiza()
        Using operador As New Operador(Marca("1005-001"), Pulsa("b_inscribir"))
            ' The dialog's own inscritas list stays empty, yet the database afterwards holds
            ' 1005-001, because the pending request is updated rather than inserted.
            Assert.Equal("inscribio=True grupos=1005-001 inscritas=", Ejemplo.AbreDialogo({"hora", "1", "7"}, cadena))
        End Using
        Assert.Contains("1005-001", Inscritas(cadena))
    End Sub

    <Fact>
    Public Sub Por_hora_pide_autorizacion_a_la_tercera_vez_y_aplica_la_regla_del_taller()
        Using operador As New Operador(Marca("1008-001"), Pulsa("b_inscribir"))
            Assert.StartsWith("inscribio=False", Ejemplo.AbreDialogo({"hora", "6", "9"}, cadena))
            ' Exactly one message appears, asking for authorisation to take the subject a third
            ' time, and nothing is enrolled.
            Assert.Contains("por 3RA. VEZ", operador.Mensajes.Single())
        End Using
        Using operador As New Operador(Marca("1006-001"), Pulsa("b_inscribir"))
            Assert.StartsWith("inscribio=True grupos=1006-001", Ejemplo.AbreDialogo({"hora", "6", "7"}, cadena))
        End Using
        ' The workshop rule refuses 1004-001 in this slot, with a single message naming the
        ' teacher.
        Using operador As New Operador(Marca("1004-001"), Pulsa("b_inscribir"))
            Assert.StartsWith("inscribio=False", Ejemplo.AbreDialogo({"hora", "3", "11"}, cadena))
            Assert.Contains("OSCAR LUNA", operador.Mensajes.Single())
        End Using
        ' Only 1006-001 joins the two starting enrolments. This confirms the refused attempts
        ' above wrote nothing.
        Assert.Equal({"1003-001", "1009-001", "1006-001"}, Inscritas(cadena))
    End Sub

    ''' <summary>
    ''' Opens the day/hour dialog as the host does, with the given lists, and returns what it hands back.
    ''' </summary>
    Private Function PorHora(ByVal preinscritas As ArrayList, ByVal revalidadas As ArrayList, ByVal dia As Integer, ByVal hora As Integer) As Boolean
        ' Point carries the hour as X and the day as Y, and the same values are shown as "hour:00"
        ' and "DIA day".
        Dim dialogo As New FMateriaInscribirxHora(ALUMNO, New SqlConnection(cadena), Ciclo, "001", preinscritas, New Point(hora, dia), New ForAll, hora & ":00", "DIA " & dia, ForAll.TIPOS_PROCESOS.INSCRIPCION, New ArrayList, "", revalidadas, "REGULAR", 2013, 0,
                                                  FMateriaInscribirxHora.PROCESO_FINAL_REALIZAR.I_INSCRIPCION, New ArrayList, New ArrayList, 2013, cadena, ForAll.MODALIDAD.NORMAL, "015", "escolar", "", 1, 2024)
        Return dialogo.Muestra_Dialogo_Inscribir(Nothing, Nothing, New ArrayList, Cursors.Default, New ArrayList)
    End Function

    ''' <summary>
    ''' ClaveMateria is the subject actually taken and ClaveMateriaPlan the plan subject it counts
    ''' for. Every entry built here is marked as authorised.
    ''' </summary>
    Private Shared Function Preinscrita(ByVal clave As String, ByVal clave_plan As String, Optional ByVal modalidad As ForAll.TIPO_MODALIDAD_PRE = 0) As ForAll.MAT_PRE_INSCRITAA
        Return New ForAll.MAT_PRE_INSCRITAA With {.ClaveMateria = clave, .ClaveMateriaPlan = clave_plan, .Autorizada = 1, .ModalidadPreinscripcion = modalidad}
    End Function

    <Fact>
    Public Sub Por_hora_usa_la_modalidad_y_el_cupo_de_la_materia_marcada()
        ' ETICA (1011) is taken for OPTATIVA I (1010) as an elective; the first entry has another modality.
        Using operador As New Operador(Marca("1011-001"), Pulsa("b_inscribir"))
            ' The first entry has a different modality. The enrolment must take its modality and
            ' capacity from the entry of the marked subject, 1011, which stands for 1010 through
            ' the revalidation list.
            Assert.True(PorHora(New ArrayList From {Preinscrita("1001", "1001", ForAll.TIPO_MODALIDAD_PRE.AUTORIZA_PROFE), Preinscrita("1011", "1010", ForAll.TIPO_MODALIDAD_PRE.MATERIA_ELECTIVA_OPTATIVA)},
                                New ArrayList From {New ForAll.MAT_REV_USADAA("1011", "1010", 0, 0, False)}, 5, 15))
        End Using
        ' Exactly one enrolment row for 1011 must carry modality 5.
        Assert.Single(base.Tablas.Tables("inscripcion").Select("clave_materia = '1011' AND modalidad = '5'"))
        ' TALLER DE ELECTRONICA (1007-001, one enrolled) counts its whole capacity; TALLER DE
        ' COMPUTO (1004-002), listed after it at the same hour, counts the intermediate one.
        Using operador As New Operador(Marca("1007-001"), Pulsa("b_inscribir"))
            Assert.True(PorHora(New ArrayList From {Preinscrita("1007", "1007"), Preinscrita("1004", "1004")}, New ArrayList, 3, 13))
            ' The only message is the success one, so neither workshop is judged full when TALLER
            ' DE ELECTRONICA is enrolled.
            Assert.Equal({"La materia fue inscrita correctamente"}, operador.Mensajes)
        End Using
    End Sub

    <Fact>
    Public Sub Por_materia_inscribe_el_grupo_marcado()
        Using operador As New Operador(Encabezado(), Marca("1001-003"), Pulsa("b_inscribir"))
            ' The per-subject dialog reports the group without its subject prefix, and edo=1 for a
            ' written enrolment.
            Assert.Equal("inscribio=True grupo=003 edo=1", Ejemplo.AbreDialogo({"materia", "1001"}, cadena))
            Assert.Equal({"La materia fue inscrita correctamente"}, operador.Mensajes)
        End Using
        Assert.Contains("1001-003", Inscritas(cadena))
    End Sub

    <Fact>
    Public Sub Por_materia_anota_lista_de_espera_si_todo_esta_empalmado()
        Using operador As New Operador()
            ' No steps are given, so the dialog returns without enrolling (empty group, edo=0).
            ' The test expects a waiting-list row with motivo 1 instead.
            Assert.Equal("inscribio=False grupo= edo=0", Ejemplo.AbreDialogo({"materia", "1030"}, cadena))
        End Using
        Assert.Single(base.Tablas.Tables("lista_espera").Select("clave_unica = '123456' AND clave_materia = '1030' AND motivo = '1'"))
    End Sub

    <Fact>
    Public Sub Por_materia_rechaza_el_grupo_que_se_lleno_al_inscribir()
        Dim color_despues As Color
        ' Between marking and clicking, another student takes the last place through the library.
        ' The dialog must check capacity again at the click, not trust the list it loaded.
        Using operador As New Operador(Marca("1002-002"),
                                       Sub(d) Call New ForAll().Inserta_inscripcion_BD("200009", "1002", "002", Ciclo, "001", 1, 0, 0, New SqlConnection(cadena), False, "otro", 2013, 2024, 0, 0, 0, 0, "001", "", 0, "", False, "", False),
                                       Pulsa("b_inscribir"),
                                       Sub(d) color_despues = Grid(d).Rows(Renglon(Grid(d), "1002-002")).DefaultCellStyle.BackColor)
            Assert.Equal("inscribio=False grupo=002 edo=0", Ejemplo.AbreDialogo({"materia", "1002"}, cadena))
            Assert.Contains("SATURADO", operador.Mensajes(0))
        End Using
        ' After the refusal the row is repainted LightGray, and the database keeps no enrolment
        ' for 1002-002.
        Assert.Equal(Color.LightGray, color_despues)
        Assert.DoesNotContain("1002-002", Inscritas(cadena))
    End Sub

    <Fact>
    Public Sub Ingles_lista_los_grupos_del_departamento_e_inscribe_uno()
        Dim grupos As String() = Nothing
        Using operador As New Operador(Sub(d) grupos = Grid(d).Rows.Cast(Of DataGridViewRow).Select(Function(r) CStr(r.Cells("cve_gpo").Value)).ToArray(),
                                       Marca("I01"), Pulsa("b_inscribir"))
            Assert.Equal("inscribio=True grupo=I01 edo=1", Ejemplo.AbreDialogo({"ingles"}, cadena))
        End Using
        ' I01 appears in two rows, so the grid can list a group more than once; Renglon marks the
        ' first of them.
        Assert.Equal({"I01", "I01", "I02"}, grupos)
        ' The enrolment is written under subject 1020, group I01, with edo 1.
        Assert.Single(base.Tablas.Tables("inscripcion").Select("clave_unica = '123456' AND clave_materia = '1020' AND clave_grupo = 'I01' AND edo = '1'"))
    End Sub

    <Fact>
    Public Sub Registrar_devuelve_el_grupo_sin_escribir()
        ' bRegistrar hands back the chosen group and edo=1 without showing a message or writing to
        ' the database.
        Using operador As New Operador(Marca("1001-003"), Pulsa("bRegistrar"))
            Assert.Equal("inscribio=True grupo=003 edo=1", Ejemplo.AbreDialogo({"registrar", "1001"}, cadena))
            Assert.Empty(operador.Mensajes)
        End Using
        Assert.DoesNotContain("1001-003", Inscritas(cadena))
    End Sub

    <Fact>
    Public Sub Revalidada_por_dos_inscribe_ambas_y_rechaza_empalme_entre_ellas()
        ' Each subject has its own grid. The first Inscribir, with 1012-002, is refused for
        ' clashing with 1011-001. Re-marking 1012-001 and clicking again enrols both subjects.
        Using operador As New Operador(Encabezado("dgv_confirmar"), Encabezado("dgv_confirmar2"), Marca("1011-001", "dgv_confirmar"), Marca("1012-002", "dgv_confirmar2"), Pulsa("b_inscribir"),
                                       Marca("1012-001", "dgv_confirmar2"), Pulsa("b_inscribir"))
            Assert.Equal("inscribio=True grupos=001,001 edo=1", Ejemplo.AbreDialogo({"materias"}, cadena))
            Assert.StartsWith("La Materia a Inscribir se empalma con:", operador.Mensajes(0))
        End Using
        Assert.Equal({"1003-001", "1009-001", "1011-001", "1012-001"}, Inscritas(cadena))
    End Sub

    <Fact>
    Public Sub Revalidada_por_dos_relee_el_grupo_que_se_lleno_y_pide_dos_materias()
        ' ETICA 1011-001 keeps one place, which another student takes before Inscribir.
        base.Tablas.Tables("grupo").Select("clave_materia = '1011'")(0)("capacidad") = "1"
        Dim color_despues As Color
        ' After both marks, another student takes ETICA's only place. The click must re-read the
        ' group and refuse it as full.
        Using operador As New Operador(Marca("1011-001", "dgv_confirmar"), Marca("1012-001", "dgv_confirmar2"),
                                       Sub(d) Call New ForAll().Inserta_inscripcion_BD("200009", "1011", "001", Ciclo, "001", 1, 0, 0, New SqlConnection(cadena), False, "otro", 2013, 2024, 0, 0, 0, 0, "001", "", 0, "", False, "", False),
                                       Pulsa("b_inscribir"),
                                       Sub(d) color_despues = Grid(d).Rows(0).DefaultCellStyle.BackColor)
            Assert.StartsWith("inscribio=False", Ejemplo.AbreDialogo({"materias"}, cadena))
            Assert.Contains("SATURADO", operador.Mensajes(0))
        End Using
        ' Row 0 of dgv_confirmar is repainted LightGray once the group is found full.
        Assert.Equal(Color.LightGray, color_despues)

        ' Only one subject revalidates OPTATIVA I here.
        Dim dialogo As New FMateriaInscribirxMaterias(ALUMNO, New Collection From {"1010"}, New SqlConnection(cadena), Ciclo, "001", ForAll.TIPO_MODALIDAD_PRE.MATERIA_ELECTIVA_OPTATIVA, "OPTATIVA I", 0, 1, ForAll.EDO_INSCRIPCION.INSCRITA, "",
                                                      "REGULAR", 2013, cadena, "escolar", "", 1, 2024, New ArrayList From {New ForAll.MAT_REV_USADAA("1011", "1010", 0, 0, False)}, 0)
        Using operador As New Operador()
            Assert.False(dialogo.Muestra_Dialogo_Inscribir(Nothing, Cursors.Default, Nothing, "", ""))
            Assert.Equal({"Ocurrió un error al cargar las materias"}, operador.Mensajes)
        End Using
    End Sub
End Class
