Imports Comum.Modelo
Imports DataBase.Modelo

''' <summary>
''' Shared helpers. Several members are overloads that differ only in parameter types or count, so
''' each call binds by its argument types.
''' </summary>
Public Interface IComum
    ''' <summary>
    ''' Takes both the Visual Basic Err object and a .NET exception. The shown callers pass
    ''' EnuTipoErro.Banco, Err and the caught exception, and they use the returned string as the
    ''' message of a new exception.
    ''' </summary>
    Function FormataErro(penuTipo As EnuTipoErro, perrError As ErrObject, pException As Exception) As String
    Function CarregaXMLDataSet(pstrArquivo As String) As DataSet
    ''' <summary>
    ''' This overload adds a Boolean, which is the only thing that separates it from the one above.
    ''' The shown callers use the one-argument form with the path of a file they have just written.
    ''' </summary>
    Function CarregaXMLDataSet(pstrXml As String, pblnArquivoFisico As Boolean) As DataSet
    Function SubstituiCaracteresEspeciais(pstrProduto As String) As String
    Function InverteCompetencia(pstrCompetencia As String) As String
    Function DesinverteCompetencia(pstrCompetencia As String) As String
    Function PrimeiroDiaCompetencia(pstrCompetencia As String) As Date
    Function PrimeiroDiaDoMes() As Date
    Function UltimoDiaCompetencia(pstrCompetencia As String) As Date
    Function UltimoDiaDoMes() As Date
    Function CompleteString(pstrString As String, pstrTexto As String, pintCount As Integer) As String
    Function RetornaCompetenciaData(pdtaData As Date?) As String
    Function RetornaExercicio(pstrDtCompete As String) As Integer
    Function SemAcento(pstrTexto As String) As String
    Function VerificaVersaoWindows() As String
    Function VerificaSeXmlValido(pstrCaminho As String) As Boolean
    ''' <summary>
    ''' The result comes back through the ByRef pstrRetorno argument, not as a return value.
    ''' SetSaveSetting likewise takes its value ByRef as Object.
    ''' </summary>
    Sub GetSaveSetting(pstrName As String, pstrSection As String, pstrKey As String, ByRef pstrRetorno As String, penuOpcao As EnuSetSaveSetting)
    Sub SetSaveSetting(pstrName As String, pstrSection As String, pstrKey As String, ByRef pObjeto As Object, penuOpcao As EnuSetSaveSetting)
    ''' <summary>
    ''' Returns four address parts through ByRef arguments. The last parameter is optional and
    ''' defaults to an empty string.
    ''' </summary>
    Sub SeparaEndereco(ByRef pstrTipoLogradouro As String, ByRef pstrLogradouro As String, ByRef pstrNumero As String, ByRef pstrComplemento As String, pstrEndereco As String, Optional pstrEnderecoNumero As String = "")
    Function TrazTipoLogradouro(pstrEndereco As String) As String
    Function VerificaSeColunaExisteDataRow(pDr As DataRow(), pstrColuna As String) As Boolean
    Function LeArquivo(pstrArquivo As String) As String
    Function RetornaMascaraCnpjCpf(pstrCnpjCpf As String) As String
    Function ToUI(penuTipo As EnuTipoSQL, pobjConteudo As Object) As Object
    Function RetornaSoNumero(pstrTexto As String) As String
    Function FormataData(pstrdata As String) As String
    Function CalculaCompetencia(pstrCompetencia As String, pintQuantidade As Integer) As String
    ''' <summary>
    ''' This overload takes two competences and returns Short. The one above takes a competence and
    ''' an Integer and returns String.
    ''' </summary>
    Function CalculaCompetencia(pstrCompetenciaIni As String, pstrCompetenciaFim As String) As Short
    ''' <summary>
    ''' Takes an upper and a lower line of text. The shown callers pass String.Empty as the lower
    ''' line when a stage starts, then pass per-file text.
    ''' </summary>
    Sub AtualizaSplashScreen(pstrMensagemAcima As String, pstrMensagemAbaixo As String)
    Function RetornaXmlString(pXML As String) As String
    Sub ExluiPastas(pstrPasta As String)
    Function ToMask(penuMascara As EnuMascara, pobjConteudo As Object) As String
    Function VerificaSeCfopDevolucao(pstrCfop As String) As Boolean
    Function RetornaTipoLancamento(pTipoLancamento As EnuTipoLancamento) As String
    Function RetornaTabelaLancamento(pTipoLancamento As EnuTipoLancamento) As String
    Sub CriaDiretorioImagens()
    Function RetornaDiretorioImagens() As String
    Function RetornaDiretorioInstalacao() As String
    Function ValidaCNPJCPF(pstrValor As String, pblnCNPJ As Boolean) As Boolean
    Function ValidaPIS(pstrValor As String) As Boolean
    ''' <summary>
    ''' Both decoders take their input ByRef, so an implementation can reassign the caller's
    ''' variable.
    ''' </summary>
    Function DecodificaStringURL(ByRef pstrTextoCodificado As String) As String
    Function DecodificaStringBase64(ByRef pstrTextoCodificadoBase64 As String) As String
    Function RetornaTamanhoColuna() As Decimal
    ''' <summary>
    ''' Overload of UltimoDiaDoMes that takes a date, unlike the form with no argument.
    ''' </summary>
    Function UltimoDiaDoMes(pData As Date) As Date
    Function VerificaSeEmpresaCompetenciaApurada(pstrEmpresa As String, pstrCompetencia As String) As Boolean
    ''' <summary>
    ''' pintExercicio defaults to 0 here and in RetornaCNPJEmpresa.
    ''' </summary>
    Function RetornaInscricaoEmpresa(pstrEmpresa As String, Optional pintExercicio As Short = 0) As String
    Function RetornaCNPJEmpresa(pstrEmpresa As String, Optional pintExercicio As Short = 0) As String
    Sub SalvarArquivoBase64(pstrArquivoBase64 As String, pstrCaminhoArquivo As String)
    Sub CompactaArquivoZip(pstrArquivoZip As String, pstrArquivo As String, pblnAlerta As Boolean)
    Function RetornaNomeMunicipio(pCodMunicipio As String) As String
    ''' <summary>
    ''' Overloaded by a String municipality code or by a Short state number.
    ''' </summary>
    Function RetornaCodigoUF(pCodMunicipio As String) As String
    Function RetornaCodigoUF(pNroUF As Short) As String
    Function RetornaCodigoPlano(pEmpresa As String) As String
    Function RetornaRazaoSocialEmpresa(pEmpresa As String) As String
    Function RetornaRazaoSocialFornecedor(pCodigo As Integer) As String
    Function RetornaRazaoSocialCliente(pCodigo As Integer) As String
    Function RetornaTipoLucroEmpresa(pEmpresa As String, pCompetencia As String) As String
    Function RetornaTipoContabilEmpresa(pEmpresa As String, pExercicio As Short) As String
    Function RetornaInicioSpedContribuicoes(pEmpresa As String, pExercicio As Short) As String
    Function VerificaSeEmpresaTemCentroCusto(pEmpresa As String, pExercicio As Short) As Boolean
    Function VerificaSeEmpresaContabilizaRetencao(pEmpresa As String, pExercicio As Short) As Boolean
    Function VerificaSeExistrTrigger(pTabela As String, pTrigger As String) As Boolean
    Function SoTemNumero(pstrTexto As String) As Boolean
End Interface
