''' <summary>画面から行う仕事（フォームはプログラムと同じ既定インスタンスで開く）</summary>
Public Class FormTests
    Implements IDisposable

    ''' <summary>
    ''' A new Ui for each test, so Messages, Answer and OnDialog start fresh.
    ''' </summary>
    Private ReadOnly ui As New Ui

    Public Sub Dispose() Implements IDisposable.Dispose
        StopManagers()
    End Sub

    ''' <summary>メイン画面を開いて action を実行する</summary>
    Private Sub WithMain(ByVal action As Action(Of frmMain))
        ' The form is shown without a message loop of its own. Ui.Tick only fires inside modal
        ' dialogs that the action opens, and Ui.Run disposes every form afterwards.
        ui.Run(Sub()
                   Dim main As New frmMain
                   main.Show()
                   action(main)
               End Sub)
    End Sub

    ''' <summary>設定画面が INI を読み終えたか（Shown で格納場所が埋まる）</summary>
    Private Function Shown(ByVal settings As config) As Boolean
        ' Ui.Tick hands the top dialog to OnDialog again about every 50 ms until it closes.
        ' Handlers therefore return early until this is true and act on a later tick, after the
        ' dialog has loaded its values.
        Return settings IsNot Nothing AndAlso settings.txtBackupPath.Text <> ""
    End Function

    Private Sub CancelSettings(ByVal dialog As Form)
        ' Used where a run may open the settings dialog; cancelling it lets the run go on.
        If Shown(TryCast(dialog, config)) Then CType(dialog, config).btnCancel.PerformClick()
    End Sub

    <Fact>
    Public Sub StartShowsSizeAndHelpAndQuits()
        Dim mdb As String = NewMdb()
        WriteIni(mdb)
        StartManager()
        WithMain(Sub(main)
                     ' The size is read by the test from the same file, so both use Kb's format:
                     ' truncated KB with group separators.
                     Assert.Equal("MDBファイルサイズ： " & Kb(mdb), main.lblMsg.Text)
                     ' Hovering a button replaces the size with that button's help text.
                     Ui.Hover(main.btnBackup)
                     Assert.StartsWith("おまかせ録画条件のバックアップを行います。", main.lblMsg.Text)
                     main.File_QuitMenuItem.PerformClick()
                     Assert.True(main.IsDisposed)
                 End Sub)
        ' No message box appeared during start, hover or quit.
        Assert.Empty(ui.Messages)
    End Sub

    <Fact>
    Public Sub IncompleteIniOpensSettingsWhichSaveAndCreateFolders()
        Dim mdb As String = NewMdb()
        Dim folder As String = Path.GetDirectoryName(mdb)
        ' An empty INI lacks the required keys, which is what makes the main form open the
        ' settings dialog handled below.
        File.WriteAllText(IniPath, "")
        StartManager()
        ui.OnDialog = Sub(dialog)
                          Dim settings As config = TryCast(dialog, config)
                          If Not Shown(settings) Then Return
                          settings.txtMDB.Text = mdb
                          settings.txtBackupPath.Text = Path.Combine(folder, "bk")
                          settings.txtLogPath.Text = Path.Combine(folder, "log")
                          settings.cbxDBDelete.Checked = True
                          settings.txtBackDay.Text = "14"
                          ' These paths do not exist yet; pressing OK is what creates them, as the
                          ' asserts below show.
                          settings.btnOK.PerformClick()
                      End Sub
        ' After OK, the main form uses the MDB chosen in the dialog.
        WithMain(Sub(main) Assert.Equal("MDBファイルサイズ： " & Kb(mdb), main.lblMsg.Text))
        Dim ini As New commonINI(IniPath)
        Assert.Equal(mdb, ini.GetIniString("Application", "DbFilePath", ""))
        Assert.Equal("1", ini.GetIniString("DbDelete", "DelRecord", ""))
        Assert.Equal("14", ini.GetIniString("DbDelete", "BackDeleteDay", ""))
        Assert.True(Directory.Exists(Path.Combine(folder, "bk")))
        Assert.True(Directory.Exists(Path.Combine(folder, "log")))
    End Sub

    <Fact>
    Public Sub SettingsRefuseBadDayCountAndRestartWithoutDevice()
        ' DelRecord=0, so the first step must tick the delete box itself.
        WriteIni(NewMdb(), "0")
        ' The INI text is kept to show that no refused or cancelled OK wrote anything.
        Dim saved As String = File.ReadAllText(IniPath)
        ' Each step closes nothing when its OK is refused. Tick answers the error box, the
        ' settings dialog becomes the top dialog again, and the next step is taken.
        Dim steps As New Queue(Of Action(Of config))
        steps.Enqueue(Sub(s)
                          s.cbxDBDelete.Checked = True
                          s.txtBackDay.Text = ""
                          s.btnOK.PerformClick()
                      End Sub)
        ' "abc" is not a number, and "1" is below the smallest allowed count of 2.
        For Each days As String In {"abc", "1"}
            steps.Enqueue(Sub(s)
                              s.txtBackDay.Text = days
                              s.btnOK.PerformClick()
                          End Sub)
        Next
        steps.Enqueue(Sub(s)
                          s.txtBackDay.Text = "14"
                          ' A valid day count, but WriteIni registered no device, so asking to
                          ' restart drivers is refused.
                          s.cbxRestartDriver.Checked = True
                          s.btnOK.PerformClick()
                      End Sub)
        ' The last step cancels, so the dialog closes without saving.
        steps.Enqueue(Sub(s) s.btnCancel.PerformClick())
        ' The Count check keeps later ticks from dequeuing an empty queue while the dialog is
        ' closing.
        ui.OnDialog = Sub(dialog) If Shown(TryCast(dialog, config)) AndAlso steps.Count > 0 Then steps.Dequeue()(CType(dialog, config))
        ui.Run(Sub()
                   Using settings As New config
                       settings.ShowDialog()
                   End Using
               End Sub)
        ' One error per refused OK, in the order the steps were queued.
        Assert.Equal({"入力エラー|日数は入力必須です", "入力エラー|日数は数値のみ入力してください",
                      "入力エラー|2日前より少ない日数は入力できません", "入力エラー|再起動するデバイスを登録してください"}, ui.Messages)
        Assert.Equal(saved, File.ReadAllText(IniPath))
    End Sub

    <Fact>
    Public Sub DeviceListAddsAndRemovesIds()
        ' The device list starts as A and X.
        WriteIni(NewMdb(), deviceIds:="A;X")
        ui.OnDialog = Sub(dialog)
                          Dim settings As config = TryCast(dialog, config)
                          ' This branch matches only while the list is still exactly A, X. Delete
                          ' removes X, and Append opens getDriver modally inside this call. Tick
                          ' then hands that nested dialog to the third branch, which enters B.
                          ' Once the list is A, B, the next tick presses OK.
                          If settings IsNot Nothing AndAlso settings.lbxDeviceID.Items.Count = 2 AndAlso settings.lbxDeviceID.Items(1).ToString() = "X" Then
                              settings.lbxDeviceID.SelectedIndex = 1
                              settings.menuItemDelete.PerformClick()
                              settings.menuItemAppend.PerformClick()
                          ElseIf Shown(settings) Then
                              settings.btnOK.PerformClick()
                          ElseIf TypeOf dialog Is getDriver Then
                              CType(dialog, getDriver).txtDeviceID.Text = "B"
                              CType(dialog, getDriver).btnOK.PerformClick()
                          End If
                      End Sub
        ui.Run(Sub()
                   Using settings As New config
                       settings.ShowDialog()
                   End Using
               End Sub)
        ' X is gone and B was added after A.
        Assert.Equal("A;B", New commonINI(IniPath).GetIniString("Device", "DeviceID", ""))
    End Sub

    <Fact>
    Public Sub ManagerDecidesGtOrNotDetected()
        WriteIni(NewMdb())
        ' /gt makes the manager write its other name, which switches the form to GT mode.
        StartManager("/gt")
        WithMain(Sub(main)
                     ' In GT mode, analysis and restart are disabled in both button and menu form,
                     ' while optimizing stays enabled.
                     Assert.False(main.btnAnalyze.Enabled)
                     Assert.False(main.btnRestart.Enabled)
                     Assert.False(main.File_AnalyzeMenuItem.Enabled)
                     Assert.False(main.Tools_ServiceRestartMenuItem.Enabled)
                     Assert.True(main.btnOptimize.Enabled)
                 End Sub)
        ' The detected mode is written back to the INI.
        Assert.Equal("1", New commonINI(IniPath).GetIniString("Application", "ManagerGT", ""))

        ' GT でMDBのフォルダが無ければサイズは空欄
        Dim gone As String = NewMdb()
        WriteIni(gone)
        ' Only the folder is removed; the INI still points into it.
        Directory.Delete(Path.GetDirectoryName(gone), True)
        WithMain(Sub(main)
                     ' Hovering the label shows the size text, which must be empty here rather
                     ' than an error.
                     Ui.Hover(main.lblMsg)
                     Assert.Equal("", main.lblMsg.Text)
                 End Sub)

        StopManagers()
        ' With no manager running, the main form still opens and shows a single error box.
        WithMain(Sub(main) Assert.True(main.Visible))
        Assert.Equal({"エラー|mAgicTVマネージャが検出できませんでした。" & vbCrLf & "mAgicTVマネージャを起動してから実行してください。"}, ui.Messages)
    End Sub

    <Fact>
    Public Sub AnalyzeShowsCountsRangeSizeAndBand()
        Dim mdb As String = NewMdb()
        StartManager()
        Dim reports As New List(Of String)
        ui.OnDialog = Sub(dialog)
                          Dim report As analyze = TryCast(dialog, analyze)
                          ' The report is recorded only once it is complete: OK enabled and text
                          ' filled. Earlier ticks return and try again.
                          If report Is Nothing OrElse Not report.btnOK.Enabled OrElse report.txtPrint.Text = "" Then Return
                          reports.Add(report.txtPrint.Text)
                          report.btnOK.PerformClick()
                      End Sub
        ' The report is produced once with deletion enabled and once with it disabled. reports(0)
        ' and reports(1) are in that order.
        For Each delRecord As String In {"1", "0"}
            WriteIni(mdb, delRecord)
            WithMain(Sub(main) main.btnAnalyze.PerformClick())
        Next
        For Each report As String In reports
            ' NewMdb's 30 events end 30 days ago, 3 days ago or 5 days ahead, so the range runs
            ' from 30 days back to 5 days forward.
            Assert.Contains("全体のデータ件数：" & vbCrLf & "　　30 件" & vbCrLf & "　　" & Now.AddDays(-30).ToString("yyyy/MM/dd") & " ～ " & Now.AddDays(5).ToString("yyyy/MM/dd"), report)
            Assert.Contains("過去のデータ件数：" & vbCrLf & "　　20 件", report)
            ' 10 deletable: only the events ending 30 days ago are older than BackDeleteDay=10.
            Assert.Contains("　　10 件" & vbCrLf & vbCrLf & "MDBファイルサイズ：", report)
            Assert.Contains("　　" & Kb(mdb) & " (" & New FileInfo(mdb).Length.ToString("#,##0") & " Byte)", report)
            ' 10 of 30 is a third, below half.
            Assert.Contains("削除できるデータは全体の50％未満です。", report)
        Next
        Assert.DoesNotContain("10日前として算出します", reports(0))
        ' With deletion off, the report notes that the count was computed with the 10 days from
        ' BackDeleteDay.
        Assert.Contains("10日前として算出します", reports(1))

        ' 表示までにファイルが無くなっていれば失敗を示し、一時ファイルを残さない
        Dim temps As Integer = Directory.GetFiles(Path.GetTempPath(), "tmp*.tmp").Length
        ui.Run(Sub()
                   ' A path that does not exist, and an empty day string, are set before the
                   ' dialog is shown. OnDialog still records the failure text as the last report.
                   Using report As New analyze With {.strCurrentMDB = mdb & ".missing", .strDelDay = ""}
                       report.ShowDialog()
                   End Using
               End Sub)
        Assert.EndsWith("データの取得に失敗しました。" & vbCrLf & vbCrLf & "処理は中断されました。" & vbCrLf, reports.Last())
        Assert.Equal(temps, Directory.GetFiles(Path.GetTempPath(), "tmp*.tmp").Length)
    End Sub

    <Fact>
    Public Sub OptimizeDeletesOldEntriesAndCompacts()
        Dim mdb As String = NewMdb()
        ' The free pages make sure compaction shrinks the file, so the size check below is
        ' meaningful.
        AddFreeSpace(mdb)
        Dim before As Long = New FileInfo(mdb).Length
        WriteIni(mdb)
        StartManager()
        WithMain(Sub(main)
                     ' 日付の区切りが "/" でない文化でも同じ日付で削除する
                     Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("hu-HU")
                     main.btnOptimize.PerformClick()
                 End Sub)
        Assert.Equal({"最適化完了|不要なＤＢレコードは削除されました。" & vbCrLf & "MDBファイルは正常に最適化されました。"}, ui.Messages)
        Assert.Equal(20, Count(mdb, "event"))
        ' The detail tables also drop to 20, so the detail rows of deleted events go with them.
        Assert.Equal(20, Count(mdb, "shortevent_desc"))
        Assert.Equal(20, Count(mdb, "event_group_desc_eventnet"))
        ' No event ending more than 10 days ago is left.
        Assert.Equal(0L, CLng(Sql(mdb, "SELECT count(*) FROM event WHERE event_etime < date('now', 'localtime', '-10 days')")))
        Assert.True(New FileInfo(mdb).Length < before)
    End Sub

    <Fact>
    Public Sub OptimizeCancelKeepsEveryRow()
        Dim mdb As String = NewMdb()
        WriteIni(mdb)
        StartManager()
        ' Cancelling the progress dialog stops the deletion only. Compaction still runs, so a
        ' success message follows.
        ui.OnDialog = Sub(dialog) If TypeOf dialog Is frmProgress Then CType(dialog, frmProgress).btnCancel.PerformClick()
        WithMain(Sub(main) main.btnOptimize.PerformClick())
        Assert.Equal({"最適化完了|ＤＢレコードは削除されませんでした。" & vbCrLf & "[削除はキャンセルされました。]" & vbCrLf & vbCrLf & "MDBファイルは正常に最適化されました。"}, ui.Messages)
        ' All 30 events and their details are kept.
        Assert.Equal(30, Count(mdb, "event"))
        Assert.Equal(30, Count(mdb, "shortevent_desc"))
    End Sub

    <Fact>
    Public Sub OptimizeStopsOnLockedMissingForeignOrDamagedFile()
        StartManager()
        ui.OnDialog = AddressOf CancelSettings
        ' ロックファイルの確認はパスを大文字にして行うため、大文字だけの相対パスで置く
        Dim locked As String = NewMdb("TV.MDB")
        ' An empty .LDB file next to the MDB makes it count as in use.
        File.WriteAllText(Path.ChangeExtension(locked, ".LDB"), "")
        Dim currentDir As String = Environment.CurrentDirectory
        ' CurrentDirectory is process-wide, so it is restored in Finally even if an assertion
        ' fails.
        Environment.CurrentDirectory = Path.GetDirectoryName(locked)
        Try
            WriteIni("TV.MDB")
            WithMain(Sub(main) main.btnOptimize.PerformClick())
        Finally
            Environment.CurrentDirectory = currentDir
        End Try
        ' The locked file was left alone.
        Assert.Equal(30, Count(locked, "event"))

        Dim foreign As String = Path.Combine(Path.GetDirectoryName(locked), "text.mdb")
        File.WriteAllText(foreign, "not a database")
        ' A path that does not exist, then a text file with the MDB extension.
        For Each mdb As String In {Path.Combine(Path.GetDirectoryName(locked), "none.mdb"), foreign}
            WriteIni(mdb)
            WithMain(Sub(main) main.btnOptimize.PerformClick())
        Next
        ' One message per run, in run order: locked, missing, not a database.
        Assert.Equal({"排他エラー|MDBファイルが使用中です。しばらく待って再度試行してください。", "設定エラー|ファイルが見つかりません。",
                      "ＤＢエラー|MDBファイルがmAgicTVのものではありません。"}, ui.Messages)
        ' The non-database file was not overwritten.
        Assert.Equal("not a database", File.ReadAllText(foreign))

        ' 圧縮に失敗したら元のファイルはそのまま
        Dim damaged As String = NewMdb()
        Damage(damaged)
        Dim saved As Byte() = File.ReadAllBytes(damaged)
        ' DelRecord=0, so only compaction runs on the damaged file.
        WriteIni(damaged, "0")
        WithMain(Sub(main) main.btnOptimize.PerformClick())
        Assert.Equal("最適化エラー|MDBファイルの最適化に失敗しました。" & vbCrLf & "ファイルは全て元に戻されました。", ui.Messages.Last())
        ' The original bytes are back after the failed compaction.
        Assert.Equal(saved, File.ReadAllBytes(damaged))
    End Sub

    <Fact>
    Public Sub BackupThenRestoreBringsBackExactlyTheSavedRules()
        Dim mdb As String = NewMdb()
        Dim folder As String = Path.Combine(Path.GetDirectoryName(mdb), "rbk")
        Directory.CreateDirectory(folder)
        Dim rbk As String = Path.Combine(folder, "rules.rbk")
        WriteIni(mdb)
        StartManager()
        ' ファイルダイアログにはファイル名を入れて保存・開くを押す
        ui.OnDialog = Sub(dialog)
                          ' Collects every control breadth-first. The loop runs by index because
                          ' the list grows as it goes, and it ends once it reaches the last
                          ' control.
                          Dim controls As New List(Of Control) From {dialog}
                          For i As Integer = 0 To Integer.MaxValue
                              If i >= controls.Count Then Exit For
                              controls.AddRange(controls(i).Controls.Cast(Of Control)())
                          Next
                          ' A file dialog is recognised by a Save or Open button. Other dialogs
                          ' have none and are left alone.
                          Dim button As Button = controls.OfType(Of Button)().FirstOrDefault(Function(b) b.Text = "Save" OrElse b.Text = "Open")
                          If button Is Nothing Then Return
                          ' The file name box is the editable ComboBox.
                          controls.OfType(Of ComboBox)().First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown).Text = rbk
                          button.PerformClick()
                      End Sub
        ' Rules writes NULL as N, so the comparison also covers rule 1's empty end_time and rule
        ' 2's NULL enabled.
        Dim saved As String = Rules(mdb)
        WithMain(Sub(main) main.btnBackup.PerformClick())
        Assert.Equal("rule_id,keyword,service_id,genre,weekdays,start_time,end_time,enabled", File.ReadLines(rbk).First())
        Assert.Equal(folder, New commonINI(IniPath).GetIniString("Application", "BackupPath", ""))

        ' Removes rule 1, changes every keyword and adds rule 9. Restore must undo all three.
        Sql(mdb, "DELETE FROM auto_record_rule WHERE rule_id = 1; UPDATE auto_record_rule SET keyword = 'x'; INSERT INTO auto_record_rule (rule_id) VALUES (9);")
        WithMain(Sub(main) main.btnRestore.PerformClick())
        ' Exactly one message: the restore did not ask or warn about anything.
        Assert.Equal({"インポート完了|正常にインポートされました。"}, ui.Messages)
        Assert.Equal(saved, Rules(mdb))
    End Sub

    <Fact>
    Public Sub RestartStopsStartsAndRelaunchesManager()
        ' Both IDs are in the devcon-devices.txt that WriteIni writes, so both restarts succeed.
        WriteIni(NewMdb(), deviceIds:="PCI\VEN_1&DEV_2\3;USB\VID_4")
        SetServices("Running")
        Dim manager As Process = StartManager()
        WithMain(Sub(main) main.btnRestart.PerformClick())
        ' A first box titled for the restart, which Answer (OK by default) accepts, then the
        ' success box.
        Assert.Equal(2, ui.Messages.Count)
        Assert.StartsWith("mAgicTV関連サービスの再起動|", ui.Messages(0))
        Assert.Equal("再起動の成功|mAgicTV関連サービスが再起動されました。" & vbCrLf & "mAgicマネージャーDigitalを再起動していますのでしばらくお待ちください。", ui.Messages(1))
        Assert.Equal("Running,Running,Running", ServiceStates())
        ' The original manager is gone, and exactly one new one runs.
        Dim relaunched As Integer = Managers().Single()
        Assert.NotEqual(manager.Id, relaunched)
        ' /proc/<id>/cmdline holds the arguments of the relaunched manager, which must include
        ' /startup.
        Assert.Contains("/startup", File.ReadAllText("/proc/" & relaunched & "/cmdline"))
        ' The path of the running manager is saved so it can be relaunched.
        Assert.Equal(Path.Combine(RepoDir, "stubs", "mtvManager", "bin", "mtvManager"), New commonINI(IniPath).GetIniString("Application", "ManagerPath", ""))
    End Sub

    <Fact>
    Public Sub RestartStopsOnBusyManagerUnknownDeviceOrMissingService()
        Dim mdb As String = NewMdb()
        WriteIni(mdb, deviceIds:="PCI\VEN_1&DEV_2\3")
        SetServices("Running")
        ' /busy keeps one core in use, so the manager looks active.
        Dim busy As Process = StartManager("/busy")
        WithMain(Sub(main) main.btnRestart.PerformClick())
        Assert.Equal("エラー|mAgicTV Digitalのプロセスが動作中です。" & vbCrLf & "視聴中の場合は終了してから、またはしばらく待ってから実行してください。", ui.Messages.Last())
        ' The busy manager is neither killed nor replaced, and the services are untouched.
        Assert.Equal({busy.Id}, Managers())
        Assert.Equal("Running,Running,Running", ServiceStates())

        ' PCI\VEN_9 is not in the device list, so the driver restart fails.
        WriteIni(mdb, deviceIds:="PCI\VEN_9")
        ' StartManager first kills the busy manager.
        StartManager()
        WithMain(Sub(main) main.btnRestart.PerformClick())
        Assert.StartsWith("エラー|デバイスドライバの再起動に失敗しました。", ui.Messages.Last())
        ' The services were stopped before the driver step, and they stay stopped after its
        ' failure.
        Assert.Equal("Stopped,Stopped,Stopped", ServiceStates())

        SetServices("Running")
        ' Without its state file, IviRegMgr counts as a missing service.
        File.Delete(Path.Combine(ProgramDir, "services", "IviRegMgr"))
        WithMain(Sub(main) main.btnRestart.PerformClick())
        Assert.StartsWith("エラー|サービスの停止に失敗しました。" & vbCrLf, ui.Messages.Last())
        Assert.Contains("IviRegMgr", ui.Messages.Last())
        ' The service stopped before the failure stays stopped; nothing restarts it.
        Assert.Equal("Stopped", File.ReadAllText(Path.Combine(ProgramDir, "services", "Capture Device Service")))
    End Sub

    <Fact>
    Public Sub AboutShowsTitleAndVersion()
        WriteIni(NewMdb())
        StartManager()
        Dim shown As String = Nothing
        ui.OnDialog = Sub(dialog)
                          Dim box As about = TryCast(dialog, about)
                          If box Is Nothing Then Return
                          ' Title and version are read before OK closes the box.
                          shown = box.lblTitle.Text & "|" & box.lblVersion.Text
                          box.btnOK.PerformClick()
                      End Sub
        WithMain(Sub(main) main.Help_ShowAboutMenuItem.PerformClick())
        Assert.Equal("mAgicTVDbOptimizer|バージョン 1.0.0.0", shown)
    End Sub

End Class
