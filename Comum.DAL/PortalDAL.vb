Imports DataBase.BLL
Imports DataBase.Modelo
Imports Comum.Modelo
Imports Microsoft.VisualBasic
Imports System.IO
Imports System.Windows.Forms

Public Class PortalDAL
    Implements IPortal

    ''' <summary>
    ''' Both helpers are created per instance in the constructor. objDataBase builds and runs the
    ''' MySQL commands, and objComum formats errors, loads XML and updates the splash screen.
    ''' </summary>
    Private ReadOnly objDataBase As DataBaseBLL
    Private ReadOnly objComum As ComumDAL

    Sub New()
        objDataBase = New DataBaseBLL()
        objComum = New ComumDAL
    End Sub

    Public Function VerificaSeEscritorioHabilitadoPortal(pstrCnpjEscritorio As String) As Boolean Implements IPortal.VerificaSeEscritorioHabilitadoPortal
        Try
            Dim blnRetorno As Boolean = False

            Dim objCmd As MySql.Data.MySqlClient.MySqlCommand

            ' The CNPJ is embedded as a literal formatted by ToSQL. coalesce makes a missing CNPJ
            ' compare as empty and treats a missing liberado as not released.
            objCmd = objDataBase.CriaComandoMySql("select p.id_perfil_escritorio from perfil_escritorio p where coalesce(p.cnpj,'') = " & objDataBase.ToSQL(EnuTipoSQL.Texto, pstrCnpjEscritorio) &
                " and coalesce(p.liberado,0) <> 0")

            Using objDR As MySql.Data.MySqlClient.MySqlDataReader = objDataBase.CriaDataReaderMySql(objCmd)
                ' Each row overwrites the flag, so when several profiles match, the last row read
                ' decides. No row leaves the flag False.
                While objDR.Read
                    blnRetorno = Convert.ToInt32(objDR("id_perfil_escritorio")) > 0
                End While
            End Using

            Return blnRetorno
        Catch ex As Exception
            ' FormataErro receives the Visual Basic Err object and the exception, and its returned
            ' text becomes the message of the new exception. The original exception is not
            ' attached as an inner exception.
            Throw New Exception(objComum.FormataErro(EnuTipoErro.Banco, Err, ex))
        End Try
    End Function
    Public Function VerificaSeClienteHabilitadoPortal(pstrCnpjEmpresa As String) As Boolean Implements IPortal.VerificaSeClienteHabilitadoPortal
        Try
            Dim blnRetorno As Boolean = False

            Dim objCmd As MySql.Data.MySqlClient.MySqlCommand

            objCmd = objDataBase.CriaComandoMySql("select p.id_perfil_cliente from perfil_cliente p where coalesce(p.cnpj,'') = " & objDataBase.ToSQL(EnuTipoSQL.Texto, pstrCnpjEmpresa) &
                " and coalesce(p.liberado,0) <> 0")

            Using objDR As MySql.Data.MySqlClient.MySqlDataReader = objDataBase.CriaDataReaderMySql(objCmd)
                While objDR.Read
                    ' Same last-row rule as the office check: no matching row gives False.
                    blnRetorno = Convert.ToInt32(objDR("id_perfil_cliente")) > 0
                End While
            End Using

            Return blnRetorno
        Catch ex As Exception
            Throw New Exception(objComum.FormataErro(EnuTipoErro.Banco, Err, ex))
        End Try
    End Function
    Public Function RetornaIdPerfilClientePortal(pstrCnpjEmpresa As String) As Integer Implements IPortal.RetornaIdPerfilClientePortal
        Try
            Dim intRetorno As Integer = 0
            Dim objCmd As MySql.Data.MySqlClient.MySqlCommand

            objCmd = objDataBase.CriaComandoMySql("select p.id_perfil_cliente from perfil_cliente p where coalesce(p.cnpj,'') = " & objDataBase.ToSQL(EnuTipoSQL.Texto, pstrCnpjEmpresa) &
                " and coalesce(p.liberado,0) <> 0")

            Using objDR As MySql.Data.MySqlClient.MySqlDataReader = objDataBase.CriaDataReaderMySql(objCmd)
                While objDR.Read
                    ' Returns the id of the last matching row; 0 means no released profile matched
                    ' the CNPJ.
                    intRetorno = Convert.ToInt32(objDR("id_perfil_cliente"))
                End While
            End Using

            Return intRetorno
        Catch ex As Exception
            Throw New Exception(objComum.FormataErro(EnuTipoErro.Banco, Err, ex))
        End Try
    End Function

    ''' <summary>
    ''' Declared without As, so the path string is returned as Object. Under Option Strict, callers
    ''' need an explicit conversion.
    ''' </summary>
    Public Function VerificaCaminho(pstrEmpresa As String, pstrCompetencia As String) Implements IPortal.VerificaCaminho
        Try
            Dim strCaminho As String

            ' DriveInfo.Name for the startup path's drive ends in a backslash, such as "C:\", so
            ' the fixed folders append directly to the drive root.
            strCaminho = My.Computer.FileSystem.GetDriveInfo(Application.StartupPath).Name & "IxsaTro\Aplicativos\Importacao\"

            strCaminho += "Spool\"
            If Not My.Computer.FileSystem.DirectoryExists(strCaminho) Then My.Computer.FileSystem.CreateDirectory(strCaminho)

            ' The import type comes from shared state in SistemaImportacaoInfo. Any other value
            ' appends no subfolder, which leaves the target directly under Spool.
            If (SistemaImportacaoInfo.TipoImportacao = EnuTipoImportacao.SAT) Then
                strCaminho += "SAT\"
            ElseIf (SistemaImportacaoInfo.TipoImportacao = EnuTipoImportacao.NFe) Then
                strCaminho += "NFE\"
            ElseIf (SistemaImportacaoInfo.TipoImportacao = EnuTipoImportacao.NFSe) Then
                strCaminho += "NFSE\"
            End If

            ' CreateDirectory also creates missing parents, so each level exists before the
            ' company folder is added.
            If Not My.Computer.FileSystem.DirectoryExists(strCaminho) Then My.Computer.FileSystem.CreateDirectory(strCaminho)

            ' Dots are stripped from the company code and slashes from the competence: "12.345"
            ' with "MM/AAAA" yields "12345_MMAAAA".
            strCaminho += pstrEmpresa.Replace(".", String.Empty) & "_" & pstrCompetencia.Replace("/", String.Empty)
            ' An existing folder for the same company and competence is deleted with all its
            ' contents and then recreated. Every call therefore starts with an empty folder, and
            ' earlier files there are lost.
            If My.Computer.FileSystem.DirectoryExists(strCaminho) Then
                My.Computer.FileSystem.DeleteDirectory(strCaminho, Microsoft.VisualBasic.FileIO.DeleteDirectoryOption.DeleteAllContents)
            End If

            My.Computer.FileSystem.CreateDirectory(strCaminho)

            Return strCaminho
        Catch ex As Exception
            ' File-system failures are also reported with the Banco error type.
            Throw New Exception(objComum.FormataErro(EnuTipoErro.Banco, Err, ex))
        End Try
    End Function
    ''' <summary>
    ''' Dispatches on the shared import type. Each branch shows a stage message, then writes one XML
    ''' file per database row into pstrCaminho. An unknown type does nothing and raises no error.
    ''' StreamWriter does not create folders, so pstrCaminho must already exist, as the folder
    ''' VerificaCaminho returns does.
    ''' </summary>
    Public Sub BuscaNotasPortal(pstrCaminho As String, pdtaDataInicial As Date?, pdtaDataFinal As Date?, pstrCnpjEmpresa As String, pstrCnpjEscritorio As String) Implements IPortal.BuscaNotasPortal
        Try
            If (SistemaImportacaoInfo.TipoImportacao = EnuTipoImportacao.SAT) Then
                objComum.AtualizaSplashScreen("Buscando os arquivos de SAT/CF-e XML", String.Empty)
                BuscaNotasPortalSAT(pstrCaminho, pdtaDataInicial, pdtaDataFinal, pstrCnpjEmpresa, pstrCnpjEscritorio)
            ElseIf (SistemaImportacaoInfo.TipoImportacao = EnuTipoImportacao.NFe) Then
                objComum.AtualizaSplashScreen("Buscando os arquivos de NF-e/NFC-e XML", String.Empty)
                BuscaNotasPortalNFE(pstrCaminho, pdtaDataInicial, pdtaDataFinal, pstrCnpjEmpresa, pstrCnpjEscritorio)
            ElseIf (SistemaImportacaoInfo.TipoImportacao = EnuTipoImportacao.NFSe) Then
                objComum.AtualizaSplashScreen("Buscando os arquivos de NFS-e XML", String.Empty)
                BuscaNotasPortalNFSe(pstrCaminho, pdtaDataInicial, pdtaDataFinal, pstrCnpjEmpresa, pstrCnpjEscritorio)
            End If
        Catch ex As Exception
            Throw New Exception(objComum.FormataErro(EnuTipoErro.Banco, Err, ex))
        End Try
    End Sub
    Private Sub BuscaNotasPortalSAT(pstrCaminho As String, pdtaDataInicial As Date?, pdtaDataFinal As Date?, pstrCnpjEmpresa As String, pstrCnpjEscritorio As String)
        Try
            Dim strSQL As String
            Dim objCmd As MySql.Data.MySqlClient.MySqlCommand
            Dim objWrite As StreamWriter

            ' Joins cfe to the client profile and that to the office profile, so a note is
            ' returned only when both CNPJs match. Both date bounds are inclusive.
            strSQL = "select c.chave_cfe, c.arquivo_xml from cfe c join perfil_cliente pc on pc.id_perfil_cliente = c.id_perfil_cliente " &
            "join perfil_escritorio pe on pe.id_perfil_escritorio = pc.id_perfil_escritorio where coalesce(pc.cnpj,'') = " & objDataBase.ToSQL(EnuTipoSQL.Texto, pstrCnpjEmpresa) &
             " and coalesce(pe.cnpj,'') = " & objDataBase.ToSQL(EnuTipoSQL.Texto, pstrCnpjEscritorio) & " and c.data_emissao >= " & objDataBase.ToSQL(EnuTipoSQL.Data, pdtaDataInicial) &
             " and c.data_emissao <= " & objDataBase.ToSQL(EnuTipoSQL.Data, pdtaDataFinal)

            objCmd = objDataBase.CriaComandoMySql(strSQL)
            Using objDR As MySql.Data.MySqlClient.MySqlDataReader = objDataBase.CriaDataReaderMySql(objCmd)

                While objDR.Read
                    objComum.AtualizaSplashScreen("Buscando os arquivos de SAT/CF-e XML", "Escrevendo arquivo [" & Convert.ToString(objDR("chave_cfe")) & "]")
                    ' StreamWriter overwrites an existing file, so a repeated key leaves only the
                    ' last row's XML. The text is written in StreamWriter's default UTF-8
                    ' encoding.
                    objWrite = New StreamWriter(pstrCaminho & "\" & "CFe" & Convert.ToString(objDR("chave_cfe")) & ".xml")
                    objWrite.Write(Convert.ToString(objDR("arquivo_xml")))
                    objWrite.Close()
                End While
            End Using
        Catch ex As Exception
            Throw New Exception(objComum.FormataErro(EnuTipoErro.Banco, Err, ex))
        End Try
    End Sub
    Private Sub BuscaNotasPortalNFE(pstrCaminho As String, pdtaDataInicial As Date?, pdtaDataFinal As Date?, pstrCnpjEmpresa As String, pstrCnpjEscritorio As String)
        Try
            ' Entries run before exits. Both write into the same folder, and the NFe_E_ and NFe_S_
            ' prefixes keep files with the same key from overwriting each other.
            BuscaNotasPortalNFEEntradas(pstrCaminho, pdtaDataInicial, pdtaDataFinal, pstrCnpjEmpresa, pstrCnpjEscritorio)
            BuscaNotasPortalNFESaidas(pstrCaminho, pdtaDataInicial, pdtaDataFinal, pstrCnpjEmpresa, pstrCnpjEscritorio)
        Catch ex As Exception
            Throw New Exception(objComum.FormataErro(EnuTipoErro.Banco, Err, ex))
        End Try
    End Sub
    Private Sub BuscaNotasPortalNFEEntradas(pstrCaminho As String, pdtaDataInicial As Date?, pdtaDataFinal As Date?, pstrCnpjEmpresa As String, pstrCnpjEscritorio As String)
        Try
            Dim strSQL As String
            Dim objCmd As MySql.Data.MySqlClient.MySqlCommand
            Dim objWrite As StreamWriter

            ' Only rows whose statusdownloadretorno equals the string '138' and whose xmldownload
            ' is not empty are exported.
            strSQL = "select m.chavenfe, m.xmldownload from manifestacaodestinatario m join perfil_cliente pc on pc.id_perfil_cliente = m.id_perfil_cliente " &
                "join perfil_escritorio pe on pe.id_perfil_escritorio = pc.id_perfil_escritorio where coalesce(pc.cnpj,'') = " & objDataBase.ToSQL(EnuTipoSQL.Texto, pstrCnpjEmpresa) &
                 " and coalesce(pe.cnpj,'') = " & objDataBase.ToSQL(EnuTipoSQL.Texto, pstrCnpjEscritorio) & " and m.dataemissao >= " & objDataBase.ToSQL(EnuTipoSQL.Data, pdtaDataInicial) &
                 " and m.dataemissao <= " & objDataBase.ToSQL(EnuTipoSQL.Data, pdtaDataFinal) & " and coalesce(m.statusdownloadretorno,'') = '138' and coalesce(m.xmldownload,'') <> '' "

            objCmd = objDataBase.CriaComandoMySql(strSQL)

            ' The stage message is shown before the query runs, then replaced for each row with
            ' the key being written.
            objComum.AtualizaSplashScreen("Buscando os arquivos de entrada NF-e/NFC-e XML", String.Empty)
            Using objDR As MySql.Data.MySqlClient.MySqlDataReader = objDataBase.CriaDataReaderMySql(objCmd)
                While objDR.Read
                    objComum.AtualizaSplashScreen("Buscando os arquivos de entrada NF-e/NFC-e XML", "Escrevendo arquivo de Entrada [" & Convert.ToString(objDR("chavenfe")) & "]")

                    Dim strArquivo As String = pstrCaminho & "\" & "NFe_E_" & Convert.ToString(objDR("chavenfe")) & ".xml"

                    objWrite = New StreamWriter(strArquivo)
                    objWrite.Write(Convert.ToString(objDR("xmldownload")))
                    objWrite.Close()

                    Dim blnResumoNota As Boolean = False
                    ' The written file is read back into a DataSet. If it holds a resNFe table,
                    ' the file is deleted below, so only documents without that table remain.
                    Using dst As DataSet = objComum.CarregaXMLDataSet(strArquivo)
                        If Not dst.Tables("resNFe") Is Nothing Then blnResumoNota = True
                    End Using

                    ' The delete runs after the Using block has disposed the DataSet.
                    If blnResumoNota Then
                        My.Computer.FileSystem.DeleteFile(strArquivo)
                    End If
                End While
            End Using
        Catch ex As Exception
            Throw New Exception(objComum.FormataErro(EnuTipoErro.Banco, Err, ex))
        End Try
    End Sub
    Private Sub BuscaNotasPortalNFESaidas(pstrCaminho As String, pdtaDataInicial As Date?, pdtaDataFinal As Date?, pstrCnpjEmpresa As String, pstrCnpjEscritorio As String)
        Try
            Dim strSQL As String
            Dim objCmd As MySql.Data.MySqlClient.MySqlCommand
            Dim objWrite As StreamWriter

            ' Exits come from xml_receita, filtered on nfe_retorno_status 100 and tipo 0, with
            ' nulls treated as 0 by coalesce.
            strSQL = "select x.chave_nfe, x.nfe_retorno_xml from xml_receita x join perfil_cliente pc " &
            "on pc.id_perfil_cliente = x.id_perfil_cliente join perfil_escritorio pe on pe.id_perfil_escritorio = pc.id_perfil_escritorio where coalesce(pc.cnpj,'') = " & objDataBase.ToSQL(EnuTipoSQL.Texto, pstrCnpjEmpresa) &
             " and coalesce(pe.cnpj,'') = " & objDataBase.ToSQL(EnuTipoSQL.Texto, pstrCnpjEscritorio) & " and x.data_emissao >= " & objDataBase.ToSQL(EnuTipoSQL.Data, pdtaDataInicial) &
             " and x.data_emissao <= " & objDataBase.ToSQL(EnuTipoSQL.Data, pdtaDataFinal) & " and coalesce(x.nfe_retorno_status,0) = 100 and coalesce(x.tipo,0) = 0 "

            objCmd = objDataBase.CriaComandoMySql(strSQL)

            objComum.AtualizaSplashScreen("Buscando os arquivos de saída NF-e/NFC-e XML", String.Empty)
            Using objDR As MySql.Data.MySqlClient.MySqlDataReader = objDataBase.CriaDataReaderMySql(objCmd)
                While objDR.Read
                    objComum.AtualizaSplashScreen("Buscando os arquivos de saída NF-e/NFC-e XML", "Saída [" & Convert.ToString(objDR("chave_nfe")) & "]")

                    ' Exit files get the NFe_S_ prefix and, unlike entries, are not read back or
                    ' filtered after writing.
                    objWrite = New StreamWriter(pstrCaminho & "\" & "NFe_S_" & Convert.ToString(objDR("chave_nfe")) & ".xml")
                    objWrite.Write(Convert.ToString(objDR("nfe_retorno_xml")))
                    objWrite.Close()
                End While
            End Using
        Catch ex As Exception
            Throw New Exception(objComum.FormataErro(EnuTipoErro.Banco, Err, ex))
        End Try
    End Sub
    Private Sub BuscaNotasPortalNFSe(pstrCaminho As String, pdtaDataInicial As Date?, pdtaDataFinal As Date?, pstrCnpjEmpresa As String, pstrCnpjEscritorio As String)
        Try
            Dim strSQL As String
            Dim objCmd As MySql.Data.MySqlClient.MySqlCommand
            Dim objWrite As StreamWriter

            ' Files are named by codigoverificacao with the prefix NFSE and no separator.
            strSQL = "select n.codigoverificacao, n.arquivoxml from nfse n join perfil_cliente pc on pc.id_perfil_cliente = n.id_perfil_cliente " &
                "join perfil_escritorio pe on pe.id_perfil_escritorio = pc.id_perfil_escritorio where coalesce(pc.cnpj,'') = " & objDataBase.ToSQL(EnuTipoSQL.Texto, pstrCnpjEmpresa) &
                 " and coalesce(pe.cnpj,'') = " & objDataBase.ToSQL(EnuTipoSQL.Texto, pstrCnpjEscritorio) & " and n.dataemissao >= " & objDataBase.ToSQL(EnuTipoSQL.Data, pdtaDataInicial) &
                 " and n.dataemissao <= " & objDataBase.ToSQL(EnuTipoSQL.Data, pdtaDataFinal)

            objCmd = objDataBase.CriaComandoMySql(strSQL)
            Using objDR As MySql.Data.MySqlClient.MySqlDataReader = objDataBase.CriaDataReaderMySql(objCmd)

                ' Rows are written as they are read, so a failure part way through leaves the
                ' files already written in place.
                While objDR.Read
                    objComum.AtualizaSplashScreen("Buscando os arquivos de NFS-e XML", "Escrevendo arquivo [" & Convert.ToString(objDR("codigoverificacao")) & "]")
                    objWrite = New StreamWriter(pstrCaminho & "\" & "NFSE" & Convert.ToString(objDR("codigoverificacao")) & ".xml")
                    objWrite.Write(Convert.ToString(objDR("arquivoxml")))
                    objWrite.Close()
                End While
            End Using
        Catch ex As Exception
            Throw New Exception(objComum.FormataErro(EnuTipoErro.Banco, Err, ex))
        End Try
    End Sub

    ''' <summary>
    ''' Checks run in this order: office CNPJ present, office has a portal profile, client has a
    ''' portal profile. The first failed check throws, so this never returns False.
    ''' </summary>
    Public Function ValidaPortal(pstrCnpjEscritorio As String, pstrCnpjEmpresa As String) As Boolean Implements IPortal.ValidaPortal
        Try
            Dim blnRetorno As Boolean = False

            ' Checked before any query, so a missing office CNPJ fails without touching the
            ' database.
            If String.IsNullOrEmpty(pstrCnpjEscritorio) Then
                Throw New Exception("Favor informar nos Parâmetros da Escrita Fiscal o CNPJ do Escritório.")
            End If

            ' These checks call this class's own methods, so their errors bypass the FormataErro
            ' wrapping of PortalBLL's public check methods.
            If (Me.VerificaSeEscritorioHabilitadoPortal(pstrCnpjEscritorio) = False) Then
                Throw New Exception("O escritório não possui um perfil no BuddyWeb Portal para ter acesso às notas de seus clientes. Para maiores informações sobre esse novo produto, contactar o suporte técnico do Zentevo Data.")
            End If

            ' The client CNPJ is not tested for empty here. It is passed straight to the data
            ' layer.
            If (Me.VerificaSeClienteHabilitadoPortal(pstrCnpjEmpresa) = False) Then
                Throw New Exception("A empresa não possui um perfil no BuddyWeb Portal para armazenamento de seus arquivos eletrônicos na nuvem. Para maiores informações sobre esse novo produto, contactar o suporte técnico do Zentevo Data.")

            End If
            ' Reached only when both profile checks return True.
            blnRetorno = True

            Return blnRetorno

        Catch ex As Exception
            ' Every failure, including the three messages above, is rethrown as a new plain
            ' Exception with the same text. Database errors from the two check methods arrive here
            ' already formatted by their own FormataErro call.
            Throw New Exception(ex.Message)

        End Try
    End Function
End Class
