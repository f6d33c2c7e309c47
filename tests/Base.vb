''' <summary>
''' Starts a fresh database stand-in on a free local port for each caller, so that what one test
''' writes is not seen by another.
''' </summary>
Public Module Base
    Public ReadOnly Ciclo As New Calcular_Ciclo_Periodo.CicloEscolar With {.Ciclo = "2026-2027", .Periodo = "01"}
    Public Const ALUMNO As String = "123456"

    Public Function NuevaBase() As String
        Dim escucha As Net.Sockets.TcpListener = EscolarStub.Tds.Inicia(0, IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "escolar.xml"))
        Return "Data Source=127.0.0.1," & CType(escucha.LocalEndpoint, Net.IPEndPoint).Port & ";Initial Catalog=escolar;User ID=escolar;Password=escolar;Pooling=false"
    End Function
End Module
