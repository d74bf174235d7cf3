''' <summary>
''' Portal contract: enable checks and a profile lookup by CNPJ, preparing an output folder,
''' exporting notes for a date range into it, and a combined validation. VerificaCaminho has no
''' return type, so it returns Object.
''' </summary>
Public Interface IPortal
    Function VerificaSeEscritorioHabilitadoPortal(pstrCnpjEscritorio As String) As Boolean
    Function VerificaSeClienteHabilitadoPortal(pstrCnpjEmpresa As String) As Boolean
    Function RetornaIdPerfilClientePortal(pstrCnpjEmpresa As String) As Integer
    Function VerificaCaminho(pstrEmpresa As String, pstrCompetencia As String)
    Sub BuscaNotasPortal(pstrCaminho As String, pdtaDataInicial As Date?, pdtaDataFinal As Date?, pstrCnpjEmpresa As String, pstrCnpjEscritorio As String)
    Function ValidaPortal(pstrCnpjEscritorio As String, pstrCnpjEmpresa As String) As Boolean
End Interface
