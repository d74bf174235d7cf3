''' <summary>
''' Starts at 1, so the default value 0 names no posting type.
''' </summary>
Public Enum EnuTipoLancamento
    Entrada = 1
    Saida = 2
    ServicosPrestados = 3
    ServicosTomados = 4
    Produtos = 5
End Enum
