''' <summary>
''' Three action states numbered 1 to 3; the default zero matches none.
''' </summary>
Public Enum EnuStatusAcao
    Pendente = 1
    Processando = 2
    Sucesso = 3
End Enum
