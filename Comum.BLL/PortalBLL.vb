Imports Comum.DAL
Imports Comum.Modelo

''' <summary>
''' Passes each call on to PortalDAL and rethrows any exception as a plain Exception that carries
''' only text.
''' </summary>
Public Class PortalBLL
    Implements IPortal

    ''' <summary>
    ''' Used only to build the message of rethrown errors.
    ''' </summary>
    Private ReadOnly objComum As ComumDAL
    Private ReadOnly objPortal As PortalDAL


    ''' <summary>
    ''' Each instance creates its own data-layer objects.
    ''' </summary>
    Public Sub New()
        objComum = New ComumDAL

        objPortal = New PortalDAL
    End Sub

    Public Function VerificaSeEscritorioHabilitadoPortal(pstrCnpjEscritorio As String) As Boolean Implements IPortal.VerificaSeEscritorioHabilitadoPortal
        Try
            Return objPortal.VerificaSeEscritorioHabilitadoPortal(pstrCnpjEscritorio)
        Catch ex As Exception
            ' FormataErro receives the Visual Basic Err object and the exception. The new
            ' Exception holds only the resulting text and does not set ex as its inner exception.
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

    ''' <summary>
    ''' The profile ID comes back from the data layer as it is.
    ''' </summary>
    Public Function RetornaIdPerfilClientePortal(pstrCnpjEmpresa As String) As Integer Implements IPortal.RetornaIdPerfilClientePortal
        Try
            Return objPortal.RetornaIdPerfilClientePortal(pstrCnpjEmpresa)
        Catch ex As Exception
            Throw New Exception(objComum.FormataErro(EnuTipoErro.Generico, Err, ex))

        End Try
    End Function

    ''' <summary>
    ''' The Object returned by the data layer goes back unchanged.
    ''' </summary>
    Public Function VerificaCaminho(pstrEmpresa As String, pstrCompetencia As String) As Object Implements IPortal.VerificaCaminho
        Try
            Return objPortal.VerificaCaminho(pstrEmpresa, pstrCompetencia)
        Catch ex As Exception
            ' Errors here are formatted as CRUD, while the other lookups use Generico.
            Throw New Exception(objComum.FormataErro(EnuTipoErro.CRUD, Err, ex))

        End Try
    End Function

    ''' <summary>
    ''' Both dates are nullable and reach the data layer as given, Nothing included.
    ''' </summary>
    Public Sub BuscaNotasPortal(pstrCaminho As String, pdtaDataInicial? As Date, pdtaDataFinal? As Date, pstrCnpjEmpresa As String, pstrCnpjEscritorio As String) Implements IPortal.BuscaNotasPortal
        Try

            ' A null or empty path throws before the data layer is called, so nothing is
            ' downloaded without a target folder.
            If String.IsNullOrEmpty(pstrCaminho) Then

                Throw New Exception("Favor informar o caminho onde as notas fiscais serão gravadas.")

            End If

            ' The CNPJs are passed on without any check here.
            objPortal.BuscaNotasPortal(pstrCaminho, pdtaDataInicial, pdtaDataFinal, pstrCnpjEmpresa, pstrCnpjEscritorio)

        Catch ex As Exception
            ' Only the message is kept, so the path error above reaches the caller unchanged.
            Throw New Exception(ex.Message)

        End Try
    End Sub

    Public Function ValidaPortal(pstrCnpjEscritorio As String, pstrCnpjEmpresa As String) As Boolean Implements IPortal.ValidaPortal
        Try
            Return objPortal.ValidaPortal(pstrCnpjEscritorio, pstrCnpjEmpresa)

        Catch ex As Exception
            ' Unlike the lookups above, only the message is rethrown, without FormataErro.
            Throw New Exception(ex.Message)

        End Try
    End Function

End Class
