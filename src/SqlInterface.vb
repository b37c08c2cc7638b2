''' <summary>
''' OLE DB (Jet 4.0) 経由でMDBにSQLを発行する。接続は1つ、トランザクションは最大1つを保持する。
''' </summary>
Public Class SqlInterface

    ''' <summary>
    ''' The single open connection, or Nothing before Connect, after Disconnect and after a failed
    ''' Open. ExecuteSql and BeginTransaction need a successful Connect first.
    ''' </summary>
    Private objConnection As OleDbConnection = Nothing
    ''' <summary>
    ''' The current transaction, or Nothing. ExecuteSql attaches it to every command, so statements
    ''' run between BeginTransaction and Commit or Rollback all belong to it.
    ''' </summary>
    Private objTransaction As OleDbTransaction = Nothing

    '*****************************************
    '接続（timeout = -1 はプロバイダの既定値）
    '*****************************************
    Public Sub Connect(ByVal connectionString As String, ByVal timeout As Integer)
        ' Closes any earlier connection first, rolling back its open transaction, so calling
        ' Connect again never leaves the old connection open.
        Disconnect()
        ' Example: a timeout of 15 appends ";Connect Timeout=15" to the string.
        If timeout <> -1 Then connectionString &= ";Connect Timeout=" & timeout.ToString
        objConnection = New OleDbConnection(connectionString)
        Try
            objConnection.Open()
        Catch
            ' The failed connection is disposed and the field is reset before rethrowing, so a
            ' later Disconnect finds nothing to close.
            objConnection.Dispose()
            objConnection = Nothing
            Throw
        End Try
    End Sub

    '*****************************************
    'SQL実行：SELECT は DataTable、それ以外は影響を受けた行数を返す
    'values は SQL 中の "?" に順に渡す値
    '*****************************************
    Public Function ExecuteSql(ByVal sql As String, ByVal timeout As Integer, ByVal ParamArray values() As Object) As Object
        Using cmd As New OleDbCommand(sql, objConnection)
            cmd.Transaction = objTransaction
            If timeout <> -1 Then cmd.CommandTimeout = timeout
            For Each value As Object In values
                ' OLE DB binds "?" parameters by position, not by name, so values must be in the
                ' same order as the marks in the SQL.
                cmd.Parameters.AddWithValue("?", value)
            Next
            ' Only text whose first word is SELECT (leading blanks and letter case ignored) is
            ' read into a table; any other statement goes to ExecuteNonQuery.
            If sql.TrimStart().StartsWith("SELECT", StringComparison.OrdinalIgnoreCase) Then
                Dim dt As New DataTable
                Using adapter As New OleDbDataAdapter(cmd)
                    adapter.Fill(dt)
                End Using
                Return dt
            End If
            Return cmd.ExecuteNonQuery()
        End Using
    End Function

    Public Sub BeginTransaction()
        objTransaction = objConnection.BeginTransaction()
    End Sub

    Public Sub Commit()
        objTransaction.Commit()
        ' Clearing the field lets later commands run outside a transaction and makes Rollback and
        ' Disconnect skip it.
        objTransaction = Nothing
    End Sub

    '*****************************************
    'ロールバック（トランザクションが無ければ何もしない）
    '*****************************************
    Public Sub Rollback()
        If objTransaction Is Nothing Then Exit Sub
        objTransaction.Rollback()
        objTransaction = Nothing
    End Sub

    '*****************************************
    '切断（接続が無ければ何もしない）
    '*****************************************
    Public Sub Disconnect()
        ' Work that was never committed is rolled back before the connection closes.
        If objTransaction IsNot Nothing Then Rollback()
        If objConnection Is Nothing Then Exit Sub
        objConnection.Close()
        objConnection.Dispose()
        objConnection = Nothing
    End Sub

End Class
