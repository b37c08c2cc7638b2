Imports System.IO
Imports System.Text
Imports System.Globalization
Imports Microsoft.Win32

''' <summary>
''' 各画面とバッチ処理が共通に使う処理：INI・ログ、マネージャの判別、MDBの確認・削除・最適化、
''' おまかせ録画条件のバックアップ・リストア、サービスとプロセスの制御。
''' </summary>
Public Class common

    ''' <summary>旧マネージャのMDBのパスワード</summary>
    Public Const MDB_PASS As String = "mtvdb"
    ''' <summary>インストールされているマネージャの名前を持つレジストリ (HKEY_LOCAL_MACHINE)</summary>
    Public Const MTV_REG_KEY As String = "SOFTWARE\mAgicTV\Manager"
    ''' <summary>
    ''' The value name read under MTV_REG_KEY by GetMtvManagerName.
    ''' </summary>
    Public Const MTV_REG_VALUE As String = "ProductName"
    ''' <summary>おまかせ録画条件のテーブル</summary>
    Public Const RULE_TABLE As String = "auto_record_rule"
    ''' <summary>サービスの開始・停止を待つ秒数</summary>
    Private Const SERVICE_TIMEOUT As Integer = 30

    ''' <summary>
    ''' Chooses the action in ControlServices: ServiceStart waits for Running, ServiceStop waits for
    ''' Stopped.
    ''' </summary>
    Public Enum WinService As Integer
        ServiceStart = 0
        ServiceStop = 1
    End Enum

    ''' <summary>実行ファイルと同じ場所・同じ名前の .ini</summary>
    Public ReadOnly strIniName As String = Path.ChangeExtension(Reflection.Assembly.GetExecutingAssembly().Location, ".ini")

    '*****************************************
    'ログに日時付きで1行追記
    '*****************************************
    Public Sub WriteLogFile(ByVal logFile As String, ByVal message As String)
        ' Creates the file if it is missing and appends one UTF-8 line: local time, a tab, the
        ' message, then CRLF. In this format string "/" is the current culture's date separator.
        File.AppendAllText(logFile, Now.ToString("yyyy/MM/dd HH:mm:ss") & vbTab & message & vbCrLf, Encoding.UTF8)
    End Sub

    '*****************************************
    '起動中のマネージャの名前（起動していなければ ""）
    '*****************************************
    Public Function GetMtvManagerName() As String
        ' Returns "" unless a process named mtvManager is running. The name then comes from the
        ' registry, and it is also "" when the key or the value is missing.
        If Process.GetProcessesByName("mtvManager").Length = 0 Then Return ""
        Using key As RegistryKey = Registry.LocalMachine.OpenSubKey(MTV_REG_KEY)
            If key Is Nothing Then Return ""
            Return CStr(key.GetValue(MTV_REG_VALUE, ""))
        End Using
    End Function

    ''' <summary>マネージャのMDBへの接続文字列（GT はパスワード無し）</summary>
    Friend Function GetConnectionString(ByVal mdbPath As String, ByVal isGT As Boolean) As String
        ' The path is trimmed. Non-GT files also get the Jet database password option set from
        ' MDB_PASS.
        Dim strConnection As String = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & mdbPath.Trim()
        If Not isGT Then strConnection &= ";Jet OLEDB:Database Password=" & MDB_PASS
        Return strConnection
    End Function

    '*****************************************
    'マネージャのMDBか（開けて、読むテーブルがあるか）
    '*****************************************
    Public Function IsTvDB(ByVal mdbPath As String, ByVal isGT As Boolean) As Boolean
        Dim objSql As New SqlInterface
        Try
            objSql.Connect(GetConnectionString(mdbPath, isGT), -1)
            ' Zero-row queries (WHERE 1 = 0) only prove that the table exists and can be read. The
            ' event table is checked only for non-GT files; the rule table is checked for both
            ' kinds.
            If Not isGT Then objSql.ExecuteSql("SELECT * FROM event WHERE 1 = 0", -1)
            objSql.ExecuteSql("SELECT * FROM " & RULE_TABLE & " WHERE 1 = 0", -1)
            Return True
        Catch ex As Exception
            ' Any exception, such as a missing file, a wrong password or a missing table, gives
            ' False. Finally always disconnects.
            Return False
        Finally
            objSql.Disconnect()
        End Try
    End Function

    '*****************************************
    'MDBの最適化（source を圧縮して destination に作る）
    '*****************************************
    Public Function mdbOptimization(ByVal source As String, ByVal destination As String, ByVal isGT As Boolean) As Boolean
        Try
            ' A late-bound COM object. Both connection strings use the same isGT setting. JRO
            ' compaction fails if the destination file already exists, and every failure returns
            ' False with no detail.
            Dim objJet As Object = CreateObject("JRO.JetEngine")
            objJet.CompactDatabase(GetConnectionString(source, isGT), GetConnectionString(destination, isGT))
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    '*****************************************
    '番組表データ1件とその詳細を削除
    '*****************************************
    Friend Sub DelEventRecord(ByVal objSql As SqlInterface, ByVal objDB As commonDB, ByVal row As DataRow)
        ' The keys come from a row returned by GetDelRecord. A null key makes CLng throw, and the
        ' caller's Catch then rolls back the whole transaction.
        Dim service_id As Long = CLng(row("service_id"))
        Dim event_id As Long = CLng(row("event_id"))
        Dim transport_stream As Long = CLng(row("transport_stream"))
        Dim original_network_id As Long = CLng(row("original_network_id"))
        With objDB
            ' Rows keyed by service_id and event_id are deleted first. The last two calls also
            ' take transport_stream and original_network_id, and the event row itself is deleted
            ' last.
            .DelAudioComponent(objSql, service_id, event_id)
            .DelComponent(objSql, service_id, event_id)
            .DelContent(objSql, service_id, event_id)
            .DelCopyControl(objSql, service_id, event_id)
            .DelCopyControlComponent(objSql, service_id, event_id)
            .DelDataContents(objSql, service_id, event_id)
            .DelEventGroup(objSql, service_id, event_id)
            .DelEventGroupEvent(objSql, service_id, event_id)
            .DelExpantion(objSql, service_id, event_id)
            .DelSeries(objSql, service_id, event_id)
            .DelShortEvent(objSql, service_id, event_id)
            .DelEventGroupEventNet(objSql, service_id, event_id, transport_stream, original_network_id)
            .DelEvent(objSql, service_id, event_id, transport_stream, original_network_id)
        End With
    End Sub

    '*****************************************
    '過去データの削除（バッチ用、結果はログへ）
    '*****************************************
    Public Function DelRecordBatch(ByVal logFile As String, ByVal mdbPath As String, ByVal delDate As Date) As Boolean
        Dim objSql As New SqlInterface
        Dim objDB As New commonDB
        Try
            ' Batch deletion always opens the database as a non-GT, password-protected file.
            objSql.Connect(GetConnectionString(mdbPath, False), -1)
            Dim dt As DataTable = objDB.GetDelRecord(objSql, delDate)
            ' GetDelRecord returns Nothing for a database layout it does not handle. Throwing
            ' sends that case to the same rollback-and-log path as any other error.
            If dt Is Nothing Then Throw New InvalidOperationException("サポート外のＤＢ形式です。")
            objSql.BeginTransaction()
            ' Every row is deleted inside one transaction, so the table is changed for all rows or
            ' for none.
            For Each row As DataRow In dt.Rows
                DelEventRecord(objSql, objDB, row)
            Next
            objSql.Commit()
            ' Example: 1234 deleted rows are logged as "1,234 件".
            WriteLogFile(logFile, "過去データ削除" & vbTab & delDate.ToString("yyyy/MM/dd") & " より前のデータを " & dt.Rows.Count.ToString("#,##0") & " 件削除しました。")
            Return True
        Catch ex As Exception
            ' Does nothing when the failure came before BeginTransaction.
            objSql.Rollback()
            WriteLogFile(logFile, "◆削除エラー" & vbTab & "ＤＢレコードは削除されませんでした。[" & ex.Message & "]")
            Return False
        Finally
            objSql.Disconnect()
        End Try
    End Function

    '*****************************************
    'このツールが起動して残っているかもしれない補助プロセス (devcon) を終了
    '*****************************************
    Public Sub DustProcessKill()
        ' Every process named devcon is killed. Each Kill's exception is swallowed so that one
        ' failure does not stop the loop.
        For Each objProcess As Process In Process.GetProcessesByName("devcon")
            Try
                objProcess.Kill()
            Catch ex As Exception
                '既に終了している
            End Try
        Next
    End Sub

    '*****************************************
    'おまかせ録画条件を .rbk (CSV) に保存
    '*****************************************
    Public Function saveCSV(ByVal objSql As SqlInterface, ByVal path As String) As Boolean
        Try
            ' The first CSV line holds the column names and each later line holds one row, in the
            ' table's column order.
            Dim dt As DataTable = objSql.ExecuteSql("SELECT * FROM " & RULE_TABLE, -1)
            ' Overwrites the file in UTF-8 with a byte-order mark; File.ReadAllText in loadCSV
            ' detects the mark and drops it.
            Using writer As New StreamWriter(path, False, Encoding.UTF8)
                writer.WriteLine(String.Join(",", dt.Columns.Cast(Of DataColumn)().Select(Function(c) CsvField(c.ColumnName))))
                For Each row As DataRow In dt.Rows
                    writer.WriteLine(String.Join(",", row.ItemArray.Select(Function(v) CsvField(v))))
                Next
            End Using
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    '*****************************************
    '.rbk (CSV) からおまかせ録画条件を置き換える（トランザクションは呼び出し側）
    '*****************************************
    Public Function loadCSV(ByVal objSql As SqlInterface, ByVal path As String) As Boolean
        Try
            ' The whole file is parsed and checked before the table is touched, so a bad header or
            ' field count returns False with no change.
            Dim records As List(Of List(Of String)) = ParseCsv(File.ReadAllText(path, Encoding.UTF8))
            ' A zero-row SELECT, used only to get the live column names and their .NET types.
            Dim columns As DataColumnCollection = CType(objSql.ExecuteSql("SELECT * FROM " & RULE_TABLE & " WHERE 1 = 0", -1), DataTable).Columns
            ' The header must list exactly the table's columns in the same order; names are
            ' compared without regard to case.
            If records.Count = 0 OrElse records(0).Count <> columns.Count Then Return False
            For i As Integer = 0 To columns.Count - 1
                If Not String.Equals(records(0)(i), columns(i).ColumnName, StringComparison.OrdinalIgnoreCase) Then Return False
            Next
            ' Also checks the header row. One record that is too short or too long rejects the
            ' whole file.
            If records.Any(Function(r) r.Count <> columns.Count) Then Return False

            ' All rules are deleted before the inserts. The caller must wrap this in a transaction
            ' and roll back on False; otherwise a failed insert leaves the table only partly
            ' filled.
            objSql.ExecuteSql("DELETE FROM " & RULE_TABLE, -1)
            Dim names As IEnumerable(Of String) = columns.Cast(Of DataColumn)().Select(Function(c) "[" & c.ColumnName & "]")
            ' Example: columns a and b give "INSERT INTO auto_record_rule ([a], [b]) VALUES (?,
            ' ?)". The brackets keep names that are reserved words usable.
            Dim strInsert As String = "INSERT INTO " & RULE_TABLE & " (" & String.Join(", ", names) & ") VALUES (" & String.Join(", ", names.Select(Function(n) "?")) & ")"
            For r As Integer = 1 To records.Count - 1
                Dim values(columns.Count - 1) As Object
                For i As Integer = 0 To columns.Count - 1
                    Dim field As String = records(r)(i)
                    ' Nothing comes from an unquoted empty field, which is how saveCSV writes
                    ' DBNull. A quoted "" field stays an empty string.
                    If field Is Nothing Then
                        values(i) = DBNull.Value
                    Else
                        ' Converts the text with the invariant culture; for example "12" becomes
                        ' 12 in an Int32 column. Text that cannot be converted throws, and the
                        ' function returns False.
                        values(i) = Convert.ChangeType(field, columns(i).DataType, CultureInfo.InvariantCulture)
                    End If
                Next
                objSql.ExecuteSql(strInsert, -1, values)
            Next
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>CSVの1項目。NULL は空、空文字や区切りを含む値は "" で囲む。</summary>
    Private Function CsvField(ByVal value As Object) As String
        ' Written unquoted and empty, so ParseCsv reads it back as Nothing.
        If value Is DBNull.Value Then Return ""
        Dim text As String
        If TypeOf value Is Date Then
            text = CDate(value).ToString("yyyy/MM/dd HH:mm:ss", CultureInfo.InvariantCulture)
        Else
            text = Convert.ToString(value, CultureInfo.InvariantCulture)
        End If
        ' Empty text is quoted so that it reads back as "" and not as NULL. Example: a"b,c is
        ' written as "a""b,c".
        If text = "" OrElse text.IndexOfAny(New Char() {","c, """"c, ControlChars.Cr, ControlChars.Lf}) >= 0 Then
            text = """" & text.Replace("""", """""") & """"
        End If
        Return text
    End Function

    ''' <summary>CSVを行・項目に分ける。囲まれていない空の項目は Nothing、空行は飛ばす。</summary>
    Private Function ParseCsv(ByVal text As String) As List(Of List(Of String))
        Dim records As New List(Of List(Of String))
        Dim record As New List(Of String)
        Dim field As New StringBuilder
        ' Set once the current field contains any quote, so endField keeps a quoted empty field as
        ' "" rather than Nothing.
        Dim quoted As Boolean = False
        ' True between an opening quote and its closing quote. While true, commas and line breaks
        ' are kept as data.
        Dim inQuotes As Boolean = False
        Dim endField As Action = Sub()
                                     record.Add(If(quoted OrElse field.Length > 0, field.ToString(), Nothing))
                                     field.Clear()
                                     quoted = False
                                 End Sub
        Dim endRecord As Action = Sub()
                                      endField()
                                      ' A record that is only one unquoted empty field comes from
                                      ' an empty line, such as the final newline before end of
                                      ' text, and it is dropped.
                                      If record.Count > 1 OrElse record(0) IsNot Nothing Then records.Add(record)
                                      record = New List(Of String)
                                  End Sub
        Dim i As Integer = 0
        While i < text.Length
            Dim c As Char = text(i)
            If inQuotes Then
                If c <> """"c Then
                    field.Append(c)
                ElseIf i + 1 < text.Length AndAlso text(i + 1) = """"c Then
                    field.Append(c)
                    i += 1
                Else
                    ' A closing quote. Any characters after it, up to the next comma or line
                    ' break, are added to the same field.
                    inQuotes = False
                End If
            ElseIf c = """"c Then
                inQuotes = True
                quoted = True
            ElseIf c = ","c Then
                endField()
            ElseIf c = ControlChars.Cr OrElse c = ControlChars.Lf Then
                ' CRLF counts as one line break. A lone CR or a lone LF also ends the record.
                If c = ControlChars.Cr AndAlso i + 1 < text.Length AndAlso text(i + 1) = ControlChars.Lf Then i += 1
                endRecord()
            Else
                field.Append(c)
            End If
            i += 1
        End While
        ' Saves the last record even when the text has no trailing line break.
        endRecord()
        Return records
    End Function

    '*****************************************
    'プロセスの平均CPU使用率(%)：1秒ごとに samples 回測る。動いていなければ 0
    '*****************************************
    Public Function GetCpuPerformanceAve(ByVal processName As String, ByVal samples As Integer, ByVal batchMode As Boolean) As Single
        Dim total As Double = 0
        For i As Integer = 1 To samples
            ' The process list is read again for each sample. If none is running at the start of a
            ' sample, 0 is returned at once and the earlier samples are discarded.
            Dim processes As Process() = Process.GetProcessesByName(processName)
            If processes.Length = 0 Then Return 0
            Dim before As Double = TotalCpuMilliseconds(processes)
            Dim watch As Stopwatch = Stopwatch.StartNew()
            ' Waits about one second in 50 ms sleeps. In interactive mode DoEvents keeps the
            ' window responding during the wait.
            While watch.ElapsedMilliseconds < 1000
                If Not batchMode Then Application.DoEvents()
                Threading.Thread.Sleep(50)
            End While
            ' CPU time used divided by wall time, spread over the logical processors. Example: 500
            ' ms of CPU in 1000 ms on 4 processors gives 500*100/1000/4 = 12.5 %.
            total += (TotalCpuMilliseconds(processes) - before) * 100 / watch.ElapsedMilliseconds / Environment.ProcessorCount
        Next
        ' A samples value of 0 skips the loop and gives 0/0, which is NaN.
        Return CSng(total / samples)
    End Function

    Private Function TotalCpuMilliseconds(ByVal processes As Process()) As Double
        Dim total As Double = 0
        For Each objProcess As Process In processes
            Try
                objProcess.Refresh()
                ' Processes that exit while they are being measured throw here and are left out of
                ' the sum.
                total += objProcess.TotalProcessorTime.TotalMilliseconds
            Catch ex As Exception
                '測定中に終了した
            End Try
        Next
        Return total
    End Function

    '*****************************************
    'サービスの開始・停止。成功時は "Successfully" を含む文字列、失敗時はエラー内容
    '*****************************************
    Public Function ControlServices(ByVal serviceName As String, ByVal mode As WinService, ByVal machineName As String) As String
        Dim target As ServiceControllerStatus = If(mode = WinService.ServiceStart, ServiceControllerStatus.Running, ServiceControllerStatus.Stopped)
        Try
            Using objService As New ServiceController(serviceName, machineName)
                ' Already in the target state: nothing is done, and success is still reported.
                If objService.Status <> target Then
                    If mode = WinService.ServiceStart Then objService.Start() Else objService.Stop()
                    ' Waits at most SERVICE_TIMEOUT seconds; on timeout the exception's message is
                    ' returned.
                    objService.WaitForStatus(target, TimeSpan.FromSeconds(SERVICE_TIMEOUT))
                End If
            End Using
            ' Example: "Svc: Running Successfully". Callers check for the word "Successfully",
            ' because a failure returns only the error message.
            Return serviceName & ": " & target.ToString() & " Successfully"
        Catch ex As Exception
            Return ex.Message
        End Try
    End Function

    '*****************************************
    '外部プログラムの実行（wait なら終了を待って終了コードを返す）
    '*****************************************
    Public Function ExecProcess(ByVal hWnd As IntPtr, ByRef exitCode As Integer, ByVal exePath As String, ByVal arguments As String,
                                ByVal wait As Boolean, ByVal noWindow As Boolean, ByVal windowStyle As ProcessWindowStyle) As Boolean
        Try
            'Mono (Unix) は引数の文字列をシェルと同じく解釈するため、"\" をそのまま渡すには重ねる
            If Path.DirectorySeparatorChar = "/"c Then arguments = arguments.Replace("\", "\\")
            Dim info As New ProcessStartInfo(exePath, arguments)
            ' Without the shell, exePath must be an executable program. CreateNoWindow takes
            ' effect only in this mode.
            info.UseShellExecute = False
            info.CreateNoWindow = noWindow
            info.WindowStyle = windowStyle
            Using objProcess As Process = Process.Start(info)
                ' Without wait, exitCode is left unchanged. Disposing the Process object releases
                ' it but does not stop the started program.
                If wait Then
                    objProcess.WaitForExit()
                    exitCode = objProcess.ExitCode
                End If
            End Using
            Return True
        Catch ex As Exception
            ' A failure to start, such as a missing executable, returns False.
            Return False
        End Try
    End Function

End Class
