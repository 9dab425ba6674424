' Wraps Enterprise Library Database calls against SQL Server and drives the exchange of XML change
' sets with a remote data service. Most data helpers come in pairs: one takes a ready Database,
' the other builds a SqlDatabase from a connection string on each call. Parameter lists go onto
' the command and are refilled from it afterwards, so output values reach the caller.
' SysncDataToLocal imports incoming XML and SaveDataToRemoteLocation sends outgoing XML; both go
' through SaveData and end by deleting the Outboxdata row or raising its IsResponse count.
' GLOBAL_HashTable and LocalHash hold the shared connection, GUID and hash state.
Option Explicit On

Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System.Data.SqlClient
Public Class clsDataAccess

    ''' <summary>
    ''' Builds a new SqlDatabase on each call and caches nothing, so each string-based overload
    ''' works on a Database made just for that call.
    ''' </summary>
    Private Shared Function CreateConnection(ByVal sConnString As String) As Database
        Return New SqlDatabase(sConnString)
    End Function

    ''' <summary>
    ''' Puts a SQL Server identifier in brackets and doubles any closing bracket inside it, so a
    ''' name such as a]b becomes [a]]b] and cannot end the identifier early. GetforeignDetail uses
    ''' it for table and column names read from the catalog, because names cannot be passed as
    ''' parameters.
    ''' </summary>
    Private Shared Function QuoteIdentifier(ByVal name As String) As String
        Return "[" & name.Replace("]", "]]") & "]"
    End Function
#Region "ExecuteNonQuery"

    ''' <summary>
    ''' Runs the text through the library's own ExecuteNonQuery with the library's default command
    ''' timeout, so no 600-second timeout is set here. Returns the affected-row count reported by
    ''' the driver.
    ''' </summary>
    Public Shared Function ExecuteNonQuery(ByVal cnTemp As Database, ByVal sCommandText As String) As Integer
        ExecuteNonQuery = cnTemp.ExecuteNonQuery(CommandType.Text, sCommandText)
    End Function

    ''' <summary>
    ''' Works like the Database form but builds its own SqlDatabase and sets CommandTimeout to 10 *
    ''' 60 = 600 seconds. Setting cmd and cnTemp to Nothing afterwards only drops the local
    ''' references.
    ''' </summary>
    Public Shared Function ExecuteNonQuery(ByVal sConnString As String, ByVal sCommandText As String) As Integer
        Dim cnTemp As Database = CreateConnection(sConnString)
        Dim cmd As System.Data.Common.DbCommand = cnTemp.GetSqlStringCommand(sCommandText)
        cmd.CommandTimeout = 10 * 60
        ExecuteNonQuery = cnTemp.ExecuteNonQuery(cmd)
        cmd = Nothing
        cnTemp = Nothing

    End Function

    ''' <summary>
    ''' Runs a stored procedure with the caller's SqlParameter objects. After the call the list is
    ''' emptied and refilled from cmd.Parameters, so the caller holds the same parameter objects in
    ''' the command's order, with output and return values filled in. A null or empty name throws
    ''' before any command is built, and database errors propagate.
    ''' </summary>
    Public Shared Function ExecuteNonQuery(ByVal cnTemp As Database, ByVal spName As String, ByVal sqlParams As IList(Of System.Data.SqlClient.SqlParameter)) As Integer
        ExecuteNonQuery = 0
        If String.IsNullOrEmpty(spName) Then
            Throw New ArgumentException("Stored procedure name cannot be null or empty string.")
        End If
        Using cmd As System.Data.Common.DbCommand = cnTemp.GetStoredProcCommand(spName)
            cmd.CommandTimeout = 10 * 60 ' 10 Mins
            ' For a stored procedure SqlClient binds parameters by name, so the order of the list
            ' does not affect which argument gets which value.
            For Each param As SqlParameter In sqlParams
                cmd.Parameters.Add(param)
            Next
            ExecuteNonQuery = cnTemp.ExecuteNonQuery(cmd)

            ' The list must be writable, because it is cleared here and rebuilt from the command
            ' collection below.
            sqlParams.Clear()

            For Each param As SqlParameter In cmd.Parameters
                sqlParams.Add(param)
            Next
        End Using

    End Function

    ''' <summary>
    ''' Connection-string twin of the overload above. It uses a fresh SqlDatabase, the same
    ''' 600-second timeout and the same clear-and-refill of sqlParams, and exceptions propagate to
    ''' the caller.
    ''' </summary>
    Public Shared Function ExecuteNonQuery(ByVal sConnString As String, ByVal spName As String, ByVal sqlParams As IList(Of System.Data.SqlClient.SqlParameter)) As Integer
        ExecuteNonQuery = 0
        If String.IsNullOrEmpty(spName) Then
            Throw New ArgumentException("Stored procedure name cannot be null or empty string.")
        End If
        Dim cnTemp As Database = CreateConnection(sConnString)
        Using cmd As System.Data.Common.DbCommand = cnTemp.GetStoredProcCommand(spName)
            cmd.CommandTimeout = 10 * 60 ' 10 Mins
            For Each param As SqlParameter In sqlParams
                cmd.Parameters.Add(param)
            Next
            ExecuteNonQuery = cnTemp.ExecuteNonQuery(cmd)

            sqlParams.Clear()

            For Each param As SqlParameter In cmd.Parameters
                sqlParams.Add(param)
            Next
        End Using
        cnTemp = Nothing
    End Function

    ''' <summary>
    ''' Dispatches parameterless commands. When IsStoredProc is True it passes an empty list to the
    ''' stored-procedure overload; otherwise it runs the text with the library default timeout.
    ''' Empty or null text throws ArgumentException first.
    ''' </summary>
    Public Shared Function ExecuteNonQuery(ByVal cnTemp As Database, ByVal IsStoredProc As Boolean, ByVal sCommandText As String) As Integer
        If String.IsNullOrEmpty(sCommandText) Then
            Throw New ArgumentException("Sql Command Name cannot be null or empty string.")
        End If
        Dim i As Integer = 0
        Dim sql As New List(Of SqlParameter)
        If IsStoredProc = True Then
            i = ExecuteNonQuery(cnTemp, sCommandText, sql)
            Return i
        End If
        i = ExecuteNonQuery(cnTemp, sCommandText)
        ExecuteNonQuery = i
    End Function

    ''' <summary>
    ''' String form of the dispatcher. Both branches build their own SqlDatabase and use the
    ''' 600-second timeout.
    ''' </summary>
    Public Shared Function ExecuteNonQuery(ByVal sConnString As String, ByVal IsStoredProc As Boolean, ByVal sCommandText As String) As Integer
        If String.IsNullOrEmpty(sCommandText) Then
            Throw New ArgumentException("Sql Command Name cannot be null or empty string.")
        End If
        Dim i As Integer = 0
        Dim sql As New List(Of SqlParameter)
        If IsStoredProc = True Then
            i = ExecuteNonQuery(sConnString, sCommandText, sql)
            Return i
        End If
        i = ExecuteNonQuery(sConnString, sCommandText)
        ExecuteNonQuery = i
    End Function

    ''' <summary>
    ''' Runs either a stored procedure or parameterised text with the same parameter round trip.
    ''' Only the text branch is handled here; the stored-procedure branch goes to the three-argument
    ''' overload, which checks the name again.
    ''' </summary>
    Public Shared Function ExecuteNonQuery(ByVal cnTemp As Database, ByVal isStoredProc As Boolean, ByVal sCommandText As String, ByVal sqlParams As IList(Of System.Data.SqlClient.SqlParameter)) As Integer
        ExecuteNonQuery = 0
        If String.IsNullOrEmpty(sCommandText) Then
            Throw New ArgumentException("Command name cannot be null or empty string.")
        End If
        If isStoredProc = True Then
            ExecuteNonQuery = ExecuteNonQuery(cnTemp, sCommandText, sqlParams)
        Else
            ' Text commands with parameters go through GetSqlStringCommand, so the names in
            ' sqlParams must match the @ placeholders written in sCommandText.
            Using cmd As System.Data.Common.DbCommand = cnTemp.GetSqlStringCommand(sCommandText)
                cmd.CommandTimeout = 10 * 60 ' 10 Mins
                For Each param As SqlParameter In sqlParams
                    cmd.Parameters.Add(param)
                Next
                ExecuteNonQuery = cnTemp.ExecuteNonQuery(cmd)

                sqlParams.Clear()

                For Each param As SqlParameter In cmd.Parameters
                    sqlParams.Add(param)
                Next
            End Using
        End If
    End Function

    ''' <summary>
    ''' Connection-string form of the dispatcher with no Try. SaveDataToInbox calls it with
    ''' isStoredProc False, so any insert failure here reaches that caller's Catch.
    ''' </summary>
    Public Shared Function ExecuteNonQuery(ByVal sConnString As String, ByVal isStoredProc As Boolean, ByVal sCommandText As String, ByVal sqlParams As IList(Of System.Data.SqlClient.SqlParameter)) As Integer
        ExecuteNonQuery = 0
        If String.IsNullOrEmpty(sCommandText) Then
            Throw New ArgumentException("Command name cannot be null or empty string.")
        End If
        If isStoredProc = True Then
            ExecuteNonQuery = ExecuteNonQuery(sConnString, sCommandText, sqlParams)
        Else
            Dim cnTemp As Database = CreateConnection(sConnString)
            Using cmd As System.Data.Common.DbCommand = cnTemp.GetSqlStringCommand(sCommandText)
                cmd.CommandTimeout = 10 * 60 ' 10 Mins
                For Each param As SqlParameter In sqlParams
                    cmd.Parameters.Add(param)
                Next
                ExecuteNonQuery = cnTemp.ExecuteNonQuery(cmd)

                sqlParams.Clear()

                For Each param As SqlParameter In cmd.Parameters
                    sqlParams.Add(param)
                Next
            End Using

            cnTemp = Nothing
        End If
    End Function

#End Region

#Region "ExecuteReader"

    ''' <summary>
    ''' Returns an open reader. The library keeps the connection open until the reader is closed, so
    ''' the caller must close or dispose it. The library default timeout applies.
    ''' </summary>
    Public Shared Function ExecuteReader(ByVal cnTemp As Database, ByVal sCommandText As String) As IDataReader
        ExecuteReader = cnTemp.ExecuteReader(CommandType.Text, sCommandText)
    End Function

    ''' <summary>
    ''' Builds its own SqlDatabase and a 600-second command. The returned reader carries the
    ''' connection, so nothing is closed here.
    ''' </summary>
    Public Shared Function ExecuteReader(ByVal sConnString As String, ByVal sCommandText As String) As IDataReader
        Dim cnTemp As Database = CreateConnection(sConnString)
        Dim cmd As System.Data.Common.DbCommand = cnTemp.GetSqlStringCommand(sCommandText)
        cmd.CommandTimeout = 10 * 60
        ExecuteReader = cnTemp.ExecuteReader(cmd)
        cmd = Nothing
        cnTemp = Nothing
    End Function

    ''' <summary>
    ''' Stored-procedure reader with the parameter round trip. The whole body sits in a Try whose
    ''' Catch does nothing, so a bad name, a missing procedure or a SQL error all come back as
    ''' Nothing. Callers must test the result for Nothing rather than catch an exception.
    ''' </summary>
    Public Shared Function ExecuteReader(ByVal cnTemp As Database, ByVal spName As String, ByVal sqlParams As IList(Of System.Data.SqlClient.SqlParameter)) As IDataReader
        ExecuteReader = Nothing

        Try
            If String.IsNullOrEmpty(spName) Then
                Throw New ArgumentException("Stored procedure name cannot be null or empty string.")
            End If
            Using cmd As System.Data.Common.DbCommand = cnTemp.GetStoredProcCommand(spName)
                cmd.CommandTimeout = 10 * 60 ' 10 Mins
                For Each param As SqlParameter In sqlParams
                    cmd.Parameters.Add(param)
                Next
                ExecuteReader = cnTemp.ExecuteReader(cmd)

                sqlParams.Clear()

                For Each param As SqlParameter In cmd.Parameters
                    sqlParams.Add(param)
                Next
            End Using
        Catch ex As Exception
        End Try
    End Function

    ''' <summary>
    ''' Connection-string twin with the same result: Nothing on any failure.
    ''' </summary>
    Public Shared Function ExecuteReader(ByVal sConnString As String, ByVal spName As String, ByVal sqlParams As IList(Of System.Data.SqlClient.SqlParameter)) As IDataReader
        ExecuteReader = Nothing
        Try

            If String.IsNullOrEmpty(spName) Then
                Throw New ArgumentException("Stored procedure name cannot be null or empty string.")
            End If
            Dim cnTemp As Database = CreateConnection(sConnString)
            Using cmd As System.Data.Common.DbCommand = cnTemp.GetStoredProcCommand(spName)
                cmd.CommandTimeout = 10 * 60 ' 10 Mins
                For Each param As SqlParameter In sqlParams
                    cmd.Parameters.Add(param)
                Next
                ExecuteReader = cnTemp.ExecuteReader(cmd)
                sqlParams.Clear()
                For Each param As SqlParameter In cmd.Parameters
                    sqlParams.Add(param)
                Next
            End Using
            cnTemp = Nothing

        Catch ex As Exception
        End Try
    End Function

    ''' <summary>
    ''' Dispatcher for readers. Its argument check also sits inside the Try, so even an empty
    ''' command text yields Nothing instead of an exception.
    ''' </summary>
    Public Shared Function ExecuteReader(ByVal cnTemp As Database, ByVal IsStoredProc As Boolean, ByVal sCommandText As String, ByVal sqlParams As IList(Of System.Data.SqlClient.SqlParameter)) As IDataReader
        ExecuteReader = Nothing
        Try

            If String.IsNullOrEmpty(sCommandText) Then
                Throw New ArgumentException("Command name cannot be null or empty string.")
            End If
            If IsStoredProc = True Then
                ExecuteReader = ExecuteReader(cnTemp, sCommandText, sqlParams)
                ' Exit Function keeps the stored-procedure reader already assigned to
                ' ExecuteReader.
                Exit Function
            Else
                Using cmd As System.Data.Common.DbCommand = cnTemp.GetSqlStringCommand(sCommandText)
                    cmd.CommandTimeout = 10 * 60 ' 10 Mins
                    For Each param As SqlParameter In sqlParams
                        cmd.Parameters.Add(param)
                    Next
                    ExecuteReader = cnTemp.ExecuteReader(cmd)

                    sqlParams.Clear()

                    For Each param As SqlParameter In cmd.Parameters
                        sqlParams.Add(param)
                    Next
                End Using
            End If


        Catch ex As Exception
        End Try
    End Function

    ''' <summary>
    ''' Connection-string dispatcher. Both branches return Nothing on failure in the same way.
    ''' </summary>
    Public Shared Function ExecuteReader(ByVal sConnString As String, ByVal IsStoredProc As Boolean, ByVal sCommandText As String, ByVal sqlParams As IList(Of System.Data.SqlClient.SqlParameter)) As IDataReader
        ExecuteReader = Nothing
        Try
            If String.IsNullOrEmpty(sCommandText) Then
                Throw New ArgumentException("Command name cannot be null or empty string.")
            End If
            If IsStoredProc = True Then
                ExecuteReader = ExecuteReader(sConnString, sCommandText, sqlParams)
                Exit Function
            Else
                Dim cnTemp As Database = CreateConnection(sConnString)
                Using cmd As System.Data.Common.DbCommand = cnTemp.GetSqlStringCommand(sCommandText)
                    cmd.CommandTimeout = 10 * 60 ' 10 Mins
                    For Each param As SqlParameter In sqlParams
                        cmd.Parameters.Add(param)
                    Next
                    ExecuteReader = cnTemp.ExecuteReader(cmd)
                    sqlParams.Clear()
                    For Each param As SqlParameter In cmd.Parameters
                        sqlParams.Add(param)
                    Next
                End Using
                cnTemp = Nothing
            End If
        Catch ex As Exception
        End Try
    End Function

#End Region

#Region "ExecuteScalar"

    ''' <summary>
    ''' Scalar over plain text with the library default timeout. The result is the first column of
    ''' the first row, or Nothing when the command returns no rows.
    ''' </summary>
    Public Shared Function ExecuteScalar(ByVal cnTemp As Database, ByVal commandText As String) As Object
        ExecuteScalar = cnTemp.ExecuteScalar(CommandType.Text, commandText)
    End Function

    ''' <summary>
    ''' 600-second scalar on a SqlDatabase built for this call.
    ''' </summary>
    Public Shared Function ExecuteScalar(ByVal sConnString As String, ByVal commandText As String) As Object
        Dim cnTemp As Database = CreateConnection(sConnString)
        Dim cmd As System.Data.Common.DbCommand = cnTemp.GetSqlStringCommand(commandText)
        cmd.CommandTimeout = 10 * 60
        ExecuteScalar = cnTemp.ExecuteScalar(cmd)
        cmd = Nothing
        cnTemp = Nothing
    End Function

    ''' <summary>
    ''' Stored-procedure scalar with the parameter round trip. Any exception, including the
    ''' empty-name ArgumentException thrown inside the Try, ends in Nothing.
    ''' </summary>
    Public Shared Function ExecuteScalar(ByVal cnTemp As Database, ByVal spName As String, ByVal sqlParams As IList(Of System.Data.SqlClient.SqlParameter)) As Object
        ExecuteScalar = Nothing
        Try
            If String.IsNullOrEmpty(spName) Then
                Throw New ArgumentException("Stored procedure name cannot be null or empty string.")
            End If
            Using cmd As System.Data.Common.DbCommand = cnTemp.GetStoredProcCommand(spName)
                cmd.CommandTimeout = 10 * 60 ' 10 Mins
                For Each param As SqlParameter In sqlParams
                    cmd.Parameters.Add(param)
                Next
                ExecuteScalar = cnTemp.ExecuteScalar(cmd)

                sqlParams.Clear()

                For Each param As SqlParameter In cmd.Parameters
                    sqlParams.Add(param)
                Next
            End Using
        Catch ex As Exception
        End Try
    End Function

    ''' <summary>
    ''' Connection-string twin with the same result: Nothing on any failure.
    ''' </summary>
    Public Shared Function ExecuteScalar(ByVal sConnString As String, ByVal spName As String, ByVal sqlParams As IList(Of System.Data.SqlClient.SqlParameter)) As Object
        ExecuteScalar = Nothing
        Try
            If String.IsNullOrEmpty(spName) Then
                Throw New ArgumentException("Stored procedure name cannot be null or empty string.")
            End If
            Dim cnTemp As Database = CreateConnection(sConnString)
            Using cmd As System.Data.Common.DbCommand = cnTemp.GetStoredProcCommand(spName)
                cmd.CommandTimeout = 10 * 60 ' 10 Mins
                For Each param As SqlParameter In sqlParams
                    cmd.Parameters.Add(param)
                Next
                ExecuteScalar = cnTemp.ExecuteScalar(cmd)
                sqlParams.Clear()

                For Each param As SqlParameter In cmd.Parameters
                    sqlParams.Add(param)
                Next

            End Using

            cnTemp = Nothing
        Catch ex As Exception

        End Try
    End Function

    ''' <summary>
    ''' Runs a stored procedure but returns the value of the parameter named strOutput, not the
    ''' scalar result; the scalar is read and then overwritten. strOutput must name a parameter in
    ''' sqlParams, or the collection indexer throws. Unlike its neighbours it has no Try, so any
    ''' failure propagates.
    ''' </summary>
    Public Shared Function ExecuteScalar(ByVal sConnString As String, ByVal spName As String, ByVal sqlParams As IList(Of System.Data.SqlClient.SqlParameter), ByVal strOutput As String) As Object
        ExecuteScalar = Nothing
        If String.IsNullOrEmpty(spName) Then
            Throw New ArgumentException("Stored procedure name cannot be null or empty string.")
        End If
        Dim cnTemp As Database = CreateConnection(sConnString)
        Dim outputValue As Object = Nothing
        Using cmd As System.Data.Common.DbCommand = cnTemp.GetStoredProcCommand(spName)
            cmd.CommandTimeout = 10 * 60 ' 10 Mins
            For Each param As SqlParameter In sqlParams
                cmd.Parameters.Add(param)
            Next
            outputValue = cnTemp.ExecuteScalar(cmd)

            ' Read after ExecuteScalar, so the procedure has already written the output value.
            outputValue = cmd.Parameters(strOutput).Value
            sqlParams.Clear()

            For Each param As SqlParameter In cmd.Parameters
                sqlParams.Add(param)
            Next
        End Using

        cnTemp = Nothing
        Return outputValue
    End Function

    ''' <summary>
    ''' Scalar dispatcher with no Try of its own. The stored-procedure branch returns Nothing on
    ''' failure, taken from the overload it calls, while errors in the text branch propagate to the
    ''' caller.
    ''' </summary>
    Public Shared Function ExecuteScalar(ByVal cnTemp As Database, ByVal isStoredProc As Boolean, ByVal sCommandText As String, ByVal sqlParams As IList(Of System.Data.SqlClient.SqlParameter)) As Object
        ExecuteScalar = Nothing
        If String.IsNullOrEmpty(sCommandText) Then
            Throw New ArgumentException("Command name cannot be null or empty string.")
        End If
        If isStoredProc = True Then
            ExecuteScalar = ExecuteScalar(cnTemp, sCommandText, sqlParams)
        Else
            Using cmd As System.Data.Common.DbCommand = cnTemp.GetSqlStringCommand(sCommandText)
                cmd.CommandTimeout = 10 * 60 ' 10 Mins
                For Each param As SqlParameter In sqlParams
                    cmd.Parameters.Add(param)
                Next
                ExecuteScalar = cnTemp.ExecuteScalar(cmd)

                sqlParams.Clear()

                For Each param As SqlParameter In cmd.Parameters
                    sqlParams.Add(param)
                Next
            End Using
        End If
    End Function

    ''' <summary>
    ''' Connection-string dispatcher. Both branches sit inside a Try, so every failure, including
    ''' empty text, returns Nothing.
    ''' </summary>
    Public Shared Function ExecuteScalar(ByVal sConnString As String, ByVal isStoredProc As Boolean, ByVal sCommandText As String, ByVal sqlParams As IList(Of System.Data.SqlClient.SqlParameter)) As Object
        ExecuteScalar = Nothing
        Try
            If String.IsNullOrEmpty(sCommandText) Then
                Throw New ArgumentException("Command name cannot be null or empty string.")
            End If
            If isStoredProc = True Then
                ExecuteScalar = ExecuteScalar(sConnString, sCommandText, sqlParams)
                Exit Function
            End If
            Dim cnTemp As Database = CreateConnection(sConnString)
            Using cmd As System.Data.Common.DbCommand = cnTemp.GetSqlStringCommand(sCommandText)
                cmd.CommandTimeout = 10 * 60 ' 10 Mins
                For Each param As SqlParameter In sqlParams
                    cmd.Parameters.Add(param)
                Next
                ExecuteScalar = cnTemp.ExecuteScalar(cmd)

                sqlParams.Clear()

                For Each param As SqlParameter In cmd.Parameters
                    sqlParams.Add(param)
                Next
            End Using

            cnTemp = Nothing
        Catch ex As Exception
        End Try
    End Function

#End Region

#Region "ExecuteDataSet"

    ''' <summary>
    ''' Fills a new DataSet from plain text, one table per result set, using the library default
    ''' timeout.
    ''' </summary>
    Public Shared Function ExecuteDataSet(ByVal cnTemp As Database, ByVal sCommandText As String) As DataSet
        ExecuteDataSet = cnTemp.ExecuteDataSet(CommandType.Text, sCommandText)
    End Function

    Public Shared Function ExecuteDataSet(ByVal sConnString As String, ByVal sCommandText As String) As DataSet
        Dim cnTemp As Database = CreateConnection(sConnString)
        ' The cast to SqlCommand holds because a SqlDatabase hands out SqlCommand objects.
        Dim cmd As SqlCommand = CType(cnTemp.GetSqlStringCommand(sCommandText), SqlCommand)
        cmd.CommandTimeout = 10 * 60
        ExecuteDataSet = cnTemp.ExecuteDataSet(cmd)
        cmd = Nothing
        cnTemp = Nothing
    End Function

    ''' <summary>
    ''' Stored-procedure DataSet with the parameter round trip. ds stays Nothing on any failure, so
    ''' callers must check it before reading Tables.
    ''' </summary>
    Public Shared Function ExecuteDataSet(ByVal cnTemp As Database, ByVal spName As String, ByVal sqlParams As IList(Of System.Data.SqlClient.SqlParameter)) As DataSet
        Dim ds As DataSet = Nothing
        Try
            If String.IsNullOrEmpty(spName) Then
                Throw New ArgumentException("Stored procedure name cannot be null or empty string.")
            End If
            Using cmd As System.Data.Common.DbCommand = cnTemp.GetStoredProcCommand(spName)
                cmd.CommandTimeout = 10 * 60 ' 10 Mins
                For Each param As SqlParameter In sqlParams
                    cmd.Parameters.Add(param)
                Next
                ds = cnTemp.ExecuteDataSet(cmd)

                sqlParams.Clear()

                For Each param As SqlParameter In cmd.Parameters
                    sqlParams.Add(param)
                Next
            End Using
        Catch ex As Exception
        End Try
        Return ds
    End Function

    ''' <summary>
    ''' Connection-string twin that returns Nothing on any failure.
    ''' </summary>
    Public Shared Function ExecuteDataSet(ByVal sConnString As String, ByVal spName As String, ByVal sqlParams As IList(Of System.Data.SqlClient.SqlParameter)) As DataSet
        Dim ds As DataSet = Nothing
        Try
            If String.IsNullOrEmpty(spName) Then
                Throw New ArgumentException("Stored procedure name cannot be null or empty string.")
            End If
            Dim cnTemp As Database = CreateConnection(sConnString)
            Using cmd As System.Data.Common.DbCommand = cnTemp.GetStoredProcCommand(spName)
                cmd.CommandTimeout = 10 * 60 ' 10 Mins
                For Each param As SqlParameter In sqlParams
                    cmd.Parameters.Add(param)
                Next
                ds = cnTemp.ExecuteDataSet(cmd)

                sqlParams.Clear()

                For Each param As SqlParameter In cmd.Parameters
                    sqlParams.Add(param)
                Next
            End Using
            cnTemp = Nothing
        Catch ex As Exception
        End Try
        Return ds
    End Function

    ''' <summary>
    ''' Dispatcher with no empty-text check. Exit Try leaves the stored-procedure result in ds and
    ''' goes straight to Return. Failures in the text branch also end in Nothing.
    ''' </summary>
    Public Shared Function ExecuteDataSet(ByVal cnTemp As Database, ByVal IsStoredProc As Boolean, ByVal sCommandText As String, ByVal sqlParams As IList(Of System.Data.SqlClient.SqlParameter)) As DataSet
        Dim ds As DataSet = Nothing
        Try
            If IsStoredProc = True Then
                ds = ExecuteDataSet(cnTemp, sCommandText, sqlParams)
                Exit Try
            End If
            Dim cmd As SqlClient.SqlCommand = CType(cnTemp.GetSqlStringCommand(sCommandText), SqlClient.SqlCommand)
            cmd.CommandTimeout = 10 * 60 ' 10 Mins
            For Each param As SqlClient.SqlParameter In sqlParams
                cmd.Parameters.Add(param)
            Next
            ds = cnTemp.ExecuteDataSet(cmd)

            sqlParams.Clear()

            For Each param As SqlClient.SqlParameter In cmd.Parameters
                sqlParams.Add(param)
            Next
        Catch ex As Exception
        End Try
        Return ds
    End Function

    ''' <summary>
    ''' Connection-string dispatcher with no Try. The stored-procedure branch returns Nothing on
    ''' failure, but a text failure such as a syntax error propagates. GetforeignDetail calls this
    ''' with False, so its query errors land in its own Catch.
    ''' </summary>
    Public Shared Function ExecuteDataSet(ByVal sConnString As String, ByVal IsStoredProc As Boolean, ByVal sCommandText As String, ByVal sqlParams As IList(Of System.Data.SqlClient.SqlParameter)) As DataSet
        ExecuteDataSet = Nothing
        If IsStoredProc = True Then
            ExecuteDataSet = ExecuteDataSet(sConnString, sCommandText, sqlParams)
            Exit Function
        End If
        Dim cnTemp As Database = CreateConnection(sConnString)
        Dim cmd As SqlClient.SqlCommand = CType(cnTemp.GetSqlStringCommand(sCommandText), SqlClient.SqlCommand)
        cmd.CommandTimeout = 10 * 60 ' 10 Mins
        For Each param As SqlClient.SqlParameter In sqlParams
            cmd.Parameters.Add(param)
        Next
        ExecuteDataSet = cnTemp.ExecuteDataSet(cmd)

        sqlParams.Clear()

        For Each param As SqlClient.SqlParameter In cmd.Parameters
            sqlParams.Add(param)
        Next
        cnTemp = Nothing


    End Function
#End Region

#Region "LoadDataSet"
    ''' <summary>
    ''' Fills the caller's DataSet from text and names the result sets in order from tableName. For
    ''' example, a batch of two SELECTs with {"Orders","Lines"} fills tables Orders and Lines. All
    ''' three arguments are checked first, and database errors propagate.
    ''' </summary>
    Public Shared Sub LoadDataSet(ByVal cnTemp As Database, ByVal sCommandText As String, ByVal dataset As DataSet, ByVal tableName() As String)
        If String.IsNullOrEmpty(sCommandText) Then
            Throw New ArgumentException("Sql Command Text cannot be null or empty string.")
        End If

        If dataset Is Nothing Then
            Throw New ArgumentNullException("Dataset cannot be null.")
        End If

        If tableName Is Nothing Then
            Throw New ArgumentException("Table names cannot be null.")
        End If

        Using cmd As System.Data.Common.DbCommand = cnTemp.GetSqlStringCommand(sCommandText)
            cmd.CommandTimeout = 10 * 60 ' 10 Mins
            cnTemp.LoadDataSet(cmd, dataset, tableName)
        End Using
    End Sub

    ''' <summary>
    ''' Connection-string twin with the same checks and a 600-second timeout.
    ''' </summary>
    Public Shared Sub LoadDataSet(ByVal sConnString As String, ByVal sCommandText As String, ByVal dataset As DataSet, ByVal tableName() As String)
        If String.IsNullOrEmpty(sCommandText) Then
            Throw New ArgumentException("Sql Command Text cannot be null or empty string.")
        End If

        If dataset Is Nothing Then
            Throw New ArgumentNullException("Dataset cannot be null.")
        End If

        If tableName Is Nothing Then
            Throw New ArgumentException("Table names cannot be null.")
        End If
        Dim cnTemp As Database = CreateConnection(sConnString)
        Using cmd As System.Data.Common.DbCommand = cnTemp.GetSqlStringCommand(sCommandText)
            cmd.CommandTimeout = 10 * 60 ' 10 Mins
            cnTemp.LoadDataSet(cmd, dataset, tableName)
        End Using
        cnTemp = Nothing
    End Sub

    ''' <summary>
    ''' Stored-procedure load with the parameter round trip. The argument checks sit inside the Try,
    ''' so a null dataset or table list ends silently and the DataSet is not touched.
    ''' </summary>
    Public Shared Sub LoadDataSet(ByVal cnTemp As Database, ByVal spName As String, ByVal sqlParams As IList(Of System.Data.SqlClient.SqlParameter), ByVal dataset As DataSet, ByVal tableName() As String)
        Try
            If String.IsNullOrEmpty(spName) Then
                Throw New ArgumentException("Stored procedure name cannot be null or empty string.")
            End If
            If dataset Is Nothing Then
                Throw New ArgumentNullException("Dataset cannot be null.")
            End If
            If tableName Is Nothing Then
                Throw New ArgumentException("Table names cannot be null.")
            End If
            Using cmd As System.Data.Common.DbCommand = cnTemp.GetStoredProcCommand(spName)
                cmd.CommandTimeout = 10 * 60 ' 10 Mins
                For Each param As SqlClient.SqlParameter In sqlParams
                    cmd.Parameters.Add(param)
                Next
                cnTemp.LoadDataSet(cmd, dataset, tableName)

                sqlParams.Clear()

                For Each param As SqlClient.SqlParameter In cmd.Parameters
                    sqlParams.Add(param)
                Next
            End Using

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Connection-string twin. Nothing is reported on failure, so the caller only sees which tables
    ''' ended up in the DataSet.
    ''' </summary>
    Public Shared Sub LoadDataSet(ByVal sConnString As String, ByVal spName As String, ByVal sqlParams As IList(Of System.Data.SqlClient.SqlParameter), ByVal dataset As DataSet, ByVal tableName() As String)
        Try
            If String.IsNullOrEmpty(spName) Then
                Throw New ArgumentException("Stored procedure name cannot be null or empty string.")
            End If
            If dataset Is Nothing Then
                Throw New ArgumentNullException("Dataset cannot be null.")
            End If
            If tableName Is Nothing Then
                Throw New ArgumentException("Table names cannot be null.")
            End If
            Dim cnTemp As Database = CreateConnection(sConnString)
            Using cmd As System.Data.Common.DbCommand = cnTemp.GetStoredProcCommand(spName)
                cmd.CommandTimeout = 10 * 60 ' 10 Mins
                For Each param As SqlClient.SqlParameter In sqlParams
                    cmd.Parameters.Add(param)
                Next
                cnTemp.LoadDataSet(cmd, dataset, tableName)

                sqlParams.Clear()

                For Each param As SqlClient.SqlParameter In cmd.Parameters
                    sqlParams.Add(param)
                Next
            End Using
            cnTemp = Nothing
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Dispatcher: the stored-procedure branch goes to the overload above, and the text branch runs
    ''' parameterised SQL with the same round trip. Every failure on either branch is absorbed, and
    ''' the caller gets no signal.
    ''' </summary>
    Public Shared Sub LoadDataSet(ByVal cnTemp As Database, ByVal isStoredProc As Boolean, ByVal sCommandText As String, ByVal sqlParams As IList(Of System.Data.SqlClient.SqlParameter), ByVal dataset As DataSet, ByVal tableName() As String)
        Dim cmd As System.Data.Common.DbCommand = Nothing
        Try
            If String.IsNullOrEmpty(sCommandText) Then
                Throw New ArgumentException("Command Text name cannot be null or empty string.")
            End If
            If dataset Is Nothing Then
                Throw New ArgumentNullException("Dataset cannot be null.")
            End If
            If tableName Is Nothing Then
                Throw New ArgumentException("Table names cannot be null.")
            End If
            If isStoredProc = True Then
                LoadDataSet(cnTemp, sCommandText, sqlParams, dataset, tableName)
                Exit Sub
            End If

            cmd = cnTemp.GetSqlStringCommand(sCommandText)
            cmd.CommandTimeout = 10 * 60 ' 10 Mins
            For Each param As SqlClient.SqlParameter In sqlParams
                cmd.Parameters.Add(param)
            Next
            cnTemp.LoadDataSet(cmd, dataset, tableName)

            sqlParams.Clear()

            For Each param As SqlClient.SqlParameter In cmd.Parameters
                sqlParams.Add(param)
            Next

            cmd = Nothing
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Connection-string dispatcher that absorbs every failure in the same way.
    ''' </summary>
    Public Shared Sub LoadDataSet(ByVal sConnString As String, ByVal isStoredProc As Boolean, ByVal sCommandText As String, ByVal sqlParams As IList(Of System.Data.SqlClient.SqlParameter), ByVal dataset As DataSet, ByVal tableName() As String)
        Dim cmd As System.Data.Common.DbCommand = Nothing
        Dim cnTemp As Database = Nothing
        Try
            If String.IsNullOrEmpty(sCommandText) Then
                Throw New ArgumentException("Command Text name cannot be null or empty string.")
            End If
            If dataset Is Nothing Then
                Throw New ArgumentNullException("Dataset cannot be null.")
            End If
            If tableName Is Nothing Then
                Throw New ArgumentException("Table names cannot be null.")
            End If
            If isStoredProc = True Then
                LoadDataSet(sConnString, sCommandText, sqlParams, dataset, tableName)
                Exit Sub
            End If

            cnTemp = CreateConnection(sConnString)
            cmd = cnTemp.GetSqlStringCommand(sCommandText)
            cmd.CommandTimeout = 10 * 60 ' 10 Mins
            For Each param As SqlClient.SqlParameter In sqlParams
                cmd.Parameters.Add(param)
            Next
            cnTemp.LoadDataSet(cmd, dataset, tableName)

            sqlParams.Clear()

            For Each param As SqlClient.SqlParameter In cmd.Parameters
                sqlParams.Add(param)
            Next

            cmd = Nothing
            cnTemp = Nothing
        Catch ex As Exception
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' Applies one incoming XML change set, identified by OutBoxID, to the local database and then
    ''' settles the remote Outboxdata row. Checks run in order: an empty element is deleted at once,
    ''' a GUID from another installation is logged and deleted, and a version below 2.0122 must
    ''' match DBVersion exactly. SaveData then applies the set, and its message decides whether the
    ''' row is deleted, counted as tried, left alone, or whether missing referenced rows are fetched
    ''' and the import restarted.
    ''' </summary>
    Public Shared Function SysncDataToLocal(ByVal xElement As XElement, ByVal OutBoxID As Double, ByVal isResponse As Integer, ByRef RDSError As Boolean, ByVal bUpdateLocation As Boolean, ByVal iPriority As Integer) As Boolean
        Dim fetchCount As Integer = 0
' fetchCount is declared above Start so a restart keeps its value.
Start:
        ' RDSError is reset on each pass. Within this function only the GetforeignDetail call can
        ' change it afterwards.
        RDSError = False
        Dim message As String = ""
        SysncDataToLocal = False
        ' A set with no child elements has nothing to apply, so the outbox row is deleted straight
        ' away with the version check on.
        If xElement.HasElements = False Then
            SysncDataToLocal = SendDeleteXML(OutBoxID, message, True, bUpdateLocation)
            Exit Function
        End If
        ' The GUID check runs only when a local GUID is set and the element carries a GUID
        ' attribute. An empty incoming GUID or an exact match passes. Any other value is logged
        ' together with the element, and the row is deleted with versionCheck False.
        If GLOBAL_HashTable(HTKey.MLGUID) <> "" And xElement.Attributes("GUID").Any Then
            If xElement.Attribute("GUID").Value = "" Then
            ElseIf GLOBAL_HashTable(HTKey.MLGUID) = xElement.Attribute("GUID").Value Then
            Else
                logger.Log(My.Resources.BraviRia.GUIDMismatch1 & " " & "(" & GLOBAL_HashTable(HTKey.MLGUID) & " : " & xElement.Attribute("GUID").Value & ")" & My.Resources.BraviRia.GUIDMismatch2, LogType.Sync)

                logger.Log(xElement.ToString, LogType.Sync)
                SysncDataToLocal = SendDeleteXML(OutBoxID, message, False, bUpdateLocation)
                Exit Function
            End If
        End If
        If Not xElement.Attribute("Version") Is Nothing Then
            ' Val reads the leading number of the attribute; "2.0110" gives 2.011, which is below
            ' 2.0122, so the text must equal DBVersion. A version of 2.0122 or above skips this
            ' test here, though SaveData is still called with checkVersion True.
            If Val(xElement.Attribute("Version").Value) < 2.0122 Then
                If xElement.Attribute("Version").Value = MdlDataSendReceive.DBVersion Then
                Else
                    logger.Log(My.Resources.BraviRia.ErrorinImport & ": " & My.Resources.BraviRia.VersionMismatch & " : " & MdlDataSendReceive.DBVersion & " " & My.Resources.BraviRia.andIncomingVersion & " : " & xElement.Attribute("Version").Value & "", LogType.Sync)
                    logger.Log(xElement.ToString, LogType.Sync)
                    SysncDataToLocal = SendDeleteXML(OutBoxID, message, False, bUpdateLocation)
                    Exit Function

                End If
            End If
        End If
        ' A fresh client for this import; SaveData closes it when it is done.
        Dim clientSave As New IxrinixService.Service1Client()
#Region "Save Data"
        UpdateLocationData(xElement, False, True, -1)
        ' bshowError is False in this call, so foreign key failures come back in message without
        ' being logged by SaveData. The element goes by value, kept for the fetch and the restart.
        SysncDataToLocal = SaveData(clientSave, True, message, (xElement), False,,,,,,,, True, False, False, 600, 1, False, True, False, False, False, True, iPriority)
#End Region
        If SysncDataToLocal = False Then
            ' These messages mark a connection or endpoint failure rather than bad data. The
            ' thread waits 5 * 1000 * 60 = 300000 ms, five minutes, then returns False and leaves
            ' the outbox row as it is.
            If message.Contains("establishing a connection to SQL Server") Or
                    message.Contains("transport-level error") Or message.Contains("incorrect address or SOAP action") Or
                    message.Contains("endpoint listening") Or message.Contains("Login failed for user") Then
                Threading.Thread.Sleep(5 * 1000 * 60)
                SysncDataToLocal = False
                logger.Log(message, LogType.Sync)

                Exit Function
            End If
            ' Only on a repeat attempt (isResponse above 0), and only once per pass, is a foreign
            ' key failure answered by fetching the referenced rows from head office. A successful
            ' fetch resets fetchCount and restarts the whole import, so each successful fetch allows
            ' another pass.
            If isResponse > 0 Then
                If fetchCount = 0 Then
                    If message.Contains("FOREIGN KEY") Then
                        If GetforeignDetail(message.ToString, xElement, RDSError) Then
                            fetchCount = 0
                            GoTo Start
                        End If
                        fetchCount = 1
                        GoTo LASTIF
                    End If
                End If
            End If
            ' VB gives And higher precedence than Or, so this reads as primary key OR unique key
            ' OR (duplicate row AND unique index). A duplicate is treated as already applied: the
            ' result becomes True and LASTIF deletes the outbox row.
            If message.Contains("Violation of PRIMARY KEY") Or
                    message.Contains("Violation of UNIQUE KEY constraint") Or
                    message.Contains("Cannot insert duplicate key row in object") And
                    message.Contains("with unique index") Then

                SysncDataToLocal = True
                logger.Log(My.Resources.BraviRia.DeletingDuplicateXML + "during receive", LogType.Sync)

            Else
                ' On a repeat attempt the error is logged and the row deleted. On the first
                ' attempt the row's IsResponse is raised by one, so it is above zero from then on.
                ' The result of that remote update becomes this function's return value.
                If isResponse > 0 Then
                    logger.Log(message, LogType.Sync)
                    SysncDataToLocal = SendDeleteXML(OutBoxID, message, True, bUpdateLocation)
                Else
                    SysncDataToLocal = UpdateIsResponse(OutBoxID, message, bUpdateLocation)
                End If
                Exit Function
            End If
        End If
' Reached on success, after a duplicate, or after a failed fetch. A failed fetch leaves the result
' False, so the row is neither deleted nor counted.
LASTIF:
        If SysncDataToLocal = True Then
            SysncDataToLocal = SendDeleteXML(OutBoxID, message, True, bUpdateLocation)
        End If
    End Function
    ''' <summary>
    ''' Sends a one-statement change set to the remote service that deletes Outboxdata row OutBoxID;
    ''' OutBoxID 42 gives "Delete From Outboxdata where ID=42". When bSendUpdate is True,
    ''' UpdateLocationData starts the element first, so its content goes in the same call.
    ''' versionCheck becomes SaveData's checkVersion, and message receives the service's error text.
    ''' </summary>
    Public Shared Function SendDeleteXML(ByVal OutBoxID As Double, ByRef message As String, ByVal versionCheck As Boolean, ByVal bSendUpdate As Boolean) As Boolean
        SendDeleteXML = False
        Dim clientSave As New IxrinixService.Service1Client()
        Dim xElement As System.Xml.Linq.XElement = Nothing
        ' SetRemoteAccess(1, "") supplies the client that is actually used, replacing the one just
        ' constructed.
        clientSave = MdlDataSendReceive.SetRemoteAccess(1, "")
        If bSendUpdate = True Then
            UpdateLocationData(xElement, False, False, -1)
        End If
        clsXmlUtility.AddXmlForQuery(xElement, "Delete From Outboxdata where ID=" & OutBoxID)
        SendDeleteXML = SaveData(clientSave, True, message, xElement, False,,,,,,,, True, False, False, 600, 1, False, versionCheck, False, False, True, True, 0)
    End Function
    ''' <summary>
    ''' Raises IsResponse by one on the remote outbox row instead of deleting it, so a later import
    ''' of that row sees a value above zero. This update always goes with the version check on.
    ''' </summary>
    Public Shared Function UpdateIsResponse(ByVal OutBoxID As Double, ByRef message As String, ByVal bSendUpdate As Boolean) As Boolean
        UpdateIsResponse = False
        Dim clientSave As New IxrinixService.Service1Client()
        Dim xElement As System.Xml.Linq.XElement = Nothing
        clientSave = MdlDataSendReceive.SetRemoteAccess(1, "")
        If bSendUpdate = True Then
            UpdateLocationData(xElement, False, False, -1)
        End If
        clsXmlUtility.AddXmlForQuery(xElement, "Update Outboxdata SET isResponse=IsResponse+1 where ID=" & OutBoxID)
        UpdateIsResponse = SaveData(clientSave, True, message, xElement, False,,,,,,,, True, False, False, 600, 1, False, True, False, False, True, True, 0)
    End Function
    ''' <summary>
    ''' Sends whatever UpdateLocationData builds for location ID 1, passing bDuringSend through,
    ''' with the version check on and compression used.
    ''' </summary>
    Public Shared Function SendUpdateToRDS(ByRef message As String, ByVal bDuringSend As Boolean) As Boolean

        SendUpdateToRDS = False
        Dim clientSave As New IxrinixService.Service1Client()

        Dim xElement As System.Xml.Linq.XElement = Nothing
        clientSave = MdlDataSendReceive.SetRemoteAccess(1, "")

        UpdateLocationData(xElement, bDuringSend, False, 1)

        SendUpdateToRDS = SaveData(clientSave, True, message, xElement, False,,,,,,,, True, False, False, 600, 1, False, True, False, False, True, True, 0)

    End Function

    ''' <summary>
    ''' Handles a foreign-key failure by finding which referenced rows are missing locally and
    ''' pulling them from the remote side. It parses the constraint name from strError, looks up the
    ''' referencing and referenced table and column in the local catalog, and collects the
    ''' referencing values from ErrorElement. It keeps the values with no local match and asks
    ''' GetRemoteDependency for those rows. It returns the result of saving them, and False when
    ''' nothing is missing, nothing comes back, or any step throws.
    ''' </summary>
    Public Shared Function GetforeignDetail(ByVal strError As String, ByVal ErrorElement As XElement, ByRef RDSError As Boolean) As Boolean
        Try
            Dim iFirstLocation As Integer
            Dim iSecondLocation As Integer
            logger.Log("Reference data not found, trying to fetch data from HO", LogType.Sync)
            ' InStr is 1-based. For a message containing constraint "FK_Order_Customer". the start
            ' is the F, and the loop stops at the closing quote, so Mid takes iSecond - iFirst
            ' characters, exactly FK_Order_Customer. With no FK_ or no closing quote, Mid gets a
            ' zero start or a negative length and throws, which the Catch turns into False.
            iFirstLocation = InStr(strError, "FK_")
            Dim ForeignKey As String = ""
            For i = iFirstLocation To strError.Length
                If Mid(strError, i, 1) = """" Then
                    iSecondLocation = i
                    Exit For
                End If
            Next
            ForeignKey = Mid(strError, iFirstLocation, iSecondLocation - iFirstLocation)
            ' Reads the local catalog tables for that constraint name, joining only on the first
            ' key column pair (rkey1, fkey1). For a multi-column key only that first pair is used,
            ' and only row 0 of the result is read below.
            Dim fkQuery As String = "select cast(f.name  as varchar(255)) as foreign_key_name, cast(c.name as  varchar(255)) as foreign_table , cast(fc.name as varchar(255)) as foreign_column,cast(p.name as varchar(255)) as primary_table , cast(rc.name as varchar(255)) as primary_column " &
                                    "from sysobjects f" &
                                    " inner join sysobjects c on  f.parent_obj = c.id" &
                                    " inner join sysreferences r on f.id =  r.constid" &
                                    " inner join sysobjects p on r.rkeyid = p.id" &
                                    " inner  join syscolumns rc on r.rkeyid = rc.id and r.rkey1 = rc.colid" &
                                    " inner  join syscolumns fc on r.fkeyid = fc.id and r.fkey1 = fc.colid" &
                                    "  left join  syscolumns rc2 on r.rkeyid = rc2.id and r.rkey2 = rc.colid" &
                                    " left join  syscolumns fc2 on r.fkeyid = fc2.id and r.fkey2 = fc.colid" &
                                    " where f.type =  'F' AND F.name = @ForeignKey" &
                                    "  ORDER BY cast(p.name as varchar(255))"
            Dim fkParams As New List(Of SqlParameter)
            fkParams.Add(New SqlParameter("@ForeignKey", ForeignKey))
            Dim ds As New DataSet
            Dim ds2 As New DataSet
            ' Runs as text on the local connection; errors propagate from that overload into this
            ' function's Catch.
            ds = ExecuteDataSet(GLOBAL_HashTable(HTKey.ConnectionString).ToString, False, fkQuery, fkParams)
            If ds.Tables(0).Rows.Count > 0 Then
                Dim strForeignTable As String = ""
                Dim strForeignColumn As String = ""
                Dim strPrimaryTable As String = ""
                Dim strPrimaryColumn As String = ""
                strForeignTable = ds.Tables(0).Rows(0)("foreign_table")
                strForeignColumn = ds.Tables(0).Rows(0)("foreign_column")

                strPrimaryTable = ds.Tables(0).Rows(0)("primary_table")
                strPrimaryColumn = ds.Tables(0).Rows(0)("primary_column")
                logger.Log("Searching for " & strPrimaryColumn & " of " & strPrimaryTable & " at HO", LogType.Sync)


                Dim foreignxml As XElement = Nothing
                Dim strValuesQuery As String = ""
                Dim valueParams As New List(Of SqlParameter)

                ' Collects the referencing values from the failed set. Each child whose Table
                ' attribute matches the referencing table, ignoring case, adds every column child
                ' named after the referencing column. Two rows with 5 and 7 give "Select @Value0
                ' as [CustomerID] UNION Select @Value1 as [CustomerID]", and UNION also drops
                ' repeats. A child with attributes but no Table attribute throws, which ends in
                ' False.
                For Each mainElement As XElement In ErrorElement.Elements
                    If mainElement.HasAttributes Then
                        If mainElement.Attribute("Table").Value.ToLower = strForeignTable.ToLower Then
                            For Each columnElement As XElement In mainElement.Elements
                                If columnElement.Name.ToString.ToLower = strForeignColumn.ToLower Then
                                    Dim paramName As String = "@Value" & valueParams.Count
                                    strValuesQuery = strValuesQuery & IIf(strValuesQuery.Length > 0, " UNION ", "") & "Select " & paramName & " as " & QuoteIdentifier(strForeignColumn)
                                    valueParams.Add(New SqlParameter(paramName, columnElement.Value))
                                End If
                            Next
                        End If
                    End If
                Next
                foreignxml = Nothing

                Dim bAddData As Boolean = False
                Dim query As String = ""
                ' Left-joins the candidate values against the referenced table and keeps those
                ' with no match, which are the keys to fetch. With no candidate values the derived
                ' table is empty text, the query fails, and the Catch returns False.
                query = "Select X." & QuoteIdentifier(strForeignColumn) & " FROM (" & strValuesQuery & ") as X LEFT JOIN " & QuoteIdentifier(strPrimaryTable) & " AS P ON P." & QuoteIdentifier(strPrimaryColumn) & " = X." & QuoteIdentifier(strForeignColumn) & " WHERE P." & QuoteIdentifier(strPrimaryColumn) & " IS NULL"
                ds2 = ExecuteDataSet(GLOBAL_HashTable(HTKey.ConnectionString).ToString, False, query, valueParams)
                If ds2.Tables(0).Rows.Count > 0 Then
                    Dim strValue As String = ""
                    For i As Integer = 0 To ds2.Tables(0).Rows.Count - 1
                        Dim rowValue As Object = ds2.Tables(0).Rows(i)(0)
                        ' Builds an OR filter for GetRemoteDependency. A value is quoted when it
                        ' is not numeric or when the column is productid or customerid, and
                        ' embedded quotes are doubled. Misses 5 and 7 in Customer.CustomerID give
                        ' (Customer.CustomerID='5' OR Customer.CustomerID='7'), while 12 in
                        ' Item.ItemID gives (Item.ItemID=12).
                        Dim quoteChar As String = IIf(Not IsNumeric(rowValue) Or strPrimaryColumn.ToLower = "productid" Or strPrimaryColumn.ToLower = "customerid", "'", "")
                        strValue = strValue & IIf(strValue.Length > 0, " OR ", "(") & strPrimaryTable & "." & strPrimaryColumn & "=" & quoteChar & rowValue.ToString.Replace("'", "''") & quoteChar
                    Next
                    strValue = strValue & ")"
                    GetRemoteDependency(foreignxml, strPrimaryTable, strPrimaryColumn, strValue, RDSError)
                    ' Only a returned element is saved, and its save result becomes the return
                    ' value; the literal "" passed as the ByRef message means the save's error
                    ' text is not kept. If foreignxml stays Nothing, or no value was missing,
                    ' execution falls out of the If blocks and the function returns its default
                    ' False.
                    If Not foreignxml Is Nothing Then
                        Dim clientSave As New IxrinixService.Service1Client()
                        bAddData = SaveData(clientSave, True, "", foreignxml, False,,,,,,,, True, False, False, 600, 1, False, True, False, False, True, True, 0)
                        GetforeignDetail = bAddData

                        logger.Log("Successfully get reference " & strPrimaryColumn & " from HO", LogType.Sync)
                        Exit Function
                    End If
                End If
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function
#Region "Updating user master from Remote location to RDS"
    ''' <summary>
    ''' Fetches the password of UserID 1 from the remote service and writes it into the local
    ''' UserMaster row through InsertUpdateDelete. On success it recomputes LocalHash from UserID,
    ''' Password and the local GUID joined together. SaveData and SaveDataToRemoteLocation call it
    ''' once on a GUID mismatch and then retry. A failed remote call returns False with message set;
    ''' with no row it returns False and leaves message as it was.
    ''' </summary>
    Public Shared Function UpdateUser(ByRef message As String) As Boolean
        UpdateUser = False
        Dim clientSave As New IxrinixService.Service1Client()
        Dim xElement As System.Xml.Linq.XElement = Nothing
        clientSave = MdlDataSendReceive.SetRemoteAccess(1, "")
        Dim query As String = ""
        Dim ds As New DataSet
        query = "Select UserID,Password from UserMaster where UserID=1"
        Try
            ds = DeCompressDataSet(clientSave.ExecuteDataset("", query, 0))
            ' The client is closed only on success; on an exception it is aborted instead, because
            ' a faulted WCF channel cannot be closed normally.
            If clientSave.State <> ServiceModel.CommunicationState.Closed Then
                clientSave.Close()
            End If
        Catch ex As Exception
            clientSave.Abort()
            message = ex.Message
            UpdateUser = False
            Exit Function
        End Try
        If ds.Tables(0).Rows.Count > 0 Then
            message = ""
            ' listColumnNameValue is a shared list. The Password pair is appended to it before
            ' AddXmlForUpdate builds the update for UserID 1.
            listColumnNameValue.Add(New ColumnNameValue("Password", ds.Tables(0).Rows(0)("Password").ToString))
            clsXmlUtility.AddXmlForUpdate(xElement, "UserMaster", listColumnNameValue, " UserID= 1", "UserID", False)
            UpdateUser = InsertUpdateDelete(xElement, False,,,,,,,,, False, False,, False, 1)
            If UpdateUser = True Then
                MdlDataSendReceive.LocalHash = CreateHash(ds.Tables(0).Rows(0)("UserID") & ds.Tables(0).Rows(0)("Password") & GLOBAL_HashTable(HTKey.MLGUID))
            End If
        End If

    End Function
#End Region
    ''' <summary>
    ''' Sends one outbox XML set to the root location and then settles the local Outboxdata row.
    ''' strXML is compressed and sent with LocalHash and DBVersion, and the service's message
    ''' decides what follows. Success, duplicates and version or GUID mismatches delete the row.
    ''' Connection, timeout and socket failures set RDSError and leave the row, and deadlocks wait
    ''' and restart. Other errors delete the row on a repeat attempt or raise IsResponse on the
    ''' first.
    ''' </summary>
    Public Shared Function SaveDataToRemoteLocation(ByVal strXML As String, ByVal iLocationID As Integer, ByVal OutBoxID As Double, ByVal isResponse As Integer, ByRef RDSError As Boolean, ByVal bUpdateLocation As Boolean, Optional iPriority As Integer = 0) As Boolean
        Dim userUpdateCount = 0
' userUpdateCount is declared above Start so the single GUID refresh survives the restart. Each restart parses
' strXML again.
Start:
        Dim message As String = ""
        SaveDataToRemoteLocation = False
        Dim xElement As System.Xml.Linq.XElement = System.Xml.Linq.XElement.Parse(strXML)
        RDSError = False
        Try
            Dim bs() As Byte
            Dim clientSave As New IxrinixService.Service1Client()
            clientSave = MdlDataSendReceive.SetRemoteAccess(1, "")
            If bUpdateLocation = True And iLocationID = 1 Then
                UpdateLocationData(xElement, True, False, iLocationID)
            End If

            bs = CompressData(xElement.ToString)
            ' xElement is cleared before the call and used again afterwards, so the later steps
            ' work on whatever the service call leaves in it.
            xElement = Nothing
            SaveDataToRemoteLocation = clientSave.SendDataToRootLocation(bs, xElement, message, GLOBAL_HashTable(HTKey.DigitAfterDecimalRateAndAmount), GLOBAL_HashTable(HTKey.MLDefaultLocation), iLocationID, OutBoxID, 1, LocalHash, DBVersion, iPriority)
            If SaveDataToRemoteLocation = True Then
                If bUpdateLocation = True Then
                    ' For any other location, a successful send is followed by a local location
                    ' update. If that works, a fresh location-1 update is sent to the root, and
                    ' the result of that second send is not read. The outcome therefore rests on
                    ' the first send and the local update.
                    If iLocationID <> 1 Then
                        UpdateLocationData(xElement, True, True, -1)
                        SaveDataToRemoteLocation = InsertUpdateDelete(xElement, False,,,,,,,,, False, False,, False, 1)
                        If SaveDataToRemoteLocation = True Then
                            xElement = Nothing
                            UpdateLocationData(xElement, True, False, 1)
                            bs = CompressData(xElement.ToString)
                            xElement = Nothing
                            clientSave.SendDataToRootLocation(bs, xElement, message, GLOBAL_HashTable(HTKey.DigitAfterDecimalRateAndAmount), GLOBAL_HashTable(HTKey.MLDefaultLocation), 1, OutBoxID, 1, LocalHash, DBVersion, iPriority)
                        End If
                    End If
                End If
            End If

            ' The client is closed here on every path that gets this far, before any restart
            ' builds a new one.
            If clientSave.State <> ServiceModel.CommunicationState.Closed Then
                clientSave.Close()
            End If
            If SaveDataToRemoteLocation = False Then
                ' Connection-level failures: RDSError tells the caller the remote could not be
                ' reached, and the outbox row is left as it is.
                If message.Contains("establishing a connection to SQL Server") Or
                        message.Contains("transport-level error") Or message.Contains("incorrect address or SOAP action") Or
                        message.Contains("endpoint listening") Or message.Contains("Login failed for user") Then

                    xElement = Nothing
                    logger.Log(message, LogType.Sync)
                    RDSError = True
                    SaveDataToRemoteLocation = False
                    Exit Function
                End If
                ' Same precedence as in SysncDataToLocal: PK OR unique key OR (duplicate row AND
                ' unique index). A duplicate is treated as delivered, so a delete of the outbox
                ' row is built, and LAST applies it because the result is still False.
                If message.Contains("Violation of PRIMARY KEY") Or
                        message.Contains("Violation of UNIQUE KEY constraint") Or
                        message.Contains("Cannot insert duplicate key row in object") And
                        message.Contains("with unique index") Then
                    logger.Log(My.Resources.BraviRia.DeletingDuplicateXML + "during send", LogType.Sync)
                    xElement = Nothing
                    UpdateLocationData(mdlStandard.xElementTemp, True, True, -1)
                    clsXmlUtility.AddXmlForQuery(xElement, "Delete From Outboxdata where ID=" & OutBoxID)
                Else
                    If userUpdateCount = 0 Then
                        If message.Contains("GUID mismatch: Unauthorized access as the data is from unknown source") Then
                            UpdateUser("")
                            userUpdateCount = 1
                            GoTo Start
                        End If
                    End If
                    ' On a second GUID mismatch, or any version mismatch, the set is dropped by
                    ' building a delete of its row.
                    If message.Contains("Version mismatch") Or message.Contains("GUID mismatch") Then
                        xElement = Nothing
                        UpdateLocationData(mdlStandard.xElementTemp, True, True, -1)
                        clsXmlUtility.AddXmlForQuery(xElement, "Delete From Outboxdata where ID=" & OutBoxID)
                    ElseIf message.ToLower.Contains("deadlock") Then
                        xElement = Nothing
                        logger.Log(message, LogType.Sync)
                        ' rnd.Next(1, 11) gives a whole number from 1 to 10, multiplied by 1000
                        ' ms, so 7 gives a 7000 ms pause. The function then restarts from parsing
                        ' strXML. The restarts are not counted, so this repeats as long as the
                        ' root reports a deadlock.
                        Dim rnd As New Random
                        Dim randomnumber As Integer
                        randomnumber = rnd.Next(1, 11)
                        randomnumber = randomnumber * 1000
                        Threading.Thread.Sleep(randomnumber)
                        GoTo Start
                    ElseIf message.ToLower.Contains("timeout expired") Then
                        xElement = Nothing
                        logger.Log(message, LogType.Sync)
                        RDSError = True
                        SaveDataToRemoteLocation = False
                        Exit Function
                    ElseIf message.ToLower.Contains("the underlying connection was closed") Or
                            message.ToLower.Contains("socket timeout") Or
                            message.ToLower.Contains("channel timed out") Or
                            message.ToLower.Contains("a portion of a longer timeout") Then
                        xElement = Nothing
                        logger.Log(message, LogType.Sync)
                        RDSError = True
                        SaveDataToRemoteLocation = False
                        Exit Function
                    Else
                        ' Any other error is logged with the raw XML. The first failure raises
                        ' IsResponse, and a repeat failure deletes the row.
                        logger.Log(message, LogType.Sync)

                        logger.Log(strXML, LogType.Sync)

                        If isResponse > 0 Then
                            xElement = Nothing
                            UpdateLocationData(mdlStandard.xElementTemp, True, True, -1)
                            clsXmlUtility.AddXmlForQuery(xElement, "Delete From Outboxdata where ID=" & OutBoxID)
                        Else
                            xElement = Nothing
                            UpdateLocationData(mdlStandard.xElementTemp, True, True, -1)
                            clsXmlUtility.AddXmlForQuery(xElement, "Update Outboxdata SET IsResponse=IsResponse+1 where ID=" & OutBoxID)
                        End If
                    End If
                End If
            End If
' Every path that does not exit early reaches LAST. After a send it builds the delete of this outbox
' row; after a failure it applies the delete or IsResponse increment built above. The return value
' is the result of that local change.
LAST:
            If SaveDataToRemoteLocation = True Then
                xElement = Nothing
                UpdateLocationData(xElement, True, True, -1)
                clsXmlUtility.AddXmlForQuery(xElement, "Delete From Outboxdata where ID=" & OutBoxID)
            End If
            ' InsertUpdateDelete is called with bExportData, bSecurutyCheck and bValidateXML False
            ' and iCheckNoOfTime 1; it also clears xElement on the way out.
            SaveDataToRemoteLocation = InsertUpdateDelete(xElement, False,,,,,,,,, False, False,, False, 1)

        Catch ex As Exception
            ' Any exception, including a parse error in strXML, is logged and reported with
            ' RDSError True and a False result.
            logger.Log("Error during send data to HO location: " & ex.Message, LogType.Sync)
            SaveDataToRemoteLocation = False
            RDSError = True
        End Try
    End Function
#Region "Save Data"

    ''' <summary>
    ''' Applies a change set through SaveData without compression, with duplicate checking off and
    ''' errors logged. bRemoteInsert only turns bExportData off here. Whatever the outcome, the
    ''' caller's xElement is set to Nothing, and the LastSerial and LastDate entries of
    ''' GLOBAL_HashTable are reset to 0 and 1/1/1900.
    ''' </summary>
    Public Shared Function InsertUpdateDelete(ByRef xElement As XElement, Optional ByVal bExportData As Boolean = True, Optional ByVal iMLDataType As MLExportImportDataType = -1, Optional ByVal iCreateLocationID As Integer = 0, Optional ByVal iModifyLocationID As Integer = 0, Optional ByVal iForOrToLocationID As Integer = 0, Optional ByVal iFromLocationID As Integer = 0, Optional ByVal strReturnKey As String = "", Optional ByRef output1 As Object = "", Optional ByVal bFromOutside As Boolean = True,
       Optional ByVal bSecurutyCheck As Boolean = True, Optional ByVal bValidateXML As Boolean = True, Optional ByVal iTimeOut As Integer = 10 * 60, Optional ByVal bRemoteInsert As Boolean = False, Optional ByVal iCheckNoOfTime As Integer = 1, Optional ByVal checkVersion As Boolean = False, Optional ByVal bCheckForDuplication As Boolean = True) As Boolean

        Dim message As String = ""
        InsertUpdateDelete = False
        Dim i As Integer = 0
        Dim ic As Integer = 0
        Dim bckoutput1 As String = output1.ToString
        Try
            Dim clientSave As New IxrinixService.Service1Client()
            ' The client is made with New and not through SetRemoteAccess; SaveData closes or
            ' aborts it.
            InsertUpdateDelete = SaveData(clientSave, True, message, xElement, IIf(bRemoteInsert = True, False, bExportData), iMLDataType, iCreateLocationID, iModifyLocationID, iForOrToLocationID, iFromLocationID, strReturnKey, output1, bFromOutside, bSecurutyCheck, bValidateXML, iTimeOut, iCheckNoOfTime, False,
                               checkVersion, False, False, True, False, 0)
        Catch ex As Exception
            logger.Log("Error in Local Data Service: " & ex.Message, LogType.Sync)

        End Try
        xElement = Nothing
        HashTableAddOrUpdate(HTKey.LastSerial, 0)
        HashTableAddOrUpdate(HTKey.LastDate, "1/1/1900")

    End Function


    ''' <summary>
    ''' The one place that calls the data service's InsertUpdateDelete. The XML is turned into text
    ''' once, so retries resend the same data even after xElement is cleared for compression. On
    ''' failure it reads the message: a full PRIMARY filegroup retries once, a deadlock up to three
    ''' times, and a GUID mismatch refreshes the user once and retries. Duplicates are reported to
    ''' outside callers as output1 = "Duplicate". Other errors are logged, except foreign-key errors
    ''' when bshowError is False.
    ''' </summary>
    Private Shared Function SaveData(ByVal clientSave As IxrinixService.Service1Client, ByVal isLocal As Boolean,
    ByRef Message As String, ByRef xElement As XElement, Optional ByVal bExportData As Boolean = True, Optional ByVal iMLDataType As MLExportImportDataType = -1, Optional ByVal iCreateLocationID As Integer = 0, Optional ByVal iModifyLocationID As Integer = 0, Optional ByVal iForOrToLocationID As Integer = 0, Optional ByVal iFromLocationID As Integer = 0, Optional ByVal strReturnKey As String = "", Optional ByRef output1 As Object = "", Optional ByVal bFromOutside As Boolean = True,
        Optional ByVal bSecurutyCheck As Boolean = True, Optional ByVal bValidateXML As Boolean = True, Optional ByVal iTimeOut As Integer = 10 * 60, Optional ByVal iCheckNoOfTime As Integer = 1, Optional ByVal bRemoteInsert As Boolean = False,
        Optional ByVal checkVersion As Boolean = False, Optional ByVal checkHash As Boolean = True, Optional ByVal bCheckForDuplication As Boolean = False, Optional ByVal bshowError As Boolean = True, Optional bcompress As Boolean = True, Optional iPriority As Integer = 0) As Boolean

        SaveData = False
        Dim intDeadlockCounter As Integer = 0
        Dim ifileGroupCounter As Integer = 0
        Dim userUpdateCount As Integer
        Dim bckoutput1 As String = output1.ToString
        userUpdateCount = 0
        Dim strXmlData As String = xElement.ToString
Start:
        Try


            Dim strVersion As String = DBVersion
            If checkVersion = False Then
                strVersion = ""
            End If
            Dim bs() As Byte = Nothing
            ' When compressing, xElement is cleared and only the bytes in bs carry the data;
            ' otherwise xElement goes as it is and bs stays Nothing. Because xElement is ByRef,
            ' the caller's element is cleared too.
            If bcompress = True Then
                bs = CompressData(strXmlData)
                xElement = Nothing
            End If

            SaveData = clientSave.InsertUpdateDelete(xElement,
                                                     output1, Message,
                                                     1, 4, True, 1, 1, 1,
                                                     GLOBAL_HashTable(HTKey.DigitAfterDecimalRateAndAmount),
                                                     bExportData, iMLDataType, iCreateLocationID, iModifyLocationID,
                                                     iForOrToLocationID, iFromLocationID, strReturnKey, bFromOutside,
                                                     bSecurutyCheck, bValidateXML, iTimeOut, iCheckNoOfTime,
                                                     strVersion, LocalHash, bRemoteInsert, bCheckForDuplication, False, bs, bcompress, iPriority, "")
            If SaveData = False Then
                If Message <> "" Then
                    ' If the caller passed "0" as output1, it is set back to 0 after a failure, so
                    ' a value written by the failed call is not kept.
                    If bckoutput1 = "0" Then
                        output1 = 0
                    End If
                    If Message.Contains("'PRIMARY' filegroup is full") Then
                        ' Only one retry is made: the counter goes from 0 to 1 on the first hit.
                        ' On a second hit the branch falls through to last with no log.
                        If ifileGroupCounter < 1 Then
                            ifileGroupCounter += 1
                            GoTo Start
                        End If
                    ElseIf Message.Contains("deadlock") And intDeadlockCounter < 3 Then
                        Threading.Thread.Sleep(1000 * intDeadlockCounter)
                        intDeadlockCounter += 1
                        GoTo Start
                    ElseIf Message.Contains("deadlock") And intDeadlockCounter >= 3 Then
                        ' Inner callers (bFromOutside False) get False back at once without
                        ' logging. Outside callers get the XML and message logged.
                        If bFromOutside = False Then
                            Return False
                        End If
                        logger.Log(strXmlData, LogType.Sync)

                        logger.Log(Message, LogType.Sync)

                    ElseIf userUpdateCount = 0 AndAlso Message.Contains("GUID mismatch: Unauthorized access as the data is from unknown source") Then
                        UpdateUser("")
                        userUpdateCount = 1
                        GoTo Start
                    ElseIf Message.Contains("Violation of PRIMARY KEY") Or
                            Message.Contains("Violation of UNIQUE KEY constraint") Or
                            Message.Contains("Cannot insert duplicate key row in object") And
                            Message.Contains("with unique index") Then

                        If bFromOutside = True Then
                            output1 = "Duplicate"
                        Else
                            logger.Log(strXmlData, LogType.Sync)

                            logger.Log(Message, LogType.Sync)

                        End If
                    ElseIf Message.Contains("The INSERT statement conflicted with the FOREIGN KEY constraint") And
                        Message.Contains("column 'SerialNumber'") Then
                        logger.Log(strXmlData, LogType.Sync)

                        logger.Log(Message, LogType.Sync)

                    ElseIf Message.Contains("The SqlParameter is already contained by another SqlParameterCollection") Then
                        logger.Log(strXmlData, LogType.Sync)

                        logger.Log(Message, LogType.Sync)

                    Else
                        ' With bshowError False a foreign-key error skips logging and leaves the
                        ' caller to act on message; SysncDataToLocal calls it this way before
                        ' trying GetforeignDetail.
                        If bshowError = False Then
                            If Message.Contains("FOREIGN KEY") Then
                                GoTo last
                            End If
                        End If

                        logger.Log(strXmlData, LogType.Sync)

                        logger.Log(Message, LogType.Sync)

                    End If
' Every failure with a message ends here with False. A failure with an empty message skips the
' analysis above and also returns False.
last:
                    SaveData = False
                End If
                SaveData = False
            End If

        Catch ex As Exception
            ' Abort is used rather than Close, since a failed call may leave the channel faulted.
            ' After Abort the state is Closed, so the Close below is skipped.
            clientSave.Abort()
            logger.Log("Error in Data Service at " & clientSave.Endpoint.Address.ToString & " : " & ex.Message, LogType.Sync)

            SaveData = False
        End Try

        If clientSave.State <> ServiceModel.CommunicationState.Closed Then
            clientSave.Close()
        End If
        Return SaveData
    End Function
#End Region
#Region "Save Data to InboxData"
    ''' <summary>
    ''' Stores an incoming XML set in the local InboxData table under the sender's outbox ID. list2
    ''' is a shared list, cleared first so leftovers from an earlier call are not added. A
    ''' duplicate-key error on InboxData is ignored, since a row with that ID is already there. Any
    ''' other error is logged and sets SaveTransferData to -1.
    ''' </summary>
    Public Shared Sub SaveDataToInbox(ByVal iCurrentLocationID As Integer, ByVal strData As String, ByVal dblOutboxID As Double, ByVal iFromLocationID As Integer)
        Try
            list2.Clear()
            clsUtility.AddInputParameter(list2, "ID", dblOutboxID)
            clsUtility.AddInputParameter(list2, "InboxXML", strData)
            ' Goes through the connection-string text overload, which has no Try, so insert errors
            ' reach the Catch below.
            ExecuteNonQuery(GLOBAL_HashTable(HTKey.ConnectionString).ToString, False, "insert into InboxData(ID,InboxXML) values(@ID, @InboxXml)", list2)
            list2.Clear()
        Catch ex As Exception
            If ex.Message.Contains("Cannot insert duplicate key in object 'dbo.InboxData'") Then
            Else
                logger.Log(ex.Message, LogType.Sync)
                SaveTransferData = -1
            End If
        End Try
    End Sub

#End Region
End Class
