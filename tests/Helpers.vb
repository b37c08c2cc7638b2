Imports System.Diagnostics
Imports System.Reflection
Imports System.Threading
Imports Mono.Data.Sqlite

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' テストの準備：プログラムの置き場所（テストはここで実行する）、見本のMDB、INI、
''' マネージャとサービスの代替品。
''' </summary>
Friend Module Env
    ''' <summary>
    ''' ProgramBase also fixes the domain's base folder, so it runs first, when the module is
    ''' initialised.
    ''' </summary>
    Public ReadOnly ProgramDir As String = ProgramBase()
    ''' <summary>
    ''' Four levels above the program folder. The mtvManager build and schema.sql are looked up from
    ''' here.
    ''' </summary>
    Public ReadOnly RepoDir As String = Path.GetFullPath(Path.Combine(ProgramDir, "..", "..", "..", ".."))
    Public ReadOnly IniPath As String = Path.Combine(ProgramDir, "mAgicTVDbOptimizer.ini")
    ''' <summary>
    ''' The order sets the order of ServiceStates' output.
    ''' </summary>
    Public ReadOnly Services As String() = {"Capture Device Service", "IviRegMgr", "mAgicTVDigital"}

    ''' <summary>
    ''' xunit はテストの AppDomain の基底フォルダを末尾の "/" なしで設定する。プログラムは BaseDirectory に
    ''' そのままファイル名をつなぐため、プログラムの起動時と同じく末尾に "/" を付ける。
    ''' </summary>
    Private Function ProgramBase() As String
        ' The non-public property gives the domain's own setup object, so setting ApplicationBase
        ' on it changes what BaseDirectory returns below.
        Dim setup As AppDomainSetup = CType(GetType(AppDomain).GetProperty("SetupInformationNoCopy", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(AppDomain.CurrentDomain), AppDomainSetup)
        ' Trimming first leaves exactly one trailing "/" whether or not one was there.
        setup.ApplicationBase = AppDomain.CurrentDomain.BaseDirectory.TrimEnd("/"c) & "/"
        Return AppDomain.CurrentDomain.BaseDirectory
    End Function

    ''' <summary>
    ''' 新しいフォルダに schema.sql から MDB を作る。番組表データは30件：30日前・3日前・5日後に終わるものが
    ''' 10件ずつ、それぞれ詳細行付き。おまかせ録画条件は2件。
    ''' </summary>
    Public Function NewMdb(Optional ByVal name As String = "tv.mdb") As String
        ' A fresh folder for every MDB, so tests never share a database, log or backup.
        Dim dir As String = Path.Combine(Path.GetTempPath(), "dbopt-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        Dim mdb As String = Path.Combine(dir, name)
        Sql(mdb, File.ReadAllText(Path.Combine(RepoDir, "stubs", "schema.sql")))
        ' The recursive query yields i = 1 to 30. i % 3 picks the end time: 0 gives 30 days ago, 1
        ' gives 3 days ago, 2 gives 5 days ahead. For example, i = 3 ends 30 days ago, and each
        ' group has 10.
        Sql(mdb, "WITH RECURSIVE n(i) AS (SELECT 1 UNION ALL SELECT i + 1 FROM n WHERE i < 30) " &
                 "INSERT INTO event SELECT 1, i, 7, 4, datetime('now', 'localtime', CASE i % 3 WHEN 0 THEN '-30 days' WHEN 1 THEN '-3 days' ELSE '+5 days' END) FROM n;" &
                 "INSERT INTO shortevent_desc SELECT service_id, event_id FROM event;" &
                 "INSERT INTO event_group_desc_eventnet SELECT service_id, event_id, 7, 4 FROM event;" &
                 "INSERT INTO auto_record_rule VALUES (1, 'ニュース', 101, 1, 127, '19:00', '', 1), (2, '映画, ""洋画""', 102, 6, 64, '21:00', '23:30', NULL);")
        Return mdb
    End Function

    ''' <summary>
    ''' Opens a new connection per call. The text may hold several statements, as NewMdb uses, and
    ''' the result is the first value of the first row, or Nothing.
    ''' </summary>
    Public Function Sql(ByVal mdb As String, ByVal text As String) As Object
        Using connection As New SqliteConnection("Data Source=" & mdb)
            connection.Open()
            Using command As New SqliteCommand(text, connection)
                Return command.ExecuteScalar()
            End Using
        End Using
    End Function

    ''' <summary>圧縮で縮むよう、MDBに約200KBの空きページを作る</summary>
    Public Sub AddFreeSpace(ByVal mdb As String)
        ' The 200000-byte blob takes many pages. Dropping the table leaves them free in the file
        ' until it is compacted.
        Sql(mdb, "CREATE TABLE junk (x); INSERT INTO junk VALUES (zeroblob(200000)); DROP TABLE junk;")
    End Sub

    ''' <summary>おまかせ録画条件のページを壊す（開けるが、圧縮は途中で失敗し空のファイルを残す）</summary>
    Public Sub Damage(ByVal mdb As String)
        ' rootpage counts from 1, so the table's page starts at (rootpage - 1) * page_size. For
        ' example, rootpage 5 with 4096-byte pages gives offset 16384. Zeroing the first byte of a
        ' b-tree page leaves no valid page type.
        Dim offset As Long = (CLng(Sql(mdb, "SELECT rootpage FROM sqlite_master WHERE name = 'auto_record_rule'")) - 1) * CLng(Sql(mdb, "PRAGMA page_size"))
        Using file As New FileStream(mdb, FileMode.Open)
            file.Position = offset
            file.WriteByte(0)
        End Using
    End Sub

    ''' <summary>プログラムと同じ形のファイルサイズ（KB、切り捨て）</summary>
    Public Function Kb(ByVal path As String) As String
        ' Integer division truncates. For example, 205823 bytes gives 200, shown with the current
        ' culture's group separator as "200 KB".
        Return (New FileInfo(path).Length \ 1024).ToString("#,##0") & " KB"
    End Function

    Public Function Count(ByVal mdb As String, ByVal table As String) As Long
        Return CLng(Sql(mdb, "SELECT count(*) FROM " & table))
    End Function

    Public Function Rules(ByVal mdb As String) As String
        ' One string for all rules, with NULL written as N, so NULL and '' compare as different.
        Return CStr(Sql(mdb, "SELECT group_concat(ifnull(rule_id, 'N') || '|' || ifnull(keyword, 'N') || '|' || ifnull(end_time, 'N') || '|' || ifnull(enabled, 'N'), ';') FROM auto_record_rule"))
    End Function

    ''' <summary>プログラムの隣に INI を書く（ログはMDBの隣の Log）</summary>
    Public Sub WriteIni(ByVal mdb As String, Optional ByVal delRecord As String = "1", Optional ByVal deviceIds As String = "")
        Dim logDir As String = Path.Combine(Path.GetDirectoryName(mdb), "Log")
        Directory.CreateDirectory(logDir)
        ' BackupPath is the MDB's folder. Restart is 1 only when device IDs are given.
        File.WriteAllLines(IniPath, {"[Application]", "DbFilePath=" & mdb, "BackupPath=" & Path.GetDirectoryName(mdb), "LogPath=" & logDir,
                                     "[DbDelete]", "DelRecord=" & delRecord, "BackDeleteDay=10",
                                     "[Device]", "Restart=" & If(deviceIds = "", "0", "1"), "DeviceID=" & deviceIds})
        ' Rewritten on every call, so a test that changes it affects only itself.
        File.WriteAllLines(Path.Combine(ProgramDir, "devcon-devices.txt"), {"PCI\VEN_1&DEV_2\3", "USB\VID_4"})
    End Sub

    Public Function LogText(ByVal mdb As String) As String
        ' The log file is named after today's date, so a test reads the log of the day it runs.
        Return File.ReadAllText(Path.Combine(Path.GetDirectoryName(mdb), "Log", Now.ToString("yyyyMMdd") & "_BatchLog.log"))
    End Function

    ''' <summary>
    ''' マネージャの代替品 (mtvManager) を起動し、名前をレジストリに書くまで待つ。
    ''' Mono は自分の子プロセスの CPU 時間を 0 と返すため、setsid で子でないプロセスにする。
    ''' </summary>
    Public Function StartManager(ByVal ParamArray args() As String) As Process
        ' Other managers are stopped first, so the Single below sees only the new one.
        StopManagers()
        Dim exe As String = Path.Combine(RepoDir, "stubs", "mtvManager", "bin", "mtvManager")
        ' setsid -f runs the manager in a new session, so it is not this process's child. The
        ' manager inherits the redirected output, and ReadLine waits for the name it prints once
        ' its registry write has finished.
        Using starter As Process = Process.Start(New ProcessStartInfo("setsid", "-f """ & exe & """ " & String.Join(" ", args)) With {.UseShellExecute = False, .RedirectStandardOutput = True})
            starter.StandardOutput.ReadLine()
        End Using
        ' Single throws unless exactly one live manager is running.
        Return Process.GetProcessById(Managers().Single())
    End Function

    Public Sub StopManagers()
        ' Kills every process named mtvManager, then polls every 50 ms for up to 10 s until all
        ' are gone. A timeout is not reported.
        For Each manager As Process In Process.GetProcessesByName("mtvManager")
            manager.Kill()
        Next
        Dim limit As Date = Now.AddSeconds(10)
        While Process.GetProcessesByName("mtvManager").Length > 0 AndAlso Now < limit
            Thread.Sleep(50)
        End While
    End Sub

    Public Sub SetServices(ByVal state As String)
        ' Each service is a file in the program folder holding its state.
        Directory.CreateDirectory(Path.Combine(ProgramDir, "services"))
        For Each service As String In Services
            File.WriteAllText(Path.Combine(ProgramDir, "services", service), state)
        Next
    End Sub

    ''' <summary>動いている（ゾンビでない）マネージャのプロセスID</summary>
    Public Function Managers() As Integer()
        ' In /proc/<id>/stat, the text after the last ")" begins with the process state letter.
        ' The last ")" is used because the name in parentheses may contain one. Zombies (Z) are
        ' left out.
        Return Process.GetProcessesByName("mtvManager").Select(Function(p) p.Id).Where(Function(id) File.Exists("/proc/" & id & "/stat") AndAlso File.ReadAllText("/proc/" & id & "/stat").Split(")"c).Last().Trim()(0) <> "Z"c).ToArray()
    End Function

    Public Function ServiceStates() As String
        ' The states joined with commas in Services order, for example "Running,Stopped,Running".
        Return String.Join(",", Services.Select(Function(s) File.ReadAllText(Path.Combine(ProgramDir, "services", s))))
    End Function

    ''' <summary>プログラムを別プロセスで（バッチとして）実行し、終了コードを返す</summary>
    Public Function RunProgram(ByVal ParamArray args() As String) As Integer
        ' The arguments are joined with spaces and not quoted, so each must be free of spaces.
        Using program As Process = Process.Start(New ProcessStartInfo("mono", """" & Path.Combine(ProgramDir, "mAgicTVDbOptimizer.exe") & """ " & String.Join(" ", args)) With {.UseShellExecute = False})
            ' A run that takes more than two minutes fails the test instead of hanging it.
            Assert.True(program.WaitForExit(120000), "batch run did not end")
            Return program.ExitCode
        End Using
    End Function
End Module

''' <summary>
''' 画面のテストを専用のSTAスレッド（フォームの既定インスタンスもそのスレッドのもの）で実行し、
''' 開いたモーダルダイアログに答える。メッセージボックスには Answer で答えて "タイトル|本文" を記録し、
''' それ以外は一番上のダイアログを OnDialog に渡す。
''' </summary>
Friend Class Ui
    ''' <summary>
    ''' Each message box is recorded as "title|text", in the order shown.
    ''' </summary>
    Public ReadOnly Messages As New List(Of String)
    ''' <summary>
    ''' A box stays open for a few ticks after its DialogResult is set. The set keeps it from being
    ''' recorded twice.
    ''' </summary>
    Private ReadOnly answered As New HashSet(Of Form)
    ''' <summary>
    ''' The dialog whose OnDialog call is still running. Tick does not hand it over again until that
    ''' call ends.
    ''' </summary>
    Private acting As Form
    ''' <summary>
    ''' The result given to every message box.
    ''' </summary>
    Public Answer As DialogResult = DialogResult.OK
    ''' <summary>
    ''' Receives the top non-message dialog on every tick while it stays open, so it must tolerate
    ''' repeated calls.
    ''' </summary>
    Public OnDialog As Action(Of Form)

    Public Sub Run(ByVal body As Action)
        Dim failure As Exception = Nothing
        Dim thread As New Thread(Sub()
                                     ' The timer belongs to this thread and fires only while the
                                     ' thread pumps messages, as it does inside modal dialogs and
                                     ' message boxes.
                                     Using timer As New System.Windows.Forms.Timer With {.Interval = 50}
                                         AddHandler timer.Tick, AddressOf Tick
                                         timer.Start()
                                         Try
                                             body()
                                         Catch ex As Exception
                                             ' The exception is kept so that Run can rethrow it on
                                             ' the test's thread, where xunit sees it.
                                             failure = ex
                                         End Try
                                     End Using
                                     ' このスレッドのフォームを破棄する（既定インスタンスは Nothing を入れると破棄される）
                                     Dim defaults As Object = Global.mAgicTV_DbOptimizer.My.MyProject.Forms
                                     ' Setting each default form instance of the program to
                                     ' Nothing disposes it, so the next Run starts with new ones.
                                     For Each instance As PropertyInfo In defaults.GetType().GetProperties().Where(Function(p) GetType(Form).IsAssignableFrom(p.PropertyType))
                                         instance.SetValue(defaults, Nothing)
                                     Next
                                     ' Copied to a list, because disposing a form removes it from
                                     ' OpenForms.
                                     For Each form As Form In Application.OpenForms.Cast(Of Form)().ToList()
                                         form.Dispose()
                                     Next
                                 End Sub)
        thread.SetApartmentState(ApartmentState.STA)
        thread.Start()
        Assert.True(thread.Join(120000), "UI run did not end")
        ' ExceptionDispatchInfo keeps the original stack trace of the failure.
        If failure IsNot Nothing Then Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(failure).Throw()
    End Sub

    Private Sub Tick(ByVal sender As Object, ByVal e As EventArgs)
        ' Only visible modal forms. The last one is taken as the top dialog.
        Dim dialogs As List(Of Form) = Application.OpenForms.Cast(Of Form)().Where(Function(f) f.Visible AndAlso f.Modal).ToList()
        ' Message boxes are recognised by the name of their form type.
        Dim boxes As List(Of Form) = dialogs.Where(Function(f) f.GetType().Name = "MessageBoxForm").ToList()
        ' HashSet.Add returns False for a box already seen, so each box is answered and recorded
        ' once.
        For Each box As Form In boxes.Where(Function(f) answered.Add(f)).ToList()
            ' The box's text is read from its first non-public string field whose name contains
            ' "text".
            Dim textField As FieldInfo = box.GetType().GetFields(BindingFlags.NonPublic Or BindingFlags.Instance).First(Function(f) f.FieldType Is GetType(String) AndAlso f.Name.ToLower().Contains("text"))
            Messages.Add(box.Text & "|" & CStr(textField.GetValue(box)))
            ' Setting DialogResult on a modal form closes it.
            box.DialogResult = Answer
        Next
        ' Waits while a message box is open, when there is no dialog or no handler, or while the
        ' top dialog is still being handled.
        If boxes.Count > 0 OrElse dialogs.Count = 0 OrElse OnDialog Is Nothing OrElse dialogs.Last() Is acting Then Return
        ' 1つのダイアログへの操作が終わるまで（その中で開いたダイアログを除き）次の操作をしない
        Dim top As Form = dialogs.Last()
        Dim previous As Form = acting
        acting = top
        ' Queued on the message loop, so Tick returns first. Dialogs that OnDialog opens run their
        ' own modal loops, in which Tick keeps firing and hands them over in turn.
        top.BeginInvoke(Sub()
                            Try
                                OnDialog(top)
                            Finally
                                ' Restores the outer dialog as acting when a nested dialog's
                                ' handler ends. When the outer handler ends, acting is cleared, so
                                ' a dialog that stays open is handed over again.
                                acting = previous
                            End Try
                        End Sub)
    End Sub

    ''' <summary>コントロールにマウスを重ねたときの処理を起こす</summary>
    Public Shared Sub Hover(ByVal control As Control)
        ' OnMouseHover is protected, so it is called by reflection to raise MouseHover.
        GetType(Control).GetMethod("OnMouseHover", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(control, {EventArgs.Empty})
    End Sub
End Class
