Imports Comum.Modelo
Imports Comum.DAL
Imports System.IO
Imports System.Data
Imports DataBase.Modelo
Imports System.IO.Compression

''' <summary>
''' Facade over ComumDAL. Each member forwards its arguments unchanged and returns the data-layer
''' result. Any failure is rethrown as a new Exception whose message is the FormataErro text. The
''' caught exception is not attached as InnerException, so callers see only the message.
''' </summary>
Public Class ComumBLL

    Implements Comum.DAL.IComum

    ''' <summary>
    ''' ReadOnly field set once in the constructor, so every call on an instance uses the same
    ''' data-layer object.
    ''' </summary>
    Private ReadOnly objComum As ComumDAL
    ''' <summary>
    ''' Builds the single ComumDAL that every member forwards to. The constructor body has no Try,
    ''' so an exception raised while creating ComumDAL reaches the caller as it is. It gets none of
    ''' the FormataErro wrapping the other members apply, and no instance is produced.
    ''' </summary>
    Sub New()
        objComum = New ComumDAL
    End Sub

    ''' <summary>
    ''' This method and SetSaveSetting implement IComum, so they are reachable through a ComumBLL
    ''' reference and through IComum alike.
    ''' </summary>
    Public Sub GetSaveSetting(pstrName As String, pstrSection As String, pstrKey As String, ByRef pstrRetorno As String, penuOpcao As EnuSetSaveSetting) Implements IComum.GetSaveSetting

        ' Only the forwarded call sits inside the Try, so the wrapper adds no checks of its own.
        ' Empty, Nothing or malformed names, sections and keys reach the data layer unchanged, and
        ' the data layer alone decides the outcome.
        Try
            ' pstrRetorno is ByRef, so any value the data layer assigns to it becomes visible to
            ' the caller.
            objComum.GetSaveSetting(pstrName, pstrSection, pstrKey, pstrRetorno, penuOpcao)

        Catch ex As Exception
            ' Inside a Catch block, Err holds the number and description of the caught exception,
            ' so FormataErro can read both from Err and ex.
            Throw New Exception(objComum.FormataErro(EnuTipoErro.MensagemCRUD, Err, ex))
        End Try

    End Sub

    Public Sub SetSaveSetting(pstrName As String, pstrSection As String, pstrKey As String, ByRef pObjeto As Object, penuOpcao As EnuSetSaveSetting) Implements IComum.SetSaveSetting

        Try
            ' pObjeto is ByRef, so the data layer can replace the caller's object.
            objComum.SetSaveSetting(pstrName, pstrSection, pstrKey, pObjeto, penuOpcao)

        Catch ex As Exception
            ' Whatever type the data layer threw, the caller receives a plain Exception. A caller
            ' that catches a narrower type, such as IOException, around these members never
            ' matches it. Only the Message text tells one failure from another.
            Throw New Exception(objComum.FormataErro(EnuTipoErro.MensagemCRUD, Err, ex))
        End Try

    End Sub

    ''' <summary>
    ''' The first four parameters are ByRef outputs. pstrEndereco and the optional
    ''' pstrEnderecoNumero are passed through as given, with an empty string when the number is
    ''' omitted.
    ''' </summary>
    Public Sub SeparaEndereco(ByRef pstrTipoLogradouro As String, ByRef pstrLogradouro As String, ByRef pstrNumero As String, ByRef pstrComplemento As String, pstrEndereco As String, Optional pstrEnderecoNumero As String = "") Implements IComum.SeparaEndereco

        ' The four ByRef outputs go straight through to the data layer. For variables passed by
        ' the caller, any assignment the data layer makes before it throws stays visible after the
        ' wrapped exception arrives.
        Try
            objComum.SeparaEndereco(pstrTipoLogradouro, pstrLogradouro, pstrNumero, pstrComplemento, pstrEndereco, pstrEnderecoNumero)

        Catch ex As Exception
            Throw New Exception(objComum.FormataErro(EnuTipoErro.MensagemCRUD, Err, ex))
        End Try

    End Sub

    ''' <summary>
    ''' If formatting fails, the catch tries once more with MensagemErro. A failure in that second
    ''' call leaves the catch unwrapped.
    ''' </summary>
    Public Function FormataErro(penuTipo As EnuTipoErro, perrError As ErrObject, pException As Exception) As String Implements IComum.FormataErro

        Try
            ' On success the data layer's text is returned unchanged, and the Catch runs only when
            ' formatting itself fails. Members from VerificaSeColunaExisteDataRow onward call this
            ' method, so this fallback also sits on their error paths.
            Return objComum.FormataErro(penuTipo, perrError, pException)

        Catch ex As Exception
            ' Here ex is the exception raised by the first formatting attempt, and pException is
            ' not passed to this second call. The message therefore describes the formatting
            ' failure. For example, if formatting a MensagemCRUD error throws, the caller sees
            ' MensagemErro text built from that formatting error.
            Throw New Exception(objComum.FormataErro(EnuTipoErro.MensagemErro, Err, ex))
        End Try

    End Function

    ''' <summary>
    ''' The CarregaXMLDataSet overloads differ by argument count, and a single String selects this
    ''' one. The DataSet comes back from the data layer as it is. Failures are wrapped with the
    ''' MensagemErro kind rather than MensagemCRUD.
    ''' </summary>
    Public Function CarregaXMLDataSet(pstrArquivo As String) As DataSet Implements IComum.CarregaXMLDataSet

        Try
            Return objComum.CarregaXMLDataSet(pstrArquivo)

        Catch ex As Exception
            Throw New Exception(objComum.FormataErro(EnuTipoErro.MensagemErro, Err, ex))
        End Try

    End Function

    ''' <summary>
    ''' The Boolean is forwarded without being examined here. How pstrXml is read for each value is
    ''' decided by the matching data-layer overload.
    ''' </summary>
    Public Function CarregaXMLDataSet(pstrXml As String, pblnArquivoFisico As Boolean) As DataSet Implements IComum.CarregaXMLDataSet

        Try
            Return objComum.CarregaXMLDataSet(pstrXml, pblnArquivoFisico)

        Catch ex As Exception
            Throw New Exception(objComum.FormataErro(EnuTipoErro.MensagemErro, Err, ex))
        End Try

    End Function

    ''' <summary>
    ''' The members from here to SoTemNumero repeat the same Try/Catch shape. What varies is the
    ''' data-layer method called and the error kind passed, MensagemErro or MensagemCRUD. The other
    ''' difference is whether the Catch formats through objComum, through this class's FormataErro,
    ''' or not at all.
    ''' </summary>
    Public Function SubstituiCaracteresEspeciais(pstrProduto As String) As String Implements IComum.SubstituiCaracteresEspeciais

        Try
            Return objComum.SubstituiCaracteresEspeciais(pstrProduto)

        Catch ex As Exception
            Throw New Exception(objComum.FormataErro(EnuTipoErro.MensagemErro, Err, ex))
        End Try

    End Function

    ''' <summary>
    ''' The competence string is forwarded untouched, and no format check happens here. A malformed
    ''' value fails, if it fails at all, in the data layer and arrives wrapped with MensagemErro.
    ''' </summary>
    Public Function InverteCompetencia(pstrCompetencia As String) As String Implements IComum.InverteCompetencia

        Try
            Return objComum.InverteCompetencia(pstrCompetencia)

        Catch ex As Exception
            Throw New Exception(objComum.FormataErro(EnuTipoErro.MensagemErro, Err, ex))
        End Try

    End Function

    Public Function DesinverteCompetencia(pstrCompetencia As String) As String Implements IComum.DesinverteCompetencia

        Try
            Return objComum.DesinverteCompetencia(pstrCompetencia)

        Catch ex As Exception
            Throw New Exception(objComum.FormataErro(EnuTipoErro.MensagemErro, Err, ex))
        End Try

    End Function

    ''' <summary>
    ''' The result is a Date, a value type. On failure control leaves through the Throw, so the
    ''' caller never receives a default Date in place of a real one.
    ''' </summary>
    Public Function PrimeiroDiaCompetencia(pstrCompetencia As String) As Date Implements IComum.PrimeiroDiaCompetencia

        Try
            Return objComum.PrimeiroDiaCompetencia(pstrCompetencia)

        Catch ex As Exception
            Throw New Exception(objComum.FormataErro(EnuTipoErro.MensagemErro, Err, ex))
        End Try

    End Function

    ''' <summary>
    ''' This takes no arguments, so any failure comes from the data layer itself. It is still
    ''' wrapped the same way as the members that take input.
    ''' </summary>
    Public Function PrimeiroDiaDoMes() As Date Implements IComum.PrimeiroDiaDoMes

        Try
            Return objComum.PrimeiroDiaDoMes()

        Catch ex As Exception
            Throw New Exception(objComum.FormataErro(EnuTipoErro.MensagemErro, Err, ex))
        End Try

    End Function

    Public Function UltimoDiaCompetencia(pstrCompetencia As String) As Date Implements IComum.UltimoDiaCompetencia

        Try
            Return objComum.UltimoDiaCompetencia(pstrCompetencia)

        Catch ex As Exception
            Throw New Exception(objComum.FormataErro(EnuTipoErro.MensagemErro, Err, ex))
        End Try

    End Function

    ''' <summary>
    ''' This is overloaded with the Date version below, and calling UltimoDiaDoMes() with no
    ''' argument selects this one.
    ''' </summary>
    Public Function UltimoDiaDoMes() As Date Implements IComum.UltimoDiaDoMes

        Try
            Return objComum.UltimoDiaDoMes()

        Catch ex As Exception
            Throw New Exception(objComum.FormataErro(EnuTipoErro.MensagemErro, Err, ex))
        End Try

    End Function

    ''' <summary>
    ''' The Date is a value type passed ByVal, so the data layer cannot change the caller's date.
    ''' </summary>
    Public Function UltimoDiaDoMes(pData As Date) As Date Implements IComum.UltimoDiaDoMes

        Try
            Return objComum.UltimoDiaDoMes(pData)

        Catch ex As Exception
            Throw New Exception(objComum.FormataErro(EnuTipoErro.MensagemErro, Err, ex))
        End Try

    End Function

    ''' <summary>
    ''' The three arguments are forwarded in their declared order. pintCount is not checked here, so
    ''' zero or negative counts reach the data layer as given.
    ''' </summary>
    Public Function CompleteString(pstrString As String, pstrTexto As String, pintCount As Integer) As String Implements IComum.CompleteString

        Try
            Return objComum.CompleteString(pstrString, pstrTexto, pintCount)

        Catch ex As Exception
            Throw New Exception(objComum.FormataErro(EnuTipoErro.MensagemErro, Err, ex))
        End Try

    End Function

    ''' <summary>
    ''' The argument is nullable, and Nothing is forwarded as is.
    ''' </summary>
    Public Function RetornaCompetenciaData(pdtaData As Date?) As String Implements IComum.RetornaCompetenciaData

        Try
            Return objComum.RetornaCompetenciaData(pdtaData)

        Catch ex As Exception
            Throw New Exception(objComum.FormataErro(EnuTipoErro.MensagemErro, Err, ex))
        End Try

    End Function

    ''' <summary>
    ''' A failure throws instead of returning 0, so a caller cannot mistake a failed call for a
    ''' result of zero.
    ''' </summary>
    Public Function RetornaExercicio(pstrDtCompete As String) As Integer Implements IComum.RetornaExercicio

        Try
            Return objComum.RetornaExercicio(pstrDtCompete)

        Catch ex As Exception
            Throw New Exception(objComum.FormataErro(EnuTipoErro.MensagemErro, Err, ex))
        End Try

    End Function

    Public Function SemAcento(pstrTexto As String) As String Implements IComum.SemAcento

        Try
            Return objComum.SemAcento(pstrTexto)

        Catch ex As Exception
            Throw New Exception(objComum.FormataErro(EnuTipoErro.MensagemErro, Err, ex))
        End Try

    End Function

    Public Function VerificaVersaoWindows() As String Implements IComum.VerificaVersaoWindows

        Try
            Return objComum.VerificaVersaoWindows()

        Catch ex As Exception
            Throw New Exception(objComum.FormataErro(EnuTipoErro.MensagemErro, Err, ex))
        End Try

    End Function

    ''' <summary>
    ''' False and an exception are distinct outcomes. The caller gets False only when the data layer
    ''' returns it, and any error raised while checking arrives as an exception.
    ''' </summary>
    Public Function VerificaSeXmlValido(pstrCaminho As String) As Boolean Implements IComum.VerificaSeXmlValido

        Try
            Return objComum.VerificaSeXmlValido(pstrCaminho)

        Catch ex As Exception
            Throw New Exception(objComum.FormataErro(EnuTipoErro.MensagemErro, Err, ex))
        End Try

    End Function

    Public Function TrazTipoLogradouro(pstrEndereco As String) As String Implements IComum.TrazTipoLogradouro

        Try
            Return objComum.TrazTipoLogradouro(pstrEndereco)

        Catch ex As Exception
            Throw New Exception(objComum.FormataErro(EnuTipoErro.MensagemErro, Err, ex))
        End Try

    End Function

    ''' <summary>
    ''' The DataRow array is a reference type, so the data layer works on the caller's own array.
    ''' Any change it makes to those rows is visible to the caller afterwards.
    ''' </summary>
    Public Function VerificaSeColunaExisteDataRow(pDr() As DataRow, pstrColuna As String) As Boolean Implements IComum.VerificaSeColunaExisteDataRow

        Try
            Return objComum.VerificaSeColunaExisteDataRow(pDr, pstrColuna)

        Catch ex As Exception
            ' From here on, errors go through this class's own FormataErro rather than objComum's.
            ' The result is the same unless formatting itself throws, and then the retry in
            ' FormataErro applies.
            Throw New Exception(FormataErro(EnuTipoErro.MensagemErro, Err, ex))
        End Try

    End Function

    Public Function LeArquivo(pstrArquivo As String) As String Implements IComum.LeArquivo

        Try
            Return objComum.LeArquivo(pstrArquivo)

        Catch ex As Exception
            ' The call to FormataErro sits inside the Throw expression. If FormataErro itself
            ' throws, the New Exception here is never built, and the caller receives the exception
            ' thrown by FormataErro's own Catch instead.
            Throw New Exception(FormataErro(EnuTipoErro.MensagemErro, Err, ex))
        End Try

    End Function

    Public Function RetornaMascaraCnpjCpf(pstrCnpjCpf As String) As String Implements IComum.RetornaMascaraCnpjCpf

        Try
            Return objComum.RetornaMascaraCnpjCpf(pstrCnpjCpf)

        Catch ex As Exception
            Throw New Exception(FormataErro(EnuTipoErro.MensagemErro, Err, ex))
        End Try

    End Function

    ''' <summary>
    ''' Object goes in and Object comes out, and the EnuTipoSQL value is only forwarded. The
    ''' returned Object is whatever the data layer produced, so callers must convert it themselves.
    ''' </summary>
    Public Function ToUI(penuTipo As EnuTipoSQL, pobjConteudo As Object) As Object Implements IComum.ToUI

        Try
            Return objComum.ToUI(penuTipo, pobjConteudo)

        Catch ex As Exception
            Throw New Exception(FormataErro(EnuTipoErro.MensagemCRUD, Err, ex))
        End Try

    End Function

    Public Function RetornaSoNumero(pstrTexto As String) As String Implements IComum.RetornaSoNumero

        Try
            Return objComum.RetornaSoNumero(pstrTexto)

        Catch ex As Exception
            Throw New Exception(FormataErro(EnuTipoErro.MensagemErro, Err, ex))
        End Try

    End Function

    Public Function FormataData(pstrdata As String) As String Implements IComum.FormataData

        Try
            Return objComum.FormataData(pstrdata)

        Catch ex As Exception
            ' This member formats through objComum directly, unlike its neighbours. If formatting
            ' fails here, the retry in this class's FormataErro does not apply.
            Throw New Exception(objComum.FormataErro(EnuTipoErro.MensagemCRUD, Err, ex))
        End Try

    End Function

    ''' <summary>
    ''' This is overloaded with the two-String version below. A String plus an Integer selects this
    ''' one, and the result is a String.
    ''' </summary>
    Public Function CalculaCompetencia(pstrCompetencia As String, pintQuantidade As Integer) As String Implements IComum.CalculaCompetencia

        Try
            Return objComum.CalculaCompetencia(pstrCompetencia, pintQuantidade)

        Catch ex As Exception
            Throw New Exception(FormataErro(EnuTipoErro.MensagemErro, Err, ex))
        End Try

    End Function

    ''' <summary>
    ''' This overload differs from the one above only by parameter types, and it returns Short
    ''' instead of String.
    ''' </summary>
    Public Function CalculaCompetencia(pstrCompetenciaIni As String, pstrCompetenciaFim As String) As Short Implements IComum.CalculaCompetencia

        Try
            Return objComum.CalculaCompetencia(pstrCompetenciaIni, pstrCompetenciaFim)

        Catch ex As Exception
            Throw New Exception(FormataErro(EnuTipoErro.MensagemErro, Err, ex))
        End Try

    End Function

    ''' <summary>
    ''' This is a Sub, so nothing is returned. Success shows only as the absence of an exception.
    ''' </summary>
    Public Sub AtualizaSplashScreen(pstrMensagemAcima As String, pstrMensagemAbaixo As String) Implements IComum.AtualizaSplashScreen

        Try
            objComum.AtualizaSplashScreen(pstrMensagemAcima, pstrMensagemAbaixo)

        Catch ex As Exception
            Throw New Exception(FormataErro(EnuTipoErro.MensagemCRUD, Err, ex))
        End Try

    End Sub

    ''' <summary>
    ''' The XML text goes in and the result comes out without any processing in this layer.
    ''' </summary>
    Public Function RetornaXmlString(pXML As String) As String Implements IComum.RetornaXmlString

        Try
            Return objComum.RetornaXmlString(pXML)

        Catch ex As Exception
            Throw New Exception(FormataErro(EnuTipoErro.MensagemCRUD, Err, ex))
        End Try

    End Function

    ''' <summary>
    ''' The folder path goes through as given. Like the other Subs, this gives no result to check,
    ''' so a caller learns of a failure only through the wrapped exception.
    ''' </summary>
    Public Sub ExluiPastas(pstrPasta As String) Implements IComum.ExluiPastas

        Try
            objComum.ExluiPastas(pstrPasta)

        Catch ex As Exception
            Throw New Exception(FormataErro(EnuTipoErro.MensagemCRUD, Err, ex))
        End Try

    End Sub

    ''' <summary>
    ''' The shape matches ToUI, but the result is a String. Because the content is typed Object, any
    ''' value the caller holds can be passed, and the data layer decides how to treat it.
    ''' </summary>
    Public Function ToMask(penuMascara As EnuMascara, pobjConteudo As Object) As String Implements IComum.ToMask

        Try
            Return objComum.ToMask(penuMascara, pobjConteudo)

        Catch ex As Exception
            Throw New Exception(FormataErro(EnuTipoErro.MensagemCRUD, Err, ex))
        End Try

    End Function

    Public Function VerificaSeCfopDevolucao(pstrCfop As String) As Boolean Implements IComum.VerificaSeCfopDevolucao

        Try
            Return objComum.VerificaSeCfopDevolucao(pstrCfop)

        Catch ex As Exception
            Throw New Exception(FormataErro(EnuTipoErro.MensagemCRUD, Err, ex))
        End Try

    End Function

    ''' <summary>
    ''' RetornaTipoLancamento and RetornaTabelaLancamento take the same enum value and forward it
    ''' unchanged. Each returns the data layer's text for that value.
    ''' </summary>
    Public Function RetornaTipoLancamento(pTipoLancamento As EnuTipoLancamento) As String Implements IComum.RetornaTipoLancamento

        Try
            Return objComum.RetornaTipoLancamento(pTipoLancamento)

        Catch ex As Exception
            Throw New Exception(FormataErro(EnuTipoErro.MensagemCRUD, Err, ex))
        End Try

    End Function

    Public Function RetornaTabelaLancamento(pTipoLancamento As EnuTipoLancamento) As String Implements IComum.RetornaTabelaLancamento

        Try
            Return objComum.RetornaTabelaLancamento(pTipoLancamento)

        Catch ex As Exception
            Throw New Exception(FormataErro(EnuTipoErro.MensagemCRUD, Err, ex))
        End Try

    End Function

    ''' <summary>
    ''' CriaDiretorioImagens and RetornaDiretorioImagens are separate calls, and this class never
    ''' calls one from the other. Any order needed between them is left to the caller.
    ''' </summary>
    Public Sub CriaDiretorioImagens() Implements IComum.CriaDiretorioImagens

        Try
            objComum.CriaDiretorioImagens()

        Catch ex As Exception
            Throw New Exception(FormataErro(EnuTipoErro.MensagemCRUD, Err, ex))
        End Try

    End Sub

    Public Function RetornaDiretorioImagens() As String Implements IComum.RetornaDiretorioImagens

        Try
            Return objComum.RetornaDiretorioImagens()

        Catch ex As Exception
            Throw New Exception(FormataErro(EnuTipoErro.MensagemCRUD, Err, ex))
        End Try

    End Function

    Public Function RetornaDiretorioInstalacao() As String Implements IComum.RetornaDiretorioInstalacao

        Try
            ' The call is written without parentheses, which VB accepts for a method with no
            ' arguments. It is still a call, made each time this function runs.
            Return objComum.RetornaDiretorioInstalacao

        Catch ex As Exception
            Throw New Exception(FormataErro(EnuTipoErro.MensagemCRUD, Err, ex))
        End Try

    End Function

    ''' <summary>
    ''' pblnCNPJ is forwarded as given, so the data layer chooses which check applies.
    ''' </summary>
    Public Function ValidaCNPJCPF(pstrValor As String, pblnCNPJ As Boolean) As Boolean Implements IComum.ValidaCNPJCPF

        Try
            Return objComum.ValidaCNPJCPF(pstrValor, pblnCNPJ)

        Catch ex As Exception
            Throw New Exception(FormataErro(EnuTipoErro.MensagemCRUD, Err, ex))
        End Try

    End Function

    ''' <summary>
    ''' A False result comes from the data layer. An exception here means the check did not
    ''' complete, which is a different outcome from a False result.
    ''' </summary>
    Public Function ValidaPIS(pstrValor As String) As Boolean Implements IComum.ValidaPIS
        Try
            Return objComum.ValidaPIS(pstrValor)

        Catch ex As Exception
            Throw New Exception(FormataErro(EnuTipoErro.MensagemCRUD, Err, ex))
        End Try
    End Function

    ''' <summary>
    ''' The argument is ByRef, so a change made by the data layer reaches the caller's variable.
    ''' </summary>
    Public Function DecodificaStringURL(ByRef pstrTextoCodificado As String) As String Implements IComum.DecodificaStringURL

        Try
            Return objComum.DecodificaStringURL(pstrTextoCodificado)

        Catch ex As Exception
            Throw New Exception(FormataErro(EnuTipoErro.MensagemCRUD, Err, ex))
        End Try

    End Function

    ''' <summary>
    ''' The argument is ByRef, so a change made by the data layer reaches the caller's variable.
    ''' </summary>
    Public Function DecodificaStringBase64(ByRef pstrTextoCodificadoBase64 As String) As String Implements IComum.DecodificaStringBase64

        Try
            Return objComum.DecodificaStringBase64(pstrTextoCodificadoBase64)

        Catch ex As Exception
            Throw New Exception(FormataErro(EnuTipoErro.MensagemCRUD, Err, ex))
        End Try

    End Function

    Public Function RetornaTamanhoColuna() As Decimal Implements IComum.RetornaTamanhoColuna

        Try
            ' Like RetornaDiretorioInstalacao, this is called without parentheses, and the data
            ' layer's value is returned as a Decimal.
            Return objComum.RetornaTamanhoColuna

        Catch ex As Exception
            Throw New Exception(FormataErro(EnuTipoErro.MensagemCRUD, Err, ex))
        End Try

    End Function

    ''' <summary>
    ''' Both strings are forwarded without trimming or padding, so the data layer receives them
    ''' exactly as the caller passed them.
    ''' </summary>
    Public Function VerificaSeEmpresaCompetenciaApurada(pstrEmpresa As String, pstrCompetencia As String) As Boolean Implements IComum.VerificaSeEmpresaCompetenciaApurada

        Try
            Return objComum.VerificaSeEmpresaCompetenciaApurada(pstrEmpresa, pstrCompetencia)

        Catch ex As Exception
            Throw New Exception(FormataErro(EnuTipoErro.MensagemCRUD, Err, ex))
        End Try

    End Function

    ''' <summary>
    ''' When omitted, pintExercicio is forwarded as 0.
    ''' </summary>
    Public Function RetornaInscricaoEmpresa(pstrEmpresa As String, Optional pintExercicio As Short = 0) As String Implements IComum.RetornaInscricaoEmpresa

        Try
            Return objComum.RetornaInscricaoEmpresa(pstrEmpresa, pintExercicio)

        Catch ex As Exception
            Throw New Exception(FormataErro(EnuTipoErro.MensagemCRUD, Err, ex))
        End Try

    End Function

    ''' <summary>
    ''' When omitted, pintExercicio is forwarded as 0.
    ''' </summary>
    Public Function RetornaCNPJEmpresa(pstrEmpresa As String, Optional pintExercicio As Short = 0) As String Implements IComum.RetornaCNPJEmpresa

        Try
            Return objComum.RetornaCNPJEmpresa(pstrEmpresa, pintExercicio)

        Catch ex As Exception
            Throw New Exception(FormataErro(EnuTipoErro.MensagemCRUD, Err, ex))
        End Try

    End Function

    ''' <summary>
    ''' The Base64 text comes first and the target path second. Both are String, so swapping them at
    ''' a call site would still compile.
    ''' </summary>
    Public Sub SalvarArquivoBase64(pstrArquivoBase64 As String, pstrCaminhoArquivo As String) Implements IComum.SalvarArquivoBase64

        Try
            objComum.SalvarArquivoBase64(pstrArquivoBase64, pstrCaminhoArquivo)

        Catch ex As Exception
            Throw New Exception(FormataErro(EnuTipoErro.MensagemCRUD, Err, ex))
        End Try

    End Sub

    ''' <summary>
    ''' Adds pstrArquivo to pstrArquivoZip and creates the archive if it does not exist. A file
    ''' whose name is already in the archive is not added again.
    ''' </summary>
    Public Sub CompactaArquivoZip(pstrArquivoZip As String, pstrArquivo As String, pblnAlerta As Boolean) Implements IComum.CompactaArquivoZip

        Try
            ' pblnAlerta is forwarded as given, and this wrapper does not act on it.
            objComum.CompactaArquivoZip(pstrArquivoZip, pstrArquivo, pblnAlerta)

        Catch ex As Exception
            ' Only the message is carried over, so the duplicate-file text reaches the caller
            ' unformatted. FormataErro is not applied here.
            Throw New Exception(ex.Message)
        End Try

    End Sub

    Public Function RetornaNomeMunicipio(pCodMunicipio As String) As String Implements IComum.RetornaNomeMunicipio

        Try
            ' RetornaNomeMunicipio and the String overload of RetornaCodigoUF take the same city
            ' code, and each forwards it unchanged.
            Return objComum.RetornaNomeMunicipio(pCodMunicipio)

        Catch ex As Exception
            Throw New Exception(FormataErro(EnuTipoErro.MensagemCRUD, Err, ex))
        End Try

    End Function

    Public Function RetornaCodigoUF(pCodMunicipio As String) As String Implements IComum.RetornaCodigoUF

        Try
            Return objComum.RetornaCodigoUF(pCodMunicipio)

        Catch ex As Exception
            Throw New Exception(FormataErro(EnuTipoErro.MensagemCRUD, Err, ex))
        End Try

    End Function

    ''' <summary>
    ''' This overload takes a numeric state number instead of a city code. Overload resolution
    ''' follows the argument type, String or Short.
    ''' </summary>
    Public Function RetornaCodigoUF(pNroUF As Short) As String Implements IComum.RetornaCodigoUF

        Try
            Return objComum.RetornaCodigoUF(pNroUF)

        Catch ex As Exception
            Throw New Exception(FormataErro(EnuTipoErro.MensagemCRUD, Err, ex))
        End Try

    End Function

    Public Function RetornaCodigoPlano(pEmpresa As String) As String Implements IComum.RetornaCodigoPlano

        Try
            Return objComum.RetornaCodigoPlano(pEmpresa)

        Catch ex As Exception
            Throw New Exception(FormataErro(EnuTipoErro.MensagemCRUD, Err, ex))
        End Try

    End Function

    Public Function RetornaRazaoSocialEmpresa(pEmpresa As String) As String Implements IComum.RetornaRazaoSocialEmpresa

        Try
            Return objComum.RetornaRazaoSocialEmpresa(pEmpresa)

        Catch ex As Exception
            ' Only the message is rethrown, without FormataErro. The same applies to the two
            ' lookups below.
            Throw New Exception(ex.Message)
        End Try

    End Function

    Public Function RetornaRazaoSocialFornecedor(pCodigo As Integer) As String Implements IComum.RetornaRazaoSocialFornecedor

        Try
            Return objComum.RetornaRazaoSocialFornecedor(pCodigo)

        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try

    End Function

    Public Function RetornaRazaoSocialCliente(pCodigo As Integer) As String Implements IComum.RetornaRazaoSocialCliente

        Try
            Return objComum.RetornaRazaoSocialCliente(pCodigo)

        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Here the second argument is a competence String, while the four members that follow take an
    ''' exercise year as Short.
    ''' </summary>
    Public Function RetornaTipoLucroEmpresa(pEmpresa As String, pCompetencia As String) As String Implements IComum.RetornaTipoLucroEmpresa

        Try
            Return objComum.RetornaTipoLucroEmpresa(pEmpresa, pCompetencia)

        Catch ex As Exception
            Throw New Exception(FormataErro(EnuTipoErro.MensagemCRUD, Err, ex))
        End Try

    End Function

    ''' <summary>
    ''' The year is a Short passed ByVal. Under Option Strict On, a caller holding an Integer must
    ''' convert it explicitly before calling.
    ''' </summary>
    Public Function RetornaTipoContabilEmpresa(pEmpresa As String, pExercicio As Short) As String Implements IComum.RetornaTipoContabilEmpresa

        Try
            Return objComum.RetornaTipoContabilEmpresa(pEmpresa, pExercicio)

        Catch ex As Exception
            Throw New Exception(FormataErro(EnuTipoErro.MensagemCRUD, Err, ex))
        End Try

    End Function

    Public Function RetornaInicioSpedContribuicoes(pEmpresa As String, pExercicio As Short) As String Implements IComum.RetornaInicioSpedContribuicoes

        Try
            Return objComum.RetornaInicioSpedContribuicoes(pEmpresa, pExercicio)

        Catch ex As Exception
            Throw New Exception(FormataErro(EnuTipoErro.MensagemCRUD, Err, ex))
        End Try

    End Function

    Public Function VerificaSeEmpresaTemCentroCusto(pEmpresa As String, pExercicio As Short) As Boolean Implements IComum.VerificaSeEmpresaTemCentroCusto

        Try
            Return objComum.VerificaSeEmpresaTemCentroCusto(pEmpresa, pExercicio)

        Catch ex As Exception
            Throw New Exception(FormataErro(EnuTipoErro.MensagemCRUD, Err, ex))
        End Try

    End Function

    Public Function VerificaSeEmpresaContabilizaRetencao(pEmpresa As String, pExercicio As Short) As Boolean Implements IComum.VerificaSeEmpresaContabilizaRetencao

        Try
            Return objComum.VerificaSeEmpresaContabilizaRetencao(pEmpresa, pExercicio)

        Catch ex As Exception
            Throw New Exception(FormataErro(EnuTipoErro.MensagemCRUD, Err, ex))
        End Try

    End Function

    ''' <summary>
    ''' The table name and trigger name are forwarded in that order. Both are String, so swapping
    ''' them at a call site would still compile.
    ''' </summary>
    Public Function VerificaSeExistrTrigger(pTabela As String, pTrigger As String) As Boolean Implements IComum.VerificaSeExistrTrigger

        Try
            Return objComum.VerificaSeExistrTrigger(pTabela, pTrigger)

        Catch ex As Exception
            Throw New Exception(FormataErro(EnuTipoErro.MensagemCRUD, Err, ex))
        End Try

    End Function

    Public Function SoTemNumero(pstrTexto As String) As Boolean Implements IComum.SoTemNumero

        Try
            ' This uses the MensagemErro kind again, as the text helpers earlier do, while the
            ' company, file and lookup members above use MensagemCRUD.
            Return objComum.SoTemNumero(pstrTexto)

        Catch ex As Exception
            Throw New Exception(FormataErro(EnuTipoErro.MensagemErro, Err, ex))
        End Try

    End Function

End Class
