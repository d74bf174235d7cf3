' Declares the contract for an agent's data layer: parameter loading, logging, configuration
' reading and export, a grid build over four GridView instances, update, import and declaration
' runs against a connection, executable cleanup, and formatting helpers. ByRef parameters let
' implementations hand a new object back to the caller.
Imports System.Data.SqlClient
Imports Agente.Modelo
Imports Comum.Modelo
Imports DevExpress.XtraGrid.Views

Public Interface IAgente

  Sub LeituraParametros(ByRef pInfoAgentes As AgentesInfo)

  ''' <summary>
  ''' The list is passed ByRef, so an implementation may replace the caller's list itself rather
  ''' than only adding entries to it.
  ''' </summary>
  Sub GeraLog(ByRef pLog As List(Of LogInfo), pstrTexto As String)

  Sub EscreveLog(pLog As List(Of LogInfo), pExtensao As EnuLogExtensao)

  Sub EscreveLog(pstrLog As String)

  Function BuscaConfiguracoes(ByRef pInfoAgentes As AgentesInfo) As ConfiguracoesInfo

  Sub ExportaConfiguracoes(pConfiguracoes As ConfiguracoesInfo, pstrArquivo As String)

  ''' <summary>
  ''' Only the control is ByRef; the four views are passed by value, so only the control reference
  ''' can be replaced for the caller.
  ''' </summary>
  Sub MontaGrid(ByRef pGridControl As DevExpress.XtraGrid.GridControl,
                pAgenteGridView As DevExpress.XtraGrid.Views.Grid.GridView,
                pConexoesGridView As DevExpress.XtraGrid.Views.Grid.GridView,
                pAcoesGridView As DevExpress.XtraGrid.Views.Grid.GridView,
                pDetalhesGridView As DevExpress.XtraGrid.Views.Grid.GridView,
                pAgente As GridAgenteInfo
               )

  Sub Atualizacao(pConexao As ConfiguracoesConexaoInfo)

  Sub Importacao(pConexao As ConfiguracoesConexaoInfo, pImportacao As ConfiguracoesImportacaoProjetoInfo)

  Sub Declaracao(pConexao As ConfiguracoesConexaoInfo, pDeclaracao As ConfiguracoesDeclaracaoProjetoInfo)

  Sub ApagaExecutaveis()

  Function VerificaSeChegouAHora(pstrData As String, pstrHora As String) As Boolean

  Function CompletaString(pstrString As String, pintQuantidade As Short, pstrTextoCompletar As String) As String

  Function ToMask(penuTipo As EnuMascaraGrid, pobjConteudo As Object) As String

  Function RetornaDadosAgente(pstrCnpj As String) As AgentesInfo

End Interface
