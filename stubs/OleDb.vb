' 代替品 (Windows 以外のみ): Jet 4.0 OLE DB プロバイダの代わり。
' System.Data.OleDb の同名クラスのうち SqlInterface が呼ぶメンバだけを持ち、処理は
' Mono.Data.Sqlite に渡す。ここでは .mdb ファイルの中身は SQLite のデータベースである。
Imports System.IO
Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite

Friend Module JetStub
    ''' <summary>接続文字列の Data Source（ファイルのパス）</summary>
    Friend Function DataSourceOf(ByVal connectionString As String) As String
        Dim builder As New System.Data.Common.DbConnectionStringBuilder()
        builder.ConnectionString = connectionString
        Return CStr(builder("Data Source"))
    End Function

    ''' <summary>既存のファイルを SQLite で開く。無いファイル・DBでないファイルは例外。</summary>
    Friend Function OpenFile(ByVal path As String) As SqliteConnection
        If Not File.Exists(path) Then Throw New FileNotFoundException("ファイルが見つかりません。", path)
        Dim connection As New SqliteConnection("Data Source=" & path)
        connection.Open()
        Try
            Using check As New SqliteCommand("SELECT count(*) FROM sqlite_master", connection)
                check.ExecuteScalar()
            End Using
        Catch
            connection.Dispose()
            Throw
        End Try
        Return connection
    End Function
End Module

Public Class OleDbConnection
    Implements IDisposable
    Private ReadOnly strPath As String
    Friend Inner As SqliteConnection

    Public Sub New(ByVal connectionString As String)
        strPath = DataSourceOf(connectionString)
    End Sub

    Public Sub Open()
        ' Opening twice only replaces Inner; unlike the real OleDbConnection, which throws
        ' InvalidOperationException.
        Inner = OpenFile(strPath)
    End Sub

    Public Function BeginTransaction() As OleDbTransaction
        Return New OleDbTransaction(Inner.BeginTransaction())
    End Function

    Public Sub Close()
        If Inner IsNot Nothing Then Inner.Close()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If Inner IsNot Nothing Then Inner.Dispose()
        Inner = Nothing
    End Sub
End Class

Public Class OleDbTransaction
    Friend ReadOnly Inner As SqliteTransaction

    Friend Sub New(ByVal transaction As SqliteTransaction)
        Inner = transaction
    End Sub

    Public Sub Commit()
        Inner.Commit()
    End Sub

    Public Sub Rollback()
        Inner.Rollback()
    End Sub
End Class

Public Class OleDbCommand
    Implements IDisposable
    Friend ReadOnly Inner As SqliteCommand

    ''' <summary>
    ''' Rewrites Access date literals in the SQL; the real OleDbCommand passes the text to the
    ''' provider unchanged.
    ''' </summary>
    Public Sub New(ByVal sql As String, ByVal connection As OleDbConnection)
        ' Access の日付リテラル #yyyy/MM/dd# を、保存されている日時と文字列として比較できる形にする
        sql = Regex.Replace(sql, "#(\d{4})[/.-](\d{1,2})[/.-](\d{1,2})#",
                            Function(m) New Date(CInt(m.Groups(1).Value), CInt(m.Groups(2).Value), CInt(m.Groups(3).Value)).ToString("\'yyyy-MM-dd HH:mm:ss\'"))
        Inner = New SqliteCommand(sql, connection.Inner)
    End Sub

    Public WriteOnly Property Transaction As OleDbTransaction
        Set(ByVal value As OleDbTransaction)
            Inner.Transaction = If(value Is Nothing, Nothing, value.Inner)
        End Set
    End Property

    Public WriteOnly Property CommandTimeout As Integer
        Set(ByVal value As Integer)
            Inner.CommandTimeout = value
        End Set
    End Property

    ''' <summary>
    ''' Returns the command itself; unlike the real class, which returns an
    ''' OleDbParameterCollection.
    ''' </summary>
    Public ReadOnly Property Parameters As OleDbCommand
        Get
            Return Me
        End Get
    End Property

    ''' <summary>"?" に順に渡す値（名前は Jet と同じく使わない）</summary>
    Public Sub AddWithValue(ByVal name As String, ByVal value As Object)
        ' The name is ignored and nothing is returned; the real AddWithValue returns the new
        ' OleDbParameter.
        Inner.Parameters.Add(New SqliteParameter() With {.Value = value})
    End Sub

    Public Function ExecuteNonQuery() As Integer
        Return Inner.ExecuteNonQuery()
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Inner.Dispose()
    End Sub
End Class

Public Class OleDbDataAdapter
    Implements IDisposable
    Private ReadOnly adapter As SqliteDataAdapter

    Public Sub New(ByVal command As OleDbCommand)
        adapter = New SqliteDataAdapter(command.Inner)
    End Sub

    Public Function Fill(ByVal table As DataTable) As Integer
        Return adapter.Fill(table)
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        adapter.Dispose()
    End Sub
End Class
