' STAND-IN: a small replacement for the school's SQL Server database, for development and tests.
' It speaks just enough TDS for SqlClient (pre-login without encryption, login, RPC calls of stored
' procedures with typed parameters, result sets and errors) and serves only the stored procedures
' that the library calls (Procedimientos.vb). No SQL text is parsed.
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text

Public Module Tds

    ''' <summary>
    ''' Usage: EscolarStub.exe PORT [DATA_FILE]. Listens on 127.0.0.1 until the process ends.
    ''' </summary>
    Sub Main(ByVal args() As String)
        Dim datos As String = If(args.Length > 1, args(1), Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "escolar.xml"))
        Console.WriteLine("Escuchando en 127.0.0.1:" & Inicia(CInt(args(0)), datos).Puerto)
        Threading.Thread.Sleep(Threading.Timeout.Infinite)
    End Sub

    ''' <summary>
    ''' Loads the data file and serves connections on a background thread. Port 0 takes a free
    ''' one; the answer's Puerto tells which.
    ''' </summary>
    Public Function Inicia(ByVal puerto As Integer, ByVal datos As String) As Procedimientos
        Dim base As New Procedimientos(datos)
        Dim escucha As New TcpListener(IPAddress.Loopback, puerto)
        escucha.Start()
        Dim hilo As New Threading.Thread(Sub()
                                             Do
                                                 Dim cliente As TcpClient = escucha.AcceptTcpClient()
                                                 Dim sesion As New Threading.Thread(Sub() Atiende(cliente, base))
                                                 sesion.IsBackground = True
                                                 sesion.Start()
                                             Loop
                                         End Sub)
        hilo.IsBackground = True
        hilo.Start()
        base.Puerto = CType(escucha.LocalEndpoint, IPEndPoint).Port
        Return base
    End Function

    Private Sub Atiende(ByVal cliente As TcpClient, ByVal base As Procedimientos)
        Using cliente
            Dim flujo As NetworkStream = cliente.GetStream()
            Try
                Do
                    Dim tipo As Byte
                    Dim mensaje() As Byte = LeeMensaje(flujo, tipo)
                    If mensaje Is Nothing Then Exit Do
                    Select Case tipo
                        Case &H12 ' PRELOGIN
                            Envia(flujo, RespuestaPrelogin())
                        Case &H10 ' LOGIN7
                            Envia(flujo, RespuestaLogin())
                        Case &H3 ' RPC
                            Envia(flujo, EjecutaRpc(mensaje, base))
                        Case &H6 ' ATTENTION
                            Dim r As New MemoryStream
                            Done(r, &HFD, &H20, 0)
                            Envia(flujo, r.ToArray())
                        Case Else
                            Dim r As New MemoryStream
                            ErrorToken(r, "Solo se atienden procedimientos almacenados")
                            Done(r, &HFD, &H2, 0)
                            Envia(flujo, r.ToArray())
                    End Select
                Loop
            Catch ex As IOException
            End Try
        End Using
    End Sub

#Region "PAQUETES"
    ''' <summary>
    ''' Joins the packets of one message (up to the one with the end-of-message bit). Nothing when
    ''' the client closed the connection.
    ''' </summary>
    Private Function LeeMensaje(ByVal flujo As Stream, ByRef tipo As Byte) As Byte()
        Dim mensaje As New MemoryStream
        Do
            Dim cabecera(7) As Byte
            If Not LeeExacto(flujo, cabecera, 8) Then Return Nothing
            tipo = cabecera(0)
            Dim largo As Integer = cabecera(2) * 256 + cabecera(3) - 8
            Dim cuerpo(largo - 1) As Byte
            If Not LeeExacto(flujo, cuerpo, largo) Then Return Nothing
            mensaje.Write(cuerpo, 0, largo)
            If (cabecera(1) And 1) = 1 Then Return mensaje.ToArray()
        Loop
    End Function

    Private Function LeeExacto(ByVal flujo As Stream, ByVal destino() As Byte, ByVal largo As Integer) As Boolean
        Dim leidos As Integer = 0
        While leidos < largo
            Dim n As Integer = flujo.Read(destino, leidos, largo - leidos)
            If n = 0 Then Return False
            leidos += n
        End While
        Return True
    End Function

    ''' <summary>
    ''' Sends a tabular response in packets of at most 4096 bytes.
    ''' </summary>
    Private Sub Envia(ByVal flujo As Stream, ByVal datos() As Byte)
        Dim posicion As Integer = 0, numero As Byte = 1
        Do
            Dim parte As Integer = Math.Min(4088, datos.Length - posicion)
            Dim ultimo As Boolean = posicion + parte = datos.Length
            Dim paquete(parte + 7) As Byte
            paquete(0) = 4
            paquete(1) = If(ultimo, 1, 0)
            paquete(2) = CByte((parte + 8) >> 8)
            paquete(3) = CByte((parte + 8) And &HFF)
            paquete(6) = numero
            Array.Copy(datos, posicion, paquete, 8, parte)
            flujo.Write(paquete, 0, paquete.Length)
            posicion += parte
            numero = CByte((numero + 1) Mod 256)
            If ultimo Then Exit Do
        Loop
    End Sub
#End Region

#Region "RESPUESTAS"
    Private Function RespuestaPrelogin() As Byte()
        ' VERSION, ENCRYPTION (not supported) and the terminator.
        Return {0, 0, 11, 0, 6, 1, 0, 17, 0, 1, &HFF, 15, 0, 0, 0, 0, 0, 2}
    End Function

    Private Function RespuestaLogin() As Byte()
        Dim r As New MemoryStream
        ' ENVCHANGE: SQL collation Latin1 (LCID 1033, code page 1252); SqlClient sends it back with
        ' every character parameter.
        Escribe(r, &HE3, 8, 0, 7, 5, 9, 4, &HD0, 0, &H34, 0)
        Dim nombre() As Byte = Encoding.Unicode.GetBytes("EscolarStub")
        r.WriteByte(&HAD)
        EscribeCorto(r, CShort(10 + nombre.Length))
        Escribe(r, 1, &H74, 0, 0, 4, CByte(nombre.Length \ 2))
        r.Write(nombre, 0, nombre.Length)
        Escribe(r, 1, 0, 0, 0)
        Done(r, &HFD, 0, 0)
        Return r.ToArray()
    End Function

    ''' <summary>
    ''' Reads the procedure name and its parameters, runs it and returns its tables, or an error
    ''' token when the procedure fails or is not served.
    ''' </summary>
    Private Function EjecutaRpc(ByVal mensaje() As Byte, ByVal base As Procedimientos) As Byte()
        Dim lector As New BinaryReader(New MemoryStream(mensaje), Encoding.Unicode)
        lector.ReadBytes(lector.ReadInt32() - 4)
        Dim largo As Integer = lector.ReadUInt16()
        Dim nombre As String = If(largo = &HFFFF, "#" & lector.ReadUInt16(), New String(lector.ReadChars(largo)))
        lector.ReadUInt16()
        Dim parametros As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
        While lector.BaseStream.Position < lector.BaseStream.Length
            Dim nombre_parametro As String = New String(lector.ReadChars(lector.ReadByte()))
            lector.ReadByte()
            parametros(nombre_parametro) = LeeValor(lector)
        End While
        Dim r As New MemoryStream
        Try
            Dim tablas As List(Of DataTable) = base.Ejecuta(nombre, parametros)
            For Each tabla As DataTable In tablas
                EscribeTabla(r, tabla)
            Next
            Escribe(r, &H79, 0, 0, 0, 0)
            Done(r, &HFE, 0, 0)
        Catch ex As Exception
            ErrorToken(r, ex.Message)
            Done(r, &HFE, 2, 0)
        End Try
        Return r.ToArray()
    End Function

    ''' <summary>
    ''' The value of one RPC parameter, after its TYPE_INFO: Int, Bit, DateTime and the character
    ''' types. DBNull for a null value.
    ''' </summary>
    Private Function LeeValor(ByVal lector As BinaryReader) As Object
        Dim tipo As Byte = lector.ReadByte()
        Select Case tipo
            Case &H26, &H68, &H6F ' INTN, BITN, DATETIMN
                lector.ReadByte()
                Dim largo As Integer = lector.ReadByte()
                If largo = 0 Then Return DBNull.Value
                Dim bytes() As Byte = lector.ReadBytes(largo)
                If tipo = &H68 Then Return bytes(0) <> 0
                If tipo = &H6F Then Return New Date(1900, 1, 1).AddDays(BitConverter.ToInt32(bytes, 0)).AddMilliseconds(BitConverter.ToUInt32(bytes, 4) * 10 / 3)
                Return CInt(If(largo = 8, BitConverter.ToInt64(bytes, 0), If(largo = 4, BitConverter.ToInt32(bytes, 0), If(largo = 2, BitConverter.ToInt16(bytes, 0), bytes(0)))))
            Case &HAF, &HA7, &HE7, &HEF ' CHAR, VARCHAR, NVARCHAR, NCHAR
                lector.ReadUInt16()
                lector.ReadBytes(5)
                Dim largo As Integer = lector.ReadUInt16()
                If largo = &HFFFF Then Return DBNull.Value
                Dim bytes() As Byte = lector.ReadBytes(largo)
                Dim texto As String = If(tipo = &HE7 OrElse tipo = &HEF, Encoding.Unicode.GetString(bytes), Encoding.GetEncoding(1252).GetString(bytes))
                Return texto.TrimEnd()
        End Select
        Throw New NotSupportedException("Tipo de parámetro no atendido: " & tipo)
    End Function

    ''' <summary>
    ''' COLMETADATA, one ROW a row and DONEINPROC. Integer columns go as INTN, Boolean as BITN and
    ''' every other one as NVARCHAR.
    ''' </summary>
    Private Sub EscribeTabla(ByVal r As MemoryStream, ByVal tabla As DataTable)
        r.WriteByte(&H81)
        EscribeCorto(r, CShort(tabla.Columns.Count))
        For Each columna As DataColumn In tabla.Columns
            Escribe(r, 0, 0, 0, 0, 1, 0)
            If columna.DataType Is GetType(Integer) Then
                Escribe(r, &H26, 4)
            ElseIf columna.DataType Is GetType(Boolean) Then
                Escribe(r, &H68, 1)
            Else
                Escribe(r, &HE7, &H40, &H1F, 9, 4, &HD0, 0, &H34)
            End If
            EscribeTexto(r, columna.ColumnName, False)
        Next
        For Each renglon As DataRow In tabla.Rows
            r.WriteByte(&HD1)
            For Each columna As DataColumn In tabla.Columns
                Dim valor As Object = renglon(columna)
                If columna.DataType Is GetType(Integer) Then
                    If valor Is DBNull.Value Then r.WriteByte(0) Else r.WriteByte(4) : r.Write(BitConverter.GetBytes(CInt(valor)), 0, 4)
                ElseIf columna.DataType Is GetType(Boolean) Then
                    If valor Is DBNull.Value Then r.WriteByte(0) Else Escribe(r, 1, If(CBool(valor), 1, 0))
                ElseIf valor Is DBNull.Value Then
                    Escribe(r, &HFF, &HFF)
                Else
                    Dim bytes() As Byte = Encoding.Unicode.GetBytes(CStr(valor))
                    EscribeCorto(r, CShort(bytes.Length))
                    r.Write(bytes, 0, bytes.Length)
                End If
            Next
        Next
        Done(r, &HFF, &H11, tabla.Rows.Count)
    End Sub

    Private Sub ErrorToken(ByVal r As MemoryStream, ByVal mensaje As String)
        Dim cuerpo As New MemoryStream
        cuerpo.Write(BitConverter.GetBytes(50000), 0, 4)
        Escribe(cuerpo, 1, 16)
        EscribeTexto(cuerpo, mensaje, True)
        EscribeTexto(cuerpo, "EscolarStub", False)
        EscribeTexto(cuerpo, "", False)
        cuerpo.Write(BitConverter.GetBytes(1), 0, 4)
        r.WriteByte(&HAA)
        EscribeCorto(r, CShort(cuerpo.Length))
        cuerpo.WriteTo(r)
    End Sub

    Private Sub Done(ByVal r As MemoryStream, ByVal token As Byte, ByVal estado As Short, ByVal renglones As Long)
        r.WriteByte(token)
        EscribeCorto(r, estado)
        EscribeCorto(r, 0)
        r.Write(BitConverter.GetBytes(renglones), 0, 8)
    End Sub

    Private Sub Escribe(ByVal r As Stream, ByVal ParamArray bytes() As Byte)
        r.Write(bytes, 0, bytes.Length)
    End Sub

    Private Sub EscribeCorto(ByVal r As Stream, ByVal valor As Short)
        r.Write(BitConverter.GetBytes(valor), 0, 2)
    End Sub

    ''' <summary>
    ''' UCS-2 text preceded by its length in characters: one byte (B_VARCHAR) or two (US_VARCHAR).
    ''' </summary>
    Private Sub EscribeTexto(ByVal r As Stream, ByVal texto As String, ByVal largo_corto As Boolean)
        If largo_corto Then EscribeCorto(r, CShort(texto.Length)) Else r.WriteByte(CByte(texto.Length))
        Dim bytes() As Byte = Encoding.Unicode.GetBytes(texto)
        r.Write(bytes, 0, bytes.Length)
    End Sub
#End Region

End Module
