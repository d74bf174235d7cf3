Imports Comum.BLL
Imports Comum.Modelo

<Collection("Banco")>
Public Class PortalTestes
    Implements IDisposable

    Private Const ESCRITORIO As String = "11.111.111/0001-11"
    Private Const EMPRESA As String = "22.222.222/0001-22"
    Private Const RAIZ As String = "/IxsaTro"

    ''' <summary>
    ''' Captured when the instance is built, before any test creates folders, so Dispose removes the
    ''' root only if these tests created it.
    ''' </summary>
    Private ReadOnly blnRaizExistia As Boolean = IO.Directory.Exists(RAIZ)
    Private ReadOnly lstCaminhos As New List(Of String)
    Private ReadOnly objPortal As New PortalBLL

    Public Sub New()
        ' Clears leftovers from an earlier run first, so the fixed ids inserted below cannot clash
        ' with rows that are still there.
        Dispose()
        ' Office 1 (ESCRITORIO) is released, with liberado 1. Office 2 exists but has liberado 0.
        Executa("Portal", "insert into perfil_escritorio (id_perfil_escritorio, cnpj, liberado) values (@p0, @p1, @p2), (@p3, @p4, @p5)", 1, ESCRITORIO, 1, 2, "33.333.333/0001-33", 0)
        ' Client 42 (EMPRESA) is released under office 1. Client 43 is stored but has liberado 0.
        ' The tests below tell these two apart.
        Executa("Portal", "insert into perfil_cliente (id_perfil_cliente, id_perfil_escritorio, cnpj, liberado) values (@p0, @p1, @p2, @p3), (@p4, @p5, @p6, @p7)", 42, 1, EMPRESA, 1, 43, 1, "44.444.444/0001-44", 0)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Limpa("Portal", "perfil_escritorio", "perfil_cliente", "cfe", "manifestacaodestinatario", "xml_receita", "nfse")
        ' TipoImportacao is shared static state, so it is reset here to stop the next test
        ' inheriting the type set by Caminho.
        SistemaImportacaoInfo.TipoImportacao = 0
        For Each strCaminho As String In lstCaminhos
            If IO.Directory.Exists(strCaminho) Then IO.Directory.Delete(strCaminho, True)
        Next
        If Not blnRaizExistia AndAlso IO.Directory.Exists(RAIZ) Then IO.Directory.Delete(RAIZ, True)
    End Sub

    Private Function Caminho(penuTipo As EnuTipoImportacao) As String
        ' The import type has to be set before VerificaCaminho runs, because the folder it returns
        ' depends on the type (see VerificaCaminhoEsvaziaAPastaDoTipo).
        SistemaImportacaoInfo.TipoImportacao = penuTipo
        Dim strCaminho As String = objPortal.VerificaCaminho("00.001", "01/2024")
        ' The path is recorded so that Dispose deletes it, along with everything written into it.
        lstCaminhos.Add(strCaminho)
        Return strCaminho
    End Function

    Private Shared Function Arquivos(pstrCaminho As String) As String()
        ' Each file becomes "name=content", and the list is sorted so the assertions do not depend
        ' on the order in which the directory is enumerated.
        Return IO.Directory.GetFiles(pstrCaminho).Select(Function(strArquivo) IO.Path.GetFileName(strArquivo) & "=" & IO.File.ReadAllText(strArquivo)).OrderBy(Function(strArquivo) strArquivo).ToArray()
    End Function

    <Fact>
    Public Sub BuscaNotasPortal()
        Executa("Portal", "insert into cfe (id_perfil_cliente, chave_cfe, data_emissao, arquivo_xml) values (@p0, @p1, @p2, @p3)", 42, "C1", #1/15/2024#, "<CFe>1</CFe>")

        Assert.True(objPortal.ValidaPortal(ESCRITORIO, EMPRESA))
        Dim strCaminho As String = Caminho(EnuTipoImportacao.SAT)
        objPortal.BuscaNotasPortal(strCaminho, #1/1/2024#, #1/31/2024#, EMPRESA, ESCRITORIO)

        Assert.Equal({"CFeC1.xml=<CFe>1</CFe>"}, Arquivos(strCaminho))
        Assert.Equal("Buscando os arquivos de SAT/CF-e XML" & vbCrLf & "Escrevendo arquivo [C1]", DevExpress.XtraSplashScreen.SplashScreenManager.Default.Descricao)
    End Sub

    <Theory>
    <InlineData("", EMPRESA, "Favor informar nos Parâmetros da Escrita Fiscal o CNPJ do Escritório.")>
    <InlineData("33.333.333/0001-33", EMPRESA, "O escritório não possui um perfil")>
    <InlineData(ESCRITORIO, "44.444.444/0001-44", "A empresa não possui um perfil")>
    Public Sub ValidaPortalRecusa(pstrEscritorio As String, pstrEmpresa As String, pstrMensagem As String)
        ' StartsWith lets the message carry more text after the expected prefix. Office 2 and
        ' client 43 do exist but are not released, so they are still reported as having no
        ' profile.
        Assert.StartsWith(pstrMensagem, Assert.Throws(Of Exception)(Function() objPortal.ValidaPortal(pstrEscritorio, pstrEmpresa)).Message)
    End Sub

    <Fact>
    Public Sub PerfisLiberados()
        Assert.True(objPortal.VerificaSeEscritorioHabilitadoPortal(ESCRITORIO))
        Assert.False(objPortal.VerificaSeEscritorioHabilitadoPortal("33.333.333/0001-33"))
        Assert.True(objPortal.VerificaSeClienteHabilitadoPortal(EMPRESA))
        Assert.False(objPortal.VerificaSeClienteHabilitadoPortal("44.444.444/0001-44"))
        Assert.Equal(42, objPortal.RetornaIdPerfilClientePortal(EMPRESA))
        ' An unreleased client gives 0 rather than its stored id of 43.
        Assert.Equal(0, objPortal.RetornaIdPerfilClientePortal("44.444.444/0001-44"))
    End Sub

    <Theory>
    <InlineData(EnuTipoImportacao.SAT, "SAT")>
    <InlineData(EnuTipoImportacao.NFe, "NFE")>
    <InlineData(EnuTipoImportacao.NFSe, "NFSE")>
    Public Sub VerificaCaminhoEsvaziaAPastaDoTipo(penuTipo As EnuTipoImportacao, pstrPasta As String)
        Dim strCaminho As String = Caminho(penuTipo)
        IO.File.WriteAllText(strCaminho & "\velho.xml", "")

        Assert.Equal(strCaminho, Caminho(penuTipo))
        ' "00.001" and "01/2024" lose their punctuation and become "00001_012024". Backslashes are
        ' turned into slashes so the comparison does not depend on the separator.
        Assert.Equal(RAIZ & "/Aplicativos/Importacao/Spool/" & pstrPasta & "/00001_012024", strCaminho.Replace("\", "/"))
        Assert.Empty(IO.Directory.GetFileSystemEntries(strCaminho))
    End Sub

    <Fact>
    Public Sub BuscaNotasPortalNFeSemResumos()
        Dim strSQL As String = "insert into manifestacaodestinatario (id_perfil_cliente, chavenfe, dataemissao, statusdownloadretorno, xmldownload) values (@p0, @p1, @p2, @p3, @p4)"
        ' Status 138 with a full nfeProc is written out as NFe_E_E1.xml.
        Executa("Portal", strSQL, 42, "E1", #1/10/2024#, "138", "<nfeProc><NFe><infNFe><nNF>1</nNF></infNFe></NFe></nfeProc>")
        ' Also status 138, but the XML is a resNFe summary, so no file is written for it.
        Executa("Portal", strSQL, 42, "E2", #1/10/2024#, "138", "<resNFe versao=""1.01""><chNFe>E2</chNFe></resNFe>")
        ' Status 137 is left out even though its XML is an nfeProc.
        Executa("Portal", strSQL, 42, "E3", #1/10/2024#, "137", "<nfeProc/>")
        strSQL = "insert into xml_receita (id_perfil_cliente, chave_nfe, data_emissao, nfe_retorno_status, tipo, nfe_retorno_xml) values (@p0, @p1, @p2, @p3, @p4, @p5)"
        Executa("Portal", strSQL, 42, "S1", #1/20/2024#, 100, 0, "<nfeProc>S1</nfeProc>")
        ' Tipo 1 is left out; only the tipo 0 row (S1) produces NFe_S_S1.xml.
        Executa("Portal", strSQL, 42, "S2", #1/20/2024#, 100, 1, "<nfeProc>S2</nfeProc>")

        Dim strCaminho As String = Caminho(EnuTipoImportacao.NFe)
        objPortal.BuscaNotasPortal(strCaminho, #1/1/2024#, #1/31/2024#, EMPRESA, ESCRITORIO)

        Assert.Equal({"NFe_E_E1.xml=<nfeProc><NFe><infNFe><nNF>1</nNF></infNFe></NFe></nfeProc>", "NFe_S_S1.xml=<nfeProc>S1</nfeProc>"}, Arquivos(strCaminho))
    End Sub

    <Fact>
    Public Sub BuscaNotasPortalNFSeNoPeriodo()
        ' @p1 is used twice, so arquivoxml equals the verification code, which is why the expected
        ' file content is just "N1".
        Dim strSQL As String = "insert into nfse (id_perfil_cliente, codigoverificacao, dataemissao, arquivoxml) values (@p0, @p1, @p2, @p1)"
        ' N1 and N2 fall on the first and last day of the period and are kept, so both bounds are
        ' inclusive.
        Executa("Portal", strSQL, 42, "N1", #1/1/2024#)
        Executa("Portal", strSQL, 42, "N2", #1/31/2024#)
        ' N3 and N4 fall just outside the period and are skipped.
        Executa("Portal", strSQL, 42, "N3", #12/31/2023#)
        Executa("Portal", strSQL, 42, "N4", #2/1/2024#)
        ' N5 is inside the period but belongs to client 43, not to EMPRESA.
        Executa("Portal", strSQL, 43, "N5", #1/15/2024#)

        Dim strCaminho As String = Caminho(EnuTipoImportacao.NFSe)
        objPortal.BuscaNotasPortal(strCaminho, #1/1/2024#, #1/31/2024#, EMPRESA, ESCRITORIO)

        Assert.Equal({"NFSEN1.xml=N1", "NFSEN2.xml=N2"}, Arquivos(strCaminho))
    End Sub

    <Fact>
    Public Sub BuscaNotasPortalSemPasta()
        ' The empty path is rejected, and the exception carries the message checked below.
        Dim objErro As Exception = Assert.Throws(Of Exception)(Sub() objPortal.BuscaNotasPortal("", #1/1/2024#, #1/31/2024#, EMPRESA, ESCRITORIO))

        Assert.Equal("Favor informar o caminho onde as notas fiscais serão gravadas.", objErro.Message)
    End Sub

End Class
