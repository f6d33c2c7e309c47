Imports Compartida

''' <summary>
''' Each job through its dialog as the example host opens it, against the stand-in, with the
''' Operador acting as the user.
''' </summary>
Public Class DialogosTests
    Private base As EscolarStub.Procedimientos
    Private ReadOnly cadena As String = NuevaBase(base)

    Private Shared Function Grid(ByVal dialogo As Form) As DataGridView
        Return Operador.Control(Of DataGridView)(dialogo, If(TypeOf dialogo Is FMateriaInscribirxMateria, "DGVConfirmar", "dgv_confirmar"))
    End Function

    Private Shared Function Renglon(ByVal dgv As DataGridView, ByVal cve_gpo As String) As Integer
        Return dgv.Rows.Cast(Of DataGridViewRow).First(Function(r) CStr(r.Cells("cve_gpo").Value) = cve_gpo).Index
    End Function

    Private Shared Function Marca(ByVal cve_gpo As String, Optional ByVal grid As String = "") As Action(Of Form)
        Return Sub(d)
                   Dim dgv As DataGridView = If(grid = "", DialogosTests.Grid(d), Operador.Control(Of DataGridView)(d, grid))
                   Operador.Marca(dgv, Renglon(dgv, cve_gpo))
               End Sub
    End Function

    Private Shared Function Pulsa(ByVal boton As String) As Action(Of Form)
        Return Sub(d) Operador.Control(Of Button)(d, boton).PerformClick()
    End Function

    <Fact>
    Public Sub Por_hora_lista_con_colores_pide_marcar_e_inscribe()
        Dim colores As New Dictionary(Of String, Color)
        Using operador As New Operador(Sub(d) colores = Grid(d).Rows.Cast(Of DataGridViewRow).ToDictionary(Function(r) CStr(r.Cells("cve_gpo").Value), Function(r) r.DefaultCellStyle.BackColor),
                                       Pulsa("b_inscribir"), Marca("1001-002"), Pulsa("b_inscribir"))
            Dim resultado As String = Ejemplo.AbreDialogo({"hora", "1", "7"}, cadena)
            Assert.Equal("inscribio=True grupos=1001-002 inscritas=1001-002:1", resultado)
            Assert.Equal({"Favor de marcar el grupo a INSCRIBIR", "La materia fue inscrita correctamente"}, operador.Mensajes)
        End Using
        Assert.Equal(Color.Red, colores("1001-001"))
        Assert.Equal(Color.LightGray, colores("1002-001"))
        Assert.Equal(Color.MediumSpringGreen, colores("1003-002"))
        Assert.Equal(Color.Empty, colores("1001-002"))
        Assert.Contains("1001-002", Inscritas(cadena))
        Using operador As New Operador(Sub(d) colores = Grid(d).Rows.Cast(Of DataGridViewRow).ToDictionary(Function(r) CStr(r.Cells("cve_gpo").Value), Function(r) r.DefaultCellStyle.BackColor))
            Ejemplo.AbreDialogo({"hora", "1", "7"}, cadena)
        End Using
        Assert.Equal(Color.MediumSpringGreen, colores("1001-002"))
    End Sub

    <Fact>
    Public Sub Por_hora_una_solicitud_pendiente_se_actualiza()
        Using operador As New Operador(Marca("1005-001"), Pulsa("b_inscribir"))
            Assert.Equal("inscribio=True grupos=1005-001 inscritas=", Ejemplo.AbreDialogo({"hora", "1", "7"}, cadena))
        End Using
        Assert.Contains("1005-001", Inscritas(cadena))
    End Sub

    <Fact>
    Public Sub Por_hora_pide_autorizacion_a_la_tercera_vez_y_aplica_la_regla_del_taller()
        Using operador As New Operador(Marca("1008-001"), Pulsa("b_inscribir"))
            Assert.StartsWith("inscribio=False", Ejemplo.AbreDialogo({"hora", "6", "9"}, cadena))
            Assert.Contains("por 3RA. VEZ", operador.Mensajes.Single())
        End Using
        Using operador As New Operador(Marca("1006-001"), Pulsa("b_inscribir"))
            Assert.StartsWith("inscribio=True grupos=1006-001", Ejemplo.AbreDialogo({"hora", "6", "7"}, cadena))
        End Using
        Using operador As New Operador(Marca("1004-001"), Pulsa("b_inscribir"))
            Assert.StartsWith("inscribio=False", Ejemplo.AbreDialogo({"hora", "3", "11"}, cadena))
            Assert.Contains("OSCAR LUNA", operador.Mensajes.Single())
        End Using
        Assert.Equal({"1003-001", "1009-001", "1006-001"}, Inscritas(cadena))
    End Sub

    <Fact>
    Public Sub Por_materia_inscribe_el_grupo_marcado()
        Using operador As New Operador(Marca("1001-003"), Pulsa("b_inscribir"))
            Assert.Equal("inscribio=True grupo=003 edo=1", Ejemplo.AbreDialogo({"materia", "1001"}, cadena))
        End Using
        Assert.Contains("1001-003", Inscritas(cadena))
    End Sub

    <Fact>
    Public Sub Por_materia_anota_lista_de_espera_si_todo_esta_empalmado()
        Using operador As New Operador()
            Assert.Equal("inscribio=False grupo= edo=0", Ejemplo.AbreDialogo({"materia", "1030"}, cadena))
        End Using
        Assert.Single(base.Tablas.Tables("lista_espera").Select("clave_unica = '123456' AND clave_materia = '1030' AND motivo = '1'"))
    End Sub

    <Fact>
    Public Sub Por_materia_rechaza_el_grupo_que_se_lleno_al_inscribir()
        Dim color_despues As Color
        Using operador As New Operador(Marca("1002-002"),
                                       Sub(d) Call New ForAll().Inserta_inscripcion_BD("200009", "1002", "002", Ciclo, "001", 1, 0, 0, New SqlConnection(cadena), False, "otro", 2013, 2024, 0, 0, 0, 0, "001", "", 0, "", False, "", False),
                                       Pulsa("b_inscribir"),
                                       Sub(d) color_despues = Grid(d).Rows(Renglon(Grid(d), "1002-002")).DefaultCellStyle.BackColor)
            Assert.Equal("inscribio=False grupo=002 edo=0", Ejemplo.AbreDialogo({"materia", "1002"}, cadena))
            Assert.Contains("SATURADO", operador.Mensajes(0))
        End Using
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
        Assert.Equal({"I01", "I01", "I02"}, grupos)
        Assert.Single(base.Tablas.Tables("inscripcion").Select("clave_unica = '123456' AND clave_materia = '1020' AND clave_grupo = 'I01' AND edo = '1'"))
    End Sub

    <Fact>
    Public Sub Registrar_devuelve_el_grupo_sin_escribir()
        Using operador As New Operador(Marca("1001-003"), Pulsa("bRegistrar"))
            Assert.Equal("inscribio=True grupo=003 edo=1", Ejemplo.AbreDialogo({"registrar", "1001"}, cadena))
            Assert.Empty(operador.Mensajes)
        End Using
        Assert.DoesNotContain("1001-003", Inscritas(cadena))
    End Sub

    <Fact>
    Public Sub Revalidada_por_dos_inscribe_ambas_y_rechaza_empalme_entre_ellas()
        Using operador As New Operador(Marca("1011-001", "dgv_confirmar"), Marca("1012-002", "dgv_confirmar2"), Pulsa("b_inscribir"),
                                       Marca("1012-001", "dgv_confirmar2"), Pulsa("b_inscribir"))
            Assert.Equal("inscribio=True grupos=001,001 edo=1", Ejemplo.AbreDialogo({"materias"}, cadena))
            Assert.StartsWith("La Materia a Inscribir se empalma con:", operador.Mensajes(0))
        End Using
        Assert.Equal({"1003-001", "1009-001", "1011-001", "1012-001"}, Inscritas(cadena))
    End Sub
End Class
