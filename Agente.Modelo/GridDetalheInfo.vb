''' <summary>
''' Pairs a user with a detail text; both start as empty strings.
''' </summary>
Public Class GridDetalheInfo
#Region "Propriedades"
    Public Property Usuario() As String = String.Empty
    Public Property Detalhe() As String = String.Empty
#End Region
#Region "Métodos"

#End Region

End Class
