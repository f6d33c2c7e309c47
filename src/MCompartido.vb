' Shared helpers for screens that list subject groups. They build an empty DataTable for the
' groups, put a 1/0 checkbox column at the front of a DataGridView, fill a table from a stored
' procedure, and compare a grid row's days, hours and validity dates with a row already held.
' POS_DATAGRID indexes grid cells once the checkbox column sits at position 0, so each value is
' the matching table column's index plus one. CeldaMarcado is the cell template of that checkbox
' column. MessageBoxx centres the next standard dialog over its owner form by searching for it
' through the owner's message queue.
Imports System.Windows.Forms
Imports System.Drawing
Imports System.Data.SqlClient

Module MCompartido

    ''' <summary>
    ''' Back colour given to the template cell's style when the checkbox column is built, so new
    ''' checkbox cells start with this colour.
    ''' </summary>
    Friend color_desmarcado As Color = Color.White

#Region "DATATABLES"
    ''' <summary>
    ''' Column order here matters: with the checkbox column inserted at grid position 0,
    ''' clave_materia lines up with POS_DATAGRID.CVE_MAT (1) and modular with MODULAR (23). This
    ''' holds when the grid's remaining columns follow this table's order.
    ''' </summary>
    Friend Function Crea_Columnas_DataTablexCodigo() As DataTable
        '' DATATABLES
        Crea_Columnas_DataTablexCodigo = New DataTable("Datos")
        ' Columns built with nulos False must get a value in every row, because AllowDBNull False
        ' makes adding a row that leaves them empty raise an error.
        Crea_Columnas_DataTablexCodigo.Columns.Add(AgregarColumna("clave_materia", "System.String", False, False))
        Crea_Columnas_DataTablexCodigo.Columns.Add(AgregarColumna("clave_grupo", "System.String", False, False))
        Crea_Columnas_DataTablexCodigo.Columns.Add(AgregarColumna("cve_gpo", "System.String", False, False))
        Crea_Columnas_DataTablexCodigo.Columns.Add(AgregarColumna("materia", "System.String", False, False))
        Crea_Columnas_DataTablexCodigo.Columns.Add(AgregarColumna("rpe_profesor", "System.String", False, False))
        Crea_Columnas_DataTablexCodigo.Columns.Add(AgregarColumna("profesor", "System.String", False, False))
        Crea_Columnas_DataTablexCodigo.Columns.Add(AgregarColumna("dias", "System.String", False, False))
        Crea_Columnas_DataTablexCodigo.Columns.Add(AgregarColumna("horario", "System.String", False, False))
        Crea_Columnas_DataTablexCodigo.Columns.Add(AgregarColumna("hora_inicio", "System.String", False, False))
        Crea_Columnas_DataTablexCodigo.Columns.Add(AgregarColumna("hora_final", "System.String", False, False))
        Crea_Columnas_DataTablexCodigo.Columns.Add(AgregarColumna("salon", "System.String", False, False))
        Crea_Columnas_DataTablexCodigo.Columns.Add(AgregarColumna("capacidad", "System.Int32", True, False))
        Crea_Columnas_DataTablexCodigo.Columns.Add(AgregarColumna("inscritos", "System.Int32", True, False))
        Crea_Columnas_DataTablexCodigo.Columns.Add(AgregarColumna("clave_carrera", "System.String", False, False))
        Crea_Columnas_DataTablexCodigo.Columns.Add(AgregarColumna("cupoxMateria", "System.Int32", True, False))
        Crea_Columnas_DataTablexCodigo.Columns.Add(AgregarColumna("inscritosxcarrera", "System.Int32", True, False))
        Crea_Columnas_DataTablexCodigo.Columns.Add(AgregarColumna("Solicitudes", "System.String", True, False))
        Crea_Columnas_DataTablexCodigo.Columns.Add(AgregarColumna("Sobrecupo", "System.String", True, False))
        Crea_Columnas_DataTablexCodigo.Columns.Add(AgregarColumna("clave_paquete", "System.String", False, False))
        Crea_Columnas_DataTablexCodigo.Columns.Add(AgregarColumna("empalma", "System.String", False, False))
        Crea_Columnas_DataTablexCodigo.Columns.Add(AgregarColumna("vigencia_inicial", "System.String", False, False))
        Crea_Columnas_DataTablexCodigo.Columns.Add(AgregarColumna("vigencia_final", "System.String", False, False))
        Crea_Columnas_DataTablexCodigo.Columns.Add(AgregarColumna("modular", "System.Boolean", True, False))
    End Function
#End Region

#Region "COLUMNAS"
    ''' <summary>
    ''' tipo must be a full type name such as "System.Int32", which Type.GetType resolves from the
    ''' core library. nulos becomes AllowDBNull and lectura becomes ReadOnly.
    ''' </summary>
    Private Function AgregarColumna(ByVal nombre As String, ByVal tipo As String, ByVal nulos As Boolean, ByVal lectura As Boolean) As DataColumn
        AgregarColumna = New DataColumn(nombre)
        AgregarColumna.DataType = Type.GetType(tipo)
        AgregarColumna.AllowDBNull = nulos
        AgregarColumna.ReadOnly = lectura
    End Function
#End Region

#Region "GRID VIEWS "

    ''' <summary>
    ''' The column is inserted at index 0, which is what makes POS_DATAGRID.MARCAR equal 0 and
    ''' shifts every other column one place to the right.
    ''' </summary>
    Friend Sub Inserta_Columna_CheckBox_DataGridView(ByVal nombre As String, ByRef dgv As DataGridView)
        Dim dgvc As New DataGridViewCheckBoxColumn
        With dgvc
            .HeaderText = nombre
            .Name = nombre
            .AutoSizeMode = DataGridViewAutoSizeColumnMode.DisplayedCells
            .FlatStyle = FlatStyle.Standard
            ' CeldaMarcado is set before the style line that follows, so the back colour lands on
            ' the new template's own style.
            .CellTemplate = New CeldaMarcado()
            .CellTemplate.Style.BackColor = color_desmarcado
            .ThreeState = False
            ' Checked cells hold the integer 1 and unchecked cells hold 0, not True and False.
            ' Code reading the cell must compare with these values.
            .TrueValue = 1
            .FalseValue = 0
        End With
        dgv.Columns.Insert(0, dgvc)
        dgv.ClearSelection()
    End Sub

    Public Enum POS_DATAGRID As Integer
        MARCAR
        CVE_MAT
        CVE_GPO
        CVE_GPO_MOSTRAR
        MAT
        RPE
        PROF
        DIAS
        HOR
        HINI
        HFIN
        SALON
        CAP
        INS
        CVE_CAR
        CAP_COM
        INS_COM
        SOLICITUDES
        SOBRECUPO
        CVE_PAQUETE
        EMPALMA
        VIGENCIA_I
        VIGENCIA_F
        MODULAR
    End Enum

#End Region

#Region "FUNCIONES DE MATERIAS INSCRITAS"

    ''' <summary>
    ''' Returns True as soon as any single character of dias_horarios appears anywhere in
    ''' dias_inscritos. For example, "LM" against "MJ" is True because of M. An empty dias_horarios
    ''' gives False.
    ''' </summary>
    Friend Function Existe_Dias(ByVal dias_inscritos As String, ByVal dias_horarios As String) As Boolean
        For i As Int16 = 0 To dias_horarios.Length - 1
            If dias_inscritos.Contains(dias_horarios(i)) Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' hubo_error is only ever set to True here, so the caller must reset it first. The connection
    ''' is opened and closed inside this method, so it must be closed on entry. If it is already
    ''' open, Open throws and control lands in the Catch.
    ''' </summary>
    Friend Sub Consulta_Inscritos_Materia_Grupo_BD( _
                    ByVal clave_materia As String, _
                    ByVal cicloEscolar As Calcular_Ciclo_Periodo.CicloEscolar, _
                    ByRef hubo_error As Boolean, _
                    ByVal sqlconexion As SqlConnection, _
                    ByRef DT_inscritos As DataTable, _
                    ByVal plan As Int16, _
                    ByVal carrera As String, _
                    ByVal generacion As Int16)
        Dim SDA As New SqlDataAdapter("Consulta_Num_Inscritos_Materia_Grupo2", sqlconexion)
        SDA.SelectCommand.CommandType = CommandType.StoredProcedure

        ' Each parameter is added and then given its value by name. The stored procedure expects
        ' all six parameters.
        SDA.SelectCommand.Parameters.Add("@clave", SqlDbType.Int, 5)
        SDA.SelectCommand.Parameters("@clave").Value = clave_materia

        SDA.SelectCommand.Parameters.Add("@ciclo", SqlDbType.Char, 9)
        SDA.SelectCommand.Parameters("@ciclo").Value = cicloEscolar.Ciclo

        SDA.SelectCommand.Parameters.Add("@periodo", SqlDbType.Char, 2)
        SDA.SelectCommand.Parameters("@periodo").Value = cicloEscolar.Periodo

        SDA.SelectCommand.Parameters.Add("@plan", SqlDbType.Int, 4)
        SDA.SelectCommand.Parameters("@plan").Value = plan

        SDA.SelectCommand.Parameters.Add("@carrera", SqlDbType.Char, 3)
        SDA.SelectCommand.Parameters("@carrera").Value = carrera

        SDA.SelectCommand.Parameters.Add("@generacion", SqlDbType.Int, 4)
        SDA.SelectCommand.Parameters("@generacion").Value = generacion

        Try
            sqlconexion.Open()
            ' Any table passed in is disposed and replaced, so the caller's earlier reference is
            ' no longer usable after the call.
            If Not DT_inscritos Is Nothing Then
                DT_inscritos.Dispose()
                DT_inscritos = Nothing
            End If
            DT_inscritos = New DataTable
            SDA.Fill(DT_inscritos)
            SDA.Dispose()
            sqlconexion.Close()

            If Not DT_inscritos Is Nothing Then
                If DT_inscritos.Rows.Count > 0 Then
                    ' A first cell of -1 is how the procedure reports failure. In that case the
                    ' table is dropped and hubo_error is raised. Any other first value keeps the
                    ' filled table and returns.
                    If DT_inscritos.Rows(0).Item(0) <> -1 Then Exit Sub
                    If DT_inscritos.Rows(0).Item(0) = -1 Then
                        hubo_error = True
                        DT_inscritos = Nothing
                        Exit Sub
                    End If
                ElseIf DT_inscritos.Rows.Count = 0 Then
                    DT_inscritos = Nothing
                    Exit Sub
                End If
            End If
        Catch ex As Exception
            hubo_error = True
            MessageBox.Show("Ocurrió un Error al Consultar los Alumnos Inscritos", "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        ' Control reaches this point only after the Catch, because every path through the Try
        ' exits early. The cleanup closes the connection, marks the error and returns no table.
        If sqlconexion.State = ConnectionState.Open Then
            sqlconexion.Close()
        End If
        SDA.Dispose()
        sqlconexion.Close()
        hubo_error = True
        DT_inscritos = Nothing
    End Sub

    ''' <summary>
    ''' Hour strings are turned into minutes, so "7" becomes 420. The checks run in order and the
    ''' first match wins. Example: enrolled 7 to 9 (420 to 540) and new 8 to 10 (480 to 600) fail
    ''' the earlier tests and return ABARCA_UNA_HORA. New 9 to 11 returns ESTA_DESPUES_HORA_FINAL,
    ''' so touching ends do not count as overlap.
    ''' </summary>
    Friend Function Existe_Horario_Empalmado(ByVal materiaInscrita As DataRow, ByVal materiaxInscribir As DataGridViewRow) As HORA
        Dim hor_m_ini As Double = CDbl(materiaInscrita("hora_inicio")) * 60
        Dim hor_m_fin As Double = CDbl(materiaInscrita("hora_final")) * 60
        Dim hor_x_ins_ini As Double = CDbl(materiaxInscribir.Cells(POS_DATAGRID.HINI).Value) * 60
        Dim hor_x_ins_fin As Double = CDbl(materiaxInscribir.Cells(POS_DATAGRID.HFIN).Value) * 60
        ' When both subjects are modular with validity periods that do not overlap, every hour
        ' test is skipped and the result is ESTA_FUERA_HORAS.
        Dim varios As Boolean = VerificaMateriasModulares(materiaInscrita, materiaxInscribir)
        If varios = False Then
            'Si las horas Son Iguales 
            If hor_x_ins_ini = hor_m_ini AndAlso hor_x_ins_fin = hor_m_fin Then Return HORA.ESTA_IGUAL
            ''Si esta entre las horas 
            If hor_x_ins_ini >= hor_m_ini AndAlso hor_x_ins_fin <= hor_m_fin Then Return HORA.ESTA_ENMEDIO
            'Si esta antes de la Hora Inicial 
            If hor_x_ins_fin <= hor_m_ini Then Return HORA.ESTA_ANTES_HORA_INICIAL
            'Si esta despues de la hora Final 
            If hor_x_ins_ini >= hor_m_fin Then Return HORA.ESTA_DESPUES_HORA_FINAL
            'Si esta antes de la hora Inicial y de la Hora Final Si no acabo 
            If hor_x_ins_ini <= hor_m_ini AndAlso hor_x_ins_fin >= hor_m_fin Then Return HORA.ESTA_ANTES_HORA_INICIAL_DESPUES_HORA_FINAL
            'Si abarca 
            If hor_m_ini <= hor_x_ins_ini AndAlso hor_x_ins_ini <= hor_m_fin OrElse hor_m_ini <= hor_x_ins_fin AndAlso hor_x_ins_fin <= hor_m_fin Then Return HORA.ABARCA_UNA_HORA
        End If
        Return HORA.ESTA_FUERA_HORAS
    End Function

    Public Enum HORA As Integer
        ESTA_FUERA_HORAS
        ESTA_ENMEDIO
        ESTA_DESPUES_HORA_FINAL
        ESTA_ANTES_HORA_INICIAL
        ESTA_ANTES_HORA_INICIAL_DESPUES_HORA_FINAL
        ESTA_IGUAL
        ABARCA_UNA_HORA
    End Enum

    ''' <summary>
    ''' Returns True only when both rows are modular and one validity period ends strictly before
    ''' the other begins. Periods that share a day, or any non-modular row, give False.
    ''' </summary>
    Private Function VerificaMateriasModulares(ByVal materiaInscrita As DataRow, ByVal materiaxInscribir As DataGridViewRow)
        Dim vigencia_inicial1 As Date = CDate(materiaInscrita("vigencia_inicial"))
        Dim vigencia_final1 As Date = CDate(materiaInscrita("vigencia_final"))
        Dim modular1 As Boolean = CBool(materiaInscrita("modular"))

        Dim vigencia_inicial2 As Date = CDate(materiaxInscribir.Cells(POS_DATAGRID.VIGENCIA_I).Value)
        Dim vigencia_final2 As Date = CDate(materiaxInscribir.Cells(POS_DATAGRID.VIGENCIA_F).Value)
        Dim modular2 As Boolean = CBool(materiaxInscribir.Cells(POS_DATAGRID.MODULAR).Value)

        ' verificamos si la Materia Que se Esta Inscribiendo es Modular
        If modular1 AndAlso modular2 Then
            ' 10-Feb-2009  15-Jun-2009
            ' 16-Jun-2009  24-Jun-2009
            If vigencia_inicial1 > vigencia_final2 OrElse vigencia_final1 < vigencia_inicial2 Then Return True
        End If
        Return False
    End Function

#End Region

End Module

''' <summary>
''' The checkbox cell of the Marcado column, made to behave under Mono as it does under .NET: a
''' clone gets a style of its own (Mono shares the template's, so colouring one row's checkbox
''' coloured them all), and a click switches the value between FalseValue and TrueValue before
''' CellContentClick is raised (Mono only flips the box on screen and commits the click later, so
''' the forms read the old value, and commits True or False instead of TrueValue or FalseValue).
''' </summary>
Friend Class CeldaMarcado
    Inherits DataGridViewCheckBoxCell

    Public Overrides Function Clone() As Object
        Dim celda As DataGridViewCell = CType(MyBase.Clone(), DataGridViewCell)
        ' The new cell's style is copied from the source cell's style.
        celda.Style = New DataGridViewCellStyle(Style)
        Return celda
    End Function

    Protected Overrides Sub OnContentClick(ByVal e As DataGridViewCellEventArgs)
        ' Read-only cells keep their value. Because the value is set here, handlers of
        ' CellContentClick already see the toggled 1 or 0.
        If Not Me.ReadOnly Then Value = If(Equals(Value, TrueValue), FalseValue, TrueValue)
    End Sub

    ' When the current cell moves on, Mono commits the box's on-screen state; these two make that
    ' commit hand back the value the cell already holds.
    Public Overrides Function GetEditingCellFormattedValue(ByVal context As DataGridViewDataErrorContexts) As Object
        Return Equals(Value, TrueValue)
    End Function

    Public Overrides Function ParseFormattedValue(ByVal formattedValue As Object, ByVal cellStyle As DataGridViewCellStyle, ByVal formattedValueTypeConverter As System.ComponentModel.TypeConverter, ByVal valueTypeConverter As System.ComponentModel.TypeConverter) As Object
        ' Completes the round trip. A value of 1 is shown as True and read back as TrueValue (1),
        ' and a value of 0 is read back as FalseValue (0).
        Return If(CBool(formattedValue), TrueValue, FalseValue)
    End Function
End Class

#Region " MESSAGE BOX FORMS "

''' <summary>
''' Build it with the owner form just before showing a message box, and dispose it afterwards so
''' that search calls still queued stop.
''' </summary>
Public Class MessageBoxx
    Implements IDisposable
    Dim mTries As Integer = 0
    Dim mOwner As Form

    Public Sub New(ByVal owner As Form)
        Try
            mOwner = owner
            ' BeginInvoke queues the search on the owner's message loop, so it runs once the
            ' dialog's modal loop starts pumping. If owner is Nothing or has no handle, the
            ' exception is swallowed and nothing is centred.
            owner.BeginInvoke(New MethodInvoker(AddressOf findDialog))
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' A negative mTries means Dispose was called. The search is queued again only while no dialog
    ''' has been found, for at most ten attempts in all.
    ''' </summary>
    Private Sub findDialog()
        ' Enumerate windows to find the message box
        If mTries < 0 Then Return
        Dim callback As New EnumThreadWndProc(AddressOf checkWindow)
        If EnumThreadWindows(GetCurrentThreadId(), callback, IntPtr.Zero) Then
            ' Interlocked.Increment returns the new count, so attempts one to nine each queue one
            ' more search.
            If System.Threading.Interlocked.Increment(mTries) < 10 Then
                mOwner.BeginInvoke(New MethodInvoker(AddressOf findDialog))
            End If
        End If
    End Sub

    ''' <summary>
    ''' "#32770" is the window class Windows uses for standard dialog boxes. Returning True keeps
    ''' the enumeration going, and returning False stops it and prevents any retry.
    ''' </summary>
    Private Function checkWindow(ByVal hWnd As IntPtr, ByVal lp As IntPtr) As Boolean
        ' Checks if <hWnd> is a dialog
        Dim sb As New System.Text.StringBuilder(260)
        GetClassName(hWnd, sb, sb.Capacity)
        If sb.ToString() <> "#32770" Then Return True
        ' Got it
        Dim frmRect As New Rectangle(mOwner.Location, mOwner.Size)
        Dim dlgRect As RECT
        GetWindowRect(hWnd, dlgRect)
        ' Centres the dialog on the form using integer halves. A form at x 100 and 800 wide with a
        ' dialog 300 wide gives x = 100 + (800 - 300) \ 2 = 350.
        MoveWindow(hWnd, _
            frmRect.Left + (frmRect.Width - dlgRect.Right + dlgRect.Left) \ 2, _
            frmRect.Top + (frmRect.Height - dlgRect.Bottom + dlgRect.Top) \ 2, _
            dlgRect.Right - dlgRect.Left, _
            dlgRect.Bottom - dlgRect.Top, True)
        Return False
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Makes any search still queued return at once.
        mTries = -1
    End Sub

    ' P/Invoke declarations
    Private Delegate Function EnumThreadWndProc(ByVal hWnd As IntPtr, ByVal lp As IntPtr) As Boolean
    <System.Runtime.InteropServices.DllImport("user32.dll")> _
    Private Shared Function EnumThreadWindows(ByVal tid As Integer, ByVal callback As EnumThreadWndProc, ByVal lp As IntPtr) As Boolean
    End Function
    <System.Runtime.InteropServices.DllImport("kernel32.dll")> _
    Private Shared Function GetCurrentThreadId() As Integer
    End Function
    <System.Runtime.InteropServices.DllImport("user32.dll")> _
    Private Shared Function GetClassName(ByVal hWnd As IntPtr, ByVal buffer As System.Text.StringBuilder, ByVal buflen As Integer) As Integer
    End Function
    <System.Runtime.InteropServices.DllImport("user32.dll")> _
    Private Shared Function GetWindowRect(ByVal hWnd As IntPtr, ByRef rc As RECT) As Boolean
    End Function
    <System.Runtime.InteropServices.DllImport("user32.dll")> _
    Private Shared Function MoveWindow(ByVal hWnd As IntPtr, ByVal x As Integer, ByVal y As Integer, ByVal w As Integer, ByVal h As Integer, ByVal repaint As Boolean) As Boolean
    End Function

    ''' <summary>
    ''' Field order must be Left, Top, Right and Bottom to match the native rectangle that
    ''' GetWindowRect fills.
    ''' </summary>
    Private Structure RECT
        Dim Left As Integer
        Dim Top As Integer
        Dim Right As Integer
        Dim Bottom As Integer
    End Structure

End Class

#End Region

''' <summary>
''' The aliases share values: NO_EXISTEN_CUPOS and ESTA_EN_MODALIDAD_ANTERIOR both equal INTERMEDIO
''' (0), and CUPO_TOTAL_ACTIVO equals TOTAL (1). Comparisons cannot tell aliases of the same value
''' apart.
''' </summary>
Enum CUPOS
    INTERMEDIO
    TOTAL
    NO_EXISTEN_CUPOS = INTERMEDIO
    CUPO_TOTAL_ACTIVO = TOTAL
    ESTA_EN_MODALIDAD_ANTERIOR = INTERMEDIO
End Enum
