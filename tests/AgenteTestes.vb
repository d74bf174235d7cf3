Imports System.IO
Imports System.Reflection
Imports System.Reflection.Emit
Imports Agente.DAL
Imports Agente.Modelo
Imports AtualizacaoInfo = Agente.Modelo.Atualizacao
Imports Comum.Modelo
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

''' <summary>
''' The agent's work, against the stand-ins (nginx started by stubs/web/inicia.sh, the host programs
''' of stubs/programas), and the rules of its schedule. Each test has its own install folder,
''' &lt;temp&gt;/IxsaTro, with the agent's folder Agente inside it.
''' </summary>
<Collection("Estado compartilhado")>
Public Class AgenteTestes
    Implements IDisposable

    ''' <summary>
    ''' xUnit creates a new instance for each test, so each test gets a fresh random root folder and
    ''' its own copy of these fields.
    ''' </summary>
    Private ReadOnly objAgente As New AgenteDAL
    Private ReadOnly strRaiz As String = Path.Combine(Path.GetTempPath, Path.GetRandomFileName)
    Private ReadOnly strInstalacao As String = Path.Combine(strRaiz, "IxsaTro")
    ''' <summary>
    ''' Created when the instance is constructed, so the agent folder exists before any test body
    ''' runs.
    ''' </summary>
    Private ReadOnly strAgente As String = Directory.CreateDirectory(Path.Combine(strInstalacao, "Agente")).FullName
    ''' <summary>
    ''' Kept so that Dispose can restore the working directory that Logs changes.
    ''' </summary>
    Private ReadOnly strDiretorio As String = Environment.CurrentDirectory
    ''' <summary>
    ''' A connection shared by the helpers. Atualizar sets its InfoAtualizacao, and its five values
    ''' appear in every expected command line below.
    ''' </summary>
    Private ReadOnly objConexao As New ConfiguracoesConexaoInfo With {.Servidor = "localhost", .Porta = "3306", .Usuario = "agente", .Senha = "segredo", .BancoDeDados = "erp"}

    ''' <summary>
    ''' Tests in the same collection run one at a time, so resetting these process-wide values and
    ''' deleting the root keeps one test from seeing another's state.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Environment.CurrentDirectory = strDiretorio
        SistemaAgenteInfo.GeraLog = False
        SistemaAgenteInfo.CnpjEscritorio = String.Empty
        Directory.Delete(strRaiz, True)
    End Sub

    ''' <summary>
    ''' Copies the host programs' stand-in to pstrDestino in the install folder.
    ''' </summary>
    Private Function Instala(pstrDestino As String) As String
        ' pstrDestino is relative to the install folder and uses forward slashes, such as
        ' "Lalur/lalur.exe".
        Dim strArquivo As String = Path.Combine(strInstalacao, pstrDestino)
        Directory.CreateDirectory(Path.GetDirectoryName(strArquivo))
        ' File.Copy throws if the target exists, so each destination can be installed only once
        ' per test.
        File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Registra.exe"), strArquivo)
        Return strArquivo
    End Function

    ''' <summary>
    ''' What the stand-in at pstrDestino recorded, waited for when it runs on its own.
    ''' </summary>
    Private Function Registro(pstrDestino As String) As String
        ' The record sits beside the program with a .txt extension, so "Lalur/lalur.exe" is read
        ' from "Lalur/lalur.txt".
        Dim strArquivo As String = Path.ChangeExtension(Path.Combine(strInstalacao, pstrDestino), ".txt")
        ' Polls 100 times with 100 ms between tries, about ten seconds, and returns Nothing if the
        ' file never appears.
        For i As Integer = 1 To 100
            If File.Exists(strArquivo) Then Return File.ReadAllText(strArquivo)
            Threading.Thread.Sleep(100)
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Runs pstrMetodo of AgenteDAL with pParametros in a process of its own, whose program is
    ''' Agente.UI.Windows.exe in the agent's folder: Application.StartupPath is the folder of the
    ''' process's program. WinRAR is registered there, in a registry of the test's own, when pstrWinRar
    ''' is given.
    ''' </summary>
    Private Sub Executa(pstrWinRar As String, pstrMetodo As String, ParamArray pParametros() As Object)
        ' The arguments are written as one JSON array, whose positions Filho matches to the
        ' method's parameters.
        File.WriteAllText(Path.Combine(strAgente, "parametros.json"), JsonConvert.SerializeObject(pParametros))
        ' Copied as the child program's .config, so the child reads the same connection strings as
        ' the test assembly.
        File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Testes.dll.config"), Path.Combine(strAgente, "Agente.UI.Windows.exe.config"))
        ' The dynamic assembly is saved into the agent folder under the name
        ' Agente.UI.Windows.exe, so the child process runs as that program from that folder.
        Dim objAssembly As AssemblyBuilder = AppDomain.CurrentDomain.DefineDynamicAssembly(New AssemblyName("Agente.UI.Windows"), AssemblyBuilderAccess.Save, strAgente)
        Dim objTipo As TypeBuilder = objAssembly.DefineDynamicModule("Agente.UI.Windows", "Agente.UI.Windows.exe").DefineType("Programa")
        Dim objMain As MethodBuilder = objTipo.DefineMethod("Main", MethodAttributes.Public Or MethodAttributes.Static, Nothing, {GetType(String())})
        Dim objIL As ILGenerator = objMain.GetILGenerator
        ' Main only passes its string array to AgenteTestes.Filho, which the child resolves from
        ' the test folder through MONO_PATH.
        objIL.Emit(OpCodes.Ldarg_0)
        objIL.Emit(OpCodes.Call, GetType(AgenteTestes).GetMethod("Filho"))
        objIL.Emit(OpCodes.Ret)
        objTipo.CreateType()
        objAssembly.SetEntryPoint(objMain)
        objAssembly.Save("Agente.UI.Windows.exe")
        ' Arguments are the method name and then the archiver path. With an empty path the command
        ' line ends in a space, so the child sees a single argument and registers no archiver.
        Dim objInfo As New ProcessStartInfo("mono", Path.Combine(strAgente, "Agente.UI.Windows.exe") & " " & pstrMetodo & " " & pstrWinRar) With {.UseShellExecute = False, .WorkingDirectory = strAgente, .RedirectStandardError = True}
        objInfo.EnvironmentVariables("MONO_PATH") = AppDomain.CurrentDomain.BaseDirectory
        ' Points the child's registry into the test root, so registered keys disappear with
        ' Dispose.
        objInfo.EnvironmentVariables("MONO_REGISTRY_PATH") = Path.Combine(strRaiz, "Registro")
        Using objProcesso As Process = Process.Start(objInfo)
            ' Standard error is read to its end before WaitForExit, so a full pipe cannot block
            ' the child. A nonzero exit code fails with that text as the message.
            Dim strErro As String = objProcesso.StandardError.ReadToEnd
            objProcesso.WaitForExit()
            Assert.True(objProcesso.ExitCode = 0, strErro)
        End Using
    End Sub

    ''' <summary>
    ''' The program of the process that Executa starts.
    ''' </summary>
    Public Shared Sub Filho(pArgumentos() As String)
        ' Turns logging on in the child, which is why "geralog" appears in the expected command
        ' lines.
        SistemaAgenteInfo.GeraLog = True
        ' Writes the open command as the quoted program path followed by the quoted "%1".
        If pArgumentos.Length > 1 Then Microsoft.Win32.Registry.ClassesRoot.CreateSubKey("WinRAR\Shell\Open\Command").SetValue("", """" & pArgumentos(1) & """ ""%1""")
        ' The name must match one public method of AgenteDAL.
        Dim objMetodo As MethodInfo = GetType(AgenteDAL).GetMethod(pArgumentos(0))
        Dim arrParametros As JArray = JArray.Parse(File.ReadAllText("parametros.json"))
        ' Each parameter takes the array element at its own position, converted to the parameter's
        ' type. Extra elements are ignored.
        objMetodo.Invoke(New AgenteDAL, objMetodo.GetParameters.Select(Function(p) arrParametros(p.Position).ToObject(p.ParameterType)).ToArray)
    End Sub

    ''' <summary>
    ''' The connection whose systems are to be updated, in the install folder.
    ''' </summary>
    Private Function Atualizar(ParamArray pSistemas() As String) As ConfiguracoesConexaoInfo
        ' The update's folder is the test's install folder. Each system is given by name with an
        ' empty user, and Data and Hora stay empty.
        objConexao.InfoAtualizacao = New ConfiguracoesAtualizacaoInfo With {.PastaInstalacao = strInstalacao, .ListInfoSistema = pSistemas.Select(Function(s) New ConfiguracoesAtualizacaoSistemaInfo With {.Sistema = s}).ToList}
        Return objConexao
    End Function

    <Fact>
    Public Sub Atualizacao()
        ' Three of the four systems requested below get an updater program. Administrativo has
        ' none.
        Dim arrAtualizadores() As String = {"Lalur/lalur.exe", "Fluxo/fluxo.exe", "EscritaFiscal/escritafiscal.exe"}
        For Each strAtualizador As String In arrAtualizadores
            Instala(strAtualizador)
        Next
        Dim strWinRar As String = Instala("WinRAR/WinRAR.exe")
        ' Other processes keep ending on the machine meanwhile; the running Escrita is closed.
        Dim objOutros As Process = Process.Start("sh", "-c ""while :; do /bin/true; done""")
        ' A copy of sleep named escritafiscal, the updater's file name without extension, gives
        ' the agent a running process by that name.
        File.Copy("/bin/sleep", Path.Combine(strRaiz, "escritafiscal"))
        Dim objEscrita As Process = Process.Start(Path.Combine(strRaiz, "escritafiscal"), "60")
        Try
            ' The web product's package has no date in its name and is not taken.
            Executa(strWinRar, "Atualizacao", Atualizar("Administrativo", "Lalur", "Fluxo", "Escrita"))
            ' Five seconds is far shorter than the 60-second sleep, so an exit in that time means
            ' the process was ended.
            Assert.True(objEscrita.WaitForExit(5000))
        Finally
            ' Runs even when an assertion fails, so no helper process outlives the test.
            objOutros.Kill()
            If Not objEscrita.HasExited Then objEscrita.Kill()
        End Try
        ' Sorted so the comparison ignores the order in which the Spool files are listed. Only the
        ' three systems with packages are present.
        Assert.Equal({"EscritaWinUpdate202604151200.Exe", "FluxoWinUpdate202603011200.Exe", "LalurWinUpdate202606101200.Exe"}, Directory.GetFiles(Path.Combine(strAgente, "Spool")).Select(AddressOf Path.GetFileName).OrderBy(Function(s) s))
        ' The archiver is asked to extract the spooled package into the install folder. The paths
        ' are joined with backslashes, and the expected text uses them too.
        Assert.StartsWith("X " & strAgente & "\Spool\LalurWinUpdate202606101200.Exe " & strInstalacao & "\ -o+ -inul" & vbLf, Registro("WinRAR/WinRAR.exe"))
        For Each strAtualizador As String In arrAtualizadores
            ' The first line holds the updater's switches. The second is the config_agente.txt
            ' that Registra found in the install folder while the updater ran.
            Assert.Equal("/silenciosa/geralog" & vbLf & "|server=localhost|porta=3306|usuario=agente|senha=segredo|bancodados=erp" & vbLf, Registro(strAtualizador))
        Next
        ' The connection file used by the updaters is gone once the update ends.
        Assert.False(File.Exists(Path.Combine(strInstalacao, "config_agente.txt")))
    End Sub

    <Fact>
    Public Sub AtualizacaoSemWinRar()
        ' No archiver path is given, so nothing is registered and the update can only log an
        ' error.
        Executa(String.Empty, "Atualizacao", Atualizar("Lalur"))
        ' Errors land in a Log folder inside the install folder, one level above the agent folder,
        ' and exactly one log file is expected.
        Assert.Contains("não existe instalado o WINRAR", File.ReadAllText(Directory.GetFiles(Path.Combine(strInstalacao, "Log")).Single))
    End Sub

    <Fact>
    Public Sub Importacao()
        Instala("Agente/Aplicativos/Importacao.UI.Windows.exe")
        ' PastaLeitura reaches the import program as arquivo, after the connection text and before
        ' the automatic and logging flags.
        Executa(String.Empty, "Importacao", objConexao, New ConfiguracoesImportacaoProjetoInfo With {.Projeto = "NFe", .PastaLeitura = "/xml/entrada"})
        Assert.Equal("|tipoimportacao=1 |server=localhost|porta=3306|usuario=agente|senha=segredo|bancodados=erp |automatica=true|arquivo=/xml/entrada|geralog=true|agentelog=true" & vbLf, Registro("Agente/Aplicativos/Importacao.UI.Windows.exe"))
    End Sub

    <Fact>
    Public Sub Declaracao()
        Instala("Agente/Aplicativos/Declaracao.UI.Windows.exe")
        ' Empresa reaches the declaration program as inscricao and Competencia as it is.
        Executa(String.Empty, "Declaracao", objConexao, New ConfiguracoesDeclaracaoProjetoInfo With {.Projeto = "REINF", .Usuario = "ana", .Empresa = "12", .Competencia = "112026"})
        Assert.Equal("|tipoimportacao=1 |server=localhost|porta=3306|usuario=agente|senha=segredo|bancodados=erp |usuariosistema=ana|competencia=112026|automatica=true|inscricao=12|usuariobririlix=false|geralog=true|agentelog=true" & vbLf, Registro("Agente/Aplicativos/Declaracao.UI.Windows.exe"))
    End Sub

    <Fact>
    Public Sub Logs()
        ' The log folder is resolved from here, and the expected location is the Log folder one
        ' level up.
        Environment.CurrentDirectory = strAgente
        SistemaAgenteInfo.GeraLog = True
        Dim lstLog As New List(Of LogInfo)
        objAgente.GeraLog(lstLog, "Primeira")
        ' The list form writes a .txt file in which each entry ends with the message and a blank
        ' line.
        objAgente.EscreveLog(lstLog, EnuLogExtensao.Texto)
        ' Each string-form call adds to one JSON .log file, so two calls read back as two entries
        ' in order.
        objAgente.EscreveLog("Segunda")
        objAgente.EscreveLog("Terceira")
        Dim strLog As String = Path.Combine(strInstalacao, "Log")
        Assert.EndsWith("] Primeira" & vbCrLf & vbCrLf, File.ReadAllText(Directory.GetFiles(strLog, "*.txt").Single))
        Assert.Equal({"Segunda", "Terceira"}, JsonConvert.DeserializeObject(Of List(Of LogInfo))(File.ReadAllText(Directory.GetFiles(strLog, "*.log").Single)).Select(Function(o) o.Mensagem))
    End Sub

    <Fact>
    Public Sub ExportaConfiguracoes()
        Dim strArquivo As String = Path.Combine(strRaiz, "configuracoes.json")
        ' Existing content is replaced, because the read below parses the whole file as JSON.
        File.WriteAllText(strArquivo, "anterior")
        objAgente.ExportaConfiguracoes(New ConfiguracoesInfo With {.Cnpj = "11222333000181", .ListInfoConexao = New List(Of ConfiguracoesConexaoInfo) From {New ConfiguracoesConexaoInfo With {.Servidor = "localhost"}}}, strArquivo)
        Assert.Equal("localhost", JsonConvert.DeserializeObject(Of ConfiguracoesInfo)(File.ReadAllText(strArquivo)).ListInfoConexao(0).Servidor)
    End Sub

    <Fact>
    Public Sub ApagaExecutaveis()
        Instala("Agente/Outro.exe")
        Instala("Agente/Biblioteca.dll")
        Instala("Agente/Aplicativos/Importacao.UI.Windows.exe")
        Executa(String.Empty, "ApagaExecutaveis")
        ' Every other .exe directly in the agent folder is deleted, and only the running program's
        ' own file remains.
        Assert.Equal({"Agente.UI.Windows.exe"}, Directory.GetFiles(strAgente, "*.exe").Select(AddressOf Path.GetFileName))
        ' Libraries and programs in subfolders such as Aplicativos are kept.
        Assert.True(File.Exists(Path.Combine(strAgente, "Biblioteca.dll")) And File.Exists(Path.Combine(strAgente, "Aplicativos", "Importacao.UI.Windows.exe")))
    End Sub

    ''' <summary>
    ''' The schedule that MontaConfiguracao, on which BuscaConfiguracoes rests, makes of one update.
    ''' </summary>
    Private Function Agenda(pAtualizacao As AtualizacaoInfo) As ConfiguracoesAtualizacaoInfo
        ' Gives the update an empty system list before MontaConfiguracao reads it.
        pAtualizacao.sistema = New List(Of Sistema)
        Dim objAgentes As New AgentesInfo With {.tarefas = New List(Of Tarefa) From {New Tarefa With {.conexoes = New List(Of Conexao) From {New Conexao With {.atualizacao = New List(Of AtualizacaoInfo) From {pAtualizacao}}}}}}
        ' MontaConfiguracao is a private instance method, so it is reached through reflection.
        Dim objMetodo As MethodInfo = GetType(AgenteDAL).GetMethod("MontaConfiguracao", BindingFlags.NonPublic Or BindingFlags.Instance)
        Return CType(objMetodo.Invoke(objAgente, {objAgentes}), ConfiguracoesInfo).ListInfoConexao(0).InfoAtualizacao
    End Function

    ''' <summary>
    ''' A weekly update on pDia, repeated every pintHoras hours when not 0.
    ''' </summary>
    Private Function Semanal(pInicio As Date, pDia As DayOfWeek, pintHoras As Integer) As AtualizacaoInfo
        ' trf_repetir 2 marks the update as weekly.
        Dim objAtualizacao As New AtualizacaoInfo With {.trf_repetir = 2, .trf_datainicio = pInicio, .trf_repetirhora = pintHoras}
        ' DayOfWeek counts from Sunday as 0, which matches the list that starts with domingo, so
        ' the index picks the flag property to set.
        CallByName(objAtualizacao, "trf_repetir" & {"domingo", "segunda", "terca", "quarta", "quinta", "sexta", "sabado"}(pDia), CallType.Let, True)
        Return objAtualizacao
    End Function

    ''' <summary>
    ''' A monthly update on the days pDias of the months pMeses (1 to 12).
    ''' </summary>
    Private Function Mensal(pInicio As Date, pMeses() As Integer, pDias() As Integer, Optional pintHoras As Integer = 0) As AtualizacaoInfo
        ' trf_repetir 3 marks the update as monthly. Months are numbered from 1, hence the index
        ' intMes - 1 below.
        Dim objAtualizacao As New AtualizacaoInfo With {.trf_repetir = 3, .trf_datainicio = pInicio, .trf_diasmes = pDias.ToList, .trf_repetirhora = pintHoras}
        For Each intMes As Integer In pMeses
            CallByName(objAtualizacao, "trf_" & {"janeiro", "fevereiro", "marco", "abril", "maio", "junho", "julho", "agosto", "setembro", "outubro", "novembro", "dezembro"}(intMes - 1), CallType.Let, True)
        Next
        Return objAtualizacao
    End Function

    ''' <summary>
    ''' The first of the hours pInicio, pInicio + pintHoras… from today that has not passed.
    ''' </summary>
    Private Function ProximaHora(pInicio As Date, pintHoras As Integer) As String
        ' Steps from today's start hour. With a 07:00 start, a 5-hour step and the time at 13:10,
        ' it tries 07:00 and 12:00 and returns "17:00:00".
        Dim objHora As Date = Now.Date.Add(pInicio.TimeOfDay)
        While objHora < Now
            objHora = objHora.AddHours(pintHoras)
        End While
        Return objHora.ToString("HH:mm:ss")
    End Function

    <Fact>
    Public Sub AgendaUmaVez()
        ' trf_repetir 0 is a single run. A future start keeps its own date and time.
        Dim objAgenda As ConfiguracoesAtualizacaoInfo = Agenda(New AtualizacaoInfo With {.trf_repetir = 0, .trf_datainicio = Now.Date.AddDays(3).AddHours(9.5)})
        Assert.Equal({Now.AddDays(3).ToString("dd/MM/yyyy"), "09:30:00"}, {objAgenda.Data, objAgenda.Hora})
        ' A single run whose start has passed leaves Data and Hora empty.
        objAgenda = Agenda(New AtualizacaoInfo With {.trf_repetir = 0, .trf_datainicio = Now.Date.AddDays(-3).AddHours(9.5)})
        Assert.Equal({"", ""}, {objAgenda.Data, objAgenda.Hora})
    End Sub

    <Fact>
    Public Sub AgendaDiaria()
        ' A daily update that started three days ago is set for today at its start hour.
        Dim objAgenda As ConfiguracoesAtualizacaoInfo = Agenda(New AtualizacaoInfo With {.trf_repetir = 1, .trf_datainicio = Now.Date.AddDays(-3).AddHours(22.5)})
        Assert.Equal({Now.ToString("dd/MM/yyyy"), "22:30:00"}, {objAgenda.Data, objAgenda.Hora})
        objAgenda = Agenda(New AtualizacaoInfo With {.trf_repetir = 1, .trf_datainicio = Now.Date.AddDays(3).AddHours(22.5)})
        Assert.Equal({Now.AddDays(3).ToString("dd/MM/yyyy"), "22:30:00"}, {objAgenda.Data, objAgenda.Hora})
    End Sub

    <Fact>
    Public Sub AgendaSemanal()
        ' Weekly on today's weekday with no repeat gives today at 07:00.
        Dim objAgenda As ConfiguracoesAtualizacaoInfo = Agenda(Semanal(Now.Date.AddDays(-10).AddHours(7), Now.DayOfWeek, 0))
        Assert.Equal({Now.ToString("dd/MM/yyyy"), "07:00:00"}, {objAgenda.Data, objAgenda.Hora})
        ' On tomorrow's weekday with a 4-hour repeat, the expected schedule is empty.
        objAgenda = Agenda(Semanal(Now.Date.AddDays(-10).AddHours(7), Now.AddDays(1).DayOfWeek, 4))
        Assert.Equal({"", ""}, {objAgenda.Data, objAgenda.Hora})
        ' A start two days ahead and a weekday five days ahead give that fifth day.
        objAgenda = Agenda(Semanal(Now.Date.AddDays(2).AddHours(7), Now.AddDays(5).DayOfWeek, 0))
        Assert.Equal({Now.AddDays(5).ToString("dd/MM/yyyy"), "07:00:00"}, {objAgenda.Data, objAgenda.Hora})
    End Sub

    <Fact>
    Public Sub AgendaMensal()
        Dim arrMeses() As Integer = Enumerable.Range(1, 12).ToArray
        ' Every month on today's day of the month gives today.
        Dim objAgenda As ConfiguracoesAtualizacaoInfo = Agenda(Mensal(Now.Date.AddMonths(-2).AddHours(6), arrMeses, {Now.Day}))
        Assert.Equal({Now.ToString("dd/MM/yyyy"), "06:00:00"}, {objAgenda.Data, objAgenda.Hora})
        ' Only January 1, with the start tomorrow, gives the first of January of next year.
        objAgenda = Agenda(Mensal(Now.Date.AddDays(1).AddHours(6), {1}, {1}))
        Assert.Equal("01/01/" & (Now.Year + 1), objAgenda.Data)
        ' February 31 does not exist, so the date becomes 01/03. That is this year up to February
        ' and next year after it.
        objAgenda = Agenda(Mensal(Now.Date.AddHours(6), {2}, {31}))
        Assert.Equal("01/03/" & If(Now.Month <= 2, Now.Year, Now.Year + 1), objAgenda.Data)
        ' With no month or no day chosen there is no date.
        Assert.Equal("", Agenda(Mensal(Now.Date.AddMonths(-2).AddHours(6), {}, {1})).Data)
        Assert.Equal("", Agenda(Mensal(Now.Date.AddMonths(-2).AddHours(6), arrMeses, {})).Data)
    End Sub

    <Fact>
    Public Sub AgendaHoraEmHora()
        ' With a 5-hour repeat, today's hour is the next step from the start hour that has not yet
        ' passed.
        Assert.Equal(ProximaHora(Now.Date.AddHours(7), 5), Agenda(Semanal(Now.Date.AddDays(-10).AddHours(7), Now.DayOfWeek, 5)).Hora)
        Assert.Equal(ProximaHora(Now.Date.AddHours(6), 5), Agenda(Mensal(Now.Date.AddMonths(-2).AddHours(6), {Now.Month}, {Now.Day}, 5)).Hora)
        ' On a later day the first hour is the one set.
        Assert.Equal("07:00:00", Agenda(Semanal(Now.Date.AddDays(2).AddHours(7), Now.AddDays(5).DayOfWeek, 5)).Hora)
        ' A later day starts at the start hour itself.
        Assert.Equal("06:00:00", Agenda(Mensal(Now.Date.AddDays(1).AddHours(6), {1}, {1}, 5)).Hora)
    End Sub

    <Fact>
    Public Sub VerificaSeChegouAHora()
        Dim strHoje As String = Now.ToString("dd/MM/yyyy")
        Assert.True(objAgente.VerificaSeChegouAHora(strHoje, Now.ToString("HH:mm:ss")))
        ' Hora without seconds is accepted, and a time one minute back still counts as due.
        Assert.True(objAgente.VerificaSeChegouAHora(strHoje, Now.AddMinutes(-1).ToString("HH:mm")))
        ' Two minutes back is no longer due.
        Assert.False(objAgente.VerificaSeChegouAHora(strHoje, Now.AddMinutes(-2).ToString("HH:mm:ss")))
        ' The same time on tomorrow's date is not due.
        Assert.False(objAgente.VerificaSeChegouAHora(Now.AddDays(1).ToString("dd/MM/yyyy"), Now.ToString("HH:mm:ss")))
    End Sub

    <Fact>
    Public Sub ToMask()
        Assert.Equal("11.222.333/0001-81", objAgente.ToMask(EnuMascaraGrid.Cnpj, "11222333000181"))
        ' A whole number of seconds prints without "(s)": 30000 ms is "30 segundos".
        Assert.Equal("30 segundos", objAgente.ToMask(EnuMascaraGrid.TempoBusca, 30000))
        Assert.Equal("2 minuto(s) e 30 segundo(s)", objAgente.ToMask(EnuMascaraGrid.TempoBusca, 150000))
        ' 5400000 ms is 90 minutes, shown as "1 hora(s) e 30 minuto(s)".
        Assert.Equal("1 hora(s) e 30 minuto(s)", objAgente.ToMask(EnuMascaraGrid.TempoBusca, 5400000))
    End Sub

End Class
