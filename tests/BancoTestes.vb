Imports Comum.BLL
Imports Comum.Modelo

''' <summary>
''' The tests' own rows, written with parameters (@p0, @p1...) straight to the databases that
''' stubs/sql describes, connection "ERP" or "Portal".
''' </summary>
Friend Module Banco

    Friend Sub Executa(pstrConexao As String, pstrSQL As String, ParamArray pobjValores As Object())
        Using objConexao As New MySql.Data.MySqlClient.MySqlConnection(Configuration.ConfigurationManager.ConnectionStrings(pstrConexao).ConnectionString)
            Using objComando As New MySql.Data.MySqlClient.MySqlCommand(pstrSQL, objConexao)
                ' An empty value list binds nothing, which lets Limpa pass plain SQL with no
                ' parameters.
                For i As Integer = 0 To pobjValores.Length - 1
                    objComando.Parameters.AddWithValue("@p" & i, pobjValores(i))
                Next
                objConexao.Open()
                objComando.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Deletes every row of each named table in the order given, opening one connection per table.
    ''' The names are joined straight into the SQL, so they must be bare table names. An empty list
    ''' does nothing.
    ''' </summary>
    Friend Sub Limpa(pstrConexao As String, ParamArray pstrTabelas As String())
        For Each strTabela As String In pstrTabelas
            Executa(pstrConexao, "delete from " & strTabela)
        Next
    End Sub

End Module

''' <summary>
''' xUnit runs the classes of one collection one after another, so tests that share these tables
''' never run at the same time. It also creates a new instance for each test, so the constructor and
''' Dispose wrap every test.
''' </summary>
<Collection("Banco")>
Public Class BancoTestes
    Implements IDisposable

    Private ReadOnly objComum As New ComumBLL

    ''' <summary>
    ''' Calls Dispose first, so rows left behind by an earlier run that stopped early are gone
    ''' before seeding.
    ''' </summary>
    Public Sub New()
        Dispose()
        ' Seeds five TipoLogradouro rows from eleven values, @p0 to @p10, with @p0 repeated as the
        ' tabela of every row. The tipo codes the SeparaEndereco tests expect are exactly these
        ' codes.
        Executa("ERP", "insert into tabaux (tabela, codigo, descricao) values (@p0, @p1, @p2), (@p0, @p3, @p4), (@p0, @p5, @p6), (@p0, @p7, @p8), (@p0, @p9, @p10)",
                "TipoLogradouro", "R", "Rua", "AV", "Avenida", "ROD", "Rodovia", "PCA", "Praça", "CALC", "Calçada")
    End Sub

    ''' <summary>
    ''' Empties every table any test in this class writes to. It also resets the shared FiltroInfo
    ''' company, exercise and competência, so the next test starts with an empty filter.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Limpa("ERP", "tabaux", "naturezasnew", "empresas", "municipios", "fornecedores", "clientes", "empresacompetencias", "gdsystriggers")
        FiltroInfo.Empresa = String.Empty
        FiltroInfo.Exercicio = 0
        FiltroInfo.Competencia = String.Empty
    End Sub

    Private Sub Empresa(pstrEmpresa As String, pintExercicio As Short, pstrColunas As String, ParamArray pobjValores As Object())
        Dim objValores As New List(Of Object) From {pstrEmpresa, pintExercicio}
        objValores.AddRange(pobjValores)
        ' Range starts at 2 because the first two slots already hold the company and the exercise.
        Dim strParametros As String = String.Join(", ", Enumerable.Range(2, pobjValores.Length).Select(Function(i) "@p" & i))
        Executa("ERP", "insert into empresas (empresa, exercicio, " & pstrColunas & ") values (@p0, @p1, " & strParametros & ")", objValores.ToArray())
    End Sub

    <Fact>
    Public Sub SeparaEndereco()
        ' The four parts come back through ByRef arguments, so each starts out as an empty string.
        Dim strTipo As String = "", strLogradouro As String = "", strNumero As String = "", strComplemento As String = ""

        objComum.SeparaEndereco(strTipo, strLogradouro, strNumero, strComplemento, "RUA DAS FLORES 45")

        Assert.Equal({"R", "DAS FLORES", "45", ""}, {strTipo, strLogradouro, strNumero, strComplemento})
    End Sub

    <Theory>
    <InlineData("PRACA DA SE, 20", "PCA", "DA SE", "20", "")>
    <InlineData("RUA DAS FLORES, 123 - APTO 4", "R", "DAS FLORES", "123", "APTO 4")>
    <InlineData("RUA DAS FLORES, 45,APTO 2", "R", "DAS FLORES", "45", "APTO 2")>
    <InlineData("AV BRASIL NRO 500 SALA 2", "AV", "BRASIL 500", "500", "SALA 2")>
    <InlineData("ROD BR 101 KM 30", "ROD", "BR 101", "KM 30", "")>
    <InlineData("RUA 7 DE SETEMBRO S/N", "R", "7 DE SETEMBRO", "S/N", "")>
    <InlineData("CALCADA DAS FLORES - 45", "CALC", "DAS FLORES", "45", "")>
    <InlineData("JOAO PESSOA 100", Nothing, "JOAO PESSOA", "100", "")>
    <InlineData("RUA", "R", "", "", "")>
    Public Sub SeparaEnderecoPorMarcador(pstrEndereco As String, pstrTipo As String, pstrLogradouro As String, pstrNumero As String, pstrComplemento As String)
        ' Each output starts as "", so the case that expects Nothing for tipo passes only if
        ' SeparaEndereco itself sets tipo to Nothing when no known tipo leads the address.
        Dim strTipo As String = "", strLogradouro As String = "", strNumero As String = "", strComplemento As String = ""

        objComum.SeparaEndereco(strTipo, strLogradouro, strNumero, strComplemento, pstrEndereco)

        Assert.Equal({pstrTipo, pstrLogradouro, pstrNumero, pstrComplemento}, {strTipo, strLogradouro, strNumero, strComplemento})
    End Sub

    <Fact>
    Public Sub RetornaCNPJEmpresa()
        ' The row fills only cnpj; the lookup is by company code plus exercise.
        Empresa("000001", 2024, "cnpj", "12.345.678/0001-90")

        Assert.Equal("12.345.678/0001-90", objComum.RetornaCNPJEmpresa("000001", 2024))
    End Sub

    <Fact>
    Public Sub ConsultasRetornamOQueALinhaTem()
        ' tcentrocusto is stored as 1 and contabilizaret as 2, and both boolean checks below
        ' expect True.
        Empresa("000001", 2024, "idempregador, razaosocial, tipocontabil, spedpiscofins, tcentrocusto, contabilizaret", "123456", "Empresa Um Ltda", "L", "012024", 1, 2)
        ' CFOP 1202 has operacaodevolucao 1 and 5102 has 0; the assertions expect True and False
        ' for them.
        Executa("ERP", "insert into naturezasnew (natureza, operacaodevolucao) values (@p0, @p1), (@p2, @p3)", "1202", 1, "5102", 0)
        Executa("ERP", "insert into municipios (municipio, nome) values (@p0, @p1)", "4205407", "Florianópolis")
        ' The competência row carries tipolucro P and fechado 1, which feed
        ' RetornaTipoLucroEmpresa and VerificaSeEmpresaCompetenciaApurada.
        Executa("ERP", "insert into empresacompetencias (empresa, competencia, tipolucro, fechado) values (@p0, @p1, @p2, @p3)", "000001", "012024", "P", 1)
        Executa("ERP", "insert into gdsystriggers (table_, trigger_) values (@p0, @p1)", "empresas", "tg_empresas")

        Assert.True(objComum.VerificaSeCfopDevolucao("1202"))
        Assert.False(objComum.VerificaSeCfopDevolucao("5102"))
        Assert.True(objComum.VerificaSeEmpresaCompetenciaApurada("000001", "012024"))
        Assert.Equal("123456", objComum.RetornaInscricaoEmpresa("000001", 2024))
        Assert.Equal("Florianópolis", objComum.RetornaNomeMunicipio("4205407"))
        Assert.Equal("P", objComum.RetornaTipoLucroEmpresa("000001", "012024"))
        Assert.Equal("L", objComum.RetornaTipoContabilEmpresa("000001", 2024))
        Assert.Equal("012024", objComum.RetornaInicioSpedContribuicoes("000001", 2024))
        Assert.True(objComum.VerificaSeEmpresaTemCentroCusto("000001", 2024))
        Assert.True(objComum.VerificaSeEmpresaContabilizaRetencao("000001", 2024))
        Assert.True(objComum.VerificaSeExistrTrigger("empresas", "tg_empresas"))
    End Sub

    <Fact>
    Public Sub ConsultasSemLinha()
        ' Only company 000001 exists, so the calls for 000002 find no row at all. The tipo de
        ' lucro call finds the company but no empresacompetencias row.
        Empresa("000001", 2024, "razaosocial", "Empresa Um Ltda")

        ' With no matching row, text lookups return "" while the plan code, tipo lucro, tipo
        ' contábil and SPED start return Nothing, and every boolean check returns False.
        Assert.False(objComum.VerificaSeCfopDevolucao("1202"))
        Assert.False(objComum.VerificaSeEmpresaCompetenciaApurada("000001", "012024"))
        Assert.Equal("", objComum.RetornaInscricaoEmpresa("000002", 2024))
        Assert.Equal("", objComum.RetornaNomeMunicipio("4205407"))
        Assert.Equal("", objComum.RetornaRazaoSocialEmpresa("000002"))
        Assert.Null(objComum.RetornaCodigoPlano("000002"))
        Assert.Null(objComum.RetornaTipoLucroEmpresa("000001", "012024"))
        Assert.Null(objComum.RetornaTipoContabilEmpresa("000002", 2024))
        Assert.Null(objComum.RetornaInicioSpedContribuicoes("000002", 2024))
        Assert.False(objComum.VerificaSeEmpresaTemCentroCusto("000002", 2024))
        Assert.False(objComum.VerificaSeEmpresaContabilizaRetencao("000002", 2024))
        Assert.False(objComum.VerificaSeExistrTrigger("empresas", "tg_empresas"))
    End Sub

    <Fact>
    Public Sub ExercicioPadrao()
        ' Two rows exist for the same company: the current year, which alone has idempregador, and
        ' 2023, which alone has razaosocial and planoproprio.
        Empresa("000001", DateTime.Now.Year, "cnpj, idempregador", "12.345.678/0001-90", "123456")
        Empresa("000001", 2023, "cnpj, razaosocial, planoproprio", "12.345.678/0001-90", "Razao 2023", "P")

        ' With FiltroInfo.Exercicio still 0, the calls without an exercise are expected to read
        ' the current-year row.
        Assert.Equal("12.345.678/0001-90", objComum.RetornaCNPJEmpresa("000001"))
        Assert.Equal("123456", objComum.RetornaInscricaoEmpresa("000001"))

        FiltroInfo.Competencia = "052023"
        ' The expected 000001 comes from the 2023 row, the only one with planoproprio P, after
        ' Competencia is set to 052023.
        Assert.Equal("000001", objComum.RetornaCodigoPlano("000001"))

        FiltroInfo.Exercicio = 2023
        Assert.Equal("Razao 2023", objComum.RetornaRazaoSocialEmpresa("000001"))
        ' Once Exercicio is 2023, the razão social is found by company code and also by CNPJ.
        Assert.Equal("Razao 2023", objComum.RetornaRazaoSocialEmpresa("12.345.678/0001-90"))
    End Sub

    <Fact>
    Public Sub RetornaCodigoPlanoDaEmpresaDaMatrizOuPadrao()
        FiltroInfo.Exercicio = 2024
        Empresa("000001", 2024, "planoproprio", "P")
        Empresa("000002", 2024, "matriz", "000001")
        Empresa("000003", 2024, "planoproprio", "N")

        ' 000002 has matriz 000001, whose planoproprio is P, so it gets 000001. 000003 has
        ' planoproprio N and gets 000000.
        Assert.Equal("000001", objComum.RetornaCodigoPlano("000002"))
        Assert.Equal("000000", objComum.RetornaCodigoPlano("000003"))
    End Sub

    <Fact>
    Public Sub RetornaRazaoSocialFornecedorClienteSoComEmpresa()
        For Each strTabela As String In {"fornecedores (empresa, fornecedor", "clientes (empresa, cliente"}
            ' The table text carries the table name and its first two columns, and ",
            ' razaosocial)" closes the list. Two rows share code 7 through @p2: one with empresa
            ' "" and "Sem Empresa", the other with empresa 000001 and "Sete".
            Executa("ERP", "insert into " & strTabela & ", razaosocial) values (@p0, @p2, @p3), (@p1, @p2, @p4)", "", "000001", 7, "Sem Empresa", "Sete")
        Next

        ' Before a company is set in the filter, neither lookup returns a name for code 7.
        Assert.Equal("", objComum.RetornaRazaoSocialFornecedor(7))
        Assert.Equal("", objComum.RetornaRazaoSocialCliente(7))

        FiltroInfo.Empresa = "000001"
        FiltroInfo.Exercicio = 2024
        ' With the company and exercise set, code 7 resolves to the 000001 row.
        Assert.Equal("Sete", objComum.RetornaRazaoSocialFornecedor(7))
        Assert.Equal("Sete", objComum.RetornaRazaoSocialCliente(7))
    End Sub

End Class
