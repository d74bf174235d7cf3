' Exposes the ICryptografia operations by passing each string unchanged to a CryptografiaDAL
' instance and returning its result.
Imports Comum.DAL


Public Class CryptografiaBLL
    Implements ICryptografia

    ''' <summary>
    ''' Created once in the constructor and shared by both methods.
    ''' </summary>
    Private ReadOnly objCryptografia As CryptografiaDAL

    Public Sub New()
        objCryptografia = New CryptografiaDAL
    End Sub

    Public Function EnCryptografa(pstrValue As String) As String Implements ICryptografia.EnCryptografa
        Try

            Return objCryptografia.EnCryptografa(pstrValue)

        Catch ex As Exception
            ' Callers receive a general Exception carrying only the original message, not the
            ' original exception type.
            Throw New Exception(ex.Message)
        End Try
    End Function

    Public Function DescriptografaBase64ToString(pstrBase64 As String) As String Implements ICryptografia.DescriptografaBase64ToString
        Try

            Return objCryptografia.DescriptografaBase64ToString(pstrBase64)

        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Function
End Class
