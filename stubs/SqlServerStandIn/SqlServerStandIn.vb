' Stands in for Microsoft SQL Server and its ADO.NET provider (System.Data.SqlClient) on machines
' that have no SQL Server. Registered in the exe's config under system.data/DbProviderFactories
' with its own invariant name (the appSettings key SQLServerProvider names it for DataAccess), it
' hands every call on to Npgsql and a local PostgreSQL (stubs/pg.sh), and carries out SQL Server's
' "BACKUP DATABASE name TO DISK = 'path'" with pg_dump writing to that path.

''' <summary>
''' The factory that DbProviderFactories.GetFactory returns through the public shared Instance
''' field. Connections and commands are Npgsql's, wrapped so that ExecuteNonQuery sees every
''' command text, whether the command comes from here or from the connection.
''' </summary>
Public NotInheritable Class SqlServerStandInFactory
    Inherits DbProviderFactory

    Public Shared ReadOnly Instance As New SqlServerStandInFactory

    Public Overrides Function CreateConnection() As DbConnection
        Return New StandInConnection(New NpgsqlConnection)
    End Function
    Public Overrides Function CreateCommand() As DbCommand
        Return New StandInCommand(New NpgsqlCommand, Nothing)
    End Function
    ''' <summary>
    ''' A plain adapter: Npgsql's own adapter accepts only its own command type.
    ''' </summary>
    Public Overrides Function CreateDataAdapter() As DbDataAdapter
        Return New StandInDataAdapter
    End Function
    Public Overrides Function CreateParameter() As DbParameter
        Return New NpgsqlParameter
    End Function
    Public Overrides Function CreateConnectionStringBuilder() As DbConnectionStringBuilder
        Return New NpgsqlConnectionStringBuilder
    End Function
End Class

Public NotInheritable Class StandInDataAdapter
    Inherits DbDataAdapter
End Class

''' <summary>
''' An NpgsqlConnection whose CreateCommand gives a StandInCommand. The connection string is
''' Npgsql's (Host, Port, Database, Username, Password).
''' </summary>
Public NotInheritable Class StandInConnection
    Inherits DbConnection
    Friend ReadOnly Inner As NpgsqlConnection

    Public Sub New(ByVal Conn As NpgsqlConnection)
        Inner = Conn
    End Sub

    Public Overrides Property ConnectionString As String
        Get
            Return Inner.ConnectionString
        End Get
        Set(value As String)
            Inner.ConnectionString = value
        End Set
    End Property
    Public Overrides ReadOnly Property Database As String
        Get
            Return Inner.Database
        End Get
    End Property
    Public Overrides ReadOnly Property DataSource As String
        Get
            Return Inner.DataSource
        End Get
    End Property
    Public Overrides ReadOnly Property ServerVersion As String
        Get
            Return Inner.ServerVersion
        End Get
    End Property
    Public Overrides ReadOnly Property State As ConnectionState
        Get
            Return Inner.State
        End Get
    End Property
    Public Overrides Sub ChangeDatabase(databaseName As String)
        Inner.ChangeDatabase(databaseName)
    End Sub
    Public Overrides Sub Open()
        Inner.Open()
    End Sub
    Public Overrides Sub Close()
        Inner.Close()
    End Sub
    Protected Overrides Function BeginDbTransaction(isolationLevel As IsolationLevel) As DbTransaction
        Return Inner.BeginTransaction(isolationLevel)
    End Function
    Protected Overrides Function CreateDbCommand() As DbCommand
        Return New StandInCommand(Inner.CreateCommand, Me)
    End Function
    Protected Overrides Sub Dispose(disposing As Boolean)
        If disposing Then Inner.Dispose()
        MyBase.Dispose(disposing)
    End Sub
End Class

''' <summary>
''' An NpgsqlCommand that carries out BACKUP DATABASE itself in ExecuteNonQuery and hands every
''' other call on unchanged.
''' </summary>
Public NotInheritable Class StandInCommand
    Inherits DbCommand
    Private ReadOnly Inner As NpgsqlCommand
    Private mConnection As DbConnection

    ' BACKUP DATABASE <name> TO DISK = '<path>', in any case, with '' for a quote in the path.
    Private Shared ReadOnly BackUpPattern As New Regex("^\s*BACKUP\s+DATABASE\s+(\S+)\s+TO\s+DISK\s*=\s*'((?:[^']|'')*)'\s*;?\s*$", RegexOptions.IgnoreCase)

    Public Sub New(ByVal Cmd As NpgsqlCommand, ByVal Conn As DbConnection)
        Inner = Cmd
        mConnection = Conn
    End Sub

    Public Overrides Property CommandText As String
        Get
            Return Inner.CommandText
        End Get
        Set(value As String)
            Inner.CommandText = value
        End Set
    End Property
    Public Overrides Property CommandTimeout As Integer
        Get
            Return Inner.CommandTimeout
        End Get
        Set(value As Integer)
            Inner.CommandTimeout = value
        End Set
    End Property
    Public Overrides Property CommandType As CommandType
        Get
            Return Inner.CommandType
        End Get
        Set(value As CommandType)
            Inner.CommandType = value
        End Set
    End Property
    Public Overrides Property UpdatedRowSource As UpdateRowSource
        Get
            Return Inner.UpdatedRowSource
        End Get
        Set(value As UpdateRowSource)
            Inner.UpdatedRowSource = value
        End Set
    End Property
    Public Overrides Property DesignTimeVisible As Boolean
        Get
            Return Inner.DesignTimeVisible
        End Get
        Set(value As Boolean)
            Inner.DesignTimeVisible = value
        End Set
    End Property
    ''' <summary>
    ''' Takes a StandInConnection or a bare NpgsqlConnection.
    ''' </summary>
    Protected Overrides Property DbConnection As DbConnection
        Get
            Return mConnection
        End Get
        Set(value As DbConnection)
            mConnection = value
            If TypeOf value Is StandInConnection Then
                Inner.Connection = CType(value, StandInConnection).Inner
            Else
                Inner.Connection = value
            End If
        End Set
    End Property
    Protected Overrides ReadOnly Property DbParameterCollection As DbParameterCollection
        Get
            Return Inner.Parameters
        End Get
    End Property
    Protected Overrides Property DbTransaction As DbTransaction
        Get
            Return Inner.Transaction
        End Get
        Set(value As DbTransaction)
            Inner.Transaction = value
        End Set
    End Property
    Public Overrides Sub Cancel()
        Inner.Cancel()
    End Sub
    Public Overrides Sub Prepare()
        Inner.Prepare()
    End Sub
    Protected Overrides Function CreateDbParameter() As DbParameter
        Return Inner.CreateParameter
    End Function
    Protected Overrides Function ExecuteDbDataReader(behavior As CommandBehavior) As DbDataReader
        Return Inner.ExecuteReader(behavior)
    End Function
    Public Overrides Function ExecuteScalar() As Object
        Return Inner.ExecuteScalar
    End Function
    Public Overrides Function ExecuteNonQuery() As Integer
        Dim m As Match = BackUpPattern.Match(Inner.CommandText)
        If m.Success Then
            Return BackUpDatabase(m.Groups(1).Value, m.Groups(2).Value.Replace("''", "'"))
        End If
        Return Inner.ExecuteNonQuery
    End Function
    Protected Overrides Sub Dispose(disposing As Boolean)
        If disposing Then Inner.Dispose()
        MyBase.Dispose(disposing)
    End Sub

    ''' <summary>
    ''' pg_dump writes the database, in its custom format (pg_restore reads it), to the path, as SQL
    ''' Server writes its backup file itself. The name folds to lower case as an unquoted name does
    ''' in PostgreSQL; backslashes in the path become '/'. Host, port, user and password come from
    ''' the command's connection string. Returns -1 as SQL Server does for a statement that touches
    ''' no rows; a failed dump throws with pg_dump's message.
    ''' </summary>
    Private Function BackUpDatabase(ByVal DBName As String, ByVal FilePath As String) As Integer
        Dim csb As New NpgsqlConnectionStringBuilder(Inner.Connection.ConnectionString)
        Dim sFile As String = FilePath.Replace("\", "/")
        Dim psi As New ProcessStartInfo("pg_dump", String.Format("-Fc -h ""{0}"" -p {1} -U ""{2}"" -f ""{3}"" ""{4}""", csb.Host, csb.Port, csb.Username, sFile, DBName.ToLowerInvariant))
        psi.UseShellExecute = False
        psi.RedirectStandardError = True
        If csb.Password <> "" Then psi.EnvironmentVariables("PGPASSWORD") = csb.Password
        Using p As Process = Process.Start(psi)
            Dim sErr As String = p.StandardError.ReadToEnd
            p.WaitForExit()
            If p.ExitCode <> 0 Then
                ' pg_dump may leave an empty file behind; SQL Server leaves none.
                IO.File.Delete(sFile)
                Throw New Exception("BACKUP DATABASE failed: " & sErr.Trim)
            End If
        End Using
        Return -1
    End Function
End Class
