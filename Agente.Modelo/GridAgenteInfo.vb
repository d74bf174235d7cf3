''' <summary>
''' Plain row data with no JSON attributes; the strings start empty, but ListInfoConexao stays
''' Nothing until assigned.
''' </summary>
Public Class GridAgenteInfo
    Public Property ID As String = String.Empty

    Public Property Cnpj As String = String.Empty

    Public Property RazaoSocial As String = String.Empty

    Public Property TempoDeBusca As String = String.Empty

    Public Property ListInfoConexao As List(Of GridConexaoInfo)

End Class
