''' <summary>
''' The import under way, shared by the whole program.
''' </summary>
Public Class SistemaImportacaoInfo
    Public Shared Property TipoImportacao As EnuTipoImportacao
    Public Shared Property ArquivoImportado As String = String.Empty
End Class
