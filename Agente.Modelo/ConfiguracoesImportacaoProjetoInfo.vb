''' <summary>
''' Pairs a project name with a folder, serialized as JSON "projeto" and "pastaleitura"; both start
''' empty.
''' </summary>
Public Class ConfiguracoesImportacaoProjetoInfo
    <Newtonsoft.Json.JsonProperty("projeto")>
    Public Property Projeto As String = String.Empty

    <Newtonsoft.Json.JsonProperty("pastaleitura")>
    Public Property PastaLeitura As String = String.Empty

End Class
