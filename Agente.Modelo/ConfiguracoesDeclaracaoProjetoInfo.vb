''' <summary>
''' Maps five lowercase JSON keys to string settings; each starts as String.Empty, so an omitted key
''' leaves an empty string, while an explicit JSON null sets Nothing.
''' </summary>
Public Class ConfiguracoesDeclaracaoProjetoInfo
    <Newtonsoft.Json.JsonProperty("usuario")>
    Public Property Usuario As String = String.Empty

    <Newtonsoft.Json.JsonProperty("projeto")>
    Public Property Projeto As String = String.Empty

    <Newtonsoft.Json.JsonProperty("empresa")>
    Public Property Empresa As String = String.Empty

    <Newtonsoft.Json.JsonProperty("competencia")>
    Public Property Competencia As String = String.Empty

    <Newtonsoft.Json.JsonProperty("pastagravacao")>
    Public Property PastaGravacao As String = String.Empty

End Class
