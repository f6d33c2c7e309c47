' Shows the groups offered for a preregistered subject in a grid, lets the student tick one, and
' enrolls or registers it. The host builds the form, then calls Muestra_Dialogo_Inscribir, which
' sets the English-service flag before ShowDialog runs Load. Load gets the groups from the
' database or from the InformacionDUI service and fills DT_gridview. It then colours rows as
' saturated or clashing with the stored enrolment, and may file a waiting-list entry. Row colours
' are the shared state that the click handler, the waiting-list check and InscribirMateria's
' callers read back.
Imports System.Data.SqlClient
Imports Compartida

Partial Public Class FMateriaInscribirxMateria

#Region "atributos"
    ''' <summary>
    ''' Both flags are set only by Muestra_Dialogo_Inscribir, before ShowDialog raises Load.
    ''' excepcionINGLES sends Load, the column layout and the row building down the InformacionDUI
    ''' path instead of the database path. noInsertarParaAutorizaciones makes InscribirMateria skip
    ''' the database write.
    ''' </summary>
    Private noInsertarParaAutorizaciones, excepcionINGLES As Boolean
    Private cicloescolarActual, cicloEscolarInscripcion As Calcular_Ciclo_Periodo.CicloEscolar
    ''' <summary>
    ''' These fields describe the currently ticked group. The click handler copies them from the
    ''' grid cells and InscribirMateria reads them. Unticking resets most of them, so they always
    ''' reflect the last tick rather than the row Busca_Renglones_DataGridView_Marcados finds.
    ''' </summary>
    Dim clave_unica, hora_inicio_inscribir, hora_final_inscribir As String, dias_inscribir, clave_materia As String
    Dim clave_carrera, clave_grupo As String, nombre_materia_revalidada As String
    ''' <summary>
    ''' alto_extra is the last grid row's height as measured by RecortaFormulario. The Scroll
    ''' handler adds it to the grid height only while bandera_recorte is True.
    ''' </summary>
    Dim clave_carrera_materia_inscrita As String, comun As Short, cupo As Long, alto_extra As Integer
    Dim sqlconexion As SqlConnection, rpe_profesor As String
    Dim nivel_preinscrita As Short
    Dim obj_cupos As CUPOS
    Dim obj_edo_inscripcion_insertado As ForAll.EDO_INSCRIPCION
    Dim clave_materia_revalidada As String
    Dim edo_materia As ForAll.EDOMATERIAS, plan As Short, vigencia_i, vigencia_f As String, modular As Boolean
    ''' <summary>
    ''' bandera_inscribio becomes True only when InscribirMateria reaches its end.
    ''' Muestra_Dialogo_Inscribir returns this flag to the host after the dialog closes.
    ''' </summary>
    Private bandera_inscribio As Boolean = False
    Private bandera_recorte As Boolean = False
    ''' <summary>
    ''' Load sets this to True only after the rows are built and coloured. Until then, content
    ''' clicks on the grid are ignored by dgv_confirmar_CellContentClick.
    ''' </summary>
    Private bandera_iniciar_validaciones As Boolean = False
    Dim DT_gridview, DTInscripciones, DT_gruposxmateria, DT_talleres, DT_ultimo_taller_inscrito As DataTable
    Dim tipo_modalidad As ForAll.TIPO_MODALIDAD_PRE, claves_materias As Microsoft.VisualBasic.Collection
    ''' <summary>
    ''' These colours act as row state, not just decoration. Validar_Lista_Espera,
    ''' EsSeleccionSaturada, Desmarca_Renglones_diferente_clave and Activa_Celdas_ReadOnly compare
    ''' BackColor against these fields, so giving two of them the same value would merge two states.
    ''' </summary>
    Dim colorInscrita As Color = Color.YellowGreen, colorMarcado As Color = Color.Orange, colorSaturado As Color = Color.LightGray, colorEmpalmado As Color = Color.Red, colorDesmarcado As Color = Color.White
#End Region


    Public Sub New(ByVal cve_unica As String, ByVal cves_materias As Microsoft.VisualBasic.Collection, _
               ByVal SqlConnection1 As SqlConnection, ByVal cve_carrera As String, ByVal tipo_mod As Integer, _
               ByVal nombre_materia_revalidada1 As String, ByVal comun1 As Short, _
               ByVal nivel_preinscrita1 As Short, ByVal obj_edo_inscripcion_insertado1 As ForAll.EDO_INSCRIPCION, _
               ByVal clave_materia_revalidada1 As String, ByVal tipo_alumno1 As String, ByVal plan1 As Short, _
               ByVal cadena As String, ByVal usuario As String, _
               ByVal grado As String, ByVal nivel_materia As Short, generacion1 As Short, _
               ByVal idTipoElectiva As Short, _
               ByVal facultad As String, _
               ByVal objINSCRIPCIONES_AUTORIZACIONES As ForAll.INSCRIPCIONES_AUTORIZACIONES, _
               ByVal claveGrupoInscritoAutorizaciones As String, _
               ByVal cicloEscolarActual As Calcular_Ciclo_Periodo.CicloEscolar, _
               ByVal cicloEscolarInscripcion As Calcular_Ciclo_Periodo.CicloEscolar, _
               ByVal obj_proceso_realizar As ForAll.PROCESO_REALIZAR, _
               ByVal id_logproceso As Short, ByVal id_logtramite As Short, _
               ByVal pruebaINGLES As Boolean, _
               ByVal list_materias1 As ArrayList, _
               ByVal DT_Ingles1 As DataTable)

        ' Llamada necesaria para el Diseñador de Windows Forms.
        InitializeComponent()
        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().
        clave_unica = cve_unica
        clave_carrera = cve_carrera
        cupo = 0
        clave_grupo = ""
        tipo_modalidad = tipo_mod
        comun = comun1
        nivel_preinscrita = nivel_preinscrita1
        plan = plan1
        ' The connection string is assigned to My.Settings before sqlconexion is created from
        ' My.Settings.escolarConnectionString on the next line. Load and InscribirMateria also
        ' build connections from that setting.
        My.Settings.ChangeConnectionString = cadena
        sqlconexion = New SqlConnection(My.Settings.escolarConnectionString)
        ' The revalidated subject name is kept only for the elective/optional and
        ' unscheduled-with-key modalities; otherwise it is empty. AgregarInformacionRevalidacion
        ' hides lab_materia2 and lbRevPor when it is empty.
        nombre_materia_revalidada = If({ForAll.TIPO_MODALIDAD_PRE.MATERIA_ELECTIVA_OPTATIVA, _
                                        ForAll.TIPO_MODALIDAD_PRE.MATERIA_NO_PROGRAMADA_CON_CLAVE}.Contains(CType(tipo_mod, ForAll.TIPO_MODALIDAD_PRE)), _
                                        nombre_materia_revalidada1, _
                                        "")
        claves_materias = cves_materias
        obj_edo_inscripcion_insertado = obj_edo_inscripcion_insertado1
        clave_materia_revalidada = clave_materia_revalidada1
        tipo_alumno = tipo_alumno1
        str_usuario = usuario
        str_grado = grado
        int_nivel_materia = nivel_materia
        generacion = generacion1
        Me.idTipoElectiva = idTipoElectiva
        DT_cupoxMateria = Nothing
        Me.facultad = facultad
        Me.inscripcionesAutorizaciones = objINSCRIPCIONES_AUTORIZACIONES
        Me.claveGrupoInscritoAutorizaciones = claveGrupoInscritoAutorizaciones
        Me.cicloescolarActual = cicloEscolarActual
        Me.cicloEscolarInscripcion = cicloEscolarInscripcion
        Me.obj_proceso_realizar = obj_proceso_realizar
        Me.id_logproceso = id_logproceso
        Me.id_logtramite = id_logtramite
        Me.pruebaINGLES = pruebaINGLES
        list_materias = list_materias1
        DT_Ingles = DT_Ingles1


        ' The calendar process for today's date and its matching log procedure are looked up once
        ' here. InscribirMateria passes them to Inserta_inscripcion_BD. The id_logtramite
        ' constructor argument is stored separately and is not the value used there.
        idTipoProceso = OBJ_COMPARTIDA.RetornaProcesoCalendarioActual(sqlconexion, Date.Today)
        idLogTramite = OBJ_COMPARTIDA.RetornaLogTramite(idTipoProceso)

        ' Chooses the button panel before the form is shown. Both panels' buttons end in
        ' InscribirMateria, so only the label text and the visible panel differ between modes.
        MostrarBotonesEnPantalla()
    End Sub

    Private Sub MostrarBotonesEnPantalla()

        ' NINGUNA means a plain enrolment: the Inscribir panel is shown. Any authorization mode
        ' shows the Registrar panel instead. Oculta_Columnas_DataGridView uses the same test to
        ' show the Solicitudes and Sobrecupo columns.
        If Me.inscripcionesAutorizaciones = ForAll.INSCRIPCIONES_AUTORIZACIONES.NINGUNA Then
            Label7.Text = "Marcar la Materia  y Presionar el botón Inscribir."
            Me.SplitContainer1.Panel1Collapsed = False
            Me.SplitContainer1.Panel2Collapsed = True
        Else
            Label7.Text = "Marcar la Materia  y Presionar el botón Registrar."
            Me.SplitContainer1.Panel1Collapsed = True
            Me.SplitContainer1.Panel2Collapsed = False
        End If

        SplitContainer1.Visible = True



    End Sub

    ''' <summary>
    ''' Runs once per key in claves_materias. Each pass gets the groups, loads the stored enrolment,
    ''' rebuilds DT_gridview and rebinds the grid, colours saturated and clashing rows, trims the
    ''' form and checks the waiting list. With several keys, the grid ends up showing only the last
    ''' subject. Any failure shows a message and closes the form, which then returns False from
    ''' Muestra_Dialogo_Inscribir.
    ''' </summary>
    Private Sub FMateriaInscribir_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim bandera_error As Boolean = False, mensaje_regreso As String = ""
        Me.TopMost = False

        bandera_iniciar_validaciones = False

        If Not claves_materias Is Nothing Then
            For Each clave_desde_coleccion As String In claves_materias
                ' The form-level clave_materia is overwritten on each pass.
                ' CargaInformacionOpcionesInscripcion, Validar_Lista_Espera and InscribirMateria
                ' all read this field rather than a parameter.
                clave_materia = clave_desde_coleccion
                Dim dataset_con_datos As DataSet = Nothing
                If Not Me.excepcionINGLES Then
                    dataset_con_datos = OBJ_COMPARTIDA.Consulta_Grupos_Inscripcion_BD(clave_desde_coleccion, Me.cicloEscolarInscripcion, bandera_error, clave_carrera, comun, nivel_preinscrita, mensaje_regreso, clave_unica, plan, generacion, "", New SqlConnection(My.Settings.escolarConnectionString))
                End If
                Dim gruposDisponiblesv3 As New List(Of InformacionDUI.ClassDUI.GRUPOSINGLES)
                Dim xRecorrido As Short
                xRecorrido = 0
                Dim errorDui As String = ""

                If dataset_con_datos IsNot Nothing OrElse Me.excepcionINGLES Then
                    If Me.excepcionINGLES Then
                        Dim outGRUPOSSINGLES As InformacionDUI.ClassDUI.info
                        Dim objClassDUI As New InformacionDUI.ClassDUI
                        Dim msgErrorIngles As String = ""
                        gruposDisponiblesv3 = objClassDUI.PruebaGruposDisponiblesV3(CInt(clave_unica), Me.facultad, outGRUPOSSINGLES, Me.pruebaINGLES, msgErrorIngles, Me.sqlconexion)

                        ' The listed service result codes, or any non-empty error text from the
                        ' call, are treated as failures. Each goes to registra_error with a
                        ' message for the user.
                        If outGRUPOSSINGLES.codigo = 102 OrElse outGRUPOSSINGLES.codigo = 101 OrElse outGRUPOSSINGLES.codigo = 109 OrElse outGRUPOSSINGLES.codigo = 105 OrElse outGRUPOSSINGLES.codigo = 104 OrElse outGRUPOSSINGLES.codigo = 103 OrElse outGRUPOSSINGLES.codigo = 107 OrElse msgErrorIngles <> "" Then
                            If msgErrorIngles <> "" Then
                                errorDui = "DUI reporta: Ocurrió un error al consultar Grupos..."
                            Else
                                errorDui = "DUI reporta: " & outGRUPOSSINGLES.mensaje
                            End If
                            GoTo registra_error
                        Else
                            If gruposDisponiblesv3.Count = 0 Then
                                errorDui = "DUI reporta: No hay grupos disponibles"
                                GoTo registra_error
                            Else
                                Dim rvgrupo As InformacionDUI.ClassDUI.GRUPOSINGLES
                                ' Only the first returned group is checked against the
                                ' preregistered subject. The remaining groups are trusted to
                                ' belong to the same subject.
                                rvgrupo = gruposDisponiblesv3(0)


                                ' AndAlso binds tighter than OrElse here, so either key may match
                                ' on its own. Example: clave_materia_revalidada is "" and
                                ' clave_materia is "123" while rvgrupo.clave is 123; the first
                                ' part is False and the second is True, so the groups are
                                ' accepted.
                                If Not clave_materia_revalidada Is Nothing AndAlso clave_materia_revalidada <> "" AndAlso CDbl(clave_materia_revalidada) = rvgrupo.clave OrElse Not clave_materia Is Nothing AndAlso clave_materia <> "" AndAlso CDbl(clave_materia) = rvgrupo.clave Then
                                    DT_gruposxmateria = Nothing
                                    DT_talleres = Nothing
                                    DT_ultimo_taller_inscrito = Nothing
                                    ' Clears the database-path tables so nothing from an earlier
                                    ' pass leaks into this English-mode pass. Cupos are fixed at
                                    ' TOTAL.
                                    obj_cupos = CUPOS.TOTAL
                                    DT_cupoxMateria = Nothing
                                Else
                                    errorDui = "DUI reporta: " & rvgrupo.materia & " , pero tienes preinscrito: " & OBJ_COMPARTIDA.Busca_Nombre_Materia2(clave_materia_revalidada, list_materias)
                                    GoTo registra_error
                                End If
                            End If

                        End If
                    Else
                        ' The dataset tables map by position: 0 groups, 1 workshops, 2 last
                        ' workshop enrolled, 3 capacity mode, 5 capacity per subject. A present
                        ' but empty table is stored as Nothing, so later code only tests for
                        ' Nothing.
                        If dataset_con_datos.Tables(0) IsNot Nothing AndAlso dataset_con_datos.Tables(0).Rows.Count > 0 Then
                            Me.DT_gruposxmateria = dataset_con_datos.Tables(0)
                        Else
                            Me.DT_gruposxmateria = Nothing
                        End If
                        If dataset_con_datos.Tables(1) IsNot Nothing AndAlso dataset_con_datos.Tables(1).Rows.Count > 0 Then
                            Me.DT_talleres = dataset_con_datos.Tables(1)
                        Else
                            Me.DT_talleres = Nothing
                        End If
                        If dataset_con_datos.Tables(2) IsNot Nothing AndAlso dataset_con_datos.Tables(2).Rows.Count > 0 Then
                            Me.DT_ultimo_taller_inscrito = dataset_con_datos.Tables(2)
                        Else
                            Me.DT_ultimo_taller_inscrito = Nothing
                        End If
                        ' The intermediate capacity mode is taken only when the first row of table
                        ' 3 has cupo_total_activo equal to CUPOS.INTERMEDIO. Any other case,
                        ' including an empty table, means TOTAL, which CalculaCapacidadGrupo reads
                        ' for workshops.
                        If dataset_con_datos.Tables(3) IsNot Nothing AndAlso dataset_con_datos.Tables(3).Rows.Count > 0 AndAlso dataset_con_datos.Tables(3).Rows(0).Item("cupo_total_activo") = CUPOS.INTERMEDIO Then
                            Me.obj_cupos = CUPOS.INTERMEDIO 'cupo intermedio
                        Else
                            Me.obj_cupos = CUPOS.TOTAL 'cupo total
                        End If
                        If dataset_con_datos.Tables(5) IsNot Nothing AndAlso dataset_con_datos.Tables(5).Rows.Count > 0 Then
                            Me.DT_cupoxMateria = dataset_con_datos.Tables(5)
                        Else
                            Me.DT_cupoxMateria = Nothing
                        End If
                    End If
                Else
                    ' Reached only outside English mode, when the query returned no dataset.
                    ' mensaje_regreso holds the query's own error text. The form is made fully
                    ' transparent before it closes.
                    MessageBox.Show(mensaje_regreso, "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Me.Opacity = 0
                    Me.Close()
                    Exit Sub
                End If

                If bandera_error Then
' Reached in two ways: by GoTo from the English checks, which set errorDui, or by falling through
' when the group query set bandera_error. The message chosen follows excepcionINGLES.
registra_error:
                    If Me.excepcionINGLES Then
                        MessageBox.Show(errorDui, "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Else

                        MessageBox.Show("NO existen grupos", "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    End If
                    Me.Opacity = 0
                    Me.Close()
                    Exit Sub
                End If

                ' The student's stored enrolment for the enrolment cycle is what
                ' ActualizarGruposEmpalmados compares each offered group against.
                Me.DTInscripciones = OBJ_COMPARTIDA.Consulta_InscripcionesxClaveUnica_BD(Me.clave_unica, Me.cicloEscolarInscripcion, bandera_error, mensaje_regreso, plan, clave_carrera, generacion, My.Settings.escolarConnectionString)
                If bandera_error Then
                    MessageBox.Show("Ocurrió un error al consultar su inscripción", "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Me.Opacity = 0
                    Me.Close()
                    Exit Sub
                End If

                If Me.excepcionINGLES Then
                    ' The English path builds the same grid columns as the database path. Each
                    ' service group is added through Inserta_Renglones_DataTablexCodigo_INGLES,
                    ' which overwrites xRecorrido with that group's day/hour count.
                    DT_gridview = MCompartido.Crea_Columnas_DataTablexCodigo()
                    Me.DGVConfirmar.DataSource = DT_gridview
                    MCompartido.Inserta_Columna_CheckBox_DataGridView("Marcado", Me.DGVConfirmar)
                    Oculta_Columnas_DataGridView(True, Me.excepcionINGLES)
                    For Each rowIngles As InformacionDUI.ClassDUI.GRUPOSINGLES In gruposDisponiblesv3
                        Inserta_Renglones_DataTablexCodigo_INGLES(rowIngles, Me.DT_gridview, mensaje_regreso, xRecorrido, clave_materia, clave_carrera)
                    Next
                ElseIf Not Me.DT_gruposxmateria Is Nothing AndAlso Me.DT_gruposxmateria.Rows.Count > 0 Then
                    Dim lista_materias_ingles As New ArrayList : Dim encontro As Boolean = False
                    ' lista_materias_ingles is filled from the group rows.
                    ' Inserta_Renglones_DataTablexCodigo uses it to append extra text to the
                    ' teacher column of the matching groups.
                    lista_materias_ingles = OBJ_COMPARTIDA.Regresa_Materias_Ingles(Me.DT_gruposxmateria, lista_materias_ingles)
                    'crea las columnas del dataGridView
                    DT_gridview = MCompartido.Crea_Columnas_DataTablexCodigo()
                    Me.DGVConfirmar.DataSource = DT_gridview
                    MCompartido.Inserta_Columna_CheckBox_DataGridView("Marcado", Me.DGVConfirmar)
                    Oculta_Columnas_DataGridView(True, Me.excepcionINGLES)
                    Dim band_busca_capacidades As Boolean = True
                    Dim xContadorSCapacidades As Short = 0
                    Me.ds_comunes = Nothing
                    Me.es_comun = False
                    For Each rowDT_gruposxmateria As DataRow In Me.DT_gruposxmateria.Rows
                        If band_busca_capacidades Then
                            Volver_Generar_Capacidades(rowDT_gruposxmateria.Item("clave_materia"), bandera_error, False)
                            band_busca_capacidades = False
                        End If
                        Me.Inserta_Renglones_DataTablexCodigo(rowDT_gruposxmateria, encontro, lista_materias_ingles, xContadorSCapacidades)
                    Next
                    ' xContadorSCapacidades counts rows actually added. Rows with capacity 0 are
                    ' dropped, so a subject whose groups all have 0 or null capacity closes the
                    ' form here.
                    If xContadorSCapacidades = 0 Then
                        MessageBox.Show("NO fueron encontrados grupos de la materia.", "AVISO", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        Me.Opacity = 0
                        Me.Close()
                        Exit Sub
                    End If
                Else
                    MessageBox.Show("NO existen grupos para realizar la INSCRIPCION", "AVISO", MessageBoxButtons.OK)
                    Exit Sub
                End If

                'SECCION 1
                'actualiza cuando los grupos de la materia sean llenos o estan llenos, ya que se realizaron inscripciones
                If Not Me.excepcionINGLES Then
                    ' Saturation colouring runs before clash colouring. A row that is both full
                    ' and clashing therefore ends up red, and Validar_Lista_Espera counts it as
                    ' clashing. English rows skip saturation and only get their hour text
                    ' reformatted.
                    If Not ActualizaGruposSaturados(clave_desde_coleccion) Then
                        MessageBox.Show("Ocurrió un error al buscar las inscripciones", "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        Exit Sub
                    End If
                Else
                    Actualiza_Grupos_Saturados_INGLES(Me.DGVConfirmar)
                End If


                ActualizarGruposEmpalmados(clave_desde_coleccion, Me.obj_edo_inscripcion_insertado, DT_Ingles)

                Me.bandera_iniciar_validaciones = True
                RecortaFormulario(Me.DGVConfirmar)

                ' Runs last, after every row has its final colour and read-only state, since it
                ' only counts read-only rows by colour.
                Validar_Lista_Espera(Me.plan, Me.clave_carrera, Me.generacion)
            Next
        Else
            MessageBox.Show("NO existen grupos para realizar la INSCRIPCION", "AVISO", MessageBoxButtons.OK)
        End If
    End Sub

    ''' <summary>
    ''' Decides whether the enrol button stays visible. When every grid row is read-only, the button
    ''' is hidden and, if any row was saturated or clashing, a waiting-list entry is written with
    ''' the reason. An empty grid also satisfies 0 = 0, hiding the button with reason NADA and
    ''' writing nothing.
    ''' </summary>
    Private Sub Validar_Lista_Espera(ByVal plan As Short, ByVal carrera As String, ByVal generacion As Short)
        Dim evitar As EVITA_INSCRIBIR = EVITA_INSCRIBIR.NADA, ronda_evitar_inscribir As Short
        Dim renglon_solo_lectura, RENGLON_ES_SATURADO As Boolean, renglon_empalmados As Boolean
        Dim renglon_saturado, renglon_empalmado, total_solo_lectura As Short
        renglon_saturado = 0 : renglon_empalmado = 0 : total_solo_lectura = 0

        ' Only rows whose ReadOnly flag is set are counted. ActualizarPropiedadesRenglon sets that
        ' flag on the rows it colours as full or clashing; free rows keep an editable checkbox
        ' and are skipped, which keeps total_solo_lectura below the row count.
        For ronda_evitar_inscribir = 0 To Me.DGVConfirmar.Rows.Count - 1
            renglon_solo_lectura = Me.DGVConfirmar.Rows.Item(ronda_evitar_inscribir).ReadOnly

            If Not renglon_solo_lectura Then Continue For

            ' The row counts as saturated if CVE_GPO_MOSTRAR, INS, INS_COM or the MARCAR checkbox
            ' carries the saturated colour.
            RENGLON_ES_SATURADO = Me.DGVConfirmar.Item(POS_DATAGRID.CVE_GPO_MOSTRAR, ronda_evitar_inscribir).Style.BackColor = Me.colorSaturado OrElse _
                                 Me.DGVConfirmar.Item(POS_DATAGRID.INS, ronda_evitar_inscribir).Style.BackColor = Me.colorSaturado OrElse _
                                 Me.DGVConfirmar.Item(POS_DATAGRID.INS_COM, ronda_evitar_inscribir).Style.BackColor = Me.colorSaturado OrElse _
                                 Me.DGVConfirmar.Item(POS_DATAGRID.MARCAR, ronda_evitar_inscribir).Style.BackColor = Me.colorSaturado

            ' A saturated row jumps past the clash test, so each row is counted under at most one
            ' reason, with saturation first.
            If RENGLON_ES_SATURADO Then
                renglon_saturado += 1
                GoTo ACTUALIZAR_ERRORES
            End If

            renglon_empalmados = Me.DGVConfirmar.Item(POS_DATAGRID.CVE_GPO_MOSTRAR, ronda_evitar_inscribir).Style.BackColor = Me.colorEmpalmado OrElse _
                                 Me.DGVConfirmar.Item(POS_DATAGRID.INS, ronda_evitar_inscribir).Style.BackColor = Me.colorEmpalmado OrElse _
                                 Me.DGVConfirmar.Item(POS_DATAGRID.INS_COM, ronda_evitar_inscribir).Style.BackColor = Me.colorEmpalmado OrElse _
                                 Me.DGVConfirmar.Item(POS_DATAGRID.MARCAR, ronda_evitar_inscribir).Style.BackColor = Me.colorEmpalmado

            If renglon_empalmados Then
                renglon_empalmado += 1
            End If

ACTUALIZAR_ERRORES:
            total_solo_lectura += 1
        Next

        ' Example: three rows, all read-only, two grey and one red give renglon_saturado 2 and
        ' renglon_empalmado 1, so the reason is AMBAS. If one row were still selectable, the total
        ' would be 2 of 3 and the button would stay visible.
        If total_solo_lectura = Me.DGVConfirmar.Rows.Count Then

            Me.b_inscribir.Visible = False
            If renglon_saturado > 0 AndAlso renglon_empalmado > 0 Then
                evitar = EVITA_INSCRIBIR.AMBAS
            ElseIf renglon_saturado > 0 AndAlso renglon_empalmado = 0 Then
                evitar = EVITA_INSCRIBIR.SATURADA
            ElseIf renglon_empalmado > 0 AndAlso renglon_saturado = 0 Then
                evitar = EVITA_INSCRIBIR.EMPALMADA
            End If

            ' All rows can be read-only with neither colour, for example the inscribed-group rows
            ' coloured colorInscrita. Then evitar stays NADA, the button is still hidden, and no
            ' waiting-list entry is written.
            If evitar <> EVITA_INSCRIBIR.NADA Then

                OBJ_COMPARTIDA.Inserta_ListaEspera_BD(Me.clave_unica, _
                                                        Me.clave_materia, _
                                                        Me.cicloEscolarInscripcion, _
                                                        True, _
                                                        evitar, _
                                                        plan, _
                                                        carrera, _
                                                        generacion, _
                                                        sqlconexion, _
                                                        "xxx")
            End If
        Else
            Me.b_inscribir.Visible = True
        End If
        Me.b_inscribir.Refresh()
    End Sub

    ''' <summary>
    ''' Handles ticks in the MARCAR column only. A tick checks every row of the same Clave y Grupo
    ''' and clears every other free row. It also copies the group's schedule, capacity, teacher and
    ''' package into the fields InscribirMateria reads; an untick clears them.
    ''' </summary>
    Private Sub dgv_confirmar_CellContentClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles DGVConfirmar.CellContentClick

        If Me.bandera_iniciar_validaciones = True Then
            If e.ColumnIndex = POS_DATAGRID.MARCAR Then
                ' Header clicks have RowIndex -1. Rows or MARCAR cells left read-only by
                ' ActualizarPropiedadesRenglon (clashing or locked rows) only lose the selection.
                If e.RowIndex <> -1 AndAlso Not CType(sender, DataGridView).Rows(e.RowIndex).ReadOnly AndAlso Not DGVConfirmar.Rows(e.RowIndex).Cells(e.ColumnIndex).ReadOnly Then
                    Dim colorRenglon As Color = CType(sender, DataGridView).Rows(e.RowIndex).DefaultCellStyle.BackColor
                    Dim solicitudes As Short = CType(sender, DataGridView).Rows(e.RowIndex).Cells(POS_DATAGRID.SOLICITUDES).Value.ToString
                    ' A row whose background is the saturated colour cannot be ticked. The user
                    ' sees the mode-specific notice, the checkbox is forced back to False, and no
                    ' fields are updated.
                    If EsSeleccionSaturada(colorRenglon, solicitudes) Then
                        Me.DGVConfirmar.Rows(e.RowIndex).Cells(e.ColumnIndex).Value = False
                        Me.DGVConfirmar.CurrentCell = Nothing
                        Me.DGVConfirmar.ClearSelection()
                        Exit Sub
                    End If

                    ' The dirty-state handler commits the checkbox edit at once, so Value here
                    ' already holds the state after the click.
                    If Me.DGVConfirmar.Rows(e.RowIndex).Cells(e.ColumnIndex).Value = 1 Then
                        Dim xt As Short = 0
                        ' The loop condition lets the body run twice, for xt 0 and 1, and each
                        ' pass repeats the same clearing and marking.
                        Do
                            CType(sender, DataGridView).Rows(e.RowIndex).DefaultCellStyle.BackColor = Me.colorMarcado
                            CType(sender, DataGridView).Rows(e.RowIndex).Cells(POS_DATAGRID.MARCAR).Style.BackColor = Me.colorMarcado
                            Me.DGVConfirmar.Rows(e.RowIndex).Selected = False
                            Me.DGVConfirmar.ClearSelection()
                            ' Every other free row with a different Clave y Grupo is cleared
                            ' first. Then every row sharing this CVE_GPO_MOSTRAR key is checked, so an
                            ' English group spread over several day/hour rows is marked as a
                            ' whole.
                            Me.Desmarca_Renglones_diferente_clave(Me.DGVConfirmar.Rows(e.RowIndex).Cells(POS_DATAGRID.CVE_GPO_MOSTRAR).Value)
                            Me.MarcaDesmarca_RenglonesxClave(Me.DGVConfirmar.Rows(e.RowIndex).Cells(POS_DATAGRID.CVE_GPO_MOSTRAR).Value, Me.colorMarcado)
                            xt += 1
                            'variables usadas para realizar la inscripcion
                        Loop While xt <= 1
                        ' The cells are read by their POS_DATAGRID position. The values are kept in
                        ' fields for the enrollment step.
                        hora_inicio_inscribir = CType(sender, DataGridView).Rows(e.RowIndex).Cells(POS_DATAGRID.HINI).Value
                        hora_final_inscribir = CType(sender, DataGridView).Rows(e.RowIndex).Cells(POS_DATAGRID.HFIN).Value
                        dias_inscribir = CType(sender, DataGridView).Rows(e.RowIndex).Cells(POS_DATAGRID.DIAS).Value
                        clave_grupo = CType(sender, DataGridView).Rows(e.RowIndex).Cells(POS_DATAGRID.CVE_GPO).Value
                        vigencia_i = CType(sender, DataGridView).Rows(e.RowIndex).Cells(POS_DATAGRID.VIGENCIA_I).Value
                        vigencia_f = CType(sender, DataGridView).Rows(e.RowIndex).Cells(POS_DATAGRID.VIGENCIA_F).Value
                        modular = CStr(CType(sender, DataGridView).Rows(e.RowIndex).Cells(POS_DATAGRID.MODULAR).Value)
                        cupo = CInt(CType(sender, DataGridView).Rows(e.RowIndex).Cells(POS_DATAGRID.CAP).Value)
                        clave_carrera_materia_inscrita = CType(sender, DataGridView).Rows(e.RowIndex).Cells(POS_DATAGRID.CVE_CAR).Value
                        rpe_profesor = CType(sender, DataGridView).Rows(e.RowIndex).Cells(POS_DATAGRID.RPE).Value
                        clave_paquete = CType(sender, DataGridView).Rows(e.RowIndex).Cells(POS_DATAGRID.CVE_PAQUETE).Value
                        ' objIdioma is set only from the text shown in PROF.
                        If CStr(CType(sender, DataGridView).Rows(e.RowIndex).Cells(POS_DATAGRID.PROF).Value).Contains("Idioma inglés") Then
                            objIdioma = IDIOMA.INGLES
                        Else
                            objIdioma = IDIOMA.NO_SE
                        End If


                    Else
                        ' Unticking resets the schedule, group, capacity and teacher fields.
                        ' vigencia_i, vigencia_f and modular keep their last values.
                        hora_inicio_inscribir = ""
                        hora_final_inscribir = ""
                        dias_inscribir = ""
                        clave_grupo = ""
                        cupo = 0
                        clave_carrera_materia_inscrita = ""
                        rpe_profesor = ""
                        clave_paquete = ""
                        Dim xk As Short = 0
                        Do
                            Me.MarcaDesmarca_RenglonesxClave(Me.DGVConfirmar.Rows(e.RowIndex).Cells(POS_DATAGRID.CVE_GPO_MOSTRAR).Value, MCompartido.color_desmarcado)
                            xk += 1
                        Loop While xk <= 1
                        objIdioma = IDIOMA.NO_SE


                    End If
                Else
                    Me.DGVConfirmar.ClearSelection()
                End If

            End If
        End If
    End Sub

    ''' <summary>
    ''' Compares the whole row's background, not the MARCAR cell's. The message depends on the mode:
    ''' without authorizations it warns that raising capacity needs later approval, and otherwise it
    ''' quotes the number of pending requests from the SOLICITUDES cell.
    ''' </summary>
    Private Function EsSeleccionSaturada(ByVal colorRenglon As Color, ByVal solicitudes As Short)
        If colorRenglon = Me.colorSaturado Then
            Dim messageSaturada As String
            If Me.inscripcionesAutorizaciones = ForAll.INSCRIPCIONES_AUTORIZACIONES.NINGUNA Then
                messageSaturada = "Grupo Saturado..." & vbCrLf & "Tenga en cuenta, que para el aumento de capacidad en un grupo," & vbCrLf & "será necesaria la AUTORIZACIÓN posterior, de SECRETARÍA y/o DIRECCIÓN"
            Else
                messageSaturada = "Actualmente, existe una lista de solicitantes para este grupo que,si son aprobados, podrían llenar su capacidad, lo que resultaría en que el grupo quede SATURADO." & vbCrLf & vbCrLf & "La LISTA DE SOLICITANTES actualmente es de: " & solicitudes & " alumnos"
            End If

            MessageBox.Show(messageSaturada, "AVISO", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return True
        End If

        Return False
    End Function

    Private Sub DGVConfirmar_CurrentCellDirtyStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles DGVConfirmar.CurrentCellDirtyStateChanged
        ' Committing right away turns a checkbox click into a value change before CellContentClick
        ' reads it, instead of waiting until the cell loses focus.
        If Me.DGVConfirmar.IsCurrentCellDirty Then
            Me.DGVConfirmar.CommitEdit(DataGridViewDataErrorContexts.Commit)
        End If
    End Sub

    Private Sub dgv_confirmar_Scroll(ByVal sender As Object, ByVal e As System.Windows.Forms.ScrollEventArgs) Handles DGVConfirmar.Scroll
        ' bandera_recorte is True only during RecortaFormulario's one-pixel offset nudge. Any
        ' Scroll raised by that nudge grows the grid by one row height (alto_extra).
        If Me.bandera_recorte = True Then
            Me.DGVConfirmar.Size = New Size(Me.DGVConfirmar.Size.Width, Me.DGVConfirmar.Size.Height + Me.alto_extra)
        End If
    End Sub

    ''' <summary>
    ''' For each row whose MARCAR cell is neither saturated nor clashing, MARCAR is made editable
    ''' and the CAP and INS cells read-only. Any exception during the pass is shown as an index
    ''' error message instead of being thrown.
    ''' </summary>
    Private Sub Activa_Celdas_ReadOnly(ByRef dgv_confirmar As DataGridView)
        Dim x As Short
        Try
            For x = 0 To Me.DGVConfirmar.Rows.Count - 1
                If Me.DGVConfirmar.Item(POS_DATAGRID.MARCAR, x).Style.BackColor <> Me.colorSaturado AndAlso _
                Me.DGVConfirmar.Item(POS_DATAGRID.MARCAR, x).Style.BackColor <> Me.colorEmpalmado Then
                    If Me.DGVConfirmar.Item(POS_DATAGRID.MARCAR, x).ReadOnly = True Then
                        Me.DGVConfirmar.Item(POS_DATAGRID.MARCAR, x).ReadOnly = False
                    End If
                End If
                Dim y As Short
                For y = 1 To Me.DGVConfirmar.Rows.Count - 1
                    If Me.DGVConfirmar.Item(POS_DATAGRID.MARCAR, x).Style.BackColor <> Me.colorSaturado AndAlso _
                                Me.DGVConfirmar.Item(POS_DATAGRID.MARCAR, x).Style.BackColor <> Me.colorEmpalmado Then
                        If Me.DGVConfirmar.Item(y, x).ReadOnly = False Then
                            Me.DGVConfirmar.Item(y, x).ReadOnly = True
                        End If
                    End If
                Next

                If Me.DGVConfirmar.Item(POS_DATAGRID.MARCAR, x).Style.BackColor <> Me.colorSaturado AndAlso _
                    Me.DGVConfirmar.Item(POS_DATAGRID.MARCAR, x).Style.BackColor <> Me.colorEmpalmado Then
                    'si no es taller lo mostramos solo de lectura
                    If Me.DGVConfirmar.Item(POS_DATAGRID.CAP, x).ReadOnly = False Then
                        Me.DGVConfirmar.Item(POS_DATAGRID.CAP, x).ReadOnly = True
                    End If
                    If Me.DGVConfirmar.Item(POS_DATAGRID.INS, x).ReadOnly = False Then
                        Me.DGVConfirmar.Item(POS_DATAGRID.INS, x).ReadOnly = True
                    End If
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("Indice Fuera de Rango", "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

    ''' <summary>
    ''' Returns the first row whose MARCAR value is 1. Ticking marks every row of a group, so this
    ''' is the group's first day/hour row. In English mode, the CAP cell read into idIngles holds
    ''' the service group id.
    ''' </summary>
    Private Function Busca_Renglones_DataGridView_Marcados(ByRef indice As Short, ByRef idIngles As Long) As Boolean
        Dim r As Integer
        For r = 0 To Me.DGVConfirmar.Rows.Count - 1

            If Me.DGVConfirmar.Rows(r).Cells(POS_DATAGRID.MARCAR).Value = 1 Then
                indice = r
                idIngles = Me.DGVConfirmar.Rows(r).Cells(POS_DATAGRID.CAP).Value
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' The para_pruebas argument is not read. Which columns are visible depends on excepcionINGLES,
    ''' which hides Cupo and Inscritos, and on the authorization mode, which shows Solicitudes and
    ''' Sobrecupo. Hidden columns still carry the values the click handler reads.
    ''' </summary>
    Private Sub Oculta_Columnas_DataGridView(ByVal para_pruebas As Boolean, ByVal excepcionINGLES As Boolean)

        'si es FALSE los datos que aparecen en horas, no muestra la informacion
        'aqui es MARCADA
        DarFormatoColumna(Me.DGVConfirmar.Columns(POS_DATAGRID.MARCAR), True, 1)

        'CVE MATERIA        
        DarFormatoColumna(Me.DGVConfirmar.Columns(POS_DATAGRID.CVE_MAT), False, 0)

        'GRUPO
        DarFormatoColumna(Me.DGVConfirmar.Columns(POS_DATAGRID.CVE_GPO), False, 0)

        'CLAVE Y GRUPO
        DarFormatoColumna(Me.DGVConfirmar.Columns(POS_DATAGRID.CVE_GPO_MOSTRAR), True, 1, "Clave y Grupo")

        'MATERIA
        DarFormatoColumna(Me.DGVConfirmar.Columns(POS_DATAGRID.MAT), False, 0)


        'rpe profesor
        DarFormatoColumna(Me.DGVConfirmar.Columns(POS_DATAGRID.RPE), False, 0)


        'profesor
        DarFormatoColumna(Me.DGVConfirmar.Columns(POS_DATAGRID.PROF), True, 2, "Profesores")

        'dias
        DarFormatoColumna(Me.DGVConfirmar.Columns(POS_DATAGRID.DIAS), True, 1, "Dias")

        'horarios
        DarFormatoColumna(Me.DGVConfirmar.Columns(POS_DATAGRID.HOR), True, 1, "Horarios")

        'hora inicial
        DarFormatoColumna(Me.DGVConfirmar.Columns(POS_DATAGRID.HINI), False, 0)

        'hora_final
        DarFormatoColumna(Me.DGVConfirmar.Columns(POS_DATAGRID.HFIN), False, 0)

        'salon
        DarFormatoColumna(Me.DGVConfirmar.Columns(POS_DATAGRID.SALON), True, 1, "Salones")

        'capacidad
        DarFormatoColumna(Me.DGVConfirmar.Columns(POS_DATAGRID.CAP), Not excepcionINGLES, 1, "Cupo")

        'inscritos
        DarFormatoColumna(Me.DGVConfirmar.Columns(POS_DATAGRID.INS), Not excepcionINGLES, 1, "Inscritos")

        'clave_carrera
        DarFormatoColumna(Me.DGVConfirmar.Columns(POS_DATAGRID.CVE_CAR), False, 0)

        'cupo_por_materia
        DarFormatoColumna(Me.DGVConfirmar.Columns(POS_DATAGRID.CAP_COM), False, 0)

        'cupo real
        DarFormatoColumna(Me.DGVConfirmar.Columns(POS_DATAGRID.INS_COM), False, 0)

        'cupo se infla
        DarFormatoColumna(Me.DGVConfirmar.Columns(POS_DATAGRID.SOLICITUDES), Me.inscripcionesAutorizaciones <> ForAll.INSCRIPCIONES_AUTORIZACIONES.NINGUNA, 1, "Solicitudes")

        'cupo se infla
        DarFormatoColumna(Me.DGVConfirmar.Columns(POS_DATAGRID.SOBRECUPO), Me.inscripcionesAutorizaciones <> ForAll.INSCRIPCIONES_AUTORIZACIONES.NINGUNA, 1, "Sobrecupo")

        DarFormatoColumna(Me.DGVConfirmar.Columns(POS_DATAGRID.CVE_PAQUETE), False, 0)

        'empalmas
        DarFormatoColumna(Me.DGVConfirmar.Columns(POS_DATAGRID.EMPALMA), True, 2, "Empalmada con")
        ' The fill mode is set through the column name "empalma" rather than through POS_DATAGRID,
        ' so renaming that DataTable column would break this line.
        Me.DGVConfirmar.Columns("empalma").AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill


        'vigencia inicial
        DarFormatoColumna(Me.DGVConfirmar.Columns(POS_DATAGRID.VIGENCIA_I), False, 0)

        'vigencia final
        DarFormatoColumna(Me.DGVConfirmar.Columns(POS_DATAGRID.VIGENCIA_F), False, 0)
        DarFormatoColumna(Me.DGVConfirmar.Columns(POS_DATAGRID.MODULAR), False, 0)


    End Sub

    ''' <summary>
    ''' Alignment code 1 centres the cell text and any other value left-aligns it. Hidden columns
    ''' keep their default style, sort mode and header.
    ''' </summary>
    Private Sub DarFormatoColumna(ByRef columna As DataGridViewColumn, ByVal visibilidad As Boolean, ByVal alineacion As Integer, Optional ByVal titulo As String = "")
        columna.Visible = visibilidad
        If visibilidad Then
            columna.DefaultCellStyle.Alignment = If(alineacion = 1, DataGridViewContentAlignment.MiddleCenter, DataGridViewContentAlignment.MiddleLeft)
            columna.SortMode = DataGridViewColumnSortMode.NotSortable
            If titulo <> "" Then
                columna.HeaderText = titulo
            End If
        End If
    End Sub

    ''' <summary>
    ''' Refreshes each row's enrolled count from the database and recolours it as free or saturated.
    ''' It returns False only when the count query reports an error, and callers then stop.
    ''' </summary>
    Private Function ActualizaGruposSaturados(ByVal clave_materia As String) As Boolean
        Dim DTInfoOpcionesInscripcion As New DataTable()

        If Not CargaInformacionOpcionesInscripcion(DTInfoOpcionesInscripcion) Then
            Return False
        End If

        ' A fresh table is always non-null unless the ByRef query replaced it with Nothing. In
        ' that case every row keeps its current count and is only recoloured.
        Dim InfoOpcionesInscripcionCargada As Boolean = DTInfoOpcionesInscripcion IsNot Nothing

        For Each opcionInscripcion As DataGridViewRow In Me.DGVConfirmar.Rows
            If InfoOpcionesInscripcionCargada Then
                ' Rows are matched on CVE_MAT (subject) and CVE_GPO (group). A row with no match
                ' keeps its inscritos value but is still coloured.
                Dim nodoInfoOpcionInscripcion = ObtenInformacionGrupo(DTInfoOpcionesInscripcion, opcionInscripcion)
                If nodoInfoOpcionInscripcion IsNot Nothing Then
                    ' For common subjects, INS_COM (real capacity) is zeroed before inscritos is
                    ' refreshed.
                    If Me.es_comun Then
                        opcionInscripcion.Cells(POS_DATAGRID.INS_COM).Value = 0
                    End If
                    opcionInscripcion.Cells(POS_DATAGRID.INS).Value = nodoInfoOpcionInscripcion("inscritos")
                End If
            End If

            ActualizaRenglonSaturado(opcionInscripcion)
        Next

        Return True
    End Function

    Private Function CargaInformacionOpcionesInscripcion(ByRef DTInfoOpcionesInscripcion As DataTable) As Boolean
        Dim BanderaError As Boolean = False

        ' The query uses the form-level clave_materia, not the parameter of the calling method,
        ' together with the inscription cycle, plan, career and generation.
        MCompartido.Consulta_Inscritos_Materia_Grupo_BD(clave_materia,
                                                       Me.cicloEscolarInscripcion, BanderaError,
                                                       Me.sqlconexion,
                                                       DTInfoOpcionesInscripcion, Me.plan,
                                                       Me.clave_carrera, Me.generacion)

        Return Not BanderaError
    End Function

    ''' <summary>
    ''' Returns the first count row whose subject and group keys equal the grid row's CVE_MAT and
    ''' CVE_GPO, or Nothing when none matches.
    ''' </summary>
    Private Function ObtenInformacionGrupo(ByVal DTInfoOpcionesInscripcion As DataTable, ByVal opcionInscripcion As DataGridViewRow) As DataRow
        Dim nodoInfoOpcionInscripcion As DataRow
        nodoInfoOpcionInscripcion = (From row As DataRow In DTInfoOpcionesInscripcion.Rows.Cast(Of Object)() _
            Where opcionInscripcion.Cells(POS_DATAGRID.CVE_MAT).Value = row("clave_materia") _
            AndAlso opcionInscripcion.Cells(POS_DATAGRID.CVE_GPO).Value = row("clave_grupo") _
            Select row).FirstOrDefault()

        Return nodoInfoOpcionInscripcion
    End Function

    ''' <summary>
    ''' INS holds the enrolled count. The group is full when capacity is not greater than it:
    ''' for example 30 and 30 is saturated, 30 and 29 is free. Null cells count as 0, so two nulls
    ''' also mark the group saturated.
    ''' </summary>
    Private Sub ActualizaRenglonSaturado(ByRef opcionInscripcion As DataGridViewRow)
        Dim inscritos As Short = If(opcionInscripcion.Cells(POS_DATAGRID.INS).Value IsNot DBNull.Value, opcionInscripcion.Cells(POS_DATAGRID.INS).Value, 0)
        Dim cupo As Short = If(opcionInscripcion.Cells(POS_DATAGRID.CAP).Value IsNot DBNull.Value, opcionInscripcion.Cells(POS_DATAGRID.CAP).Value, 0)
        opcionInscripcion.Cells(POS_DATAGRID.HOR).Value = CStr(opcionInscripcion.Cells(POS_DATAGRID.HOR).Value).Replace(".", ":")
        ' A free row is painted colorDesmarcado and left selectable. The same call also clears any
        ' earlier tick, so recolouring after a failed enrolment drops the user's selection.
        If cupo > inscritos Then
            ActualizarPropiedadesRenglon(opcionInscripcion, Me.colorDesmarcado, True)
        Else
            ActualizarPropiedadesRenglon(opcionInscripcion, Me.colorSaturado, True)
        End If
    End Sub

    ''' <summary>
    ''' Colours as clashing every offered group whose days and hours overlap a subject already in
    ''' the stored enrolment. The gruposEmpalmados list is shared across all enrolment rows, so a
    ''' group found once is only recoloured for later rows.
    ''' </summary>
    Private Sub ActualizarGruposEmpalmados(ByVal claveMateria As String, ByVal edoInscripcionInsertado As ForAll.EDO_INSCRIPCION, ByVal DTIngles As DataTable)
        Dim gruposEmpalmados As New List(Of String)

        ' Leaves when the stored enrolment has no rows, or when the state argument equals the
        ' enum's zero value, which is what Nothing means for an enum.
        If (Me.DTInscripciones?.Rows.Count = 0 OrElse edoInscripcionInsertado = Nothing) Then
            Exit Sub
        End If


        For Each inscripcion As DataRow In DTInscripciones.Rows
            BuscaEmpalmeDeMateria(gruposEmpalmados, inscripcion)
        Next
    End Sub

    ''' <summary>
    ''' For one enrolled subject, checks each grid row. Rows of a group already listed are repainted
    ''' without changing the name in EMPALMA. Otherwise, rows that share a day, according to
    ''' Existe_Dias, get the hour check.
    ''' </summary>
    Private Sub BuscaEmpalmeDeMateria(ByRef gruposEmpalmados As List(Of String), ByVal inscripcion As DataRow)
        Dim diasMateriaInscrita As String = inscripcion.Item("dias")

        For Each opcionInscripcion As DataGridViewRow In DGVConfirmar.Rows
            Dim claveGrupo As String = opcionInscripcion.Cells(POS_DATAGRID.CVE_GPO).Value
            Dim diasGrupo As String = opcionInscripcion.Cells(POS_DATAGRID.DIAS).Value

            ' Matching is by CVE_GPO, so once one day/hour row of a group clashes, its other rows
            ' are painted too, even if their own hours do not overlap. The EMPALMA text keeps the
            ' first clashing subject's name.
            If gruposEmpalmados.Contains(claveGrupo) Then
                ActualizarRenglonEmpalmado(opcionInscripcion, inscripcion, False)
            ElseIf Existe_Dias(diasMateriaInscrita, diasGrupo) Then
                Dim claveGrupoEmpalmado = BuscaRenglonConEmpalme(opcionInscripcion, inscripcion)

                If Not String.IsNullOrEmpty(claveGrupoEmpalmado) Then
                    gruposEmpalmados.Add(claveGrupoEmpalmado)
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Existe_Horario_Empalmado classifies the offered row's hours against the enrolled subject.
    ''' Outside, before-start and after-end mean no clash and return Nothing; any other result
    ''' paints the row and returns its group key.
    ''' </summary>
    Private Function BuscaRenglonConEmpalme(ByRef opcionInscripcion As DataGridViewRow, inscripcion As DataRow) As String
        Dim empalme As HORA = HORA.ESTA_FUERA_HORAS
        Dim condicionesEmpalme() As HORA = {HORA.ESTA_FUERA_HORAS, HORA.ESTA_ANTES_HORA_INICIAL, HORA.ESTA_DESPUES_HORA_FINAL}

        empalme = Existe_Horario_Empalmado(inscripcion, opcionInscripcion)
        If (condicionesEmpalme.Contains(empalme)) Then
            Return Nothing
        End If

        ActualizarRenglonEmpalmado(opcionInscripcion, inscripcion, True)

        Return opcionInscripcion.Cells(POS_DATAGRID.CVE_GPO).Value.ToString
    End Function

    Private Sub ActualizarRenglonEmpalmado(ByRef opcionInscripcion As DataGridViewRow, ByVal inscripcion As DataRow, ByVal colocarNombre As Boolean)
        Dim nombreMateria As String = inscripcion.Item("nombre_materia")
        Dim colorFondo As Color = Me.colorEmpalmado

        ' When the row is the group already held under authorizations, it is shown as the
        ' inscribed timetable in colorInscrita instead of red. SoloVisualizarHorario may then lock
        ' the whole grid.
        If Me.claveGrupoInscritoAutorizaciones = CStr(opcionInscripcion.Cells(POS_DATAGRID.CVE_GPO).Value) Then
            nombreMateria = "HORARIO INSCRITO"
            colorFondo = Me.colorInscrita
            SoloVisualizarHorario()
        End If

        If colocarNombre Then
            opcionInscripcion.Cells(POS_DATAGRID.EMPALMA).Value = nombreMateria
        End If

        ActualizarPropiedadesRenglon(opcionInscripcion, colorFondo, False)
    End Sub

    ''' <summary>
    ''' Every cell but the MARCAR checkbox is made read-only; seleccionable controls whether
    ''' MARCAR can still be edited, and any existing tick is cleared. A selectable row is not read-only
    ''' as a row: .NET clears the row's flag when one of its cells is made editable, Mono does not,
    ''' so the cells are set one by one.
    ''' </summary>
    Private Sub ActualizarPropiedadesRenglon(ByRef renglon As DataGridViewRow, ByVal color As Color, ByVal seleccionable As Boolean)
        renglon.DefaultCellStyle.BackColor = color
        renglon.Cells(POS_DATAGRID.MARCAR).Style.BackColor = color
        renglon.Selected = False
        renglon.ReadOnly = Not seleccionable
        For Each celda As DataGridViewCell In renglon.Cells
            celda.ReadOnly = celda.ColumnIndex > POS_DATAGRID.MARCAR OrElse Not seleccionable
        Next
        ' Clearing the tick means a row that turns saturated or clashing can never stay marked for
        ' Busca_Renglones_DataGridView_Marcados.
        If renglon.Cells(POS_DATAGRID.MARCAR).Value = 1 Then
            renglon.Cells(POS_DATAGRID.MARCAR).Value = 0
        End If
    End Sub

    Private Sub SoloVisualizarHorario()
        ' In the two POR_INDICACIONES authorization modes, the form stays editable even though the
        ' inscribed group is present. Every other mode turns the grid into a read-only timetable
        ' view and hides the enrol button.
        If Not {ForAll.INSCRIPCIONES_AUTORIZACIONES.TEMPORAL_POR_INDICACIONES, ForAll.INSCRIPCIONES_AUTORIZACIONES.PERSONAL_POR_INDICACIONES}.Contains(Me.inscripcionesAutorizaciones) Then
            Me.DGVConfirmar.ReadOnly = True
            Label7.Text = "Visualización del horario inscrito"
            b_inscribir.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Builds one grid row from a database group row and adds it only when its computed capacity is
    ''' not zero, counting each added row in inserto. Inscritos starts at 0 and is filled later by
    ''' ActualizaGruposSaturados.
    ''' </summary>
    Private Sub Inserta_Renglones_DataTablexCodigo(ByVal gruposxmateria As DataRow, ByVal encontro As Boolean, _
                                                   ByVal lista_materias_ingles As ArrayList, _
                                                   ByRef inserto As Short)
        Dim fila As DataRow = Nothing
        Dim clave_materia, clave_grupo, materia, profesor_nombre As String
        clave_materia = gruposxmateria.Item("clave_materia")
        clave_grupo = gruposxmateria.Item("clave_grupo")
        materia = gruposxmateria.Item("materia")
        profesor_nombre = gruposxmateria.Item("profesor")
        Dim cupoxMateria As Integer

        ' The per-subject capacity lookup gets the encontro flag, which then goes to
        ' CalculaCapacidadGrupo. Load passes a fresh False for every row.
        cupoxMateria = OBJ_COMPARTIDA.RegresaCupoxMateria(DT_cupoxMateria, gruposxmateria, encontro)

        Dim Materia_ingles_clavegrupo As String = OBJ_COMPARTIDA.Regresa_Texto_Materia_Aceptar(clave_materia, clave_grupo, lista_materias_ingles)
        Dim Sobrecupo As Short = 0
        Dim Solicitudes As Short = 0
        ' Runs one overbooking/request query per group row. When the query reports an error or
        ' returns no dataset, both counts stay 0.
        Retorna_Sobrecupo(clave_materia, clave_grupo, Sobrecupo, Solicitudes, Me.sqlconexion)

        fila = Me.DT_gridview.NewRow
        With fila
            .Item("clave_materia") = clave_materia
            .Item("clave_grupo") = clave_grupo
            .Item("cve_gpo") = gruposxmateria.Item("cve_gpo")
            .Item("materia") = materia
            .Item("rpe_profesor") = gruposxmateria.Item("rpe_profesor")
            .Item("profesor") = profesor_nombre & Materia_ingles_clavegrupo
            .Item("dias") = gruposxmateria.Item("dias")
            .Item("horario") = gruposxmateria.Item("horario")
            .Item("hora_inicio") = gruposxmateria.Item("hora_inicio")
            .Item("hora_final") = gruposxmateria.Item("hora_final")
            .Item("salon") = gruposxmateria.Item("salon")
            .Item("clave_carrera") = gruposxmateria.Item("clave_carrera_materia")
            .Item("clave_paquete") = gruposxmateria.Item("clave_paquete")
            .Item("empalma") = ""
            .Item("cupoxMateria") = cupoxMateria
            .Item("inscritos") = 0
            .Item("capacidad") = CalculaCapacidadGrupo(clave_materia, gruposxmateria, cupoxMateria, encontro)
            .Item("Sobrecupo") = Sobrecupo
            .Item("Solicitudes") = Solicitudes
            .Item("vigencia_inicial") = gruposxmateria.Item("vigencia_inicial")
            .Item("vigencia_final") = gruposxmateria.Item("vigencia_final")
            .Item("modular") = gruposxmateria.Item("modular")
        End With

        ' Called for every row, so the labels end up showing the last row's subject name.
        AgregarInformacionRevalidacion(materia)

        ' Rows with capacity 0, including groups whose database capacity is null, never reach the
        ' grid.
        If fila.Item("capacidad") <> 0 Then
            inserto += 1
            Me.DT_gridview.Rows.Add(fila)
        End If
    End Sub

    ''' <summary>
    ''' Each service group becomes one row per day/hour entry, and later rows copy the first row's
    ''' values. The capacidad column holds the service id, which is why
    ''' Busca_Renglones_DataGridView_Marcados reads idIngles from CAP and Cupo is hidden in
    ''' English mode.
    ''' </summary>
    Public Sub Inserta_Renglones_DataTablexCodigo_INGLES(ByVal grupoIngles As InformacionDUI.ClassDUI.GRUPOSINGLES, _
                                                         ByRef DT_gridview As DataTable, _
                                                         ByRef errores As String, _
                                                         ByRef contadorRepetidos As Short, _
                                                         ByVal claveMateria As String, _
                                                         ByVal claveCarrera As String)
        Dim fila As DataRow = Nothing
        ' The caller's counter is overwritten with this group's number of day/hour entries.
        ' Element 0 is read without a check, so each service group needs at least one entry.
        contadorRepetidos = grupoIngles.lista_DIASXHORAINGLES.Count
        Dim diasHora As InformacionDUI.ClassDUI.DIASXHORAINGLES = grupoIngles.lista_DIASXHORAINGLES(0)

        fila = DT_gridview.NewRow
        With fila
            .Item("dias") = diasHora.dias
            ' Hours are stored with '.' in place of ':', as in the database rows. The horario text
            ' keeps ':' for display.
            .Item("hora_inicio") = diasHora.horai.Replace(":", ".")
            .Item("hora_final") = diasHora.horaf.Replace(":", ".")
            .Item("horario") = diasHora.horai & "-" & diasHora.horaf
            .Item("salon") = grupoIngles.ubicacion
            .Item("clave_materia") = claveMateria
            .Item("clave_grupo") = grupoIngles.grupo
            .Item("cve_gpo") = grupoIngles.grupo
            .Item("materia") = grupoIngles.materia
            .Item("rpe_profesor") = 0
            .Item("profesor") = "DESCONOCIDO TEMPORAL"
            .Item("capacidad") = grupoIngles.id
            .Item("inscritos") = 0
            .Item("clave_carrera") = claveCarrera
            .Item("empalma") = ""
            .Item("cupoxMateria") = 1000
            .Item("Solicitudes") = 0
            .Item("clave_paquete") = ""
            .Item("vigencia_inicial") = OBJ_COMPARTIDA.CalcularVigenciasIngles(True, cicloEscolarInscripcion)
            .Item("vigencia_final") = OBJ_COMPARTIDA.CalcularVigenciasIngles(False, cicloEscolarInscripcion)
            .Item("modular") = 0
        End With
        DT_gridview.Rows.Add(fila)

        If contadorRepetidos > 1 Then
            For renglon As Short = 1 To contadorRepetidos - 1
                Dim filaRepetida As DataRow = DT_gridview.NewRow
                Dim diasHoraRepetido As InformacionDUI.ClassDUI.DIASXHORAINGLES = grupoIngles.lista_DIASXHORAINGLES(renglon)
                ' Cloning the ItemArray copies every column, including the service id in
                ' capacidad, so each extra day/hour row ticks and enrols as the same group.
                filaRepetida.ItemArray = fila.ItemArray.Clone
                With filaRepetida
                    .Item("dias") = diasHoraRepetido.dias
                    .Item("hora_inicio") = diasHoraRepetido.horai.Replace(":", ".")
                    .Item("hora_final") = diasHoraRepetido.horaf.Replace(":", ".")
                    .Item("horario") = diasHoraRepetido.horai & "-" & diasHoraRepetido.horaf
                    .Item("salon") = grupoIngles.ubicacion
                    .Item("cve_gpo") = grupoIngles.grupo
                End With
                DT_gridview.Rows.Add(filaRepetida)
            Next

            ' The revalidation labels are updated here only for groups with more than one day/hour
            ' entry.
            AgregarInformacionRevalidacion(grupoIngles.materia)
        End If
    End Sub

    ''' <summary>
    ''' The subject label always takes the given name. The revalidated name and its caption are
    ''' shown only when the constructor kept a non-empty name.
    ''' </summary>
    Private Sub AgregarInformacionRevalidacion(materia As String)
        Dim TieneMateriaRevalidada As Boolean = nombre_materia_revalidada <> ""

        Me.lbRevPor.Visible = TieneMateriaRevalidada
        Me.lab_materia1.Text = materia

        If nombre_materia_revalidada <> "" Then
            Me.lab_materia2.Text = nombre_materia_revalidada
        Else
            Me.lab_materia2.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' A null database capacity gives 0, which drops the row. A capacity found for the subject wins
    ''' next. Only workshops in DT_talleres use the intermediate capacity when the mode is
    ''' INTERMEDIO.
    ''' </summary>
    Private Function CalculaCapacidadGrupo(ByVal claveMateria As String, ByVal gruposxmateria As DataRow, ByVal cupoxMateria As Integer, ByVal encontro As Boolean) As Integer
        Dim capacidad As Integer

        If gruposxmateria.Item("capacidad") Is DBNull.Value Then
            Return 0
        End If

        If encontro Then
            Return cupoxMateria
        End If

        If Busca_Materia_Taller(claveMateria) Then
            ' Example: capacidad 40 and capacidad_intermedia 20. A workshop under INTERMEDIO gets
            ' 20, under TOTAL gets 40, and a non-workshop subject always gets 40.
            capacidad = If(Me.obj_cupos = CUPOS.INTERMEDIO, CInt(gruposxmateria.Item("capacidad_intermedia")), CInt(gruposxmateria.Item("capacidad")))
        Else
            capacidad = CInt(gruposxmateria.Item("capacidad"))
        End If

        Return capacidad
    End Function

    ''' <summary>
    ''' Fills the two ByRef counts from the first row of tables 0 and 1 of the query result. On a
    ''' reported error or exception, it shows a message and leaves the counts as the caller set
    ''' them.
    ''' </summary>
    Private Sub Retorna_Sobrecupo(ByVal clave_materia As String, ByVal grupo As String, ByRef Sobrecupo As Short, ByRef Solicitudes As Short, ByVal sqlconexion As SqlConnection)
        Try
            Dim mensaje_error As String = ""
            Dim objDS As DataSet = OBJ_COMPARTIDA.Ordena_Sobrecupo_AutorizacionAlumnos_DB(clave_materia, grupo, Me.cicloEscolarInscripcion.Ciclo, Me.cicloEscolarInscripcion.Periodo, sqlconexion, mensaje_error)

            If mensaje_error <> "" Then
                MessageBox.Show(mensaje_error, "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If

            If Not objDS Is Nothing Then
                'Obtiene Materias Autorizadas
                Sobrecupo = CShort(objDS.Tables(0).Rows(0).Item("Sobrecupo"))
                Solicitudes = CShort(objDS.Tables(1).Rows(0).Item("Solicitudes"))

            End If
        Catch ex As Exception
            MessageBox.Show(ex.ToString, "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' This touches every row with the same CVE_GPO_MOSTRAR key. The marked colour checks the box and any
    ''' other colour clears it.
    ''' </summary>
    Private Sub MarcaDesmarca_RenglonesxClave(ByVal clave_materia_clave_grupo As String, ByVal color As Color)
        Dim i As Integer
        For i = 0 To Me.DGVConfirmar.Rows.Count - 1
            If Me.DGVConfirmar.Rows(i).Cells(POS_DATAGRID.CVE_GPO_MOSTRAR).Value = clave_materia_clave_grupo Then
                Me.DGVConfirmar.Rows(i).DefaultCellStyle.BackColor = color
                Me.DGVConfirmar.Rows(i).Cells(POS_DATAGRID.MARCAR).Style.BackColor = color
                If color = Me.colorMarcado Then
                    Me.DGVConfirmar.Rows(i).Cells(POS_DATAGRID.MARCAR).Value = 1
                Else
                    Me.DGVConfirmar.Rows(i).Cells(POS_DATAGRID.MARCAR).Value = 0
                End If
                Me.DGVConfirmar.Rows(i).Selected = False
                Me.DGVConfirmar.ClearSelection()
            End If
        Next
    End Sub

    ''' <summary>
    ''' Clears the tick and colour of every row whose group key differs from the given one. Rows
    ''' with the saturated, clashing or inscribed colour on their MARCAR cell are left alone, so
    ''' their state colours survive.
    ''' </summary>
    Private Sub Desmarca_Renglones_diferente_clave(ByVal clave_materia_clave_grupo As String)
        Dim i As Integer
        Dim colores_generales_diferente As Color() = New Color() {Me.colorSaturado, Me.colorEmpalmado, Me.colorInscrita}
        For i = 0 To Me.DGVConfirmar.Rows.Count - 1
            Dim color_fondo = Me.DGVConfirmar.Item(POS_DATAGRID.MARCAR, i).Style.BackColor
            If Not colores_generales_diferente.Contains(color_fondo) Then 'colorEMPALMADO , SATURADAS, CLAVES DIFERENTES Y REVISAR EN INSCRITAS
                ' Only the argument is trimmed; the cell text is compared as stored.
                If CStr(Me.DGVConfirmar.Rows(i).Cells(POS_DATAGRID.CVE_GPO_MOSTRAR).Value) <> clave_materia_clave_grupo.Trim Then
                    Me.DGVConfirmar.Rows(i).DefaultCellStyle.BackColor = MCompartido.color_desmarcado
                    Me.DGVConfirmar.Rows(i).Cells(POS_DATAGRID.MARCAR).Style.BackColor = MCompartido.color_desmarcado
                    Me.DGVConfirmar.Rows(i).Cells(POS_DATAGRID.MARCAR).Value = 0
                    Me.DGVConfirmar.Rows(i).Selected = False
                    Me.DGVConfirmar.ClearSelection()
                End If
            End If
        Next
    End Sub

    Private Sub FMateriaInscribirxMateria_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
        ' Escape closes the dialog with Cancel. bandera_inscribio stays False, so
        ' Muestra_Dialogo_Inscribir returns False.
        If e.KeyChar = ChrW(Keys.Escape) Then
            Me.DialogResult = Windows.Forms.DialogResult.Cancel
            Me.Close()
        End If
    End Sub

    ''' <summary>
    ''' Shrinks the grid and form only when there are fewer than 16 rows. Example: 5 rows of 22 px
    ''' and a header width of 41 give a grid 151 px high, a form 411 px high, and the button panel 8
    ''' px below the grid.
    ''' </summary>
    Private Sub RecortaFormulario(ByRef dgv_confirmar As DataGridView)
        Dim total_rows As Integer = dgv_confirmar.Rows.Count()
        If total_rows < 16 Then
            Dim x As Integer = 0
            For Each row_grid_mayor As DataGridViewRow In dgv_confirmar.Rows
                x += row_grid_mayor.Height
                ' alto_extra ends up as the last row's height.
                Me.alto_extra = row_grid_mayor.Height
            Next
            ' RowHeadersWidth is added to the summed row heights as extra height for the column
            ' header.
            x += dgv_confirmar.RowHeadersWidth()
            dgv_confirmar.Size = New Size(dgv_confirmar.Size.Width, x)
            ' The flag is set only around the offset nudge. If that nudge raises Scroll, the
            ' handler grows the grid by alto_extra once.
            Me.bandera_recorte = True
            dgv_confirmar.HorizontalScrollingOffset += 1
            Me.bandera_recorte = False
            Me.Size = New Size(Me.Size.Width, dgv_confirmar.Size.Height + 260)
            Me.SplitContainer1.Location = New System.Drawing.Point(Me.SplitContainer1.Location.X, Me.DGVConfirmar.Location.Y + dgv_confirmar.Size.Height + 8)
        End If
    End Sub

    Public Function Muestra_Dialogo_Inscribir(ByVal formp As Form, _
                                              ByRef puntero As Cursor, _
                                              ByRef edo_materia1 As ForAll.EDOMATERIAS, _
                                              ByRef clave_grupo1 As String, _
                                              ByVal grupo As String, _
                                              ByVal noInsertarParaAutorizaciones As Boolean, _
                                              ByRef excepcionINGLES As Boolean, _
                                              ByRef grupoSaturado As Boolean) As Boolean

        ' These fields must be set before ShowDialog, because Load reads excepcionINGLES and
        ' InscribirMateria reads noInsertarParaAutorizaciones. The host must call this after the
        ' constructor and not show the form some other way.
        Me.excepcionINGLES = excepcionINGLES
        Me.grupo = grupo
        Me.noInsertarParaAutorizaciones = noInsertarParaAutorizaciones

        Me.Cursor = puntero
        Me.ShowDialog(formp)
        ' ShowDialog blocks until the form closes, so these ByRef outputs always hold the final
        ' state: the marked group key, the materia state and the English flag.
        edo_materia1 = Me.edo_materia
        clave_grupo1 = Me.clave_grupo
        excepcionINGLES = Me.excepcionINGLES
        Return Me.bandera_inscribio
    End Function


    Private Sub FMateriaInscribirxMateria_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        Me.Cursor = System.Windows.Forms.Cursors.Arrow
    End Sub

    Private Sub b_cancelar_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles b_cancelar.MouseDown
        Me.b_cancelar.BackgroundImage = My.Resources.Cancelar_Down
        Me.b_cancelar.ForeColor = Color.White
        Me.b_cancelar.Refresh()
    End Sub

    Private Sub b_cancelar_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles b_cancelar.MouseUp
        Me.b_cancelar.BackgroundImage = My.Resources.Cancelar_Up
        Me.b_cancelar.ForeColor = Color.White
        Me.b_cancelar.Refresh()
    End Sub

    Private Sub b_inscribir_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles b_inscribir.MouseDown
        Me.b_inscribir.BackgroundImage = My.Resources.Inscribir_Down
        Me.b_inscribir.ForeColor = Color.White
        Me.b_inscribir.Refresh()
    End Sub

    Private Sub b_inscribir_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles b_inscribir.MouseUp
        Me.b_inscribir.BackgroundImage = My.Resources.Inscribir_Up
        Me.b_inscribir.ForeColor = Color.White
        Me.b_inscribir.Refresh()
    End Sub


    ''' <summary>
    ''' Scans DT_talleres linearly for the subject key. A null or empty table, or any exception,
    ''' which is shown as a message, returns False.
    ''' </summary>
    Private Function Busca_Materia_Taller(ByVal clave_materia As String) As Boolean
        Try
            If Not Me.DT_talleres Is Nothing AndAlso Me.DT_talleres.Rows.Count > 0 Then
                Dim y As Short = 0
                Do
                    If clave_materia = DT_talleres.Rows(y).Item("clave_materia") Then
                        Return True
                    End If
                    y += 1
                Loop While y <= Me.DT_talleres.Rows.Count - 1
            End If
        Catch ex As Exception
            MessageBox.Show(ex.ToString)
        End Try

        Return False
    End Function

    ''' <summary>
    ''' Recolours the rows from fresh enrolled counts, then re-runs the waiting-list check. That
    ''' check may hide the button and file another waiting-list entry.
    ''' </summary>
    Private Function Validar_Cupos_Again(ByVal clave_materia As String, ByRef dgv_confirmar As DataGridView) As Boolean
        If Not ActualizaGruposSaturados(Me.clave_materia) Then
            MessageBox.Show("Ocurrio un error al buscar las inscripciones", "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        Else
            Validar_Lista_Espera(Me.plan, Me.clave_carrera, Me.generacion)
            Return True
        End If
    End Function

    Private Function ValidaGrupoCambioCapacidad(ByVal i As Short) As Boolean
        If Me.DGVConfirmar.Rows(i).Cells(POS_DATAGRID.INS).Value >= Me.DGVConfirmar.Rows(i).Cells(POS_DATAGRID.CAP).Value Then
        End If
        Return True
    End Function

    Private Function Volver_Generar_Capacidades(ByVal clave_materia As String, ByVal hubo_error As Boolean, ByVal todo As Boolean) As Boolean
        Me.es_comun = False
        Me.ds_comunes = Me.OBJ_COMPARTIDA.Busca_Capacidades_Materia_comun_BD(clave_materia, Me.cicloEscolarInscripcion, hubo_error, clave_carrera, plan, sqlconexion.ConnectionString, "")
        If Not Me.ds_comunes Is Nothing AndAlso Me.ds_comunes.Tables.Count > 0 Then
            Me.es_comun = True
        End If
        If todo Then
            If Not Me.Validar_Cupos_Again(clave_materia, Me.DGVConfirmar) Then
                Return False
            End If
        End If

        Return True
    End Function


    ''' <summary>
    ''' This only changes '.' to ':' in HOR. English rows get no saturation colouring and so
    ''' keep ReadOnly unset.
    ''' </summary>
    Public Function Actualiza_Grupos_Saturados_INGLES(ByRef dgv_confirmar As DataGridView) As Boolean
        Dim hora As String = ""
        For x As Integer = 0 To dgv_confirmar.Rows.Count - 1
            hora = CStr(dgv_confirmar.Rows.Item(x).Cells(POS_DATAGRID.HOR).Value)
            hora = hora.Replace(".", ":")
            dgv_confirmar.Rows.Item(x).Cells(POS_DATAGRID.HOR).Value = hora
        Next

        Return True
    End Function


#Region "constante"
    Private Const SUPERVISOR As String = "supervisoresescolarvisual"
#End Region

#Region "enumeraciones"
    Private Enum ESTADO_LOG
        Entrar = 1
        Salir = 2
        Inscribir = 3
        Eliminar = 4
        Ver_Horario = 5
        Ver_Instrucciones = 6
        Enviar_Correo = 7
        Ver_Capacidades = 8
        Ocurrio_Error = 9
        InscribirxPaquete = 10
    End Enum
    Public Enum IDIOMA
        NO_SE = 0
        INGLES = 1
    End Enum
    ''' <summary>
    ''' The reason Validar_Lista_Espera sends with a waiting-list entry. NADA means no entry is
    ''' written.
    ''' </summary>
    Public Enum EVITA_INSCRIBIR
        NADA
        EMPALMADA
        SATURADA
        AMBAS
    End Enum
#End Region

#Region "variables_locales"
    ''' <summary>
    ''' es_comun and ds_comunes are reset at the start of each Load pass and set by
    ''' Volver_Generar_Capacidades.
    ''' </summary>
    Private tipo_alumno As String, es_comun As Boolean, ds_comunes As DataSet
    Dim str_usuario, str_grado As String, int_nivel_materia As Short, generacion As Short
    Dim grupo As String
    Dim idTipoElectiva As Short
    Private DT_cupoxMateria As DataTable
    Private clave_paquete As String = "", facultad As String
    Private inscripcionesAutorizaciones As ForAll.INSCRIPCIONES_AUTORIZACIONES
    Private claveGrupoInscritoAutorizaciones As String = ""
    Dim obj_proceso_realizar As ForAll.PROCESO_REALIZAR
    Dim id_logproceso As Short
    Dim id_logtramite As Short
    Dim pruebaINGLES As Boolean
#End Region

#Region "objetos_locales"
    Dim list_materias As ArrayList
    Dim DT_Ingles As DataTable
    Dim OBJ_COMPARTIDA As New ForAll
    Dim idTipoProceso As ForAll.PROCESO_CALENDARIO = ForAll.PROCESO_CALENDARIO.NINGUNO
    Dim idLogTramite As ForAll.LOGTRAMITE = ForAll.LOGTRAMITE.NINGUNO
    ''' <summary>
    ''' Set by the click handler from the teacher text and passed to Inserta_inscripcion_BD as a
    ''' Boolean English flag.
    ''' </summary>
    Dim objIdioma As IDIOMA = IDIOMA.NO_SE
#End Region

#Region "Manejo de Botones"

    Private Sub b_inscribir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles b_inscribir.Click
        InscribirMateria()
    End Sub

    Private Sub b_cancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles b_cancelar.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' The steps of FMateriaInscribirxHora.b_inscribir_Click: a marked group, a timetable clash
    ''' check against the stored enrolment, the workshop rule, then the enrolment itself, which is
    ''' skipped when the host only wants the chosen group back (noInsertarParaAutorizaciones). A
    ''' refused write re-reads the capacities and closes nothing.
    ''' </summary>
    Private Sub InscribirMateria()
        Dim indice As Short = -1, idIngles As Long = 0, msgerror As String = ""
        ' Only a marked row's presence is checked here. The hours, days, group and capacity used
        ' below are the fields the click handler last stored, not values read from row indice.
        If Not Busca_Renglones_DataGridView_Marcados(indice, idIngles) Then
            MessageBox.Show("Favor de marcar el grupo a INSCRIBIR", "AVISO", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If

        Dim verifica_empalme As New Verifica_Empalmes.CVerificaEmpalmes(My.Settings.escolarConnectionString)
        ' A non-empty result lists the stored subjects that overlap the marked group's days, hours
        ' and validity dates.
        Dim claves_gruposxmateria As String = verifica_empalme.Verifica_Empalme(hora_inicio_inscribir, hora_final_inscribir, dias_inscribir, clave_unica, cicloEscolarInscripcion.Ciclo, cicloEscolarInscripcion.Periodo, 1, plan, clave_carrera, generacion, vigencia_i, vigencia_f, modular)
        If claves_gruposxmateria <> "" Then
            MessageBox.Show("La Materia a Inscribir se empalma con: " & vbNewLine & vbNewLine & claves_gruposxmateria, "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If

        Dim obj_valida_inscrip_taller As New Valida_Inscripcion_Taller.CValidaInscripcionTaller(My.Settings.escolarConnectionString)
        ' A failed workshop check stops the enrolment here without a message from this form.
        If Not obj_valida_inscrip_taller.Valida_Inscripcion_Taller2(clave_materia, clave_carrera_materia_inscrita, rpe_profesor, cicloEscolarInscripcion.Ciclo, cicloEscolarInscripcion.Periodo, clave_unica, plan, obj_cupos, False, False, "", str_grado, int_nivel_materia, False, "NORMAL") Then
            Exit Sub
        End If

        If Not noInsertarParaAutorizaciones Then
            If Not OBJ_COMPARTIDA.Inserta_inscripcion_BD(clave_unica, clave_materia, clave_grupo, cicloEscolarInscripcion, clave_carrera, cupo, nivel_preinscrita, tipo_modalidad,
                                                         sqlconexion, es_comun, str_usuario, plan, generacion, ForAll.LOGAPLICACION.PREINSCRIPCION,
                                                         idLogTramite, ForAll.LOGPROCESO.INSCRIPCION, idTipoProceso,
                                                         clave_carrera_materia_inscrita, clave_materia_revalidada, idTipoElectiva, clave_paquete, objIdioma = IDIOMA.INGLES, msgerror, False) Then
                MessageBox.Show(msgerror, "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error)
                ' After a refused write, the capacities are re-read and the grid recoloured, which
                ' clears the tick. The dialog stays open so the user can pick another group.
                Volver_Generar_Capacidades(clave_materia, False, True)
                Exit Sub
            End If
            MessageBox.Show("La materia fue inscrita correctamente", "AVISO", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
        ' These are set whether or not the database write ran, so with
        ' noInsertarParaAutorizaciones the host still gets True and the chosen group key.
        edo_materia = 1
        bandera_inscribio = True
        Me.Close()
    End Sub

#End Region

#Region "transición de los botones"
    ''' <summary>
    ''' The authorization-mode button runs the same enrolment path as b_inscribir. The chosen mode
    ''' only affects the messages and the column layout.
    ''' </summary>
    Private Sub bRegistrar_Click(sender As Object, e As EventArgs) Handles bRegistrar.Click
        InscribirMateria()
    End Sub

    Private Sub bCancelar_Click(sender As Object, e As EventArgs) Handles bCancelar.Click
        Me.Close()
    End Sub
#End Region

End Class
