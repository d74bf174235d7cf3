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

    <Fact>
    Public Sub SobreMostraOEscritorioEAArte()
        SistemaAgenteInfo.NomeEscritorio = "Escritório Modelo"
        SistemaAgenteInfo.IDEscritorio = 7
        Dim strCliente As String = Nothing
        Dim objLogotipo As Image = Nothing
        Using objForm As New AgenteXtraForm
            objForm.Show()
            AbreModal(objForm, "SobreButton", Sub(f)
                                                  strCliente = Controle(Of Label)(f, "ClienteLabel").Text & "|" & Controle(Of Label)(f, "IDLabel").Text
                                                  objLogotipo = Controle(Of PictureBox)(f, "logotipoPictureBox").Image
                                              End Sub)
        End Using
        Assert.Equal("Escritório Modelo|7", strCliente)
        Assert.NotNull(objLogotipo)
    End Sub

End Class
