Imports Comum.DAL
Imports Comum.Modelo

Public Class PortalBLL
    Implements IPortal

    Private ReadOnly objComum As ComumDAL
    Private ReadOnly objPortal As PortalDAL


    Public Sub New()
        objComum = New ComumDAL

        objPortal = New PortalDAL
    End Sub

    Public Function VerificaSeEscritorioHabilitadoPortal(pstrCnpjEscritorio As String) As Boolean Implements IPortal.VerificaSeEscritorioHabilitadoPortal
        Try
            Return objPortal.VerificaSeEscritorioHabilitadoPortal(pstrCnpjEscritorio)
        Catch ex As Exception
            Throw New Exception(objComum.FormataErro(EnuTipoErro.Generico, Err, ex))

        End Try
    End Function

    Public Function VerificaSeClienteHabilitadoPortal(pstrCnpjEmpresa As String) As Boolean Implements IPortal.VerificaSeClienteHabilitadoPortal
        Try
            Return objPortal.VerificaSeClienteHabilitadoPortal(pstrCnpjEmpresa)
        Catch ex As Exception
            Throw New Exception(objComum.FormataErro(EnuTipoErro.Generico, Err, ex))

        End Try
    End Function

    Public Function RetornaIdPerfilClientePortal(pstrCnpjEmpresa As String) As Integer Implements IPortal.RetornaIdPerfilClientePortal
        Try
            Return objPortal.RetornaIdPerfilClientePortal(pstrCnpjEmpresa)
        Catch ex As Exception
            Throw New Exception(objComum.FormataErro(EnuTipoErro.Generico, Err, ex))

        End Try
    End Function

    Public Function VerificaCaminho(pstrEmpresa As String, pstrCompetencia As String) As Object Implements IPortal.VerificaCaminho
        Try
            Return objPortal.VerificaCaminho(pstrEmpresa, pstrCompetencia)
        Catch ex As Exception
            ' Errors here are formatted as CRUD, while the other lookups use Generico.
            Throw New Exception(objComum.FormataErro(EnuTipoErro.CRUD, Err, ex))

        End Try
    End Function

    Public Sub BuscaNotasPortal(pstrCaminho As String, pdtaDataInicial? As Date, pdtaDataFinal? As Date, pstrCnpjEmpresa As String, pstrpstrCnpjEscritorio As String) Implements IPortal.BuscaNotasPortal
        Try

            ' A null or empty path throws before the data layer is called, so nothing is
            ' downloaded without a target folder.
            If String.IsNullOrEmpty(pstrCaminho) Then

                Throw New Exception("Favor informar o caminho onde as notas fiscais serão gravadas.")

            End If

            objPortal.BuscaNotasPortal(pstrCaminho, pdtaDataInicial, pdtaDataFinal, pstrCnpjEmpresa, pstrpstrCnpjEscritorio)

        Catch ex As Exception
            ' Only the message is kept, so the path error above reaches the caller unchanged.
            Throw New Exception(ex.Message)

        End Try
    End Sub

    ''' <summary>
    ''' Checks run in this order: office CNPJ present, office has a portal profile, client has a
    ''' portal profile. The first failed check throws, so this never returns False.
    ''' </summary>
    Public Function ValidaPortal(pstrpstrCnpjEscritorio As String, pstrCnpjEmpresa As String) As Boolean Implements IPortal.ValidaPortal
        Try
            Dim Val As Boolean = False

            If String.IsNullOrEmpty(pstrpstrCnpjEscritorio) Then
                Throw New Exception("Favor informar nos Parâmetros da Escrita Fiscal o CNPJ do Escritório.")
            End If

            ' These checks call PortalDAL directly, so their errors bypass the FormataErro
            ' wrapping used by the public check methods.
            If (objPortal.VerificaSeEscritorioHabilitadoPortal(pstrpstrCnpjEscritorio) = False) Then
                Throw New Exception("O escritório não possui um perfil no BuddyWeb Portal para ter acesso às notas de seus clientes. Para maiores informações sobre esse novo produto, contactar o suporte técnico do Zentevo Data.")
            End If

            ' The client CNPJ is not tested for empty here. It is passed straight to the data
            ' layer.
            If (objPortal.VerificaSeClienteHabilitadoPortal(pstrCnpjEmpresa) = False) Then
                Throw New Exception("A empresa não possui um perfil no BuddyWeb Portal para armazenamento de seus arquivos eletrônicos na nuvem. Para maiores informações sobre esse novo produto, contactar o suporte técnico do Zentevo Data.")

            End If
            Val = True

            Return Val

        Catch ex As Exception
            Throw New Exception(ex.Message)

        End Try
    End Function

End Class
