' Holds one action's text, date and time as strings, with its detail rows.
Imports System.Collections.Generic

Public Class GridAcaoInfo
#Region "Propriedades"
    Public Property Acao() As String = String.Empty
    Public Property Data() As String = String.Empty
    Public Property Hora() As String = String.Empty
    ''' <summary>
    ''' Has no initializer, so it stays Nothing until a caller assigns a list.
    ''' </summary>
    Public Property ListInfoDetalhe() As List(Of GridDetalheInfo)

#End Region
#Region "Métodos"

#End Region

End Class
