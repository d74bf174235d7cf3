Imports Comum.BLL
Imports Comum.Modelo

Public Class ComumTestes

    Private ReadOnly objComum As New ComumBLL

    <Fact>
    Public Sub InverteCompetencia()
        Assert.Equal("202612", objComum.InverteCompetencia("122026"))
    End Sub

End Class
