''' <summary>各仕事が頼る共通処理の規則と失敗時の動き</summary>
Public Class CommonTests

    ''' <summary>
    ''' Each test gets its own instance, because xunit creates a new test class for every test.
    ''' </summary>
    Private ReadOnly objCommon As New common

    Private Function Connect(ByVal mdb As String) As SqlInterface
        Dim objSql As New SqlInterface
        ' The connection string is built by the program itself, so these tests open the file the
        ' same way it does.
        objSql.Connect(objCommon.GetConnectionString(mdb, False), -1)
        Return objSql
    End Function

    <Fact>
    Public Sub IniAddsMissingKeysAndKeepsTheRest()
        Dim path As String = IO.Path.GetTempFileName()
        File.WriteAllLines(path, {"; note", "[A]", "x=1", "", "[B]", "y = 2"})
        Dim ini As New commonINI(path)
        ini.SetIniString("A", "z", "3")
        ini.SetIniString("b", "Y", "4")
        ini.SetIniString("C", "w", "5")
        ' z goes after the last key of A, before the blank line. "y = 2" is matched in section "b"
        ' despite case and the spaces, and is rewritten in the caller's case. The missing section
        ' C is appended at the end. The comment line and the blank line stay as they were.
        Assert.Equal({"; note", "[A]", "x=1", "z=3", "", "[B]", "Y=4", "[C]", "w=5"}, File.ReadAllLines(path))
        ' Lookups ignore case in both section and key.
        Assert.Equal("4", ini.GetIniString("B", "y", ""))
        Assert.Equal("none", ini.GetIniString("A", "v", "none"))
        ' A file that does not exist gives the default instead of an error.
        Assert.Equal("none", New commonINI(path & ".missing").GetIniString("A", "x", "none"))
    End Sub

    <Fact>
    Public Sub DeleteCutoffKeepsEntriesEndingOnTheCutoffDay()
        Dim mdb As String = NewMdb()
        Sql(mdb, "DELETE FROM event; INSERT INTO event VALUES (1, 1, 7, 4, '2026-12-05 23:59:59'), (1, 2, 7, 4, '2026-12-06 00:00:00'), (1, 3, 7, 4, '2026-12-06 10:00:00'), (1, 4, 7, 4, datetime('now', 'localtime'));")
        Dim objSql As SqlInterface = Connect(mdb)
        Dim culture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
        Try
            ' With a cutoff of 10:00 on Dec 6, event 2 (ending at 00:00) and event 3 (ending at
            ' 10:00) are kept, and only event 1, ending the day before, is returned. The
            ' comparison is by day, not by time.
            Dim rows As DataTable = New commonDB().GetDelRecord(objSql, #12/6/2026 10:00:00 AM#)
            Assert.Equal({1L}, rows.Rows.Cast(Of DataRow)().Select(Function(r) CLng(r("event_id"))))
            ' 過去のデータは今日より前に終わったもの。日付の区切りが "/" でない文化でも同じ
            Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("hu-HU")
            Assert.Equal(3, New commonDB().GetPastRecord(objSql).Rows.Count)
        Finally
            ' The culture is set on the shared test thread, so it is restored even when an
            ' assertion fails.
            Threading.Thread.CurrentThread.CurrentCulture = culture
            objSql.Disconnect()
        End Try
    End Sub

    <Fact>
    Public Sub TvDbCheckAndCompactionRefuseMissingForeignAndBrokenFiles()
        Dim mdb As String = NewMdb()
        Dim text As String = Path.ChangeExtension(mdb, ".txt")
        File.WriteAllText(text, "not a database")
        Assert.True(objCommon.IsTvDB(mdb, False))
        Assert.False(objCommon.IsTvDB(mdb & ".missing", False))
        Assert.False(objCommon.IsTvDB(text, False))
        Assert.False(objCommon.mdbOptimization(mdb & ".missing", mdb & ".out", False))
        Assert.False(objCommon.mdbOptimization(text, mdb & ".out", False))
        Sql(mdb, "DROP TABLE event")
        Assert.False(objCommon.IsTvDB(mdb, False))
        ' With True, a file lacking the event table is still accepted. Dropping auto_record_rule
        ' as well makes it fail in both modes.
        Assert.True(objCommon.IsTvDB(mdb, True))
        Sql(mdb, "DROP TABLE auto_record_rule")
        Assert.False(objCommon.IsTvDB(mdb, True))
    End Sub

    <Fact>
    Public Sub RestoreRefusesFilesThatAreNoBackup()
        Dim mdb As String = NewMdb()
        Dim saved As String = Rules(mdb)
        Dim rbk As String = Path.ChangeExtension(mdb, ".rbk")
        Dim header As String = "rule_id,keyword,service_id,genre,weekdays,start_time,end_time,enabled"
        ' The three files are empty, have a header with too few columns, and have a valid first
        ' row followed by a short one. Each must be refused as a whole.
        For Each content As String In {"", "rule_id,keyword" & vbCrLf & "1,a", header & vbCrLf & "1,a,1,1,1,,,1" & vbCrLf & "2,b"}
            File.WriteAllText(rbk, content)
            Dim objSql As SqlInterface = Connect(mdb)
            objSql.BeginTransaction()
            Assert.False(objCommon.loadCSV(objSql, rbk))
            objSql.Rollback()
            objSql.Disconnect()
            ' The rules are compared after the rollback, so this shows that nothing the failed
            ' load did is left in the committed data.
            Assert.Equal(saved, Rules(mdb))
        Next
    End Sub

    <Fact>
    Public Sub ServiceControlCountsAReachedStateAsDoneAndReportsMissingService()
        SetServices("Running")
        ' Starting a service that is already Running still counts as success.
        Assert.Contains("Successfully", objCommon.ControlServices("IviRegMgr", common.WinService.ServiceStart, Environment.MachineName))
        Assert.Contains("Successfully", objCommon.ControlServices("IviRegMgr", common.WinService.ServiceStop, Environment.MachineName))
        ' Only IviRegMgr, second in Services, changed state.
        Assert.Equal("Running,Stopped,Running", ServiceStates())
        Dim missing As String = objCommon.ControlServices("NoSuchService", common.WinService.ServiceStop, Environment.MachineName)
        ' For a service that does not exist, the result names the service and does not report
        ' success.
        Assert.DoesNotContain("Successfully", missing)
        Assert.Contains("NoSuchService", missing)
    End Sub

    <Fact>
    Public Sub ExecProcessPassesArgumentsAndReturnsExitCode()
        WriteIni(NewMdb())
        Dim devcon As String = Path.Combine(ProgramDir, "devcon.exe")
        Dim exitCode As Integer = -1
        ' The first ID matches an entry of devcon-devices.txt, written by WriteIni, exactly and
        ' gives exit code 0. The shorter prefix below gives 1.
        Assert.True(objCommon.ExecProcess(IntPtr.Zero, exitCode, devcon, "restart PCI\VEN_1&DEV_2\3", True, True, ProcessWindowStyle.Hidden))
        Assert.Equal(0, exitCode)
        Assert.True(objCommon.ExecProcess(IntPtr.Zero, exitCode, devcon, "restart PCI\VEN_1", True, True, ProcessWindowStyle.Hidden))
        Assert.Equal(1, exitCode)
        ' An executable that does not exist makes ExecProcess return False rather than throw.
        Assert.False(objCommon.ExecProcess(IntPtr.Zero, exitCode, devcon & ".missing", "restart X", True, True, ProcessWindowStyle.Hidden))
    End Sub

    <Fact>
    Public Sub CpuUseIsZeroWhenNoSuchProcessRuns()
        ' A process name that matches nothing gives 0 instead of an error.
        Assert.Equal(0.0F, objCommon.GetCpuPerformanceAve("no-such-process", 5, True))
    End Sub

End Class
