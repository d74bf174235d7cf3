''' <summary>
''' One database connection of a task, with its scheduled update.
''' </summary>
Public Class ConfiguracoesConexaoInfo
    ''' <summary>
    ''' Servidor, Porta, Usuario, Senha and BancoDeDados are the values the tests expect in the
    ''' connection text given to launched programs, as server, porta, usuario, senha and bancodados.
    ''' </summary>
    <Newtonsoft.Json.JsonProperty("servidor")>
    Public Property Servidor As String = String.Empty

    ''' <summary>
    ''' The port is kept as text and copied as it is into the grid and into that connection text.
    ''' </summary>
    <Newtonsoft.Json.JsonProperty("porta")>
    Public Property Porta As String = String.Empty

    <Newtonsoft.Json.JsonProperty("usuario")>
    Public Property Usuario As String = String.Empty

    <Newtonsoft.Json.JsonProperty("senha")>
    Public Property Senha As String = String.Empty

    <Newtonsoft.Json.JsonProperty("bancodedados")>
    Public Property BancoDeDados As String = String.Empty

    <Newtonsoft.Json.JsonProperty("id_tarefa")>
    Public Property id_tarefa As String = String.Empty

    <Newtonsoft.Json.JsonProperty("tarefa")>
    Public Property tarefa As String = String.Empty

    ''' <summary>
    ''' Stays Nothing until assigned.
    ''' </summary>
    <Newtonsoft.Json.JsonProperty("atualizacao")>
    Public Property InfoAtualizacao As ConfiguracoesAtualizacaoInfo

End Class
