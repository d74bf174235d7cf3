''' <summary>
''' Kind of error that FormataErro formats. Starts at 1, so the default value 0 names no kind.
''' </summary>
Public Enum EnuTipoErro
    Generico = 1
    Banco = 2
    CRUD = 3
    MensagemCRUD = 4
    MensagemErro = 5
    [Sub] = 6
    Funcao = 7
End Enum
