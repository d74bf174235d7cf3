''' <summary>
''' Contract for encoding a string and for decoding Base64 text to ASCII.
''' </summary>
Public Interface ICryptografia
    Function EnCryptografa(pstrValue As String) As String
    Function DescriptografaBase64ToString(pstrBase64 As String) As String
End Interface
