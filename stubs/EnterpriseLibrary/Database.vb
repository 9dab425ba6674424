' Stand-in for the Enterprise Library data block (Microsoft.Practices.EnterpriseLibrary.Data, not
' served on NuGet): the members clsDataAccess calls. The SQL Server database it names is a SQLite
' file, "<initial catalog>.db" in the folder that "data source" names, run through Mono.Data.Sqlite.
' Commands come in as T-SQL; Translate turns the parts SQLite lacks into its own dialect, and
' errors come back in SQL Server's words where the program reads them.
Imports System.Data.Common
Imports System.Data.SqlClient
Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite

Namespace Microsoft.Practices.EnterpriseLibrary.Data
    Public MustInherit Class Database
        Private ReadOnly dbFile As String

        Protected Sub New(ByVal connectionString As String)
            Dim builder As New SqlConnectionStringBuilder(connectionString)
            dbFile = Path.Combine(builder.DataSource, builder.InitialCatalog & ".db")
        End Sub

        ''' <summary>An open connection on the database file; the caller closes it.</summary>
        Public Function CreateConnection() As DbConnection
            ' Unlike Enterprise Library, whose CreateConnection hands back a connection not yet
            ' opened for the caller to Open, this stub opens the connection itself, and it throws
            ' when the database file is missing instead of failing at Open.
            If Not File.Exists(dbFile) Then
                Throw New InvalidOperationException("Cannot open database """ & Path.GetFileNameWithoutExtension(dbFile) & """ requested by the login. The login failed.")
            End If
            Dim cn As New SqliteConnection("Data Source=" & dbFile & ";Version=3;")
            cn.Open()
            Return cn
        End Function

        Public Function GetSqlStringCommand(ByVal query As String) As DbCommand
            Return New SqlCommand(query) With {.CommandType = CommandType.Text}
        End Function

        Public Function GetStoredProcCommand(ByVal storedProcedureName As String) As DbCommand
            Return New SqlCommand(storedProcedureName) With {.CommandType = CommandType.StoredProcedure}
        End Function

        Public Function ExecuteNonQuery(ByVal commandType As CommandType, ByVal commandText As String) As Integer
            Return ExecuteNonQuery(New SqlCommand(commandText) With {.CommandType = commandType})
        End Function

        Public Function ExecuteNonQuery(ByVal command As DbCommand) As Integer
            Using cn = CreateConnection(), cmd = ToSqlite(command, cn, Nothing)
                Return Run(Function() cmd.ExecuteNonQuery())
            End Using
        End Function

        Public Function ExecuteNonQuery(ByVal command As DbCommand, ByVal transaction As DbTransaction) As Integer
            Using cmd = ToSqlite(command, transaction.Connection, transaction)
                Return Run(Function() cmd.ExecuteNonQuery())
            End Using
        End Function

        Public Function ExecuteScalar(ByVal commandType As CommandType, ByVal commandText As String) As Object
            Return ExecuteScalar(New SqlCommand(commandText) With {.CommandType = commandType})
        End Function

        Public Function ExecuteScalar(ByVal command As DbCommand) As Object
            Using cn = CreateConnection(), cmd = ToSqlite(command, cn, Nothing)
                Return Run(Function() cmd.ExecuteScalar())
            End Using
        End Function

        Public Function ExecuteReader(ByVal commandType As CommandType, ByVal commandText As String) As IDataReader
            Return ExecuteReader(New SqlCommand(commandText) With {.CommandType = commandType})
        End Function

        ''' <summary>The reader closes its connection when it is closed.</summary>
        Public Function ExecuteReader(ByVal command As DbCommand) As IDataReader
            Dim cn = CreateConnection()
            Dim cmd = ToSqlite(command, cn, Nothing)
            Return Run(Function() cmd.ExecuteReader(CommandBehavior.CloseConnection))
        End Function

        Public Function ExecuteDataSet(ByVal commandType As CommandType, ByVal commandText As String) As DataSet
            Return ExecuteDataSet(New SqlCommand(commandText) With {.CommandType = commandType})
        End Function

        Public Function ExecuteDataSet(ByVal command As DbCommand) As DataSet
            Dim ds As New DataSet
            LoadDataSet(command, ds, New String() {})
            Return ds
        End Function

        Public Function ExecuteDataSet(ByVal command As DbCommand, ByVal transaction As DbTransaction) As DataSet
            Dim ds As New DataSet
            Using cmd = ToSqlite(command, transaction.Connection, transaction), adapter As New SqliteDataAdapter(cmd)
                Run(Function() adapter.Fill(ds))
            End Using
            Return ds
        End Function

        Public Sub LoadDataSet(ByVal command As DbCommand, ByVal dataSet As DataSet, ByVal tableNames As String())
            Using cn = CreateConnection(), cmd = ToSqlite(command, cn, Nothing), adapter As New SqliteDataAdapter(cmd)
                For i As Integer = 0 To tableNames.Length - 1
                    adapter.TableMappings.Add(If(i = 0, "Table", "Table" & i), tableNames(i))
                Next
                Run(Function() adapter.Fill(dataSet))
            End Using
        End Sub

        ''' <summary>A SQLite command with the translated text and the command's parameters, by name.</summary>
        Private Shared Function ToSqlite(ByVal command As DbCommand, ByVal cn As DbConnection, ByVal transaction As DbTransaction) As SqliteCommand
            ' Stored procedure commands always throw here, worded as SQL Server's
            ' missing-procedure error, whereas Enterprise Library runs them on SQL Server.
            If command.CommandType = CommandType.StoredProcedure Then
                Throw New NotSupportedException("Could not find stored procedure '" & command.CommandText & "'.")
            End If
            Dim text As String = Translate(command.CommandText)
            AddCatalog(text, cn)
            Dim cmd As New SqliteCommand(text, CType(cn, SqliteConnection), CType(transaction, SqliteTransaction))
            For Each p As DbParameter In command.Parameters
                Dim name As String = If(p.ParameterName.StartsWith("@"), p.ParameterName, "@" & p.ParameterName)
                ' A parameter whose Value is Nothing goes to SQLite as NULL, while SqlClient
                ' treats such a parameter as not supplied.
                cmd.Parameters.AddWithValue(name, If(p.Value Is Nothing, DBNull.Value, p.Value))
            Next
            Return cmd
        End Function

        ''' <summary>T-SQL into SQLite: the forms the program sends that SQLite reads otherwise.</summary>
        Public Shared Function Translate(ByVal sql As String) As String
            Dim s As String = sql
            s = Regex.Replace(s, "\bSERVERPROPERTY\s*\(\s*'machinename'\s*\)", "'" & Environment.MachineName.Replace("'", "''") & "'", RegexOptions.IgnoreCase)
            s = Regex.Replace(s, "\bGETDATE\s*\(\s*\)", "datetime('now','localtime')", RegexOptions.IgnoreCase)
            s = Regex.Replace(s, "\bISNULL\s*\(", "IFNULL(", RegexOptions.IgnoreCase)
            s = Regex.Replace(s, "\b(dbo|\[dbo\])\.", "", RegexOptions.IgnoreCase)
            s = Regex.Replace(s, "(?<![\w'])N'", "'")
            Dim top As Match = Regex.Match(s, "^\s*SELECT\s+(DISTINCT\s+)?TOP\s*\(?\s*(\d+)\s*\)?\s", RegexOptions.IgnoreCase)
            If top.Success Then
                s = "SELECT " & top.Groups(1).Value & s.Substring(top.Length).TrimEnd().TrimEnd(";"c) & " LIMIT " & top.Groups(2).Value
            End If
            Return s
        End Function

        ''' <summary>SQL Server's catalog tables, as views of this file's schema, for a command that reads them.</summary>
        Private Shared Sub AddCatalog(ByVal text As String, ByVal cn As DbConnection)
            If Not Regex.IsMatch(text, "\bsys(objects|columns|indexes)\b", RegexOptions.IgnoreCase) Then Return
            Dim views As New List(Of String) From {
                "CREATE TEMP VIEW IF NOT EXISTS sysobjects AS SELECT rowid AS id, name COLLATE NOCASE AS name, CASE type WHEN 'table' THEN 'U' WHEN 'view' THEN 'V' ELSE 'K' END COLLATE NOCASE AS xtype, 0 AS parent_obj FROM main.sqlite_master WHERE type IN ('table','view')",
                "CREATE TEMP VIEW IF NOT EXISTS syscolumns AS SELECT m.rowid AS id, p.name COLLATE NOCASE AS name, p.cid + 1 AS colid, 0 AS IsComputed FROM main.sqlite_master m JOIN pragma_table_info(m.name) p WHERE m.type = 'table'",
                "DROP TABLE IF EXISTS temp.sysindexes",
                "CREATE TEMP TABLE sysindexes (id INTEGER, indid INTEGER, rowcnt INTEGER)"}
            Using cmd As New SqliteCommand("SELECT rowid, name FROM main.sqlite_master WHERE type = 'table' AND name NOT LIKE 'sqlite%'", CType(cn, SqliteConnection))
                Using dr = cmd.ExecuteReader()
                    While dr.Read()
                        views.Add("INSERT INTO sysindexes SELECT " & dr.GetInt64(0) & ", 0, COUNT(*) FROM main.[" & dr.GetString(1) & "]")
                    End While
                End Using
            End Using
            For Each v In views
                Using cmd As New SqliteCommand(v, CType(cn, SqliteConnection))
                    cmd.ExecuteNonQuery()
                End Using
            Next
        End Sub

        ''' <summary>Runs a command, and words a constraint error as SQL Server does.</summary>
        Private Shared Function Run(Of T)(ByVal work As Func(Of T)) As T
            Try
                Return work()
            Catch ex As SqliteException
                Dim m As Match = Regex.Match(ex.Message, "(UNIQUE|PRIMARY KEY) constraint failed: (\w+)\.")
                If m.Success Then
                    Throw New DataException("Violation of PRIMARY KEY constraint 'PK_" & m.Groups(2).Value & "'. Cannot insert duplicate key in object 'dbo." & m.Groups(2).Value & "'.", ex)
                End If
                ' Every SQLite failure surfaces as a DataException wrapping the SqliteException,
                ' not as the SqlException that Enterprise Library passes on from SQL Server.
                Throw New DataException(ex.Message, ex)
            End Try
        End Function
    End Class
End Namespace

Namespace Microsoft.Practices.EnterpriseLibrary.Data.Sql
    Public Class SqlDatabase
        Inherits Database

        Public Sub New(ByVal connectionString As String)
            MyBase.New(connectionString)
        End Sub
    End Class
End Namespace
