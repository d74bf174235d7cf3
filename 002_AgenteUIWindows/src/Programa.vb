Public Module Programa
    Public Sub Main()
    End Sub
End Module
