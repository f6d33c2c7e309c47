' Shows the groups of a student's authorized pre-registered subjects that meet in one chosen
' hour-and-day slot, lets the student mark one group, and enrolls it. Load runs one stored
' procedure for groups, workshops, the last workshop and quotas. It keeps only the groups that
' cover the slot and builds DT_gridview, which the grid is bound to. It then colors each row:
' green when the subject is already enrolled, gray when the group is full, red when it clashes
' with the current timetable, and the remaining rows stay checkable. A checkbox click marks every
' row of one group and caches that group's data in fields, which the Inscribir button then
' validates and either updates or inserts. Callers build the form and then call
' Muestra_Dialogo_Inscribir, which shows it modally and passes back the marked groups, the updated
' lists and whether an enrollment happened.
Imports System.Data.SqlClient
Imports Compartida.ForAll
Imports Compartida

Public Class FMateriaInscribirxHora
    'Constantes
    Private Enum ESTADOS_MATERIAS
        ''' <summary>
        ''' These values only choose which set of row colors Tiene_Color_Renglon counts as a match.
        ''' They are never stored in the grid, because the row color itself is the state.
        ''' </summary>
        SATURADA = 1
        EMPALMADA = 2
        INSCRITA = 3
        MARCADA = 4
    End Enum

    ''' <summary>
    ''' Only I_INSCRIPCION is tested in this class. Buscar_Autorizacion_Tablas skips the
    ''' authorization notice when the final process is I_INSCRIPCION. The members after
    ''' I_PRE_INSCRIPCION take the implicit values 1 to 4.
    ''' </summary>
    Public Enum PROCESO_FINAL_REALIZAR
        INDEFINIDO = -1
        I_PRE_INSCRIPCION = 0
        E_PRE_INSCRIPCION
        I_INSCRIPCION
        E_INSCRIPCION
        TODO
    End Enum

    ''' <summary>
    ''' Holds a subject key, the key that revalidates it and a list, and its three getters return
    ''' them exactly as they were given to the constructor. Because ArrayList is a reference type,
    ''' Regresa_LMaterias hands back the caller's list, not a copy.
    ''' </summary>
    Private Structure MATERIA_REV_TMP
        Dim clave_materia As String
        Dim clave_materia_revalidada As String
        Dim l_materias_revalidadas As ArrayList
        Public Sub New(ByVal clavem As String, ByVal claver As String, ByVal l_materias As ArrayList)
            clave_materia = clavem
            clave_materia_revalidada = claver
            l_materias_revalidadas = l_materias
        End Sub
        Public Function RegresaClaveMateriaRevalidada1() As String
            RegresaClaveMateriaRevalidada1 = clave_materia_revalidada
        End Function

        Public Function RegresaClaveMateria() As String
            RegresaClaveMateria = clave_materia
        End Function

        Public Function Regresa_LMaterias() As ArrayList
            Regresa_LMaterias = l_materias_revalidadas
        End Function

    End Structure
#Region "DECLARACION DE VARIABLES"
    ''' <summary>
    ''' A single connection shared by every query helper in the form. Each helper opens it before
    ''' Fill and closes it afterwards, so it is never left open between calls.
    ''' </summary>
    Private sqlconexion As SqlConnection
    ''' <summary>
    ''' Supplies Ciclo and Periodo to every stored procedure and validator, so all lookups refer to
    ''' the same school period.
    ''' </summary>
    Private cicloEscolar As Calcular_Ciclo_Periodo.CicloEscolar
    Private clave_unica As String
    ''' <summary>
    ''' clave_materia, clave_grupo and cupo describe the group marked most recently. The checkbox
    ''' click handler fills them and b_inscribir_Click reads them, and unchecking a row resets them
    ''' to "" and 0.
    ''' </summary>
    Private clave_materia As String
    Private clave_carrera As String
    Private clave_grupo As String
    Private cupo As Long

    ''' <summary>
    ''' Comes from the grid's CVE_CAR cell, so it is the career that owns the marked group, which
    ''' can differ from clave_carrera, the student's own career.
    ''' </summary>
    Private clave_carrera_materia_inscrita As String
    ''' <summary>
    ''' X is the hour and Y is the day digit. Insertar_GrupoValido searches for Y inside a group's
    ''' dias string and requires hora_inicio &lt;= X &lt; hora_final.
    ''' </summary>
    Private pos_horaxdia As Point
    ''' <summary>
    ''' Set by RecortaFormulario to the height of the last grid row. The Scroll handler adds it to
    ''' the grid height once, while bandera_recorte is up.
    ''' </summary>
    Private alto_extra As Integer
    Private rpe_profesor As String
    ''' <summary>
    ''' Set by Busca_Materia_Taller from the workshop's level. For faculty "015" workshops,
    ''' INTERMEDIO makes the row show capacidad_intermedia instead of capacidad, and the same value
    ''' is passed to the workshop validator.
    ''' </summary>
    Private obj_cupos As CUPOS
    Private obj_tipo_proceso As ForAll.TIPOS_PROCESOS
    Private clave_materia_revalidada As String
    Private tipo_alumno As String
    Private plan As Short
    ''' <summary>
    ''' The grid's data source. Grid row i and DT_gridview row i must stay the same group, because
    ''' Busca_Renglones_DataGridView_Marcados reads the checkbox from the grid and the group data
    ''' from the table at the same index.
    ''' </summary>
    Private DT_gridview As DataTable
    ''' <summary>
    ''' The student's current enrollments in this period. Actualiza_Materias_Inscritas uses them to
    ''' paint green and Actualiza_Grupos_Empalmados uses them to paint red.
    ''' </summary>
    Private DT_inscripciones As DataTable
    Private DT_gruposxdiaxhora As DataTable
    ''' <summary>
    ''' Passed to MCompartido.Consulta_Inscritos_Materia_Grupo_BD for each row that is not a common
    ''' group. Its inscritos column is then copied into the row's INS cell.
    ''' </summary>
    Private DT_inscritos As DataTable
    ''' <summary>
    ''' Workshop subjects with their nivel, from the fourth result set's sibling table 1. It stays
    ''' Nothing when that table is empty, and then no subject counts as a workshop.
    ''' </summary>
    Private DT_talleres As DataTable
    Private DT_ultimo_taller_inscrito As DataTable
    ''' <summary>
    ''' Maps nivel_materia to cupo_total_activo. Busca_Cupo_Activo reads it to pick INTERMEDIO or
    ''' TOTAL.
    ''' </summary>
    Private DT_cupos As DataTable
    ''' <summary>
    ''' The click handler exits at once while this is False. Load sets it True only after every row
    ''' has been colored and locked, so an early close or a failed saturation pass leaves the grid
    ''' unclickable.
    ''' </summary>
    Private bandera_iniciar_validaciones As Boolean = False
    ''' <summary>
    ''' Returned by Muestra_Dialogo_Inscribir. It is set only after a successful update or insert,
    ''' just before the form closes.
    ''' </summary>
    Private bandera_inscribio As Boolean = False
    ''' <summary>
    ''' Raised only around the one-pixel scroll nudge in RecortaFormulario, so only the Scroll event
    ''' caused by that nudge grows the grid.
    ''' </summary>
    Private bandera_recorte As Boolean = False
    Private tipo_modalidad As ForAll.TIPO_MODALIDAD_PRE

    Private OBJ_COMPARTIDA As Compartida.ForAll


    ''' <summary>
    ''' The pre-registered subjects from the caller. Load builds rows only for groups whose subject
    ''' matches an entry here, and the modality lookup reads it again when a row is marked.
    ''' </summary>
    Private list_mat_preinscritas As ArrayList
    ''' <summary>
    ''' Assigned by Muestra_Dialogo_Inscribir just before ShowDialog, not by the constructor. A
    ''' successful enrollment changes it, and the caller receives it back.
    ''' </summary>
    Private list_matinscritas As ArrayList
    ''' <summary>
    ''' Rebuilt on every Inscribir click from the checked rows. The caller receives whatever it
    ''' holds when the dialog closes, even when no enrollment succeeded.
    ''' </summary>
    Private grupo_inscrito_ret As ArrayList
    Private list_mat_solicita_alta As ArrayList
    ''' <summary>
    ''' Pairs of subject and revalidating subject as MAT_REV_USADAA items. Load may append to it,
    ''' and Buscar_Autorizacion_Tablas replaces it with the list Busca_Materia_Autorizada returns.
    ''' </summary>
    Private list_mat_revalidadas_encontradas As ArrayList
    ''' <summary>
    ''' Row color doubles as row state: orange is marked, gray is full, red is a clash and green is
    ''' an enrolled subject. Tiene_Color_Renglon and the read-only routines compare against these
    ''' fields, so two states given the same color would become indistinguishable.
    ''' </summary>
    Private color_marcado As Color = Color.Orange
    Private color_saturado As Color = Color.LightGray
    Private color_empalmado As Color = Color.Red
    Private color_inscrito As Color = Color.MediumSpringGreen
    Private obj_edo_materia As ForAll.EDOMATERIAS
    Private obj_proceso_final_realizar As PROCESO_FINAL_REALIZAR
    Private list_materias As ArrayList
    Private list_matrevalidadas As ArrayList
    ''' <summary>
    ''' The plan that BuscaMateriaRevalidada_MateriaAutorizada uses to pick which old-plan subject a
    ''' table 1 authorization refers to.
    ''' </summary>
    Private ultimo_plan As Short

    Private modalidad_inscripcion As ForAll.MODALIDAD
    ''' <summary>
    ''' Holds the result for whichever group was looked up last. The click handler sets it for the
    ''' marked group, while every saturation pass overwrites it, leaving the value for the last grid
    ''' row. Inserta_inscripcion_BD receives whatever value it holds at that moment.
    ''' </summary>
    Private es_comun As Boolean
    Private ds_comunes As DataSet

    Private str_facultad As String
    Private str_usuario As String
    Private str_grado As String
    ''' <summary>
    ''' Passed unchanged, together with str_grado, to the workshop validator.
    ''' </summary>
    Private int_nivel_materia As Short
    Private generacion As Short

    'SOLO PARA 3RA OPORTUNIDAD DE TUTORES
    Private idTipoElectiva As Short
#End Region

#Region "EVENTOS CLASES"

    'PARA INSCRIPCION
    Public Sub New(ByVal cve_unica As String, ByVal SqlConnection1 As SqlConnection, ByVal cicloEscolar As Calcular_Ciclo_Periodo.CicloEscolar,
                   ByVal cve_carrera As String, ByVal list_mat_preinscritas1 As ArrayList, ByVal pos_horaxdia1 As Point,
                   ByVal OBJ_COMPARTIDA1 As ForAll, ByVal cadena_hora As String, ByVal cadena_dia As String,
                   ByVal obj_tipo_proceso1 As ForAll.TIPOS_PROCESOS, ByVal list_mat_solicita_alta1 As ArrayList,
                   ByVal clave_materia_revalidada1 As String, ByVal lista_mat_revalidadas_encontradas1 As ArrayList,
                   ByVal tipo_alumno1 As String, ByVal plan1 As Short, ByVal obj_edo_materia1 As ForAll.EDOMATERIAS,
                   ByVal obj_proceso_final_realizar1 As PROCESO_FINAL_REALIZAR, ByVal list_materias1 As ArrayList,
                   ByVal list_matrevalidadas1 As ArrayList, ByVal ultimo_plan1 As Short, ByVal cadena As String,
                   ByVal modalidad_inscripcion1 As ForAll.MODALIDAD, ByVal facultad As String, ByVal usuario As String,
                   ByVal grado As String, ByVal nivel_materia As Short, ByVal generacion1 As Short)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        Me.cicloEscolar = cicloEscolar
        clave_unica = cve_unica
        clave_carrera = cve_carrera
        cupo = 0
        clave_grupo = ""
        list_mat_preinscritas = list_mat_preinscritas1
        pos_horaxdia = pos_horaxdia1
        OBJ_COMPARTIDA = OBJ_COMPARTIDA1
        ' The labels must exist here, so InitializeComponent has to run before these assignments.
        lab_hora.Text = cadena_hora
        lab_hora.Refresh()
        lab_dia.Text = cadena_dia
        lab_dia.Refresh()
        obj_tipo_proceso = obj_tipo_proceso1
        plan = plan1
        ' ChangeConnectionString is assigned before escolarConnectionString is read. That read
        ' happens both for this connection and for every helper later constructed with
        ' escolarConnectionString.
        My.Settings.ChangeConnectionString = cadena
        sqlconexion = New SqlConnection(My.Settings.escolarConnectionString)

        list_mat_solicita_alta = list_mat_solicita_alta1
        clave_materia_revalidada = clave_materia_revalidada1
        list_mat_revalidadas_encontradas = lista_mat_revalidadas_encontradas1
        tipo_alumno = tipo_alumno1

        ' obj_edo_materia, obj_proceso_final_realizar, list_materias, list_matrevalidadas and
        ' ultimo_plan are read only by the authorization path that opens for third attempts.
        obj_edo_materia = obj_edo_materia1
        obj_proceso_final_realizar = obj_proceso_final_realizar1
        list_materias = list_materias1
        list_matrevalidadas = list_matrevalidadas1
        ultimo_plan = ultimo_plan1
        modalidad_inscripcion = modalidad_inscripcion1
        str_facultad = facultad
        str_usuario = usuario
        str_grado = grado
        int_nivel_materia = nivel_materia
        Me.generacion = generacion1
    End Sub

    Private Sub FMateriaInscribirxHora_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Leave

    End Sub
    ''' <summary>
    ''' Load order matters. It fetches the tables, builds the rows, and paints green, then gray,
    ''' then red. Only after that does it lock cells, enable clicks and shrink the form. The clash
    ''' painter skips rows that are already red or green but repaints gray ones, so this order
    ''' decides which color a row ends with.
    ''' </summary>
    Private Sub FMateriaInscribir_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim hubo_error As Boolean = False
        Dim obj_ds_get_gruposxdiaxhora As DataSet

        b_inscribir.Enabled = True
        b_inscribir.Refresh()

        bandera_iniciar_validaciones = False
        ' Keeps the dialog above its owner while it is open.
        Me.TopMost = True
        ' Table 0 holds the groups, table 1 the workshops, table 2 the last workshop taken and
        ' table 3 the quotas. The helper returns Nothing unless table 0 has rows.
        obj_ds_get_gruposxdiaxhora = Regresa_GruposxHoraxDia_BD(clave_carrera, hubo_error, plan, Me.generacion)

        If obj_ds_get_gruposxdiaxhora IsNot Nothing Then
            ' Tables 1 to 3 are indexed directly, so whenever table 0 has rows the procedure must
            ' return at least four result sets. Otherwise the indexer throws before the error
            ' check below is reached.
            If obj_ds_get_gruposxdiaxhora.Tables(0) IsNot Nothing AndAlso obj_ds_get_gruposxdiaxhora.Tables(0).Rows.Count > 0 Then
                DT_gruposxdiaxhora = obj_ds_get_gruposxdiaxhora.Tables(0)
            Else
                DT_gruposxdiaxhora = Nothing
            End If

            If obj_ds_get_gruposxdiaxhora.Tables(1) IsNot Nothing AndAlso obj_ds_get_gruposxdiaxhora.Tables(1).Rows.Count > 0 Then
                DT_talleres = obj_ds_get_gruposxdiaxhora.Tables(1)
            Else
                DT_talleres = Nothing
            End If

            If obj_ds_get_gruposxdiaxhora.Tables(2) IsNot Nothing AndAlso obj_ds_get_gruposxdiaxhora.Tables(2).Rows.Count > 0 Then
                DT_ultimo_taller_inscrito = obj_ds_get_gruposxdiaxhora.Tables(2)
            Else
                DT_ultimo_taller_inscrito = Nothing
            End If
            If obj_ds_get_gruposxdiaxhora.Tables(3) IsNot Nothing AndAlso obj_ds_get_gruposxdiaxhora.Tables(3).Rows.Count > 0 Then
                DT_cupos = obj_ds_get_gruposxdiaxhora.Tables(3)
            Else
                DT_cupos = Nothing
            End If
        End If

        ' Closes when the groups query failed or the group table is empty. An empty workshop
        ' table only means that no group is a workshop.
        If hubo_error OrElse DT_gruposxdiaxhora Is Nothing OrElse DT_gruposxdiaxhora.Rows.Count = 0 Then
            MessageBoxx("No existen grupos", "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Me.Close()
            Exit Sub
        End If

        ' An empty result is not an error: DT_inscripciones is then simply empty, and no row is
        ' painted green or red.
        DT_inscripciones = OBJ_COMPARTIDA.Consulta_InscripcionesxClaveUnica_BD(clave_unica, cicloEscolar, hubo_error, "", plan, clave_carrera, generacion, My.Settings.escolarConnectionString)

        If hubo_error Then
            MessageBoxx("Ocurrió un error al consultar su inscripción", "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Me.Close()
            Exit Sub
        End If
        If DT_gruposxdiaxhora IsNot Nothing AndAlso DT_gruposxdiaxhora.Rows.Count > 0 Then
            ' The grid is bound to the empty DT_gridview before any row is added, so every row
            ' appended to the table shows up in the grid in the same order.
            DT_gridview = MCompartido.Crea_Columnas_DataTablexCodigo()
            dgv_confirmar.DataSource = DT_gridview
            MCompartido.Inserta_Columna_CheckBox_DataGridView("Marcado", dgv_confirmar)
            Oculta_Columnas_DataGridView(True)

            ' Starts True and drops to False as soon as any pre-registered entry matching a group
            ' in DT_gruposxdiaxhora has Autorizada other than 1. The slot filter has not run yet,
            ' so a match on a group outside the slot also counts, and the form closes after the
            ' loop even if other rows were added.
            Dim insertado As Boolean = True
            ds_comunes = Nothing
            es_comun = False

            Try
                ' Every group row is compared with every pre-registered entry. A match is made by
                ' the entry's plan key or its own key against the group row's first column.
                For Each obj_gruposxmateria As DataRow In DT_gruposxdiaxhora.Rows
                    ' A Nothing list skips every group, leaving the grid empty while insertado
                    ' stays True. The result is the "No existen grupos en este horario" message.
                    If list_mat_preinscritas Is Nothing Then
                        Continue For
                    End If
                    For Each obj_mat_preinscrita As ForAll.MAT_PRE_INSCRITAA In list_mat_preinscritas
                        If obj_mat_preinscrita.ClaveMateriaPlan = obj_gruposxmateria.ItemArray(0) OrElse obj_mat_preinscrita.ClaveMateria = obj_gruposxmateria.ItemArray(0) Then
                            If obj_mat_preinscrita.Autorizada = 1 Then
                                ' Appends the plan key and own key as a used revalidation pair,
                                ' but only when the subject is not already listed and the list
                                ' already has entries. A Nothing or empty list is left as it is.
                                If Not OBJ_COMPARTIDA.Existe_Materia_lmaterias_revalidadas(obj_mat_preinscrita.ClaveMateriaPlan, list_mat_revalidadas_encontradas, 0) Then
                                    If list_mat_revalidadas_encontradas IsNot Nothing AndAlso list_mat_revalidadas_encontradas.Count > 0 Then
                                        list_mat_revalidadas_encontradas = Inserta_Lista_Materias_Revalidadas(list_mat_revalidadas_encontradas, obj_mat_preinscrita.ClaveMateriaPlan, obj_mat_preinscrita.ClaveMateria,
                                        obj_mat_preinscrita.TipoMateriaRevalidacionNormal, obj_mat_preinscrita.Incluyente)
                                    End If
                                End If
                                ds_comunes = Nothing
                                es_comun = False
                                ' A DataSet comes back only when the procedure's status flag is 1,
                                ' which is what makes the group common.
                                ds_comunes = Busca_Capacidades_Materia_ComunxGrupo_BD(obj_gruposxmateria("clave_materia"), cicloEscolar, hubo_error, clave_carrera, plan, sqlconexion, obj_gruposxmateria("clave_grupo"))

                                If ds_comunes IsNot Nothing AndAlso ds_comunes.Tables.Count > 0 Then
                                    es_comun = True
                                End If

                                ' The group is added only if it is not already in DT_gridview and
                                ' one of its schedule rows covers the slot. When both keys of an
                                ' entry match, or two entries match the same group, the duplicate
                                ' check keeps a single row.
                                Inserta_Renglones_DataTablexCodigo(obj_gruposxmateria, DT_gridview, DT_gruposxdiaxhora, es_comun, ds_comunes)
                            Else
                                insertado = False
                            End If
                        End If
                    Next
                Next
            Catch ex As Exception
                MessageBoxx("Error al cargar los grupos" & vbCrLf & ex.ToString, "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try

            ' Four outcomes follow. No rows with every match authorized means no group in this
            ' slot. No rows with an unauthorized match, or rows with one, both mean authorization
            ' is required. Rows with every match authorized go on to painting.
            If DT_gridview.Rows.Count = 0 Then
                If insertado Then
                    MessageBoxx("No existen grupos en este horario", "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Me.Close()
                    Exit Sub
                Else
                    MessageBoxx("Es necesario tener todas las Materias PreInscritas Autorizadas", "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Me.Close()
                    Exit Sub
                End If
            Else
                If Not insertado Then
                    MessageBoxx("Es necesario tener todas las Materias PreInscritas Autorizadas", "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Me.Close()
                    Exit Sub
                End If
                ' Green is painted first, so that the clash pass, which leaves green rows alone,
                ' cannot turn an enrolled subject red.
                Actualiza_Materias_Inscritas(DT_inscripciones)

                ' On False the message is shown, but the form stays open with no red rows and with
                ' bandera_iniciar_validaciones still False, so no group can be marked.
                Dim regreso_saturadas As Boolean = Actualiza_Grupos_Saturados(dgv_confirmar, plan, clave_carrera, generacion)

                If Not regreso_saturadas Then
                    MessageBoxx("Ocurrió un error al buscar las inscripciones", "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Else

                    For index As Integer = 0 To DT_gridview.Rows.Count - 1
                        ' Each call checks every enrollment against every grid row. Rows painted
                        ' red by an earlier call fail the color test and are left as they are, so
                        ' the repeats do not change the result.
                        Actualiza_Grupos_Empalmados(DT_gridview.Rows(index)("clave_materia"))
                    Next

                    ' Locking runs after all painting because it decides from the checkbox color
                    ' which checkboxes stay editable.
                    Poner_SoloLectura_Campos(dgv_confirmar)
                    bandera_iniciar_validaciones = True
                    ' Clicks are allowed before the resize. The resize only changes sizes and
                    ' raises one Scroll event.
                    RecortaFormulario(dgv_confirmar)
                    bandera_recorte = False
                End If
            End If
        Else
            MessageBoxx("NO existen grupos para realizar la INSCRIPCION", "AVISO", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Me.Close()
            Exit Sub
        End If

    End Sub


    Private Sub FMateriaInscribirxHora_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles MyBase.KeyPress
        ' Closing with Cancel leaves bandera_inscribio False, so the caller sees that nothing was
        ' enrolled.
        If e.KeyChar = Chr(Keys.Escape) Then
            Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
            Me.Close()
        End If
    End Sub
    ''' <summary>
    ''' Only the MARCAR checkbox changes state. Checking a group paints it orange, unchecks
    ''' every other row that is not blocking, and checks every row that shares the CVE_GPO_MOSTRAR key. That
    ''' way only one group, with all its schedule rows, is marked at a time. The click also stores
    ''' the values that b_inscribir needs.
    ''' </summary>
    Private Sub dgv_confirmar_CellContentClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgv_confirmar.CellContentClick
        If Not bandera_iniciar_validaciones Then
            Exit Sub
        End If

        ' Clicks on the header row (-1) and on columns other than the checkbox fall through to the
        ' ElseIf below.
        If e.RowIndex <> -1 AndAlso e.ColumnIndex = POS_DATAGRID.MARCAR Then
            Dim hubo_error As Boolean

            ' Value already holds the new state because CurrentCellDirtyStateChanged commits the
            ' toggle. Red, gray and green rows are read-only, so clicking them lands in the last
            ' Else.
            If Not dgv_confirmar.Rows(e.RowIndex).Cells(e.ColumnIndex).ReadOnly AndAlso dgv_confirmar.Rows(e.RowIndex).Cells(e.ColumnIndex).Value = 1 Then
                Dim i As Short = 0
                ' The body runs exactly twice. Every step writes fixed values, so the second pass
                ' leaves the same result as the first.
                Do
                    CType(sender, DataGridView).Rows(e.RowIndex).DefaultCellStyle.BackColor = color_marcado
                    CType(sender, DataGridView).Rows(e.RowIndex).Cells(POS_DATAGRID.MARCAR).Style.BackColor = color_marcado
                    dgv_confirmar.Rows(e.RowIndex).Selected = False 'Esto le quita el color celeste
                    dgv_confirmar.ClearSelection()
                    ' Other groups are unchecked before this group's rows are checked. For
                    ' example, with rows A and B keyed "1234-01" and row C keyed "5678-02",
                    ' clicking A leaves A and B orange and checked, and C plain and unchecked.
                    Desmarca_Renglones_diferente_clave(dgv_confirmar.Rows(e.RowIndex).Cells(POS_DATAGRID.CVE_GPO_MOSTRAR).Value)
                    MarcaDesmarca_RenglonesxClave(dgv_confirmar.Rows(e.RowIndex).Cells(POS_DATAGRID.CVE_GPO_MOSTRAR).Value, color_marcado)
                    i += 1
                Loop While i < 2

                ' Cells are read by their POS_DATAGRID position, which must follow the column order
                ' of DT_gridview.
                clave_materia = CType(sender, DataGridView).Rows(e.RowIndex).Cells(POS_DATAGRID.CVE_MAT).Value
                clave_grupo = CType(sender, DataGridView).Rows(e.RowIndex).Cells(POS_DATAGRID.CVE_GPO).Value
                ds_comunes = Nothing
                es_comun = False
                ' Recomputed for the marked group so that es_comun matches it when
                ' b_inscribir_Click passes the value to Inserta_inscripcion_BD.
                ds_comunes = Busca_Capacidades_Materia_ComunxGrupo_BD(clave_materia, cicloEscolar, hubo_error, clave_carrera, plan, sqlconexion, clave_grupo)

                If ds_comunes IsNot Nothing AndAlso ds_comunes.Tables.Count > 0 Then
                    es_comun = True
                End If


                ' For a faculty "015" workshop this is capacidad_intermedia when obj_cupos was
                ' INTERMEDIO at load time. Otherwise it is the plain capacidad, or 0 when the
                ' source was DBNull.
                cupo = CInt(CType(sender, DataGridView).Rows(e.RowIndex).Cells(POS_DATAGRID.CAP).Value)

                clave_carrera_materia_inscrita = CType(sender, DataGridView).Rows(e.RowIndex).Cells(POS_DATAGRID.CVE_CAR).Value
                ' Looks the modality up in the pre-registration list. The result is NINGUNO when
                ' no entry matches the subject.
                tipo_modalidad = Regresa_TipoModalidad_PreInscrita(clave_materia)
                rpe_profesor = CType(sender, DataGridView).Rows(e.RowIndex).Cells(POS_DATAGRID.RPE).Value
            ElseIf Not dgv_confirmar.Rows(e.RowIndex).Cells(e.ColumnIndex).ReadOnly Then
                ' Unchecking clears every cached value. A stale group can then never reach the
                ' insert, and b_inscribir finds no checked row and asks the student to mark one.
                clave_materia = ""
                clave_grupo = ""
                cupo = 0
                clave_carrera_materia_inscrita = ""
                tipo_modalidad = TIPO_MODALIDAD_PRE.NINGUNO
                rpe_profesor = ""
                Dim i As Short = 0
                Do
                    CType(sender, DataGridView).Rows(e.RowIndex).DefaultCellStyle.BackColor = color_desmarcado
                    CType(sender, DataGridView).Rows(e.RowIndex).Cells(POS_DATAGRID.MARCAR).Style.BackColor = color_desmarcado
                    ' Nothing is written to the clicked cell first. MarcaDesmarca_RenglonesxClave
                    ' then writes 0 to every row with the same key, including this one.
                    CType(sender, DataGridView).Rows(e.RowIndex).Cells(POS_DATAGRID.MARCAR).Value = Nothing
                    dgv_confirmar.Rows(e.RowIndex).Selected = False 'Esto le quita el color celeste
                    dgv_confirmar.ClearSelection()
                    MarcaDesmarca_RenglonesxClave(dgv_confirmar.Rows(e.RowIndex).Cells(POS_DATAGRID.CVE_GPO_MOSTRAR).Value, color_desmarcado)
                    i += 1
                Loop While i < 2
            Else
                dgv_confirmar.ClearSelection()
            End If
        ElseIf e.RowIndex <> -1 AndAlso CType(sender, DataGridView).Rows(e.RowIndex).ReadOnly Then
            dgv_confirmar.ClearSelection()
        End If

    End Sub

    Private Sub dgv_confirmar_CurrentCellDirtyStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgv_confirmar.CurrentCellDirtyStateChanged
        ' Committing at once makes the checkbox's Value hold the new state when CellContentClick
        ' reads it. Without it, the handler would see the state from before the click.
        If dgv_confirmar.IsCurrentCellDirty Then
            dgv_confirmar.CommitEdit(DataGridViewDataErrorContexts.Commit)
        End If
    End Sub

    Private Sub dgv_confirmar_Scroll(ByVal sender As Object, ByVal e As System.Windows.Forms.ScrollEventArgs) Handles dgv_confirmar.Scroll
        ' Grows the grid by one row height only while the flag is up. Scrolling by the user
        ' afterwards leaves the size alone.
        If bandera_recorte Then
            dgv_confirmar.Size = New System.Drawing.Size(dgv_confirmar.Size.Width, dgv_confirmar.Size.Height + alto_extra)
        End If
    End Sub


#End Region
#Region "Metodos Clase"

    ''' <summary>
    ''' Collects every row whose checkbox is 1 into a new list, reading each row's data from
    ''' DT_gridview at the same index. This only works while the grid and the table keep the same
    ''' order, which is why MARCAR and every visible column are NotSortable. Returns False when
    ''' nothing is marked.
    ''' </summary>
    Private Function Busca_Renglones_DataGridView_Marcados() As Boolean
        Busca_Renglones_DataGridView_Marcados = False
        ' The previous list is cleared and replaced, so each Inscribir click reports only the rows
        ' checked at that moment.
        If grupo_inscrito_ret IsNot Nothing Then
            grupo_inscrito_ret.Clear()
            grupo_inscrito_ret = Nothing
        End If
        grupo_inscrito_ret = New ArrayList
        For index As Integer = 0 To dgv_confirmar.Rows.Count - 1

            ' Unchecked rows hold 0 or Nothing, and both fail this test.
            If dgv_confirmar.Rows(index).Cells(POS_DATAGRID.MARCAR).Value = 1 Then
                Dim obj_grupo As GRUPO_INSCRITO


                ' The sixth GRUPO_INSCRITO argument is always an empty string here, and the hours
                ' come from the text columns copied in Inserta_Renglones_DataTablexCodigo.
                obj_grupo = New GRUPO_INSCRITO(DT_gridview.Rows(index)("clave_materia"), DT_gridview.Rows(index)("clave_grupo"),
                                                            DT_gridview.Rows(index)("hora_inicio"), DT_gridview.Rows(index)("hora_final"),
                                                            DT_gridview.Rows(index)("dias"), "", DT_gridview.Rows(index)("vigencia_inicial"), DT_gridview.Rows(index)("vigencia_final"), DT_gridview.Rows(index)("modular"))
                grupo_inscrito_ret.Add(obj_grupo)
                Busca_Renglones_DataGridView_Marcados = True

            End If
        Next
    End Function

    ''' <summary>
    ''' Every column name used here must exist in DT_gridview, because looking up a missing name
    ''' throws. The key columns, the hour columns, the career, the package and the per-career common
    ''' counts are hidden, while the display columns stay visible and cannot be sorted.
    ''' </summary>
    Private Sub Oculta_Columnas_DataGridView(ByVal para_pruebas As Boolean)
        dgv_confirmar.Columns(POS_DATAGRID.MARCAR).SortMode = DataGridViewColumnSortMode.NotSortable
        dgv_confirmar.Columns("clave_materia").Visible = False
        dgv_confirmar.Columns("clave_grupo").Visible = False
        dgv_confirmar.Columns("cve_gpo").HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
        dgv_confirmar.Columns("cve_gpo").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
        dgv_confirmar.Columns("cve_gpo").HeaderText = "Clave y Grupo"
        dgv_confirmar.Columns("cve_gpo").Visible = True
        dgv_confirmar.Columns("cve_gpo").SortMode = DataGridViewColumnSortMode.NotSortable

        dgv_confirmar.Columns("materia").HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
        dgv_confirmar.Columns("materia").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
        dgv_confirmar.Columns("materia").HeaderText = "Materia"
        dgv_confirmar.Columns("materia").Visible = True
        dgv_confirmar.Columns("materia").SortMode = DataGridViewColumnSortMode.NotSortable

        dgv_confirmar.Columns("rpe_profesor").Visible = False

        dgv_confirmar.Columns("profesor").HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
        dgv_confirmar.Columns("profesor").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
        dgv_confirmar.Columns("profesor").HeaderText = "Profesores"
        dgv_confirmar.Columns("profesor").Visible = True
        dgv_confirmar.Columns("profesor").SortMode = DataGridViewColumnSortMode.NotSortable

        dgv_confirmar.Columns("dias").HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
        dgv_confirmar.Columns("dias").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
        dgv_confirmar.Columns("dias").HeaderText = "Dias"
        dgv_confirmar.Columns("dias").Visible = True
        dgv_confirmar.Columns("dias").SortMode = DataGridViewColumnSortMode.NotSortable

        dgv_confirmar.Columns("horario").HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
        dgv_confirmar.Columns("horario").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
        dgv_confirmar.Columns("horario").HeaderText = "Horarios"
        dgv_confirmar.Columns("horario").Visible = True
        dgv_confirmar.Columns("horario").SortMode = DataGridViewColumnSortMode.NotSortable

        dgv_confirmar.Columns("hora_inicio").Visible = False
        dgv_confirmar.Columns("hora_final").Visible = False

        dgv_confirmar.Columns("salon").HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
        dgv_confirmar.Columns("salon").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
        dgv_confirmar.Columns("salon").HeaderText = "Salones"
        dgv_confirmar.Columns("salon").Visible = True
        dgv_confirmar.Columns("salon").SortMode = DataGridViewColumnSortMode.NotSortable

        dgv_confirmar.Columns("capacidad").HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
        dgv_confirmar.Columns("capacidad").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
        dgv_confirmar.Columns("capacidad").HeaderText = "Cupo"
        dgv_confirmar.Columns("capacidad").Visible = True
        dgv_confirmar.Columns("capacidad").SortMode = DataGridViewColumnSortMode.NotSortable

        dgv_confirmar.Columns("inscritos").HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
        dgv_confirmar.Columns("inscritos").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
        dgv_confirmar.Columns("inscritos").HeaderText = "Inscritos"
        dgv_confirmar.Columns("inscritos").Visible = True
        dgv_confirmar.Columns("inscritos").SortMode = DataGridViewColumnSortMode.NotSortable

        dgv_confirmar.Columns("clave_carrera").Visible = False

        dgv_confirmar.Columns("cupoxMateria").HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
        dgv_confirmar.Columns("cupoxMateria").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
        dgv_confirmar.Columns("cupoxMateria").HeaderText = "Cupo por Carrera (solo mat. común)"
        ' The per-career columns stay hidden even for common groups, whose INS_COM cell the
        ' saturation pass sets to 0.
        dgv_confirmar.Columns("cupoxMateria").Visible = False
        dgv_confirmar.Columns("cupoxMateria").SortMode = DataGridViewColumnSortMode.NotSortable

        dgv_confirmar.Columns("inscritosxcarrera").HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
        dgv_confirmar.Columns("inscritosxcarrera").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
        dgv_confirmar.Columns("inscritosxcarrera").HeaderText = "Inscritos por Carrera (solo mat. común)"
        dgv_confirmar.Columns("inscritosxcarrera").Visible = False
        dgv_confirmar.Columns("inscritosxcarrera").SortMode = DataGridViewColumnSortMode.NotSortable

        dgv_confirmar.Columns("empalma").HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
        dgv_confirmar.Columns("empalma").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
        dgv_confirmar.Columns("empalma").HeaderText = "Empalmada con"
        dgv_confirmar.Columns("empalma").Visible = True
        dgv_confirmar.Columns("empalma").SortMode = DataGridViewColumnSortMode.NotSortable

        dgv_confirmar.Columns("clave_paquete").HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
        dgv_confirmar.Columns("clave_paquete").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
        dgv_confirmar.Columns("clave_paquete").Visible = False
        dgv_confirmar.Columns("clave_paquete").SortMode = DataGridViewColumnSortMode.NotSortable

    End Sub

    ''' <summary>
    ''' Copies one group row into DT_gridview. Duplicates and groups that do not cover pos_horaxdia
    ''' are skipped, the capacity is chosen, and one of the two count columns is seeded with 0.
    ''' </summary>
    Private Sub Inserta_Renglones_DataTablexCodigo(ByVal obj_gruposxmateria As DataRow, ByRef DT_gridview As DataTable, ByVal DT_gruposxdiaxhora As DataTable, ByVal es_comun As Boolean, ByVal ds_comunes As DataSet)
        Dim dr As DataRow = Nothing
        If Busca_Grupo_Insertado(obj_gruposxmateria, DT_gridview) Then
            Exit Sub
        End If

        ' The group's keys are passed on their own so that Insertar_GrupoValido can search all of
        ' that group's schedule rows, not only this one.
        If Insertar_GrupoValido(DT_gruposxdiaxhora, pos_horaxdia, obj_gruposxmateria("clave_materia"), obj_gruposxmateria("clave_grupo")) Then

            dr = DT_gridview.NewRow()
            dr("clave_materia") = obj_gruposxmateria("clave_materia")
            dr("clave_grupo") = obj_gruposxmateria("clave_grupo")
            dr("cve_gpo") = obj_gruposxmateria("cve_gpo")
            dr("materia") = obj_gruposxmateria("materia")
            dr("rpe_profesor") = obj_gruposxmateria("rpe_profesor")
            dr("profesor") = obj_gruposxmateria("profesor")
            dr("dias") = obj_gruposxmateria("dias")
            dr("horario") = obj_gruposxmateria("horario")
            ' The hours are stored as text, which GRUPO_INSCRITO later receives as
            ' Regresa_Hora_Inicio and Regresa_Hora_Final.
            dr("hora_inicio") = CType(obj_gruposxmateria("hora_inicio"), String)
            dr("hora_final") = CType(obj_gruposxmateria("hora_final"), String)
            dr("salon") = obj_gruposxmateria("salon")
            ' A DBNull capacity becomes 0. With INS at 0, the saturation test 0 >= 0 then paints
            ' the row gray and locks it.
            If obj_gruposxmateria("capacidad") Is DBNull.Value Then
                dr("capacidad") = 0
            Else
                ' Busca_Materia_Taller sets obj_cupos for this subject's workshop level before the
                ' next line reads it. A level whose cupo_total_activo equals INTERMEDIO shows
                ' capacidad_intermedia.
                If str_facultad = "015" AndAlso Busca_Materia_Taller(obj_gruposxmateria("clave_materia")) Then
                    If obj_cupos = CUPOS.INTERMEDIO Then
                        dr("capacidad") = CType(obj_gruposxmateria("capacidad_intermedia"), Integer)
                    Else
                        dr("capacidad") = CType(obj_gruposxmateria("capacidad"), Integer)
                    End If
                Else
                    dr("capacidad") = CType(obj_gruposxmateria("capacidad"), Integer)
                End If
            End If

            ' Only one count column gets 0, and the other stays DBNull. A common group therefore
            ' has a DBNull INS, which the saturation test reads as 0 inscribed, so with capacity
            ' 30 the check is 0 >= 30 and the row is not gray.
            If es_comun Then
                dr("inscritosxcarrera") = 0

            Else
                dr("inscritos") = 0
            End If
            dr("clave_carrera") = CType(obj_gruposxmateria("clave_carrera_materia"), String)
            dr("empalma") = ""
            ' Every row gets the package "XX", the same value b_inscribir_Click passes to
            ' Inserta_materia_lMaterias_Inscritas.
            dr("clave_paquete") = "XX"
            dr("vigencia_inicial") = obj_gruposxmateria("vigencia_inicial")
            dr("vigencia_final") = obj_gruposxmateria("vigencia_final")
            dr("modular") = obj_gruposxmateria("modular")

            DT_gridview.Rows.Add(dr)
        End If
    End Sub

    ''' <summary>
    ''' Returns cupoxMateria from the first row whose clave_grupo equals the argument, converted to
    ''' Short. The result is 0 when the table is Nothing, empty or has no such group.
    ''' </summary>
    Private Function Regresa_CapacidadComunxGrupo(ByVal dt_comunes As DataTable, ByVal clave_grupo As String) As Short
        If dt_comunes IsNot Nothing AndAlso dt_comunes.Rows.Count > 0 Then
            For index As Short = 0 To dt_comunes.Rows.Count - 1
                If dt_comunes.Rows(index)("clave_grupo") = clave_grupo Then
                    Return dt_comunes.Rows(index)("cupoxMateria")
                End If
            Next
        End If
        Return 0
    End Function

    ''' <summary>
    ''' Same search as Regresa_CapacidadComunxGrupo, but it returns inscritosxcarrera. A missing
    ''' group gives 0.
    ''' </summary>
    Private Function Regresa_InscritosComunxGrupo(ByVal dt_comunes As DataTable, ByVal clave_grupo As String) As Short
        If dt_comunes IsNot Nothing AndAlso dt_comunes.Rows.Count > 0 Then
            For index As Short = 0 To dt_comunes.Rows.Count - 1
                If dt_comunes.Rows(index)("clave_grupo") = clave_grupo Then
                    Return dt_comunes.Rows(index)("inscritosxcarrera")
                End If
            Next
        End If
        Return 0
    End Function

    ''' <summary>
    ''' Works on Me.dgv_confirmar, the form's own grid. Common groups get INS_COM set to 0 and are
    ''' colored on their current CAP and INS, while other groups get INS refreshed from the
    ''' enrollment counts first. It returns False as soon as a counts query reports an error,
    ''' leaving the remaining rows untouched.
    ''' </summary>
    Private Function Actualiza_Grupos_Saturados(ByRef dgv_confirmar As DataGridView, ByVal plan As Short, ByVal carrera As String, ByVal generacion As Short) As Boolean

        Dim horario As String = ""
        Dim existe_cupos As Boolean
        Dim hubo_error1 As Boolean

        existe_cupos = False
        hubo_error1 = False

        For i As Integer = 0 To Me.dgv_confirmar.Rows.Count - 1
            existe_cupos = False
            Me.es_comun = False
            ds_comunes = Nothing

            ' hubo_error1 is not reset inside the loop. A status flag of -1 from the common lookup
            ' returns Nothing and sends the row to the counts branch with the error already set,
            ' which ends the pass with False.
            ds_comunes = Busca_Capacidades_Materia_ComunxGrupo_BD(Me.dgv_confirmar.Rows(i).Cells(POS_DATAGRID.CVE_MAT).Value, Me.cicloEscolar, hubo_error1, clave_carrera, Me.plan, sqlconexion, Me.dgv_confirmar.Rows(i).Cells(POS_DATAGRID.CVE_GPO).Value)

            If ds_comunes IsNot Nothing AndAlso ds_comunes.Tables.Count > 0 Then
                Me.es_comun = True

                ' For a common group, INS_COM is set to 0 whether Tables(2) has rows or not, and
                ' INS is not refreshed here. Saturation is then judged on the values already
                ' in CAP and INS. When the flag is 1, the DataSet must hold at least three
                ' tables, or this indexer throws.
                If ds_comunes.Tables(2) IsNot Nothing AndAlso ds_comunes.Tables(2).Rows.Count > 0 Then
                    Me.dgv_confirmar.Rows(i).Cells(POS_DATAGRID.INS_COM).Value = 0
                Else
                    Me.dgv_confirmar.Rows(i).Cells(POS_DATAGRID.INS_COM).Value = 0
                End If

                Actualiza_Color_Saturado_y_Formato_Horario(i, Me.dgv_confirmar)
            Else
                MCompartido.Consulta_Inscritos_Materia_Grupo_BD(Me.dgv_confirmar.Rows(i).Cells(POS_DATAGRID.CVE_MAT).Value, _
                                            Me.cicloEscolar, hubo_error1, Me.sqlconexion, Me.DT_inscritos, plan, carrera, generacion)

                If Not Me.DT_inscritos Is Nothing And Not hubo_error1 Then
                    For j As Integer = 0 To Me.DT_inscritos.Rows.Count - 1

                        ' The counts hold every group of the subject, so the group key picks this
                        ' row's number. The first match is taken.
                        If Me.dgv_confirmar.Rows(i).Cells(POS_DATAGRID.CVE_MAT).Value = Me.DT_inscritos.Rows(j).Item("clave_materia") AndAlso
                           Me.dgv_confirmar.Rows(i).Cells(POS_DATAGRID.CVE_GPO).Value = Me.DT_inscritos.Rows(j).Item("clave_grupo") Then
                            Me.dgv_confirmar.Rows(i).Cells(POS_DATAGRID.INS).Value = Me.DT_inscritos.Rows(j).Item("inscritos")

                            Actualiza_Color_Saturado_y_Formato_Horario(i, Me.dgv_confirmar)
                            existe_cupos = True
                            Exit For
                        End If
                    Next
                    ' The group has no count, so INS keeps its seeded 0 or DBNull, and the row is
                    ' colored on that value.
                    If Not existe_cupos Then
                        Actualiza_Color_Saturado_y_Formato_Horario(i, Me.dgv_confirmar)
                    End If
                Else
                    If Not hubo_error1 Then
                        ' With no count table and no error, INS becomes 0 and only the time text
                        ' is reformatted. The row is not tested for saturation in this branch.
                        Me.dgv_confirmar.Rows(i).Cells(POS_DATAGRID.INS).Value = 0
                        horario = Me.dgv_confirmar.Rows(i).Cells(POS_DATAGRID.HOR).Value
                        horario = horario.Replace(".", ":")
                        Me.dgv_confirmar.Rows(i).Cells(POS_DATAGRID.HOR).Value = horario
                    Else
                        Return False
                    End If
                End If
            End If

        Next
        Return True
    End Function

    ''' <summary>
    ''' A clash is any HORA state other than ESTA_FUERA_HORAS, ESTA_ANTES_HORA_INICIAL or
    ''' ESTA_DESPUES_HORA_FINAL, and it is checked only when the days in DIAS overlap. Red
    ''' overrides gray, but rows that are already red or green are not repainted. A clash also locks
    ''' every other row of the same subject and group.
    ''' </summary>
    Private Function Actualiza_Grupos_Empalmados(ByVal clave_materia As String) As Boolean
        Dim dias As String = ""
        Dim edo As MCompartido.HORA = MCompartido.HORA.ESTA_FUERA_HORAS
        Dim empalmo As Boolean
        ' With no current enrollments nothing can clash, and no row is painted red.
        If Me.DT_inscripciones IsNot Nothing AndAlso Me.DT_inscripciones.Rows.Count > 0 Then
            For i As Short = 0 To Me.DT_inscripciones.Rows.Count - 1
                dias = Me.DT_inscripciones.Rows(i).Item("dias")

                For j As Short = 0 To Me.dgv_confirmar.Rows.Count - 1

                    ' The hours are compared only when the enrollment's day string and the row's
                    ' DIAS share a day, as decided by MCompartido.Existe_Dias.
                    If MCompartido.Existe_Dias(dias, Me.dgv_confirmar.Rows(j).Cells(POS_DATAGRID.DIAS).Value) Then
                        edo = MCompartido.Existe_Horario_Empalmado(Me.DT_inscripciones.Rows(i), Me.dgv_confirmar.Rows(j))

                        Select Case edo
                            Case MCompartido.HORA.ESTA_FUERA_HORAS
                                empalmo = False
                            Case MCompartido.HORA.ESTA_ANTES_HORA_INICIAL
                                empalmo = False
                            Case MCompartido.HORA.ESTA_DESPUES_HORA_FINAL
                                empalmo = False
                            Case Else
                                empalmo = True
                        End Select

                        If empalmo Then
                            ' With EMPALMADA, Tiene_Color_Renglon returns True for red or green,
                            ' so only rows of other colors, gray included, are repainted.
                            If Not Tiene_Color_Renglon(Me.dgv_confirmar.Rows(j).DefaultCellStyle.BackColor, ESTADOS_MATERIAS.EMPALMADA) Then
                                Me.dgv_confirmar.Rows(j).DefaultCellStyle.BackColor = color_empalmado
                                Me.dgv_confirmar.Rows(j).Cells(POS_DATAGRID.MARCAR).Style.BackColor = color_empalmado
                                Me.dgv_confirmar.Rows(j).Selected = False
                                ' Locking the row keeps its checkbox from being toggled.
                                Me.dgv_confirmar.Rows(j).ReadOnly = True
                                ' The other schedule rows of the same subject and group turn red
                                ' as well, even when their own hours do not clash. For example, if
                                ' the Monday row of group 01 clashes, its Wednesday row is locked
                                ' too.
                                For z As Short = 0 To Me.dgv_confirmar.Rows.Count - 1
                                    If j <> z Then
                                        If Me.dgv_confirmar.Rows(j).Cells("clave_materia").Value = Me.dgv_confirmar.Rows(z).Cells("clave_materia").Value AndAlso
                                           Me.dgv_confirmar.Rows(j).Cells("clave_grupo").Value = Me.dgv_confirmar.Rows(z).Cells("clave_grupo").Value Then
                                            If Not Tiene_Color_Renglon(Me.dgv_confirmar.Rows(z).DefaultCellStyle.BackColor, ESTADOS_MATERIAS.EMPALMADA) Then
                                                Me.dgv_confirmar.Rows(z).DefaultCellStyle.BackColor = color_empalmado
                                                Me.dgv_confirmar.Rows(z).Cells(POS_DATAGRID.MARCAR).Style.BackColor = color_empalmado
                                                Me.dgv_confirmar.Rows(z).Selected = False
                                                Me.dgv_confirmar.Rows(z).ReadOnly = True
                                            End If
                                        End If
                                    End If
                                Next
                            End If
                        End If

                    End If
                Next
            Next
        End If
    End Function


    ''' <summary>
    ''' Validation runs in a fixed order: a row must be marked, the attempt number must be allowed,
    ''' there must be no server-side clash, and the workshop rule must pass. Only then is the
    ''' enrollment written: it is an update when the subject is among the requested additions, and a
    ''' new insert otherwise.
    ''' </summary>
    Private Sub b_inscribir_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles b_inscribir.Click
        ' The list built here is also what the caller receives as grupo_inscrito.
        Dim existe_marcado As Boolean = Busca_Renglones_DataGridView_Marcados()
        Dim claves_gruposxmateria As String = ""
        Dim msgerror As String = ""

        If existe_marcado Then

            Dim oportunidad_insertar As Short = 0
            Dim nivel As Short = 0

            ' oportunidad_insertar comes back by reference. An attempt of 1 or 2 passes, 3 or more
            ' needs an authorization, and anything below 1 is an error. A refusal shows its own
            ' message and does nothing else.
            Dim autorizo_numero_de_oportunidades As Boolean = Validar_Numero_Oportunidad(clave_unica, clave_materia, "", oportunidad_insertar, plan, clave_carrera, generacion)

            If autorizo_numero_de_oportunidades Then
                Dim empalme_existe As Boolean

                ' A True existe_marcado means at least one group was added, so this is True
                ' whenever it is reached.
                empalme_existe = Not (grupo_inscrito_ret Is Nothing OrElse grupo_inscrito_ret.Count <= 0)

                If empalme_existe Then
                    Dim verifica_empalme As New Verifica_Empalmes.CVerificaEmpalmes(My.Settings.escolarConnectionString)
                    For Each obj_grupo As Compartida.ForAll.GRUPO_INSCRITO In grupo_inscrito_ret
                        ' Each marked schedule row is checked against the student's timetable on
                        ' the server, and the returned texts are concatenated. An empty total
                        ' means no clash was found.
                        claves_gruposxmateria &= verifica_empalme.Verifica_Empalme(obj_grupo.Regresa_Hora_Inicio, obj_grupo.Regresa_Hora_Final, obj_grupo.Regresa_Dias, clave_unica, cicloEscolar.Ciclo, cicloEscolar.Periodo, 1, plan, clave_carrera, generacion, obj_grupo.Regresa_vigencia_i, obj_grupo.Regresa_vigencia_f, obj_grupo.Regresa_modular)
                    Next
                End If

                If claves_gruposxmateria = "" Then  'No Empalmó
                    Dim obj_valida_inscrip_taller As New Valida_Inscripcion_Taller.CValidaInscripcionTaller(My.Settings.escolarConnectionString)

                    ' When the workshop rule fails, nothing is shown here and the form stays open.
                    ' obj_cupos is looked up again for the marked subject, as loading did for its row.
                    If str_facultad = "015" Then Busca_Materia_Taller(clave_materia)
                    If obj_valida_inscrip_taller.Valida_Inscripcion_Taller2(clave_materia, clave_carrera_materia_inscrita, rpe_profesor, cicloEscolar.Ciclo, cicloEscolar.Periodo, clave_unica, plan, obj_cupos, False, False, "", str_grado, int_nivel_materia, False, "NORMAL") Then 'Me crearon este metodo para que valide con cupos de taller

                        ' A subject already requested as an addition has an enrollment record, so
                        ' that record is updated with the group instead of inserting a new one.
                        If OBJ_COMPARTIDA.Existe_Materia_Lista_Solicitadas(list_mat_solicita_alta, clave_materia) Then
                            Dim mensaje_error As String = ""

                            If OBJ_COMPARTIDA.Actualiza_inscripcion_BD(clave_unica, clave_materia, cicloEscolar, clave_carrera_materia_inscrita, sqlconexion, 1, clave_grupo, 0, mensaje_error, plan, generacion) Then
                                ' The request is marked as used, and the enrolled subject's state
                                ' changes in the in-memory list that the caller gets back.
                                list_mat_solicita_alta = OBJ_COMPARTIDA.MarcarUsada_Lista_Mat_Solicita_Altas(list_mat_solicita_alta, clave_materia, True)
                                list_matinscritas = OBJ_COMPARTIDA.Cambiar_Edo_Inscripcion_List_Mat_Inscritas(list_matinscritas, clave_materia, 1, Regresa_Clave_Materia_Revalidada(list_mat_revalidadas_encontradas, clave_materia), list_mat_revalidadas_encontradas)
                                MessageBoxx("La materia fue inscrita correctamente", "AVISO", MessageBoxButtons.OK, MessageBoxIcon.Information)
                                bandera_inscribio = True
                                Me.Close()
                            Else
                                ' An update that fails without a message refreshes the counts and
                                ' locks full groups, so the student can mark a different group.
                                If mensaje_error <> "" Then
                                    MessageBoxx(mensaje_error, "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error)
                                Else
                                    Dim saturadas As Boolean
                                    saturadas = Actualiza_Grupos_Saturados(dgv_confirmar, plan, clave_carrera, generacion)
                                    If Not saturadas Then
                                        MessageBoxx("Ocurrió un error al buscar las inscripciones", "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error)
                                    Else
                                        Poner_SoloLectura_Saturados(dgv_confirmar)
                                    End If
                                End If
                            End If
                        Else

                            ' The attempt number is recalculated into oportunidad_insertar just
                            ' before the insert.
                            Dim objNoOportunidad As Calcular_No_Oportunidad.CCalcularNoOportunidad = New Calcular_No_Oportunidad.CCalcularNoOportunidad(clave_unica, clave_materia, cicloEscolar.Ciclo, cicloEscolar.Periodo, My.Settings.escolarConnectionString, 1, clave_carrera, plan, 3)

                            objNoOportunidad.Calcula_Oportunidad_Nueva("", oportunidad_insertar, 0, msgerror, generacion)

                            'Insertar Inscripcion
                            Dim proceso As ForAll.PROCESO_CALENDARIO = OBJ_COMPARTIDA.RetornaProcesoCalendarioActual(Me.sqlconexion, Date.Today)
                            Dim t_log As ForAll.LOGTRAMITE = OBJ_COMPARTIDA.RetornaLogTramite(proceso)

                            ' The insert uses the values cached by the last checkbox click: group,
                            ' capacity, modality and common flag. The level is always 0, and the
                            ' revalidated key is the one given to the constructor.
                            If OBJ_COMPARTIDA.Inserta_inscripcion_BD(clave_unica, clave_materia, clave_grupo, cicloEscolar, clave_carrera, cupo, nivel, tipo_modalidad,
                                                                     sqlconexion, es_comun, str_usuario, plan, generacion, ForAll.LOGAPLICACION.PREINSCRIPCION,
                                                                     t_log, Compartida.ForAll.LOGPROCESO.INSCRIPCION, proceso,
                                                                     clave_carrera_materia_inscrita, clave_materia_revalidada, idTipoElectiva, "", False, msgerror, False) Then

                                MessageBoxx("La materia fue inscrita correctamente", "AVISO", MessageBoxButtons.OK, MessageBoxIcon.Information)
                                ' On success the in-memory list of enrolled subjects is updated
                                ' before the form closes.
                                OBJ_COMPARTIDA.Inserta_materia_lMaterias_Inscritas(clave_materia, list_matinscritas, list_mat_preinscritas, obj_tipo_proceso, list_mat_revalidadas_encontradas, "XX", clave_grupo)

                                list_matinscritas = OBJ_COMPARTIDA.Cambiar_Edo_Inscripcion_List_Mat_Inscritas(list_matinscritas, clave_materia, 1, Regresa_Clave_Materia_Revalidada(list_mat_revalidadas_encontradas, clave_materia), list_mat_revalidadas_encontradas)
                                bandera_inscribio = True
                                Me.Close()
                            Else
                                ' On failure the server message is shown and the counts are
                                ' refreshed. Full groups are then locked while the form stays
                                ' open.
                                MessageBoxx(msgerror, "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error)
                                Dim saturadas As Boolean = Actualiza_Grupos_Saturados(dgv_confirmar, plan, clave_carrera, generacion)
                                If Not saturadas Then
                                    MessageBoxx("Ocurrió un error al buscar las inscripciones", "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error)
                                Else
                                    Poner_SoloLectura_Saturados(dgv_confirmar)
                                End If
                            End If
                        End If
                    Else
                        'No valido la regla para inscribir el taller en la misma oportunidad en que fue llevado
                    End If
                Else
                    ' The clash text lists what the server reported for every marked schedule row.
                    MessageBoxx("La Materia a Inscribir se empalma con: " & vbNewLine & vbNewLine & claves_gruposxmateria, "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End If

            Else
                'No Autorizaron mas de 3 inscripciones
            End If

        Else
            ' Reached when no checkbox holds 1, which includes right after a group was unchecked.
            MessageBoxx("Favor de marcar el grupo a INSCRIBIR", "AVISO", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End If

    End Sub

    Private Sub b_cancelar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles b_cancelar.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Checks (1) or unchecks (0) every row whose CVE_GPO_MOSTRAR equals the key. Orange means checked, and
    ''' any other color means unchecked.
    ''' </summary>
    Private Sub MarcaDesmarca_RenglonesxClave(ByVal clave_materia_clave_grupo As String, ByVal color_usar As Color)
        For index1 As Integer = 0 To dgv_confirmar.Rows.Count - 1
            If dgv_confirmar.Rows(index1).Cells(POS_DATAGRID.CVE_GPO_MOSTRAR).Value = clave_materia_clave_grupo Then

                dgv_confirmar.Rows(index1).DefaultCellStyle.BackColor = color_usar
                dgv_confirmar.Rows(index1).Cells(POS_DATAGRID.MARCAR).Style.BackColor = color_usar
                ' Orange is the only color that checks rows. Passing any other color unchecks
                ' them.
                If color_usar = color_marcado Then
                    dgv_confirmar.Rows(index1).Cells(POS_DATAGRID.MARCAR).Value = 1
                Else
                    dgv_confirmar.Rows(index1).Cells(POS_DATAGRID.MARCAR).Value = 0
                End If

                dgv_confirmar.Rows(index1).Selected = False 'Esto le quita el color celeste
                dgv_confirmar.ClearSelection()
            End If
        Next
    End Sub

    ''' <summary>
    ''' Unchecks every row whose key differs from the argument and paints it color_desmarcado. Rows
    ''' whose checkbox cell is red, gray or green keep their color, because MARCADA falls into
    ''' Tiene_Color_Renglon's default set.
    ''' </summary>
    Private Sub Desmarca_Renglones_diferente_clave(ByVal clave_materia_clave_grupo As String)
        For index1 As Integer = 0 To dgv_confirmar.Rows.Count - 1
            If Not Tiene_Color_Renglon(dgv_confirmar(POS_DATAGRID.MARCAR, index1).Style.BackColor, ESTADOS_MATERIAS.MARCADA) Then
                If CType(dgv_confirmar.Rows(index1).Cells(POS_DATAGRID.CVE_GPO_MOSTRAR).Value, String) <> clave_materia_clave_grupo Then
                    dgv_confirmar.Rows(index1).DefaultCellStyle.BackColor = color_desmarcado
                    dgv_confirmar.Rows(index1).Cells(POS_DATAGRID.MARCAR).Style.BackColor = color_desmarcado
                    dgv_confirmar.Rows(index1).Cells(POS_DATAGRID.MARCAR).Value = 0
                    dgv_confirmar.Rows(index1).Selected = False 'Esto le quita el color celeste
                    dgv_confirmar.ClearSelection()
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Runs the groups procedure for the period, career, student, generation and plan. It returns
    ''' the DataSet only when table 0 has rows. Otherwise it disposes the DataSet and returns
    ''' Nothing, and hubo_error tells a failure apart from an empty result.
    ''' </summary>
    Private Function Regresa_GruposxHoraxDia_BD(ByVal clave_carrera As String, ByRef hubo_error As Boolean, ByVal plan As Short, ByVal generacion As Short) As DataSet
        Dim sqldata As SqlDataAdapter
        Dim ds As DataSet = Nothing

        sqldata = New SqlDataAdapter("Consulta_GruposxCicloxPeriodoxCarreraxHoraxDia2", sqlconexion)
        sqldata.SelectCommand.CommandType = CommandType.StoredProcedure

        sqldata.SelectCommand.Parameters.Add("@ciclo", SqlDbType.Char, 9)
        sqldata.SelectCommand.Parameters("@ciclo").Value = cicloEscolar.Ciclo

        sqldata.SelectCommand.Parameters.Add("@periodo", SqlDbType.Char, 2)
        sqldata.SelectCommand.Parameters("@periodo").Value = cicloEscolar.Periodo

        sqldata.SelectCommand.Parameters.Add("@carrera", SqlDbType.Char, 3)
        sqldata.SelectCommand.Parameters("@carrera").Value = clave_carrera

        sqldata.SelectCommand.Parameters.Add("@clave", SqlDbType.Int, 7)
        ' The @clave parameter is typed Int, so clave_unica is converted to a number when the
        ' command runs.
        sqldata.SelectCommand.Parameters("@clave").Value = clave_unica

        sqldata.SelectCommand.Parameters.Add("@generacion", SqlDbType.Int, 4)
        sqldata.SelectCommand.Parameters("@generacion").Value = generacion

        sqldata.SelectCommand.Parameters.Add("@plan", SqlDbType.Int, 4)
        sqldata.SelectCommand.Parameters("@plan").Value = plan

        Try
            ' The connection is opened only for Fill. The tail closes it again in case an
            ' exception left it open.
            sqlconexion.Open()
            ds = New DataSet
            sqldata.Fill(ds)
            sqldata.Dispose()
            sqlconexion.Close()
            If Not ds Is Nothing AndAlso ds.Tables(0).Rows.Count > 0 Then
                Return ds
            End If
        Catch ex As Exception
            MessageBoxx("Ocurrió un error al buscar los grupos", "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error)
            hubo_error = True
        End Try

        ' Reached after an exception or after an empty table 0.
        If sqlconexion.State = ConnectionState.Open Then
            sqlconexion.Close()
        End If
        sqldata.Dispose()

        If ds IsNot Nothing Then
            ds.Dispose()
            ds = Nothing
        End If
        Return ds
    End Function

    ''' <summary>
    ''' Locks CAP and INS of gray rows, and never touches orange rows. Any exception shows
    ''' "Indice Fuera de Rango" and ends the pass.
    ''' </summary>
    Private Sub Poner_SoloLectura_Saturados(ByRef dgv_confirmar As DataGridView)
        Try
            ' Only gray cells change. CAP and INS become read-only, so a full group's figures
            ' cannot be edited.
            For index_row As Short = 0 To Me.dgv_confirmar.Rows.Count - 1
                If Me.dgv_confirmar.Item(POS_DATAGRID.MARCAR, index_row).Style.BackColor = color_saturado AndAlso Me.dgv_confirmar.Item(POS_DATAGRID.MARCAR, index_row).Style.BackColor <> color_marcado Then
                    If Not Me.dgv_confirmar.Item(POS_DATAGRID.MARCAR, index_row).ReadOnly Then
                        Me.dgv_confirmar.Item(POS_DATAGRID.MARCAR, index_row).ReadOnly = False
                    End If
                End If
                For index_columna As Short = 1 To Me.dgv_confirmar.Columns.Count - 1
                    If Me.dgv_confirmar.Item(index_columna, index_row).Style.BackColor = color_saturado AndAlso Me.dgv_confirmar.Item(index_columna, index_row).Style.BackColor <> color_marcado Then
                        If Not Me.dgv_confirmar.Item(index_columna, index_row).ReadOnly Then
                            Me.dgv_confirmar.Item(index_columna, index_row).ReadOnly = False
                        End If
                    End If
                Next

                If Me.dgv_confirmar.Item(POS_DATAGRID.CAP, index_row).Style.BackColor = color_saturado AndAlso Me.dgv_confirmar.Item(POS_DATAGRID.CAP, index_row).Style.BackColor <> color_marcado Then
                    If Not Me.dgv_confirmar.Item(POS_DATAGRID.CAP, index_row).ReadOnly Then
                        Me.dgv_confirmar.Item(POS_DATAGRID.CAP, index_row).ReadOnly = True
                    End If
                End If
                If Me.dgv_confirmar.Item(POS_DATAGRID.INS, index_row).Style.BackColor = color_saturado AndAlso Me.dgv_confirmar.Item(POS_DATAGRID.INS, index_row).Style.BackColor <> color_marcado Then
                    If Not Me.dgv_confirmar.Item(POS_DATAGRID.INS, index_row).ReadOnly Then
                        Me.dgv_confirmar.Item(POS_DATAGRID.INS, index_row).ReadOnly = True
                    End If
                End If
            Next
        Catch ex As Exception
            MessageBoxx("Indice Fuera de Rango", "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Locks the display cells CVE_GPO_MOSTRAR, MAT, PROF, DIAS, HOR, SALON, CAP and INS of every row that is not orange. Rows
    ''' that are not red, gray or green keep an editable checkbox.
    ''' </summary>
    Private Sub Poner_SoloLectura_Campos(ByRef dgv_confirmar As DataGridView)
        Try
            For index_row As Short = 0 To Me.dgv_confirmar.Rows.Count - 1
                If Not Tiene_Color_Renglon(Me.dgv_confirmar.Item(POS_DATAGRID.MARCAR, index_row).Style.BackColor, ESTADOS_MATERIAS.MARCADA) Then
                    If Me.dgv_confirmar.Item(POS_DATAGRID.MARCAR, index_row).ReadOnly Then
                        Me.dgv_confirmar.Item(POS_DATAGRID.MARCAR, index_row).ReadOnly = False

                    End If
                End If

                If Me.dgv_confirmar.Item(POS_DATAGRID.CAP, index_row).Style.BackColor <> color_marcado Then
                    If Not Me.dgv_confirmar.Item(POS_DATAGRID.CAP, index_row).ReadOnly Then
                        Me.dgv_confirmar.Item(POS_DATAGRID.CAP, index_row).ReadOnly = True
                    End If
                End If

                If Me.dgv_confirmar.Item(POS_DATAGRID.INS, index_row).Style.BackColor <> color_marcado Then
                    If Not Me.dgv_confirmar.Item(POS_DATAGRID.INS, index_row).ReadOnly Then
                        Me.dgv_confirmar.Item(POS_DATAGRID.INS, index_row).ReadOnly = True
                    End If
                End If

                If Me.dgv_confirmar.Item(POS_DATAGRID.CVE_GPO_MOSTRAR, index_row).Style.BackColor <> color_marcado Then
                    If Not Me.dgv_confirmar.Item(POS_DATAGRID.CVE_GPO_MOSTRAR, index_row).ReadOnly Then
                        Me.dgv_confirmar.Item(POS_DATAGRID.CVE_GPO_MOSTRAR, index_row).ReadOnly = True
                    End If
                End If

                If Me.dgv_confirmar.Item(POS_DATAGRID.PROF, index_row).Style.BackColor <> color_marcado Then
                    If Not Me.dgv_confirmar.Item(POS_DATAGRID.PROF, index_row).ReadOnly Then
                        Me.dgv_confirmar.Item(POS_DATAGRID.PROF, index_row).ReadOnly = True
                    End If
                End If

                If Me.dgv_confirmar.Item(POS_DATAGRID.DIAS, index_row).Style.BackColor <> color_marcado Then
                    If Not Me.dgv_confirmar.Item(POS_DATAGRID.DIAS, index_row).ReadOnly Then
                        Me.dgv_confirmar.Item(POS_DATAGRID.DIAS, index_row).ReadOnly = True
                    End If
                End If

                If Me.dgv_confirmar.Item(POS_DATAGRID.HOR, index_row).Style.BackColor <> color_marcado Then
                    If Not Me.dgv_confirmar.Item(POS_DATAGRID.HOR, index_row).ReadOnly Then
                        Me.dgv_confirmar.Item(POS_DATAGRID.HOR, index_row).ReadOnly = True
                    End If
                End If

                If Me.dgv_confirmar.Item(POS_DATAGRID.SALON, index_row).Style.BackColor <> color_marcado Then
                    If Not Me.dgv_confirmar.Item(POS_DATAGRID.SALON, index_row).ReadOnly Then
                        Me.dgv_confirmar.Item(POS_DATAGRID.SALON, index_row).ReadOnly = True
                    End If
                End If

                If Me.dgv_confirmar.Item(POS_DATAGRID.MAT, index_row).Style.BackColor <> color_marcado Then
                    If Not Me.dgv_confirmar.Item(POS_DATAGRID.MAT, index_row).ReadOnly Then
                        Me.dgv_confirmar.Item(POS_DATAGRID.MAT, index_row).ReadOnly = True
                    End If
                End If
            Next
        Catch ex As Exception
            MessageBoxx("Indice Fuera de Rango", "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' list_mat_preinscritas must not be Nothing. That holds whenever a grid row exists, since rows
    ''' are built only from that list. An entry matches by its plan key, or by its own key when the
    ''' subject is in the revalidation list. Returns NINGUNO when nothing matches.
    ''' </summary>
    Private Function Regresa_TipoModalidad_PreInscrita(ByVal clave_materia As String) As ForAll.TIPO_MODALIDAD_PRE
        ' Entries are scanned in list order and the first match wins. A match by own key counts
        ' only when that key is in the revalidation list.
        For index As Integer = 0 To list_mat_preinscritas.Count - 1
            If CType(list_mat_preinscritas(index), ForAll.MAT_PRE_INSCRITAA).ClaveMateriaPlan = clave_materia OrElse (CType(list_mat_preinscritas(index), ForAll.MAT_PRE_INSCRITAA).ClaveMateria = clave_materia AndAlso OBJ_COMPARTIDA.Existe_Materia_lmaterias_revalidadas(clave_materia, list_mat_revalidadas_encontradas, 0)) Then
                Return CType(list_mat_preinscritas(index), ForAll.MAT_PRE_INSCRITAA).ModalidadPreinscripcion
            End If
        Next
        Return TIPO_MODALIDAD_PRE.NINGUNO
    End Function

    ''' <summary>
    ''' Matches the plan key only and returns the entry's Nivel. It returns 0 when nothing matches,
    ''' and list_mat_preinscritas must not be Nothing.
    ''' </summary>
    Private Function Regresa_Nivel_PreInscrita(ByVal clave_materia As String) As Short
        For index As Integer = 0 To list_mat_preinscritas.Count - 1
            If CType(list_mat_preinscritas(index), ForAll.MAT_PRE_INSCRITAA).ClaveMateriaPlan = clave_materia Then
                Return CType(list_mat_preinscritas(index), ForAll.MAT_PRE_INSCRITAA).Nivel
            End If
        Next
        Return 0
    End Function

    ''' <summary>
    ''' Two rows are the same group when subject, group, teacher, days, start and end all agree. A
    ''' group taught by two teachers therefore gives two rows with the same key.
    ''' </summary>
    Private Function Busca_Grupo_Insertado(ByVal obj_gruposxmateria As System.Data.DataRow, ByVal DT_gridview As System.Data.DataTable) As Boolean
        If DT_gridview IsNot Nothing Then
            For index As Short = 0 To DT_gridview.Rows.Count - 1
                If DT_gridview.Rows(index)("clave_materia") = obj_gruposxmateria("clave_materia") AndAlso DT_gridview.Rows(index)("clave_grupo") = obj_gruposxmateria("clave_grupo") AndAlso DT_gridview.Rows(index)("rpe_profesor") = obj_gruposxmateria("rpe_profesor") AndAlso
                DT_gridview.Rows(index)("dias") = obj_gruposxmateria("dias") AndAlso DT_gridview.Rows(index)("hora_inicio") = obj_gruposxmateria("hora_inicio") AndAlso DT_gridview.Rows(index)("hora_final") = obj_gruposxmateria("hora_final") Then
                    Return True
                End If
            Next
        End If
        Return False
    End Function

    ''' <summary>
    ''' Paints green and locks every row whose subject is enrolled in any group, not only in the
    ''' shown one. For example, if subject 1234 is enrolled in group 02, the rows of groups 01 and
    ''' 03 of 1234 also turn green.
    ''' </summary>
    Private Function Actualiza_Materias_Inscritas(ByVal DT_inscripciones As DataTable) As Boolean
        If Me.DT_inscripciones IsNot Nothing AndAlso Me.DT_inscripciones.Rows.Count > 0 Then
            Dim clave_materia_inscrita As String = ""
            For i As Short = 0 To Me.DT_inscripciones.Rows.Count - 1
                clave_materia_inscrita = DT_inscripciones.Rows(i)("clave_materia")
                For j As Short = 0 To Me.dgv_confirmar.Rows.Count - 1
                    If Me.dgv_confirmar.Rows(j).Cells("clave_materia").Value = clave_materia_inscrita Then
                        ' With INSCRITA, red or green rows are left as they are.
                        If Not Tiene_Color_Renglon(Me.dgv_confirmar.Rows(j).DefaultCellStyle.BackColor, ESTADOS_MATERIAS.INSCRITA) Then
                            Me.dgv_confirmar.Rows(j).DefaultCellStyle.BackColor = color_inscrito
                            Me.dgv_confirmar.Rows(j).Cells(POS_DATAGRID.MARCAR).Style.BackColor = color_inscrito
                            Me.dgv_confirmar.Rows(j).Selected = False
                            Me.dgv_confirmar.Rows(j).ReadOnly = True
                        End If

                    End If
                Next
            Next
        End If
    End Function

    ''' <summary>
    ''' Every "." in HOR is turned into ":", so "7.00" is shown as "7:00". Running it a second
    ''' time changes nothing.
    ''' </summary>
    Private Sub Actualiza_Color_Saturado_y_Formato_Horario(ByVal i As Integer, ByRef dgv_confirmar As DataGridView)
        Dim horario As String = ""

        horario = dgv_confirmar.Rows(i).Cells(POS_DATAGRID.HOR).Value

        horario = horario.Replace(".", ":")
        dgv_confirmar.Rows(i).Cells(POS_DATAGRID.HOR).Value = horario

        ' DBNull counts and capacities stay 0, so a DBNull capacity always makes the row full.
        Dim inscritos As Short = 0
        Dim capacidad As Short = 0

        If dgv_confirmar.Rows(i).Cells(POS_DATAGRID.INS).Value IsNot DBNull.Value Then
            inscritos = dgv_confirmar.Rows(i).Cells(POS_DATAGRID.INS).Value
        End If
        If dgv_confirmar.Rows(i).Cells(POS_DATAGRID.CAP).Value IsNot DBNull.Value Then
            capacidad = CType(dgv_confirmar.Rows(i).Cells(POS_DATAGRID.CAP).Value, Short)
        End If

        ' A group is full once enrolled students reach capacity. With 30 of 30 the row turns gray
        ' and is unchecked and locked, while with 29 of 30 it stays open.
        If inscritos >= capacidad Then
            dgv_confirmar.Rows(i).Cells(POS_DATAGRID.INS).Style.BackColor = color_saturado
            dgv_confirmar.Rows(i).Cells(POS_DATAGRID.MARCAR).Style.BackColor = color_saturado
            dgv_confirmar.Rows(i).DefaultCellStyle.BackColor = color_saturado
            If dgv_confirmar.Rows(i).Cells(POS_DATAGRID.MARCAR).Value = 1 Then
                dgv_confirmar.Rows(i).Cells(POS_DATAGRID.MARCAR).Value = 0
            End If
            dgv_confirmar.Rows(i).Selected = False 'Esto le quita el color celeste
            dgv_confirmar.Rows(i).ReadOnly = True
        End If
        ' Any row whose checkbox color is neither orange nor color_desmarcado gets locked here,
        ' which covers the red and green rows.
        If dgv_confirmar.Rows(i).Cells(POS_DATAGRID.MARCAR).Style.BackColor <> color_marcado AndAlso dgv_confirmar.Rows(i).Cells(POS_DATAGRID.MARCAR).Style.BackColor <> color_desmarcado Then
            dgv_confirmar.Rows(i).ReadOnly = True
        End If
    End Sub

    ''' <summary>
    ''' Returns True when the color belongs to the state's set. EMPALMADA and INSCRITA accept red or
    ''' green, while SATURADA and every other state accept red, gray or green. Orange never matches,
    ''' so a marked row never counts as blocked.
    ''' </summary>
    Private Function Tiene_Color_Renglon(ByVal color_renglon As Color, ByVal edo_materia As ESTADOS_MATERIAS) As Boolean
        Select Case edo_materia
            Case ESTADOS_MATERIAS.EMPALMADA
                If (color_renglon <> color_empalmado AndAlso color_renglon <> color_inscrito) Then
                    Return False
                End If
            Case ESTADOS_MATERIAS.INSCRITA
                If (color_renglon <> color_empalmado AndAlso color_renglon <> color_inscrito) Then
                    Return False
                End If
            Case ESTADOS_MATERIAS.SATURADA
                If (color_renglon <> color_empalmado AndAlso color_renglon <> color_saturado AndAlso color_renglon <> color_inscrito) Then
                    Return False
                End If
            Case Else
                If (color_renglon <> color_empalmado AndAlso color_renglon <> color_saturado AndAlso color_renglon <> color_inscrito) Then
                    Return False
                End If
        End Select
        Return True
    End Function

    ''' <summary>
    ''' Returns True when any schedule row of this subject and group has the day digit Y in dias and
    ''' the hour X within [hora_inicio, hora_final). For example, with slot (9, 3), a row with dias
    ''' "135" from 8 to 10 passes, while one from 7 to 9 fails because 9 &lt; 9 is false.
    ''' </summary>
    Private Function Insertar_GrupoValido(ByVal DT_gruposxdiaxhora As DataTable, ByVal pos_horaxdia As Point, ByVal clave_materia As String, ByVal clave_grupo As String) As Boolean
        If DT_gruposxdiaxhora IsNot Nothing AndAlso DT_gruposxdiaxhora.Rows.Count > 0 Then
            For index As Short = 0 To DT_gruposxdiaxhora.Rows.Count - 1
                If CStr(DT_gruposxdiaxhora.Rows(index)("clave_materia")) = clave_materia AndAlso CStr(DT_gruposxdiaxhora.Rows(index)("clave_grupo")) = clave_grupo Then
                    If CStr(DT_gruposxdiaxhora.Rows(index)("dias")).Contains(CStr(pos_horaxdia.Y)) AndAlso (pos_horaxdia.X >= CInt(DT_gruposxdiaxhora.Rows(index)("hora_inicio")) AndAlso pos_horaxdia.X < CInt(DT_gruposxdiaxhora.Rows(index)("hora_final"))) Then
                        Return True
                    Else
                        ' When the first row of the group misses the slot, the group's other rows
                        ' are tried. The outer loop then goes on and repeats this search from the
                        ' group's next row, so the answer is the same either way.
                        For index_v As Short = 0 To DT_gruposxdiaxhora.Rows.Count - 1
                            If CStr(DT_gruposxdiaxhora.Rows(index_v)("clave_materia")) = clave_materia AndAlso CStr(DT_gruposxdiaxhora.Rows(index_v)("clave_grupo")) = clave_grupo Then
                                If index <> index_v Then ' No son el mismo registro
                                    If CStr(DT_gruposxdiaxhora.Rows(index_v)("dias")).Contains(CStr(pos_horaxdia.Y)) AndAlso (pos_horaxdia.X >= CInt(DT_gruposxdiaxhora.Rows(index_v)("hora_inicio")) AndAlso pos_horaxdia.X < CInt(DT_gruposxdiaxhora.Rows(index_v)("hora_final"))) Then
                                        Return True
                                    End If
                                End If
                            End If
                        Next
                    End If
                End If
            Next
        End If
        Return False
    End Function

    ''' <summary>
    ''' With 16 rows or more, the designer size is kept. Otherwise the grid height becomes the sum
    ''' of the row heights plus RowHeadersWidth, and alto_extra ends as the last row's height. For
    ''' example, 5 rows of 22 px with RowHeadersWidth 41 give 151. The form then becomes 151 + 195 =
    ''' 346 high, and Panel1 sits at 52 + 151 + 8 = 211.
    ''' </summary>
    Private Sub RecortaFormulario(ByRef dgv_confirmar As DataGridView)
        ' The grid shrinks to fit fewer than 16 rows, and the form and Panel1 move up with it.
        Dim alto As Integer
        Dim total_rows As Integer
        total_rows = dgv_confirmar.Rows.Count
        If total_rows >= 16 Then
            Exit Sub
        Else
            alto = 0
            Dim obj_row As DataGridViewRow

            For Each obj_row In dgv_confirmar.Rows
                alto += obj_row.Height
                alto_extra = obj_row.Height
                ' Load already enabled b_inscribir, so this loop can only keep it enabled.
                If Not obj_row.Cells(POS_DATAGRID.MARCAR).ReadOnly Then
                    b_inscribir.Enabled = True
                End If
            Next

            alto += dgv_confirmar.RowHeadersWidth
            dgv_confirmar.Size = New System.Drawing.Size(dgv_confirmar.Size.Width, alto)

            ' The Scroll handler adds alto_extra only while this flag is up. Only a Scroll raised
            ' by this nudge grows the grid by one row, and later user scrolling does not.
            bandera_recorte = True
            dgv_confirmar.HorizontalScrollingOffset = dgv_confirmar.HorizontalScrollingOffset + 1
            bandera_recorte = False

            Size = New System.Drawing.Size(Size.Width, dgv_confirmar.Size.Height + 195)
            Panel1.Location = New System.Drawing.Point(Panel1.Location.X, Me.dgv_confirmar.Location.Y + dgv_confirmar.Size.Height + 8)
        End If
    End Sub


#End Region

    ''' <summary>
    ''' Call this after construction. It sets list_matinscritas before ShowDialog because
    ''' b_inscribir_Click updates that list. Once the modal dialog closes, it hands back the marked
    ''' groups, both updated lists and whether an enrollment happened.
    ''' </summary>
    Public Function Muestra_Dialogo_Inscribir(ByRef grupo_inscrito As ArrayList, formp As Form, ByRef list_matinscritas1 As ArrayList,
                                ByRef puntero As Cursor, ByRef list_mat_solicita_alta1 As ArrayList) As Boolean

        ' The caller's cursor is shown while Load runs its queries, and the Shown handler switches
        ' it back to the arrow.
        Me.Cursor = puntero
        list_matinscritas = list_matinscritas1
        Me.ShowDialog(formp)
        grupo_inscrito = grupo_inscrito_ret
        list_matinscritas1 = list_matinscritas
        list_mat_solicita_alta1 = list_mat_solicita_alta
        Return bandera_inscribio
    End Function

    Private Sub FMateriaInscribirxHora_Shown(sender As System.Object, e As System.EventArgs) Handles MyBase.Shown
        Me.Cursor = Cursors.Arrow
    End Sub

    ''' <summary>
    ''' The four mouse handlers only swap the button images between pressed and released.
    ''' </summary>
    Private Sub b_inscribir_MouseDown(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles b_inscribir.MouseDown
        b_inscribir.BackgroundImage = My.Resources.Inscribir_Down
        b_inscribir.ForeColor = Color.White
        b_inscribir.Refresh()
    End Sub

    Private Sub b_inscribir_MouseUp(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles b_inscribir.MouseUp
        b_inscribir.BackgroundImage = My.Resources.Inscribir_Up
        b_inscribir.ForeColor = Color.White
        b_inscribir.Refresh()
    End Sub

    Private Sub b_cancelar_MouseDown(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles b_cancelar.MouseDown
        b_cancelar.BackgroundImage = My.Resources.Cancelar_Down
        b_cancelar.ForeColor = Color.White
        Me.b_cancelar.Refresh()
    End Sub

    Private Sub b_cancelar_MouseUp(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles b_cancelar.MouseUp
        b_cancelar.BackgroundImage = My.Resources.Cancelar_Up
        b_cancelar.ForeColor = Color.White
        Me.b_cancelar.Refresh()
    End Sub

#Region "CASO 20 AUDIO"
    ''' <summary>
    ''' Checks the teacher rule for a repeated workshop against the teacher rows passed in. An empty
    ''' or Nothing table returns True. For career "020", a different teacher in the first row
    ''' passes, while the same teacher shows that teacher and returns False. For "003", False comes
    ''' with the list of every teacher when any row matches, and True otherwise. Any other career
    ''' with rows falls through to the final message with no teacher text and returns False.
    ''' </summary>
    Private Function CASO_Inscripcion_TallerxRPE_Diferente(ByVal rpe_profesor As String, ByVal dt_datos_talleres As DataTable, ByVal carrera As String)
        Dim texto_profesor As String = ""

        If Not dt_datos_talleres Is Nothing AndAlso dt_datos_talleres.Rows.Count > 0 Then
            If carrera = "020" Then
                ' RPE values are trimmed on both sides before comparing, so padded and unpadded
                ' keys match.
                If CType(dt_datos_talleres.Rows(0)("rpe_profesor"), String).Trim <> rpe_profesor.Trim Then
                    Return True
                Else
                    texto_profesor = dt_datos_talleres.Rows(0)("profesor")
                End If
            ElseIf carrera = "003" Then
                Dim encontro As Boolean = False
                For i As Short = 0 To dt_datos_talleres.Rows.Count - 1
                    If CType(dt_datos_talleres.Rows(i)("rpe_profesor"), String).Trim = rpe_profesor.Trim Then
                        encontro = True
                    End If
                    If texto_profesor = "" Then
                        texto_profesor = dt_datos_talleres.Rows(i)("profesor")
                    Else
                        texto_profesor += vbNewLine & dt_datos_talleres.Rows(i)("profesor")
                    End If
                Next
                If encontro Then
                    MessageBoxx("NO es posible Inscribir TALLER, con el profesor que lo llevó en las 2 oportunidades anteriores." & vbNewLine & vbNewLine & texto_profesor, "AVISO", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Return False
                Else
                    Return True
                End If
            End If
        Else
            Return True
        End If
        MessageBoxx("NO es posible Inscribir TALLER, con el profesor que la llevó la oportunidad anterior." & vbNewLine & vbNewLine & texto_profesor, "AVISO", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        Return False
    End Function

    ''' <summary>
    ''' On a match, this sets obj_cupos from the workshop's nivel. Loading calls it for each row, and
    ''' b_inscribir again for the marked subject before it passes obj_cupos to the workshop validator.
    ''' </summary>
    Private Function Busca_Materia_Taller(ByVal clave_materia As String) As Boolean
        Try
            If DT_talleres IsNot Nothing AndAlso DT_talleres.Rows.Count > 0 Then
                For i As Short = 0 To DT_talleres.Rows.Count - 1
                    ' The first workshop row with this subject sets obj_cupos. When no row
                    ' matches, obj_cupos keeps the value from the previous subject checked.
                    If clave_materia = DT_talleres.Rows(i)("clave_materia") Then
                        obj_cupos = Busca_Cupo_Activo(DT_cupos, CType(DT_talleres.Rows(i)("nivel"), Short))
                        Return True
                    End If
                Next
            End If
        Catch ex As Exception
            ' An error shows the full exception text and then counts the subject as not a
            ' workshop.
            MessageBoxx(ex.ToString, "", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Reads Me.DT_cupos, the form's own quota table. A level whose cupo_total_activo equals
    ''' INTERMEDIO gives INTERMEDIO, and any other value gives TOTAL. A missing table or level also
    ''' gives INTERMEDIO.
    ''' </summary>
    Private Function Busca_Cupo_Activo(ByVal DT_cupos As DataTable, ByVal nivel As Short) As CUPOS
        Try
            If Not Me.DT_cupos Is Nothing AndAlso Me.DT_cupos.Rows.Count > 0 Then
                For index As Short = 0 To Me.DT_cupos.Rows.Count - 1
                    If nivel = Me.DT_cupos.Rows(index)("nivel_materia") Then
                        If Me.DT_cupos.Rows(index)("cupo_total_activo") = CUPOS.INTERMEDIO Then
                            Return CUPOS.INTERMEDIO
                        Else
                            Return CUPOS.TOTAL
                        End If
                    End If
                Next
            End If
        Catch ex As Exception
            MessageBoxx(ex.ToString, "", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return CUPOS.INTERMEDIO
    End Function

#End Region

    ''' <summary>
    ''' Creates the list when it is Nothing and adds the pair straight away when the list is empty.
    ''' Otherwise the pair is added only if no entry already has CLaveRevalidada equal to
    ''' clave_materia and Clave equal to clave_materia_revalidada. The list is changed in place and
    ''' returned.
    ''' </summary>
    Private Function Inserta_Lista_Materias_Revalidadas(ByVal list_mat_revalidadas_encontradas As ArrayList, ByVal clave_materia As String, ByVal clave_materia_revalidada As String, clave_tipo_materia As ForAll.TIPOS_MATERIAS, ByVal incluyente As Boolean) As ArrayList

        If list_mat_revalidadas_encontradas Is Nothing Then
            list_mat_revalidadas_encontradas = New ArrayList
        End If

        If list_mat_revalidadas_encontradas.Count = 0 Then
            list_mat_revalidadas_encontradas.Add(New ForAll.MAT_REV_USADAA(clave_materia, clave_materia_revalidada, ForAll.EDOMATERIAS.MATERIA_USADO_POR_PRE_INSCRIPCION, clave_tipo_materia, incluyente))
            Return list_mat_revalidadas_encontradas
        End If

        Dim existe As Boolean
        existe = False
        For Each obj_encontrada_tmp As ForAll.MAT_REV_USADAA In list_mat_revalidadas_encontradas
            If obj_encontrada_tmp.CLaveRevalidada = clave_materia AndAlso obj_encontrada_tmp.Clave = clave_materia_revalidada Then
                existe = True
                Exit For
            End If
        Next
        If Not existe Then
            list_mat_revalidadas_encontradas.Add(New ForAll.MAT_REV_USADAA(clave_materia, clave_materia_revalidada, ForAll.EDOMATERIAS.MATERIA_USADO_POR_PRE_INSCRIPCION, clave_tipo_materia, incluyente))
        End If
        Return list_mat_revalidadas_encontradas
    End Function

    ''' <summary>
    ''' Returns CLaveRevalidada of the first entry where either key equals the subject, or "" when
    ''' none does. For example, an entry with Clave "A" and CLaveRevalidada "B" gives "B" for the
    ''' subject "A" and for "B".
    ''' </summary>
    Private Function Regresa_Clave_Materia_Revalidada(ByVal list_mat_revalidadas_encontradas As ArrayList, ByVal clave_materia As String) As String
        If list_mat_revalidadas_encontradas IsNot Nothing AndAlso list_mat_revalidadas_encontradas.Count > 0 Then
            For Each obj_inscrita As ForAll.MAT_REV_USADAA In list_mat_revalidadas_encontradas
                If obj_inscrita.CLaveRevalidada = clave_materia OrElse obj_inscrita.Clave = clave_materia Then
                    Return obj_inscrita.CLaveRevalidada
                End If
            Next
        End If
        Return ""
    End Function


    ''' <summary>
    ''' Every item must be a MAT_REV_PRE, or the For Each cast throws. It returns True on the first
    ''' entry whose revalidated key equals the subject.
    ''' </summary>
    Public Function Existe_Materia_lmaterias_revalidadas(ByVal clave_materia As String, ByVal lmaterias_revalidadas As ArrayList) As Boolean
        Dim existe As Boolean = False

        If Not lmaterias_revalidadas Is Nothing AndAlso lmaterias_revalidadas.Count > 0 Then
            For Each obj_revalidada As ForAll.MAT_REV_PRE In lmaterias_revalidadas
                If obj_revalidada.Regresa_ClaveRevalidada = clave_materia Then
                    existe = True
                    Exit For
                End If
            Next
        End If
        Return existe

    End Function

    ''' <summary>
    ''' Computes the attempt number for the marked subject. Attempts 1 and 2 pass. A third attempt
    ''' or later needs a matching authorization, and a value below 1 shows an error and fails.
    ''' </summary>
    Private Function Validar_Numero_Oportunidad(ByVal clave_unica As String, ByVal clave_materia As String, ByVal materia As String, ByRef oportunidad_insertar As Short, ByVal plan As Short, ByVal carrera As String, ByVal generacion As Short) As Boolean
        Dim msgerror As String = ""
        Dim objNoOportunidad As Calcular_No_Oportunidad.CCalcularNoOportunidad
        Dim op_kard As Short = 0

        objNoOportunidad = New Calcular_No_Oportunidad.CCalcularNoOportunidad(clave_unica, clave_materia, cicloEscolar.Ciclo, cicloEscolar.Periodo, My.Settings.escolarConnectionString, 1, clave_carrera, Me.plan, 3)
        objNoOportunidad.Calcula_Oportunidad_Nueva("", oportunidad_insertar, op_kard, msgerror, generacion)

        If oportunidad_insertar > 2 Then
            'Validar los permisos
            Dim tipo_mod_pre As TIPO_MODALIDAD_PRE = TIPO_MODALIDAD_PRE.NINGUNO
            If Buscar_Autorizacion_Tablas(clave_materia, tipo_mod_pre, plan, carrera, generacion) Then
                Return True
            Else
                MessageBoxx("NO se puede Inscribir la Materia." & vbCrLf & vbCrLf & materia & vbCrLf & " por 3RA. VEZ.", "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return False
            End If

        ElseIf oportunidad_insertar < 1 Then
            MessageBoxx("Ocurrió un error al Validar la Oportunidad de Inscripción de la Materia: " & vbCrLf & vbCrLf & materia, "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Walks the transcript rows and counts attempts. An ordinary exam always counts, while an
    ''' extraordinary or special one counts only if it is the first row counted or comes from a
    ''' different cycle and period than the last counted row. Regularizations are tallied apart. The
    ''' count then maps 0 to 1, 1 to 2 and 2 to -1, and larger counts are returned unchanged.
    ''' </summary>
    Private Function Calcula_Numero_Oportunidad(ByVal dt_kardex As DataTable, ByRef clave_materia As String, ByRef op_kard As Short, ByRef oportunidad_regu As Short) As Short
        Dim oportunidad As Short = 0
        Dim cont_regular As Short = 0
        Dim ciclo_ultimo_mat_inscri As String = ""
        Dim periodo_ultimo_mat_inscri As String = ""

        op_kard = 0
        oportunidad_regu = 0

        For index As Short = 0 To dt_kardex.Rows.Count - 1
            Select Case CType(dt_kardex.Rows(index)("clave_tipo_examen"), Short)
                Case 1    'Ordinario
                    Regresa_Datos_Para_Numero_Oportunidad(dt_kardex.Rows(index), ciclo_ultimo_mat_inscri, periodo_ultimo_mat_inscri, op_kard, cont_regular)
                Case 2    'Extraordinario
                    ' For example, an ordinary exam in cycle C period 1 counts 1, and an
                    ' extraordinary exam in the same cycle and period adds nothing. The total
                    ' stays 1, so the function returns 2.
                    If ciclo_ultimo_mat_inscri = "" AndAlso periodo_ultimo_mat_inscri = "" Then
                        Regresa_Datos_Para_Numero_Oportunidad(dt_kardex.Rows(index), ciclo_ultimo_mat_inscri, periodo_ultimo_mat_inscri, op_kard, cont_regular)
                    Else
                        If ciclo_ultimo_mat_inscri = dt_kardex.Rows(index)("clave_ciclo_escolar") AndAlso periodo_ultimo_mat_inscri = dt_kardex.Rows(index)("periodo") Then
                            'Soy de la misma oportunidad
                        Else
                            'Soy de otra oportunidad y tengo que igualar con los valores

                            Regresa_Datos_Para_Numero_Oportunidad(dt_kardex.Rows(index), ciclo_ultimo_mat_inscri, periodo_ultimo_mat_inscri, op_kard, cont_regular)
                        End If
                    End If
                Case 3    'Especial
                    If ciclo_ultimo_mat_inscri = "" AndAlso periodo_ultimo_mat_inscri = "" Then
                        Regresa_Datos_Para_Numero_Oportunidad(dt_kardex.Rows(index), ciclo_ultimo_mat_inscri, periodo_ultimo_mat_inscri, op_kard, cont_regular)
                    Else
                        If ciclo_ultimo_mat_inscri = dt_kardex.Rows(index)("clave_ciclo_escolar") AndAlso periodo_ultimo_mat_inscri = dt_kardex.Rows(index)("periodo") Then
                            'Soy de la misma oportunidad
                        Else
                            'Soy de otra oportunidad y tengo que igualar con los valores

                            Regresa_Datos_Para_Numero_Oportunidad(dt_kardex.Rows(index), ciclo_ultimo_mat_inscri, periodo_ultimo_mat_inscri, op_kard, cont_regular)
                        End If
                    End If
                Case 4  'Regularización
                    oportunidad_regu += 1
            End Select
        Next

        If cont_regular = 0 Then
            cont_regular = 1
        ElseIf cont_regular = 1 Then  'ENTON ME TOCA
            cont_regular += 1
        ElseIf cont_regular = 2 Then
            cont_regular = -1  'YA NO TIENE DERECHO
        End If

        Return cont_regular
    End Function

    ''' <summary>
    ''' Records this row's cycle and period as the last one counted and its kardex attempt number in
    ''' op_kard, then adds one to the count.
    ''' </summary>
    Private Sub Regresa_Datos_Para_Numero_Oportunidad(ByVal dt_row As DataRow, ByRef ciclo As String, ByRef periodo As String, ByRef op_kard As Short, ByRef entro_ordinario As Short)
        ciclo = dt_row("clave_ciclo_escolar")
        periodo = dt_row("periodo")
        op_kard = CType(dt_row("numero_oportunidad"), Short)
        entro_ordinario += 1
    End Sub

    ''' <summary>
    ''' Looks up authorizations and replaces list_mat_revalidadas_encontradas with the result. No
    ''' match returns False. A match first lists the names of the other subjects that revalidate
    ''' this one: if there are any, the revalidation warning is shown and True is returned. Failing
    ''' that, the authorization text gives True. Otherwise any error text is shown and the result is
    ''' False.
    ''' </summary>
    Private Function Buscar_Autorizacion_Tablas(ByVal clave_materia As String, ByRef obj_tipo_modalidad_pre As TIPO_MODALIDAD_PRE, ByVal plan As Short, ByVal carrera As String, ByVal generacion As Short) As Boolean
        Dim mat_encontrada As Boolean = False
        Dim msgBuscaCadena As String = ""
        Dim error_llamada As String = ""
        list_mat_revalidadas_encontradas = Busca_Materia_Autorizada(clave_materia, msgBuscaCadena, mat_encontrada, obj_tipo_modalidad_pre, plan, carrera, generacion, error_llamada)

        If mat_encontrada Then
            Dim cadena_revalida_clave_mate As String = ""

            For index As Short = 0 To list_mat_revalidadas_encontradas.Count - 1
                ' Only entries added for this subject are read, and an entry whose Clave equals
                ' the subject itself adds no name.
                If CType(list_mat_revalidadas_encontradas(index), MAT_REV_USADAA).CLaveRevalidada = clave_materia Then
                    If CType(list_mat_revalidadas_encontradas(index), MAT_REV_USADAA).Clave <> clave_materia Then
                        cadena_revalida_clave_mate &= OBJ_COMPARTIDA.Busca_Nombre_Materia2(CType(list_mat_revalidadas_encontradas(index), MAT_REV_USADAA).Clave, list_materias) & vbCrLf
                    End If
                    mat_encontrada = True
                End If
            Next
            If Not mat_encontrada Then
                If obj_edo_materia = CType(5, ForAll.EDOMATERIAS) Then
                    Return False
                End If
            End If
            If cadena_revalida_clave_mate <> "" Then
                MessageBoxx("La Materia " & OBJ_COMPARTIDA.Busca_Nombre_Materia2(clave_materia, list_materias) & " será revalidada por: " & vbCrLf & vbCrLf & cadena_revalida_clave_mate & vbCrLf & vbCrLf & msgBuscaCadena, "AVISO", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return True
            Else
                If msgBuscaCadena <> "" Then
                    ' The notice is shown for every final process except I_INSCRIPCION, but the
                    ' result is True either way.
                    If obj_proceso_final_realizar <> PROCESO_FINAL_REALIZAR.I_INSCRIPCION Then
                        MessageBoxx(msgBuscaCadena, "AVISO", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    End If
                    Return True
                Else
                    If error_llamada <> "" Then
                        MessageBoxx(error_llamada, "AVISO", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    End If
                    Return False
                End If
            End If
        End If
        Return False

    End Function

    ''' <summary>
    ''' Table 0 holds revalidation authorizations keyed by clave_materia_inscribir, and its matches
    ''' set AUTORIZA_PROFE. Table 1 holds other authorizations keyed by clave_materia, and its
    ''' matches take clave_tipo_autorizacion. Each match appends a line to cadena_autorizada, which
    ''' is never cleared here, and adds a pair to the form's list. When both tables match, the
    ''' modality from the last table 1 match wins.
    ''' </summary>
    Private Function Busca_Materia_Autorizada(ByVal clave_materia As String, ByRef cadena_autorizada As String, ByRef encontro_materia As Boolean, ByRef obj_tipo_modalidad_pre As TIPO_MODALIDAD_PRE, ByVal plan As Short, ByVal carrera As String, ByVal generacion As Short, ByRef [error] As String) As ArrayList
        encontro_materia = False

        Dim ds_consulta As DataSet
        ds_consulta = OBJ_COMPARTIDA.Consulta_Autorizaciones_Materias_BD(clave_unica, cicloEscolar, sqlconexion, plan, carrera, generacion, [error])

        If Not ds_consulta Is Nothing Then
            If Not ds_consulta.Tables(0) Is Nothing AndAlso ds_consulta.Tables(0).Rows.Count > 0 Then

                For Each dr As DataRow In ds_consulta.Tables(0).Rows
                    If CType(dr("clave_materia_inscribir"), String) = clave_materia Then
                        cadena_autorizada &= vbCrLf & CType(dr("profesor"), String) & " autorizó PRE-INSCRIBIR la  Materia: " & CType(dr("materia"), String) & " de clave " & CType(dr("clave_materia_inscribir"), String) & " por REVALIDACION  en el ciclo escolar " & CType(dr("clave_ciclo_escolar"), String) & " y periodo " & CType(dr("periodo"), String) & " con fecha " & CType(dr("fecha_autorizacion"), String) & vbCrLf
                        Dim clave_tipo_materia As TIPOS_MATERIAS
                        clave_tipo_materia = CType(OBJ_COMPARTIDA.Busca_ClaveTipoMateria(CType(dr("clave_materia_revalidada"), String), list_materias), TIPOS_MATERIAS)
                        list_mat_revalidadas_encontradas = Inserta_lMatRevalidadas_Encontradas2(CType(dr("clave_materia_revalidada"), String), CType(dr("clave_materia_inscribir"), String), CType(12, ForAll.EDOMATERIAS), clave_tipo_materia, False)
                        encontro_materia = True
                        obj_tipo_modalidad_pre = TIPO_MODALIDAD_PRE.AUTORIZA_PROFE
                    End If
                Next
            End If

            If Not ds_consulta.Tables(1) Is Nothing AndAlso ds_consulta.Tables(1).Rows.Count > 0 Then
                For index As Short = 0 To ds_consulta.Tables(1).Rows.Count - 1
                    If CType(ds_consulta.Tables(1).Rows(index)("clave_materia"), String) = clave_materia Then
                        cadena_autorizada &= vbCrLf & CType(ds_consulta.Tables(1).Rows(index)("profesor"), String) & " autorizó PRE-INSCRIBIR la Materia: " & CType(ds_consulta.Tables(1).Rows(index)("materia"), String) & " de clave " & CType(ds_consulta.Tables(1).Rows(index)("clave_materia"), String) & "  " & CType(ds_consulta.Tables(1).Rows(index)("nombre"), String).ToUpper & " en el ciclo escolar " & CType(ds_consulta.Tables(1).Rows(index)("clave_ciclo_escolar"), String) & " y periodo " & CType(ds_consulta.Tables(1).Rows(index)("periodo"), String) & " con fecha " & CType(ds_consulta.Tables(1).Rows(index)("fecha_autorizacion"), String) & vbCrLf
                        ' The revalidated key comes from the old-plan mapping. It stays the
                        ' subject's own key when no mapping exists for ultimo_plan.
                        Dim claveMateriaRev_PLAN_ANTERIOR1 As String = BuscaMateriaRevalidada_MateriaAutorizada(list_matrevalidadas, CType(ds_consulta.Tables(1).Rows(index)("clave_materia"), String), ultimo_plan, clave_carrera)
                        Dim clave_tipo_materia As TIPOS_MATERIAS
                        clave_tipo_materia = CType(OBJ_COMPARTIDA.Busca_ClaveTipoMateria(CType(ds_consulta.Tables(1).Rows(index)("clave_materia"), String), list_materias), TIPOS_MATERIAS)
                        list_mat_revalidadas_encontradas = Inserta_lMatRevalidadas_Encontradas2(claveMateriaRev_PLAN_ANTERIOR1, CType(ds_consulta.Tables(1).Rows(index)("clave_materia"), String), CType(12, ForAll.EDOMATERIAS), clave_tipo_materia, False)
                        encontro_materia = True
                        obj_tipo_modalidad_pre = CType(ds_consulta.Tables(1).Rows(index)("clave_tipo_autorizacion"), TIPO_MODALIDAD_PRE)
                    End If
                Next
            End If
        End If
        Return list_mat_revalidadas_encontradas
    End Function


    ''' <summary>
    ''' Works directly on the form's list, creating it when it is Nothing, and returns it. A pair is
    ''' skipped when an entry already has Clave equal to cve_revalidada and CLaveRevalidada equal to
    ''' cve_encontrada.
    ''' </summary>
    Private Function Inserta_lMatRevalidadas_Encontradas2(ByVal cve_revalidada As String, ByVal cve_encontrada As String, ByVal edo As ForAll.EDOMATERIAS, ByVal clave_tipo_materia As ForAll.TIPOS_MATERIAS, ByVal incluyentes As Boolean) As ArrayList
        Dim existe As Boolean = False


        If list_mat_revalidadas_encontradas Is Nothing Then
            list_mat_revalidadas_encontradas = New ArrayList
        Else
            For index1 As Short = 0 To list_mat_revalidadas_encontradas.Count - 1
                If CType(list_mat_revalidadas_encontradas(index1), MAT_REV_USADAA).Clave = cve_revalidada AndAlso CType(list_mat_revalidadas_encontradas(index1), MAT_REV_USADAA).CLaveRevalidada = cve_encontrada Then
                    existe = True
                End If
            Next
        End If
        If Not existe Then
            list_mat_revalidadas_encontradas.Add(New MAT_REV_USADAA(cve_revalidada, cve_encontrada, edo, clave_tipo_materia, incluyentes))
        End If

        Return list_mat_revalidadas_encontradas
    End Function

    ''' <summary>
    ''' Returns MateriaLlevada of the first entry whose MateriaRevalidada equals the key and whose
    ''' Plan equals ultimo_plan, and the key itself otherwise. For example, with an entry that maps
    ''' "B" to "A" on plan 2006, passing ultimo_plan 2006 and key "B" gives "A", while any other
    ''' plan gives "B".
    ''' </summary>
    Private Function BuscaMateriaRevalidada_MateriaAutorizada(ByVal list_matrevalidadas As ArrayList, ByVal clave_materia_buscar As String, ByVal ultimo_plan As Integer, ByVal carrera As String) As String

        BuscaMateriaRevalidada_MateriaAutorizada = clave_materia_buscar
        If Not list_matrevalidadas Is Nothing Then
            For Each obj_revalidada As ForAll.MAT_REVALIDADAA In list_matrevalidadas
                If obj_revalidada.MateriaRevalidada = clave_materia_buscar Then
                    If obj_revalidada.Plan = ultimo_plan Then
                        BuscaMateriaRevalidada_MateriaAutorizada = obj_revalidada.MateriaLlevada
                        Exit For
                    End If
                End If
            Next
        End If
    End Function

    ''' <summary>
    ''' Performs the same pair check as Inserta_lMatRevalidadas_Encontradas2 but never adds. It does
    ''' create an empty list when the field is Nothing.
    ''' </summary>
    Private Function Existe_lMatRevalidadas_Encontradas(ByVal cve_revalidada As String, ByVal cve_encontrada As String, ByVal edo As ForAll.EDOMATERIAS) As Boolean
        Dim existe As Boolean = False

        If list_mat_revalidadas_encontradas Is Nothing Then
            list_mat_revalidadas_encontradas = New ArrayList
        Else
            For index1 As Short = 0 To list_mat_revalidadas_encontradas.Count - 1
                If CType(list_mat_revalidadas_encontradas(index1), MAT_REV_USADAA).Clave = cve_revalidada AndAlso CType(list_mat_revalidadas_encontradas(index1), MAT_REV_USADAA).CLaveRevalidada = cve_encontrada Then
                    existe = True
                    Exit For
                End If
            Next
        End If

        Return existe
    End Function

    ''' <summary>
    ''' Reads the first cell of table 0 as a status: 1 returns the DataSet for a common group, 0
    ''' returns Nothing, and -1 sets hubo_error and returns Nothing. Any other status, an empty
    ''' table 0 or an exception also returns Nothing. When the status is 1, callers read table 2, so
    ''' the procedure must return at least three tables then.
    ''' </summary>
    Private Function Busca_Capacidades_Materia_ComunxGrupo_BD(ByVal clave_materia As String, _
                                                  ByVal cicloEscolar As Calcular_Ciclo_Periodo.CicloEscolar, _
                                                  ByRef hubo_error As Boolean, ByVal carrera As String, ByVal plan As Short, ByVal sqlconexion As SqlConnection, ByVal clave_grupo As String) As DataSet


        Dim sqldata As SqlDataAdapter
        Dim ds As DataSet = Nothing

        sqldata = New SqlDataAdapter("Busca_Capacidades_Materia_ComunxGrupo", sqlconexion)
        sqldata.SelectCommand.CommandType = CommandType.StoredProcedure

        sqldata.SelectCommand.Parameters.Add("@plan", SqlDbType.Int, 4)
        sqldata.SelectCommand.Parameters("@plan").Value = plan

        sqldata.SelectCommand.Parameters.Add("@ciclo", SqlDbType.Char, 9)
        sqldata.SelectCommand.Parameters("@ciclo").Value = cicloEscolar.Ciclo

        sqldata.SelectCommand.Parameters.Add("@periodo", SqlDbType.Char, 2)
        sqldata.SelectCommand.Parameters("@periodo").Value = cicloEscolar.Periodo

        sqldata.SelectCommand.Parameters.Add("@carrera", SqlDbType.Char, 3)
        sqldata.SelectCommand.Parameters("@carrera").Value = carrera

        ' The @materia parameter is typed Int, so the subject key is converted to a number when
        ' the command runs.
        sqldata.SelectCommand.Parameters.Add("@materia", SqlDbType.Int, 5)
        sqldata.SelectCommand.Parameters("@materia").Value = clave_materia

        sqldata.SelectCommand.Parameters.Add("@grupo", SqlDbType.Char, 3)
        sqldata.SelectCommand.Parameters("@grupo").Value = clave_grupo

        Try
            sqlconexion.Open()
            ds = New DataSet
            sqldata.Fill(ds)
            sqldata.Dispose()
            sqlconexion.Close()

            If Not ds Is Nothing Then
                If ds.Tables(0).Rows.Count > 0 Then
                    If ds.Tables(0).Rows.Item(0).Item(0) = 1 Then
                        Return ds
                    ElseIf ds.Tables(0).Rows.Item(0).Item(0) = 0 Then
                        Return Nothing
                    ElseIf ds.Tables(0).Rows.Item(0).Item(0) = -1 Then
                        hubo_error = True
                        Return Nothing
                    End If
                End If
            Else
                If ds.Tables(0).Rows.Count = 0 Then
                    Return Nothing
                End If
            End If
        Catch ex As Exception
            hubo_error = True
            MessageBoxx("Ocurrió un Error al Consultar las Horarios", "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        If sqlconexion.State = ConnectionState.Open Then
            sqlconexion.Close()
        End If
        sqldata.Dispose()
        sqlconexion.Close()
        Return Nothing
    End Function

    ''' <summary>
    ''' Every message in the form goes through here. A MessageBoxx built with this form exists for
    ''' the whole Show call and is disposed afterwards, even when Show throws.
    ''' </summary>
    Private Function MessageBoxx(mensaje As String, Optional titulo As String = "", Optional botones As MessageBoxButtons = MessageBoxButtons.OK, Optional icono As MessageBoxIcon = MessageBoxIcon.Error) As System.Windows.Forms.DialogResult
        Using New MessageBoxx(Me)
            Return MessageBox.Show(mensaje, titulo, botones, icono)
        End Using
    End Function

End Class
