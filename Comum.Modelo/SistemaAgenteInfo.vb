''' <summary>
''' The agent's settings, shared by the whole program.
''' </summary>
Public Class SistemaAgenteInfo
    Public Shared Property CnpjEscritorio As String = String.Empty
    Public Shared Property NomeEscritorio As String = String.Empty
    Public Shared Property IDEscritorio As Integer
    Public Shared Property Ativo As Boolean
    Public Shared Property GeraLog As Boolean
    Public Shared Property UsuarioBririLix As Boolean
End Class
