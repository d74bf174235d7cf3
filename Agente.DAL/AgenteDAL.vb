Imports System.IO
Imports System.Net
Imports System.Net.Http
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Windows.Forms

Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Views.Grid

Imports Microsoft.Win32

Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

Imports Agente.Modelo
Imports Comum.Modelo
Imports Comum.DAL

Public Class AgenteDAL
    Implements IAgente

#Region "DECLARAÇÕES"

    REM ########################################################################################################################################################################
    REM DECLARAÇÕES ########################################################################################################################################################
    REM ########################################################################################################################################################################

    'URL de comunicação com a API
    Private strUrlApiBase As String = ConfigurationManager.AppSettings("UrlApiBase")

    ''' <summary>
    ''' Shared helper from the common data layer; in this class it is used only to read the saved
    ''' office CNPJ inside LeituraParametros.
    ''' </summary>
    Private objComum As New ComumDAL

#End Region

    REM #############################################################################################################
    REM PROPRIEDADES E MÉTODOS #################################################################################
    REM #############################################################################################################

    Public Sub LeituraParametros(ByRef pInfoAgentes As AgentesInfo) Implements IAgente.LeituraParametros

        ' Runs the start-up sequence only when the process received at least one command-line
        ' argument: it reads the saved CNPJ, loads that office's agent record from the API into
        ' pInfoAgentes, copies CNPJ, active flag and ID into SistemaAgenteInfo for
        ' BuscaConfiguracoes, and turns on GeraLog even when no CNPJ was saved. With no arguments
        ' nothing here changes, so pInfoAgentes and SistemaAgenteInfo keep their previous values.
        Try

            ' GetCommandLineArgs puts the program's own path at index 0, so a length above 1 means
            ' at least one real argument was passed.
            If Environment.GetCommandLineArgs.Length > 1 Then

                ' Starts empty so that the check below can treat a value that is still empty as no
                ' saved office.
                Dim strCnpj As String = String.Empty

                objComum.GetSaveSetting("BuddywebAgente", "reset", "reset", strCnpj, EnuSetSaveSetting.GetSetting)

                If Not String.IsNullOrEmpty(strCnpj) Then

                    ' pInfoAgentes is ByRef, so the caller's variable is replaced by the record
                    ' fetched for this CNPJ.
                    pInfoAgentes = RetornaDadosAgente(strCnpj)

                    'Seta as configurações e tarefas
                    SistemaAgenteInfo.CnpjEscritorio = Convert.ToString(pInfoAgentes.emp_cnpj)
                    ' Lowercasing the API status makes the comparison case-insensitive: Ativo or
                    ' ATIVO both give True, and any other text gives False.
                    SistemaAgenteInfo.Ativo = If(pInfoAgentes.situacao.ToLower = "ativo", True, False)
                    ' These globals outlive this call; BuscaConfiguracoes fetches the record again
                    ' through CnpjEscritorio, so it depends on a CNPJ having been stored here.
                    SistemaAgenteInfo.IDEscritorio = pInfoAgentes.emp_id

                End If

                'Informe que deve gerar log
                SistemaAgenteInfo.GeraLog = True


            End If

        Catch ex As Exception
            ' The original exception type and stack trace stop here, so a failure inside
            ' RetornaDadosAgente reaches the caller only as its message text.
            Throw New Exception(ex.Message)

        End Try

    End Sub

    ''' <summary>
    ''' Appends one timestamped entry to a caller-owned in-memory list; nothing touches the disk
    ''' until that list is passed to the list overload of EscreveLog. The list must already exist,
    ''' since Add is called on it directly.
    ''' </summary>
    Public Sub GeraLog(ByRef pLog As List(Of LogInfo), ByVal pstrTexto As String) Implements IAgente.GeraLog

        Try

            Dim objLog As LogInfo = New LogInfo

            ' Now.Date.ToString also prints a midnight time, so Left(…, 10) keeps only the date,
            ' which assumes a ten-character date such as dd/MM/yyyy; Left(TimeOfDay, 8) drops the
            ' fraction, so 14:03:27.5123 becomes 14:03:27. The joined text is then parsed back
            ' with the current culture.
            objLog.DataHora = Convert.ToDateTime(Left(Now.Date.ToString, 10) & Space(1) & Left(Now.TimeOfDay.ToString, 8))
            objLog.Mensagem = pstrTexto

            ' Entries stay in call order, which the text export later writes line by line.
            pLog.Add(objLog)

        Catch ex As Exception
            Throw New Exception(ex.Message)

        End Try

    End Sub

    ''' <summary>
    ''' Writes a whole list of entries in the form chosen by pExtensao: Texto builds a readable text
    ''' file in the daily Log folder, Erro writes indented JSON beside the executable, and
    ''' Importacao converts the list to XML. The Texto and Erro forms delete any existing file
    ''' first, so each call leaves only the list it was given.
    ''' </summary>
    Public Sub EscreveLog(ByVal pLog As List(Of LogInfo), ByVal pExtensao As EnuLogExtensao) Implements IAgente.EscreveLog

        Try

            Dim strArquivo As String = String.Empty

            'Grava log de texto
            If pExtensao = EnuLogExtensao.Texto Then

                Dim strTexto As String = String.Empty
                Dim strTextoRetorno As String = String.Empty

                ' The full text is built in memory before the file is opened, so the file is
                ' written in a single pass.
                For i As Integer = 0 To pLog.Count - 1

                    ' Each line takes the form [DataHora] Mensagem, with DataHora printed in the
                    ' current culture's default date and time format.
                    strTexto = "[" & pLog(i).DataHora.ToString & "]" & Space(1) & pLog(i).Mensagem
                    strTextoRetorno = strTextoRetorno & strTexto & vbCrLf

                Next

                ' The folder comes from RetornaDiretorioInstalacao, which climbs from the current
                ' directory, so the log location follows the working directory rather than the
                ' executable.
                strArquivo = RetornaDiretorioInstalacao() & "\Log"

                Dim objDirectoryInfo As New DirectoryInfo(strArquivo)

                ' Creating the folder on first use avoids the DirectoryNotFoundException that
                ' StreamWriter raises for a missing directory.
                If Not objDirectoryInfo.Exists Then
                    objDirectoryInfo.Create()
                End If

                ' CompletaString pads month and day to two digits, giving one file per calendar
                ' day: month 3 and day 7 produce 0307 after the four-digit year, just before .txt.
                strArquivo = strArquivo & "\Agente_Log_" & Convert.ToString(DateTime.Now.Year) & CompletaString(Convert.ToString(DateTime.Now.Month), 2, "0") & CompletaString(Convert.ToString(DateTime.Now.Day), 2, "0") & ".txt"

                ' Deleting first means the writer below starts from an empty file, so the day's
                ' text log ends up holding only this call's list.
                If File.Exists(strArquivo) Then File.Delete(strArquivo)

                ' Latin-1 stores accented Portuguese characters as single bytes; the True argument
                ' asks for append mode, which after the delete simply creates the file.
                Dim objStreamWriter As New StreamWriter(strArquivo, True, Encoding.GetEncoding("latin1"))

                objStreamWriter.Write(strTextoRetorno & vbCrLf)

                ' Close flushes the buffered text to disk; without it the file could be left empty
                ' or partial.
                objStreamWriter.Close()

                objStreamWriter = Nothing

                'Gera log em json na aplicacao
            ElseIf pExtensao = EnuLogExtensao.Erro Then

                ' The error log has a fixed name next to the executable rather than in the Log
                ' folder, so it is not split by day and each call replaces the previous one.
                strArquivo = Application.StartupPath & "\Agente_Log_Erro.json"

                If File.Exists(strArquivo) Then File.Delete(strArquivo)

                Dim jsonSerializationSettings As New JsonSerializerSettings()

                jsonSerializationSettings.Formatting = Formatting.Indented

                ' Produces a JSON array with one object per LogInfo entry, carrying every public
                ' property.
                Dim jsonText As String = JsonConvert.SerializeObject(pLog, jsonSerializationSettings)

                File.WriteAllText(strArquivo, jsonText)

                'Gera log em xml na aplicacao
            ElseIf pExtensao = EnuLogExtensao.Importacao Then

                If File.Exists(strArquivo & ".json") Then

                    If File.Exists(strArquivo & ".xml") Then File.Delete(strArquivo & ".xml")

                    Dim jsonSerializationSettings As New JsonSerializerSettings()

                    jsonSerializationSettings.Formatting = Formatting.Indented

                    ' Newtonsoft's reader accepts the single-quoted property name, so this text
                    ' becomes an object whose one property, importacao, holds the serialized
                    ' array.
                    Dim jsonText As String = "{ 'importacao': "

                    jsonText = jsonText & JsonConvert.SerializeObject(pLog, jsonSerializationSettings)

                    jsonText = jsonText & " }"

                    ' DeserializeXmlNode needs a root element name because the JSON must become a
                    ' single XML document; the array items become repeated elements named after
                    ' the property.
                    Dim objDocumento As Xml.XmlDocument = JsonConvert.DeserializeXmlNode(jsonText, "importacao")

                    objDocumento.Save(strArquivo & ".xml")

                End If

            End If

        Catch ex As Exception
            Throw New Exception(ex.Message)

        End Try

    End Sub

    ''' <summary>
    ''' Appends one message to the day's .log file, which holds a JSON array of LogInfo: it reads
    ''' and deserializes the existing array, adds an entry marked SUCESSO and rewrites the whole
    ''' file. It does nothing unless SistemaAgenteInfo.GeraLog is True, which LeituraParametros sets
    ''' when the program has command-line arguments.
    ''' </summary>
    Public Sub EscreveLog(ByVal pstrLog As String) Implements IAgente.EscreveLog

        Try

            If SistemaAgenteInfo.GeraLog Then

                Dim strArquivo As String = String.Empty

                strArquivo = RetornaDiretorioInstalacao() & "\Log"

                Dim objDirectoryInfo As New DirectoryInfo(strArquivo)

                If Not objDirectoryInfo.Exists Then
                    objDirectoryInfo.Create()
                End If

                ' Same daily naming as the text log but with the .log extension, so the text
                ' export and this JSON log never overwrite each other.
                strArquivo = strArquivo & "\Agente_Log_" & Convert.ToString(DateTime.Now.Year) & CompletaString(Convert.ToString(DateTime.Now.Month), 2, "0") & CompletaString(Convert.ToString(DateTime.Now.Day), 2, "0") & ".log"

                Dim lstLog As List(Of LogInfo) = New List(Of LogInfo)

                If File.Exists(strArquivo) Then

                    ' LeArquivo rejoins the lines with line feeds, which the JSON reader treats as
                    ' whitespace, so the indented array written below parses back unchanged.
                    lstLog = JsonConvert.DeserializeObject(Of List(Of LogInfo))(LeArquivo(strArquivo))

                End If

                ' Uses the same truncated timestamp as GeraLog; the status is fixed, so every
                ' entry written through this overload reads SUCESSO.
                lstLog.Add(New LogInfo With {.DataHora = Convert.ToDateTime(Left(Now.Date.ToString, 10) & Space(1) & Left(Now.TimeOfDay.ToString, 8)), _
                                             .Mensagem = pstrLog, _
                                             .Status = "SUCESSO"})

                Dim jsonSerializationSettings As New JsonSerializerSettings()

                jsonSerializationSettings.Formatting = Formatting.Indented

                Dim jsonText As String = JsonConvert.SerializeObject(lstLog, jsonSerializationSettings)

                ' The whole array is rewritten on every call, so each write costs more as the
                ' day's log grows.
                File.WriteAllText(strArquivo, jsonText)

            End If

        Catch ex As Exception
            Throw New Exception(ex.Message)

        End Try

    End Sub

    ''' <summary>
    ''' Reads a text file line by line and rejoins the lines with a line feed, so CRLF endings
    ''' become LF and a line feed follows the last line; a missing file yields an empty string.
    ''' </summary>
    Private Function LeArquivo(ByVal pstrArquivo As String) As String

        Try

            Dim strResultado As String = String.Empty
            Dim strLinha As String = String.Empty

            If File.Exists(pstrArquivo) Then

                Dim objStreamReader As New StreamReader(pstrArquivo)

                strLinha = objStreamReader.ReadLine

                ' VB's <> treats Nothing and an empty string as equal, so the loop ends at end of
                ' file and also at the first blank line; the indented JSON that EscreveLog writes
                ' contains no blank lines.
                While strLinha <> vbNullString
                    strResultado = strResultado & strLinha & Chr(10)
                    strLinha = objStreamReader.ReadLine
                End While

                objStreamReader.Close()

            End If

            Return strResultado

        Catch ex As Exception
            Throw New Exception(ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Starts at the process's current directory and climbs parent by parent until it reaches a
    ''' folder whose name, compared case-insensitively, equals one of the two names in the loop
    ''' condition, and returns that folder. The result therefore depends on the directory the agent
    ''' was started from.
    ''' </summary>
    Private Function RetornaDiretorioInstalacao() As String

        Dim strCaminho As String = My.Computer.FileSystem.CurrentDirectory

        Try

            ' The test runs before each move, so a current directory that already carries one of
            ' the names is returned as is; Or evaluates both GetName calls on every pass.
            Do Until My.Computer.FileSystem.GetName(strCaminho).ToLower = "ixsatro" Or My.Computer.FileSystem.GetName(strCaminho).ToLower = "buddyweb"

                strCaminho = My.Computer.FileSystem.GetParentPath(strCaminho)

            Loop

        Catch ex As Exception
            Throw New Exception(ex.Message)

        End Try

        Return strCaminho

    End Function

    ''' <summary>
    ''' Fetches the agent record again through RetornaDadosAgente using the CNPJ stored in
    ''' SistemaAgenteInfo; the pInfoAgentes argument is not read. A record without a task list
    ''' yields Nothing instead of an empty configuration, so callers must test the result.
    ''' </summary>
    Public Function BuscaConfiguracoes(ByRef pInfoAgentes As AgentesInfo) As ConfiguracoesInfo Implements IAgente.BuscaConfiguracoes

        Try

            Dim objAgentes As AgentesInfo

            'Busca os dados do agente
            objAgentes = RetornaDadosAgente(SistemaAgenteInfo.CnpjEscritorio)

            ' Only the task list is tested here; the active flag read by LeituraParametros does
            ' not stop a configuration from being built.
            If Not IsNothing(objAgentes.tarefas) Then
                Return MontaConfiguracao(objAgentes)
            Else
                Return Nothing
            End If

        Catch ex As Exception
            Throw New Exception(ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Flattens the agent record into one ConfiguracoesConexaoInfo per connection of every task,
    ''' tagged with that task's id and name, and computes for each a next run as a Data string
    ''' (dd/MM/yyyy) and a Hora string (HH:mm:ss) according to trf_repetir, whose four values 0 to 3
    ''' select the once, daily, weekly and monthly branches. VerificaSeChegouAHora later compares
    ''' these strings with the clock. Dates are built as dd/MM/yyyy text and parsed back with
    ''' Convert.ToDateTime, so the method relies on a culture that reads the day before the month.
    ''' </summary>
    Private Function MontaConfiguracao(ByVal pInfoAgentes As AgentesInfo) As ConfiguracoesInfo

        Dim objConfiguracoes As New ConfiguracoesInfo

        Try

            'Seta as configurações e tarefas
            With objConfiguracoes

                .Cnpj = pInfoAgentes.emp_cnpj
                .ID = pInfoAgentes.emp_id
                .RazaoSocial = pInfoAgentes.emp_razaosocial
                ' Fixed value; shown through ToMask with TempoBusca it reads as 2 minuto(s), since
                ' 120000 / 1000 = 120 seconds and 120 / 60 = 2.
                .TempoDeBusca = 120000
                .ListInfoConexao = New List(Of ConfiguracoesConexaoInfo)

                For i As Integer = 0 To pInfoAgentes.tarefas.Count - 1

                    For a As Integer = 0 To pInfoAgentes.tarefas.Item(i).conexoes.Count - 1

                        ' Each connection copies its credentials plus the owning task's id and
                        ' name; the schedule below is always attached to this last-added item
                        ' through Count - 1.
                        .ListInfoConexao.Add(New ConfiguracoesConexaoInfo With {.Servidor = pInfoAgentes.tarefas(i).conexoes(a).cnx_servidor, _
                                                                                .Porta = pInfoAgentes.tarefas(i).conexoes(a).cnx_porta, _
                                                                                .Usuario = pInfoAgentes.tarefas(i).conexoes(a).cnx_usuario, _
                                                                                .Senha = pInfoAgentes.tarefas(i).conexoes(a).cnx_senha, _
                                                                                .BancoDeDados = pInfoAgentes.tarefas(i).conexoes(a).cnx_banco, _
                                                                                .id_tarefa = pInfoAgentes.tarefas(i).trf_id, _
                                                                                .tarefa = pInfoAgentes.tarefas(i).trf_nome})

                        'Percorre todas as atualizações
                        For b As Integer = 0 To pInfoAgentes.tarefas.Item(i).conexoes.Item(a).atualizacao.Count - 1

                            ' A new schedule object is created for every update entry, so when a
                            ' connection has several entries only the last entry's Data, Hora and
                            ' systems remain on it.
                            .ListInfoConexao.Item(.ListInfoConexao.Count - 1).InfoAtualizacao = New ConfiguracoesAtualizacaoInfo

                            'UMA ÚNICA VEZ
                            If pInfoAgentes.tarefas.Item(i).conexoes.Item(a).atualizacao(b).trf_repetir = 0 Then

                                'Verifica se já passou da data de início
                                If Convert.ToDateTime(pInfoAgentes.tarefas.Item(i).conexoes.Item(a).atualizacao(b).trf_datainicio.ToString("dd/MM/yyyy")) >= Now.Date.ToString("dd/MM/yyyy") Then

                                    ' Run-once entries are scheduled only when the start date is
                                    ' today or later; e.g. a start at 14:30 today gives today's
                                    ' date and Hora 14:30:00. A past start date leaves Data and
                                    ' Hora empty, so VerificaSeChegouAHora never fires for that
                                    ' entry.
                                    .ListInfoConexao.Item(.ListInfoConexao.Count - 1).InfoAtualizacao.Data = Convert.ToDateTime(pInfoAgentes.tarefas.Item(i).conexoes.Item(a).atualizacao(b).trf_datainicio.ToString("dd/MM/yyyy"))
                                    .ListInfoConexao.Item(.ListInfoConexao.Count - 1).InfoAtualizacao.Hora = pInfoAgentes.tarefas.Item(i).conexoes.Item(a).atualizacao(b).trf_datainicio.ToString("HH:mm:ss")

                                End If

                                'SE DIÁRIO
                            ElseIf pInfoAgentes.tarefas.Item(i).conexoes.Item(a).atualizacao(b).trf_repetir = 1 Then

                                'Verifica se já passou da data de início
                                If Convert.ToDateTime(pInfoAgentes.tarefas.Item(i).conexoes.Item(a).atualizacao(b).trf_datainicio.ToString("dd/MM/yyyy")) <= Now.ToString("dd/MM/yyyy") Then

                                    ' Daily entries whose start date has arrived are set to today
                                    ' at the start's time of day; e.g. a start at 08:00 on any
                                    ' earlier day gives today's date and Hora 08:00:00, even when
                                    ' 08:00 has already passed.
                                    .ListInfoConexao.Item(.ListInfoConexao.Count - 1).InfoAtualizacao.Data = Now.ToString("dd/MM/yyyy")
                                    .ListInfoConexao.Item(.ListInfoConexao.Count - 1).InfoAtualizacao.Hora = pInfoAgentes.tarefas.Item(i).conexoes.Item(a).atualizacao(b).trf_datainicio.ToString("HH:mm:ss")

                                Else

                                    ' A future start date is kept as is, so the first daily run
                                    ' falls on the start day itself.
                                    .ListInfoConexao.Item(.ListInfoConexao.Count - 1).InfoAtualizacao.Data = Convert.ToDateTime(pInfoAgentes.tarefas.Item(i).conexoes.Item(a).atualizacao(b).trf_datainicio.ToString("dd/MM/yyyy"))
                                    .ListInfoConexao.Item(.ListInfoConexao.Count - 1).InfoAtualizacao.Hora = pInfoAgentes.tarefas.Item(i).conexoes.Item(a).atualizacao(b).trf_datainicio.ToString("HH:mm:ss")

                                End If

                                'SE SEMANAL
                            ElseIf pInfoAgentes.tarefas.Item(i).conexoes.Item(a).atualizacao(b).trf_repetir = 2 Then

                                'Verifica se já passou da data de início
                                If Convert.ToDateTime(pInfoAgentes.tarefas.Item(i).conexoes.Item(a).atualizacao(b).trf_datainicio.ToString("dd/MM/yyyy")) >= Now.Date.ToString("dd/MM/yyyy") Then

                                    ' Weekly entries starting today or later first take the start
                                    ' date and time; when the start is exactly today the next
                                    ' block also runs, and because Hora is already filled it sets
                                    ' Data to today whatever the weekday flags say.
                                    .ListInfoConexao.Item(.ListInfoConexao.Count - 1).InfoAtualizacao.Data = Convert.ToDateTime(pInfoAgentes.tarefas.Item(i).conexoes.Item(a).atualizacao(b).trf_datainicio.ToString("dd/MM/yyyy"))
                                    .ListInfoConexao.Item(.ListInfoConexao.Count - 1).InfoAtualizacao.Hora = pInfoAgentes.tarefas.Item(i).conexoes.Item(a).atualizacao(b).trf_datainicio.ToString("HH:mm:ss")

                                End If

                                'Verifica se deve repetir às segundas-feiras e se é segunda
                                If Convert.ToDateTime(pInfoAgentes.tarefas.Item(i).conexoes.Item(a).atualizacao(b).trf_datainicio.ToString("dd/MM/yyyy")) <= Now.ToString("dd/MM/yyyy") Then

                                    ' For a start date that has arrived, only today's weekday flag
                                    ' is tested, and the ElseIf chain can match at most one day;
                                    ' if today is not flagged, Hora stays empty and Data is not
                                    ' set, so this pass schedules nothing for today.
                                    If pInfoAgentes.tarefas.Item(i).conexoes.Item(a).atualizacao(b).trf_repetirdomingo = True And Now.DayOfWeek = DayOfWeek.Sunday Then
                                        'Seta a hora do item do agendamento
                                        .ListInfoConexao.Item(.ListInfoConexao.Count - 1).InfoAtualizacao.Hora = pInfoAgentes.tarefas.Item(i).conexoes.Item(a).atualizacao(b).trf_datainicio.ToString("HH:mm:ss")

                                    ElseIf pInfoAgentes.tarefas.Item(i).conexoes.Item(a).atualizacao(b).trf_repetirsegunda = True And Now.DayOfWeek = DayOfWeek.Monday Then
                                        'Seta a hora do item do agendamento
                                        .ListInfoConexao.Item(.ListInfoConexao.Count - 1).InfoAtualizacao.Hora = pInfoAgentes.tarefas.Item(i).conexoes.Item(a).atualizacao(b).trf_datainicio.ToString("HH:mm:ss")

                                    ElseIf pInfoAgentes.tarefas.Item(i).conexoes.Item(a).atualizacao(b).trf_repetirterca = True And Now.DayOfWeek = DayOfWeek.Tuesday Then
                                        'Seta a hora do item do agendamento
                                        .ListInfoConexao.Item(.ListInfoConexao.Count - 1).InfoAtualizacao.Hora = pInfoAgentes.tarefas.Item(i).conexoes.Item(a).atualizacao(b).trf_datainicio.ToString("HH:mm:ss")

                                    ElseIf pInfoAgentes.tarefas.Item(i).conexoes.Item(a).atualizacao(b).trf_repetirquarta = True And Now.DayOfWeek = DayOfWeek.Wednesday Then
                                        'Seta a hora do item do agendamento
                                        .ListInfoConexao.Item(.ListInfoConexao.Count - 1).InfoAtualizacao.Hora = pInfoAgentes.tarefas.Item(i).conexoes.Item(a).atualizacao(b).trf_datainicio.ToString("HH:mm:ss")

                                    ElseIf pInfoAgentes.tarefas.Item(i).conexoes.Item(a).atualizacao(b).trf_repetirquinta = True And Now.DayOfWeek = DayOfWeek.Thursday Then
                                        'Seta a hora do item do agendamento
                                        .ListInfoConexao.Item(.ListInfoConexao.Count - 1).InfoAtualizacao.Hora = pInfoAgentes.tarefas.Item(i).conexoes.Item(a).atualizacao(b).trf_datainicio.ToString("HH:mm:ss")

                                    ElseIf pInfoAgentes.tarefas.Item(i).conexoes.Item(a).atualizacao(b).trf_repetirsexta = True And Now.DayOfWeek = DayOfWeek.Friday Then
                                        'Seta a hora do item do agendamento
                                        .ListInfoConexao.Item(.ListInfoConexao.Count - 1).InfoAtualizacao.Hora = pInfoAgentes.tarefas.Item(i).conexoes.Item(a).atualizacao(b).trf_datainicio.ToString("HH:mm:ss")

                                    ElseIf pInfoAgentes.tarefas.Item(i).conexoes.Item(a).atualizacao(b).trf_repetirsabado = True And Now.DayOfWeek = DayOfWeek.Saturday Then
                                        'Seta a hora do item do agendamento
                                        .ListInfoConexao.Item(.ListInfoConexao.Count - 1).InfoAtualizacao.Hora = pInfoAgentes.tarefas.Item(i).conexoes.Item(a).atualizacao(b).trf_datainicio.ToString("HH:mm:ss")

                                    End If

                                    'Se a hora foi setada, o agendamento é hoje
                                    If Not String.IsNullOrEmpty(.ListInfoConexao.Item(.ListInfoConexao.Count - 1).InfoAtualizacao.Hora) Then .ListInfoConexao.Item(.ListInfoConexao.Count - 1).InfoAtualizacao.Data = Now.ToString("dd/MM/yyyy")

                                Else

                                    'Pega a menor data a repetir, a partir da data de início
                                    Dim objDataInicio As Date = pInfoAgentes.tarefas.Item(i).conexoes.Item(a).atualizacao(b).trf_datainicio
                                    ' A future start takes the first flagged weekday on or after
                                    ' the start date. Unflagged days keep -1, which no DayOfWeek
                                    ' value (0 to 6) equals, so the Select Case below matches
                                    ' flagged days only. This path sets Data but not Hora; Hora is
                                    ' filled only by the hourly search further down.
                                    Dim intDomingo As Int32 = -1
                                    Dim intSegunda As Int32 = -1
                                    Dim intTerca As Int32 = -1
                                    Dim intQuarta As Int32 = -1
                                    Dim intQuinta As Int32 = -1
                                    Dim intSexta As Int32 = -1
                                    Dim intSabado As Int32 = -1

                                    ' Each number equals that day's DayOfWeek value, Sunday 0
                                    ' through Saturday 6, so it can be matched directly against
                                    ' AddDays(n).DayOfWeek.
                                    If pInfoAgentes.tarefas.Item(i).conexoes.Item(a).atualizacao(b).trf_repetirdomingo = True Then intDomingo = 0
                                    If pInfoAgentes.tarefas.Item(i).conexoes.Item(a).atualizacao(b).trf_repetirsegunda = True Then intSegunda = 1
                                    If pInfoAgentes.tarefas.Item(i).conexoes.Item(a).atualizacao(b).trf_repetirterca = True Then intTerca = 2
                                    If pInfoAgentes.tarefas.Item(i).conexoes.Item(a).atualizacao(b).trf_repetirquarta = True Then intQuarta = 3
                                    If pInfoAgentes.tarefas.Item(i).conexoes.Item(a).atualizacao(b).trf_repetirquinta = True Then intQuinta = 4
                                    If pInfoAgentes.tarefas.Item(i).conexoes.Item(a).atualizacao(b).trf_repetirsexta = True Then intSexta = 5
                                    If pInfoAgentes.tarefas.Item(i).conexoes.Item(a).atualizacao(b).trf_repetirsabado = True Then intSabado = 6

                                    ' Seven offsets cover a whole week, so any flagged day is
                                    ' found; e.g. a Thursday start with Monday and Friday flagged
                                    ' matches at offset 1 (Friday = 5) and Data becomes the day
                                    ' after the start. With no flags set, Data stays empty.
                                    For intDiasSemana As Integer = 0 To 6

                                        Select Case objDataInicio.AddDays(intDiasSemana).DayOfWeek
                                            Case intDomingo, intSegunda, intTerca, intQuarta, intQuinta, intSexta, intSabado
                                                ' Exit For keeps the earliest matching offset.
                                                .ListInfoConexao.Item(.ListInfoConexao.Count - 1).InfoAtualizacao.Data = objDataInicio.AddDays(intDiasSemana).ToString("dd/MM/yyyy")
                                                Exit For
                                        End Select

                                    Next

                                End If

                                'Carrega a hora que deverá o agente ser inicializado
                                Dim intMaximoDeVezes As Int16 = 24

                                'Se tiver repetição por hora, percorre até encontrar uma hora maior ou igual à hora setada no objeto
                                If pInfoAgentes.tarefas.Item(i).conexoes.Item(a).atualizacao(b).trf_repetirhora > 0 And Not String.IsNullOrEmpty(.ListInfoConexao.Item(.ListInfoConexao.Count - 1).InfoAtualizacao.Data) Then

                                    ' Hourly repetition walks candidate times from the chosen day
                                    ' at the start's time of day, adding trf_repetirhora hours
                                    ' each step, and keeps the first one not earlier than now.
                                    ' E.g. Data today, start 08:00, every 3 hours, now 13:10:
                                    ' candidates 08:00, 11:00, 14:00, so Hora becomes 14:00:00. At
                                    ' most 25 candidates (0 to 24) are tried; if none reaches now,
                                    ' Hora keeps its earlier value.
                                    Dim arrInfoHoras() As DateTime

                                    For cont As Integer = 0 To intMaximoDeVezes

                                        ' ReDim Preserve grows the array by one while keeping the
                                        ' earlier entries, since each candidate is computed from
                                        ' the previous one.
                                        ReDim Preserve arrInfoHoras(cont)

                                        If cont = 0 Then
                                            ' Data is parsed back from its dd/MM/yyyy text and the
                                            ' start's time of day is added; only this first
                                            ' candidate depends on Data.
                                            arrInfoHoras(cont) = Convert.ToDateTime(.ListInfoConexao.Item(.ListInfoConexao.Count - 1).InfoAtualizacao.Data).Add(pInfoAgentes.tarefas.Item(i).conexoes.Item(a).atualizacao(b).trf_datainicio.TimeOfDay)
                                        Else
                                            arrInfoHoras(cont) = arrInfoHoras(cont - 1).AddHours(pInfoAgentes.tarefas.Item(i).conexoes.Item(a).atualizacao(b).trf_repetirhora)
                                        End If

                                        'Se a hora for maior que a hora atual para iniciar e o dia que deverá buscar as informações também deve ser maior ou igual à hora atual, então, seta o horário
                                        If arrInfoHoras(cont) >= Now Then

                                            ' Only the time of day is stored; Data keeps the day
                                            ' chosen above.
                                            .ListInfoConexao.Item(.ListInfoConexao.Count - 1).InfoAtualizacao.Hora = arrInfoHoras(cont).ToString("HH:mm:ss")

                                            Exit For

                                        End If

                                    Next

                                End If

                                'MENSAL
                            ElseIf pInfoAgentes.tarefas.Item(i).conexoes.Item(a).atualizacao(b).trf_repetir = 3 Then

                                'Pega o dia menor 

                                    'Verifica se a data de início é maior ou igual ao dia atual

                                    If Convert.ToDateTime(pInfoAgentes.tarefas.Item(i).conexoes.Item(a).atualizacao(b).trf_datainicio.ToString("dd/MM/yyyy")) >= Now.Date.ToString("dd/MM/yyyy") Then

                                        ' Monthly entries starting today or later first take the
                                        ' start date and time; the month scan below then runs in
                                        ' every case, overwriting Hora, and Data too when it finds
                                        ' a day.
                                        .ListInfoConexao.Item(.ListInfoConexao.Count - 1).InfoAtualizacao.Data = Convert.ToDateTime(pInfoAgentes.tarefas.Item(i).conexoes.Item(a).atualizacao(b).trf_datainicio.ToString("dd/MM/yyyy"))
                                        .ListInfoConexao.Item(.ListInfoConexao.Count - 1).InfoAtualizacao.Hora = pInfoAgentes.tarefas.Item(i).conexoes.Item(a).atualizacao(b).trf_datainicio.ToString("HH:mm:ss")

                                    End If

                                    ' The scan cursor starts at today's midnight; the round-trip
                                    ' through text drops the time of day.
                                    Dim objDataInicial As Date = Convert.ToDateTime(Now.ToString("dd/MM/yyyy"))
                                    Dim intMenorMes As Int16
                                    ' The loop scans month by month from today until a flagged
                                    ' month holds a usable day, looking as far as one year past
                                    ' today or one year past the start date, whichever is later.
                                    ' On each pass Hora is reset to the start's time of day,
                                    ' formatted with pt-BR so the time separator does not depend
                                    ' on the machine's culture.
                                    Dim intMenorDia As Int16

                                    'Percorre as datas para identificar o menor mês, até um ano após hoje ou após a data de início
                                    While objDataInicial <= Now.Date.AddYears(1) Or objDataInicial <= pInfoAgentes.tarefas.Item(i).conexoes.Item(a).atualizacao(b).trf_datainicio.AddYears(1)

                                        'BUSCA O MESES SELECIONADOS
                                        intMenorMes = 0

                                        'JAN
                                        If objDataInicial.Date.Month = 1 And pInfoAgentes.tarefas.Item(i).conexoes.Item(a).atualizacao(b).trf_janeiro = True Then
                                            ' intMenorMes becomes the cursor's month only when
                                            ' that month is flagged; otherwise it stays 0, the day
                                            ' search below is skipped and the cursor moves to the
                                            ' next month.
                                            intMenorMes = objDataInicial.Date.Month
                                            'FEV
                                        ElseIf objDataInicial.Date.Month = 2 And pInfoAgentes.tarefas.Item(i).conexoes.Item(a).atualizacao(b).trf_fevereiro = True Then
                                            intMenorMes = objDataInicial.Date.Month
                                            'MAR
                                        ElseIf objDataInicial.Date.Month = 3 And pInfoAgentes.tarefas.Item(i).conexoes.Item(a).atualizacao(b).trf_marco = True Then
                                            intMenorMes = objDataInicial.Date.Month
                                            'ABR
                                        ElseIf objDataInicial.Date.Month = 4 And pInfoAgentes.tarefas.Item(i).conexoes.Item(a).atualizacao(b).trf_abril = True Then
                                            intMenorMes = objDataInicial.Date.Month
                                            'MAI
                                        ElseIf objDataInicial.Date.Month = 5 And pInfoAgentes.tarefas.Item(i).conexoes.Item(a).atualizacao(b).trf_maio = True Then
                                            intMenorMes = objDataInicial.Date.Month
                                            'JUN
                                        ElseIf objDataInicial.Date.Month = 6 And pInfoAgentes.tarefas.Item(i).conexoes.Item(a).atualizacao(b).trf_junho = True Then
                                            intMenorMes = objDataInicial.Date.Month
                                            'JUL
                                        ElseIf objDataInicial.Date.Month = 7 And pInfoAgentes.tarefas.Item(i).conexoes.Item(a).atualizacao(b).trf_julho = True Then
                                            intMenorMes = objDataInicial.Date.Month
                                            'AGO
                                        ElseIf objDataInicial.Date.Month = 8 And pInfoAgentes.tarefas.Item(i).conexoes.Item(a).atualizacao(b).trf_agosto = True Then
                                            intMenorMes = objDataInicial.Date.Month
                                            'SET
                                        ElseIf objDataInicial.Date.Month = 9 And pInfoAgentes.tarefas.Item(i).conexoes.Item(a).atualizacao(b).trf_setembro = True Then
                                            intMenorMes = objDataInicial.Date.Month
                                            'OUT
                                        ElseIf objDataInicial.Date.Month = 10 And pInfoAgentes.tarefas.Item(i).conexoes.Item(a).atualizacao(b).trf_outubro = True Then
                                            intMenorMes = objDataInicial.Date.Month
                                            'NOV
                                        ElseIf objDataInicial.Date.Month = 11 And pInfoAgentes.tarefas.Item(i).conexoes.Item(a).atualizacao(b).trf_novembro = True Then
                                            intMenorMes = objDataInicial.Date.Month
                                            'DEZ
                                        ElseIf objDataInicial.Date.Month = 12 And pInfoAgentes.tarefas.Item(i).conexoes.Item(a).atualizacao(b).trf_dezembro = True Then
                                            intMenorMes = objDataInicial.Date.Month
                                        End If

                                        'Carrega a hora que deverá o agente ser inicializado
                                        .ListInfoConexao.Item(.ListInfoConexao.Count - 1).InfoAtualizacao.Hora = pInfoAgentes.tarefas.Item(i).conexoes.Item(a).atualizacao(b).trf_datainicio.ToString("HH:mm:ss", Globalization.CultureInfo.GetCultureInfo("pt-BR"))

                                        'Carrega o total de dias do mês
                                        Dim intDiasMes As Integer = 0

                                        ' DaysInMonth gives the month's length for the cursor's
                                        ' year, e.g. 29 for February in a leap year; listed days
                                        ' above it take the next-month fallback below.
                                        If intMenorMes > 0 Then intDiasMes = DateTime.DaysInMonth(objDataInicial.Year, intMenorMes)

                                        'Carrega o primeiro menor dia, a partir do dia do mês do mês do sistema
                                        intMenorDia = 0

                                        'Percorre todos os dias do mês selecionados pelo usuário, então, busca o menor dia maior que a data de hoje 
                                        If intMenorMes > 0 Then

                                            ' Entries of trf_diasmes are tried in list order and
                                            ' the first usable one wins, so the chosen day is the
                                            ' smallest one only if the list is sorted ascending.
                                            For a1 As Integer = 0 To pInfoAgentes.tarefas.Item(i).conexoes.Item(a).atualizacao(b).trf_diasmes.Count - 1

                                                'Caso seja uma data do mês corrente igual ou superior ao mês atual do sistema
                                                If Convert.ToDateTime(objDataInicial.ToString("dd/MM/yyyy")) >= Convert.ToDateTime(Now.Date.ToString("dd/MM/" & Now.Year.ToString)) Then

                                                    ' Single-digit days are zero-padded, e.g. 5 becomes
                                                    ' 05, so the text can be joined with the cursor's
                                                    ' month and year into a dd/MM/yyyy date.
                                                    Dim strInfoDiasMes As String = pInfoAgentes.tarefas.Item(i).conexoes.Item(a).atualizacao(b).trf_diasmes.Item(a1).ToString

                                                    If strInfoDiasMes.Length = 1 Then strInfoDiasMes = "0" & strInfoDiasMes

                                                    'Verifica se o dia informado não é maior que o total de dias do mês e o dia informado não é maior que o dia da data inicial, se for, então não foi encontrado ainda o dia do mês que deverá inicializar
                                                    If CDbl(strInfoDiasMes) <= intDiasMes Then

                                                        ' A day qualifies only if it is on or after the
                                                        ' cursor and, in the next test, on or after the
                                                        ' start date. E.g. cursor on day 10 of this month,
                                                        ' list 5 and 20, earlier start: day 5 is before the
                                                        ' cursor and skipped, day 20 passes, so the cursor
                                                        ' moves to day 20 and intMenorDia becomes 20.
                                                        If Convert.ToDateTime(objDataInicial.ToString("dd/MM/yyyy")) <= Convert.ToDateTime(strInfoDiasMes & "/" & objDataInicial.ToString("MM/yyyy")) Then

                                                            If Convert.ToDateTime(pInfoAgentes.tarefas.Item(i).conexoes.Item(a).atualizacao(b).trf_datainicio.ToString("dd/MM/yyyy")) <= Convert.ToDateTime(strInfoDiasMes & "/" & objDataInicial.ToString("MM/yyyy")) Then

                                                                'Carrega a variável definitiva dia, mes e ano
                                                                objDataInicial = Convert.ToDateTime(strInfoDiasMes & "/" & objDataInicial.ToString("MM/yyyy"))

                                                                'Carrega o dia menor
                                                                intMenorDia = objDataInicial.Day

                                                                Exit For

                                                            End If

                                                        End If

                                                    Else

                                                        ' A listed day larger than the month, such as 31 in
                                                        ' a 30-day month, falls back to the 1st of the
                                                        ' following month, provided neither the cursor nor
                                                        ' the start date is later than that day.
                                                        Dim strDiaDefault As String = "01"
                                                        Dim strMesDefault As String = objDataInicial.ToString("MM")
                                                        ' The first of the cursor's month is built as
                                                        ' dd/MM/yyyy text and then moved one month on;
                                                        ' AddMonths carries December into January of the
                                                        ' next year.
                                                        Dim objDataSemDia As Date = CDate(strDiaDefault & "/" & strMesDefault & "/" & objDataInicial.Year.ToString)

                                                        'Adiciona mais um mês
                                                        objDataSemDia = objDataSemDia.AddMonths(1)

                                                        'Verifica se a data de inicio é maior que a data atual com o dia 01 do mês + 1
                                                        If Convert.ToDateTime(objDataInicial.ToString("dd/MM/yyyy")) <= objDataSemDia Then

                                                            'Verifica se a data de início é menor ou igual a reversão de ano
                                                            If Convert.ToDateTime(pInfoAgentes.tarefas.Item(i).conexoes.Item(a).atualizacao(b).trf_datainicio.ToString("dd/MM/yyyy")) <= objDataSemDia Then

                                                                'Carrega a variável definitiva dia, mes e ano
                                                                objDataInicial = objDataSemDia

                                                                'Carrega o dia menor
                                                                intMenorDia = objDataInicial.Day
                                                                ' The month is taken from the fallback date because
                                                                ' it is one month past the flagged month found
                                                                ' above; the year is read from objDataInicial when
                                                                ' Data is composed.
                                                                intMenorMes = objDataInicial.Month

                                                                Exit For

                                                            End If

                                                        End If

                                                    End If

                                                End If

                                            Next

                                        End If

                                        ' A found day ends the scan with objDataInicial on the
                                        ' chosen date; otherwise the cursor jumps to the 1st of
                                        ' the next month and the next pass tests that month.
                                        If intMenorDia <> 0 Then

                                            Exit While

                                        Else

                                            ' The month is zero-padded by prefixing 00 and keeping
                                            ' the last two characters: month 3 gives 003 and then
                                            ' 03.
                                            objDataInicial = Convert.ToDateTime("01" & "/" & ("00" & Convert.ToString(objDataInicial.Month)).Substring(("00" & Convert.ToString(objDataInicial.Month)).Length - 2, 2) & "/" & objDataInicial.Year.ToString).AddMonths(1)

                                        End If

                                    End While

                                    'Se o dia menor foi carregado então completa para a razão principal do sistema
                                    If intMenorDia > 0 Then

                                        ' Reached only when the scan found a day; otherwise Data
                                        ' keeps whatever the start-date check above set, possibly
                                        ' nothing, while Hora holds the start time. Day and month
                                        ' are padded the same way, e.g. 7 gives 007 and then 07,
                                        ' and Data is composed as dd/MM/yyyy with the year of
                                        ' objDataInicial.
                                        Dim strDiaCompletado As String = ("00" & Convert.ToString(intMenorDia)).Substring(("00" & Convert.ToString(intMenorDia)).Length - 2, 2)
                                        Dim strMesCompletado As String = ("00" & Convert.ToString(intMenorMes)).Substring(("00" & Convert.ToString(intMenorMes)).Length - 2, 2)

                                        'Seta a data maior
                                        .ListInfoConexao.Item(.ListInfoConexao.Count - 1).InfoAtualizacao.Data = strDiaCompletado & "/" & strMesCompletado & "/" & objDataInicial.Year.ToString

                                        ' Same hourly search as in the weekly branch, but the
                                        ' first candidate is the chosen day at midnight plus the
                                        ' start's time of day; when that day lies in the future,
                                        ' the first candidate already passes and Hora is the start
                                        ' time.
                                        Dim intMaximoDeVezes As Int16 = 24

                                        'Se tiver repetição por hora, percorre até encontrar uma hora maior 
                                        If pInfoAgentes.tarefas.Item(i).conexoes.Item(a).atualizacao(b).trf_repetirhora > 0 Then

                                            Dim arrInfoHoras() As DateTime

                                            For cont As Integer = 0 To intMaximoDeVezes

                                                ReDim Preserve arrInfoHoras(cont)

                                                If cont = 0 Then
                                                    arrInfoHoras(cont) = objDataInicial.Add(pInfoAgentes.tarefas.Item(i).conexoes.Item(a).atualizacao(b).trf_datainicio.TimeOfDay)
                                                Else
                                                    arrInfoHoras(cont) = arrInfoHoras(cont - 1).AddHours(pInfoAgentes.tarefas.Item(i).conexoes.Item(a).atualizacao(b).trf_repetirhora)
                                                End If

                                                'Se a hora for maior que a hora atual para iniciar e o dia que deverá buscar as informações também deve ser maior ou igual à hora atual, então, seta o horário
                                                If arrInfoHoras(cont) >= Now Then

                                                    .ListInfoConexao.Item(.ListInfoConexao.Count - 1).InfoAtualizacao.Hora = arrInfoHoras(cont).ToString("HH:mm:ss")

                                                    Exit For

                                                End If

                                            Next

                                        End If

                                    End If

                            End If

                            'Seta o caminho de instalação e as informações da atualização
                            .ListInfoConexao.Item(.ListInfoConexao.Count - 1).InfoAtualizacao.PastaInstalacao = pInfoAgentes.tarefas.Item(i).conexoes.Item(a).cnx_pastainstalacao

                            ' One list per update entry collects every system that this
                            ' connection's update must handle.
                            Dim lstSistemas As List(Of ConfiguracoesAtualizacaoSistemaInfo) = New List(Of ConfiguracoesAtualizacaoSistemaInfo)

                            'Percorre as informações de atualização para buscar as ativações que deverá serr iniciadas pelo agente web
                            For a2 As Integer = 0 To pInfoAgentes.tarefas.Item(i).conexoes.Item(a).atualizacao.Item(b).sistema.Count - 1

                                ' The property is replaced on every pass and then pointed back at
                                ' lstSistemas, so after the loop it holds all of the entry's
                                ' systems; when the entry lists none, the property is never
                                ' assigned, which Atualizacao tests for.
                                .ListInfoConexao.Item(.ListInfoConexao.Count - 1).InfoAtualizacao.ListInfoSistema = New List(Of ConfiguracoesAtualizacaoSistemaInfo)

                                ' Only the system name is carried forward; Usuario is left blank.
                                lstSistemas.Add(New ConfiguracoesAtualizacaoSistemaInfo With {.Sistema = pInfoAgentes.tarefas.Item(i).conexoes.Item(a).atualizacao.Item(b).sistema(a2).trf_sistema, _
                                                                                              .Usuario = ""})

                                .ListInfoConexao.Item(.ListInfoConexao.Count - 1).InfoAtualizacao.ListInfoSistema = lstSistemas

                            Next

                        Next

                    Next

                Next

            End With

            Return objConfiguracoes

        Catch ex As Exception
            Throw New Exception(ex.Message)

        End Try

    End Function

    Private Function RetornaArquivoString(ByVal pstrArquivo As String) As String

        Try

            Dim strResultado As String = String.Empty
            Dim strLinha As String = String.Empty

            If File.Exists(pstrArquivo) Then

                Dim objStreamReader As New StreamReader(pstrArquivo)

                strLinha = objStreamReader.ReadLine

                While strLinha <> vbNullString
                    strResultado = strResultado & strLinha & Chr(10)
                    strLinha = objStreamReader.ReadLine
                End While

                objStreamReader.Close()

            End If

            Return strResultado

        Catch ex As Exception
            Throw New Exception(ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Serializes the whole configuration as indented JSON into the given file, deleting any
    ''' existing file first; connection credentials, passwords included, are written along with the
    ''' schedule.
    ''' </summary>
    Public Sub ExportaConfiguracoes(ByVal pConfiguracoes As ConfiguracoesInfo, ByVal pstrArquivo As String) Implements IAgente.ExportaConfiguracoes

        Try

            If File.Exists(pstrArquivo) Then File.Delete(pstrArquivo)

            Dim jsonSerializationSettings As New JsonSerializerSettings()
            jsonSerializationSettings.Formatting = Formatting.Indented

            Dim jsonText As String = JsonConvert.SerializeObject(pConfiguracoes, jsonSerializationSettings)
            File.WriteAllText(pstrArquivo, jsonText)

        Catch ex As Exception
            Throw New Exception(ex.Message)

        End Try

    End Sub

    ''' <summary>
    ''' Builds an in-memory DataSet of four tables, Agente, Conexoes, Acoes and Detalhes, with one
    ''' row per object in pAgente, links them by relations on shared key columns, binds the Agente
    ''' table to the grid and configures one view per level. The grid's LevelTree must already
    ''' contain three nested nodes (Nodes(0).Nodes(0).Nodes(0)), because relation names and views
    ''' are assigned to them by index.
    ''' </summary>
    Public Sub MontaGrid(ByRef pGridControl As GridControl, ByVal pAgenteGridView As Views.Grid.GridView, ByVal pConexoesGridView As Views.Grid.GridView, ByVal pAcoesGridView As Views.Grid.GridView, ByVal pDetalhesGridView As Views.Grid.GridView, ByVal pAgente As GridAgenteInfo) Implements IAgente.MontaGrid

        Try

            ' Every column below is typed String, so numbers and dates from pAgente are stored as
            ' their text form.
            Dim objDataSet As New DataSet

            'CRIA AS 4 TABELAS NA MEMÓRIA
            Dim tblAgente As New DataTable("Agente") : tblAgente.Columns.Add("id", GetType(String)) : tblAgente.Columns.Add("cnpj", GetType(String)) : tblAgente.Columns.Add("razaosocial", GetType(String)) : tblAgente.Columns.Add("tempobusca", GetType(String)) : objDataSet.Tables.Add(tblAgente)
            ' Column order here is what the index-based row fills and the captions further down
            ' depend on; adding or reordering a column means changing all three places.
            Dim conexoes As New DataTable("Conexoes") : conexoes.Columns.Add("cnpj", GetType(String)) : conexoes.Columns.Add("servidor", GetType(String)) : conexoes.Columns.Add("porta", GetType(String)) : conexoes.Columns.Add("senha", GetType(String)) : conexoes.Columns.Add("usuario", GetType(String)) : conexoes.Columns.Add("base", GetType(String)) : conexoes.Columns.Add("id_tarefa", GetType(String)) : conexoes.Columns.Add("tarefa", GetType(String)) : objDataSet.Tables.Add(conexoes)
            ' Acoes and Detalhes repeat their parents' key columns (cnpj, servidor, base,
            ' id_tarefa, plus acao for Detalhes) so the relations below can join on them.
            Dim acoes As New DataTable("Acoes") : acoes.Columns.Add("cnpj", GetType(String)) : acoes.Columns.Add("servidor", GetType(String)) : acoes.Columns.Add("base", GetType(String)) : acoes.Columns.Add("id_tarefa", GetType(String)) : acoes.Columns.Add("acao", GetType(String)) : acoes.Columns.Add("data", GetType(String)) : acoes.Columns.Add("hora", GetType(String)) : objDataSet.Tables.Add(acoes)
            Dim detalhes As New DataTable("Detalhes") : detalhes.Columns.Add("cnpj", GetType(String)) : detalhes.Columns.Add("servidor", GetType(String)) : detalhes.Columns.Add("base", GetType(String)) : detalhes.Columns.Add("id_tarefa", GetType(String)) : detalhes.Columns.Add("acao", GetType(String)) : detalhes.Columns.Add("usuario", GetType(String)) : detalhes.Columns.Add("detalhe", GetType(String)) : objDataSet.Tables.Add(detalhes)

            'AGENTE
            Dim newAgente As DataRow = objDataSet.Tables("Agente").NewRow

            ' Indexes 0 to 3 follow the column order id, cnpj, razaosocial, tempobusca.
            newAgente(0) = pAgente.ID
            newAgente(1) = pAgente.Cnpj
            newAgente(2) = pAgente.RazaoSocial
            newAgente(3) = pAgente.TempoDeBusca

            ' The Agente row is added even when there are no connections, so the grid always shows
            ' one master row.
            objDataSet.Tables("Agente").Rows.Add(newAgente)

            ' Nothing and empty lists are both skipped, here and at the action and detail levels.
            If Not (pAgente.ListInfoConexao Is Nothing) Then

                If pAgente.ListInfoConexao.Count > 0 Then

                    For intConexoes As Integer = 0 To pAgente.ListInfoConexao.Count - 1

                        'CONEXOES
                        Dim newConexoes As DataRow = objDataSet.Tables("Conexoes").NewRow

                        ' Each child row repeats the agent's CNPJ, the key of the Agente to
                        ' Conexoes relation.
                        newConexoes(0) = pAgente.Cnpj
                        newConexoes(1) = pAgente.ListInfoConexao.Item(intConexoes).Servidor
                        newConexoes(2) = pAgente.ListInfoConexao.Item(intConexoes).Porta
                        newConexoes(3) = pAgente.ListInfoConexao.Item(intConexoes).Senha
                        newConexoes(4) = pAgente.ListInfoConexao.Item(intConexoes).Usuario
                        newConexoes(5) = pAgente.ListInfoConexao.Item(intConexoes).Base
                        newConexoes(6) = pAgente.ListInfoConexao.Item(intConexoes).id_tarefa
                        newConexoes(7) = pAgente.ListInfoConexao.Item(intConexoes).tarefa

                        objDataSet.Tables("Conexoes").Rows.Add(newConexoes)

                        'ACOES
                        If Not (pAgente.ListInfoConexao.Item(intConexoes).ListInfoAcao Is Nothing) Then

                            If pAgente.ListInfoConexao.Item(intConexoes).ListInfoAcao.Count > 0 Then

                                For intAcoes As Integer = 0 To pAgente.ListInfoConexao.Item(intConexoes).ListInfoAcao.Count - 1

                                    Dim newAcoes As DataRow = objDataSet.Tables("Acoes").NewRow

                                    newAcoes(0) = pAgente.Cnpj
                                    newAcoes(1) = pAgente.ListInfoConexao(intConexoes).Servidor
                                    newAcoes(2) = pAgente.ListInfoConexao(intConexoes).Base
                                    newAcoes(3) = pAgente.ListInfoConexao.Item(intConexoes).id_tarefa
                                    newAcoes(4) = pAgente.ListInfoConexao.Item(intConexoes).ListInfoAcao.Item(intAcoes).Acao
                                    newAcoes(5) = pAgente.ListInfoConexao.Item(intConexoes).ListInfoAcao.Item(intAcoes).Data
                                    newAcoes(6) = pAgente.ListInfoConexao.Item(intConexoes).ListInfoAcao.Item(intAcoes).Hora

                                    objDataSet.Tables("Acoes").Rows.Add(newAcoes)

                                    'DETALHES
                                    If Not (pAgente.ListInfoConexao.Item(intConexoes).ListInfoAcao.Item(intAcoes).ListInfoDetalhe Is Nothing) Then

                                        If pAgente.ListInfoConexao.Item(intConexoes).ListInfoAcao.Item(intAcoes).ListInfoDetalhe.Count > 0 Then

                                            For intDetalhes As Integer = 0 To pAgente.ListInfoConexao.Item(intConexoes).ListInfoAcao.Item(intAcoes).ListInfoDetalhe.Count - 1

                                                Dim newDetalhes As DataRow = objDataSet.Tables("Detalhes").NewRow

                                                newDetalhes(0) = pAgente.Cnpj
                                                newDetalhes(1) = pAgente.ListInfoConexao.Item(intConexoes).Servidor
                                                newDetalhes(2) = pAgente.ListInfoConexao.Item(intConexoes).Base
                                                newDetalhes(3) = pAgente.ListInfoConexao.Item(intConexoes).id_tarefa
                                                newDetalhes(4) = pAgente.ListInfoConexao.Item(intConexoes).ListInfoAcao.Item(intAcoes).Acao
                                                newDetalhes(5) = pAgente.ListInfoConexao.Item(intConexoes).ListInfoAcao.Item(intAcoes).ListInfoDetalhe.Item(intDetalhes).Usuario
                                                newDetalhes(6) = pAgente.ListInfoConexao.Item(intConexoes).ListInfoAcao.Item(intAcoes).ListInfoDetalhe.Item(intDetalhes).Detalhe

                                                objDataSet.Tables("Detalhes").Rows.Add(newDetalhes)

                                            Next

                                        End If

                                    End If

                                Next

                            End If

                        End If

                    Next

                End If

            End If

            ' Relations are added only when the child table has rows. Relations.Add with default
            ' settings creates a unique constraint on the parent columns and a foreign key on the
            ' child columns; the single Agente row keeps cnpj unique here.
            If objDataSet.Tables("Conexoes").Rows.Count > 0 Then
                Dim relCad As DataColumn = objDataSet.Tables("Agente").Columns("cnpj")
                Dim relIt As DataColumn = objDataSet.Tables("Conexoes").Columns("cnpj")
                ' The name given here must equal the RelationName assigned to the first LevelTree
                ' node further down.
                objDataSet.Relations.Add("Conexoes", {relCad}, {relIt})
            End If

            If objDataSet.Tables("Acoes").Rows.Count > 0 Then
                Dim relCad As DataColumn = objDataSet.Tables("Conexoes").Columns("cnpj")
                Dim relCad2 As DataColumn = objDataSet.Tables("Conexoes").Columns("servidor")
                Dim relCad3 As DataColumn = objDataSet.Tables("Conexoes").Columns("base")
                Dim relCad4 As DataColumn = objDataSet.Tables("Conexoes").Columns("id_tarefa")
                Dim relIt As DataColumn = objDataSet.Tables("Acoes").Columns("cnpj")
                Dim relIt2 As DataColumn = objDataSet.Tables("Acoes").Columns("servidor")
                Dim relIt3 As DataColumn = objDataSet.Tables("Acoes").Columns("base")
                Dim relIt4 As DataColumn = objDataSet.Tables("Acoes").Columns("id_tarefa")
                ' Conexoes must be unique on cnpj, servidor, base and id_tarefa or adding this
                ' relation throws; e.g. two connections to the same server and base within one
                ' task.
                objDataSet.Relations.Add("Acoes", {relCad, relCad2, relCad3, relCad4}, {relIt, relIt2, relIt3, relIt4})
            End If

            If objDataSet.Tables("Detalhes").Rows.Count > 0 Then
                Dim relCad As DataColumn = objDataSet.Tables("Acoes").Columns("cnpj")
                Dim relCad2 As DataColumn = objDataSet.Tables("Acoes").Columns("servidor")
                Dim relCad3 As DataColumn = objDataSet.Tables("Acoes").Columns("base")
                Dim relCad4 As DataColumn = objDataSet.Tables("Acoes").Columns("id_tarefa")
                Dim relCad5 As DataColumn = objDataSet.Tables("Acoes").Columns("acao")
                Dim relIt As DataColumn = objDataSet.Tables("Detalhes").Columns("cnpj")
                Dim relIt2 As DataColumn = objDataSet.Tables("Detalhes").Columns("servidor")
                Dim relIt3 As DataColumn = objDataSet.Tables("Detalhes").Columns("base")
                Dim relIt4 As DataColumn = objDataSet.Tables("Detalhes").Columns("id_tarefa")
                Dim relIt5 As DataColumn = objDataSet.Tables("Detalhes").Columns("acao")
                ' Likewise, two actions of one connection with the same acao text would break the
                ' unique constraint on Acoes and make this call throw.
                objDataSet.Relations.Add("Detalhes", {relCad, relCad2, relCad3, relCad4, relCad5}, {relIt, relIt2, relIt3, relIt4, relIt5})
            End If

            'joga o dataset para o grid
            pGridControl.DataSource = objDataSet.Tables("Agente")

            ' Chama o método ForceInitialize para garantir a criação das colunas
            pGridControl.ForceInitialize()

            'PRIMEIRO GRID - UTILIZA O DATASET PARA POPULAR OS CAMPOS DO GRID DO AGENTE

            'SETA O TÍTULO
            pAgenteGridView.ViewCaption = "Agente"

            'INDICA QUE AS COLUNAS SERÃO CRIADAS EM TEMPO DE EXECUÇÃO
            pAgenteGridView.PopulateColumns(objDataSet.Tables("Agente"))

            'DEIXA AS INFORMAÇÕES APENAS DE LEITURA
            pAgenteGridView.OptionsBehavior.Editable = False
            pAgenteGridView.OptionsBehavior.EditorShowMode = DevExpress.Utils.EditorShowMode.MouseUp

            'REMOVE OPÇÕES 
            pAgenteGridView.OptionsCustomization.AllowQuickHideColumns = False
            ' Resizing, moving, grouping and filtering are turned off for the master view, so the
            ' widths assigned below are what the user sees.
            pAgenteGridView.OptionsCustomization.AllowColumnResizing = False
            pAgenteGridView.OptionsCustomization.AllowColumnMoving = False
            pAgenteGridView.OptionsCustomization.AllowGroup = False
            pAgenteGridView.OptionsCustomization.AllowFilter = False

            'NÃO APRESENTA AGRUPAMENTO
            pAgenteGridView.OptionsView.ShowGroupPanel = False

            'LINHAS
            pAgenteGridView.OptionsView.ColumnAutoWidth = False

            'NÃO DEIXA FAZER MULTISELEÇÃO e NÃO DESTACA QUANDO CLICA FORA DO GRID E REMOVE O FOCO
            pAgenteGridView.OptionsSelection.MultiSelect = False
            pAgenteGridView.OptionsSelection.EnableAppearanceFocusedCell = False
            pAgenteGridView.OptionsSelection.EnableAppearanceFocusedRow = True

            ' With ColumnAutoWidth off, columns keep the fixed widths set below and the view
            ' scrolls horizontally instead of shrinking them.
            pAgenteGridView.ScrollStyle = ScrollStyleFlags.LiveHorzScroll

            pAgenteGridView.ColumnPanelRowHeight = 20

            'SELECÃO DE LINHA
            pAgenteGridView.Appearance.SelectedRow.Options.UseBackColor = True
            pAgenteGridView.Appearance.FocusedRow.BackColor = System.Drawing.Color.FromArgb(255, 255, 255)
            pAgenteGridView.Appearance.SelectedRow.BackColor = System.Drawing.Color.FromArgb(255, 255, 255)

            'MANTÉM O TITULO DO GRID CENTRALIZADO
            pAgenteGridView.Appearance.HeaderPanel.Options.UseTextOptions = True
            pAgenteGridView.Appearance.HeaderPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
            pAgenteGridView.Appearance.HeaderPanel.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap

            'MANTÉM O NOME DA COLUNA
            If pAgenteGridView.Columns.Count > 0 Then

                ' PopulateColumns created the columns in table order, so indexes 0 to 3 are id,
                ' cnpj, razaosocial and tempobusca; the Count guard only checks that columns
                ' exist, not that there are four.
                pAgenteGridView.Columns.Item(0).Caption = "ID"
                pAgenteGridView.Columns.Item(0).Width = 90
                pAgenteGridView.Columns.Item(0).OptionsColumn.AllowEdit = True
                pAgenteGridView.Columns.Item(0).AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center

                pAgenteGridView.Columns.Item(1).Caption = "CNPJ"
                pAgenteGridView.Columns.Item(1).Width = 120
                pAgenteGridView.Columns.Item(1).OptionsColumn.AllowEdit = True
                pAgenteGridView.Columns.Item(1).AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center

                pAgenteGridView.Columns.Item(2).Caption = "Razão Social"
                pAgenteGridView.Columns.Item(2).Width = 200
                pAgenteGridView.Columns.Item(2).OptionsColumn.AllowEdit = True

                pAgenteGridView.Columns.Item(3).Caption = "Tempo de Busca"
                pAgenteGridView.Columns.Item(3).Width = 230
                pAgenteGridView.Columns.Item(3).OptionsColumn.AllowEdit = True
                pAgenteGridView.Columns.Item(3).AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center

            End If

            'SEGUNDO GRID - UTILIZA O DATASET PARA POPULAR OS CAMPOS DO GRID DO AGENTE

            'SETA O TÍTULO
            pConexoesGridView.ViewCaption = "Conexões"

            'INDICA QUE AS COLUNAS SERÃO CRIADAS EM TEMPO DE EXECUÇÃO
            pConexoesGridView.PopulateColumns(objDataSet.Tables("Conexoes"))

            'DEIXA AS INFORMAÇÕES APENAS DE LEITURA
            pConexoesGridView.OptionsBehavior.Editable = False
            pConexoesGridView.OptionsBehavior.EditorShowMode = DevExpress.Utils.EditorShowMode.MouseUp

            'REMOVE OPÇÕES 
            pConexoesGridView.OptionsCustomization.AllowQuickHideColumns = False
            pConexoesGridView.OptionsCustomization.AllowColumnResizing = False
            pConexoesGridView.OptionsCustomization.AllowColumnMoving = False
            pConexoesGridView.OptionsCustomization.AllowGroup = False
            pConexoesGridView.OptionsCustomization.AllowFilter = False

            'NÃO APRESENTA AGRUPAMENTO
            pConexoesGridView.OptionsView.ShowGroupPanel = False

            'LINHAS
            pConexoesGridView.OptionsView.ColumnAutoWidth = False

            'NÃO DEIXA FAZER MULTISELEÇÃO e NÃO DESTACA QUANDO CLICA FORA DO GRID E REMOVE O FOCO
            pConexoesGridView.OptionsSelection.MultiSelect = False
            pConexoesGridView.OptionsSelection.EnableAppearanceFocusedCell = False
            pConexoesGridView.OptionsSelection.EnableAppearanceFocusedRow = True

            pConexoesGridView.ScrollStyle = ScrollStyleFlags.LiveHorzScroll

            pConexoesGridView.ColumnPanelRowHeight = 20

            'SELECÃO DE LINHA
            pConexoesGridView.Appearance.SelectedRow.Options.UseBackColor = True
            pConexoesGridView.Appearance.FocusedRow.BackColor = System.Drawing.Color.FromArgb(255, 255, 255)
            pConexoesGridView.Appearance.SelectedRow.BackColor = System.Drawing.Color.FromArgb(255, 255, 255)

            'MANTÉM O TITULO DO GRID CENTRALIZADO
            pConexoesGridView.Appearance.HeaderPanel.Options.UseTextOptions = True
            pConexoesGridView.Appearance.HeaderPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
            pConexoesGridView.Appearance.HeaderPanel.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap

            'RELAÇÃO
            pGridControl.LevelTree.Nodes(0).RelationName = "Conexoes"
            ' The node's RelationName must equal the Conexoes relation added above, and the
            ' template view serves as the pattern for every detail view opened at that level.
            pGridControl.LevelTree.Nodes(0).LevelTemplate = pConexoesGridView

            'MANTÉM O NOME DA COLUNA
            If pConexoesGridView.Columns.Count > 0 Then

                ' The cnpj column only links connection rows to the agent and repeats the parent
                ' value, so it is hidden.
                pConexoesGridView.Columns.Item(0).Visible = False

                pConexoesGridView.Columns.Item(1).Caption = "Servidor"
                pConexoesGridView.Columns.Item(1).Width = 120
                pConexoesGridView.Columns.Item(1).OptionsColumn.AllowEdit = True
                pConexoesGridView.Columns.Item(1).AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center

                pConexoesGridView.Columns.Item(2).Caption = "Porta"
                pConexoesGridView.Columns.Item(2).Width = 80
                pConexoesGridView.Columns.Item(2).OptionsColumn.AllowEdit = True
                pConexoesGridView.Columns.Item(2).AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center

                pConexoesGridView.Columns.Item(3).Caption = "Senha"
                pConexoesGridView.Columns.Item(3).Width = 80
                pConexoesGridView.Columns.Item(3).OptionsColumn.AllowEdit = True
                pConexoesGridView.Columns.Item(3).AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center

                pConexoesGridView.Columns.Item(4).Caption = "Usuário"
                pConexoesGridView.Columns.Item(4).Width = 100
                pConexoesGridView.Columns.Item(4).OptionsColumn.AllowEdit = True
                pConexoesGridView.Columns.Item(4).AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center

                pConexoesGridView.Columns.Item(5).Caption = "Base"
                pConexoesGridView.Columns.Item(5).Width = 120
                pConexoesGridView.Columns.Item(5).OptionsColumn.AllowEdit = True
                pConexoesGridView.Columns.Item(5).AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center

                pConexoesGridView.Columns.Item(6).Caption = "Tarefa"
                pConexoesGridView.Columns.Item(6).Width = 80
                pConexoesGridView.Columns.Item(6).OptionsColumn.AllowEdit = True
                pConexoesGridView.Columns.Item(6).AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center

                pConexoesGridView.Columns.Item(7).Caption = "Descrição"
                pConexoesGridView.Columns.Item(7).Width = 350
                pConexoesGridView.Columns.Item(7).OptionsColumn.AllowEdit = True
                pConexoesGridView.Columns.Item(7).AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center

            End If

            'TERCEIRO GRID - UTILIZA O DATASET PARA POPULAR OS CAMPOS DO GRID DO AGENTE

            'SETA O TÍTULO
            pAcoesGridView.ViewCaption = "Ações"

            'INDICA QUE AS COLUNAS SERÃO CRIADAS EM TEMPO DE EXECUÇÃO
            pAcoesGridView.PopulateColumns(objDataSet.Tables("Acoes"))

            'DEIXA AS INFORMAÇÕES APENAS DE LEITURA
            pAcoesGridView.OptionsBehavior.Editable = False
            pAcoesGridView.OptionsBehavior.EditorShowMode = DevExpress.Utils.EditorShowMode.MouseUp

            'REMOVE OPÇÕES 
            pAcoesGridView.OptionsCustomization.AllowQuickHideColumns = False
            pAcoesGridView.OptionsCustomization.AllowColumnResizing = False
            pAcoesGridView.OptionsCustomization.AllowColumnMoving = False
            pAcoesGridView.OptionsCustomization.AllowGroup = False
            pAcoesGridView.OptionsCustomization.AllowFilter = False

            'NÃO APRESENTA AGRUPAMENTO
            pAcoesGridView.OptionsView.ShowGroupPanel = False

            'LINHAS
            pAcoesGridView.OptionsView.ColumnAutoWidth = False

            'NÃO DEIXA FAZER MULTISELEÇÃO e NÃO DESTACA QUANDO CLICA FORA DO GRID E REMOVE O FOCO
            pAcoesGridView.OptionsSelection.MultiSelect = False
            pAcoesGridView.OptionsSelection.EnableAppearanceFocusedCell = False
            pAcoesGridView.OptionsSelection.EnableAppearanceFocusedRow = True

            pAcoesGridView.ScrollStyle = ScrollStyleFlags.LiveHorzScroll

            pAcoesGridView.ColumnPanelRowHeight = 20

            'SELECÃO DE LINHA
            pAcoesGridView.Appearance.SelectedRow.Options.UseBackColor = True
            pAcoesGridView.Appearance.FocusedRow.BackColor = System.Drawing.Color.FromArgb(255, 255, 255)
            pAcoesGridView.Appearance.SelectedRow.BackColor = System.Drawing.Color.FromArgb(255, 255, 255)

            'MANTÉM O TITULO DO GRID CENTRALIZADO
            pAcoesGridView.Appearance.HeaderPanel.Options.UseTextOptions = True
            pAcoesGridView.Appearance.HeaderPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
            pAcoesGridView.Appearance.HeaderPanel.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap

            'RELAÇÃO
            pGridControl.LevelTree.Nodes(0).Nodes(0).RelationName = "Acoes"
            ' Second-level node: its relation name must match the Acoes relation, which exists
            ' only when action rows were added.
            pGridControl.LevelTree.Nodes(0).Nodes(0).LevelTemplate = pAcoesGridView

            'MANTÉM O NOME DA COLUNA
            If pAcoesGridView.Columns.Count > 0 Then

                ' The four key columns only serve the join with Conexoes and are hidden, leaving
                ' action, date and time visible.
                pAcoesGridView.Columns.Item(0).Visible = False
                pAcoesGridView.Columns.Item(1).Visible = False
                pAcoesGridView.Columns.Item(2).Visible = False
                pAcoesGridView.Columns.Item(3).Visible = False

                pAcoesGridView.Columns.Item(4).Caption = "Ação"
                pAcoesGridView.Columns.Item(4).Width = 800
                pAcoesGridView.Columns.Item(4).OptionsColumn.AllowEdit = True

                pAcoesGridView.Columns.Item(5).Caption = "Data"
                pAcoesGridView.Columns.Item(5).Width = 80
                pAcoesGridView.Columns.Item(5).OptionsColumn.AllowEdit = True
                pAcoesGridView.Columns.Item(5).AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center

                pAcoesGridView.Columns.Item(6).Caption = "Hora"
                pAcoesGridView.Columns.Item(6).Width = 80
                pAcoesGridView.Columns.Item(6).OptionsColumn.AllowEdit = True
                pAcoesGridView.Columns.Item(6).AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center

            End If

            'QUARTO GRID - UTILIZA O DATASET PARA POPULAR OS CAMPOS DO GRID DO AGENTE

            'SETA O TÍTULO
            pDetalhesGridView.ViewCaption = "Detalhes"

            'INDICA QUE AS COLUNAS SERÃO CRIADAS EM TEMPO DE EXECUÇÃO
            pDetalhesGridView.PopulateColumns(objDataSet.Tables("Detalhes"))

            'DEIXA AS INFORMAÇÕES APENAS DE LEITURA
            pDetalhesGridView.OptionsBehavior.Editable = False
            pDetalhesGridView.OptionsBehavior.EditorShowMode = DevExpress.Utils.EditorShowMode.MouseUp

            'REMOVE OPÇÕES 
            pDetalhesGridView.OptionsCustomization.AllowQuickHideColumns = False
            pDetalhesGridView.OptionsCustomization.AllowColumnResizing = False
            pDetalhesGridView.OptionsCustomization.AllowColumnMoving = False
            pDetalhesGridView.OptionsCustomization.AllowGroup = False
            pDetalhesGridView.OptionsCustomization.AllowFilter = False

            'NÃO APRESENTA AGRUPAMENTO
            pDetalhesGridView.OptionsView.ShowGroupPanel = False

            'LINHAS
            pDetalhesGridView.OptionsView.ColumnAutoWidth = False

            'NÃO DEIXA FAZER MULTISELEÇÃO e NÃO DESTACA QUANDO CLICA FORA DO GRID E REMOVE O FOCO
            pDetalhesGridView.OptionsSelection.MultiSelect = False
            pDetalhesGridView.OptionsSelection.EnableAppearanceFocusedCell = False
            pDetalhesGridView.OptionsSelection.EnableAppearanceFocusedRow = True

            pDetalhesGridView.ScrollStyle = ScrollStyleFlags.LiveHorzScroll

            pDetalhesGridView.ColumnPanelRowHeight = 20

            'SELECÃO DE LINHA
            pDetalhesGridView.Appearance.SelectedRow.Options.UseBackColor = True
            pDetalhesGridView.Appearance.FocusedRow.BackColor = System.Drawing.Color.FromArgb(255, 255, 255)
            pDetalhesGridView.Appearance.SelectedRow.BackColor = System.Drawing.Color.FromArgb(255, 255, 255)

            'MANTÉM O TITULO DO GRID CENTRALIZADO
            pDetalhesGridView.Appearance.HeaderPanel.Options.UseTextOptions = True
            pDetalhesGridView.Appearance.HeaderPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
            pDetalhesGridView.Appearance.HeaderPanel.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap

            'RELAÇÃO
            pGridControl.LevelTree.Nodes(0).Nodes(0).Nodes(0).RelationName = "Detalhes"
            ' Third-level node for the Detalhes relation, with the details view as its pattern.
            pGridControl.LevelTree.Nodes(0).Nodes(0).Nodes(0).LevelTemplate = pDetalhesGridView

            'MANTÉM O NOME DA COLUNA
            If pDetalhesGridView.Columns.Count > 0 Then

                ' The five key columns, acao included, only tie details to their action and are
                ' hidden.
                pDetalhesGridView.Columns.Item(0).Visible = False
                pDetalhesGridView.Columns.Item(1).Visible = False
                pDetalhesGridView.Columns.Item(2).Visible = False
                pDetalhesGridView.Columns.Item(3).Visible = False
                pDetalhesGridView.Columns.Item(4).Visible = False

                pDetalhesGridView.Columns.Item(5).Caption = "Usuário"
                pDetalhesGridView.Columns.Item(5).Width = 120
                pDetalhesGridView.Columns.Item(5).OptionsColumn.AllowEdit = True
                pDetalhesGridView.Columns.Item(5).AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center

                pDetalhesGridView.Columns.Item(6).Caption = "Observação"
                pDetalhesGridView.Columns.Item(6).Width = 800
                pDetalhesGridView.Columns.Item(6).OptionsColumn.AllowEdit = True

            End If

            ' Disposing a DataSet or DataTable does not clear its rows or relations, so the grid
            ' bound to the Agente table keeps showing its data.
            objDataSet.Dispose()
            conexoes.Dispose()
            acoes.Dispose()
            detalhes.Dispose()

        Catch ex As Exception
            Throw New Exception(ex.Message)

        End Try

    End Sub

    ''' <summary>
    ''' For each system listed in the connection's schedule, downloads two file listings whose URLs
    ''' come from two application settings, picks the newest package for that system, downloads it
    ''' into a Spool folder beside the executable if it is not there yet, ends the programs that use
    ''' it, extracts it into the installation folder and runs the program's silent update. Systems
    ''' are handled one after another, each waiting for its extraction and update to finish.
    ''' </summary>
    Public Sub Atualizacao(ByVal pConexao As ConfiguracoesConexaoInfo) Implements IAgente.Atualizacao

        Try

            'Carrega todas ativações que a pasta instalacao.... não execute, então, pesquise todas as instalações de acordo com o que está sendo solicitado

            If Not pConexao.InfoAtualizacao.ListInfoSistema Is Nothing Then

                ' ListInfoSistema is Nothing when the schedule entry listed no systems, and an
                ' empty list likewise does nothing.
                If pConexao.InfoAtualizacao.ListInfoSistema.Count > 0 Then

                    For intSistemas As Integer = 0 To pConexao.InfoAtualizacao.ListInfoSistema.Count - 1

                        Dim strNomeArquivo As String = String.Empty
                        ' Both listings are fetched again for every system in the loop.
                        Dim strUrlDownload As String = ConfigurationManager.AppSettings("UrlDownloads")
                        Dim lstInfo As List(Of String) = New List(Of String)

                        ' WebRequest.Create returns the base type; the assignment to
                        ' HttpWebRequest relies on an implicit conversion, which needs an http or
                        ' https URL in the setting.
                        Dim objRequest As HttpWebRequest = WebRequest.Create(strUrlDownload)
                        Dim requestStream As Stream

                        objRequest.Method = "GET"

                        ' Using disposes the response and its stream even when reading fails.
                        Using objHttpResponse As HttpWebResponse = objRequest.GetResponse()

                            requestStream = objHttpResponse.GetResponseStream()

                            Using reader As StreamReader = New StreamReader(requestStream)

                                ' The split below uses both CR and LF as separators with
                                ' RemoveEmptyEntries, so CRLF-separated text becomes one entry per
                                ' non-empty line.
                                Dim output As String = reader.ReadToEnd

                                'Carrega o arquivo nos domínios
                                lstInfo = output.Split(Environment.NewLine.ToCharArray(), StringSplitOptions.RemoveEmptyEntries).ToList

                            End Using

                        End Using

                        Dim lstInfoWeb As List(Of String) = New List(Of String)

                        ' strUrlDownload now holds the second listing's base, which is why each
                        ' pick below also resets the base URL that its file name belongs to.
                        strUrlDownload = ConfigurationManager.AppSettings("UrlDownloadsBuddyWeb")

                        objRequest = WebRequest.Create(strUrlDownload)
                        objRequest.Method = "GET"

                        Using objHttpResponse As HttpWebResponse = objRequest.GetResponse()

                            requestStream = objHttpResponse.GetResponseStream()

                            Using reader As StreamReader = New StreamReader(requestStream)

                                Dim output As String = reader.ReadToEnd

                                'Carrega o arquivo nos domínios
                                lstInfoWeb = output.Split(Environment.NewLine.ToCharArray(), StringSplitOptions.RemoveEmptyEntries).ToList

                            End Using

                        End Using

                        If lstInfo.Count > 0 Then

                            ' Starts at DateTime.MinValue so that any dated line for this system
                            ' can win.
                            Dim dteDataUltima As DateTime = DateTime.MinValue

                            For a As Integer = 0 To lstInfo.Count - 1

                                'A INFORMAÇÃO ESTÁ VINDO ROPRIA DA TRANSFERÊNCIA
                                Dim strArquivo As String = RetornaSistema(lstInfo(a))

                                ' Lines that RetornaSistema cannot map come back empty and are
                                ' skipped; the mapped name must then equal the configured system
                                ' name exactly, case, spaces and accents included.
                                If Not String.IsNullOrEmpty(strArquivo) Then

                                    If strArquivo = pConexao.InfoAtualizacao.ListInfoSistema(intSistemas).Sistema Then

                                        Dim dteDataHora As DateTime = RetornaDataHora(lstInfo(a))

                                        ' In the first listing a line wins when its date is not
                                        ' older than the best so far and is strictly before now,
                                        ' so packages dated in the future are ignored and among
                                        ' equal dates the later line wins.
                                        If dteDataUltima <= dteDataHora And dteDataHora < DateTime.Now Then
                                            dteDataUltima = dteDataHora
                                            strNomeArquivo = RetornaNomeArquivo(lstInfo(a))
                                            strUrlDownload = ConfigurationManager.AppSettings("UrlDownloads")
                                        End If

                                    End If

                                End If

                            Next

                        End If

                        ' The second listing keeps its own maximum starting from MinValue, so any
                        ' matching line here replaces the first listing's pick, whatever its date.
                        If lstInfoWeb.Count > 0 Then

                            Dim dteDataUltima As DateTime = DateTime.MinValue

                            For a As Integer = 0 To lstInfoWeb.Count - 1

                                'A INFORMAÇÃO ESTÁ VINDO ROPRIA DA TRANSFERÊNCIA
                                Dim strArquivo As String = RetornaSistema(lstInfoWeb(a))

                                If Not String.IsNullOrEmpty(strArquivo) Then

                                    If strArquivo = pConexao.InfoAtualizacao.ListInfoSistema(intSistemas).Sistema Then

                                        Dim dteDataHora As DateTime = RetornaDataHora(lstInfoWeb(a))

                                        ' Here the test is strict and there is no check against
                                        ' now: among equal dates the first line wins, and future
                                        ' dates are accepted.
                                        If dteDataUltima < dteDataHora Then

                                            dteDataUltima = dteDataHora

                                            strNomeArquivo = RetornaNomeArquivo(lstInfoWeb(a))

                                            strUrlDownload = ConfigurationManager.AppSettings("UrlDownloadsBuddyWeb")

                                        End If

                                    End If

                                End If

                            Next

                        End If

                        'Executa o ixsatro-update
                        If Not String.IsNullOrEmpty(strNomeArquivo) Then

                            EscreveLog("Baixando o IxsaTro " & pConexao.InfoAtualizacao.ListInfoSistema(intSistemas).Sistema)

                            ' Packages are cached in the Spool folder beside the executable.
                            Dim dirSpool As DirectoryInfo = New DirectoryInfo(Application.StartupPath & "\Spool")

                            If Not dirSpool.Exists Then
                                dirSpool.Create()
                            End If

                            'Verifica se o arquivo já existe
                            If Not File.Exists(Application.StartupPath & "\Spool\" & strNomeArquivo) Then

                                ' A file already in Spool under that name is reused without
                                ' downloading it again.
                                EscreveLog("Baixando o executável do site")

                                'Efetua o download do arquivo internet
                                Dim objWebClient As New WebClient()
                                ' The URL is the base setting concatenated with the file name, so
                                ' the base must end with a path separator.
                                objWebClient.DownloadFile(strUrlDownload & strNomeArquivo, Application.StartupPath & "\Spool\" & strNomeArquivo)

                            End If

                            'Descompacta o arquivo
                            If VerificaSeWinRarInstalado() Then

                                ' Programs are ended before extraction because the files of a
                                ' running program are locked and cannot be overwritten.
                                EscreveLog("Encerrando as conexões e dependências")

                                'Encerra as conexões
                                EncerraProcesso(pConexao.InfoAtualizacao.ListInfoSistema(intSistemas).Sistema)

                                EscreveLog("Descompactando")

                                'descompacta
                                Descompactar(pConexao.InfoAtualizacao.PastaInstalacao, Application.StartupPath & "\Spool\" & strNomeArquivo)

                                ' Spaces are removed from the system name before the silent call,
                                ' e.g. Cadastro Geral becomes CadastroGeral, matching the names
                                ' that method tests.
                                EscreveLog("Atualizando")

                                'executa o silencioso
                                ChamaIxsaTroAtualizacaoSilenciosa(pConexao.InfoAtualizacao.ListInfoSistema(intSistemas).Sistema.Replace(" ", String.Empty), pConexao)

                            Else

                                ' Without a registered archiver the downloaded package stays in
                                ' Spool and nothing else happens for this system.
                                EscreveLog("Não foi possível descompactar o arquivo, pois, não existe instalado o WINRAR na máquina")

                            End If

                        End If

                    Next

                End If

            End If

        Catch ex As Exception
            Throw New Exception(ex.Message)

        End Try

    End Sub

    ''' <summary>
    ''' Returns True when a class key with the archiver's name exists under HKEY_CLASSES_ROOT;
    ''' Descompactar then reads the open command stored beneath that key.
    ''' </summary>
    Private Function VerificaSeWinRarInstalado() As Boolean

        Dim bolRetorno As Boolean = False

        Try

            Dim objChaveRegistro As RegistryKey = Registry.ClassesRoot.OpenSubKey("WinRAR")

            If Not objChaveRegistro Is Nothing Then
                bolRetorno = True
            End If

        Catch ex As Exception
            Throw New Exception(ex.Message)

        End Try

        Return bolRetorno

    End Function

    ''' <summary>
    ''' Reads the archiver's executable path from the default value of its open command under
    ''' HKEY_CLASSES_ROOT and runs it hidden to extract strArquivo into strDiretorioExtracao,
    ''' waiting until it exits.
    ''' </summary>
    Private Sub Descompactar(ByVal strDiretorioExtracao As String, ByVal strArquivo As String)

        Try

            Dim objChaveRegistro As RegistryKey
            Dim objValorChaveRegistro As Object
            Dim strExecutavel As String

            objChaveRegistro = Registry.ClassesRoot.OpenSubKey("WinRAR\Shell\Open\Command")
            ' GetValue with an empty name reads the key's default value.
            objValorChaveRegistro = objChaveRegistro.GetValue("")
            strExecutavel = Convert.ToString(objValorChaveRegistro)
            ' Substring(1, Length - 7) drops the first character and the last six, which for a
            ' value of the form "<path>" "%1" leaves just <path>.
            strExecutavel = strExecutavel.Substring(1, strExecutavel.Length - 7)
            objChaveRegistro.Close()

            ' A trailing backslash is added when missing, so the target is treated as a folder.
            If Right(strDiretorioExtracao, 1) <> "\" Then strDiretorioExtracao = strDiretorioExtracao + "\"

            'Os caminhos vão entre aspas, pois podem ter espaços; a barra final da pasta é dobrada para não escapar a aspa
            Dim strParametros As String = " X" & Space(2) & """" & strArquivo & """" & Space(2) & """" & strDiretorioExtracao & "\"" -o+ -inul "
            Dim objProcessInfo As New ProcessStartInfo
            Dim objProcess As New Process

            ' With UseShellExecute off, FileName must be the executable itself, which is why the
            ' path was cut out of the registry command.
            objProcessInfo.UseShellExecute = False
            objProcessInfo.FileName = strExecutavel
            objProcessInfo.Arguments = strParametros
            objProcessInfo.WindowStyle = ProcessWindowStyle.Hidden
            ' GetFullPath turns a relative installation folder into an absolute one for the
            ' working directory.
            objProcessInfo.WorkingDirectory = Path.GetFullPath(strDiretorioExtracao)

            objProcess.StartInfo = objProcessInfo
            objProcess.Start()
            ' WaitForExit blocks until extraction ends, so the silent update that Atualizacao runs
            ' next sees the new files.
            objProcess.WaitForExit()

        Catch ex As Exception
            Throw New Exception(ex.Message)

        End Try

    End Sub

    ''' <summary>
    ''' Maps one listing line to a system display name: the line must start with &lt;a href, the
    ''' text between the first &gt; and the following &lt;/a&gt; is lowercased and searched for the
    ''' fragments below in order, and the first fragment found decides. Anything else gives an empty
    ''' string, and a line with &gt; but no &lt;/a&gt; makes Left receive -1 and throw.
    ''' </summary>
    Private Function RetornaSistema(ByVal pstrString As String) As String

        Dim strSistema As String = String.Empty

        Try

            If Left(pstrString, 7) = "<a href" Then

                'Verifica se há algum ">"
                If pstrString.IndexOf(">") > 0 Then

                    'Recebe o nome do arquivo com extensão
                    Dim strInfoMenorQue As String = pstrString.Substring((pstrString.IndexOf(">") + 1), pstrString.Length - pstrString.IndexOf(">") - 1)
                    strInfoMenorQue = Left(strInfoMenorQue, strInfoMenorQue.IndexOf("</a>"))

                    'Identifica qual é o sistema de acordo com o arquivo
                    If strInfoMenorQue.ToLower.IndexOf("arquivowinupdate") >= 0 Then
                        strSistema = "Arquivo"
                    ElseIf strInfoMenorQue.ToLower.IndexOf("cadastrowinupdate") >= 0 Then
                        strSistema = "Cadastro Geral"
                    ElseIf strInfoMenorQue.ToLower.IndexOf("clubehipicowinupdate") >= 0 Then
                        strSistema = "Clube Hipico"
                    ElseIf strInfoMenorQue.ToLower.IndexOf("contabilwinupdate") >= 0 Then
                        strSistema = "Contábil"
                    ElseIf strInfoMenorQue.ToLower.IndexOf("controllerwinupdate") >= 0 Then
                        strSistema = "Controller"
                    ElseIf strInfoMenorQue.ToLower.IndexOf("cooperativawinupdate") >= 0 Then
                        strSistema = "Cooperativa Hípico"
                    ElseIf strInfoMenorQue.ToLower.IndexOf("custoswinupdate") >= 0 Then
                        strSistema = "Custos"
                    ElseIf strInfoMenorQue.ToLower.IndexOf("declararwinupdate") >= 0 Then
                        strSistema = "Declarar"
                    ElseIf strInfoMenorQue.ToLower.IndexOf("escritawinupdate") >= 0 Then
                        strSistema = "Escrita"
                    ElseIf strInfoMenorQue.ToLower.IndexOf("fluxowinupdate") >= 0 Then
                        strSistema = "Fluxo"
                    ElseIf strInfoMenorQue.ToLower.IndexOf("folhawinupdate") >= 0 Then
                        ' The returned name keeps a trailing space; Atualizacao compares it
                        ' exactly with the configured system name and removes spaces only before
                        ' the silent call.
                        strSistema = "Folha "
                    ElseIf strInfoMenorQue.ToLower.IndexOf("lalurwinupdate") >= 0 Then
                        strSistema = "Lalur"
                    ElseIf strInfoMenorQue.ToLower.IndexOf("buddywebadministrativoupdate") >= 0 Then
                        strSistema = "Administrativo"
                    ElseIf strInfoMenorQue.ToLower.IndexOf("buddywebfrentecaixaupdate") >= 0 Then
                        strSistema = "Frente de Caixa"
                    End If

                End If

            End If

        Catch ex As Exception
            Throw New Exception(ex.Message)

        End Try

        Return strSistema

    End Function

    ''' <summary>
    ''' Finds WinUpdate followed by twelve digits and .Exe anywhere in the line, reads the digits as
    ''' yyyyMMddHHmm and returns that moment; the regex is case-sensitive, so other casing or a name
    ''' without that pattern gives DateTime.MinValue.
    ''' </summary>
    Private Function RetornaDataHora(ByVal pstrString As String) As DateTime

        ' The result is kept as text and converted back to DateTime on return through an implicit
        ' conversion with the current culture; the format has no seconds, so none are lost.
        Dim strDataHora As String = Convert.ToString(DateTime.MinValue)

        Dim pattern As String = "WinUpdate(\d{12})\.Exe"
        Dim objMatch As Match = Regex.Match(pstrString, pattern)

        If objMatch.Success Then
            Dim dateTimeString As String = objMatch.Groups(1).Value
            ' Always true once the pattern matched, since the group captures exactly twelve
            ' digits.
            If dateTimeString.Length = 12 Then
                Dim dteDataHora As DateTime
                ' TryParseExact leaves MinValue in dteDataHora when the digits are not a valid
                ' date, e.g. a month of 13.
                DateTime.TryParseExact(dateTimeString, "yyyyMMddHHmm", Nothing, Globalization.DateTimeStyles.None, dteDataHora)
                strDataHora = Convert.ToString(dteDataHora)
            End If
        End If

        Return strDataHora

    End Function

    ''' <summary>
    ''' Extracts the file name from a listing line. The slice starts after the first &gt;, but its
    ''' length is the position of &lt;/a&gt; minus one counted from the line start, so it can reach
    ''' past the link text; the leftover &lt;/a&gt; is removed and the text is cut at the first
    ''' double space, which must follow the name or Left receives -1 and throws.
    ''' </summary>
    Private Function RetornaNomeArquivo(ByVal pstrString As String) As String

        Dim strNomeArquivo As String = String.Empty

        Try

            If pstrString.IndexOf(">") > 0 Then
                strNomeArquivo = pstrString.Substring((pstrString.IndexOf(">") + 1), pstrString.IndexOf("</a>") - 1).Trim.Replace("</a>", String.Empty)
                strNomeArquivo = Left(strNomeArquivo, strNomeArquivo.IndexOf("  ")).Trim
            End If

        Catch ex As Exception
            Throw New Exception(ex.Message)

        End Try

        Return strNomeArquivo

    End Function

    ''' <summary>
    ''' Ends every running process whose name, lowercased and without spaces, contains one of up to
    ''' four fragments chosen for the system: the system name itself plus companion programs.
    ''' Matching is by substring, so any process whose name merely contains a fragment is also
    ''' ended, and systems without a branch here, such as Arquivo, end no process.
    ''' </summary>
    Private Sub EncerraProcesso(ByVal pstrSistema As String)

        Try

            'Carrega array com os 4 arquivos que serão fechados ANTES da atualização
            Dim arrArquivo(4) As String

            ' The system name is lowercased and stripped of spaces before comparing, so Cadastro
            ' Geral and CadastroGeral both match, while contábil must keep its accent.
            If pstrSistema.ToLower.Replace(" ", String.Empty) = "cadastrogeral" Then
                arrArquivo(0) = pstrSistema.ToLower.Replace(" ", String.Empty)
                arrArquivo(1) = "webservice.ui.windows"
            ElseIf pstrSistema.ToLower.Replace(" ", String.Empty) = "clubehipico" Then
                arrArquivo(0) = pstrSistema.ToLower.Replace(" ", String.Empty)
                arrArquivo(1) = "webservice.ui.windows"
                arrArquivo(2) = "email.ui.windows"
            ElseIf pstrSistema.ToLower.Replace(" ", String.Empty) = "contábil" Then
                arrArquivo(0) = pstrSistema.ToLower.Replace(" ", String.Empty)
                arrArquivo(1) = "webservice.ui.windows"
            ElseIf pstrSistema.ToLower.Replace(" ", String.Empty) = "controller" Then
                arrArquivo(0) = pstrSistema.ToLower.Replace(" ", String.Empty)
                arrArquivo(1) = "webservice.ui.windows"
            ElseIf pstrSistema.ToLower.Replace(" ", String.Empty) = "custos" Then
                arrArquivo(0) = pstrSistema.ToLower.Replace(" ", String.Empty)
                arrArquivo(1) = "webservice.ui.windows"
            ElseIf pstrSistema.ToLower.Replace(" ", String.Empty) = "declarar" Then
                arrArquivo(0) = pstrSistema.ToLower.Replace(" ", String.Empty)
                arrArquivo(1) = "webservice.ui.windows"
            ElseIf pstrSistema.ToLower.Replace(" ", String.Empty) = "escrita" Then
                arrArquivo(0) = pstrSistema.ToLower.Replace(" ", String.Empty)
                arrArquivo(1) = "webservice.ui.windows"
                arrArquivo(2) = "importacao.ui.windows"
                arrArquivo(3) = "declaracao.ui.windows"
            ElseIf pstrSistema.ToLower.Replace(" ", String.Empty) = "fluxo" Then
                arrArquivo(0) = pstrSistema.ToLower.Replace(" ", String.Empty)
                arrArquivo(1) = "webservice.ui.windows"
            ElseIf pstrSistema.ToLower.Replace(" ", String.Empty) = "folha" Then
                arrArquivo(0) = pstrSistema.ToLower.Replace(" ", String.Empty)
                arrArquivo(1) = "webservice.ui.windows"
            ElseIf pstrSistema.ToLower.Replace(" ", String.Empty) = "lalur" Then
                arrArquivo(0) = pstrSistema.ToLower.Replace(" ", String.Empty)
                arrArquivo(1) = "webservice.ui.windows"
            End If

            ' The array was declared with upper bound 4, so Count is always 5 and the process loop
            ' always runs; unused slots stay Nothing and are skipped by the IsNullOrEmpty tests.
            If arrArquivo.Count > 0 Then

                Dim arProcess() As Process = Process.GetProcesses

                ' Each process is tested against all four slots independently; only
                ' InvalidOperationException is absorbed per process, while other errors, such as
                ' access denied on Kill, leave the loop through the outer Catch.
                For Each itprocess As Process In arProcess

                    'Um processo que termina enquanto a lista é lida não tem mais nome a ler, então é pulado
                    Try

                    'Verifica se o aplicativo é o que importa
                    If Not String.IsNullOrEmpty(arrArquivo(0)) Then
                        ' ProcessName carries no .exe extension, so the fragments are compared
                        ' with the bare process name.
                        If itprocess.ProcessName.ToLower.Replace(" ", String.Empty).IndexOf(arrArquivo(0)) >= 0 Then
                            itprocess.Kill()
                        End If
                    End If

                    If Not String.IsNullOrEmpty(arrArquivo(1)) Then
                        If itprocess.ProcessName.ToLower.Replace(" ", String.Empty).IndexOf(arrArquivo(1)) >= 0 Then
                            itprocess.Kill()
                        End If
                    End If

                    If Not String.IsNullOrEmpty(arrArquivo(2)) Then
                        If itprocess.ProcessName.ToLower.Replace(" ", String.Empty).IndexOf(arrArquivo(2)) >= 0 Then
                            itprocess.Kill()
                        End If
                    End If

                    If Not String.IsNullOrEmpty(arrArquivo(3)) Then
                        If itprocess.ProcessName.ToLower.Replace(" ", String.Empty).IndexOf(arrArquivo(3)) >= 0 Then
                            itprocess.Kill()
                        End If
                    End If

                    Catch ex As InvalidOperationException
                    End Try

                Next

            End If

        Catch ex As Exception
            Throw New Exception(ex.Message)

        End Try

    End Sub

    ''' <summary>
    ''' Maps the space-free system name, compared case-insensitively, to its executable inside the
    ''' installation folder, writes the connection fields to config_agente.txt in that folder, runs
    ''' the executable with silent-mode switches and waits for it, then deletes the file. An unknown
    ''' name leaves the path empty, so only the not-found log line is written.
    ''' </summary>
    Private Sub ChamaIxsaTroAtualizacaoSilenciosa(ByVal pstrSistema As String, ByVal pConexao As ConfiguracoesConexaoInfo)

        Try

            'Caminho do executável
            Dim strExecutavel As String = String.Empty

            If pstrSistema.ToLower = "Arquivo".ToLower Then
                ' Each path ends with a space that separates it from the switches appended later;
                ' RTrim removes it for the existence check.
                strExecutavel = pConexao.InfoAtualizacao.PastaInstalacao & "\" & pstrSistema & "\arquivo.exe "
            ElseIf pstrSistema.ToLower = "CadastroGeral".ToLower Then
                strExecutavel = pConexao.InfoAtualizacao.PastaInstalacao & "\" & pstrSistema & "\cadastrogeral.exe "
            ElseIf pstrSistema.ToLower = "ClubeHipico".ToLower Then
                strExecutavel = pConexao.InfoAtualizacao.PastaInstalacao & "\" & pstrSistema & "\clubehipico.exe "
            ElseIf pstrSistema.ToLower = "Contábil".ToLower Then
                ' The Contábil folder is addressed without the accent, and Escrita and Folha use
                ' fixed folder names instead of the system name.
                strExecutavel = pConexao.InfoAtualizacao.PastaInstalacao & "\" & pstrSistema.Replace("á", "a") & "\contabil.exe "
            ElseIf pstrSistema.ToLower = "Controller".ToLower Then
                strExecutavel = pConexao.InfoAtualizacao.PastaInstalacao & "\" & pstrSistema & "\controller.exe "
            ElseIf pstrSistema.ToLower = "Custos".ToLower Then
                strExecutavel = pConexao.InfoAtualizacao.PastaInstalacao & "\" & pstrSistema & "\custos.exe "
            ElseIf pstrSistema.ToLower = "Declarar".ToLower Then
                strExecutavel = pConexao.InfoAtualizacao.PastaInstalacao & "\" & pstrSistema & "\declarar.exe "
            ElseIf pstrSistema.ToLower = "Escrita".ToLower Then
                strExecutavel = pConexao.InfoAtualizacao.PastaInstalacao & "\EscritaFiscal\escritafiscal.exe "
            ElseIf pstrSistema.ToLower = "Fluxo".ToLower Then
                strExecutavel = pConexao.InfoAtualizacao.PastaInstalacao & "\" & pstrSistema & "\fluxo.exe "
            ElseIf pstrSistema.ToLower = "Folha".ToLower Then
                strExecutavel = pConexao.InfoAtualizacao.PastaInstalacao & "\FolhaPagamento\folhapagamento.exe "
            ElseIf pstrSistema.ToLower = "Lalur".ToLower Then
                strExecutavel = pConexao.InfoAtualizacao.PastaInstalacao & "\" & pstrSistema & "\lalur.exe "
            End If

            'Executa o ixsatro-update
            If File.Exists(RTrim(strExecutavel)) Then

                ' The writer below opens in append mode, so an old file is deleted first to keep
                ' only this connection's values.
                If File.Exists(pConexao.InfoAtualizacao.PastaInstalacao & "\config_agente.txt") Then File.Delete(pConexao.InfoAtualizacao.PastaInstalacao & "\config_agente.txt")

                ' Pipe-delimited key=value fields with no escaping, e.g.
                ' |server=S|porta=P|usuario=U|senha=W|bancodados=B.
                Dim strTexto As String = "|server=" & pConexao.Servidor & "|porta=" & pConexao.Porta & "|usuario=" & pConexao.Usuario & "|senha=" & pConexao.Senha & "|bancodados=" & pConexao.BancoDeDados
                Dim objStreamWriter As New StreamWriter(pConexao.InfoAtualizacao.PastaInstalacao & "\config_agente.txt", True, Encoding.GetEncoding("latin1"))

                objStreamWriter.Write(strTexto)
                objStreamWriter.Close()
                objStreamWriter.Dispose()

                Dim strParametros As String = String.Empty

                ' Switches are concatenated without spaces, e.g. /silenciosa/nobkp/geralog
                ' followed by a space when all three apply.
                strParametros = "/silenciosa"

                'Verifica os parâmetros recebidos pela inicialização do VB
                Dim strInfoExecutavel As String = Environment.CommandLine

                ' nobkp and novacuum are passed on when they appear anywhere in the agent's own
                ' command line, matched as case-sensitive substrings.
                If strInfoExecutavel.Contains("nobkp") Then
                    strParametros = strParametros & "/nobkp"
                End If

                If strInfoExecutavel.Contains("novacuum") Then
                    strParametros = strParametros & "/novacuum"
                End If

                'Verifica se gera log precisa ser visto

                If SistemaAgenteInfo.GeraLog Then
                    strParametros = strParametros & "/geralog "
                End If

                'chama o executável ixsatro com os parâmetros
                Shell(strExecutavel & strParametros, AppWinStyle.NormalFocus, True)

                ' The Shell call above waits for the program to exit, so the file holding the
                ' connection password is removed only after the update has finished.
                If File.Exists(pConexao.InfoAtualizacao.PastaInstalacao & "\config_agente.txt") Then File.Delete(pConexao.InfoAtualizacao.PastaInstalacao & "\config_agente.txt")

            Else
                ' The logged path still carries its trailing space, and is empty for an unmatched
                ' system.
                EscreveLog("Executável não encontrado [" & strExecutavel & "]")
            End If

        Catch ex As Exception
            Throw New Exception(ex.Message)

        End Try

    End Sub

    ''' <summary>
    ''' Starts the import helper from the Aplicativos folder with pipe-delimited arguments: an
    ''' import-type code, the connection fields, automatic mode and the folder to read, plus logging
    ''' flags when GeraLog is set. Shell is called with Wait False, so this returns as soon as the
    ''' helper starts; a missing helper is skipped without any log line.
    ''' </summary>
    Private Sub ChamaBuddyWebImportacaoAutomatica(ByVal pImportacao As EnuImportacao, ByVal pstrPasta As String, ByVal pConexao As ConfiguracoesConexaoInfo)

        Try

            Dim strParametros As String = String.Empty

            ' The codes sent are fixed here rather than taken from the enum values, so NFSe, which
            ' is 4 in the enum, is sent as 5.
            If pImportacao = EnuImportacao.NFeNFCe Then
                strParametros = strParametros & "|tipoimportacao=1 "
            ElseIf pImportacao = EnuImportacao.SPED Then
                strParametros = strParametros & "|tipoimportacao=2 "
            ElseIf pImportacao = EnuImportacao.SATCFe Then
                strParametros = strParametros & "|tipoimportacao=3 "
            ElseIf pImportacao = EnuImportacao.NFSe Then
                strParametros = strParametros & "|tipoimportacao=5 "
            End If

            ' Values are joined without quoting or escaping, and pstrPasta is appended last.
            strParametros = strParametros & "|server=" & pConexao.Servidor & "|porta=" & pConexao.Porta & "|usuario=" & pConexao.Usuario & "|senha=" & pConexao.Senha & "|bancodados=" & pConexao.BancoDeDados & " "
            strParametros = strParametros & "|automatica=true|arquivo=" & pstrPasta

            If SistemaAgenteInfo.GeraLog Then
                strParametros = strParametros & "|geralog=true|agentelog=true"
            End If

            If File.Exists(Application.StartupPath & "\Aplicativos\Importacao.UI.Windows.exe") Then
                Shell(Application.StartupPath & "\Aplicativos\Importacao.UI.Windows.exe " & strParametros, AppWinStyle.MinimizedFocus, False)
            End If

        Catch ex As Exception
            Throw New Exception(ex.Message)

        End Try

    End Sub

    ''' <summary>
    ''' Chooses the import type from pImportacao.Projeto, compared exactly and case-sensitively; any
    ''' other value does nothing. The closing log line is written right after the helper is
    ''' launched, not after the import completes, because the launcher does not wait.
    ''' </summary>
    Public Sub Importacao(ByVal pConexao As ConfiguracoesConexaoInfo, ByVal pImportacao As ConfiguracoesImportacaoProjetoInfo) Implements IAgente.Importacao

        Try

            'AO INVÉS DE TRANFERIR OS ARQUIVOS, APENAS INICIA O BUDDYWEB E DEIXA ELE REALIZAR A "TRANSFERENCIA"

            'Chama o buddyweb com o parametro automático

            If pImportacao.Projeto = "NFe" Then

                EscreveLog("Iniciando importação automática da NF-e/NFC-e")

                'Inicia a importação automática
                ChamaBuddyWebImportacaoAutomatica(EnuImportacao.NFeNFCe, pImportacao.PastaLeitura, pConexao)

                EscreveLog("Finalizando importação automática da NF-e/NFC-e")

            ElseIf pImportacao.Projeto = "CFe" Then

                EscreveLog("Iniciando importação automática da SAT/CF-e")

                'Inicia a importação automática
                ChamaBuddyWebImportacaoAutomatica(EnuImportacao.SATCFe, pImportacao.PastaLeitura, pConexao)

                EscreveLog("Finalizando importação automática da SAT/CF-e")

            ElseIf pImportacao.Projeto = "NFSe" Then

                EscreveLog("Iniciando importação automática da NFS-e")

                'Inicia a importação automática
                ChamaBuddyWebImportacaoAutomatica(EnuImportacao.NFSe, pImportacao.PastaLeitura, pConexao)

                EscreveLog("Finalizando importação automática da NFS-e")

            ElseIf pImportacao.Projeto = "SPED" Then

                EscreveLog("Iniciando importação automática do SPED")

                'Inicia a importação automática
                ChamaBuddyWebImportacaoAutomatica(EnuImportacao.SPED, pImportacao.PastaLeitura, pConexao)

                EscreveLog("Finalizando importação automática do SPED")

            End If

        Catch ex As Exception
            Throw New Exception(ex.Message)

        End Try

    End Sub

    ''' <summary>
    ''' Builds the argument string for the declaration helper: type code, connection fields, system
    ''' user, competence, company registration and the flag taken from
    ''' SistemaAgenteInfo.UsuarioBririLix, which is always sent as true or false. Like the import
    ''' launcher it does not wait for the helper and does nothing when the executable is missing.
    ''' </summary>
    Private Sub ChamaBuddyWebDeclaracaoAutomatica(ByVal pDeclaracao As EnuDeclaracao, ByVal pstrUsuario As String, ByVal pstrInscricaoEmpresa As String, ByVal pstrCompetencia As String, ByVal pConexao As ConfiguracoesConexaoInfo)

        Try

            Dim strParametros As String = String.Empty

            ' EFDReinf, the enum's only member, is sent as code 1.
            If pDeclaracao = EnuDeclaracao.EFDReinf Then
                strParametros = strParametros & "|tipoimportacao=1 "
            End If

            strParametros = strParametros & "|server=" & pConexao.Servidor & "|porta=" & pConexao.Porta & "|usuario=" & pConexao.Usuario & "|senha=" & pConexao.Senha & "|bancodados=" & pConexao.BancoDeDados & " "
            strParametros = strParametros & "|usuariosistema=" & pstrUsuario & "|competencia=" & pstrCompetencia
            strParametros = strParametros & "|automatica=true|inscricao=" & pstrInscricaoEmpresa

            If SistemaAgenteInfo.UsuarioBririLix Then
                strParametros = strParametros & "|usuariobririlix=true"
            Else
                strParametros = strParametros & "|usuariobririlix=false"
            End If

            If SistemaAgenteInfo.GeraLog Then
                strParametros = strParametros & "|geralog=true|agentelog=true"
            End If

            If File.Exists(Application.StartupPath & "\Aplicativos\Declaracao.UI.Windows.exe") Then
                Shell(Application.StartupPath & "\Aplicativos\Declaracao.UI.Windows.exe " & strParametros, AppWinStyle.MinimizedFocus, False)
            End If

        Catch ex As Exception
            Throw New Exception(ex.Message)

        End Try

    End Sub

    ''' <summary>
    ''' Projeto is compared exactly; for REINF it logs, launches the declaration helper for the
    ''' given company and competence, and logs again right after the launch, since the helper is not
    ''' awaited.
    ''' </summary>
    Public Sub Declaracao(ByVal pConexao As ConfiguracoesConexaoInfo, ByVal pDeclaracao As ConfiguracoesDeclaracaoProjetoInfo) Implements IAgente.Declaracao

        Try

            'Chama o buddyweb com o parametro automático

            If pDeclaracao.Projeto = "REINF" Then

                EscreveLog("Iniciando a transmissão do EFD Reinf para a empresa [" & pDeclaracao.Empresa & "] e competência [" & pDeclaracao.Competencia & "]")

                'Inicia a importação automática
                ChamaBuddyWebDeclaracaoAutomatica(EnuDeclaracao.EFDReinf, pDeclaracao.Usuario, pDeclaracao.Empresa, pDeclaracao.Competencia, pConexao)

                EscreveLog("Finalizando a transmissão do EFD Reinf para a empresa [" & pDeclaracao.Empresa & "] e competência [" & pDeclaracao.Competencia & "]")

            ElseIf pDeclaracao.Projeto = "SPEDFiscal" Then

                EscreveLog("Iniciando a geração do SPED EFD Fiscal da empresa [" & pDeclaracao.Empresa & "] e competência [" & pDeclaracao.Competencia & "]")

                EscreveLog("Finalizando a geração do SPED EFD Fiscal da empresa [" & pDeclaracao.Empresa & "] e competência [" & pDeclaracao.Competencia & "]")

            ElseIf pDeclaracao.Projeto = "SPEDContribuicoes" Then

                EscreveLog("Iniciando a geração do SPED EFD Contribuições da empresa [" & pDeclaracao.Empresa & "] e competência [" & pDeclaracao.Competencia & "]")

                EscreveLog("Finalizando a geração do SPED EFD Contribuições da empresa [" & pDeclaracao.Empresa & "] e competência [" & pDeclaracao.Competencia & "]")

            End If

        Catch ex As Exception
            Throw New Exception(ex.Message)

        End Try

    End Sub

    ''' <summary>
    ''' Deletes every .exe directly in the startup folder except the one whose name equals the
    ''' exact, case-sensitive name in the comparison; subfolders such as Spool and Aplicativos are
    ''' not searched. A file that cannot be deleted, for example one still running, throws and stops
    ''' the loop, leaving later files in place.
    ''' </summary>
    Public Sub ApagaExecutaveis() Implements IAgente.ApagaExecutaveis

        Try

            'Apaga todos os arquivos executável
            Dim colFiles As ObjectModel.ReadOnlyCollection(Of String)

            'Retorna todos os arquivos exe existentes
            colFiles = My.Computer.FileSystem.GetFiles(Application.StartupPath, FileIO.SearchOption.SearchTopLevelOnly, "*.exe")

            For Each strArquivo As String In colFiles

                'Apaga qualquer outro executável deferente do Agente em Background
                If My.Computer.FileSystem.GetName(strArquivo) <> "Agente.UI.Windows.exe" Then
                    File.Delete(strArquivo)
                End If

            Next

        Catch ex As Exception
            Throw New Exception(ex.Message)

        End Try

    End Sub

    ''' <summary>
    ''' Returns True when pstrData is today and pstrHora, cut to HH:mm, equals the current minute or
    ''' the previous one; empty inputs return False. The one-minute tolerance lets a check landing
    ''' just after the minute still fire, so a caller polling in both minutes can see the same task
    ''' as due twice.
    ''' </summary>
    Public Function VerificaSeChegouAHora(ByVal pstrData As String, ByVal pstrHora As String) As Boolean Implements IAgente.VerificaSeChegouAHora

        Dim bolRetorno As Boolean = False

        Try

            If Not String.IsNullOrEmpty(pstrData) And Not String.IsNullOrEmpty(pstrHora) Then

                ' pstrData is parsed with the current culture and compared with today's midnight;
                ' the Data strings built by MontaConfiguracao carry no time, so equality holds on
                ' the right day.
                If Convert.ToDateTime(pstrData) = DateTime.Now.Date Then

                    ' Built without zero padding, so at 9:05 this is 9:5; it can equal the padded
                    ' stored time only when hour and minute both have two digits, a case the next
                    ' comparison already covers.
                    Dim strHoraAtual As String = Convert.ToString(DateTime.Now.Hour) & ":" & Convert.ToString(DateTime.Now.Minute)
                    Dim strHoraCadastrada As String = pstrHora
                    Dim strHoraAtualCadastro As String = DateTime.Now.ToString("HH:mm:ss")
                    Dim strHoraAtualMenosUmMinuto As String = DateTime.Now.AddMinutes(-1).ToString("HH:mm:ss")

                    ' HH:mm:ss text is cut to HH:mm, e.g. 14:30:00 becomes 14:30; other lengths
                    ' are compared as given.
                    If strHoraCadastrada.Length = 8 Then
                        strHoraCadastrada = strHoraCadastrada.Substring(0, 5)
                    End If

                    If strHoraAtualCadastro.Length = 8 Then
                        strHoraAtualCadastro = strHoraAtualCadastro.Substring(0, 5)
                    End If

                    If strHoraAtualMenosUmMinuto.Length = 8 Then
                        strHoraAtualMenosUmMinuto = strHoraAtualMenosUmMinuto.Substring(0, 5)
                    End If

                    ' With Hora 14:30:00: at 14:30:xx the second test matches, at 14:31:xx the
                    ' third, and from 14:32 on the result is False.
                    If strHoraCadastrada = strHoraAtual Then
                        bolRetorno = True
                    ElseIf strHoraAtualCadastro = strHoraCadastrada Then
                        bolRetorno = True
                    ElseIf strHoraAtualMenosUmMinuto = strHoraCadastrada Then
                        'A data não é inferior o agente foi começou a importação por ter chegado no minuto anterior
                        bolRetorno = True
                    End If

                End If

            End If

        Catch ex As Exception
            Throw New Exception(ex.Message)

        End Try

        Return bolRetorno

    End Function

    ''' <summary>
    ''' Left-pads pstrString to exactly pintQuantidade characters by prefixing pintQuantidade copies
    ''' of the fill text and keeping the rightmost characters. E.g. ("3", 2, "0") gives 003 and then
    ''' 03; a longer value is cut from the left, so ("123", 2, "0") gives 23. Zero gives an empty
    ''' string, and a negative count makes Right throw.
    ''' </summary>
    Public Function CompletaString(ByVal pstrString As String, ByVal pintQuantidade As Int16, ByVal pstrTextoCompletar As String) As String Implements IAgente.CompletaString

        Dim strRetorno As String = String.Empty

        Try

            If pintQuantidade > 0 Then
                For i As Integer = 0 To pintQuantidade - 1
                    strRetorno = strRetorno & pstrTextoCompletar
                Next
            End If

            strRetorno = strRetorno & pstrString
            strRetorno = Right(strRetorno, pintQuantidade)

        Catch ex As Exception
            Throw New Exception(ex.Message)

        End Try

        Return strRetorno

    End Function

    ''' <summary>
    ''' Formats a grid value: Cnpj strips dots, dashes and slashes and re-masks values of 8, 11 or
    ''' 14 digits; TempoBusca turns milliseconds into Portuguese text in seconds, minutes or hours.
    ''' Other lengths return the stripped text, and any other mask type returns an empty string.
    ''' </summary>
    Public Function ToMask(ByVal penuTipo As EnuMascaraGrid, ByVal pobjConteudo As Object) As String Implements IAgente.ToMask

        Dim strRetorno As String = String.Empty

        Try

            If penuTipo = EnuMascaraGrid.Cnpj Then
                'RETIRA CARACTERES INVÁLIDOS
                strRetorno = pobjConteudo.ToString.Replace(".", String.Empty).Replace("-", String.Empty).Replace("/", String.Empty)
                'CASO O LENGTH SEJA UM CPF/CNPJ APLICA A MÁSCARA
                If strRetorno.Length = 8 Then
                    ' Each Insert shifts later positions by one, which the indexes account for:
                    ' 12345678 becomes 12.345.678.
                    strRetorno = strRetorno.Insert(2, ".").Insert(6, ".")
                ElseIf strRetorno.Length = 11 Then
                    ' 12345678901 becomes 123.456.789-01.
                    strRetorno = strRetorno.Insert(3, ".").Insert(7, ".").Insert(11, "-")
                ElseIf strRetorno.Length = 14 Then
                    ' 12345678000100 becomes 12.345.678/0001-00.
                    strRetorno = strRetorno.Insert(2, ".").Insert(6, ".").Insert(10, "/").Insert(15, "-")
                End If
            ElseIf penuTipo = EnuMascaraGrid.TempoBusca Then
                ' An empty or Nothing value returns an empty string.
                If Not String.IsNullOrEmpty(Convert.ToString(pobjConteudo)) Then
                    '1000 milisegundo = 1 segundo
                    Dim lngSegundos As Long = Convert.ToInt64(pobjConteudo) / 1000
                    ' The division is floating-point and assigning it to Long rounds half to even,
                    ' so 1500 ms gives 2 seconds and 2500 ms also gives 2.
                    If lngSegundos < 60 Then 'tempo exibido em segundos
                        strRetorno = Convert.ToString(lngSegundos) & " segundos"
                    Else
                        'primeiro calcula a quantidade de minutos
                        Dim decMinutos As Decimal = Math.Round(lngSegundos / 60, 2)
                        ' Minutes are rounded to two decimals and split at the comma of their text
                        ' form, so the split happens only where the current culture uses a comma
                        ' as decimal separator. E.g. 90 seconds gives 1,50, hence 1 minute plus
                        ' 0,50, shown as 1 minuto(s) e 30 segundo(s).
                        Dim decSegundos As Decimal = 0
                        If decMinutos < 60 Then 'tempo exibido em minutos
                            'verifica se existem segundos para serem somados
                            If Convert.ToString(decMinutos).IndexOf(",") > 0 Then
                                ' Prefixing 0 to the text from the comma on gives the fraction,
                                ' e.g. ,50 becomes 0,50.
                                decSegundos = Convert.ToDecimal("0" & Convert.ToString(decMinutos).Substring(Convert.ToString(decMinutos).IndexOf(",")))
                                decMinutos = Convert.ToDecimal(Convert.ToString(decMinutos).Substring(0, Convert.ToString(decMinutos).IndexOf(",")))
                            End If
                            strRetorno = Convert.ToString(decMinutos) & " minuto(s)"
                            'se existirem segundos calcula e exibe
                            If decSegundos > 0 Then
                                decSegundos = Math.Round(60 * decSegundos)
                                strRetorno = strRetorno & " e " & Convert.ToString(decSegundos) & " segundo(s)"
                            End If
                        Else 'tempo exibido em horas
                            Dim decHoras As Decimal = 0
                            If Convert.ToString(decMinutos).IndexOf(",") > 0 Then
                                decSegundos = Convert.ToDecimal("0" & Convert.ToString(decMinutos).Substring(Convert.ToString(decMinutos).IndexOf(",")))
                                decMinutos = Convert.ToDecimal(Convert.ToString(decMinutos).Substring(0, Convert.ToString(decMinutos).IndexOf(",")))
                            End If
                            'calcula o tempo gasto em horas e minutos
                            decHoras = Math.Round(decMinutos / 60, 2)
                            'adiciona o tempo em segundos
                            If decHoras < 60 Then
                                'convertendo as horas calcula os minutos
                                Dim decMinutos2 As Decimal = 0
                                ' From 60 minutes up, hours are rounded to two decimals and split
                                ' the same way; e.g. 5400 seconds gives 90 minutes and 1,5 hours,
                                ' shown as 1 hora(s) e 30 minuto(s). Values of 60 hours or more
                                ' return an empty string.
                                If Convert.ToString(decHoras).IndexOf(",") > 0 Then
                                    decMinutos2 = Convert.ToDecimal("0" & Convert.ToString(decHoras).Substring(Convert.ToString(decHoras).IndexOf(",")))
                                    decHoras = Convert.ToDecimal(Convert.ToString(decHoras).Substring(0, Convert.ToString(decHoras).IndexOf(",")))
                                End If
                                'seta o tempo gasto em horas
                                strRetorno = Convert.ToString(decHoras) & " hora(s)"
                                'seta o tempo gasto em minutos
                                If decMinutos2 > 0 Then
                                    ' A comma is used when seconds will follow, so all three parts
                                    ' read as x hora(s), y minuto(s) e z segundo(s).
                                    If decSegundos > 0 Then
                                        strRetorno = strRetorno & ", "
                                    Else
                                        strRetorno = strRetorno & " e "
                                    End If
                                    decMinutos2 = Math.Round(60 * decMinutos2)
                                    strRetorno = strRetorno & Convert.ToString(decMinutos2) & " minuto(s)"
                                End If
                                'seta o tempo gasto em segundos
                                If decSegundos > 0 Then
                                    decSegundos = Math.Round(60 * decSegundos)
                                    strRetorno = strRetorno & " e " & Convert.ToString(decSegundos) & " segundo(s)"
                                End If
                            End If
                        End If
                    End If
                End If
            End If

        Catch ex As Exception
            Throw New Exception(ex.Message)

        End Try

        Return strRetorno

    End Function

    ''' <summary>
    ''' Fetches the office's agent record with a GET to the configured API base plus the
    ''' AgenteTarefasCliente path, passing the CNPJ as a query value, and deserializes the JSON body
    ''' into AgentesInfo. An empty CNPJ, or a body that is the JSON empty string, returns a new
    ''' blank AgentesInfo instead.
    ''' </summary>
    Public Function RetornaDadosAgente(ByVal pstrCnpj As String) As AgentesInfo Implements IAgente.RetornaDadosAgente

        Try

            Dim objInfoAgentes As AgentesInfo = New AgentesInfo

            If Not String.IsNullOrEmpty(pstrCnpj) Then

                Using idHttp As New HttpClient

                    Dim url As String = String.Format(Me.strUrlApiBase & "/api/AgenteTarefasCliente/?pstrCnpj={0}", pstrCnpj)

                    ' Result blocks the calling thread until the response and then its body
                    ' arrive, so this method is synchronous for its callers.
                    Using resp As HttpResponseMessage = idHttp.GetAsync(url).Result
                        Dim retorno As String = resp.Content.ReadAsStringAsync().Result
                        ' The literal stands for a body of exactly two double-quote characters,
                        ' the JSON form of an empty string, which is treated as no record.
                        If retorno <> """""" Then
                            objInfoAgentes = JsonConvert.DeserializeObject(Of AgentesInfo)(retorno)
                        End If
                    End Using

                End Using

            End If

            Return objInfoAgentes

        Catch ex As Exception
            Throw New Exception(ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Declaration types for the declaration launcher; the code sent for each is chosen in that
    ''' launcher rather than taken from these values.
    ''' </summary>
    Private Enum EnuDeclaracao

        EFDReinf = 1

    End Enum

    ''' <summary>
    ''' Import types chosen by Importacao from the project name; the codes actually sent are set in
    ''' the import launcher and differ from these values for NFSe.
    ''' </summary>
    Private Enum EnuImportacao

        NFeNFCe = 1
        SPED = 2
        SATCFe = 3
        NFSe = 4

    End Enum

End Class
