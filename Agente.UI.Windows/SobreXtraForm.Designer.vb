<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SobreXtraForm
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(SobreXtraForm))
        Me.logotipoPictureBox = New System.Windows.Forms.PictureBox()
        Me.licencaPanel = New System.Windows.Forms.Panel()
        Me.IDLabel = New System.Windows.Forms.Label()
        Me.ClienteLabel = New System.Windows.Forms.Label()
        Me.CaptionIDLabel = New System.Windows.Forms.Label()
        Me.CaptionClienteLabel = New System.Windows.Forms.Label()
        Me.ReservadoLabel = New System.Windows.Forms.Label()
        Me.SistemaLabelControl = New DevExpress.XtraEditors.LabelControl()
        Me.EmpresaLabelControl = New DevExpress.XtraEditors.LabelControl()
        Me.TextoLabelControl = New DevExpress.XtraEditors.LabelControl()
        Me.VersaoLabelControl = New DevExpress.XtraEditors.LabelControl()
        Me.CompiladoLabelControl = New DevExpress.XtraEditors.LabelControl()
        CType(Me.logotipoPictureBox, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.licencaPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'logotipoPictureBox
        '
        Me.logotipoPictureBox.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.logotipoPictureBox.ErrorImage = Nothing
        Me.logotipoPictureBox.Image = CType(resources.GetObject("logotipoPictureBox.Image"), System.Drawing.Image)
        Me.logotipoPictureBox.InitialImage = Nothing
        Me.logotipoPictureBox.Location = New System.Drawing.Point(2, 2)
        Me.logotipoPictureBox.Name = "logotipoPictureBox"
        Me.logotipoPictureBox.Size = New System.Drawing.Size(150, 67)
        Me.logotipoPictureBox.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.logotipoPictureBox.TabIndex = 9
        Me.logotipoPictureBox.TabStop = False
        '
        'licencaPanel
        '
        Me.licencaPanel.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.licencaPanel.Controls.Add(Me.IDLabel)
        Me.licencaPanel.Controls.Add(Me.ClienteLabel)
        Me.licencaPanel.Controls.Add(Me.CaptionIDLabel)
        Me.licencaPanel.Controls.Add(Me.CaptionClienteLabel)
        Me.licencaPanel.Controls.Add(Me.ReservadoLabel)
        Me.licencaPanel.Location = New System.Drawing.Point(2, 70)
        Me.licencaPanel.Name = "licencaPanel"
        Me.licencaPanel.Size = New System.Drawing.Size(150, 53)
        Me.licencaPanel.TabIndex = 20
        '
        'IDLabel
        '
        Me.IDLabel.Location = New System.Drawing.Point(24, 30)
        Me.IDLabel.Name = "IDLabel"
        Me.IDLabel.Size = New System.Drawing.Size(119, 13)
        Me.IDLabel.TabIndex = 12
        Me.IDLabel.Text = "2"
        Me.IDLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'ClienteLabel
        '
        Me.ClienteLabel.Location = New System.Drawing.Point(47, 16)
        Me.ClienteLabel.Name = "ClienteLabel"
        Me.ClienteLabel.Size = New System.Drawing.Size(96, 13)
        Me.ClienteLabel.TabIndex = 11
        Me.ClienteLabel.Text = "BririLix"
        Me.ClienteLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'CaptionIDLabel
        '
        Me.CaptionIDLabel.AutoSize = True
        Me.CaptionIDLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CaptionIDLabel.Location = New System.Drawing.Point(2, 30)
        Me.CaptionIDLabel.Name = "CaptionIDLabel"
        Me.CaptionIDLabel.Size = New System.Drawing.Size(24, 13)
        Me.CaptionIDLabel.TabIndex = 10
        Me.CaptionIDLabel.Text = "ID:"
        '
        'CaptionClienteLabel
        '
        Me.CaptionClienteLabel.AutoSize = True
        Me.CaptionClienteLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CaptionClienteLabel.Location = New System.Drawing.Point(2, 16)
        Me.CaptionClienteLabel.Name = "CaptionClienteLabel"
        Me.CaptionClienteLabel.Size = New System.Drawing.Size(50, 13)
        Me.CaptionClienteLabel.TabIndex = 9
        Me.CaptionClienteLabel.Text = "Cliente:"
        '
        'ReservadoLabel
        '
        Me.ReservadoLabel.AutoSize = True
        Me.ReservadoLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ReservadoLabel.Location = New System.Drawing.Point(3, 0)
        Me.ReservadoLabel.Name = "ReservadoLabel"
        Me.ReservadoLabel.Size = New System.Drawing.Size(143, 12)
        Me.ReservadoLabel.TabIndex = 8
        Me.ReservadoLabel.Text = "Este produto está licenciado para:"
        '
        'SistemaLabelControl
        '
        Me.SistemaLabelControl.Appearance.Font = New System.Drawing.Font("Tahoma", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.SistemaLabelControl.Appearance.Options.UseFont = True
        Me.SistemaLabelControl.Location = New System.Drawing.Point(165, 6)
        Me.SistemaLabelControl.Name = "SistemaLabelControl"
        Me.SistemaLabelControl.Size = New System.Drawing.Size(65, 19)
        Me.SistemaLabelControl.TabIndex = 21
        Me.SistemaLabelControl.Text = "Sistema"
        '
        'EmpresaLabelControl
        '
        Me.EmpresaLabelControl.Location = New System.Drawing.Point(165, 31)
        Me.EmpresaLabelControl.Name = "EmpresaLabelControl"
        Me.EmpresaLabelControl.Size = New System.Drawing.Size(41, 13)
        Me.EmpresaLabelControl.TabIndex = 22
        Me.EmpresaLabelControl.Text = "Empresa"
        '
        'TextoLabelControl
        '
        Me.TextoLabelControl.Location = New System.Drawing.Point(165, 55)
        Me.TextoLabelControl.Name = "TextoLabelControl"
        Me.TextoLabelControl.Size = New System.Drawing.Size(142, 13)
        Me.TextoLabelControl.TabIndex = 23
        Me.TextoLabelControl.Text = "Todos os Direitos Reservados"
        '
        'VersaoLabelControl
        '
        Me.VersaoLabelControl.Location = New System.Drawing.Point(165, 80)
        Me.VersaoLabelControl.Name = "VersaoLabelControl"
        Me.VersaoLabelControl.Size = New System.Drawing.Size(33, 13)
        Me.VersaoLabelControl.TabIndex = 24
        Me.VersaoLabelControl.Text = "Versão"
        '
        'CompiladoLabelControl
        '
        Me.CompiladoLabelControl.Location = New System.Drawing.Point(165, 103)
        Me.CompiladoLabelControl.Name = "CompiladoLabelControl"
        Me.CompiladoLabelControl.Size = New System.Drawing.Size(49, 13)
        Me.CompiladoLabelControl.TabIndex = 25
        Me.CompiladoLabelControl.Text = "Compilado"
        '
        'SobreXtraForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(422, 124)
        Me.Controls.Add(Me.CompiladoLabelControl)
        Me.Controls.Add(Me.VersaoLabelControl)
        Me.Controls.Add(Me.TextoLabelControl)
        Me.Controls.Add(Me.EmpresaLabelControl)
        Me.Controls.Add(Me.SistemaLabelControl)
        Me.Controls.Add(Me.licencaPanel)
        Me.Controls.Add(Me.logotipoPictureBox)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "SobreXtraForm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Sobre"
        CType(Me.logotipoPictureBox, System.ComponentModel.ISupportInitialize).EndInit()
        Me.licencaPanel.ResumeLayout(False)
        Me.licencaPanel.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents logotipoPictureBox As PictureBox
    Friend WithEvents licencaPanel As Panel
    Friend WithEvents IDLabel As Label
    Friend WithEvents ClienteLabel As Label
    Friend WithEvents CaptionIDLabel As Label
    Friend WithEvents CaptionClienteLabel As Label
    Friend WithEvents ReservadoLabel As Label
    Friend WithEvents SistemaLabelControl As DevExpress.XtraEditors.LabelControl
    Friend WithEvents EmpresaLabelControl As DevExpress.XtraEditors.LabelControl
    Friend WithEvents TextoLabelControl As DevExpress.XtraEditors.LabelControl
    Friend WithEvents VersaoLabelControl As DevExpress.XtraEditors.LabelControl
    Friend WithEvents CompiladoLabelControl As DevExpress.XtraEditors.LabelControl
End Class
