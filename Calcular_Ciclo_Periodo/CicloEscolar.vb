''' <summary>
''' A school cycle, such as "2026-2027", and its period, such as "01".
''' </summary>
Public Class CicloEscolar
    Public Ciclo As String
    Public Periodo As String
End Class
