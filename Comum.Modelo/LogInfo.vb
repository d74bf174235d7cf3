''' <summary>
''' One log entry, written and read as JSON by EscreveLog.
''' </summary>
Public Class LogInfo
    Public Property DataHora As Date
    Public Property Mensagem As String = String.Empty
    Public Property Status As String = String.Empty
End Class
