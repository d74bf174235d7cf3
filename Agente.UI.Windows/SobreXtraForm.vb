Imports Comum.Modelo

Public Class SobreXtraForm

    Private Sub SobreXtraForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ClienteLabel.Text = SistemaAgenteInfo.NomeEscritorio
        IDLabel.Text = SistemaAgenteInfo.IDEscritorio

        Me.SistemaLabelControl.Text = My.Application.Info.ProductName
        Me.EmpresaLabelControl.Text = My.Application.Info.Copyright + " " + My.Application.Info.CompanyName
        Me.VersaoLabelControl.Text = "Versão " + Convert.ToString(My.Application.Info.Version.Major) + "." + Convert.ToString(My.Application.Info.Version.Minor) + "." + Convert.ToString(My.Application.Info.Version.Build) + "." + Convert.ToString(My.Application.Info.Version.Revision)
        ' Reads the last-write time of a fixed executable name in the application folder, not of
        ' the running assembly.
        Me.CompiladoLabelControl.Text = Convert.ToString(System.IO.File.GetLastWriteTime(My.Application.Info.DirectoryPath + "\Agente.UI.Windows.exe"))
    End Sub
End Class
