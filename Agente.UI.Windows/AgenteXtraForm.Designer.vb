<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AgenteXtraForm
    Inherits DevExpress.XtraEditors.XtraForm

    'Descartar substituições de formulário para limpar a lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Exigido pelo Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'OBSERVAÇÃO: o procedimento a seguir é exigido pelo Windows Form Designer
    'Pode ser modificado usando o Windows Form Designer.  
    'Não o modifique usando o editor de códigos.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.CnpjLabelControl = New DevExpress.XtraEditors.LabelControl()
        Me.CnpjTextBox = New System.Windows.Forms.TextBox()
        Me.CarregarButton = New System.Windows.Forms.Button()
        Me.SobreButton = New System.Windows.Forms.Button()
        Me.SituacaoLabelControl = New DevExpress.XtraEditors.LabelControl()
        Me.AgenteGridControl = New DevExpress.XtraGrid.GridControl()
        Me.AgenteGridView = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.ConexoesGridView = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.AcoesGridView = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.DetalhesGridView = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.BuscaTimer = New System.Windows.Forms.Timer(Me.components)
        Me.SuspendLayout()
        '
        'CnpjLabelControl
        '
        Me.CnpjLabelControl.Location = New System.Drawing.Point(12, 15)
        Me.CnpjLabelControl.Name = "CnpjLabelControl"
        Me.CnpjLabelControl.Text = "CNPJ do escritório:"
        '
        'CnpjTextBox
        '
        Me.CnpjTextBox.Location = New System.Drawing.Point(130, 12)
        Me.CnpjTextBox.Name = "CnpjTextBox"
        Me.CnpjTextBox.Size = New System.Drawing.Size(150, 20)
        Me.CnpjTextBox.TabIndex = 0
        '
        'CarregarButton
        '
        Me.CarregarButton.Location = New System.Drawing.Point(290, 10)
        Me.CarregarButton.Name = "CarregarButton"
        Me.CarregarButton.Size = New System.Drawing.Size(90, 24)
        Me.CarregarButton.TabIndex = 1
        Me.CarregarButton.Text = "Carregar"
        '
        'SobreButton
        '
        Me.SobreButton.Location = New System.Drawing.Point(390, 10)
        Me.SobreButton.Name = "SobreButton"
        Me.SobreButton.Size = New System.Drawing.Size(90, 24)
        Me.SobreButton.TabIndex = 2
        Me.SobreButton.Text = "Sobre"
        '
        'SituacaoLabelControl
        '
        Me.SituacaoLabelControl.Location = New System.Drawing.Point(500, 15)
        Me.SituacaoLabelControl.Name = "SituacaoLabelControl"
        Me.SituacaoLabelControl.Text = String.Empty
        '
        'AgenteGridControl
        '
        Me.AgenteGridControl.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.AgenteGridControl.Location = New System.Drawing.Point(12, 44)
        Me.AgenteGridControl.MainView = Me.AgenteGridView
        Me.AgenteGridControl.Name = "AgenteGridControl"
        Me.AgenteGridControl.Size = New System.Drawing.Size(960, 500)
        Me.AgenteGridControl.TabIndex = 3
        Me.AgenteGridControl.LevelTree.Nodes.Add().Nodes.Add().Nodes.Add()
        '
        'BuscaTimer
        '
        '
        'AgenteXtraForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(984, 556)
        Me.Controls.Add(Me.AgenteGridControl)
        Me.Controls.Add(Me.SituacaoLabelControl)
        Me.Controls.Add(Me.SobreButton)
        Me.Controls.Add(Me.CarregarButton)
        Me.Controls.Add(Me.CnpjTextBox)
        Me.Controls.Add(Me.CnpjLabelControl)
        Me.Name = "AgenteXtraForm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Agente"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents CnpjLabelControl As DevExpress.XtraEditors.LabelControl
    Friend WithEvents CnpjTextBox As TextBox
    Friend WithEvents CarregarButton As Button
    Friend WithEvents SobreButton As Button
    Friend WithEvents SituacaoLabelControl As DevExpress.XtraEditors.LabelControl
    Friend WithEvents AgenteGridControl As DevExpress.XtraGrid.GridControl
    Friend WithEvents AgenteGridView As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents ConexoesGridView As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents AcoesGridView As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents DetalhesGridView As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents BuscaTimer As Timer
End Class
