' Lets a user enrol a student in two groups at once, one for each of two subjects that both
' revalidate the same key, clave_materia. Load finds two entries for that key in the revalidation
' list and runs ParaCargar once per grid: it queries the groups, fills a DataTable bound to the
' grid, turns full groups grey and clashing groups red and locks them, and records a waiting-list
' entry when every row ends up locked. Checking a row copies that group's cells into the fields
' ending in 1 or 2, and b_inscribir_Click checks both choices for clashes and workshop-teacher
' rules before writing both enrolments. Row colours act as shared state: later steps read them to
' decide what to count, unmark or lock, and clicks are ignored until bandera_iniciar_validaciones
' is set at the end of a successful ParaCargar.
Imports System.Data.SqlClient
Imports InformacionDUI

Partial Public Class FMateriaInscribirxMaterias
#Region "CICLO ESCOLAR ACTUAL"
    ''' <summary>
    ''' School cycle and period set by the constructor and passed to every query, clash check,
    ''' waiting-list entry and insert.
    ''' </summary>
    Private cicloEscolarInscribir As Calcular_Ciclo_Periodo.CicloEscolar
#End Region
#Region "VARIABLES DE DATOS DEL ALUMNO"
    ''' <summary>
    ''' Student key from the constructor's cve_unica, used in the group and enrolment queries, the
    ''' clash check and both inserts.
    ''' </summary>
    Private clave_unica As String
#End Region
#Region "VARIABLES PRIMERA MATERIA"
    ''' <summary>
    ''' The fields ending in 1 describe the group checked in dgv_confirmar.
    ''' dgv_confirmar_CellContentClick fills them from the checked row and sets them to "" when the
    ''' row is unchecked, and b_inscribir_Click reads them.
    ''' </summary>
    Private hora_inicio_inscribir1 As String
    Private hora_final_inscribir1 As String
    Private dias_inscribir1 As String
    Private clave_grupo1 As String
    Private rpe_profesor1 As String
    ''' <summary>
    ''' Starts at CUPOS.NO_EXISTEN_CUPOS in the constructor and returns to it on uncheck. Otherwise
    ''' it holds the CAP cell of the checked row and goes to Inserta_inscripcion_BD.
    ''' </summary>
    Private cupo1 As Short
    Private clave_carrera_materia_inscrita1 As String
    ''' <summary>
    ''' Set by ParaCargar through its ByRef obj_cupos from the first row of Tables(3), and passed to
    ''' Inserta_Renglones_DataTablexCodigo to pick a capacity column.
    ''' </summary>
    Private obj_cupos1 As CUPOS
    ''' <summary>
    ''' DataTable that ParaCargar builds and binds as the DataSource of dgv_confirmar. Each group
    ''' row of the query becomes one row here.
    ''' </summary>
    Private DT_gridview1 As DataTable
    ''' <summary>
    ''' Tables(0) of the group query, or Nothing when that table is empty, in which case ParaCargar
    ''' reports that no groups exist.
    ''' </summary>
    Private DT_gruposxmateria1 As DataTable
    ''' <summary>
    ''' Tables(1) of the group query. Busca_Materia_Taller treats a subject key as a workshop only
    ''' when it appears here.
    ''' </summary>
    Private DT_talleres1 As DataTable
    Private DT_inscripciones1 As DataTable

    ''' <summary>
    ''' Clave() of the first list entry whose revalidated key matches clave_materia. It is the
    ''' subject written by the first insert and the key checked for the workshop rule.
    ''' </summary>
    Private clave_materia_revalidada1 As String
#End Region
#Region "VARIABLES SEGUNDA MATERIA"
    ''' <summary>
    ''' Mirror of the first-subject fields, filled from dgv_confirmar2 by
    ''' dgv_confirmar2_CellContentClick.
    ''' </summary>
    Private hora_inicio_inscribir2 As String
    Private hora_final_inscribir2 As String
    Private dias_inscribir2 As String
    Private clave_grupo2 As String
    Private rpe_profesor2 As String
    Private cupo2 As Short
    Private clave_carrera_materia_inscrita2 As String
    Private obj_cupos2 As CUPOS
    Private DT_gridview2 As DataTable
    Private DT_gruposxmateria2 As DataTable
    Private DT_talleres2 As DataTable
    Private DT_inscripciones2 As DataTable


    ''' <summary>
    ''' Clave() of the second matching list entry, written by the second insert.
    ''' </summary>
    Private clave_materia_revalidada2 As String
#End Region
#Region "VARIABLES PRIMERA Y SEGUNDA MATERIA"
    ''' <summary>
    ''' First item of the constructor's cves_materias Collection. Both subjects revalidate this key,
    ''' and it is also what the waiting-list entry and the inserts receive as the revalidated
    ''' subject.
    ''' </summary>
    Private clave_materia As String
    Private clave_carrera As String
    ''' <summary>
    ''' Shown under each grid's subject name. It stays "" except for the two modalities tested in
    ''' the constructor.
    ''' </summary>
    Private nombre_materia_revalidada As String
    Private comun As Short
    ''' <summary>
    ''' Height of the last row measured by RecortaFormulario. The Scroll handlers add it to the grid
    ''' height while bandera_recorte is set.
    ''' </summary>
    Private alto_extra As Integer
    ''' <summary>
    ''' Built once in the constructor and used for the waiting list, saturation query, calendar
    ''' lookup and inserts. ParaCargar opens its own group query with a new connection instead.
    ''' </summary>
    Private sqlconexion As SqlConnection
    Private nivel_preinscrita As Short
    ''' <summary>
    ''' Used as a Boolean by Actualiza_Grupos_Empalmados: clash marking happens only when this value
    ''' is non-zero.
    ''' </summary>
    Private obj_edo_inscripcion_insertado As Compartida.ForAll.EDO_INSCRIPCION
    ''' <summary>
    ''' Set to 1 after both inserts succeed, and handed back to the caller by
    ''' Muestra_Dialogo_Inscribir.
    ''' </summary>
    Private edo_materia As Compartida.ForAll.EDOMATERIAS
    Private plan As Short
    ''' <summary>
    ''' Return value of Muestra_Dialogo_Inscribir. It becomes True only after both inserts succeed,
    ''' so Cancel, Escape or any failed check leaves it False.
    ''' </summary>
    Private bandera_inscribio As Boolean = False
    ''' <summary>
    ''' Set only for the moment RecortaFormulario nudges the horizontal offset, so the Scroll
    ''' handlers grow the grid during that nudge alone.
    ''' </summary>
    Private bandera_recorte As Boolean = False
    ''' <summary>
    ''' Load clears it and the end of a successful ParaCargar sets it. While it is False, both
    ''' CellContentClick handlers return at once, so clicks made during loading change nothing.
    ''' </summary>
    Private bandera_iniciar_validaciones As Boolean = False
    ''' <summary>
    ''' Stored enrolment that Actualiza_Grupos_Empalmados compares each grid row against.
    ''' </summary>
    Private DT_inscripciones As DataTable
    Private DT_inscritos As DataTable
    ''' <summary>
    ''' Tables(2) of the group query. Each ParaCargar call overwrites it, so after Load it holds the
    ''' second subject's data, and both workshop checks in b_inscribir_Click read that.
    ''' </summary>
    Private DT_ultimo_taller_inscrito As DataTable
    Private tipo_modalidad As Compartida.ForAll.TIPO_MODALIDAD_PRE
    'Declaramos una colección de claves para saber cuales materias no tomar en cuenta en los empalmes
    Private claves_materias As Collection
#End Region
#Region "COLORES DEL SISTEMA PARA LOS RENGLONES CORRESPONDIENTES A LOS GRUPOS"
    ''' <summary>
    ''' Colours double as row state. Orange is the checked group, grey is full and red clashes.
    ''' Validar_Lista_Espera counts by them, Desmarca_Renglones_diferente_clave spares grey and red,
    ''' and both Poner_SoloLectura methods lock cells by them.
    ''' </summary>
    Private color_marcado As Color = Color.Orange
    Private color_saturado As Color = Color.LightGray
    Private color_empalmado As Color = Color.Red
#End Region
#Region "VARIABLES PARA BANDERAS DEL SISTEMA"
    Private tipo_alumno As String
    Private es_comun As Boolean
    ''' <summary>
    ''' Result of the common-capacity query made by ParaCargar for the first group of each subject.
    ''' The second call overwrites it, and Validar_Cupos_Again receives whatever it holds.
    ''' </summary>
    Private ds_comunes As DataSet
    Private str_usuario As String
    Private str_grado As String
    Private int_nivel_materia As Short
    Private generacion As Short
#End Region
    'Catalogos Extra
    Private DT_Materias As DataTable
    'Materias revalidadas elegibles
    Private list_mat_revalidadas_encontrada_electiva As ArrayList
    ''' <summary>
    ''' Passed unchanged from the constructor to Inserta_inscripcion_BD.
    ''' </summary>
    Private idTipoElectiva As Short
#Region "VARIABLES PARA CONTROLAR LOS PAQUETES"
    ''' <summary>
    ''' One field shared by both grids. Checking or unchecking in either grid overwrites it, so both
    ''' inserts send the package of the grid clicked last.
    ''' </summary>
    Private clave_paquete As String = ""

    ''' <summary>
    ''' Validity dates and modular flag of the checked group, read from VIGENCIA_I, VIGENCIA_F and
    ''' MODULAR and passed to Verifica_Empalme for that subject.
    ''' </summary>
    Private vigencia_i1 As String
    Private vigencia_f1 As String
    Private modular1 As Boolean

    Private vigencia_i2 As String
    Private vigencia_f2 As String
    Private modular2 As Boolean
#End Region


    Private Sub FMateriaInscribirxMaterias_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Leave
    End Sub

    ''' <summary>
    ''' Loads both grids in order. The second grid is loaded only after the first has succeeded, and
    ''' any failure closes the form, so b_inscribir_Click always finds both grids filled.
    ''' </summary>
    Private Sub FMateriaInscribir_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim hubo_error As Boolean = False
        ' Keeps the dialog above other windows while it is open.
        Me.TopMost = True
        bandera_iniciar_validaciones = False
        ' Starting from -1 excludes no index, so the first search returns the first entry whose
        ' revalidated key equals clave_materia.
        Dim ind As Short = -1
        ind = Regresa_Indice_Valido(list_mat_revalidadas_encontrada_electiva, clave_materia, ind)
        If Not ind = -1 Then
            ' ParaCargar fills the first-subject tables, capacity mode and grid, and shows its own
            ' message before returning False.
            If Me.ParaCargar(CType(list_mat_revalidadas_encontrada_electiva(ind), Compartida.ForAll.MAT_REV_USADAA).Clave(), DT_gruposxmateria1, DT_talleres1, obj_cupos1, DT_gridview1, dgv_confirmar, hubo_error, DT_inscripciones1, Label1, lab_materia1, lab_materia2) = False Then
                Me.Close()
            Else
                clave_materia_revalidada1 = CType(list_mat_revalidadas_encontrada_electiva(ind), Compartida.ForAll.MAT_REV_USADAA).Clave()
                ' Passing the index found above skips that entry, so the search returns another
                ' match. If the list holds only one matching entry this gives -1 and the form
                ' closes with the error, so two matches are needed.
                ind = Regresa_Indice_Valido(list_mat_revalidadas_encontrada_electiva, clave_materia, ind)
                If Not ind = -1 Then
                    ' Same loading for the second subject into the second grid and its own labels.
                    ' DT_ultimo_taller_inscrito, ds_comunes and es_comun are overwritten by this
                    ' call.
                    If Me.ParaCargar(CType(list_mat_revalidadas_encontrada_electiva(ind), Compartida.ForAll.MAT_REV_USADAA).Clave(), DT_gruposxmateria2, DT_talleres2, obj_cupos2, DT_gridview2, dgv_confirmar2, hubo_error, DT_inscripciones2, Label2, lab_materia3, lab_materia4) = False Then
                        Me.Close()
                    Else
                        clave_materia_revalidada2 = CType(list_mat_revalidadas_encontrada_electiva(ind), Compartida.ForAll.MAT_REV_USADAA).Clave()
                    End If
                Else
                    ' Reached when the list has a first match but no second one.
                    MessageBoxx("Ocurrió un error al cargar las materias", "AVISO", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Me.Close()
                End If
            End If
        Else
            ' Reached when no entry revalidates clave_materia at all.
            MessageBoxx("Ocurrió un error al cargar las materias", "AVISO", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Me.Close()
        End If

    End Sub

    ''' <summary>
    ''' Decides from cell colours, one grid at a time. A row counts only when the whole row is
    ''' read-only. Grey (full) on CVE_GPO_MOSTRAR, INS, INS_COM or MARCAR takes precedence over red (clashing). The
    ''' total compared with Rows.Count counts every read-only row, coloured or not. Example: 5 rows,
    ''' all read-only, 3 grey and 2 red give SATURADAS_EMPALMADAS. With 4 read-only out of 5, the
    ''' button stays visible and nothing is recorded.
    ''' </summary>
    Private Sub Validar_Lista_Espera(ByVal plan As Short, ByVal carrera As String, ByVal generacion As Short, ByRef dgv As DataGridView)
        Dim lista_espera As Compartida.ForAll.EVITA_INSCRIBIR = Compartida.ForAll.EVITA_INSCRIBIR.PUEDE_INCSCRIBIR
        Dim total_solo_lectura As Short = 0
        Dim total_saturadas As Short = 0
        Dim total_empalmadas As Short = 0
        ' A row whose ReadOnly is False adds to no counter, so a single editable row keeps the
        ' button visible.
        For i As Short = 0 To dgv.Rows.Count - 1
            If dgv.Rows(i).ReadOnly Then
                If dgv(POS_DATAGRID.CVE_GPO_MOSTRAR, i).Style.BackColor = color_saturado OrElse dgv(POS_DATAGRID.INS, i).Style.BackColor = color_saturado OrElse dgv(POS_DATAGRID.INS_COM, i).Style.BackColor = color_saturado OrElse _
                dgv(POS_DATAGRID.MARCAR, i).Style.BackColor = color_saturado Then
                    total_saturadas += 1
                ElseIf dgv(POS_DATAGRID.CVE_GPO_MOSTRAR, i).Style.BackColor = color_empalmado OrElse dgv(POS_DATAGRID.INS, i).Style.BackColor = color_empalmado OrElse dgv(POS_DATAGRID.INS_COM, i).Style.BackColor = color_empalmado OrElse _
                    dgv(POS_DATAGRID.MARCAR, i).Style.BackColor = color_empalmado Then
                    total_empalmadas += 1
                End If
                total_solo_lectura += 1
            End If
        Next
        ' An empty grid also passes this test (0 = 0) and hides the button. If every row is
        ' read-only but none is grey or red, lista_espera keeps its initial PUEDE_INCSCRIBIR.
        If total_solo_lectura = dgv.Rows.Count Then
            ' Both grids run this check on the same button. The grid checked last decides whether
            ' it is visible, so a fully locked first grid can be overridden by an editable second
            ' grid.
            b_inscribir.Visible = False
            If total_saturadas > 0 AndAlso total_empalmadas > 0 Then
                lista_espera = Compartida.ForAll.EVITA_INSCRIBIR.SATURADAS_EMPALMADAS
            ElseIf total_saturadas > 0 AndAlso total_empalmadas = 0 Then
                lista_espera = Compartida.ForAll.EVITA_INSCRIBIR.SATURADAS
            ElseIf total_empalmadas > 0 AndAlso total_saturadas = 0 Then
                lista_espera = Compartida.ForAll.EVITA_INSCRIBIR.EMPALMADAS
            End If
            If Not lista_espera = Compartida.ForAll.EVITA_INSCRIBIR.PUEDE_INCSCRIBIR Then
                Dim obj_compartida As New Compartida.ForAll
                ' Uses the field clave_materia, the key both subjects revalidate, so either grid
                ' records its entry against that same key.
                obj_compartida.Inserta_ListaEspera_BD(clave_unica, clave_materia, cicloEscolarInscribir, True, lista_espera, plan, carrera, generacion, sqlconexion, "xxx")
            End If
        Else
            b_inscribir.Visible = True
        End If
        b_inscribir.Refresh()
    End Sub

    ''' <summary>
    ''' A check-box cell keeps its new value uncommitted until the cell is left. Committing on the
    ''' dirty change makes the MARCAR cell's Value hold the new state by the time CellContentClick runs.
    ''' </summary>
    Private Sub dgv_confirmar_CurrentCellDirtyStateChanged(ByVal sender As Object, ByVal e As EventArgs) Handles dgv_confirmar.CurrentCellDirtyStateChanged
        If dgv_confirmar.IsCurrentCellDirty = True Then
            dgv_confirmar.CommitEdit(DataGridViewDataErrorContexts.Commit)
        End If
    End Sub
    ''' <summary>
    ''' Same commit for the second grid, so its CellContentClick also reads the new check state.
    ''' </summary>
    Private Sub dgv_confirmar2_CurrentCellDirtyStateChanged(ByVal sender As Object, ByVal e As EventArgs) Handles dgv_confirmar2.CurrentCellDirtyStateChanged
        If dgv_confirmar2.IsCurrentCellDirty = True Then
            dgv_confirmar2.CommitEdit(DataGridViewDataErrorContexts.Commit)
        End If
    End Sub
    ''' <summary>
    ''' Acts only inside RecortaFormulario's flag window, where each Scroll grows the grid by
    ''' alto_extra, one row's height.
    ''' </summary>
    Private Sub dgv_confirmar_Scroll(ByVal sender As Object, ByVal e As System.Windows.Forms.ScrollEventArgs) Handles dgv_confirmar.Scroll
        If bandera_recorte Then
            dgv_confirmar.Size = New System.Drawing.Size(dgv_confirmar.Size.Width, dgv_confirmar.Size.Height + alto_extra)

        End If

    End Sub
    ''' <summary>
    ''' Second-grid counterpart, sharing alto_extra and bandera_recorte with the first.
    ''' </summary>
    Private Sub dgv_confirmar2_Scroll(ByVal sender As Object, ByVal e As System.Windows.Forms.ScrollEventArgs) Handles dgv_confirmar2.Scroll
        If bandera_recorte Then
            dgv_confirmar2.Size = New System.Drawing.Size(dgv_confirmar2.Size.Width, dgv_confirmar2.Size.Height + alto_extra)

        End If

    End Sub

#Region " FUNCIONES           PRIVADAS "
    ''' <summary>
    ''' Returns True at the first row whose MARCAR value equals 1. An unchecked box, 0 or Nothing,
    ''' does not count.
    ''' </summary>
    Private Function Busca_Renglones_DataGridView_Marcados(ByVal dgv As DataGridView) As Boolean
        For i As Integer = 0 To dgv.Rows.Count - 1
            If dgv.Rows(i).Cells(POS_DATAGRID.MARCAR).Value = 1 Then
                Return True
            End If
        Next
        Return False

    End Function

    ''' <summary>
    ''' Enrols one group of each subject, each one revalidating clave_materia. A group must be
    ''' marked in each grid; neither may clash with the stored enrolment nor the two with each
    ''' other; a workshop must pass CASO_Inscripcion_TallerxRPE_Diferente. A refused write shows
    ''' its message and re-reads the capacities of that grid.
    ''' </summary>
    Private Sub b_inscribir_Click(ByVal sender As Object, ByVal e As EventArgs)
        ' Both grids need a checked group because both subjects are enrolled together.
        If Not Busca_Renglones_DataGridView_Marcados(dgv_confirmar) OrElse Not Busca_Renglones_DataGridView_Marcados(dgv_confirmar2) Then
            MessageBoxx("Favor de marcar un grupo de cada materia a INSCRIBIR", "AVISO", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If

        ' The clash checker gets the connection string from settings rather than sqlconexion.
        Dim verifica_empalme As New Verifica_Empalmes.CVerificaEmpalmes(My.Settings.escolarConnectionString)
        ' Each call checks one chosen group against the student's stored enrolment and returns
        ' text naming what it clashes with. The two results are joined, so any non-empty text
        ' means at least one clash.
        Dim claves_gruposxmateria As String = verifica_empalme.Verifica_Empalme(hora_inicio_inscribir1, hora_final_inscribir1, dias_inscribir1, clave_unica, cicloEscolarInscribir.Ciclo, cicloEscolarInscribir.Periodo, 1, plan, clave_carrera, generacion, vigencia_i1, vigencia_f1, modular1) & _
                                              verifica_empalme.Verifica_Empalme(hora_inicio_inscribir2, hora_final_inscribir2, dias_inscribir2, clave_unica, cicloEscolarInscribir.Ciclo, cicloEscolarInscribir.Periodo, 1, plan, clave_carrera, generacion, vigencia_i2, vigencia_f2, modular2)
        ' The marked rows of the first grid are compared with those of the second by the same rule.
        For Each renglon1 As DataGridViewRow In dgv_confirmar.Rows
            For Each renglon2 As DataGridViewRow In dgv_confirmar2.Rows
                ' A pair clashes when both rows are checked, Existe_Dias is true for their day
                ' strings, and Existe_Horario_Empalmado returns anything other than the three
                ' results that mean the hours do not overlap. The first grid's MAT text is added
                ' once for each clashing pair.
                If renglon1.Cells(POS_DATAGRID.MARCAR).Value = 1 AndAlso renglon2.Cells(POS_DATAGRID.MARCAR).Value = 1 AndAlso Existe_Dias(renglon1.Cells(POS_DATAGRID.DIAS).Value, renglon2.Cells(POS_DATAGRID.DIAS).Value) AndAlso _
                   Not {HORA.ESTA_FUERA_HORAS, HORA.ESTA_ANTES_HORA_INICIAL, HORA.ESTA_DESPUES_HORA_FINAL}.Contains(Existe_Horario_Empalmado(CType(renglon1.DataBoundItem, DataRowView).Row, renglon2)) Then
                    claves_gruposxmateria &= renglon1.Cells(POS_DATAGRID.MAT).Value & vbNewLine
                End If
            Next
        Next
        ' One message lists every clash found by both checks, and nothing is written.
        If claves_gruposxmateria <> "" Then
            MessageBoxx("La Materia a Inscribir se empalma con: " & vbNewLine & vbNewLine & claves_gruposxmateria, "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If

        ' A subject is checked against the teacher rule only when its own workshop table lists its
        ' key. CASO_Inscripcion_TallerxRPE_Diferente shows its own warning, so this only stops.
        If (Busca_Materia_Taller(clave_materia_revalidada1, DT_talleres1) AndAlso Not CASO_Inscripcion_TallerxRPE_Diferente(rpe_profesor1, DT_ultimo_taller_inscrito, clave_carrera)) OrElse _
           (Busca_Materia_Taller(clave_materia_revalidada2, DT_talleres2) AndAlso Not CASO_Inscripcion_TallerxRPE_Diferente(rpe_profesor2, DT_ultimo_taller_inscrito, clave_carrera)) Then
            Exit Sub
        End If

        Dim obj_compartida As New Compartida.ForAll
        ' The calendar process and its log are looked up once and shared by both inserts.
        Dim proceso As Compartida.ForAll.PROCESO_CALENDARIO = obj_compartida.RetornaProcesoCalendarioActual(sqlconexion, Date.Today)
        Dim t_log As Compartida.ForAll.LOGTRAMITE = obj_compartida.RetornaLogTramite(proceso)
        ' Both subjects' data go in one array so the two inserts run through the same loop, each
        ' with its own grid for re-checking capacity.
        Dim grupos = {New With {.clave = clave_materia_revalidada1, .grupo = clave_grupo1, .cupo = cupo1, .carrera = clave_carrera_materia_inscrita1, .dgv = dgv_confirmar}, _
                      New With {.clave = clave_materia_revalidada2, .grupo = clave_grupo2, .cupo = cupo2, .carrera = clave_carrera_materia_inscrita2, .dgv = dgv_confirmar2}}
        For Each grupo In grupos
            Dim msgerror As String = ""
            ' The inserts run in order. If the second is refused, the first has already been
            ' written. The loop stops there and the form stays open.
            If Not obj_compartida.Inserta_inscripcion_BD(clave_unica, grupo.clave, grupo.grupo, cicloEscolarInscribir, clave_carrera, grupo.cupo, nivel_preinscrita, tipo_modalidad, _
                                                         sqlconexion, es_comun, str_usuario, plan, generacion, Compartida.ForAll.LOGAPLICACION.PREINSCRIPCION, _
                                                         t_log, Compartida.ForAll.LOGPROCESO.INSCRIPCION, proceso, grupo.carrera, clave_materia, idTipoElectiva, clave_paquete, False, msgerror, False) Then
                MessageBoxx(msgerror, "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error)
                ' A refused insert re-reads enrolment counts for that subject's grid, so groups
                ' that filled up meanwhile turn grey and lock.
                Validar_Cupos_Again(grupo.clave, grupo.dgv, ds_comunes)
                Exit Sub
            End If
        Next
        MessageBoxx("Las materias fueron inscritas correctamente", "AVISO", MessageBoxButtons.OK, MessageBoxIcon.Information)
        edo_materia = 1
        bandera_inscribio = True
        ' Closing after bandera_inscribio is set lets Muestra_Dialogo_Inscribir return True with
        ' both chosen groups.
        Me.Close()
    End Sub
#End Region

#Region "Funcion que oculta las columnas no deseadas"
    Private Sub Oculta_Columnas_DataGridView(ByVal para_pruebas As Boolean, ByRef dgv As DataGridView)
        ' Every column is hidden and made unsortable first, and then only the named columns are
        ' shown again. A name missing from the grid gives Nothing here, and AcomodarColumna then
        ' throws.
        dgv.Columns(POS_DATAGRID.MARCAR).SortMode = DataGridViewColumnSortMode.NotSortable
        For Each columna As DataGridViewColumn In dgv.Columns
            columna.Visible = False
            columna.SortMode = DataGridViewColumnSortMode.NotSortable
        Next
        Me.AcomodarColumna(dgv.Columns("Marcado"), "", DataGridViewContentAlignment.MiddleCenter)
        Me.AcomodarColumna(dgv.Columns("cve_gpo"), "Clave y Grupo", DataGridViewContentAlignment.MiddleCenter)
        Me.AcomodarColumna(dgv.Columns("profesor"), "Profesores", DataGridViewContentAlignment.MiddleLeft)
        Me.AcomodarColumna(dgv.Columns("dias"), "Dias", DataGridViewContentAlignment.MiddleCenter)
        Me.AcomodarColumna(dgv.Columns("horario"), "Horarios", DataGridViewContentAlignment.MiddleCenter)
        Me.AcomodarColumna(dgv.Columns("salon"), "Salones", DataGridViewContentAlignment.MiddleCenter)
        Me.AcomodarColumna(dgv.Columns("capacidad"), "Cupo", DataGridViewContentAlignment.MiddleCenter)
        Me.AcomodarColumna(dgv.Columns("inscritos"), "Inscritos", DataGridViewContentAlignment.MiddleCenter)
        Me.AcomodarColumna(dgv.Columns("empalma"), "Empalmada con", DataGridViewContentAlignment.MiddleCenter)

        Me.AcomodarColumna(dgv.Columns("clave_paquete"), "Paquete", DataGridViewContentAlignment.MiddleCenter)
        ' Fill spreads the visible columns over the grid width, so hidden columns take no space.
        dgv.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill

    End Sub
#End Region


    ''' <summary>
    ''' Always centres the header, sets the cell alignment to the given value, and makes the column
    ''' visible and unsortable.
    ''' </summary>
    Private Sub AcomodarColumna(ByVal columna As DataGridViewColumn, ByVal header As String, ByVal contentAlignment As DataGridViewContentAlignment)
        columna.HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
        columna.DefaultCellStyle.Alignment = contentAlignment
        columna.SortMode = DataGridViewColumnSortMode.NotSortable
        columna.HeaderText = header
        columna.Visible = True
    End Sub

#Region "Funcion que actualiza los grupos saturados de la materia Ver si aun hay  cupo en los subgrupo, mientras no este SATURADO mostrarlos"
    ''' <summary>
    ''' Writes each group's current enrolment into INS, matching CVE_MAT and CVE_GPO against
    ''' clave_materia and clave_grupo of DT_inscritos. It then re-runs the saturation check on every
    ''' row. Returns False only when the query reports an error; an empty result is not an error.
    ''' </summary>
    Private Function Actualiza_Grupos_Saturados(ByVal clave_materia As String, ByVal es_comun As Boolean, ByVal ds_comunes As DataSet, ByVal plan As Short, ByVal carrera As String, ByVal generacion As Short, ByRef dgv As DataGridView) As Boolean
        Dim horario As String = ""
        Dim clave_grupo_saturado As Boolean = False
        Dim hubo_error As Boolean = False
        ' This query is the source of DT_inscritos and hubo_error, which are checked next.
        MCompartido.Consulta_Inscritos_Materia_Grupo_BD(clave_materia, cicloEscolarInscribir, hubo_error, sqlconexion, DT_inscritos, plan, carrera, generacion)
        If Not DT_inscritos Is Nothing And Not hubo_error Then
            ' For each grid row, the first enrolment row with the same subject and group sets INS,
            ' and Exit For stops the search there.
            For i As Integer = 0 To dgv.Rows.Count - 1
                clave_grupo_saturado = False
                For j As Integer = 0 To DT_inscritos.Rows.Count - 1
                    If dgv.Rows(i).Cells(POS_DATAGRID.CVE_MAT).Value = DT_inscritos.Rows(j)("clave_materia") AndAlso dgv.Rows(i).Cells(POS_DATAGRID.CVE_GPO).Value = DT_inscritos.Rows(j)("clave_grupo") Then
                        If es_comun Then
                            ' When es_comun is True, ds_comunes must hold at least two tables,
                            ' since Tables(1) throws otherwise. INS_COM is set to 0 either way.
                            If ds_comunes.Tables(1) IsNot Nothing AndAlso ds_comunes.Tables(1).Rows.Count > 0 Then
                                dgv.Rows(i).Cells(POS_DATAGRID.INS_COM).Value = 0
                            Else
                                dgv.Rows(i).Cells(POS_DATAGRID.INS_COM).Value = 0
                            End If
                            dgv.Rows(i).Cells(POS_DATAGRID.INS).Value = DT_inscritos.Rows(j)("inscritos")
                        Else
                            dgv.Rows(i).Cells(POS_DATAGRID.INS).Value = DT_inscritos.Rows(j)("inscritos")
                        End If
                        ' Recolouring right after INS changes lets a group at capacity turn grey
                        ' in this same pass.
                        Actualiza_Color_Saturado_y_Formato_Horario(i, dgv)
                        clave_grupo_saturado = True
                        Exit For
                    End If

                Next
                ' Groups with no enrolment still pass the check, so a group with capacity 0 turns
                ' grey and any row whose check cell is not orange or color_desmarcado is locked.
                If Not clave_grupo_saturado Then
                    Actualiza_Color_Saturado_y_Formato_Horario(i, dgv)
                End If
            Next
        ElseIf Not hubo_error Then
            For i As Integer = 0 To dgv.Rows.Count - 1
                dgv.Rows(i).Cells(POS_DATAGRID.INS).Value = 0
                horario = dgv.Rows(i).Cells(POS_DATAGRID.HOR).Value
                horario = horario.Replace(".", ":")
                dgv.Rows(i).Cells(POS_DATAGRID.HOR).Value = horario
                If dgv.Rows(i).Cells(POS_DATAGRID.CAP).Value = "0" Then
                    Actualiza_Color_Saturado_y_Formato_Horario(i, dgv)
                End If

            Next
        ElseIf hubo_error Then
            Return False
        End If
        Return True
    End Function
#End Region

#Region "Funcion que actualiza los grupos empalmados para la primera materia a inscribir Para su inscripcion"

    ''' <summary>
    ''' For each stored enrolment row and each grid row that share days and overlap in hours, marks
    ''' the grid row red, names the other subject in EMPALMA and locks it. Nothing changes when the
    ''' table is Nothing or empty or the flag is zero.
    ''' </summary>
    Private Function Actualiza_Grupos_Empalmados(ByVal clave_materia As String, ByVal obj_edo_inscripcion_insertado As Compartida.ForAll.EDO_INSCRIPCION, ByRef dgv As DataGridView) As Boolean
        Dim dias As String = ""
        Dim horas_empalmadas As MCompartido.HORA = MCompartido.HORA.ESTA_FUERA_HORAS
        If Not DT_inscripciones Is Nothing Then
            If (DT_inscripciones.Rows.Count > 0) Then
                If obj_edo_inscripcion_insertado Then
                    'Leemos la tabla de inscripciones
                    For i As Short = 0 To DT_inscripciones.Rows.Count - 1
                        dias = DT_inscripciones.Rows(i)("dias")
                        For j As Short = 0 To dgv.Rows.Count - 1
                            If Existe_Dias(dias, dgv.Rows(j).Cells(POS_DATAGRID.DIAS).Value) Then
                                'Si Existe las dias revisamos si tienen empalme
                                horas_empalmadas = Existe_Horario_Empalmado(DT_inscripciones.Rows(i), dgv.Rows(j))
                                ' The same three results as in b_inscribir_Click mean no overlap.
                                ' Any other result is a clash.
                                If horas_empalmadas <> HORA.ESTA_FUERA_HORAS AndAlso horas_empalmadas <> HORA.ESTA_ANTES_HORA_INICIAL AndAlso horas_empalmadas <> HORA.ESTA_DESPUES_HORA_FINAL Then
                                    'Esta EMPALMADA
                                    If dgv.Rows(j).DefaultCellStyle.BackColor <> color_empalmado AndAlso dgv.Rows(j).DefaultCellStyle.BackColor <> color_saturado Then
                                        ' The first column of the enrolment row is used as the
                                        ' subject key for the name lookup, and "" is shown when it
                                        ' is not found.
                                        dgv.Rows(j).Cells(POS_DATAGRID.EMPALMA).Value = Regresa_NombreMateria(DT_inscripciones.Rows(i).Item(0), DT_Materias)
                                        dgv.Rows(j).DefaultCellStyle.BackColor = color_empalmado
                                        dgv.Rows(j).Cells(POS_DATAGRID.MARCAR).Style.BackColor = color_empalmado
                                        dgv.Rows(j).Selected = False
                                        dgv.Rows(j).ReadOnly = True
                                        ' Every still-editable row with the same CVE_GPO_MOSTRAR key is
                                        ' locked too, so a group spread over several rows is
                                        ' blocked as a whole.
                                        For k As Short = 0 To dgv.Rows.Count - 1
                                            If CStr(dgv.Rows(k).Cells(POS_DATAGRID.CVE_GPO_MOSTRAR).Value) = CStr(dgv.Rows(j).Cells(POS_DATAGRID.CVE_GPO_MOSTRAR).Value) Then
                                                If dgv.Rows(k).ReadOnly = False Then
                                                    dgv.Rows(k).Cells(POS_DATAGRID.EMPALMA).Value = Regresa_NombreMateria(DT_inscripciones.Rows(i).Item(0), DT_Materias)
                                                    dgv.Rows(k).DefaultCellStyle.BackColor = color_empalmado
                                                    dgv.Rows(k).Cells(POS_DATAGRID.MARCAR).Style.BackColor = color_empalmado
                                                    dgv.Rows(k).Selected = False
                                                    dgv.Rows(k).ReadOnly = True
                                                End If
                                            End If
                                        Next

                                    End If
                                End If
                            End If
                        Next
                    Next
                End If
            End If
        End If

    End Function
#End Region

#Region " FUNCION que inserta los renglones de D.T <-> grid getgar"
    ''' <summary>
    ''' Copies one group row from the query into a new DT_gridview row, chooses its capacity, and
    ''' updates the subject labels.
    ''' </summary>
    Private Sub Inserta_Renglones_DataTablexCodigo(ByVal gruposxMateria As DataRow, ByRef DT_gridview As DataTable, ByVal es_comun As Boolean, _
                            ByRef lab As Label, ByRef lab_materia_1 As Label, ByRef lab_materia_2 As Label, ByVal obj_cupos As CUPOS, ByVal DT_talleres As DataTable, ByVal lista_materias_ingles As ArrayList, ByVal cupoxMateria As Integer, _
                             ByVal encontro As Boolean, ByVal OBJ_COMPARTIDA As Compartida.ForAll)
        Dim nueva_fila As DataRow = Nothing
        'Llenamos con los datos del S.P DT_gridview
        nueva_fila = DT_gridview.NewRow()

        ' Extra text for this group, built with the English-subjects list, is appended to the
        ' teacher name shown in the grid.
        Dim texto_materia As String = OBJ_COMPARTIDA.Regresa_Texto_Materia_Aceptar(gruposxMateria("clave_materia"), gruposxMateria("clave_grupo"), lista_materias_ingles)
        With nueva_fila
            .Item("clave_materia") = gruposxMateria("clave_materia")
            .Item("clave_grupo") = gruposxMateria("clave_grupo")
            .Item("cve_gpo") = gruposxMateria("cve_gpo")
            .Item("materia") = gruposxMateria("materia")
            .Item("rpe_profesor") = gruposxMateria("rpe_profesor")
            .Item("profesor") = gruposxMateria("profesor") & texto_materia
            .Item("dias") = gruposxMateria("dias")
            .Item("horario") = gruposxMateria("horario")
            ' Hours are stored as text. The clash checks and the click handlers read them back
            ' from HINI and HFIN as strings.
            .Item("hora_inicio") = CStr(gruposxMateria("hora_inicio"))
            .Item("hora_final") = CStr(gruposxMateria("hora_final"))
            .Item("salon") = gruposxMateria("salon")
            ' Starts at 0, and Actualiza_Grupos_Saturados writes the real count afterwards.
            .Item("inscritos") = 0
            .Item("clave_carrera") = CStr(gruposxMateria("clave_carrera_materia"))
            .Item("empalma") = ""
            .Item("sobrecupo") = 0
            .Item("clave_paquete") = CStr(gruposxMateria("clave_paquete"))
            .Item("vigencia_inicial") = gruposxMateria("vigencia_inicial")
            .Item("vigencia_final") = gruposxMateria("vigencia_final")
            .Item("modular") = gruposxMateria("modular")
        End With

        ' A missing capacity becomes 0, which later marks the group full. Example: with capacidad
        ' 30 and capacidad_intermedia 20, a workshop under ESTA_EN_MODALIDAD_ANTERIOR gets 20 and
        ' any other group gets 30.
        If gruposxMateria("capacidad") Is System.DBNull.Value Then
            nueva_fila("capacidad") = 0
        ElseIf obj_cupos = CUPOS.ESTA_EN_MODALIDAD_ANTERIOR AndAlso _
      Busca_Materia_Taller(gruposxMateria("clave_materia"), DT_talleres) Then
            nueva_fila("capacidad") = CInt(gruposxMateria("capacidad_intermedia"))
        Else
            nueva_fila("capacidad") = CInt(gruposxMateria("capacidad"))
        End If

        DT_gridview.Rows.Add(nueva_fila)
        ' The labels are set on every row, so they end up with the subject name of the last group
        ' added.
        If nombre_materia_revalidada <> "" Then
            lab.Visible = True
            lab_materia_1.Text = gruposxMateria("materia")
            lab_materia_2.Text = nombre_materia_revalidada
        Else
            lab.Visible = False
            lab_materia_1.Text = gruposxMateria("materia")
            lab_materia_2.Visible = False
        End If

    End Sub

#End Region

    ''' <summary>
    ''' Closes without enrolling, so bandera_inscribio stays False.
    ''' </summary>
    Private Sub b_cancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles b_cancelar.Click
        Me.Close()
    End Sub

#Region " PROCEDIMIENTO que marca o desmarca los renglones con la CLAVE que enviamos en los 2 data grid "

    ''' <summary>
    ''' Applies the colour to every row whose CVE_GPO_MOSTRAR equals the key, read-only or not. The check
    ''' value becomes 1 only for color_marcado, and 0 for any other colour.
    ''' </summary>
    Private Sub MarcaDesmarca_RenglonesxClave(ByVal clave_materia_clave_grupo As String, ByVal color As Drawing.Color, ByRef dgv As DataGridView)
        For i As Integer = 0 To dgv.Rows.Count - 1
            If dgv.Rows(i).Cells(POS_DATAGRID.CVE_GPO_MOSTRAR).Value = clave_materia_clave_grupo Then
                dgv.Rows(i).DefaultCellStyle.BackColor = color
                dgv.Rows(i).Cells(POS_DATAGRID.MARCAR).Style.BackColor = color
                If color = color_marcado Then
                    dgv.Rows(i).Cells(POS_DATAGRID.MARCAR).Value = 1
                Else
                    dgv.Rows(i).Cells(POS_DATAGRID.MARCAR).Value = 0
                End If
                dgv.Rows(i).Selected = False
                dgv.ClearSelection()
            End If
        Next

    End Sub
#End Region

#Region " PROCEDIMIENTO  DESMARCA todos los renglones que estan diferentes de la clave "
    ''' <summary>
    ''' Resets to unmarked every row whose CVE_GPO_MOSTRAR differs from the trimmed key, except grey and red
    ''' rows, which keep their state. Only the key is trimmed, not the cell text.
    ''' </summary>
    Private Sub Desmarca_Renglones_diferente_clave(ByVal clave_materia_clave_grupo As String, ByRef dgv As DataGridView)

        For i As Integer = 0 To dgv.Rows.Count - 1
            ' CStr turns an empty cell into "", so such rows count as different from any non-empty
            ' key and are unmarked.
            If dgv(POS_DATAGRID.MARCAR, i).Style.BackColor <> color_saturado AndAlso dgv(POS_DATAGRID.MARCAR, i).Style.BackColor <> color_empalmado AndAlso CStr(dgv.Rows(i).Cells(POS_DATAGRID.CVE_GPO_MOSTRAR).Value) <> clave_materia_clave_grupo.Trim Then
                dgv.Rows(i).DefaultCellStyle.BackColor = MCompartido.color_desmarcado
                dgv.Rows(i).Cells(POS_DATAGRID.MARCAR).Style.BackColor = MCompartido.color_desmarcado
                dgv.Rows(i).Cells(POS_DATAGRID.MARCAR).Value = 0
                dgv.Rows(i).Selected = False
                dgv.ClearSelection()
            End If
        Next

    End Sub
#End Region


    ''' <summary>
    ''' Locks the count cells CAP and INS of grey rows. Any exception ends the pass with the
    ''' out-of-range message and leaves later rows untouched.
    ''' </summary>
    Private Sub Poner_SoloLectura_Saturados(ByRef dgv As DataGridView)

        Try
            For i As Short = 0 To dgv.Rows.Count - 1
                'PARA PONER EL CHECK
                If dgv(POS_DATAGRID.MARCAR, i).Style.BackColor = color_saturado AndAlso _
            dgv(POS_DATAGRID.MARCAR, i).Style.BackColor <> color_marcado AndAlso dgv(POS_DATAGRID.MARCAR, i).ReadOnly = False Then dgv(POS_DATAGRID.MARCAR, i).ReadOnly = False
                For j As Short = 1 To dgv.Columns.Count - 1
                    If dgv(j, i).Style.BackColor = color_saturado AndAlso _
                  dgv(j, i).Style.BackColor <> color_marcado AndAlso dgv(j, i).ReadOnly = False Then dgv(j, i).ReadOnly = False
                Next
                'PARA PONER EL SUBRAYADO PUNTEADO DE INSCRITOS Y CAPACIDAD
                If dgv(POS_DATAGRID.CAP, i).Style.BackColor = color_saturado AndAlso _
            dgv(POS_DATAGRID.CAP, i).Style.BackColor <> color_marcado Then
                    If dgv(POS_DATAGRID.CAP, i).ReadOnly = False Then
                        dgv(POS_DATAGRID.CAP, i).ReadOnly = True
                    End If
                End If
                If dgv(POS_DATAGRID.INS, i).Style.BackColor = color_saturado AndAlso _
           dgv(POS_DATAGRID.INS, i).Style.BackColor <> color_marcado Then
                    If dgv(POS_DATAGRID.INS, i).ReadOnly = False Then
                        dgv(POS_DATAGRID.INS, i).ReadOnly = True
                    End If
                End If

            Next
        Catch ex As Exception
            Me.MessageBoxx("Indice Fuera de Rango", "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

    ''' <summary>
    ''' Opens the check box on every row that is neither grey nor red. Then, on each row, it locks
    ''' the capacity, enrolled, key, teacher, days, hours and room cells unless that cell is orange,
    ''' so on an ordinary row only the check box stays editable.
    ''' </summary>
    Private Sub Poner_SoloLectura_Campos(ByRef dgv As DataGridView)
        Try
            For i As Short = 0 To dgv.Rows.Count - 1
                'PARA PONER EL CHECK
                '**************************************************
                If ((dgv(POS_DATAGRID.MARCAR, i).Style.BackColor <> color_saturado AndAlso _
                     dgv(POS_DATAGRID.MARCAR, i).Style.BackColor <> color_empalmado AndAlso _
             dgv(POS_DATAGRID.MARCAR, i).ReadOnly = True)) Then dgv(POS_DATAGRID.MARCAR, i).ReadOnly = False


                'PARA PONER EL SUBRAYADO PUNTEADO DE INSCRITOS Y CAPACIDAD
                If ((dgv(POS_DATAGRID.CAP, i).Style.BackColor <> color_marcado AndAlso _
             dgv(POS_DATAGRID.CAP, i).ReadOnly = False)) Then _
             dgv(POS_DATAGRID.CAP, i).ReadOnly = True

                If ((dgv(POS_DATAGRID.INS, i).Style.BackColor <> color_marcado AndAlso dgv(POS_DATAGRID.INS, i).ReadOnly = False)) Then _
         dgv(POS_DATAGRID.INS, i).ReadOnly = True

                '*********************************************
                'PARA PONER EL SUBRAYADO PUNTEADO DE CLAVE MATERIA
                If ((dgv(POS_DATAGRID.CVE_GPO_MOSTRAR, i).Style.BackColor <> color_marcado AndAlso dgv(POS_DATAGRID.CVE_GPO_MOSTRAR, i).ReadOnly = False)) Then _
         dgv(POS_DATAGRID.CVE_GPO_MOSTRAR, i).ReadOnly = True

                'PARA PONER EL SUBRAYADO PUNTEADO DE PROFESOR
                If ((dgv(POS_DATAGRID.PROF, i).Style.BackColor <> color_marcado AndAlso dgv(POS_DATAGRID.PROF, i).ReadOnly = False)) Then _
         dgv(POS_DATAGRID.PROF, i).ReadOnly = True

                'PARA PONER EL SUBRAYADO PUNTEADO DE DIAS
                If ((dgv(POS_DATAGRID.DIAS, i).Style.BackColor <> color_marcado AndAlso dgv(POS_DATAGRID.DIAS, i).ReadOnly = False)) Then _
         dgv(POS_DATAGRID.DIAS, i).ReadOnly = True

                'PARA PONER EL SUBRAYADO PUNTEADO DE HORARIOS
                If ((dgv(POS_DATAGRID.HOR, i).Style.BackColor <> color_marcado AndAlso dgv(POS_DATAGRID.HOR, i).ReadOnly = False)) Then _
         dgv(POS_DATAGRID.HOR, i).ReadOnly = True

                'PARA PONER EL SUBRAYADO PUNTEADO DE SALON
                If ((dgv(POS_DATAGRID.SALON, i).Style.BackColor <> color_marcado AndAlso dgv(POS_DATAGRID.SALON, i).ReadOnly = False)) Then _
         dgv(POS_DATAGRID.SALON, i).ReadOnly = True


            Next

        Catch ex As Exception
            Me.MessageBoxx("Indice Fuera de Rango", "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

#Region " BLOQUE   N E W  FMATERIA "

    Private Sub FMateriaInscribirxMaterias_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
        If e.KeyChar = Chr(Keys.Escape) Then
            ' Escape closes as Cancel, leaving bandera_inscribio False so the caller sees that
            ' nothing was enrolled.
            Me.DialogResult = Windows.Forms.DialogResult.Cancel
            Me.Close()
        End If
    End Sub
#Region " MODIFICA EL FORMATO DE LA HORA "
    ''' <summary>
    ''' Marks row i full when inscritos (INS) reaches capacidad (CAP) or capacity is 0. Full
    ''' means grey, unchecked, unselected and read-only, and DBNull in either cell counts as 0.
    ''' Example: 30 of 30 or 31 of 30 is full, 29 of 30 is not, and 0 of 0 is full. It also turns
    ''' "." into ":" in horario, e.g. "7.00-9.00" into "7:00-9:00", so HOR must hold non-null
    ''' text.
    ''' </summary>
    Private Sub Actualiza_Color_Saturado_y_Formato_Horario(ByVal i As Integer, ByRef dgv As DataGridView)
        Dim horario As String = ""
        horario = dgv.Rows(i).Cells(POS_DATAGRID.HOR).Value
        horario = horario.Replace(".", ":")
        dgv.Rows(i).Cells(POS_DATAGRID.HOR).Value = horario
        Dim INS As Short = 0
        Dim CAP As Short = 0
        ' A cell holding DBNull leaves its count at 0. Any other value is converted to Short.
        If Not dgv.Rows(i).Cells(POS_DATAGRID.INS).Value Is System.DBNull.Value Then INS = dgv.Rows(i).Cells(POS_DATAGRID.INS).Value
        If Not dgv.Rows(i).Cells(POS_DATAGRID.CAP).Value Is System.DBNull.Value Then CAP = dgv.Rows(i).Cells(POS_DATAGRID.CAP).Value

        If INS >= CAP OrElse CAP = 0 Then
            dgv.Rows(i).Cells(POS_DATAGRID.INS).Style.BackColor = color_saturado
            dgv.Rows(i).Cells(POS_DATAGRID.INS_COM).Style.BackColor = color_saturado
            dgv.Rows(i).Cells(POS_DATAGRID.MARCAR).Style.BackColor = color_saturado
            dgv.Rows(i).DefaultCellStyle.BackColor = color_saturado
            If dgv.Rows(i).Cells(POS_DATAGRID.MARCAR).Value = 1 Then
                dgv.Rows(i).Cells(POS_DATAGRID.MARCAR).Value = 0
            End If

            dgv.Rows(i).Selected = False
            dgv.Rows(i).ReadOnly = True
        End If
        ' Apart from the full test, any row whose check cell has neither color_marcado nor
        ' color_desmarcado, a red one for example, is locked here too.
        If Not dgv.Rows(i).Cells(POS_DATAGRID.MARCAR).Style.BackColor = color_marcado AndAlso _
                Not dgv.Rows(i).Cells(POS_DATAGRID.MARCAR).Style.BackColor = MCompartido.color_desmarcado Then
            dgv.Rows(i).ReadOnly = True
        End If
    End Sub
#End Region


    ''' <summary>
    ''' With fewer than 16 rows, the grid is shrunk to the sum of the row heights plus
    ''' RowHeadersWidth. The form is then resized to fit the grid, and Panel1 is moved below it.
    ''' Example: 5 rows of 22 and RowHeadersWidth 41 give a grid 151 high and a form 411 high.
    ''' </summary>
    Private Sub RecortaFormulario(ByRef dgv As DataGridView)
        Dim total_rows As Integer = dgv.Rows.Count
        If total_rows < 16 Then
            Dim tamaño_de_renglones As Integer = 0
            For Each row As DataGridViewRow In dgv.Rows
                tamaño_de_renglones += row.Height
                alto_extra = row.Height
            Next
            tamaño_de_renglones += dgv.RowHeadersWidth
            dgv.Size = New System.Drawing.Size(dgv.Size.Width, tamaño_de_renglones)
            bandera_recorte = True
            ' Changing the offset can raise Scroll. With bandera_recorte set just for this step,
            ' each such event adds alto_extra to the grid height.
            dgv.HorizontalScrollingOffset += 1
            bandera_recorte = False
            Me.Size = New System.Drawing.Size(Me.Size.Width, dgv.Size.Height + 260)
            ' The panel sits 8 pixels below the grid's bottom edge.
            Me.Panel1.Location = New Point(Me.Panel1.Location.X, dgv.Location.Y + dgv.Size.Height + 8)

        End If
    End Sub

#Region " FUNCION que nos indica si el FORMULARIO se muestra como DIALOGO "

    ''' <summary>
    ''' Shows the form modally and returns True only when both subjects were enrolled. Through its
    ''' ByRef arguments it returns the final state and the two chosen group keys, which stay "" on
    ''' cancel.
    ''' </summary>
    Public Function Muestra_Dialogo_Inscribir(ByVal formp As System.Windows.Forms.Form, ByRef puntero As Cursor, _
                                              ByRef edo_materia1 As Compartida.ForAll.EDOMATERIAS, ByRef clave_grupo1 As String, ByRef clave_grupo2 As String) As Boolean
        'Regresa en clave_grupo1 y grupo 2
        'la materia y el grupo que se va a inscribir
        'En edomaterias se regresa el estado en el que quedo procesando la materia
        Me.Cursor = puntero
        ' ShowDialog blocks until the form closes, so the fields read below hold their final
        ' values.
        Me.ShowDialog(formp)
        edo_materia1 = edo_materia
        ' The parameters share names with the fields, so Me. is needed to read the fields.
        clave_grupo1 = Me.clave_grupo1
        clave_grupo2 = Me.clave_grupo2
        Return bandera_inscribio
    End Function

#End Region


    Private Sub FMateriaInscribirxMaterias_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        ' Restores the arrow once the form is on screen, replacing the cursor the caller passed
        ' in.
        Me.Cursor = Cursors.Arrow

    End Sub

    ''' <summary>
    ''' The cancel and enrol buttons swap their background image on press and release to show a
    ''' pressed state.
    ''' </summary>
    Private Sub b_cancelar_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles b_cancelar.MouseDown
        b_cancelar.BackgroundImage = My.Resources.Cancelar_Down
        b_cancelar.ForeColor = Color.White
        b_cancelar.Refresh()
    End Sub

    Private Sub b_cancelar_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles b_cancelar.MouseUp
        b_cancelar.BackgroundImage = My.Resources.Cancelar_Up
        b_cancelar.ForeColor = Color.White
        b_cancelar.Refresh()
    End Sub

    Private Sub b_inscribir_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles b_inscribir.MouseDown
        b_inscribir.BackgroundImage = My.Resources.Inscribir_Down
        b_inscribir.ForeColor = Color.White
        b_inscribir.Refresh()
    End Sub

    Private Sub b_inscribir_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles b_inscribir.MouseUp
        b_inscribir.BackgroundImage = My.Resources.Inscribir_Up
        b_inscribir.ForeColor = Color.White
        b_inscribir.Refresh()
    End Sub

#Region " FUNCION que me indica si el usuario inscribe MAS de 1 TALLER con el mismo PROFESOR "
    ''' <summary>
    ''' Returns True when the workshop may be enrolled with this teacher. With no earlier workshop
    ''' rows it returns True. For carrera "020" it compares only the first row's rpe, trimmed: a
    ''' different teacher is allowed, and the same one falls through to the closing warning with
    ''' that name. For "003" a match in any row blocks, and the warning lists every teacher. Any
    ''' other carrera with rows reaches the closing warning with an empty name and returns False.
    ''' </summary>
    Private Function CASO_Inscripcion_TallerxRPE_Diferente(ByVal rpe_profesor As String, ByVal dt_datos_talleres As DataTable, ByVal carrera As String)
        'Variables
        Dim profesor As String = ""
        'Primero verificamos que TALLERES INSCRITOS en la tabla de 'dt_datos_talleres' 
        'Tenga DATOS DE TALLERES aprobados y en esot campos tenga , PROFESOR, MATERIA Y CALIFICACION
        If Not dt_datos_talleres Is Nothing AndAlso dt_datos_talleres.Rows.Count > 0 Then
            '*******************************************************************
            'Comparamos el rpe_profesor en caso de ser solo uno '020 informatica'
            '*******************************************************************
            If carrera = "020" Then
                If CType(dt_datos_talleres.Rows(0).Item("rpe_profesor"), String).Trim <> rpe_profesor.Trim Then
                    Return True

                Else

                    profesor = dt_datos_talleres.Rows(0).Item("profesor")

                End If
            ElseIf carrera = "003" Then ' Computacion 2 talleres
                Dim hubo_profesor_que_impartio_en_ultimas2_oportunidades As Boolean = False

                '*********************************************
                'Comparamos el rpe_profesor en caso de ser 2 talleres
                '*********************************************
                For c As Short = 0 To dt_datos_talleres.Rows.Count - 1
                    ' Both sides are trimmed, so "123 " and "123" count as the same teacher.
                    If CType(dt_datos_talleres.Rows(c).Item("rpe_profesor"), String).Trim = rpe_profesor.Trim Then
                        hubo_profesor_que_impartio_en_ultimas2_oportunidades = True
                    End If
                    If profesor = "" Then
                        profesor = dt_datos_talleres.Rows(c).Item("profesor")
                    Else
                        profesor += vbCrLf & CStr(dt_datos_talleres.Rows(c).Item("profesor"))
                    End If

                Next
                If hubo_profesor_que_impartio_en_ultimas2_oportunidades Then
                    Me.MessageBoxx("NO es posible Inscribir TALLER, con el profesor que lo llevó en las 2 oportunidades anteriores." + vbCrLf _
                           + vbCrLf + profesor, "AVISO", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Return False
                Else
                    Return True
                End If

            End If
        Else
            Return True
        End If
        ' Shared closing warning, reached by the "020" same-teacher case and by careers other than
        ' "020" and "003".
        Me.MessageBoxx("NO es posible Inscribir TALLER, con el profesor que la llevó la oportunidad anterior." + vbCrLf _
                + vbCrLf + profesor, "AVISO", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        Return False

    End Function
#End Region


#Region " FUNCION para verificar si la materia que se va a inscribir es TALLER "
    ''' <summary>
    ''' Linear scan of the workshop table. Nothing, an empty table, or an exception such as a
    ''' missing column returns False, and the exception text is shown first.
    ''' </summary>
    Private Function Busca_Materia_Taller(ByVal clave_materia As String, _
                                          ByVal DT_talleres As DataTable) As Boolean
        Try
            If Not DT_talleres Is Nothing AndAlso DT_talleres.Rows.Count > 0 Then
                For t As Short = 0 To DT_talleres.Rows.Count - 1
                    If clave_materia = DT_talleres.Rows(t).Item("clave_materia") Then
                        Return True
                    End If
                Next
            End If
        Catch ex As Exception
            Me.MessageBoxx(ex.ToString(), "", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        Return False
    End Function

#End Region

    Private Sub FMateriaInscribirxMaterias_LocationChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.LocationChanged
    End Sub


#Region " FUNCION que REVALIDA la existencia de  CUPOS en los grupos de la MATERIA "
    ''' <summary>
    ''' Runs after a refused insert. It re-reads counts, locks the count cells of grey rows and
    ''' repeats the waiting-list check. It uses the es_comun field with the ds_comunes passed in,
    ''' and does not redo the clash marking.
    ''' </summary>
    Private Function Validar_Cupos_Again(ByVal clave_materia As String, ByRef dgv As DataGridView, ByVal ds_comunes As DataSet) As Boolean
        '##############################################################
        'Buscar si existen grupos LLENOS LLENOS&INSCRITOS=CAPACIDAD 
        '##############################################################
        If Actualiza_Grupos_Saturados(clave_materia, es_comun, ds_comunes, plan, clave_carrera, generacion, dgv) = False Then
            Me.MessageBoxx("Ocurrio un error al buscar las inscripciones", "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        Else

            Poner_SoloLectura_Saturados(dgv)
            Validar_Lista_Espera(plan, clave_carrera, generacion, dgv)
            Return True
        End If
    End Function


#End Region

    ''' <summary>
    ''' Returns the nombre of the first row whose clave_materia matches, or "" when DT_Materias is
    ''' Nothing, empty or has no match.
    ''' </summary>
    Private Function Regresa_NombreMateria(ByVal clave_materia As String, ByVal DT_Materias As DataTable) As String
        If Not DT_Materias Is Nothing AndAlso DT_Materias.Rows.Count > 0 Then
            For i As Short = 0 To DT_Materias.Rows.Count - 1
                If clave_materia = DT_Materias.Rows(i).Item("clave_materia") Then
                    Return DT_Materias.Rows(i).Item("nombre")

                End If
            Next
        End If
        Return ""
    End Function

    Private Sub dgv_confirmar_CellContentClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgv_confirmar.CellContentClick
        ' Clicks made before loading finishes are ignored, so colours set during loading are not
        ' changed by the user.
        If Not bandera_iniciar_validaciones Then Exit Sub
        ' A header click has RowIndex -1, so dgrow stays Nothing and both branches below test the
        ' index first.
        Dim dgrow As DataGridViewRow = If(e.RowIndex = -1, Nothing, CType(sender, DataGridView).Rows(e.RowIndex))
        If Not e.RowIndex = -1 AndAlso e.ColumnIndex = POS_DATAGRID.MARCAR Then
            ' After CommitEdit, a checked cell holds 1. Checking marks the clicked group orange
            ' and unmarks the other editable groups. It then copies the row into the grid-1 fields
            ' by their POS_DATAGRID position.
            If dgrow.Cells(e.ColumnIndex).ReadOnly = False AndAlso dgrow.Cells(e.ColumnIndex).Value = 1 Then
                For i As Short = 0 To 1
                    'PASARLO AL RENGLON COMPLETO
                    dgrow.DefaultCellStyle.BackColor = color_marcado
                    dgrow.Cells(POS_DATAGRID.MARCAR).Style.BackColor = color_marcado
                    dgrow.Selected = False
                    CType(sender, DataGridView).ClearSelection()
                    'DESMARCAMOS LOS QUE SEAN DISTINTOS'        
                    Desmarca_Renglones_diferente_clave(dgrow.Cells(POS_DATAGRID.CVE_GPO_MOSTRAR).Value, CType(sender, DataGridView))
                    'Marcamos la mateira que se hizo click
                    MarcaDesmarca_RenglonesxClave(dgrow.Cells(POS_DATAGRID.CVE_GPO_MOSTRAR).Value, color_marcado, CType(sender, DataGridView))
                Next

                '################
                Me.hora_inicio_inscribir1 = dgrow.Cells(POS_DATAGRID.HINI).Value
                Me.hora_final_inscribir1 = dgrow.Cells(POS_DATAGRID.HFIN).Value
                Me.dias_inscribir1 = dgrow.Cells(POS_DATAGRID.DIAS).Value
                Me.clave_grupo1 = dgrow.Cells(POS_DATAGRID.CVE_GPO).Value
                ' CAP holds the capacity chosen in Inserta_Renglones_DataTablexCodigo, so it is
                ' what the insert receives as the group's quota.
                Me.cupo1 = CInt(dgrow.Cells(POS_DATAGRID.CAP).Value)
                Me.clave_carrera_materia_inscrita1 = dgrow.Cells(POS_DATAGRID.CVE_CAR).Value
                Me.rpe_profesor1 = dgrow.Cells(POS_DATAGRID.RPE).Value
                clave_paquete = dgrow.Cells(POS_DATAGRID.CVE_PAQUETE).Value
                'Guardamos la informacion para la insercion en la BD de los tiempos de cada materia al momento de 
                '       inscibirlas
                vigencia_i1 = dgrow.Cells(POS_DATAGRID.VIGENCIA_I).Value
                vigencia_f1 = dgrow.Cells(POS_DATAGRID.VIGENCIA_F).Value
                ' MODULAR must read as "True", "False" or a number for CBool.
                modular1 = CBool(CStr(dgrow.Cells(POS_DATAGRID.MODULAR).Value))
            Else

                ' Only an editable check box clears the chosen group. A click on a locked one just
                ' clears the selection.
                If dgrow.Cells(e.ColumnIndex).ReadOnly = False Then
                    Me.hora_inicio_inscribir1 = ""
                    Me.hora_final_inscribir1 = ""
                    Me.dias_inscribir1 = ""
                    Me.clave_grupo1 = ""
                    ' cupo1 returns to the value the constructor gives it, as when nothing is
                    ' chosen.
                    Me.cupo1 = CUPOS.NO_EXISTEN_CUPOS
                    Me.clave_carrera_materia_inscrita1 = ""
                    Me.rpe_profesor1 = ""
                    clave_paquete = ""
                    For i As Short = 0 To 1
                        dgrow.DefaultCellStyle.BackColor = MCompartido.color_desmarcado
                        dgrow.Cells(POS_DATAGRID.MARCAR).Style.BackColor = MCompartido.color_desmarcado
                        ' The cell becomes Nothing here, and MarcaDesmarca_RenglonesxClave then
                        ' sets every row of the same group key to 0.
                        dgrow.Cells(POS_DATAGRID.MARCAR).Value = Nothing
                        dgrow.Selected = False
                        CType(sender, DataGridView).ClearSelection()
                        'PASARLO AL DESMARCADO 
                        MarcaDesmarca_RenglonesxClave(dgrow.Cells(POS_DATAGRID.CVE_GPO_MOSTRAR).Value, MCompartido.color_desmarcado, CType(sender, DataGridView))
                    Next
                Else
                    CType(sender, DataGridView).ClearSelection()
                End If
            End If
        ElseIf Not e.RowIndex = -1 AndAlso dgrow.ReadOnly = True Then
            CType(sender, DataGridView).ClearSelection()
        End If
    End Sub

    ''' <summary>
    ''' Same logic as the first grid's handler, but it stores the chosen group in the fields ending
    ''' in 2.
    ''' </summary>
    Private Sub dgv_confirmar2_CellContentClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgv_confirmar2.CellContentClick
        If Not bandera_iniciar_validaciones Then Exit Sub
        Dim dgrow As DataGridViewRow = If(e.RowIndex = -1, Nothing, CType(sender, DataGridView).Rows(e.RowIndex))
        If Not e.RowIndex = -1 AndAlso e.ColumnIndex = POS_DATAGRID.MARCAR Then
            If dgrow.Cells(e.ColumnIndex).ReadOnly = False AndAlso dgrow.Cells(e.ColumnIndex).Value = 1 Then
                For i As Short = 0 To 1
                    'PASARLO AL RENGLON COMPLETO
                    dgrow.DefaultCellStyle.BackColor = color_marcado
                    dgrow.Cells(POS_DATAGRID.MARCAR).Style.BackColor = color_marcado
                    dgrow.Selected = False
                    CType(sender, DataGridView).ClearSelection()
                    'DESMARCAMOS LOS QUE SEAN DISTINTOS'        
                    Desmarca_Renglones_diferente_clave(dgrow.Cells(POS_DATAGRID.CVE_GPO_MOSTRAR).Value, CType(sender, DataGridView))
                    'Marcamos la mateira que se hizo click
                    MarcaDesmarca_RenglonesxClave(dgrow.Cells(POS_DATAGRID.CVE_GPO_MOSTRAR).Value, color_marcado, CType(sender, DataGridView))
                Next

                '################
                Me.hora_inicio_inscribir2 = dgrow.Cells(POS_DATAGRID.HINI).Value
                Me.hora_final_inscribir2 = dgrow.Cells(POS_DATAGRID.HFIN).Value
                Me.dias_inscribir2 = dgrow.Cells(POS_DATAGRID.DIAS).Value
                Me.clave_grupo2 = dgrow.Cells(POS_DATAGRID.CVE_GPO).Value
                'vigencias y modular
                vigencia_i2 = dgrow.Cells(POS_DATAGRID.VIGENCIA_I).Value
                vigencia_f2 = dgrow.Cells(POS_DATAGRID.VIGENCIA_F).Value
                ' As for the first grid, MODULAR must hold text that CBool accepts.
                modular2 = CBool(CStr(dgrow.Cells(POS_DATAGRID.MODULAR).Value))

                Me.cupo2 = CInt(dgrow.Cells(POS_DATAGRID.CAP).Value)
                Me.clave_carrera_materia_inscrita2 = dgrow.Cells(POS_DATAGRID.CVE_CAR).Value
                Me.rpe_profesor2 = dgrow.Cells(POS_DATAGRID.RPE).Value
                clave_paquete = dgrow.Cells(POS_DATAGRID.CVE_PAQUETE).Value

            Else

                If dgrow.Cells(e.ColumnIndex).ReadOnly = False Then
                    Me.hora_inicio_inscribir2 = ""
                    Me.hora_final_inscribir2 = ""
                    Me.dias_inscribir2 = ""
                    Me.clave_grupo2 = ""
                    Me.cupo2 = CUPOS.NO_EXISTEN_CUPOS
                    Me.clave_carrera_materia_inscrita2 = ""
                    Me.rpe_profesor2 = ""
                    clave_paquete = ""
                    For i As Short = 0 To 1
                        dgrow.DefaultCellStyle.BackColor = MCompartido.color_desmarcado
                        dgrow.Cells(POS_DATAGRID.MARCAR).Style.BackColor = MCompartido.color_desmarcado
                        dgrow.Cells(POS_DATAGRID.MARCAR).Value = Nothing
                        dgrow.Selected = False
                        CType(sender, DataGridView).ClearSelection()
                        'PASARLO AL DESMARCADO 
                        MarcaDesmarca_RenglonesxClave(dgrow.Cells(POS_DATAGRID.CVE_GPO_MOSTRAR).Value, MCompartido.color_desmarcado, CType(sender, DataGridView))
                    Next

                Else
                    CType(sender, DataGridView).ClearSelection()
                End If
            End If
        ElseIf Not e.RowIndex = -1 AndAlso dgrow.ReadOnly = True Then
            CType(sender, DataGridView).ClearSelection()
        End If
    End Sub

    ''' <summary>
    ''' Loads one subject into one grid. It queries groups, workshops, the last workshop and
    ''' capacity data, reads the student's enrolment, and builds and binds the grid table. Then, in
    ''' this order, it marks full groups, marks clashes, locks cells, enables clicks and checks the
    ''' waiting list. The result is False on any error or when there are no groups, and True
    ''' otherwise.
    ''' </summary>
    Public Function ParaCargar(ByVal clave_materia As String, ByRef DT_gruposxmateria As DataTable, ByRef DT_talleres As DataTable, ByRef obj_cupos As Short, ByRef DT_gridview As DataTable, ByRef dgv As DataGridView, ByRef hubo_error As Boolean, ByRef DT_inscripciones As DataTable, ByRef lab As Label, ByRef lab_materia_1 As Label, ByRef lab_materia_2 As Label)
        Dim DT_cupoxMateria As DataTable = Nothing
        Dim ds_complementaGrupos As DataSet = Nothing

        Dim obj_compartida As New Compartida.ForAll
        ' Opens the query on a new connection from settings, not on sqlconexion.
        ds_complementaGrupos = obj_compartida.Consulta_Grupos_Inscripcion_BD(clave_materia, cicloEscolarInscribir, hubo_error, clave_carrera, comun, Me.nivel_preinscrita, "", clave_unica, plan, Me.generacion, "", New SqlConnection(My.Settings.escolarConnectionString))



        ' When the DataSet is not Nothing it must hold at least six tables, since Tables(5) is
        ' read. If it is Nothing, the ByRef tables and obj_cupos keep the values they came in
        ' with.
        If Not ds_complementaGrupos Is Nothing Then
            'Asignamos el contenido del dataset de los grupos a los datatables
            'Si existe al menos un grupo, regresa el datatable lleno
            If Not ds_complementaGrupos.Tables(0) Is Nothing AndAlso ds_complementaGrupos.Tables(0).Rows.Count > 0 Then
                DT_gruposxmateria = ds_complementaGrupos.Tables(0)
            Else
                DT_gruposxmateria = Nothing
            End If
            If Not ds_complementaGrupos.Tables(1) Is Nothing AndAlso ds_complementaGrupos.Tables(1).Rows.Count > 0 Then
                DT_talleres = ds_complementaGrupos.Tables(1)
            Else
                DT_talleres = Nothing
            End If

            If Not ds_complementaGrupos.Tables(2) Is Nothing AndAlso ds_complementaGrupos.Tables(2).Rows.Count > 0 Then
                DT_ultimo_taller_inscrito = ds_complementaGrupos.Tables(2)
            Else
                DT_ultimo_taller_inscrito = Nothing
            End If
            ' The capacity mode is NO_EXISTEN_CUPOS only when Tables(3) has rows and its first
            ' cupo_total_activo equals that value. In every other case it is CUPO_TOTAL_ACTIVO.
            If Not ds_complementaGrupos.Tables(3) Is Nothing AndAlso ds_complementaGrupos.Tables(3).Rows.Count > 0 AndAlso _
                ds_complementaGrupos.Tables(3).Rows(0).Item("cupo_total_activo") = CUPOS.NO_EXISTEN_CUPOS Then
                obj_cupos = CUPOS.NO_EXISTEN_CUPOS
            Else
                obj_cupos = CUPOS.CUPO_TOTAL_ACTIVO
            End If
            If Not ds_complementaGrupos.Tables(5) Is Nothing AndAlso ds_complementaGrupos.Tables(5).Rows.Count > 0 Then
                DT_cupoxMateria = ds_complementaGrupos.Tables(5)
            Else
                DT_cupoxMateria = Nothing
            End If
        End If
        If hubo_error Then
            Me.MessageBoxx("NO existen grupos", "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error)
            ' Closing here also ends Load, since Load closes on this False result as well.
            Me.Close()
            Return False
        Else
            'Busqueda de las inscripciones
            DT_inscripciones = obj_compartida.Consulta_InscripcionesxClaveUnica_BD(clave_unica, cicloEscolarInscribir, hubo_error, "", plan, clave_carrera, generacion, My.Settings.escolarConnectionString)
            If hubo_error Then
                Me.MessageBoxx("Ocurrió un error al consultar su inscripción", "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Me.Close()
                Return False
            End If
            If Not DT_gruposxmateria Is Nothing AndAlso DT_gruposxmateria.Rows.Count > 0 Then
                Dim lista_materias_ingles As New ArrayList
                Dim encontro As Boolean = False
                ' The returned list is passed on to each row so the grid can append extra text to
                ' the teacher name.
                lista_materias_ingles = obj_compartida.Regresa_Materias_Ingles(DT_gruposxmateria, lista_materias_ingles)
                'Creamos los objetos para el Grid Confirmar y Los datatables para la inscripcion
                DT_gridview = Crea_Columnas_DataTablexCodigo()
                ' The table is bound before the check-box column is added, so "Marcado" sits
                ' beside the bound columns, and Oculta_Columnas_DataGridView can then show it by
                ' name.
                dgv.DataSource = DT_gridview
                Inserta_Columna_CheckBox_DataGridView("Marcado", dgv)
                Oculta_Columnas_DataGridView(True, dgv)
                Dim inicializar As Boolean = True
                ' Reset for each subject, so the first grid's common-subject result does not carry
                ' into the second.
                ds_comunes = Nothing
                es_comun = False
                For Each renglon As DataRow In DT_gruposxmateria.Rows
                    ' Only the first group's subject key is used for the common-capacity query.
                    ' es_comun becomes True when the result has any table.
                    If inicializar Then
                        'Buscaremos las capacidades en el dataset de materias comunes
                        Me.ds_comunes = obj_compartida.Busca_Capacidades_Materia_comun_BD(renglon.Item("clave_materia"), cicloEscolarInscribir, hubo_error, clave_carrera, plan, sqlconexion.ConnectionString, "")
                        If Not ds_comunes Is Nothing AndAlso ds_comunes.Tables.Count > 0 Then
                            es_comun = True
                        End If
                        inicializar = False
                    End If
                    ' RegresaCupoxMateria is evaluated for every group row against the per-subject
                    ' capacity table, with encontro passed alongside it.
                    Inserta_Renglones_DataTablexCodigo(renglon, DT_gridview, es_comun, _
                               lab, lab_materia_1, lab_materia_2, CType(obj_cupos, CUPOS), DT_talleres, lista_materias_ingles, obj_compartida.RegresaCupoxMateria(DT_cupoxMateria, renglon, encontro), encontro, obj_compartida)

                Next
                ' Saturation runs first because the clash marking skips grey rows.
                ' Poner_SoloLectura_Campos then reads the final colours, and only after that are
                ' clicks enabled.
                If Actualiza_Grupos_Saturados(clave_materia, es_comun, ds_comunes, plan, clave_carrera, generacion, dgv) = False Then
                    Me.MessageBoxx("Ocurrio un error al buscar las inscripciones", "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Return False
                Else
                    Actualiza_Grupos_Empalmados(clave_materia, obj_edo_inscripcion_insertado, dgv)
                    Poner_SoloLectura_Campos(dgv)
                    'Bandera que le indica que ya se debe iniciar las validaciones en el clic
                    bandera_iniciar_validaciones = True
                End If
                ' Runs after the cells are locked, so the count of read-only rows is final when
                ' the waiting list is checked.
                Validar_Lista_Espera(plan, clave_carrera, generacion, dgv)

            Else
                Me.MessageBoxx("NO existen grupos para realizar la INSCRIPCIÓN", "AVISO", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return False
            End If
        End If
        Return True


    End Function

    Public Sub New(ByVal cve_unica As String, ByVal cves_materias As Collection, ByVal SqlConnection1 As System.Data.SqlClient.SqlConnection, _
                   ByVal cicloEscolarInscribir As Calcular_Ciclo_Periodo.CicloEscolar, ByVal cve_carrera As String, ByVal tipo_mod As Integer, ByVal nombre_materia_revalidada1 As String, _
                   ByVal comun1 As Short, ByVal nivel_preinscrita1 As Short, ByVal obj_edo_inscripcion_insertado1 As Compartida.ForAll.EDO_INSCRIPCION, ByVal clave_materia_revalidada1 As String, ByVal tipo_alumno1 As String, ByVal plan1 As Short, ByVal cadena As String, _
                   ByVal usuario As String, ByVal grado As String, ByVal nivel_materia As Short, ByVal generacion1 As Short, ByVal list_mat_revalidadas_encontrada_electiva As ArrayList, ByVal idTipoElectiva As Short)

        ' Llamada necesaria por el Diseñador.
        InitializeComponent()

        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().

        Me.cicloEscolarInscribir = cicloEscolarInscribir
        clave_unica = cve_unica
        Me.clave_carrera = cve_carrera
        ' Empty groups and NO_EXISTEN_CUPOS mean nothing is chosen. They are also what
        ' Muestra_Dialogo_Inscribir returns on cancel.
        cupo1 = CUPOS.NO_EXISTEN_CUPOS
        clave_grupo1 = ""
        cupo2 = CUPOS.NO_EXISTEN_CUPOS
        clave_grupo2 = ""
        comun = comun1
        Me.nivel_preinscrita = nivel_preinscrita1
        Me.plan = plan1

        tipo_modalidad = tipo_mod
        ' The setting is assigned before sqlconexion is built from escolarConnectionString on the
        ' next line.
        My.Settings.ChangeConnectionString = cadena
        sqlconexion = New SqlClient.SqlConnection(My.Settings.escolarConnectionString)
        ' The revalidated name is kept only for the two modalities below. Otherwise it stays "", which
        ' hides lab and the second label of each grid.
        If tipo_mod = Compartida.ForAll.TIPO_MODALIDAD_PRE.MATERIA_ELECTIVA_OPTATIVA OrElse tipo_mod = Compartida.ForAll.TIPO_MODALIDAD_PRE.MATERIA_NO_PROGRAMADA_CON_CLAVE Then
            Me.nombre_materia_revalidada = nombre_materia_revalidada1
        Else
            nombre_materia_revalidada = ""
        End If
        ' Collection indexes start at 1, so this is the first key passed in.
        Me.clave_materia = cves_materias.Item(1)
        Me.obj_edo_inscripcion_insertado = obj_edo_inscripcion_insertado1

        Me.tipo_alumno = tipo_alumno1
        Me.str_usuario = usuario
        Me.str_grado = grado
        Me.int_nivel_materia = nivel_materia
        Me.generacion = generacion1
        Me.list_mat_revalidadas_encontrada_electiva = list_mat_revalidadas_encontrada_electiva
        Me.idTipoElectiva = idTipoElectiva
        ' b_inscribir_Click has no Handles clause. Attaching it here wires it once per form
        ' instance.
        AddHandler b_inscribir.Click, AddressOf b_inscribir_Click
    End Sub
#End Region

#Region "FUNCION REGRESA EL INDICE EN EL QUE EMPEZARA A BUSCAR MAT REVALIDADAS ELEGIBLES"

    ''' <summary>
    ''' Returns the first index other than indice whose entry has CLaveRevalidada equal to
    ''' clave_materia. The scan always starts from 0. With no such entry it returns -1. Example:
    ''' with matches at 2 and 5, indice -1 gives 2, indice 2 gives 5, and indice 5 gives 2 again.
    ''' </summary>
    Private Function Regresa_Indice_Valido(ByVal list_mat_revalidadas_encontrada_electiva As ArrayList, ByVal clave_materia As String, ByVal indice As Short) As Short
        ' Compares CLaveRevalidada with the key. Load then uses Clave() of the entry found as the
        ' subject to load and enrol.
        For j As Short = 0 To list_mat_revalidadas_encontrada_electiva.Count - 1
            If Not indice = j Then
                If CType(list_mat_revalidadas_encontrada_electiva(j), Compartida.ForAll.MAT_REV_USADAA).CLaveRevalidada() = clave_materia Then

                    Return j
                End If
            End If
        Next
        Return -1
    End Function

#End Region

    ''' <summary>
    ''' Shows a standard MessageBox while a MessageBoxx object created with this form is alive.
    ''' Using disposes that object once the box is closed, and the button pressed is returned.
    ''' </summary>
    Private Function MessageBoxx(ByVal mensaje As String, Optional ByVal titulo As String = "", Optional ByVal botones As MessageBoxButtons = MessageBoxButtons.OK, Optional ByVal icono As MessageBoxIcon = MessageBoxIcon.Error) As DialogResult
        Using New MessageBoxx(Me)
            Return MessageBox.Show(mensaje, titulo, botones, icono)
        End Using
    End Function

End Class
