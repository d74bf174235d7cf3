''' <summary>
''' One system to update in a scheduled run, with the user the grid shows beside it.
''' </summary>
Public Class ConfiguracoesAtualizacaoSistemaInfo
    <Newtonsoft.Json.JsonProperty("sistema")>
    Public Property Sistema As String = String.Empty

    <Newtonsoft.Json.JsonProperty("usuario")>
    Public Property Usuario As String = String.Empty

End Class
