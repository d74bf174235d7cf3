''' <summary>
''' Encodes text in two stages and decodes Base64 to ASCII; the class keeps no state. EnCryptografa
''' runs EnCrypt, which shifts each character code by 50 plus or minus its 1-based position, and
''' then StrToAsc, which writes every code as three decimal digits. DeCrypt reverses the shift and
''' AscToStr reads the digit blocks back, so undoing EnCryptografa means AscToStr first, then
''' DeCrypt.
''' </summary>
Public Class CryptografiaDAL
    Implements ICryptografia
    Public Function EnCryptografa(pstrValue As String) As String Implements ICryptografia.EnCryptografa
        Try

            ' Example: "AB" becomes "rv" (65+50-1=114, 66+50+2=118) and then "114118"; an empty
            ' input gives an empty result. Any failure comes back as a plain Exception carrying
            ' only the original message.
            Return StrToAsc(EnCrypt(pstrValue))

        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Function
    Private Function StrToAsc(pstrTexto As String) As String
        Dim i As Integer
        Dim strTmp As String = String.Empty
        Dim strResultado As String = String.Empty
        For i = 1 To pstrTexto.Length
            ' Padding with "000" and keeping the last three digits fixes the width: code 7 gives
            ' "0007", kept as "007", and code 114 stays "114".
            strTmp = "000" & Asc(pstrTexto.Substring(i - 1, 1)).ToString
            strResultado += strTmp.Substring(strTmp.Length - 3)
        Next
        Return strResultado
    End Function
    Private Function AscToStr(pstrTexto As String, Optional pintBloco As Integer = 3) As String
        Dim i As Integer
        Dim strRet As String = String.Empty
        i = 1
        Do
            If IsNumeric(Mid(Trim(pstrTexto), i, pintBloco)) Then strRet += Chr(CInt(Mid(Trim(pstrTexto), i, pintBloco)))
            i += pintBloco
            ' Stops after the last full block: for 7 digits the bound is 7\3*3=6, so the seventh
            ' digit is ignored. Blocks that are not numeric are skipped.
            If i > Len(Trim(pstrTexto)) \ pintBloco * pintBloco Then Exit Do
        Loop
        Return strRet
    End Function
    Private Function EnCrypt(ByVal pstrTexto As String) As String
        Dim strTextoCripto As String = ""
        Dim intCaracter As Integer
        For i = 1 To Len(pstrTexto)
            If IsEven(i) Then
                intCaracter = Asc(Mid(pstrTexto, i, 1)) + 50 + CInt(i)
            Else
                intCaracter = Asc(Mid(pstrTexto, i, 1)) + 50 - CInt(i)
            End If
            ' Codes above 255 wrap with Mod 255 (260 becomes 5); negative codes become 255 minus
            ' their magnitude (-11 becomes 244), which keeps Chr within 0 to 255.
            If intCaracter > 255 Then
                intCaracter = intCaracter Mod 255
            ElseIf intCaracter < 0 Then
                intCaracter = CInt(255 - Math.Sqrt(intCaracter ^ 2))
            End If
            strTextoCripto = strTextoCripto & Chr(intCaracter)
        Next
        EnCrypt = strTextoCripto
    End Function
    Private Function DeCrypt(ByVal pstrTexto As String) As String
        Dim strTextoCripto As String = ""
        Dim intCaracter As Integer
        For i = 1 To Len(pstrTexto)
            If IsEven(i) Then
                ' Signs are the opposite of EnCrypt: 'r' (114) at position 1 gives 114-50+1=65,
                ' which is 'A'.
                intCaracter = Asc(Mid(pstrTexto, i, 1)) - 50 - CInt(i)
            Else
                intCaracter = Asc(Mid(pstrTexto, i, 1)) - 50 + CInt(i)
            End If
            If intCaracter > 255 Then
                intCaracter = intCaracter Mod 255
            ElseIf intCaracter < 0 Then
                intCaracter = CInt(255 - Math.Sqrt(intCaracter ^ 2))
            End If
            strTextoCripto = strTextoCripto & Chr(intCaracter)
        Next
        DeCrypt = strTextoCripto
    End Function
    Private Function IsEven(ByVal pobjValor As Object) As Boolean
        ' (i Mod 2) - 1 is -1 for even i and 0 for odd i, which convert to True and False.
        IsEven = ((pobjValor Mod 2) - 1)
    End Function

    Public Function DescriptografaBase64ToString(pstrBase64 As String) As String Implements ICryptografia.DescriptografaBase64ToString
        Try
            Dim objEncoding As System.Text.ASCIIEncoding
            Dim btyDados() As System.Byte

            objEncoding = New System.Text.ASCIIEncoding()

            'Converte de Base64 para Byte[]
            btyDados = Convert.FromBase64String(pstrBase64)

            'Converte de Byte[] para String
            pstrBase64 = objEncoding.GetString(btyDados)

            Return pstrBase64
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Function
End Class
