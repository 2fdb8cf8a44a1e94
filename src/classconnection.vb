''' <summary>
''' Wraps one shared, late-bound connection object, SQLCONN, for running SQL text, stored procedures
''' and transactions. Setting the DB property hands SQLCONN to getConnection, and the shown code
''' sets it nowhere else. On each call, every query method reads the stored "sqltype" setting and
''' decrypts it with ModEncrypt.fndecript. The value "localdb" selects OLE DB command and adapter
''' types; any other value selects SqlClient. Each method opens the connection if it is closed and
''' may close it afterwards. To run several statements in one transaction, call BeginTransaction,
''' pass the transaction with boolClosecon = False, then call CommitTransaction or
''' RollbackTransaction. Most failures are written with WriteErrorLog and returned as Nothing rather
''' than raised.
''' </summary>
Friend Class classConnection
    ''' <summary>
    ''' SQLCONN is typed Object so it can hold either provider's connection; every member calls its
    ''' members late-bound. IsOffline only chooses the flag that the DB setter passes to
    ''' getConnection.
    ''' </summary>
    Dim SQLCONN As Object, _dbName As String, IsOffline As Boolean = False
    Private ApplicationName As String = ""
    Public Sub New(ByVal DBNAME As String)
        ' DB is assigned last in each constructor, so IsOffline and ApplicationName already hold
        ' their values when the setter calls getConnection.
        DB = DBNAME
    End Sub
    Public Sub New(ByVal DBNAME As String, ByVal offline As Boolean)
        IsOffline = offline
        DB = DBNAME
    End Sub
    Public Sub New(ByVal DBNAME As String, ByVal offline As Boolean, ByVal AppName As String)
        IsOffline = offline
        ' ApplicationName must be set before DB, because the DB setter passes it to getConnection.
        ApplicationName = AppName
        DB = DBNAME
    End Sub
    ''' <summary>
    ''' Returns the first column of the first row via ExecuteScalar, or Nothing if the query fails.
    ''' commandTimeout is in seconds. Pass boolClosecon = False while a transaction is open, so
    ''' later commands still find the connection open.
    ''' </summary>
    Friend Function GetValueFromTbl(ByVal strQry As String, Optional ByVal boolClosecon As Boolean = True, Optional ByRef trans As Object = Nothing, Optional ByVal commandTimeout As Int32 = 30) As Object
        Dim out As Object = Nothing
        Dim CmdSql As Object
        Try
            If SQLCONN.State = ConnectionState.Closed Then
                SQLCONN.Open()
            End If
            If ModEncrypt.fndecript(getLocalData("sqltype", "LOCAL"), "<ENCRYPTION_KEY>").ToString.ToLower = "localdb" Then
                CmdSql = New OleDb.OleDbCommand(strQry, SQLCONN)
            Else
                CmdSql = New SqlClient.SqlCommand(strQry, SQLCONN)
            End If
            If trans IsNot Nothing Then
                ' The transaction must have come from BeginTransaction on this same SQLCONN.
                CmdSql.transaction = trans
            End If
            CmdSql.CommandTimeout = commandTimeout
            out = CmdSql.ExecuteScalar
            If boolClosecon = True Then
                SQLCONN.Close()
            End If
        Catch Excep As Exception
            WriteErrorLog(Excep.Message, True, "ModCommon", "GetValueFromTbl", True, "")
            MsgBox(Excep.Message)
            ' Inside a transaction the exception is rethrown after the message box, so the caller
            ' can roll back. Without one, the connection is closed and out stays Nothing.
            If trans IsNot Nothing Then
                Throw Excep
            Else
                SQLCONN.Close()
            End If
        End Try
        Return out
    End Function

    ''' <summary>
    ''' Runs a non-query statement. Exceptions are logged and never rethrown, so a caller cannot
    ''' tell from this method whether the statement succeeded. A SqlException logs the query text as
    ''' well.
    ''' </summary>
    Friend Sub ExecuteQry(ByVal strQry As String, Optional ByVal boolClosecon As Boolean = True, Optional ByRef trans As Object = Nothing, Optional ByVal commandTimeout As Integer = 30000)
        Dim CmdSql As Object
        Try
            If SQLCONN.State = ConnectionState.Closed Then
                SQLCONN.Open()
            End If
            If ModEncrypt.fndecript(getLocalData("sqltype", "LOCAL"), "<ENCRYPTION_KEY>").ToString.ToLower = "localdb" Then
                CmdSql = New OleDb.OleDbCommand(strQry, SQLCONN)
            Else
                CmdSql = New SqlClient.SqlCommand(strQry, SQLCONN)
            End If
            CmdSql.CommandTimeout = commandTimeout
            If trans IsNot Nothing Then
                CmdSql.transaction = trans
            End If
            CmdSql.ExecuteNonQuery()
            If boolClosecon = True Then
                SQLCONN.Close()
            End If
        Catch SqlEx As SqlClient.SqlException
            WriteErrorLog(SqlEx.Message + vbNewLine + "Query : " + strQry, True, "ModCommon", "ExecuteQry", True, "")
        Catch ex As Exception
            WriteErrorLog(ex.Message, True, "ModCommon", "ExecuteQry", True, "")
        End Try
    End Sub
    ''' <summary>
    ''' Like ExecuteQry, but without a transaction or timeout. Any error closes the connection
    ''' before it is logged.
    ''' </summary>
    Friend Sub ExecuteQryUHE(ByVal strQry As String, Optional ByVal boolClosecon As Boolean = True)
        Dim CmdSql As Object
        Try
            If SQLCONN.State = ConnectionState.Closed Then
                SQLCONN.Open()
            End If
            If ModEncrypt.fndecript(getLocalData("sqltype", "LOCAL"), "<ENCRYPTION_KEY>").ToString.ToLower = "localdb" Then
                CmdSql = New OleDb.OleDbCommand(strQry, SQLCONN)
            Else
                CmdSql = New SqlClient.SqlCommand(strQry, SQLCONN)
            End If
            CmdSql.ExecuteNonQuery()
            If boolClosecon = True Then
                SQLCONN.Close()
            End If
        Catch ex As Exception
            SQLCONN.Close()
            WriteErrorLog(ex.Message, True, "ModCommon", "ExecuteQry", True, "")
        End Try
    End Sub
    ''' <summary>
    ''' Wraps GetDataTable's result in a DataView. Any exception shows a message box, closes an open
    ''' connection and returns Nothing.
    ''' </summary>
    Friend Function GetDataView(ByVal strQry As String) As DataView
        Try
            Dim dvMain As New DataView(GetDataTable(strQry))
            Return dvMain
        Catch ex As Exception
            MsgBox("GetDataTable : " & ex.Message)
            GetDataView = Nothing
            If SQLCONN.state = ConnectionState.Open Then SQLCONN.Close()
            WriteErrorLog(ex.Message, True, "ModCommon", "GetDataTable", True, "")
        End Try
    End Function
    ''' <summary>
    ''' Fills one DataSet, adding a table for each result set. Unlike most members here, it rethrows
    ''' after logging and does not close the connection.
    ''' </summary>
    Friend Function GetDataSet(ByVal strQry As String) As DataSet
        Dim da As Object = Nothing
        Dim cmd As Object
        Dim dsn As New DataSet
        Try
            If ModEncrypt.fndecript(getLocalData("sqltype", "LOCAL"), "<ENCRYPTION_KEY>").ToString.ToLower = "localdb" Then
                If SQLCONN.State = ConnectionState.Closed Then
                    SQLCONN.Open()
                End If
                cmd = New OleDb.OleDbCommand(strQry, SQLCONN)
                da = New OleDb.OleDbDataAdapter
            Else
                If SQLCONN.State = ConnectionState.Closed Then
                    SQLCONN.Open()
                End If
                cmd = New SqlClient.SqlCommand(strQry, SQLCONN)
                da = New SqlClient.SqlDataAdapter
            End If
            da.SelectCommand = cmd
            da.Fill(dsn)
            Return dsn
        Catch ex As Exception
            WriteErrorLog(ex.Message, True, "clsConnection", "GetDataSet", False, "")
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Assigning trans unconditionally is harmless when it is Nothing, since the command then runs
    ''' without a transaction. The 150000-second timeout is set only on the SqlClient branch. On
    ''' error the connection is closed and Nothing is returned.
    ''' </summary>
    Friend Function GetDataTable(ByVal strQry As String, Optional trans As Object = Nothing) As DataTable
        Dim da As Object = Nothing
        Dim cmd As Object
        Dim dsn As DataTable

        Try
            If ModEncrypt.fndecript(getLocalData("sqltype", "LOCAL"), "<ENCRYPTION_KEY>").ToString.ToLower = "localdb" Then
                If SQLCONN.State = ConnectionState.Closed Then
                    SQLCONN.Open()
                End If
                cmd = New OleDb.OleDbCommand(strQry, SQLCONN)
                da = New OleDb.OleDbDataAdapter
            Else
                If SQLCONN.State = ConnectionState.Closed Then
                    SQLCONN.Open()
                End If
                cmd = New SqlClient.SqlCommand(strQry, SQLCONN)
                cmd.CommandTimeout = 150000
                da = New SqlClient.SqlDataAdapter
            End If
            cmd.transaction = trans

            dsn = New DataTable
            da.SelectCommand = cmd
            da.Fill(dsn)
            Return dsn

        Catch ex As Exception
            WriteErrorLog(ex.Message, True, "clsConnection", "GetDataTable Function", True, "")
            GetDataTable = Nothing
            SQLCONN.Close()
        End Try
    End Function

    ''' <summary>
    ''' Executes a stored procedure. Each param entry is added as an input and each output key as an
    ''' output parameter. On success every output value is replaced by the value the procedure
    ''' returned. On any exception every output value becomes a "2##" error string instead. For
    ''' example, a failed "spX" sets each value to "2##Stored Procedure Execution Failed : spX.
    ''' Please check the datalayer error log.". The connection is left open in both cases.
    ''' </summary>
    Friend Sub ExecuteStoredProcedure(ByVal Spname As String, ByVal param As Dictionary(Of String, String), ByRef output As Dictionary(Of String, String), Optional ByVal commandTimeout As Int32 = 1000000)
        Dim CmdSql As Object
        Dim outputKeys As List(Of String)
        Dim pair As KeyValuePair(Of String, String)
        Dim i As String
        Try
            If SQLCONN.State = ConnectionState.Closed Then
                SQLCONN.Open()
            End If

            If ModEncrypt.fndecript(getLocalData("sqltype", "LOCAL"), "<ENCRYPTION_KEY>").ToString.ToLower = "localdb" Then
                CmdSql = New OleDb.OleDbCommand(Spname, SQLCONN)
            Else
                CmdSql = New SqlClient.SqlCommand
                CmdSql.Connection = SQLCONN
            End If

            CmdSql.CommandType = Data.CommandType.StoredProcedure
            CmdSql.CommandText = Spname
            CmdSql.CommandTimeout = commandTimeout

            For Each pair In param
                CmdSql.Parameters.Add(pair.Key, Data.SqlDbType.Int).value = pair.Value
            Next

            ' Output parameters are returned as NVarChar of up to 200 characters, made by the
            ' command itself so they suit either provider.
            For Each pair In output
                Dim sqlps As Object = CmdSql.CreateParameter()
                sqlps.ParameterName = pair.Key
                sqlps.DbType = DbType.String
                sqlps.Size = 200
                sqlps.Direction = ParameterDirection.Output
                CmdSql.Parameters.Add(sqlps)
            Next
            CmdSql.ExecuteNonQuery()

            ' The keys are copied to a list first, so the dictionary is not being enumerated while
            ' its values are reassigned.
            outputKeys = New List(Of String)(output.Keys)
            For Each i In outputKeys
                output(i) = CmdSql.Parameters.Item(i).Value
            Next

        Catch SqlEx As SqlClient.SqlException
            WriteErrorLog(SqlEx.Message, True, "ModCommon", "ExecuteStoredProcedure", False, "")
            Dim collections = New List(Of String)(output.Keys)

            For Each c In collections
                output(c) = "2##Stored Procedure Execution Failed : " + Spname + ". Please check the datalayer error log."
            Next
        Catch ex As Exception
            WriteErrorLog(ex.Message, True, "ModCommon", "ExecuteStoredProcedure", False, "")
            Dim collections = New List(Of String)(output.Keys)
            For Each c In collections
                output(c) = "2##Stored Procedure Execution Failed : " + Spname + ". Please check the datalayer error log."
            Next
        End Try
    End Sub

    ''' <summary>
    ''' Builds an OLE DB command on SQLCONN and returns an open reader. The caller must close that
    ''' reader before issuing another command on the same connection. On error it returns Nothing
    ''' and closes the connection.
    ''' </summary>
    Friend Function GetDatareader(ByVal strQry As String, Optional trans As Object = Nothing) As Data.OleDb.OleDbDataReader
        Dim cmd As Object
        Dim dsn As Data.OleDb.OleDbDataReader

        Try
            If SQLCONN.State = ConnectionState.Closed Then
                SQLCONN.Open()
            End If
            cmd = New OleDb.OleDbCommand(strQry, SQLCONN)
            dsn = cmd.ExecuteReader
            Return dsn

        Catch ex As Exception
            WriteErrorLog(ex.Message, True, "clsConnection", "GetDataTable Function", True, "")
            GetDatareader = Nothing
            SQLCONN.Close()
        End Try
    End Function

    Const PROCESS_QUERY_INFORMATION = &H400

    Declare Function GetExitCodeProcess Lib "kernel32" (ByVal hProcess As Long, ByVal lpExitCode As Long) As Long
    ''' <summary>
    ''' Starts the executable in a hidden window if the file exists. It returns True as soon as
    ''' Process.Start has been called and False when the path does not exist.
    ''' </summary>
    Public Function ShellAndWait(ByVal ExeFullPath As String, Optional ByVal TimeOutValue As Long = 0) As Boolean
        Try
            If System.IO.File.Exists(ExeFullPath) Then
                Dim ProcessStartInfo As System.Diagnostics.ProcessStartInfo = _
                New System.Diagnostics.ProcessStartInfo(ExeFullPath)
                ProcessStartInfo.WindowStyle = ProcessWindowStyle.Hidden
                System.Diagnostics.Process.Start(ProcessStartInfo)
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Function


    ''' <summary>
    ''' Concatenates column 0 of every row, each value followed by a comma. For example, rows 3 and
    ''' 5 give "3,5,", and no rows give an empty result.
    ''' </summary>
    Friend Function QryArrValues(ByVal Qry As String) As String
        Dim rtn As String = ""
        Dim dtSql As DataTable
        dtSql = GetDataTable(Qry)
        For iCtr As Integer = 0 To dtSql.Rows.Count - 1
            rtn = rtn & Convert.ToString(dtSql.Rows(iCtr)(0)) & ","
        Next
        Return rtn
    End Function


    ''' <summary>
    ''' Opens the connection if needed and returns the provider's transaction. The caller must keep
    ''' the connection open until CommitTransaction or RollbackTransaction, by passing boolClosecon
    ''' = False.
    ''' </summary>
    Friend Function BeginTransaction() As Object
        If SQLCONN.state = ConnectionState.Closed Then
            SQLCONN.open()
        End If
        Return SQLCONN.begintransaction
    End Function
    ''' <summary>
    ''' Closes only a connection that is currently Open and returns no value.
    ''' </summary>
    Public Function closeConnection()
        If SQLCONN.state = ConnectionState.Open Then
            SQLCONN.close()
        End If
    End Function
    Friend Sub CommitTransaction(ByRef TransactionObj As Object)
        TransactionObj.commit()
    End Sub
    Friend Sub RollbackTransaction(ByRef TransactionObj As Object)
        TransactionObj.rollback()
    End Sub
    ''' <summary>
    ''' Returns an unopened command of the provider type, bound to SQLCONN, for callers that add
    ''' parameters themselves. The connection is not opened here.
    ''' </summary>
    Public Function getCommand()
        Dim CmdSql As Object
        If fndecript(getLocalData("sqltype", "LOCAL"), "<ENCRYPTION_KEY>").ToString.ToLower = "localdb" Then
            CmdSql = New OleDb.OleDbCommand
        Else
            CmdSql = New SqlClient.SqlCommand
        End If
        CmdSql.Connection = SQLCONN
        Return CmdSql
    End Function
    ''' <summary>
    ''' SQLCONN is assigned only through the getConnection calls in this setter, so every query
    ''' method depends on DB having been set with a new name first.
    ''' </summary>
    Friend Property DB() As String
        Set(ByVal value As String)
            ' Setting the same name again skips getConnection, so the existing connection and any
            ' transaction on it are kept.
            If value <> DB Then
                _dbName = value
                If IsOffline = False Then
                    getConnection(DB, SQLCONN, False, ApplicationName)
                Else
                    getConnection(DB, SQLCONN, True, ApplicationName)
                End If
            End If
        End Set
        Get
            Return _dbName
        End Get
    End Property
End Class
