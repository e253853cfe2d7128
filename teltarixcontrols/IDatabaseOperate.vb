' Declares the database operations an implementing class must supply: building, opening, closing
' and destroying a connection from a DbConnectionStringBuilder, then creating commands, adapters
' and transactions and filling DataTables from commands.
Imports System.Data.Common
Imports System.Data.SqlClient

'----------------------------------------------------------------------------------------------------
'機能      :データベース操作
'-------------------------------------------------------------------------------
Public Interface IDatabaseOperate
    Sub CloseConnection(Optional ByVal wMdbFlg As Boolean = False)
    Function ConcatDatabaseName(ByRef strTableName As String) As String
    Sub CreatConnection(ByVal bldBuilder As DbConnectionStringBuilder)
    Sub DestroyConnection()
    Sub Dispose()
    Function GetDataAdapter(ByVal cmdCommand As DbCommand) As DbDataAdapter
    Function GetDataCommand(ByRef strSql As String) As DbCommand
    Function GetDataTable(ByVal cmdCommand As DbCommand) As DataTable
    ''' <summary>
    ''' Expects an array of SqlClient SqlParameter objects rather than the provider-neutral
    ''' DbParameter types used elsewhere.
    ''' </summary>
    Function GetDataTableParam(ByVal cmdCommand As DbCommand, ByVal pSqlParameter As SqlParameter()) As DataTable
    Function GetDataTransaction(ByVal enmLevel As IsolationLevel) As DbTransaction
    Sub OpenConnection(Optional ByVal wMdbFlg As Boolean = False)
End Interface
