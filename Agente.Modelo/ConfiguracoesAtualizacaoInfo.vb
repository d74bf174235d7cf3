''' <summary>
''' When and where a connection's systems are updated. Data is "dd/MM/yyyy" and Hora "HH:mm:ss"
''' text; both stay empty while no run is due.
''' </summary>
Public Class ConfiguracoesAtualizacaoInfo
    <Newtonsoft.Json.JsonProperty("data")>
    Public Property Data As String = String.Empty

    <Newtonsoft.Json.JsonProperty("hora")>
    Public Property Hora As String = String.Empty

    <Newtonsoft.Json.JsonProperty("pastainstalacao")>
    Public Property PastaInstalacao As String = String.Empty

    ''' <summary>
    ''' Stays Nothing until assigned.
    ''' </summary>
    <Newtonsoft.Json.JsonProperty("sistemas")>
    Public Property ListInfoSistema As List(Of ConfiguracoesAtualizacaoSistemaInfo)

End Class
