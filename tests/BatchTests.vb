''' <summary>コマンドライン (/B, /R) で実行するバッチ処理。プログラムを別プロセスで起動する。</summary>
Public Class BatchTests
    Implements IDisposable

    ''' <summary>
    ''' xunit makes a new instance of this class for each test and disposes it afterwards, so every
    ''' mtvManager a test started is killed before the next test runs.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        StopManagers()
    End Sub

    <Fact>
    Public Sub BatchOptimizeDeletesCompactsAndLogsSizes()
        Dim mdb As String = NewMdb()
        AddFreeSpace(mdb)
        ' The size is read before the run so that the log's pre-run line can be matched and the
        ' size after the run can be shown to differ.
        Dim before As String = Kb(mdb)
        WriteIni(mdb)
        StartManager()
        Assert.Equal(0, RunProgram("/b"))
        Dim log As String = LogText(mdb)
        Assert.Contains("最適化前ファイルサイズ： " & before, log)
        ' NewMdb makes 10 events that ended 30 days ago. With BackDeleteDay=10 from WriteIni only
        ' those fall before the cutoff, so 10 are deleted and 20 remain.
        Assert.Contains("より前のデータを 10 件削除しました。", log)
        Assert.Contains("最適化完了" & vbTab & "MDBファイルは正常に最適化されました。", log)
        Assert.Contains("最適化後ファイルサイズ： " & Kb(mdb), log)
        Assert.NotEqual(before, Kb(mdb))
        Assert.Equal(20, Count(mdb, "event"))
    End Sub

    <Fact>
    Public Sub BatchOptimizeInGtModeCompactsEveryMdbOfTheFolder()
        Dim mdb As String = NewMdb()
        Dim other As String = Path.Combine(Path.GetDirectoryName(mdb), "sub", "other.mdb")
        Directory.CreateDirectory(Path.GetDirectoryName(other))
        AddFreeSpace(mdb)
        File.Copy(mdb, other)
        Dim before As Long = New FileInfo(other).Length
        WriteIni(mdb)
        StartManager("/gt")
        Assert.Equal(0, RunProgram("/B"))
        Assert.True(New FileInfo(mdb).Length < before)
        Assert.True(New FileInfo(other).Length < before)
        ' All 30 events remain, so when the manager runs with /gt the batch compacts every file
        ' but deletes no rows.
        Assert.Equal(30, Count(mdb, "event"))
        Dim log As String = LogText(mdb)
        Assert.Contains(vbTab & "other.mdb　：" & Kb(other), log)
        Assert.Contains("最適化完了", log)

        ' 圧縮に失敗したファイルはそのまま
        Damage(other)
        Dim saved As Byte() = File.ReadAllBytes(other)
        Assert.Equal(0, RunProgram("/B"))
        ' The exit code is still 0 and the damaged file is left byte for byte as it was; only the
        ' log reports the failure.
        Assert.Equal(saved, File.ReadAllBytes(other))
        Assert.Contains("other.mdbファイルは元に戻され、以降の操作はキャンセルされました。", LogText(mdb))
    End Sub

    <Fact>
    Public Sub BatchRestartLogsEachStepAndRunsAfterOptimize()
        Dim mdb As String = NewMdb()
        WriteIni(mdb, deviceIds:="PCI\VEN_1&DEV_2\3")
        SetServices("Running")
        StartManager()
        Assert.Equal(0, RunProgram("/R"))
        Dim steps As String() = {"mAgicTV関連プロセスの再起動を開始します。", "起動中のmAgicTV関連プロセスを全て終了しました。", "mAgicTV関連サービスを停止しました。",
                                 "デバイスドライバの再起動が正常に完了しました。", "サービスの開始が正常に完了しました。", "mAgicTV関連プロセスの再起動が完了しました。"}
        Dim log As String = LogText(mdb)
        ' Each line keeps only the text after its last tab, and only lines that are among the
        ' steps, so the test checks that every step appears and in this order.
        Assert.Equal(steps, log.Split({vbCrLf}, StringSplitOptions.RemoveEmptyEntries).Select(Function(l) l.Split(vbTab(0)).Last()).Where(Function(l) steps.Contains(l)))
        Assert.Equal("Running,Running,Running", ServiceStates())

        Threading.Thread.Sleep(1000)
        Assert.Equal(0, RunProgram("/B", "/R"))
        ' The day's log file keeps growing across runs, so only the text added by the second run
        ' is examined.
        log = LogText(mdb).Substring(log.Length)
        ' With /B and /R together, the optimization must finish before the restart completes. The
        ' log is passed as the failure message.
        Assert.True(log.IndexOf("最適化完了") >= 0 AndAlso log.IndexOf("最適化完了") < log.IndexOf("mAgicTV関連プロセスの再起動が完了しました。"), log)
    End Sub

End Class
