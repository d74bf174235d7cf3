''' <summary>
''' Grid mask kinds numbered from 1, so the default zero names none.
''' </summary>
Public Enum EnuMascaraGrid
    Cnpj = 1
    TempoBusca = 2
End Enum
