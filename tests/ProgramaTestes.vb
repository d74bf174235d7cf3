Imports Agente.UI.Windows
Imports Comum.Modelo

' Tests share static settings (SistemaAgenteInfo, FiltroInfo), the current directory and the
' registry, so they run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class ProgramaTestes

    Private Shared Function Controle(Of T As Control)(pForm As Form, pstrNome As String) As T
        Return CType(pForm.Controls.Find(pstrNome, True)(0), T)
    End Function

    ''' <summary>
    ''' Clicks a button of the form that opens a modal window, and reads that window while it is open.
    ''' </summary>
    Private Shared Sub AbreModal(pForm As Form, pstrBotao As String, pLeitura As Action(Of Form))
        Dim objLeitura As EventHandler = Sub()
                                             Dim objModal As Form = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(f) f.Modal)
                                             If objModal Is Nothing OrElse Not objModal.Visible Then Return
                                             pLeitura(objModal)
                                             objModal.Close()
                                         End Sub
        AddHandler Application.Idle, objLeitura
        Try
            Controle(Of Button)(pForm, pstrBotao).PerformClick()
        Finally
            RemoveHandler Application.Idle, objLeitura
        End Try
    End Sub

    ''' <summary>
    ''' The grids the main window shows, main level first.
    ''' </summary>
    Private Shared Function Grades(pForm As Form) As DataGridView()
        Return Controle(Of Control)(pForm, "AgenteGridControl").Controls.Cast(Of DataGridView).Reverse.ToArray
    End Function

    <Fact>
    Public Sub InicioCarregaAsTarefasDoEscritorioESobreMostraO()
        Try
            Using objForm As New AgenteXtraForm
                objForm.Show()
                Controle(Of TextBox)(objForm, "CnpjTextBox").Text = "11222333000181"
                Controle(Of Button)(objForm, "CarregarButton").PerformClick()
                Dim arrGrades() As DataGridView = Grades(objForm)
                Assert.Equal({"ID", "Servidor", "Ação", "Usuário"}, arrGrades.Select(Function(o, i) o.Columns(If(i < 2, i, i + 2)).HeaderText))
                Assert.Equal({"1", "11.222.333/0001-81", "Escritório Exemplo Ltda", "2 minuto(s)"}, arrGrades(0).Rows(0).Cells.Cast(Of DataGridViewCell).Select(Function(o) o.Value))
                Assert.Equal({4, 1, 1}, arrGrades.Skip(1).Select(Function(o) o.RowCount))
                Assert.Equal("Lalur", arrGrades(3).Rows(0).Cells(6).Value)
                ' Choosing a connection shows its own action: the daily one is due today.
                arrGrades(1).CurrentCell = arrGrades(1).Rows(1).Cells(1)
                Assert.Equal({Now.ToString("dd/MM/yyyy"), "Fluxo"}, {arrGrades(2).Rows(0).Cells(5).Value, arrGrades(3).Rows(0).Cells(6).Value})
                ' The About window shows the office loaded.
                Dim strCliente As String = Nothing
                Dim objLogotipo As Image = Nothing
                AbreModal(objForm, "SobreButton", Sub(f)
                                                      strCliente = Controle(Of Label)(f, "ClienteLabel").Text & "|" & Controle(Of Label)(f, "IDLabel").Text
                                                      objLogotipo = Controle(Of PictureBox)(f, "logotipoPictureBox").Image
                                                  End Sub)
                Assert.Equal("Escritório Exemplo Ltda|1", strCliente)
                Assert.NotNull(objLogotipo)
            End Using
            ' Started again with an argument (the test host has some), it loads the CNPJ saved above.
            Using objForm As New AgenteXtraForm
                objForm.Show()
                Assert.Equal("11222333000181", Controle(Of TextBox)(objForm, "CnpjTextBox").Text)
                Assert.Equal(4, Grades(objForm).Length)
                Controle(Of TextBox)(objForm, "CnpjTextBox").Text = "99999999000199"
                Controle(Of Button)(objForm, "CarregarButton").PerformClick()
                Assert.Empty(Grades(objForm))
                Assert.Equal("Nenhuma tarefa encontrada.", Controle(Of Control)(objForm, "SituacaoLabelControl").Text)
            End Using
        Finally
            DeleteSetting("BuddywebAgente")
            SistemaAgenteInfo.CnpjEscritorio = String.Empty
        End Try
    End Sub

End Class
