Imports System.Reflection

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Acts as the user while the code under test blocks in ShowDialog or MessageBox.Show: on a
''' WinForms timer it closes every message box (keeping its text) and runs the given steps, one at
''' a time, on the open dialog; once the steps are done it closes the dialog.
''' </summary>
Public Class Operador
    Implements IDisposable
    Public ReadOnly Mensajes As New List(Of String)
    Private ReadOnly pasos As New Queue(Of Action(Of Form))
    Private WithEvents reloj As New Timer With {.Interval = 100}
    Private ocupado As Boolean

    Public Sub New(ByVal ParamArray pasos() As Action(Of Form))
        For Each paso As Action(Of Form) In pasos
            Me.pasos.Enqueue(paso)
        Next
        reloj.Start()
    End Sub

    Private Sub reloj_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles reloj.Tick
        Dim abiertas As List(Of Form) = Application.OpenForms.Cast(Of Form).ToList()
        Dim mensaje As Form = abiertas.FirstOrDefault(Function(f) f.GetType().Name = "MessageBoxForm")
        If mensaje IsNot Nothing Then
            Mensajes.Add(CStr(mensaje.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(mensaje)))
            mensaje.Close()
            Return
        End If
        Dim dialogo As Form = abiertas.FirstOrDefault(Function(f) f.GetType().Name.StartsWith("FMateria") AndAlso f.Visible)
        If dialogo Is Nothing OrElse ocupado Then Return
        ' The step runs outside this handler: the timer does not tick again until its handler
        ' returns, and a step may open a message box.
        ocupado = True
        Dim paso As Action(Of Form) = If(pasos.Count > 0, pasos.Dequeue(), Sub(d) d.Close())
        ' A step that throws is reported among the messages, so that the test fails instead of
        ' hanging.
        dialogo.BeginInvoke(Sub()
                                Try
                                    paso(dialogo)
                                Catch ex As Exception
                                    Mensajes.Add(ex.ToString())
                                End Try
                                ocupado = False
                            End Sub)
    End Sub

    ''' <summary>
    ''' Clicks the check box of a grid row: the cell switches its value, then the grid raises
    ''' CellContentClick.
    ''' </summary>
    Public Shared Sub Marca(ByVal dgv As DataGridView, ByVal renglon As Integer)
        GetType(DataGridView).GetMethod("OnCellContentClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(dgv, {New DataGridViewCellEventArgs(0, renglon)})
    End Sub

    ''' <summary>
    ''' Raises the grid's CellContentClick for the header of the check column (row -1), as .NET's grid
    ''' does on a click there; Mono's raises it for rows only.
    ''' </summary>
    Public Shared Sub Encabezado(ByVal dgv As DataGridView)
        Dim evento As Object = GetType(DataGridView).GetField("CellContentClickEvent", BindingFlags.NonPublic Or BindingFlags.Static).GetValue(Nothing)
        Dim eventos As ComponentModel.EventHandlerList = GetType(ComponentModel.Component).GetProperty("Events", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(dgv)
        CType(eventos(evento), DataGridViewCellEventHandler).Invoke(dgv, New DataGridViewCellEventArgs(0, -1))
    End Sub

    Public Shared Function Control(Of T As Windows.Forms.Control)(ByVal dialogo As Form, ByVal nombre As String) As T
        Return CType(dialogo.Controls.Find(nombre, True)(0), T)
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        reloj.Dispose()
    End Sub
End Class
