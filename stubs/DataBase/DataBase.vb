' Stand-in for the maker's data-access library (DataBase.Modelo, DataBase.DAL, DataBase.BLL),
' which no registry serves. It does the real work over MySql.Data: DataBaseDAL against the ERP
' database and DataBaseBLL against the portal database, each connection read from the program's
' settings (the connection strings "ERP" and "Portal" of its .config file).
Imports System.Configuration
Imports System.Globalization

Namespace Modelo

    ''' <summary>
    ''' Kind of value ToSQL writes as a literal.
    ''' </summary>
    Public Enum EnuTipoSQL
        varchar = 1
        numeric = 2
        [integer] = 3
        [boolean] = 4
        Texto = 5
        Data = 6
    End Enum

    Public Class DataBaseInfo
        ''' <summary>
        ''' Name of the ERP database that DataBaseDAL reads.
        ''' </summary>
        Public Shared ReadOnly Property BancoDados As String
            Get
                Return New MySqlConnectionStringBuilder(Conexao("ERP")).Database
            End Get
        End Property

        Friend Shared Function Conexao(pstrNome As String) As String
            Dim objConexao As ConnectionStringSettings = ConfigurationManager.ConnectionStrings(pstrNome)
            If objConexao Is Nothing Then Throw New ConfigurationErrorsException("Conexão '" & pstrNome & "' não configurada.")
            Return objConexao.ConnectionString
        End Function

        ''' <summary>
        ''' The literal of a value in MariaDB's SQL: Nothing is null, text is quoted with its quotes
        ''' and backslashes escaped, dates are 'yyyy-MM-dd', booleans 1 or 0.
        ''' </summary>
        Friend Shared Function ToSQL(penuTipo As EnuTipoSQL, pobjValor As Object) As String
            If pobjValor Is Nothing OrElse pobjValor Is DBNull.Value Then Return "null"
            Select Case penuTipo
                Case EnuTipoSQL.integer, EnuTipoSQL.numeric
                    Return Convert.ToDecimal(pobjValor).ToString(CultureInfo.InvariantCulture)
                Case EnuTipoSQL.boolean
                    Return If(Convert.ToBoolean(pobjValor), "1", "0")
                Case EnuTipoSQL.Data
                    Return "'" & Convert.ToDateTime(pobjValor).ToString("yyyy-MM-dd", CultureInfo.InvariantCulture) & "'"
                Case Else
                    Return "'" & Convert.ToString(pobjValor).Replace("\", "\\").Replace("'", "''") & "'"
            End Select
        End Function
    End Class

End Namespace

Namespace DAL

    ''' <summary>
    ''' Queries of the ERP database.
    ''' </summary>
    Public Class DataBaseDAL

        ''' <summary>
        ''' The first column of the first row, or Nothing when there is no row or it is null.
        ''' </summary>
        Public Function QuerySimples(pstrSQL As String) As Object
            Return QuerySimples(pstrSQL, New String() {}, New Object() {})
        End Function

        Public Function QuerySimples(pstrSQL As String, pstrNomes As String(), pobjValores As Object()) As Object
            Using objConexao As New MySqlConnection(Modelo.DataBaseInfo.Conexao("ERP"))
                Using objComando As New MySqlCommand(pstrSQL, objConexao)
                    For i As Integer = 0 To pstrNomes.Length - 1
                        objComando.Parameters.AddWithValue(pstrNomes(i), pobjValores(i))
                    Next
                    objConexao.Open()
                    Dim objRetorno As Object = objComando.ExecuteScalar()
                    Return If(objRetorno Is DBNull.Value, Nothing, objRetorno)
                End Using
            End Using
        End Function

        Public Function ToSQL(penuTipo As Modelo.EnuTipoSQL, pobjValor As Object) As String
            Return Modelo.DataBaseInfo.ToSQL(penuTipo, pobjValor)
        End Function

    End Class

End Namespace

Namespace BLL

    ''' <summary>
    ''' Commands and readers over the portal database.
    ''' </summary>
    Public Class DataBaseBLL

        Public Function CriaComandoMySql(pstrSQL As String) As MySqlCommand
            Return New MySqlCommand(pstrSQL, New MySqlConnection(Modelo.DataBaseInfo.Conexao("Portal")))
        End Function

        ''' <summary>
        ''' Opens the command's connection; closing the reader closes it.
        ''' </summary>
        Public Function CriaDataReaderMySql(pobjComando As MySqlCommand) As MySqlDataReader
            pobjComando.Connection.Open()
            Return pobjComando.ExecuteReader(CommandBehavior.CloseConnection)
        End Function

        Public Function ToSQL(penuTipo As Modelo.EnuTipoSQL, pobjValor As Object) As String
            Return Modelo.DataBaseInfo.ToSQL(penuTipo, pobjValor)
        End Function

    End Class

End Namespace
