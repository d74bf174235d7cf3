''' <summary>
''' The office's settings built from its tasks. ListInfoConexao stays Nothing until assigned.
''' </summary>
Public Class ConfiguracoesInfo
    <Newtonsoft.Json.JsonProperty("cnpj")>
    Public Property Cnpj As String = String.Empty

    <Newtonsoft.Json.JsonProperty("id")>
    Public Property ID As Integer

    <Newtonsoft.Json.JsonProperty("razaosocial")>
    Public Property RazaoSocial As String = String.Empty

    ''' <summary>
    ''' Milliseconds between two searches of the web API.
    ''' </summary>
    <Newtonsoft.Json.JsonProperty("tempodebusca")>
    Public Property TempoDeBusca As Integer

    <Newtonsoft.Json.JsonProperty("conexoes")>
    Public Property ListInfoConexao As List(Of ConfiguracoesConexaoInfo)

End Class
