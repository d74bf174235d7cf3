''' <summary>
''' Kind of log file EscreveLog writes. Starts at 1, so the default value 0 writes none.
''' </summary>
Public Enum EnuLogExtensao
    Texto = 1
    Erro = 2
    Importacao = 3
End Enum
