''' <summary>
''' Twelve systems numbered 1 through 12; an unset value of zero names none of them.
''' </summary>
Public Enum EnuSistemaIxsatro
    Arquivo = 1
    CadastroGeral = 2
    ClubeHipico = 3
    Contabil = 4
    Controller = 5
    Cooperativa = 6
    Custos = 7
    Declarar = 8
    EscritaFiscal = 9
    Fluxo = 10
    FolhaPagamento = 11
    Lalur = 12
End Enum
