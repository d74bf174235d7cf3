''' <summary>
''' Kind of electronic document the portal is searched for. Starts at 1, so 0 names none.
''' </summary>
Public Enum EnuTipoImportacao
    SAT = 1
    NFe = 2
    NFSe = 3
End Enum
