Imports MateriasInscribir
Imports Compartida

''' <summary>
''' A short host: it does the school program's part for one dialog, with the student of the
''' stand-in's data, and prints what the dialog hands back.
''' Usage: Ejemplo.exe hora DIA HORA | materia CLAVE | ingles | registrar CLAVE | materias [PUERTO]
''' </summary>
Public Module Ejemplo
    ''' <summary>
    ''' The same cycle and period object goes to every dialog, and twice to the subject dialog.
    ''' </summary>
    Private ReadOnly ciclo As New Calcular_Ciclo_Periodo.CicloEscolar With {.Ciclo = "2026-2027", .Periodo = "01"}
    ''' <summary>
    ''' These fixed values are shared by every mode; PLAN is passed twice to the hour dialog.
    ''' </summary>
    Private Const ALUMNO As String = "123456", CARRERA As String = "001", PLAN As Short = 2013, GENERACION As Short = 2024

    Sub Main(ByVal args() As String)
        ' usados counts the arguments the mode consumes. "hora" takes the mode, a day and an hour
        ' (3). "materia" and "registrar" take the mode and a subject key (2). "ingles" and
        ' "materias" take only the mode (1). args must hold at least the mode, because args(0)
        ' throws when it is empty.
        Dim usados As Integer = If(args(0) = "hora", 3, If(args(0) = "materia" OrElse args(0) = "registrar", 2, 1))
        ' The argument after the mode's own is the port: "hora 2 9 14331" gives usados 3 and port
        ' "14331", while "ingles" alone gives the default "14330".
        Dim puerto As String = If(args.Length > usados, args(usados), "14330")
        Console.WriteLine(AbreDialogo(args, "Data Source=127.0.0.1," & puerto & ";Initial Catalog=escolar;User ID=escolar;Password=escolar"))
    End Sub

    ''' <summary>
    ''' A fresh catalogue of nine key/name pairs is built on each call; the function name serves as
    ''' the return variable.
    ''' </summary>
    Private Function Materias() As ArrayList
        Materias = New ArrayList
        For Each materia As String() In {({"1001", "CALCULO I"}), ({"1002", "FISICA I"}), ({"1003", "QUIMICA"}), ({"1004", "TALLER DE COMPUTO"}), ({"1005", "PROGRAMACION"}), ({"1006", "ESTADISTICA"}), ({"1008", "DIBUJO"}), ({"1010", "OPTATIVA I"}), ({"1020", "INGLES I"})}
            Materias.Add(New ForAll.MATERIA With {.ClaveMateria = materia(0), .Nombre = materia(1)})
        Next
    End Function

    ''' <summary>
    ''' Opens the dialog that args(0) names and returns, as text, what it handed back.
    ''' </summary>
    Public Function AbreDialogo(ByVal args() As String, ByVal cadena As String) As String
        Dim obj_compartida As New ForAll
        Select Case args(0)
            Case "hora"
                Dim preinscritas As New ArrayList
                For Each clave As String In {"1001", "1002", "1003", "1004", "1005", "1006", "1008"}
                    ' Each of the seven subjects is marked preinscribed, authorized and at level
                    ' 1, with its plan key equal to its own key.
                    preinscritas.Add(New ForAll.MAT_PRE_INSCRITAA With {.ClaveMateria = clave, .ClaveMateriaPlan = clave, .Autorizada = 1, .Nivel = 1})
                Next
                ' The same request list, for subject 1005, goes both to the constructor and to
                ' Muestra_Dialogo_Inscribir.
                Dim solicitadas As New ArrayList From {New ForAll.MAT_SOLICITA_ALTA With {.ClaveMateria = "1005"}}
                ' The point's X is the hour and Y the day: "hora 3 9" gives Point(9, 3), "9:00"
                ' and "DIA 3". A non-numeric day or hour throws at CInt.
                Dim dialogo As New FMateriaInscribirxHora(ALUMNO, New SqlConnection(cadena), ciclo, CARRERA, preinscritas, New Point(CInt(args(2)), CInt(args(1))), obj_compartida, _
                                                          args(2) & ":00", "DIA " & args(1), ForAll.TIPOS_PROCESOS.INSCRIPCION, solicitadas, "", New ArrayList, "REGULAR", PLAN, 0, _
                                                          FMateriaInscribirxHora.PROCESO_FINAL_REALIZAR.I_INSCRIPCION, Materias(), New ArrayList, PLAN, cadena, ForAll.MODALIDAD.NORMAL, _
                                                          "015", "escolar", "", 1, GENERACION)
                Dim grupos As ArrayList = Nothing, inscritas As New ArrayList
                Dim inscribio As Boolean = dialogo.Muestra_Dialogo_Inscribir(grupos, Nothing, inscritas, Cursors.Default, solicitadas)
                ' grupos prints as empty when it is still Nothing after the call. Each group
                ' prints as materia-grupo and each enrolled subject as clave-grupo:Edo.
                Return "inscribio=" & inscribio & " grupos=" & If(grupos Is Nothing, "", String.Join(",", grupos.Cast(Of ForAll.GRUPO_INSCRITO).Select(Function(g) g.clave_materia & "-" & g.clave_grupo))) & _
                       " inscritas=" & String.Join(",", inscritas.Cast(Of ForAll.MAT_INSCRITA).Select(Function(m) m.ClaveMateria & "-" & m.ClaveGrupo & ":" & m.Edo))
            Case "materias"
                ' Two revalidated subjects, 1011 and 1012, both count toward the elective 1010.
                Dim revalidadas As New ArrayList From {New ForAll.MAT_REV_USADAA("1011", "1010", 0, 0, False), New ForAll.MAT_REV_USADAA("1012", "1010", 0, 0, False)}
                Dim dialogo As New FMateriaInscribirxMaterias(ALUMNO, New Collection From {"1010"}, New SqlConnection(cadena), ciclo, CARRERA, ForAll.TIPO_MODALIDAD_PRE.MATERIA_ELECTIVA_OPTATIVA, "OPTATIVA I", _
                                                              0, 1, ForAll.EDO_INSCRIPCION.INSCRITA, "", "REGULAR", PLAN, cadena, "escolar", "", 1, GENERACION, revalidadas, 0)
                Dim edo As ForAll.EDOMATERIAS, grupo1 As String = "", grupo2 As String = ""
                Dim inscribio As Boolean = dialogo.Muestra_Dialogo_Inscribir(Nothing, Cursors.Default, edo, grupo1, grupo2)
                ' edo prints as its integer value.
                Return "inscribio=" & inscribio & " grupos=" & grupo1 & "," & grupo2 & " edo=" & CInt(edo)
            Case Else
                ' materia, ingles and registrar: the subject dialog in its three modes.
                Dim ingles As Boolean = args(0) = "ingles", registrar As Boolean = args(0) = "registrar"
                ' "ingles" always uses 1020, the catalogue's INGLES I, and ignores args(1).
                Dim clave As String = If(ingles, "1020", args(1))
                ' Only "registrar" asks for TEMPORAL_POR_INDICACIONES authorization; the other two
                ' modes pass NINGUNA.
                Dim dialogo As New FMateriaInscribirxMateria(ALUMNO, New Collection From {clave}, New SqlConnection(cadena), CARRERA, 0, "", 0, 1, ForAll.EDO_INSCRIPCION.INSCRITA, _
                                                             clave, "REGULAR", PLAN, cadena, "escolar", "", 1, GENERACION, 0, "015", _
                                                             If(registrar, ForAll.INSCRIPCIONES_AUTORIZACIONES.TEMPORAL_POR_INDICACIONES, ForAll.INSCRIPCIONES_AUTORIZACIONES.NINGUNA), "", _
                                                             ciclo, ciclo, ForAll.PROCESO_REALIZAR.INSCRIPCION, 0, 0, False, Materias(), Nothing)
                Dim edo As ForAll.EDOMATERIAS, grupo As String = "", saturado As Boolean
                ' The registrar and ingles flags select the mode, and only inscribio, grupo and
                ' edo are printed.
                Dim inscribio As Boolean = dialogo.Muestra_Dialogo_Inscribir(Nothing, Cursors.Default, edo, grupo, "", registrar, ingles, saturado)
                Return "inscribio=" & inscribio & " grupo=" & grupo & " edo=" & CInt(edo)
        End Select
    End Function
End Module
