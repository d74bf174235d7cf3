''' <summary>
''' Masks of ComumDAL.ToMask. Starts at 1, so the default value 0 names no mask.
''' </summary>
Public Enum EnuMascara
    CPFCNPJ = 1
    CBO = 2
    Competencia = 3
    StringInt = 4
    BooleanString = 5
    Moeda = 6
    MoedaDinheiro = 7
    Aliquota = 8
    NumeroNCM = 9
    Percentual = 10
    CondicaoPagamento = 11
    IdentificadorPais = 12
    TelefoneCelular = 13
    NumeroCNH = 14
End Enum
