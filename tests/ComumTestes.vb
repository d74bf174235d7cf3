Imports System.Data
Imports System.IO
Imports System.IO.Compression
Imports Comum.BLL
Imports Comum.DAL
Imports Comum.Modelo
Imports DataBase.Modelo

''' <summary>
''' What the common library does without a database, called through Comum.BLL.
''' </summary>
Public Class ComumTestes
    Implements IDisposable

    Private ReadOnly objComum As New ComumBLL
    ''' <summary>
    ''' Each test gets its own instance, so this folder name is unique per test and tests never see
    ''' each other's files. The constructor creates the folder and Dispose removes it with all its
    ''' contents.
    ''' </summary>
    Private ReadOnly strPasta As String = Path.Combine(Path.GetTempPath(), "ComumTestes_" & Guid.NewGuid().ToString("N"))

    Public Sub New()
        Directory.CreateDirectory(strPasta)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The existence check comes first because Directory.Delete throws on a missing folder.
        If Directory.Exists(strPasta) Then Directory.Delete(strPasta, True)
    End Sub

    ''' <summary>
    ''' Writes the text and returns the full path. A name with a subfolder needs that folder to
    ''' exist already, as CompactaArquivoZip creates "sub" before using it.
    ''' </summary>
    Private Function Arquivo(pstrNome As String, pstrTexto As String) As String
        Dim strArquivo As String = Path.Combine(strPasta, pstrNome)
        File.WriteAllText(strArquivo, pstrTexto)
        Return strArquivo
    End Function

#Region "Competências e datas"

    <Fact>
    Public Sub InverteEDesinverteCompetencia()
        ' A competência is MMYYYY and its inverted form is YYYYMM: 052010 becomes 201005, and the
        ' reverse call turns it back.
        Assert.Equal("201005", objComum.InverteCompetencia("052010"))
        Assert.Equal("052010", objComum.DesinverteCompetencia("201005"))
    End Sub

    <Fact>
    Public Sub PrimeiroEUltimoDiaCompetencia()
        Assert.Equal(#5/1/2010#, objComum.PrimeiroDiaCompetencia("052010"))
        ' 2024 is a leap year, so 022024 ends on the 29th.
        Assert.Equal(#2/29/2024#, objComum.UltimoDiaCompetencia("022024"))
        Assert.Equal(#12/31/2023#, objComum.UltimoDiaCompetencia("122023"))
    End Sub

    <Fact>
    Public Sub PrimeiroEUltimoDiaDoMesAtual()
        Dim dtaHoje As Date = Date.Today
        Assert.Equal(New Date(dtaHoje.Year, dtaHoje.Month, 1), objComum.PrimeiroDiaDoMes())
        ' The expected dates are built from today's date, so the test holds on any day it runs.
        Assert.Equal(New Date(dtaHoje.Year, dtaHoje.Month, Date.DaysInMonth(dtaHoje.Year, dtaHoje.Month)), objComum.UltimoDiaDoMes())
    End Sub

    <Fact>
    Public Sub UltimoDiaDoMesDeUmaData()
        ' The time of day is dropped: 15 Jan at 10:30 gives 31 Jan at midnight.
        Assert.Equal(#1/31/2024#, objComum.UltimoDiaDoMes(#1/15/2024 10:30:00 AM#))
        Assert.Equal(#12/31/2023#, objComum.UltimoDiaDoMes(#12/10/2023#))
    End Sub

    <Fact>
    Public Sub RetornaCompetenciaData()
        Assert.Equal("032024", objComum.RetornaCompetenciaData(#3/5/2024#))
        ' Passing Nothing gives an empty string rather than a competência.
        Assert.Equal(String.Empty, objComum.RetornaCompetenciaData(Nothing))
    End Sub

    <Fact>
    Public Sub CalculaCompetenciaSomaMeses()
        ' Adding months rolls over the year in both directions: 112023 plus 3 gives 022024, and
        ' 012024 minus 1 gives 122023.
        Assert.Equal("022024", objComum.CalculaCompetencia("112023", 3))
        Assert.Equal("122023", objComum.CalculaCompetencia("012024", -1))
        Assert.Equal("052010", objComum.CalculaCompetencia("052010", 0))
    End Sub

    <Fact>
    Public Sub CalculaCompetenciaDiferencaEmMeses()
        ' The two-string overload returns the month difference from the first argument to the
        ' second as a Short, negative when the second comes first.
        Assert.Equal(3S, objComum.CalculaCompetencia("112023", "022024"))
        Assert.Equal(-3S, objComum.CalculaCompetencia("022024", "112023"))
        Assert.Equal(2S, objComum.CalculaCompetencia("012024", "032024"))
        Assert.Equal(0S, objComum.CalculaCompetencia("052010", "052010"))
    End Sub

    <Fact>
    Public Sub FormataData()
        ' Eight digits give yyyy/MM/dd and fourteen add HH:mm:ss. Any other length, such as four,
        ' gives an empty string.
        Assert.Equal("2024/01/31", objComum.FormataData("20240131"))
        Assert.Equal("2024/01/31 23:59:59", objComum.FormataData("20240131235959"))
        Assert.Equal(String.Empty, objComum.FormataData("2024"))
    End Sub

    <Fact>
    Public Sub RetornaExercicio()
        Assert.Equal(2010, objComum.RetornaExercicio("052010"))
        Assert.Equal(0, objComum.RetornaExercicio(String.Empty))
        ' xUnit's Assert.Throws requires the exact type, so a year that is not numeric must
        ' surface as a plain Exception, not a subclass.
        Assert.Throws(Of Exception)(Function() objComum.RetornaExercicio("05abcd"))
    End Sub

#End Region

#Region "Textos"

    <Fact>
    Public Sub SubstituiCaracteresEspeciais()
        ' The curly apostrophe becomes two straight ones, the curly quotes and the pipe are
        ' dropped, the backslash is doubled, the en dash becomes a hyphen and the ellipsis becomes
        ' three dots. Accented letters such as Á are kept.
        Assert.Equal("D''Ávila ok a\\b - c...", objComum.SubstituiCaracteresEspeciais("D’Ávila " & ChrW(8220) & "ok" & ChrW(8221) & " a\b – c…|"))
        Assert.Equal(String.Empty, objComum.SubstituiCaracteresEspeciais(Nothing))
    End Sub

    <Fact>
    Public Sub SemAcento()
        ' Accents are removed, the apostrophe becomes a space and º becomes o, so "nº" reads "no".
        Assert.Equal("Acao Sao Joao d Agua no", objComum.SemAcento("Ação São João d'Água nº"))
    End Sub

    <Fact>
    Public Sub RetornaSoNumeroESoTemNumero()
        ' Every character that is not a digit is dropped, including ç. An empty string does not
        ' count as all digits.
        Assert.Equal("123456", objComum.RetornaSoNumero("12.345-6/ç"))
        Assert.True(objComum.SoTemNumero("0123456789"))
        Assert.False(objComum.SoTemNumero("12a"))
        Assert.False(objComum.SoTemNumero(String.Empty))
    End Sub

    <Fact>
    Public Sub CompleteString()
        Assert.Equal("05", objComum.CompleteString("5", "0", 2))
        ' A value longer than the length keeps its rightmost characters, so "2024" gives "24".
        Assert.Equal("24", objComum.CompleteString("2024", "0", 2))
    End Sub

    <Fact>
    Public Sub DecodificaUrlEBase64()
        ' Plus becomes a space and the percent escapes decode as UTF-8, so %C3%A7 gives ç and %2F
        ' gives a slash.
        Assert.Equal("a bç/", objComum.DecodificaStringURL("a+b%C3%A7%2F"))
        Assert.Equal("ação", objComum.DecodificaStringBase64(Convert.ToBase64String(Text.Encoding.UTF8.GetBytes("ação"))))
        ' Text that is not valid Base64 surfaces as a plain Exception.
        Assert.Throws(Of Exception)(Function() objComum.DecodificaStringBase64("não é base64"))
    End Sub

#End Region

#Region "Máscaras e exibição"

    <Theory>
    <InlineData(EnuMascara.CPFCNPJ, "12345678", "12.345.678")>
    <InlineData(EnuMascara.CPFCNPJ, "111.444.77735", "111.444.777-35")>
    <InlineData(EnuMascara.CPFCNPJ, "11222333000181", "11.222.333/0001-81")>
    <InlineData(EnuMascara.Competencia, "201005", "05/2010")>
    <InlineData(EnuMascara.Competencia, "05-2010", "05/2010")>
    <InlineData(EnuMascara.StringInt, 1234567, "1.234.567")>
    <InlineData(EnuMascara.BooleanString, "S", "Sim")>
    <InlineData(EnuMascara.BooleanString, "N", "Não")>
    <InlineData(EnuMascara.Moeda, 1234.5, "1.234,50")>
    <InlineData(EnuMascara.MoedaDinheiro, 1234.5, "R$ 1.234,50")>
    <InlineData(EnuMascara.Aliquota, 18, "18,00%")>
    <InlineData(EnuMascara.Percentual, 0.18, "18,00 %")>
    <InlineData(EnuMascara.CondicaoPagamento, "1", "À Vista")>
    <InlineData(EnuMascara.CondicaoPagamento, "5", "Nenhuma")>
    <InlineData(EnuMascara.TelefoneCelular, "12345678", "1234-5678")>
    <InlineData(EnuMascara.TelefoneCelular, "912345678", "91234-5678")>
    <InlineData(EnuMascara.TelefoneCelular, "1112345678", "11 1234-5678")>
    <InlineData(EnuMascara.TelefoneCelular, "11912345678", "11 91234-5678")>
    <InlineData(EnuMascara.NumeroCNH, "01022024 x", "01/02/2024")>
    <InlineData(EnuMascara.Moeda, Nothing, "")>
    Public Sub ToMask(penuMascara As EnuMascara, pobjConteudo As Object, pstrEsperado As String)
        ' CPFCNPJ masks by the number of digits once punctuation is removed: 8 gives a partial
        ' mask, 11 a CPF and 14 a CNPJ. Competência accepts YYYYMM or MM-YYYY. Money and rates use
        ' a comma for decimals and a dot for thousands. Percentual multiplies by 100 and puts a
        ' space before the % sign, while Aliquota shows the value as given. Phones with 10 or 11
        ' digits get the area code split off. NumeroCNH reads its first eight digits as ddMMyyyy.
        ' Nothing gives "".
        Assert.Equal(pstrEsperado, objComum.ToMask(penuMascara, pobjConteudo))
    End Sub

    <Fact>
    Public Sub ToMaskDeTextoNaoNumerico()
        ' Text that cannot be read as a number throws a plain Exception instead of returning it
        ' unmasked.
        Assert.Throws(Of Exception)(Function() objComum.ToMask(EnuMascara.Moeda, "abc"))
    End Sub

    <Fact>
    Public Sub ToUI()
        Assert.Equal("12", objComum.ToUI(EnuTipoSQL.varchar, 12))
        ' Numeric text uses a comma decimal, so "1,5" reads as 1.5. Empty or Nothing input gives
        ' zero for numbers and False for booleans, and "FALSE" is read as False.
        Assert.Equal(1.5D, objComum.ToUI(EnuTipoSQL.numeric, "1,5"))
        Assert.Equal(0D, objComum.ToUI(EnuTipoSQL.numeric, String.Empty))
        Assert.Equal(42L, objComum.ToUI(EnuTipoSQL.integer, "42"))
        Assert.Equal(0L, objComum.ToUI(EnuTipoSQL.integer, Nothing))
        Assert.Equal(True, objComum.ToUI(EnuTipoSQL.boolean, "1"))
        Assert.Equal(False, objComum.ToUI(EnuTipoSQL.boolean, "0"))
        Assert.Equal(False, objComum.ToUI(EnuTipoSQL.boolean, "FALSE"))
        Assert.Equal(False, objComum.ToUI(EnuTipoSQL.boolean, Nothing))
    End Sub

    <Fact>
    Public Sub RetornaMascaraCnpjCpf()
        Assert.Equal("111.444.777-35", objComum.RetornaMascaraCnpjCpf("11144477735"))
        Assert.Equal("11.222.333/0001-81", objComum.RetornaMascaraCnpjCpf("11222333000181"))
        ' Ten digits are neither a CPF nor a CNPJ, so no mask is applied and the result is empty.
        Assert.Equal(String.Empty, objComum.RetornaMascaraCnpjCpf("1114447773"))
    End Sub

    <Fact>
    Public Sub RetornaTipoLancamento()
        Assert.Equal("Saída", objComum.RetornaTipoLancamento(EnuTipoLancamento.Saida))
        Assert.Equal("Serviços Tomados", objComum.RetornaTipoLancamento(EnuTipoLancamento.ServicosTomados))
        ' 0 matches no EnuTipoLancamento member and is shown as "Nenhum".
        Assert.Equal("Nenhum", objComum.RetornaTipoLancamento(0))
    End Sub

    <Fact>
    Public Sub RetornaCodigoUF()
        ' The text overload takes a seven-digit IBGE municipality code, whose first two digits are
        ' the state code: 35 gives SP. The Short overload takes the state code directly, and 10
        ' matches no state.
        Assert.Equal("SP", objComum.RetornaCodigoUF("3550308"))
        Assert.Equal("DF", objComum.RetornaCodigoUF(53S))
        Assert.Equal(String.Empty, objComum.RetornaCodigoUF(10S))
    End Sub

    <Fact>
    Public Sub RetornaTamanhoColunaPelaLarguraDaTela()
        ' 1 below 1000 px, then 0.1 more per 200 px, up to 1.5.
        Dim intLargura As Integer = My.Computer.Screen.WorkingArea.Width
        ' VB's \ truncates toward zero. A width of 1400 gives (1400-800)\200 = 3, so 1.3. A width
        ' of 700 gives 0, so 1.0. A width of 2000 gives 6, so 1.6, which is capped at 1.5.
        Assert.Equal(Math.Min(1.5D, 1D + Math.Max(0, (intLargura - 800) \ 200) / 10D), objComum.RetornaTamanhoColuna())
    End Sub

    <Fact>
    Public Sub VerificaVersaoWindowsForaDoWindows()
        ' The test holds only on a Unix platform, where the Windows version lookup is expected to
        ' return an empty string.
        Assert.Equal(PlatformID.Unix, Environment.OSVersion.Platform)
        Assert.Equal(String.Empty, objComum.VerificaVersaoWindows())
    End Sub

#End Region

#Region "Validações"

    <Fact>
    Public Sub ValidaCNPJ()
        ' True selects CNPJ rules. Punctuated and bare digits both pass, while a wrong check
        ' digit, a short number or a CPF all fail.
        Assert.True(objComum.ValidaCNPJCPF("11.222.333/0001-81", True))
        Assert.True(objComum.ValidaCNPJCPF("12345678000195", True))
        Assert.False(objComum.ValidaCNPJCPF("11.222.333/0001-82", True))
        Assert.False(objComum.ValidaCNPJCPF("11.222.333/0001", True))
        Assert.False(objComum.ValidaCNPJCPF("111.444.777-35", True))
    End Sub

    <Fact>
    Public Sub ValidaCPF()
        ' False selects CPF rules. Surrounding spaces are accepted and a CNPJ fails. A letter
        ' among the digits throws instead of returning False.
        Assert.True(objComum.ValidaCNPJCPF(" 111.444.777-35 ", False))
        Assert.True(objComum.ValidaCNPJCPF("98765432100", False))
        Assert.False(objComum.ValidaCNPJCPF("111.444.777-36", False))
        Assert.False(objComum.ValidaCNPJCPF("11.222.333/0001-81", False))
        Assert.Throws(Of Exception)(Function() objComum.ValidaCNPJCPF("111.444.77a-35", False))
    End Sub

    <Fact>
    Public Sub ValidaPIS()
        ' A changed last digit fails the check, and ten digits fail on length.
        Assert.True(objComum.ValidaPIS("12056412545"))
        Assert.True(objComum.ValidaPIS("12345678900"))
        Assert.False(objComum.ValidaPIS("12056412546"))
        Assert.False(objComum.ValidaPIS("1205641254"))
    End Sub

#End Region

#Region "Arquivos, XML e zip"

    <Fact>
    Public Sub CarregaXMLDataSetDeArquivo()
        Dim strXml As String = Arquivo("itens.xml", "<itens><item><cod>1</cod></item><item><cod>2</cod></item></itens>")
        ' The one-argument form and a True flag both read a file path. Repeated item elements
        ' become rows of table "item". A missing file or broken XML yields a DataSet with no
        ' tables instead of an exception.
        Assert.Equal(2, objComum.CarregaXMLDataSet(strXml).Tables("item").Rows.Count)
        Assert.Equal("2", objComum.CarregaXMLDataSet(strXml, True).Tables("item").Rows(1)("cod"))
        Assert.Empty(objComum.CarregaXMLDataSet(Path.Combine(strPasta, "falta.xml")).Tables)
        Assert.Empty(objComum.CarregaXMLDataSet(Arquivo("ruim.xml", "<itens><item>")).Tables)
    End Sub

    <Fact>
    Public Sub CarregaXMLDataSetDeTexto()
        ' A False flag treats the argument as XML text. Empty or unclosed text also gives an empty
        ' DataSet.
        Assert.Equal("7", objComum.CarregaXMLDataSet("<itens><item><cod>7</cod></item></itens>", False).Tables("item").Rows(0)("cod"))
        Assert.Empty(objComum.CarregaXMLDataSet(String.Empty, False).Tables)
        Assert.Empty(objComum.CarregaXMLDataSet("<itens>", False).Tables)
    End Sub

    <Fact>
    Public Sub VerificaSeXmlValido()
        ' A line break before the root element is accepted, but text before it is not. A missing
        ' file throws, unlike CarregaXMLDataSet, which returns an empty DataSet.
        Assert.True(objComum.VerificaSeXmlValido(Arquivo("a.xml", vbLf & "<a/>")))
        Assert.False(objComum.VerificaSeXmlValido(Arquivo("a.txt", "a <a/>")))
        Assert.Throws(Of Exception)(Function() objComum.VerificaSeXmlValido(Path.Combine(strPasta, "falta.xml")))
    End Sub

    <Fact>
    Public Sub LeArquivoERetornaXmlString()
        Dim strArquivo As String = Arquivo("nota.xml", "<nota>ção</nota>")
        ' Both methods return the file's text with ç and ã intact, and both return an empty string
        ' for a missing file.
        Assert.Equal("<nota>ção</nota>", objComum.LeArquivo(strArquivo))
        Assert.Equal("<nota>ção</nota>", objComum.RetornaXmlString(strArquivo))
        Assert.Equal(String.Empty, objComum.LeArquivo(Path.Combine(strPasta, "falta.xml")))
        Assert.Equal(String.Empty, objComum.RetornaXmlString(Path.Combine(strPasta, "falta.xml")))
    End Sub

    <Fact>
    Public Sub VerificaSeColunaExisteDataRow()
        Dim dtb As New DataTable
        dtb.Columns.Add("cod")
        dtb.Rows.Add("1")
        Assert.True(objComum.VerificaSeColunaExisteDataRow(dtb.Select(), "cod"))
        Assert.False(objComum.VerificaSeColunaExisteDataRow(dtb.Select(), "nome"))
        ' An empty row array throws a plain Exception instead of returning False.
        Assert.Throws(Of Exception)(Function() objComum.VerificaSeColunaExisteDataRow(New DataRow() {}, "cod"))
    End Sub

    <Fact>
    Public Sub ExluiPastas()
        Dim strAlvo As String = Path.Combine(strPasta, "alvo")
        Directory.CreateDirectory(Path.Combine(strAlvo, "sub"))
        File.WriteAllText(Path.Combine(strAlvo, "sub", "a.txt"), "a")
        ' Removes a folder that still holds a subfolder and a file. The second call has no
        ' assertion, so it passes only if a missing folder does not throw.
        objComum.ExluiPastas(strAlvo)
        Assert.False(Directory.Exists(strAlvo))
        objComum.ExluiPastas(strAlvo)
    End Sub

    <Fact>
    Public Sub EscreveArquivoJson()
        Dim strArquivo As String = Path.Combine(strPasta, "dados")
        Dim objDAL As New ComumDAL
        ' ".json" is added to the given name, and the second write replaces the first instead of
        ' appending to it.
        objDAL.EscreveArquivoJson(strArquivo, "{""a"":1,""b"":2}")
        objDAL.EscreveArquivoJson(strArquivo, "{""a"":3}")
        Assert.Equal("{""a"":3}", File.ReadAllText(strArquivo & ".json"))
    End Sub

    <Fact>
    Public Sub SalvarArquivoBase64()
        Dim strArquivo As String = Path.Combine(strPasta, "novo", "sub", "a.bin")
        Dim bytDados As Byte() = {0, 200, 255, 65}
        ' The missing folders novo and sub are created, and the bytes come back unchanged,
        ' including values above 127.
        objComum.SalvarArquivoBase64(Convert.ToBase64String(bytDados), strArquivo)
        Assert.Equal(bytDados, File.ReadAllBytes(strArquivo))
        Assert.Throws(Of Exception)(Sub() objComum.SalvarArquivoBase64("@@", Path.Combine(strPasta, "outro", "a.bin")))
        ' After the invalid Base64 fails, the folder outro is asserted not to exist, so a failed
        ' decode leaves no folders behind.
        Assert.False(Directory.Exists(Path.Combine(strPasta, "outro")))
    End Sub

    <Fact>
    Public Sub CompactaArquivoZip()
        Dim strZip As String = Path.Combine(strPasta, "notas.zip")
        Dim strNota As String = Arquivo("nota1.xml", "<nota>ação</nota>")
        Directory.CreateDirectory(Path.Combine(strPasta, "sub"))
        ' True adds the file under its bare name, so nota2.xml from the sub folder is stored
        ' without its folder. The False call with an existing name neither throws nor adds a
        ' second entry, as the final check of two entries shows.
        objComum.CompactaArquivoZip(strZip, strNota, True)
        objComum.CompactaArquivoZip(strZip, Arquivo(Path.Combine("sub", "nota2.xml"), "<nota>2</nota>"), True)
        objComum.CompactaArquivoZip(strZip, strNota, False)
        Assert.Equal("Já existe esse arquivo!", Assert.Throws(Of Exception)(Sub() objComum.CompactaArquivoZip(strZip, strNota, True)).Message)
        ' Opening the source with FileShare.None succeeds only if no handle to it is still open,
        ' which checks that compressing released the file.
        Using fs As FileStream = File.Open(strNota, FileMode.Open, FileAccess.ReadWrite, FileShare.None)
        End Using
        Using zip As ZipArchive = ZipFile.OpenRead(strZip)
            ' Entries are compared in order, so nota1.xml must come before nota2.xml.
            Assert.Equal({"nota1.xml", "nota2.xml"}, zip.Entries.Select(Function(e) e.FullName))
            Using lei As New StreamReader(zip.GetEntry("nota1.xml").Open())
                Assert.Equal("<nota>ação</nota>", lei.ReadToEnd())
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub ExtrairArquivoZip()
        Dim strZip As String = Path.Combine(strPasta, "a.zip")
        Using zip As ZipArchive = ZipFile.Open(strZip, ZipArchiveMode.Create)
            ' Three entries: a file inside a subfolder, a directory entry with a trailing slash,
            ' and a name that climbs out of the target with "../".
            For Each strNome In {"sub/a.txt", "vazia/", "../fora.txt"}
                Using esc As New StreamWriter(zip.CreateEntry(strNome).Open())
                    esc.Write("A")
                End Using
            Next
        End Using
        Dim strSaida As String = Path.Combine(strPasta, "saida")
        Dim objDAL As New ComumDAL
        objDAL.ExtrairArquivoZip(strZip, strSaida)
        Assert.Equal("A", File.ReadAllText(Path.Combine(strSaida, "sub", "a.txt")))
        ' The "../" entry must not be written outside the output folder. A missing zip must raise
        ' FileNotFoundException itself, not a plain Exception.
        Assert.False(File.Exists(Path.Combine(strPasta, "fora.txt")))
        Assert.Throws(Of FileNotFoundException)(Sub() objDAL.ExtrairArquivoZip(Path.Combine(strPasta, "falta.zip"), strSaida))
    End Sub

#End Region

#Region "Criptografia"

    <Fact>
    Public Sub EnCryptografaEmTrincasDeDigitos()
        Dim objCrypto As New CryptografiaBLL
        Dim strSenha As String = objCrypto.EnCryptografa("senha123")
        ' Each input character yields three digits: eight characters give 24 digits and "ok" gives
        ' 6. The same input always gives the same digits, and a one-letter change gives different
        ' ones.
        Assert.Matches("^[0-9]{24}$", strSenha)
        Assert.Equal(strSenha, objCrypto.EnCryptografa("senha123"))
        Assert.NotEqual(strSenha, objCrypto.EnCryptografa("senha124"))
        Assert.Matches("^[0-9]{6}$", objCrypto.EnCryptografa("ok"))
    End Sub

    <Fact>
    Public Sub DescriptografaBase64ToString()
        Dim objCrypto As New CryptografiaBLL
        Assert.Equal("abc", objCrypto.DescriptografaBase64ToString("YWJj"))
        ' Invalid Base64 surfaces as a plain Exception.
        Assert.Throws(Of Exception)(Function() objCrypto.DescriptografaBase64ToString("@@"))
    End Sub

#End Region

End Class

''' <summary>
''' Methods that read or change shared state: the working directory, the settings store, the filter,
''' the XPO data layer and the wait form. Each test restores what it changes.
''' </summary>
<Collection("Estado")>
Public Class ComumEstadoTestes

    Private ReadOnly objComum As New ComumBLL

    ''' <summary>
    ''' Binds the C library's rmdir, which removes only empty directories. Its status result is
    ''' ignored in the cleanup below.
    ''' </summary>
    <Runtime.InteropServices.DllImport("libc")>
    Private Shared Function rmdir(pstrPasta As String) As Integer
    End Function

    <Fact>
    Public Sub DiretoriosDeInstalacaoEImagens()
        ' The working directory is process-wide, so it is saved here and restored in Finally
        ' before anything is deleted.
        Dim strAnterior As String = Directory.GetCurrentDirectory()
        Dim strRaiz As String = Path.Combine(Path.GetTempPath(), "ComumTestes_" & Guid.NewGuid().ToString("N"))
        Dim strBin As String = Path.Combine(strRaiz, "IxsaTro", "bin")
        Directory.CreateDirectory(strBin)
        Try
            Directory.SetCurrentDirectory(strBin)
            ' The installation folder is expected to be the parent of the current directory, here
            ' the IxsaTro folder above bin.
            Assert.Equal(Path.GetDirectoryName(Directory.GetCurrentDirectory()), objComum.RetornaDiretorioInstalacao())
            ' The folder is created first; only then is the returned path checked for existence.
            objComum.CriaDiretorioImagens()
            Dim strImagens As String = objComum.RetornaDiretorioImagens()
            Assert.EndsWith("Imagens\erp", strImagens)
            Assert.True(Directory.Exists(strImagens))
        Finally
            Directory.SetCurrentDirectory(strAnterior)
            ' Mono keeps the backslashes in the folder names, and its Directory.Delete cannot find them.
            For Each strSub As String In Directory.GetDirectories(strBin)
                rmdir(strSub)
            Next
            ' The recursive delete runs after the folders under bin have been removed with rmdir.
            Directory.Delete(strRaiz, True)
        End Try
    End Sub

    <Fact>
    Public Sub GetSaveSettingESetSaveSetting()
        ' A unique application name keeps these keys apart from real settings, and DeleteSetting
        ' in Finally removes the whole section.
        Dim strAplicacao As String = "ComumTestes_" & Guid.NewGuid().ToString("N")
        Try
            Dim strValor As String = "abc"
            ' Both methods read or write according to the EnuSetSaveSetting flag, and on a read
            ' they return the value through their ByRef argument.
            objComum.GetSaveSetting(strAplicacao, "Geral", "Texto", strValor, EnuSetSaveSetting.SaveSetting)
            Dim objValor As Object = 42
            objComum.SetSaveSetting(strAplicacao, "Geral", "Numero", objValor, EnuSetSaveSetting.SaveSetting)

            Dim strLido As String = Nothing
            objComum.GetSaveSetting(strAplicacao, "Geral", "Texto", strLido, EnuSetSaveSetting.GetSetting)
            Assert.Equal("abc", strLido)
            Dim objLido As Object = Nothing
            objComum.SetSaveSetting(strAplicacao, "Geral", "Numero", objLido, EnuSetSaveSetting.GetSetting)
            ' The stored number comes back as the string "42", and a key that was never saved
            ' reads as an empty string.
            Assert.Equal("42", objLido)
            objComum.GetSaveSetting(strAplicacao, "Geral", "Falta", strLido, EnuSetSaveSetting.GetSetting)
            Assert.Equal(String.Empty, strLido)
        Finally
            DeleteSetting(strAplicacao)
        End Try
    End Sub

    <Fact>
    Public Sub RetornaTabelaLancamentoPeloSistema()
        ' FiltroInfo.Sistema is shared state, so it is saved here and restored in Finally.
        Dim strAnterior As String = FiltroInfo.Sistema
        Try
            FiltroInfo.Sistema = "EscritaFiscal"
            ' The table depends on the system: EscritaFiscal gives servicosprestados for
            ' ServicosPrestados, Contabil gives lancamentos for Saida, and Folha gives "Nenhum".
            Assert.Equal("servicosprestados", objComum.RetornaTabelaLancamento(EnuTipoLancamento.ServicosPrestados))
            FiltroInfo.Sistema = "Contabil"
            Assert.Equal("lancamentos", objComum.RetornaTabelaLancamento(EnuTipoLancamento.Saida))
            FiltroInfo.Sistema = "Folha"
            Assert.Equal("Nenhum", objComum.RetornaTabelaLancamento(EnuTipoLancamento.Saida))
        Finally
            FiltroInfo.Sistema = strAnterior
        End Try
    End Sub

    <Fact>
    Public Sub FormataErro()
        ' Both the XPO default data layer and the imported-file name are global, so both are saved
        ' here and restored in Finally.
        Dim objAnterior As Object = DevExpress.Xpo.XpoDefault.DataLayer
        Dim strArquivoAnterior As String = SistemaImportacaoInfo.ArquivoImportado
        Try
            ' With no data layer set, FormataErro returns just the exception message.
            DevExpress.Xpo.XpoDefault.DataLayer = Nothing
            Try
                Throw New InvalidOperationException("falhou")
            Catch ex As Exception
                Assert.Equal("falhou", objComum.FormataErro(EnuTipoErro.Sub, Err, ex))
            End Try

            ' Any value that is not Nothing switches on the full report.
            DevExpress.Xpo.XpoDefault.DataLayer = New Object
            SistemaImportacaoInfo.ArquivoImportado = Path.Combine("notas", "nfe.xml")
            Try
                Throw New InvalidOperationException("falhou")
            Catch ex As Exception
                ' The report names the class and method that called FormataErro. EnuTipoErro
                ' decides whether the method is written as Sub or Function, and the last line
                ' gives only the file name from ArquivoImportado, without its folder.
                Dim strErro As String = objComum.FormataErro(EnuTipoErro.Sub, Err, ex)
                Assert.StartsWith("Informações do Erro:", strErro)
                Assert.Contains("- Descrição: falhou" & vbCrLf, strErro)
                Assert.Contains("- Formulário: ComumEstadoTestes" & vbCrLf, strErro)
                Assert.Contains("- Método: Sub FormataErro()" & vbCrLf, strErro)
                Assert.EndsWith(vbCrLf & "- Arquivo: nfe.xml", strErro)
                Assert.Contains("- Método: Function FormataErro()", objComum.FormataErro(EnuTipoErro.Funcao, Err, ex))
                ' A message that already holds a report is returned unchanged, so an error passed
                ' up through several methods is formatted only once.
                Assert.Equal(strErro, objComum.FormataErro(EnuTipoErro.Sub, Err, New Exception(strErro)))
            End Try

            ' A method's failure reaches the caller already formatted.
            Dim strFalha As String = Assert.Throws(Of Exception)(Function() objComum.VerificaSeXmlValido(Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N")))).Message
            Assert.StartsWith("Informações do Erro:", strFalha)
            Assert.Contains("- Método: Function VerificaSeXmlValido()", strFalha)
        Finally
            DevExpress.Xpo.XpoDefault.DataLayer = objAnterior
            SistemaImportacaoInfo.ArquivoImportado = strArquivoAnterior
        End Try
    End Sub

    <Fact>
    Public Sub AtualizaSplashScreen()
        ' The default wait form is shared, so its description is saved here and restored in
        ' Finally.
        Dim objEspera As DevExpress.XtraSplashScreen.SplashScreenManager = DevExpress.XtraSplashScreen.SplashScreenManager.Default
        Dim strAnterior As String = objEspera.Descricao
        Dim strArquivo As String = Path.Combine(Path.GetTempPath(), "ComumTestes_" & Guid.NewGuid().ToString("N") & ".xml")
        File.WriteAllText(strArquivo, "<a/>")
        Try
            ' When the second argument is an existing file, only its file name appears after the
            ' line break. Any other text appears as given.
            objComum.AtualizaSplashScreen("Importando", strArquivo)
            Assert.Equal("Importando" & vbCrLf & Path.GetFileName(strArquivo), objEspera.Descricao)
            objComum.AtualizaSplashScreen("Aguarde", "Lendo as notas")
            Assert.Equal("Aguarde" & vbCrLf & "Lendo as notas", objEspera.Descricao)
        Finally
            objEspera.SetWaitFormDescription(strAnterior)
            File.Delete(strArquivo)
        End Try
    End Sub

End Class
