''' <summary>
''' Describes an agent's nested JSON payload as Newtonsoft.Json data classes: a company record holds
''' tasks, each task holds connections, each connection holds schedule entries, and each entry lists
''' systems. Every property is bound to a fixed lowercase JSON key, so renaming a property keeps the
''' binding but changing a key string breaks it. Opt-in serialization on the root means only
''' attributed members are read or written there. List properties start as Nothing, so a missing or
''' null array leaves them Nothing, and callers must check before iterating.
''' </summary>
<Newtonsoft.Json.JsonObject(Newtonsoft.Json.MemberSerialization.OptIn)>
Public Class AgentesInfo
    <Newtonsoft.Json.JsonProperty("emp_cnpj")>
    Public Property emp_cnpj As String

    <Newtonsoft.Json.JsonProperty("emp_razaosocial")>
    Public Property emp_razaosocial As String

    <Newtonsoft.Json.JsonProperty("emp_id")>
    Public Property emp_id As Integer

    <Newtonsoft.Json.JsonProperty("situacao")>
    Public Property situacao As String

    <Newtonsoft.Json.JsonProperty("tarefas")>
    Public Property tarefas As List(Of Tarefa)

End Class

''' <summary>
''' Has no OptIn attribute, so Newtonsoft's default opt-out mode applies; every public property
''' already carries a JsonProperty key, so the outcome matches the root class.
''' </summary>
Public Class Tarefa

    <Newtonsoft.Json.JsonProperty("trf_id")>
    Public Property trf_id As Integer

    <Newtonsoft.Json.JsonProperty("trf_nome")>
    Public Property trf_nome As String

    <Newtonsoft.Json.JsonProperty("conexoes")>
    Public Property conexoes As List(Of Conexao)

End Class

Public Class Conexao

    <Newtonsoft.Json.JsonProperty("cnx_servidor")>
    Public Property cnx_servidor As String

    ''' <summary>
    ''' The port is kept as text, so code that opens a connection has to convert it to a number
    ''' itself.
    ''' </summary>
    <Newtonsoft.Json.JsonProperty("cnx_porta")>
    Public Property cnx_porta As String

    <Newtonsoft.Json.JsonProperty("cnx_senha")>
    Public Property cnx_senha As String

    <Newtonsoft.Json.JsonProperty("cnx_usuario")>
    Public Property cnx_usuario As String

    <Newtonsoft.Json.JsonProperty("cnx_banco")>
    Public Property cnx_banco As String

    <Newtonsoft.Json.JsonProperty("cnx_pastainstalacao")>
    Public Property cnx_pastainstalacao As String

    ''' <summary>
    ''' The key is singular although it holds an array of schedule entries.
    ''' </summary>
    <Newtonsoft.Json.JsonProperty("atualizacao")>
    Public Property atualizacao As List(Of Atualizacao)

End Class

Public Class Atualizacao

    ''' <summary>
    ''' A missing start date leaves Date.MinValue rather than Nothing, because Date is a value type.
    ''' </summary>
    <Newtonsoft.Json.JsonProperty("trf_datainicio")>
    Public Property trf_datainicio As Date

    ''' <summary>
    ''' Uses the same JSON key as Conexao.cnx_pastainstalacao, but each class reads only the key
    ''' inside its own JSON object, so the two values can differ.
    ''' </summary>
    <Newtonsoft.Json.JsonProperty("cnx_pastainstalacao")>
    Public Property cnx_pastainstalacao As String

    ''' <summary>
    ''' A missing integer field deserializes to 0 and a missing flag to False, so an absent field
    ''' cannot be told apart from an explicit zero or false.
    ''' </summary>
    <Newtonsoft.Json.JsonProperty("trf_repetir")>
    Public Property trf_repetir As Integer

    <Newtonsoft.Json.JsonProperty("trf_repetirsemanas")>
    Public Property trf_repetirsemanas As Integer

    <Newtonsoft.Json.JsonProperty("trf_repetirdia")>
    Public Property trf_repetirdia As Integer

    <Newtonsoft.Json.JsonProperty("trf_repetirhora")>
    Public Property trf_repetirhora As Integer

    ''' <summary>
    ''' Seven independent weekday flags, Sunday first; any combination, including none, can arrive.
    ''' </summary>
    <Newtonsoft.Json.JsonProperty("trf_repetirdomingo")>
    Public Property trf_repetirdomingo As Boolean

    <Newtonsoft.Json.JsonProperty("trf_repetirsegunda")>
    Public Property trf_repetirsegunda As Boolean

    <Newtonsoft.Json.JsonProperty("trf_repetirterca")>
    Public Property trf_repetirterca As Boolean

    <Newtonsoft.Json.JsonProperty("trf_repetirquarta")>
    Public Property trf_repetirquarta As Boolean

    <Newtonsoft.Json.JsonProperty("trf_repetirquinta")>
    Public Property trf_repetirquinta As Boolean

    <Newtonsoft.Json.JsonProperty("trf_repetirsexta")>
    Public Property trf_repetirsexta As Boolean

    <Newtonsoft.Json.JsonProperty("trf_repetirsabado")>
    Public Property trf_repetirsabado As Boolean

    ''' <summary>
    ''' Twelve independent month flags, January through December, with no check that at least one is
    ''' set.
    ''' </summary>
    <Newtonsoft.Json.JsonProperty("trf_janeiro")>
    Public Property trf_janeiro As Boolean

    <Newtonsoft.Json.JsonProperty("trf_fevereiro")>
    Public Property trf_fevereiro As Boolean

    <Newtonsoft.Json.JsonProperty("trf_marco")>
    Public Property trf_marco As Boolean

    <Newtonsoft.Json.JsonProperty("trf_abril")>
    Public Property trf_abril As Boolean

    <Newtonsoft.Json.JsonProperty("trf_maio")>
    Public Property trf_maio As Boolean

    <Newtonsoft.Json.JsonProperty("trf_junho")>
    Public Property trf_junho As Boolean

    <Newtonsoft.Json.JsonProperty("trf_julho")>
    Public Property trf_julho As Boolean

    <Newtonsoft.Json.JsonProperty("trf_agosto")>
    Public Property trf_agosto As Boolean

    <Newtonsoft.Json.JsonProperty("trf_setembro")>
    Public Property trf_setembro As Boolean

    <Newtonsoft.Json.JsonProperty("trf_outubro")>
    Public Property trf_outubro As Boolean

    <Newtonsoft.Json.JsonProperty("trf_novembro")>
    Public Property trf_novembro As Boolean

    <Newtonsoft.Json.JsonProperty("trf_dezembro")>
    Public Property trf_dezembro As Boolean

    ''' <summary>
    ''' Days of the month as plain integers; nothing here checks their range, so values outside 1 to
    ''' 31 or duplicates pass through unchanged.
    ''' </summary>
    <Newtonsoft.Json.JsonProperty("trf_diasmes")>
    Public Property trf_diasmes As List(Of Integer)

    <Newtonsoft.Json.JsonProperty("sistema")>
    Public Property sistema As List(Of Sistema)
End Class

''' <summary>
''' Wraps one system name, so the JSON array holds objects with a trf_sistema key rather than bare
''' strings.
''' </summary>
Public Class Sistema
    <Newtonsoft.Json.JsonProperty("trf_sistema")>
    Public Property trf_sistema As String

End Class
