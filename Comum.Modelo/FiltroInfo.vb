''' <summary>
''' The company, period and system the user is working on, shared by the whole program.
''' </summary>
Public Class FiltroInfo
    Public Shared Property Empresa As String = String.Empty
    Public Shared Property Exercicio As Short
    Public Shared Property Competencia As String = String.Empty
    Public Shared Property Sistema As String = String.Empty
End Class
