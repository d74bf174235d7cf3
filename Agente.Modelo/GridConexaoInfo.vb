' Groups a connection's server, port, credentials, database and task, all held as strings, with
' the actions recorded for it.
Imports System.Collections.Generic

Public Class GridConexaoInfo
#Region "Propriedades"
    Public Property Servidor() As String = String.Empty
    Public Property Porta() As String = String.Empty
    Public Property Senha() As String = String.Empty
    Public Property Usuario() As String = String.Empty
    Public Property Base() As String = String.Empty
    Public Property id_tarefa() As String = String.Empty
    Public Property tarefa() As String = String.Empty
    ''' <summary>
    ''' Stays Nothing until assigned, unlike the string fields, which start empty.
    ''' </summary>
    Public Property ListInfoAcao() As List(Of GridAcaoInfo)

#End Region
#Region "Métodos"
#End Region
End Class
