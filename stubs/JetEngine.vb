' 代替品 (Windows 以外のみ): JRO.JetEngine (Jet のデータベース圧縮) の代わり。
' CreateObject("JRO.JetEngine") がこのクラスを作る。圧縮は SQLite の VACUUM INTO で行う。
Imports System.Runtime.InteropServices
Imports Mono.Data.Sqlite

<ComVisible(True), ProgId("JRO.JetEngine")>
Public Class JetEngine
    ''' <summary>元の接続文字列のファイルを圧縮して、先の接続文字列のファイル（未作成）に書き出す</summary>
    Public Sub CompactDatabase(ByVal sourceConnection As String, ByVal destConnection As String)
        Using connection As SqliteConnection = OpenFile(DataSourceOf(sourceConnection))
            Using command As New SqliteCommand("VACUUM INTO ?", connection)
                command.Parameters.Add(New SqliteParameter() With {.Value = DataSourceOf(destConnection)})
                command.ExecuteNonQuery()
            End Using
        End Using
    End Sub
End Class
