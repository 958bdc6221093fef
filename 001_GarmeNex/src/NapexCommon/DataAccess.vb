Imports System.Configuration
Imports System.Data.Common

Namespace Global.NapexCommon

    ''' <summary>
    ''' Runs SQL text against one database through the ADO.NET provider registered for its type.
    ''' SQLServer and MSSQL use the invariant name in appSettings "SQLServerProvider" (default
    ''' System.Data.SqlClient); SQLCE uses System.Data.SqlServerCe.4.0. Calls on one instance are
    ''' serialised, so it can be shared between threads.
    ''' </summary>
    Public Class DataAccess

        Public Enum enumDBType
            SQLServer
            MSSQL
            SQLCE
        End Enum

        Private mFactory As DbProviderFactory
        Private mConnection As DbConnection
        Private mKeepConnectionOpen As Boolean

        ''' <summary>
        ''' Opens the connection once, so a bad connection string or an unreachable server throws
        ''' here. Unless KeepConnectionOpen is set, it is closed again and each call opens its own.
        ''' </summary>
        Public Sub New(ByVal DBType As enumDBType, ByVal ConnectionString As String, Optional ByVal KeepConnectionOpen As Boolean = False)
            Dim ProviderName As String = "System.Data.SqlServerCe.4.0"
            If DBType <> enumDBType.SQLCE Then
                ProviderName = If(ConfigurationManager.AppSettings("SQLServerProvider"), "System.Data.SqlClient")
            End If
            mFactory = DbProviderFactories.GetFactory(ProviderName)
            mConnection = mFactory.CreateConnection()
            mConnection.ConnectionString = ConnectionString
            mKeepConnectionOpen = KeepConnectionOpen
            Run(Of Object)(Nothing, Nothing, Nothing)
        End Sub

        ''' <summary>
        ''' Returns the rows of the statement's result in Tables(0). Values are the statement's
        ''' parameters @p0, @p1...
        ''' </summary>
        Public Function ExecuteQuery(ByVal Sql As String, ByVal ParamArray Values() As Object) As DataSet
            Return Run(Sql, Values, Function(Cmd)
                                Dim Result As New DataSet
                                Dim Adapter As DbDataAdapter = mFactory.CreateDataAdapter()
                                Adapter.SelectCommand = Cmd
                                Adapter.Fill(Result)
                                Return Result
                            End Function)
        End Function

        ''' <summary>
        ''' Returns the number of rows the statement touched. Values are its parameters @p0, @p1...
        ''' </summary>
        Public Function ExecuteNonQuery(ByVal Sql As String, ByVal ParamArray Values() As Object) As Integer
            Return Run(Sql, Values, Function(Cmd) Cmd.ExecuteNonQuery())
        End Function

        ''' <summary>
        ''' Returns the first column of the first row, or Nothing when there is no row.
        ''' </summary>
        Public Function ExecuteScalar(ByVal Sql As String) As Object
            Return Run(Sql, New Object() {}, Function(Cmd) Cmd.ExecuteScalar())
        End Function

        ''' <summary>
        ''' Opens the connection if needed and hands Work a command holding Sql and Values as its
        ''' parameters @p0, @p1...; with no Work it only opens. Errors reach the caller as the
        ''' provider throws them.
        ''' </summary>
        Private Function Run(Of T)(ByVal Sql As String, ByVal Values() As Object, ByVal Work As Func(Of DbCommand, T)) As T
            SyncLock mConnection
                Try
                    If mConnection.State <> ConnectionState.Open Then mConnection.Open()
                    If Work Is Nothing Then Return Nothing
                    Using Cmd As DbCommand = mConnection.CreateCommand()
                        Cmd.CommandText = Sql
                        For i As Integer = 0 To Values.Length - 1
                            Dim Parameter As DbParameter = Cmd.CreateParameter()
                            Parameter.ParameterName = "@p" & i
                            Parameter.Value = If(Values(i), DBNull.Value)
                            Cmd.Parameters.Add(Parameter)
                        Next
                        Return Work(Cmd)
                    End Using
                Finally
                    If Not mKeepConnectionOpen Then mConnection.Close()
                End Try
            End SyncLock
        End Function

    End Class

End Namespace
