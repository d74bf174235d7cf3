Imports Agente.DAL
Imports Agente.Modelo
Imports Comum.DAL
Imports Comum.Modelo

''' <summary>
''' Holds one loaded ConfiguracoesInfo at a time. Load and the Carregar button fill it through
''' Carrega, and each BuscaTimer tick reloads it before running the updates that are due.
''' </summary>
Public Class AgenteXtraForm

    Private ReadOnly objAgente As New AgenteDAL
    Private ReadOnly objComum As New ComumDAL
    ''' <summary>
    ''' Replaced by each Carrega. It is Nothing after a search that found nothing, and then a tick
    ''' runs no update.
    ''' </summary>
    Private objConfiguracoes As ConfiguracoesInfo

    Private Sub AgenteXtraForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Started with an argument, the CNPJ saved before is read back.
        Dim objAgentes As New AgentesInfo
        objAgente.LeituraParametros(objAgentes)
        ' Filled after LeituraParametros, so the box shows the CNPJ that call left in the shared
        ' settings.
        CnpjTextBox.Text = SistemaAgenteInfo.CnpjEscritorio
        Carrega()
    End Sub

    Private Sub CarregarButton_Click(sender As Object, e As EventArgs) Handles CarregarButton.Click
        ' Trimmed, so the saved and shared value has no surrounding spaces.
        Dim strCnpj As String = CnpjTextBox.Text.Trim
        ' Saved where LeituraParametros reads it on the next start.
        objComum.GetSaveSetting("BuddywebAgente", "reset", "reset", strCnpj, EnuSetSaveSetting.SaveSetting)
        ' Set before Carrega, whose search gets only an empty AgentesInfo, so the shared CNPJ
        ' already holds the typed value when that search runs.
        SistemaAgenteInfo.CnpjEscritorio = strCnpj
        Carrega()
    End Sub

    Private Sub SobreButton_Click(sender As Object, e As EventArgs) Handles SobreButton.Click
        ' Using disposes the dialog once ShowDialog returns.
        Using objSobre As New SobreXtraForm
            objSobre.ShowDialog(Me)
        End Using
    End Sub

    ''' <summary>
    ''' Searches the office's tasks in the web API and shows them; Nothing means no tasks.
    ''' </summary>
    Private Sub Carrega()
        objConfiguracoes = objAgente.BuscaConfiguracoes(New AgentesInfo)

        ' With no tasks the timer stops, so ticks end until Carregar loads tasks again, and the
        ' previous grids are removed.
        If objConfiguracoes Is Nothing Then
            BuscaTimer.Stop()
            AgenteGridControl.Controls.Clear()
            SituacaoLabelControl.Text = "Nenhuma tarefa encontrada."
            Return
        End If

        SistemaAgenteInfo.NomeEscritorio = objConfiguracoes.RazaoSocial
        SistemaAgenteInfo.IDEscritorio = objConfiguracoes.ID
        SituacaoLabelControl.Text = objConfiguracoes.RazaoSocial

        ' Header row of the grid. ToMask shows the search time in milliseconds as text, so 150000
        ' becomes "2 minuto(s) e 30 segundo(s)".
        Dim objGrid As New GridAgenteInfo With {.ID = Convert.ToString(objConfiguracoes.ID),
                                                .Cnpj = objAgente.ToMask(EnuMascaraGrid.Cnpj, objConfiguracoes.Cnpj),
                                                .RazaoSocial = objConfiguracoes.RazaoSocial,
                                                .TempoDeBusca = objAgente.ToMask(EnuMascaraGrid.TempoBusca, objConfiguracoes.TempoDeBusca),
                                                .ListInfoConexao = New List(Of GridConexaoInfo)}

        ' Each connection becomes one row. Its update, when present, becomes its one action row,
        ' and each system of that update becomes a detail row under it.
        For Each objConexao As ConfiguracoesConexaoInfo In objConfiguracoes.ListInfoConexao
            Dim objLinha As New GridConexaoInfo With {.Servidor = objConexao.Servidor, .Porta = objConexao.Porta, .Senha = objConexao.Senha,
                                                      .Usuario = objConexao.Usuario, .Base = objConexao.BancoDeDados,
                                                      .id_tarefa = objConexao.id_tarefa, .tarefa = objConexao.tarefa,
                                                      .ListInfoAcao = New List(Of GridAcaoInfo)}
            If objConexao.InfoAtualizacao IsNot Nothing Then
                Dim objAcao As New GridAcaoInfo With {.Acao = "Atualização", .Data = objConexao.InfoAtualizacao.Data,
                                                      .Hora = objConexao.InfoAtualizacao.Hora, .ListInfoDetalhe = New List(Of GridDetalheInfo)}
                ' A Nothing system list gives an action with no detail rows, without an exception.
                For Each objSistema As ConfiguracoesAtualizacaoSistemaInfo In If(objConexao.InfoAtualizacao.ListInfoSistema, New List(Of ConfiguracoesAtualizacaoSistemaInfo))
                    objAcao.ListInfoDetalhe.Add(New GridDetalheInfo With {.Usuario = objSistema.Usuario, .Detalhe = objSistema.Sistema})
                Next
                objLinha.ListInfoAcao.Add(objAcao)
            End If
            objGrid.ListInfoConexao.Add(objLinha)
        Next

        objAgente.MontaGrid(AgenteGridControl, AgenteGridView, ConexoesGridView, AcoesGridView, DetalhesGridView, objGrid)

        ' TempoDeBusca is in milliseconds, so 30000 gives a tick every 30 seconds. Windows Forms
        ' rejects an interval below 1 with an exception.
        BuscaTimer.Interval = objConfiguracoes.TempoDeBusca
        BuscaTimer.Start()
    End Sub

    ''' <summary>
    ''' Each search time the tasks are read again, then each connection whose update is due runs it.
    ''' Errors go to the error log and the timer goes on.
    ''' </summary>
    Private Sub BuscaTimer_Tick(sender As Object, e As EventArgs) Handles BuscaTimer.Tick
        ' Collects all errors of one tick, which are written together at the end.
        Dim lstErros As New List(Of LogInfo)
        Try
            ' If BuscaConfiguracoes itself throws, objConfiguracoes keeps the previous settings,
            ' and the due updates below run from them.
            Carrega()
        Catch ex As Exception
            objAgente.GeraLog(lstErros, ex.Message)
        End Try
        ' The null-conditional and If give an empty loop when there are no settings or no
        ' connections.
        For Each objConexao As ConfiguracoesConexaoInfo In If(objConfiguracoes?.ListInfoConexao, New List(Of ConfiguracoesConexaoInfo))
            Try
                ' AndAlso skips the due-time check for connections without an update. The tests
                ' accept a time from the current or previous minute and reject one from two
                ' minutes back, so a run needs a tick inside that window.
                If objConexao.InfoAtualizacao IsNot Nothing AndAlso objAgente.VerificaSeChegouAHora(objConexao.InfoAtualizacao.Data, objConexao.InfoAtualizacao.Hora) Then
                    ' Each connection has its own Try, so a failed update is logged and the next
                    ' connection is still checked.
                    objAgente.Atualizacao(objConexao)
                End If
            Catch ex As Exception
                objAgente.GeraLog(lstErros, ex.Message)
            End Try
        Next
        ' The error log is written only when something failed.
        If lstErros.Count > 0 Then objAgente.EscreveLog(lstErros, EnuLogExtensao.Erro)
    End Sub

End Class
