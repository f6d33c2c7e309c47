''' <summary>
''' Starts a fresh database stand-in on a free local port for each caller, so that what one test
''' writes is not seen by another.
''' </summary>
Public Module Base
    Public ReadOnly Ciclo As New Calcular_Ciclo_Periodo.CicloEscolar With {.Ciclo = "2026-2027", .Periodo = "01"}
    Public Const ALUMNO As String = "123456"

    Public Function NuevaBase(Optional ByRef base As EscolarStub.Procedimientos = Nothing) As String
        base = EscolarStub.Tds.Inicia(0, IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "escolar.xml"))
        Return "Data Source=127.0.0.1," & base.Puerto & ";Initial Catalog=escolar;User ID=escolar;Password=escolar;Pooling=false"
    End Function

    ''' <summary>
    ''' "materia-grupo" of each of the student's enrolments, as the library reads them back.
    ''' </summary>
    Public Function Inscritas(ByVal cadena As String) As String()
        Return New Compartida.ForAll().Consulta_InscripcionesxClaveUnica_BD(ALUMNO, Ciclo, False, "", 2013, "001", 2024, cadena).Rows.Cast(Of DataRow) _
               .Select(Function(r) CStr(r("clave_materia")) & "-" & CStr(r("clave_grupo"))).Distinct().ToArray()
    End Function
End Module
