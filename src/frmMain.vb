' Maintenance window for a TV recording manager's Access (MDB) database: it analyses, compacts and
' optionally prunes the database, backs up and restores recording conditions as CSV, and restarts
' the manager's processes, services and devices. Each handler reads its settings from the INI file
' through commonINI. The form caches the database, backup and log paths and the delete-record flag
' in fields, and re-reads them whenever the config dialog closes. CheckGT decides whether the
' manager is the GT type, which changes much of the flow: GT mode works on every .mdb file under
' the database's folder, skips record deletion and disables analysis and restart. Started with /B
' or /R, the form runs optimisation and/or restart without dialogs, logs to a dated file instead
' of showing message boxes, and closes itself.
Imports System.IO
Imports System.Text

Public Class frmMain
  ''' <summary>
  ''' Result of CheckGT: Unknown when no manager name could be obtained, GT when the name matches
  ''' the GT string exactly, and oldManager for any other name.
  ''' </summary>
  Public Enum ManagerVer As Integer
    Unknown = 0
    oldManager = 1
    GT = 2
  End Enum
  ''' <summary>
  ''' Read by SetEnableControls, the optimise path and the backup/restore connection strings. It is
  ''' set from CheckGT or, when that returns Unknown, from the ManagerGT INI value, and stays False
  ''' until Load sets it.
  ''' </summary>
  Public blnIsGT As Boolean = False
  Private strCurrentMDB As String = ""
  Private strCurrentRBK As String = ""
  Private strCurrentLOG As String = ""
  ''' <summary>
  ''' Kept as the INI string: only "1" turns on record deletion before optimising, GT mode forces it
  ''' to "0", and an empty value counts as an incomplete configuration in Load.
  ''' </summary>
  Private strDelRecord As String = ""
  ''' <summary>
  ''' Size in KB of the last file measured; in GT mode that is whichever .mdb was listed last.
  ''' </summary>
  Private mdbSize As Long = 0
  ''' <summary>
  ''' Set once in Load from the command line. It decides whether results go to the log file or to
  ''' message boxes, and whether loops pump UI messages with DoEvents.
  ''' </summary>
  Private blnBatchMode As Boolean = False

  Private Sub frmMain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
    Dim objCommon As New common
    Dim objINI As New commonINI(objCommon.strIniName)
    ' Element 0 is the program path, so both argument loops below start at index 1.
    Dim args() As String = System.Environment.GetCommandLineArgs()

    frmProgress.Hide()
    lblMsg.Text = ""

    'INIファイルから既存の設定を読む
    With objINI
      strCurrentMDB = .GetIniString("Application", "DbFilePath", "")
      strCurrentRBK = .GetIniString("Application", "BackupPath", "")
      strCurrentLOG = .GetIniString("Application", "LogPath", "")

      strDelRecord = .GetIniString("DbDelete", "DelRecord", "")

      ' CheckGT writes ManagerGT into the INI on every call and returns Unknown only when it wrote
      ' "-1", which is why the Unknown branch has a "-1" case. GT forces strDelRecord to "0", so
      ' record deletion never runs for GT here.
      Select Case CheckGT()
        Case ManagerVer.GT
          blnIsGT = True
          strDelRecord = "0"
        Case ManagerVer.oldManager
          blnIsGT = False
        Case ManagerVer.Unknown
          Dim gt As String = .GetIniString("Application", "ManagerGT", "0")
          If gt = "1" Then
            blnIsGT = True
            strDelRecord = "0"
          ElseIf gt = "0" Then
            blnIsGT = False
          ElseIf gt = "-1" Then
            ' Exiting here skips batch handling, the config dialog, the size label and
            ' SetEnableControls, and blnIsGT keeps its initial False.
            strDelRecord = "0"
            MessageBox.Show("mAgicTVマネージャが検出できませんでした。" & vbCrLf & "mAgicTVマネージャを起動してから実行してください。", "エラー", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
          End If
      End Select
    End With

    If args.Count > 1 Then
      For i As Integer = 1 To args.Count - 1
        Dim strParamArg As String = args(i)
        ' Only arguments of exactly two characters switch batch mode on, in either case, so "/b"
        ' and "/R" count but "/Backup" does not.
        If strParamArg.Length = 2 Then
          Select Case strParamArg.ToUpper()
            Case "/B", "/R"
              'バッチモードで起動された場合
              blnBatchMode = True
          End Select
        End If
      Next i
    End If

    If blnBatchMode = True Then
      For i As Integer = 1 To args.Count - 1
        ' The actions run in command-line order, so "/B /R" optimises first and then restarts.
        ' Once batch mode is on, a longer argument beginning with /B or /R also triggers its
        ' action; a shorter one is skipped.
        Dim strParamArg As String = Strings.Left(args(i), 2).ToUpper()
        Select Case strParamArg
          Case "/B"
            Me.btnOptimize_Click(sender, e)
          Case "/R"
            Me.btnRestart_Click(sender, e)
        End Select
      Next i
      ' Batch runs never show the config dialog or the size label; the form closes as soon as the
      ' listed actions have finished.
      Me.Close()
    Else
      'DB設定が未完成な時は設定を開く
      If strCurrentMDB = "" Or strCurrentRBK = "" Or strCurrentLOG = "" Or strDelRecord = "" Then
        ' An empty value in any of the four settings opens the config dialog once. Afterwards the
        ' settings and GT state are re-read as above, but Load continues even if some are still
        ' empty.
        config.IsGT = blnIsGT
        config.ShowDialog()
        With objINI
          strCurrentMDB = .GetIniString("Application", "DbFilePath", "")
          strCurrentRBK = .GetIniString("Application", "BackupPath", "")
          strCurrentLOG = .GetIniString("Application", "LogPath", "")

          strDelRecord = .GetIniString("DbDelete", "DelRecord", "")
          Select Case CheckGT()
            Case ManagerVer.GT
              blnIsGT = True
              strDelRecord = "0"
            Case ManagerVer.oldManager
              blnIsGT = False
            Case ManagerVer.Unknown
              Dim gt As String = .GetIniString("Application", "ManagerGT", "0")
              If gt = "1" Then
                blnIsGT = True
                strDelRecord = "0"
              ElseIf gt = "0" Then
                blnIsGT = False
              ElseIf gt = "-1" Then
                strDelRecord = "0"
                MessageBox.Show("mAgicTVマネージャが検出できませんでした。" & vbCrLf & "mAgicTVマネージャを起動してから実行してください。", "エラー", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
              End If
          End Select
        End With
      End If
      'MDBファイルサイズのチェック
      ChkFileSize()
    End If

    ' Both file dialogs start in the last backup folder; the backup and restore handlers set this
    ' again from strCurrentRBK before each use.
    dlgOpenRBK.InitialDirectory = strCurrentRBK
    dlgSaveRBK.InitialDirectory = strCurrentRBK

    'GTタイプマネージャの場合にコントロール使用禁止
    Me.SetEnableControls(True)
  End Sub

  Private Sub btnQuit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnQuit.Click
    Me.Close()
  End Sub

  Private Sub btnAnalyze_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAnalyze.Click
    Dim objCommon As New common
    Dim objINI As New commonINI(objCommon.strIniName)
    Dim strDelDay As String

    Me.Cursor = Cursors.WaitCursor
    ' Called without a log file name. Analysis is never started by batch mode, so its failures
    ' appear only as message boxes.
    If Not chkMDBErr(strCurrentMDB) Then
      Me.Cursor = Cursors.Default
      Exit Sub
    End If

    strDelDay = objINI.GetIniString("DbDelete", "BackDeleteDay", "")
    ' The INI's DelRecord decides here, not the cached field, and a missing key defaults to "0";
    ' in that case the analyze form receives an empty strDelDay.
    If objINI.GetIniString("DbDelete", "DelRecord", "0") = "0" Then strDelDay = ""

    ' analyze is shown modally, so the wait cursor stays until the dialog closes.
    With analyze
      .strCurrentMDB = strCurrentMDB
      .strDelDay = strDelDay
      .ShowDialog()
    End With
    Me.Cursor = Cursors.Default
  End Sub

  Private Sub btnOptimize_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOptimize.Click
    Dim objCommon As New common
    Dim objINI As New commonINI(objCommon.strIniName)
    Dim blnDBDelSuccess As Boolean
    Dim curProcessName As String = ""
    Dim curProcessMessage As String = ""
    Dim strTempMdbName As String = ""

    Dim strLogFile As String = ""
    Dim objMDB As System.IO.FileInfo
    Dim strDelDay As String

    ' Every run on the same day uses the same file name: today's yyyyMMdd plus _BatchLog.log
    ' inside the configured log folder.
    strLogFile = strCurrentLOG & "\" & Now.ToString("yyyyMMdd") & "_BatchLog.log"

    strDelDay = objINI.GetIniString("DbDelete", "BackDeleteDay", "")

    Me.Cursor = Cursors.WaitCursor
    ' Controls stay disabled for the whole operation; every exit path below restores them and the
    ' cursor.
    Me.SetEnableControls(False)

    If Not chkMDBErr(strCurrentMDB, strLogFile) Then
      Me.Cursor = Cursors.Default
      Me.SetEnableControls(True)
      Exit Sub
    End If

    ' Deletion with no day count configured is a settings error. Batch mode logs it, interactive
    ' mode opens the config dialog and re-reads the settings, and either way nothing is optimised.
    If strDelRecord = "1" Then
      If strDelDay = "" Then
        'ログ書き込み
        Me.SetEnableControls(True)
        curProcessName = "設定エラー"
        curProcessMessage = "削除対象日数が設定されていません。"
        If blnBatchMode Then
          objCommon.WriteLogFile(strLogFile, "◆" & curProcessName & vbTab & curProcessMessage)
        Else
          Me.Cursor = Cursors.Default
          MessageBox.Show(curProcessMessage, curProcessName, MessageBoxButtons.OK, MessageBoxIcon.Error)
          config.ShowDialog()
          'INIファイルから既存の設定を読む
          With objINI
            strCurrentMDB = .GetIniString("Application", "DbFilePath", "")
            strCurrentRBK = .GetIniString("Application", "BackupPath", "")
            strCurrentLOG = .GetIniString("Application", "LogPath", "")
            strDelRecord = .GetIniString("DbDelete", "DelRecord", "")

            Select Case CheckGT()
              Case ManagerVer.GT
                blnIsGT = True
              Case ManagerVer.oldManager
                blnIsGT = False
              Case ManagerVer.Unknown
                Dim gt As String = .GetIniString("Application", "ManagerGT", "0")
                If gt = "1" Then
                  blnIsGT = True
                ElseIf gt = "0" Then
                  blnIsGT = False
                ElseIf gt = "-1" Then
                  MessageBox.Show("mAgicTVマネージャが検出できませんでした。" & vbCrLf & "mAgicTVマネージャを起動してから実行してください。", "エラー", MessageBoxButtons.OK, MessageBoxIcon.Error)
                  Exit Sub
                End If
            End Select
          End With
        End If
        Exit Sub
      End If
    End If

    ' Sizes before compaction are logged only in batch mode; the matching sizes after it are
    ' logged at the end of this method.
    If blnBatchMode Then
      If Not blnIsGT Then
        objMDB = New FileInfo(strCurrentMDB)
        objCommon.WriteLogFile(strLogFile, "最適化前ファイルサイズ： " & Int(objMDB.Length / 1024).ToString("#,##0") & " KB")
      Else
        '複数MDBファイル
        Dim MdbFiles As String() = Directory.GetFiles(System.IO.Path.GetDirectoryName(strCurrentMDB), "*.mdb", SearchOption.AllDirectories)
        ' GT mode logs one indented line per .mdb found anywhere under the database's folder, in
        ' the order GetFiles returns them, each truncated to whole KB.
        objCommon.WriteLogFile(strLogFile, "最適化前ファイルサイズ：")
        For Each mdbFile In MdbFiles
          objMDB = New FileInfo(mdbFile)
          mdbSize = Int(objMDB.Length / 1024)
          objCommon.WriteLogFile(strLogFile, (vbTab & System.IO.Path.GetFileName(mdbFile) & "　：" & mdbSize.ToString("#,##0") & " KB"))
        Next
      End If
    End If

    blnDBDelSuccess = False
    curProcessMessage = ""
    ' The compaction works on a scratch copy: the live MDB is only overwritten by the copy-back
    ' step below, and only when the compaction succeeded and no lock file is present.
    ' GetTempFileName creates an empty file, so the copy must overwrite it.
    If (Not blnIsGT) Then
      strTempMdbName = System.IO.Path.GetTempFileName()
      System.IO.File.Copy(strCurrentMDB, strTempMdbName, True)
      If strDelRecord = "1" Then
        Dim datDelDate As Date = Nothing
        ' A non-numeric day count skips deletion without a message and leaves blnDBDelSuccess
        ' False. With "30", datDelDate is midnight today minus 30 days.
        If IsNumeric(strDelDay) Then
          datDelDate = DateAdd(DateInterval.Day, CInt(strDelDay) * -1, Now().Date)
          If blnBatchMode Then
            ' Batch deletion runs directly on the scratch copy and returns its own success flag.
            blnDBDelSuccess = objCommon.DelRecordBatch(strLogFile, strTempMdbName, datDelDate)
          Else
            ' Interactive deletion runs inside the frmProgress dialog, whose fields are reset
            ' before each showing. Only a DialogResult of OK counts as success, and its strMSG is
            ' read back as the failure reason shown later.
            With frmProgress
              .Text = "しばらくお待ちください"
              .Timer1.Stop()
              .strMSG = curProcessMessage
              .strMDBpath = strTempMdbName
              .datDelDate = datDelDate
              .blnCancel = False
              .lblStatus.Text = ""
              .lblProgress.Text = ""
              .prgStatus.Value = 0
              .btnCancel.Enabled = True
              If .ShowDialog() = Windows.Forms.DialogResult.OK Then blnDBDelSuccess = True Else blnDBDelSuccess = False
              curProcessMessage = .strMSG
            End With
          End If
        End If
      End If
    End If


    ' Lets the window repaint after the progress dialog closes, before the blocking compaction
    ' starts.
    If Not blnBatchMode Then Application.DoEvents()

    'MDBの最適化
    Dim strErrorDetail As String = ""
    Dim blnOptimizeSuccess As Boolean = False
    Dim strCurrentOpeFileName As String = String.Empty
    If (Not blnIsGT) Then
      ' Compacts the scratch copy into a second file named with "@" appended, e.g. tmp1A.tmp into
      ' tmp1A.tmp@; the live MDB has not been touched yet.
      blnOptimizeSuccess = objCommon.mdbOptimization(strTempMdbName, strTempMdbName + "@", blnIsGT)
      Try
        ' A lock file beside the live MDB means it is open elsewhere, so the compacted copy is
        ' discarded. C:\Data\tv.mdb is checked as C:\DATA\TV.LDB, which matches because Windows
        ' file names are case-insensitive.
        If File.Exists(strCurrentMDB.ToUpper().Replace(".MDB", ".LDB")) Then
          strErrorDetail = "ファイルが使用中です。"
          blnOptimizeSuccess = False
        ElseIf blnOptimizeSuccess Then
          ' This is the only step that replaces the live database, and only with a completed
          ' compaction. Any exception here is reported as the file being in use, whatever its real
          ' cause.
          System.IO.File.Copy(strTempMdbName + "@", strCurrentMDB, True)
        End If
      Catch ex As Exception
        strErrorDetail = "ファイルが使用中です。"
        blnOptimizeSuccess = False
      End Try

      ' Both scratch files are removed whatever the outcome, so a failed run leaves the live file
      ' as it was.
      If System.IO.File.Exists(strTempMdbName & "@") Then File.Delete(strTempMdbName & "@")
      If System.IO.File.Exists(strTempMdbName) Then File.Delete(strTempMdbName)

      System.Threading.Thread.Sleep(1000)

      objCommon.DustProcessKill()
    Else
      ' GT mode has no deletion step and compacts every .mdb under the database's folder, each
      ' through its own temporary copy. Each original is replaced as soon as its own compaction
      ' succeeds.
      Dim MdbFiles As String() = Directory.GetFiles(System.IO.Path.GetDirectoryName(strCurrentMDB), "*.mdb", SearchOption.AllDirectories)
      For Each mdbFile In MdbFiles
        ' Remembered so the failure message can name the file that was left as it was.
        strCurrentOpeFileName = System.IO.Path.GetFileName(mdbFile)
        strTempMdbName = System.IO.Path.GetTempFileName()
        System.IO.File.Copy(mdbFile, strTempMdbName, True)
        blnOptimizeSuccess = objCommon.mdbOptimization(strTempMdbName, strTempMdbName + "@", blnIsGT)
        Try
          If File.Exists(mdbFile.ToUpper().Replace(".MDB", ".LDB")) Then
            strErrorDetail = "ファイルが使用中です。"
            blnOptimizeSuccess = False
          ElseIf blnOptimizeSuccess Then
            System.IO.File.Copy(strTempMdbName + "@", mdbFile, True)
          End If
        Catch ex As Exception
          strErrorDetail = "ファイルが使用中です。"
          blnOptimizeSuccess = False
        End Try

        If System.IO.File.Exists(strTempMdbName & "@") Then File.Delete(strTempMdbName & "@")
        If System.IO.File.Exists(strTempMdbName) Then File.Delete(strTempMdbName)

        ' The first failure stops the loop: files handled before it stay compacted, and the
        ' remaining files are not touched.
        If blnOptimizeSuccess = False Then Exit For
      Next
      System.Threading.Thread.Sleep(1000)
      objCommon.DustProcessKill()
    End If

    ' Controls and cursor are restored before any result is reported.
    Me.SetEnableControls(True)
    Me.Cursor = Cursors.Default

    If blnBatchMode Then
      If Not blnOptimizeSuccess Then
        curProcessName = "最適化エラー"
        curProcessMessage = "MDBファイルの最適化に失敗しました。" & strErrorDetail
        objCommon.WriteLogFile(strLogFile, ("◆" & curProcessName & vbTab & curProcessMessage))
        If Not blnIsGT Then
          objCommon.WriteLogFile(strLogFile, ("◆" & curProcessName & vbTab & "ファイルは全て元に戻されました。"))
        Else
          objCommon.WriteLogFile(strLogFile, ("◆" & curProcessName & vbTab & strCurrentOpeFileName & "ファイルは元に戻され、以降の操作はキャンセルされました。"))
        End If
      Else
        curProcessName = "最適化完了"
        curProcessMessage = "MDBファイルは正常に最適化されました。"
        objCommon.WriteLogFile(strLogFile, (curProcessName & vbTab & curProcessMessage))
      End If
    Else
      ' The deletion outcome is prefixed to the optimisation message. On failure it wraps the
      ' reason frmProgress returned, which stays empty when a non-numeric day count skipped
      ' deletion.
      If strDelRecord = "1" Then
        If blnDBDelSuccess Then
          curProcessMessage = "不要なＤＢレコードは削除されました。" & vbCrLf
        Else
          curProcessMessage = "ＤＢレコードは削除されませんでした。" & vbCrLf & "[" & curProcessMessage & "]" & vbCrLf & vbCrLf
        End If
      End If

      If Not blnOptimizeSuccess Then
        ' The detail, such as the file-in-use text, is put in brackets on its own line only when
        ' there is one.
        If strErrorDetail <> "" Then strErrorDetail = vbCrLf & "[" & strErrorDetail & "]"
        If Not blnIsGT Then
          MessageBox.Show(curProcessMessage & "MDBファイルの最適化に失敗しました。" & strErrorDetail & vbCrLf & "ファイルは全て元に戻されました。" _
            , "最適化エラー", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Else
          MessageBox.Show(curProcessMessage & "MDBファイルの最適化に失敗しました。" & strErrorDetail & vbCrLf & strCurrentOpeFileName & "ファイルは元に戻され、以降の操作はキャンセルされました。" _
            , "最適化エラー", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End If
      Else
        MessageBox.Show(curProcessMessage & "MDBファイルは正常に最適化されました。", "最適化完了", MessageBoxButtons.OK, MessageBoxIcon.Information)
      End If
    End If

    ' Interactive mode refreshes the size label instead of logging the sizes after compaction.
    If blnBatchMode Then
      If Not blnIsGT Then
        objMDB = New FileInfo(strCurrentMDB)
        objCommon.WriteLogFile(strLogFile, "最適化後ファイルサイズ： " & Int(objMDB.Length / 1024).ToString("#,##0") & " KB")
      Else
        '複数MDBファイル
        Dim MdbFiles As String() = Directory.GetFiles(System.IO.Path.GetDirectoryName(strCurrentMDB), "*.mdb", SearchOption.AllDirectories)
        objCommon.WriteLogFile(strLogFile, "最適化後ファイルサイズ：")
        For Each mdbFile In MdbFiles
          objMDB = New FileInfo(mdbFile)
          mdbSize = Int(objMDB.Length / 1024)
          objCommon.WriteLogFile(strLogFile, (vbTab & System.IO.Path.GetFileName(mdbFile) & "　：" & mdbSize.ToString("#,##0") & " KB"))
        Next
      End If
    Else
      'MDBファイルサイズのチェック
      ChkFileSize()
    End If
  End Sub

  Private Sub btnBackup_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBackup.Click
    Dim objCommon As New common
    Dim objINI As New commonINI(objCommon.strIniName)

    Me.Cursor = Cursors.WaitCursor
    If Not chkMDBErr(strCurrentMDB) Then
      Me.Cursor = Cursors.Default
      Exit Sub
    End If

    dlgSaveRBK.InitialDirectory = strCurrentRBK
    ' A cancelled save dialog leaves every setting unchanged; any other result proceeds.
    If dlgSaveRBK.ShowDialog() <> Windows.Forms.DialogResult.Cancel Then
      Dim strRbkPath As String = ""

      Dim strFilename() As String
      strRbkPath = dlgSaveRBK.FileName
      ' The chosen file's folder becomes the new backup path and is written to the INI before the
      ' database is opened, so it is kept even if the backup fails. For D:\bk\cond.csv, the parts
      ' D: and bk are joined to D:\bk\ and the last character is dropped, giving D:\bk.
      strFilename = strRbkPath.Split(Path.DirectorySeparatorChar)
      Dim strWorkPath As String = ""
      For i As Integer = 0 To strFilename.Count - 2
        strWorkPath &= strFilename(i) & Path.DirectorySeparatorChar
      Next
      strCurrentRBK = strWorkPath.Substring(0, strWorkPath.Length - 1)
      objINI.SetIniString("Application", "BackupPath", strCurrentRBK)

      'DBにアクセス
      Dim strConnection As String
      ' Both modes use the Jet 4.0 OLE DB provider; only non-GT databases get the database
      ' password from common appended.
      strConnection = "Provider=Microsoft.Jet.OLEDB.4.0;"

      Dim strSubConnection As String = ";Persist Security Info=False;User ID=Admin"
      If Not blnIsGT Then
        strSubConnection &= ";Jet OLEDB:Database Password=" & common.MDB_PASS
      End If

      strConnection &= "Data Source=" & strCurrentMDB.Trim() & strSubConnection

      Dim objSql As New SqlInterface
      Try
        objSql.Connect(strConnection, -1)

        ' A saveCSV result of False and any exception both end in the same error box, while
        ' success shows nothing. Disconnect runs in Finally either way.
        If objCommon.saveCSV(objSql, strRbkPath) = False Then
          Me.Cursor = Cursors.Default
          MessageBox.Show("バックアップに失敗しました。", "バックアップエラー", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End If
      Catch ex As Exception
        Me.Cursor = Cursors.Default
        MessageBox.Show("バックアップに失敗しました。", "バックアップエラー", MessageBoxButtons.OK, MessageBoxIcon.Error)
      Finally
        objSql.Disconnect()
      End Try

    End If
    Me.Cursor = Cursors.Default
  End Sub

  Private Sub btnRestore_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRestore.Click
    Dim objCommon As New common
    Dim objINI As New commonINI(objCommon.strIniName)

    Me.Cursor = Cursors.WaitCursor
    If Not chkMDBErr(strCurrentMDB) Then
      Me.Cursor = Cursors.Default
      Exit Sub
    End If

    dlgOpenRBK.InitialDirectory = strCurrentRBK
    If dlgOpenRBK.ShowDialog() <> Windows.Forms.DialogResult.Cancel Then
      Dim strRbkPath As String = ""
      strRbkPath = dlgOpenRBK.FileName

      Dim strFilename() As String
      ' Same folder derivation as in btnBackup_Click, so the restore folder also becomes the saved
      ' backup path.
      strFilename = strRbkPath.Split(Path.DirectorySeparatorChar)
      Dim strWorkPath As String = ""
      For i As Integer = 0 To strFilename.Count - 2
        strWorkPath &= strFilename(i) & Path.DirectorySeparatorChar
      Next
      strCurrentRBK = strWorkPath.Substring(0, strWorkPath.Length - 1)
      objINI.SetIniString("Application", "BackupPath", strCurrentRBK)

      'DBにアクセス
      Dim strConnection As String
      strConnection = "Provider=Microsoft.Jet.OLEDB.4.0;"

      Dim strSubConnection As String = ";Persist Security Info=False;User ID=Admin"
      If Not blnIsGT Then
        strSubConnection &= ";Jet OLEDB:Database Password=" & common.MDB_PASS
      End If

      strConnection &= "Data Source=" & strCurrentMDB.Trim() & strSubConnection

      Dim objSql As New SqlInterface
      Try
        objSql.Connect(strConnection, -1)
        ' The whole import runs in one transaction: a loadCSV result of True commits, while False
        ' or any exception rolls back.
        objSql.BeginTransaction()

        If objCommon.loadCSV(objSql, strRbkPath) = True Then
          objSql.Commit()
          Me.Cursor = Cursors.Default
          MessageBox.Show("正常にインポートされました。", "インポート完了", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Else
          objSql.Rollback()
          Me.Cursor = Cursors.Default
          MessageBox.Show("インポートに失敗しました。", "インポートエラー", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End If
      Catch ex As Exception
        objSql.Rollback()
        MessageBox.Show("インポートに失敗しました。", "インポートエラー", MessageBoxButtons.OK, MessageBoxIcon.Error)
      Finally
        objSql.Disconnect()
      End Try

    End If
    Me.Cursor = Cursors.Default
  End Sub

  Private Sub btnRestart_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRestart.Click
    Dim objCommon As New common
    Dim objINI As New commonINI(objCommon.strIniName)

    Dim objProcess As Process = Nothing

    Dim strLogFile As String = ""
    strLogFile = strCurrentLOG & "\" & Now.ToString("yyyyMMdd") & "_BatchLog.log"

    ' Not applies after the comparison, so any manager other than the old type cancels a batch
    ' restart, including Unknown. And does not short-circuit, so CheckGT runs and rewrites
    ' ManagerGT on every call. Interactive runs only ask for confirmation; SetEnableControls
    ' disables the restart button in GT mode.
    If (Not CheckGT() = ManagerVer.oldManager) And _
      blnBatchMode = True Then
      objCommon.WriteLogFile(strLogFile, "サービス最適化が選択されましたが、mAgicTVマネージャ GTは対象外の機能です。処理はキャンセルされました。")
      Exit Sub
    ElseIf blnBatchMode Then
      objCommon.WriteLogFile(strLogFile, "mAgicTV関連プロセスの再起動を開始します。")
    Else
      If MessageBox.Show("mAgicTV関連サービスを再起動します。" & vbCrLf & _
                         "mAgicTV Digital関連のプログラムは全て終了されます。" & vbCrLf & _
                         "よろしいですか？", _
                         "mAgicTV関連サービスの再起動", _
                         MessageBoxButtons.OKCancel, _
                         MessageBoxIcon.Question) <> Windows.Forms.DialogResult.OK Then
        Exit Sub
      End If
    End If

    Me.Cursor = Cursors.WaitCursor
    Me.SetEnableControls(False)

    ' Any positive CPU average returned for the manager process aborts before any process is
    ' killed or any service stopped.
    If objCommon.GetCpuPerformanceAve("mtvManager", 5, blnBatchMode) > 0.0F Then
      Me.Cursor = Cursors.Default
      Me.SetEnableControls(True)
      If blnBatchMode Then
        objCommon.WriteLogFile(strLogFile, "◆エラー" & vbTab & "mAgicTV Digitalのプロセスが動作中です。再起動は中断されました。")
      Else
        MessageBox.Show("mAgicTV Digitalのプロセスが動作中です。" & vbCrLf & "視聴中の場合は終了してから、またはしばらく待ってから実行してください。", "エラー", MessageBoxButtons.OK, MessageBoxIcon.Error)
      End If
      Exit Sub
    End If

    Dim curManagerExePath As String = ""

    '動いているプロセスを殺す
    Dim strProcName As String = ""
    ' The manager is listed last. Only the first instance found supplies its executable path, read
    ' from MainModule before Kill.
    Dim strActiveProcess As String() = {"mtvGuide", "mtvRcon", "mtvPlayer", "mtvTV", "mtvManager"}
    For i As Integer = 0 To strActiveProcess.Count - 1
      For Each selProcess As Process In Process.GetProcessesByName(strActiveProcess(i))
        strProcName = selProcess.ProcessName
        If Not blnBatchMode Then Application.DoEvents()
        If strProcName = "mtvManager" And curManagerExePath = "" Then
          curManagerExePath = selProcess.MainModule.FileName
        End If
        selProcess.Kill()
      Next
    Next
    If blnBatchMode Then
      objCommon.WriteLogFile(strLogFile, "起動中のmAgicTV関連プロセスを全て終了しました。")
    End If

    'Managerのパスを保存
    If curManagerExePath <> "" Then
      objINI.SetIniString("Application", "ManagerPath", curManagerExePath.Trim())
    End If

    '一旦サービス停止
    Dim workResult As String = ""
    Dim workServerName As String = System.Environment.MachineName
    ' Services are stopped in this order and later started in the same order. A result without
    ' "Successfully" (case-sensitive) aborts at once, and services stopped earlier in the loop
    ' stay stopped.
    Dim mtvSv As String() = {"Capture Device Service", "IviRegMgr", "mAgicTVDigital"}
    For i As Integer = 0 To mtvSv.Count - 1
      If Not blnBatchMode Then Application.DoEvents()
      workResult = objCommon.ControlServices(mtvSv(i), common.WinService.ServiceStop, workServerName)
      If workResult.IndexOf("Successfully") < 0 Then
        Me.Cursor = Cursors.Default
        If blnBatchMode Then
          objCommon.WriteLogFile(strLogFile, "◆エラー" & vbTab & "サービスの停止に失敗しました。[" & workResult & "]")
          objCommon.WriteLogFile(strLogFile, "◆バッチ処理は異常終了しました。")
        Else
          MessageBox.Show("サービスの停止に失敗しました。" & vbCrLf & workResult, "エラー", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End If
        Me.SetEnableControls(True)
        Exit Sub
      End If
    Next
    If blnBatchMode Then
      objCommon.WriteLogFile(strLogFile, "mAgicTV関連サービスを停止しました。")
    End If

    'デバイスの再起動(XPでなければ不要)
    If IO.File.Exists(System.AppDomain.CurrentDomain.BaseDirectory & "devcon.exe") Then
      If objINI.GetIniString("Device", "Restart", "0") = "1" Then
        Dim strDevID As String = objINI.GetIniString("Device", "DeviceID", "")
        If strDevID <> "" Then
          If blnBatchMode Then
            objCommon.WriteLogFile(strLogFile, "デバイスドライバの再起動を開始します。")
          End If
          Dim blnDevResult As Boolean = True
          ' IDs are separated by semicolons and blank entries are skipped, so "A; ;B" runs devcon
          ' twice. Every ID is attempted even after one fails; a False from ExecProcess or a
          ' non-zero exit code marks the whole step as failed.
          Dim strDeviceIDs As String() = strDevID.Split(";"c)
          For i As Integer = 0 To strDeviceIDs.Length - 1
            If Not blnBatchMode Then Application.DoEvents()
            If strDeviceIDs(i).Trim <> "" Then
              Dim intDevResult As Integer = 0
              Dim strExePath As String = System.AppDomain.CurrentDomain.BaseDirectory & "devcon.exe"
              Dim strCmdline As String = "restart " & strDeviceIDs(i)
              If Not objCommon.ExecProcess(Me.Handle, intDevResult, strExePath, strCmdline, True, True, ProcessWindowStyle.Hidden) Then
                blnDevResult = False
              End If
              If intDevResult <> 0 Then
                blnDevResult = False
              End If
            End If
          Next
          ' A device failure returns with the services still stopped, and the message asks for a
          ' PC restart.
          If Not blnDevResult Then
            Me.Cursor = Cursors.Default
            If blnBatchMode Then
              objCommon.WriteLogFile(strLogFile, "◆エラー" & vbTab & "デバイスドライバの再起動に失敗しました。" & _
                                             "PCの再起動を実施してください。")
              objCommon.WriteLogFile(strLogFile, "◆バッチ処理は異常終了しました。")
            Else
              MessageBox.Show("デバイスドライバの再起動に失敗しました。" & vbCrLf & _
                              "TV視聴や録画を継続するにはPCの再起動を実施してください。", "エラー", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
            Me.SetEnableControls(True)
            Exit Sub
          Else
            If blnBatchMode Then
              objCommon.WriteLogFile(strLogFile, "デバイスドライバの再起動が正常に完了しました。")
            End If
          End If
        End If
      End If
    End If

    'サービスの開始
    For i As Integer = 0 To mtvSv.Count - 1
      If Not blnBatchMode Then Application.DoEvents()
      workResult = objCommon.ControlServices(mtvSv(i), common.WinService.ServiceStart, workServerName)
      If workResult.IndexOf("Successfully") < 0 Then
        Me.Cursor = Cursors.Default
        If blnBatchMode Then
          objCommon.WriteLogFile(strLogFile, "◆エラー" & vbTab & "サービスの開始に失敗しました。[" & workResult & "]")
          objCommon.WriteLogFile(strLogFile, "◆バッチ処理は異常終了しました。")
        Else
          MessageBox.Show("サービスの開始に失敗しました。" & vbCrLf & workResult, "エラー", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End If
        Me.SetEnableControls(True)
        Exit Sub
      End If
    Next
    If blnBatchMode Then
      objCommon.WriteLogFile(strLogFile, "サービスの開始が正常に完了しました。")
    End If

    'マネージャーの常駐化
    Dim strManagerVer As String = ""
    objProcess = Nothing
    ' An empty path skips the relaunch and only changes the final message. A failing Start is
    ' caught, logged in batch mode, and leaves objProcess as Nothing.
    curManagerExePath = objINI.GetIniString("Application", "ManagerPath", "")
    Try
      If curManagerExePath <> "" Then
        If blnBatchMode Then
          objCommon.WriteLogFile(strLogFile, "mAgicマネージャーDigitalの常駐を行います。")
        End If
        strManagerVer = vbCrLf & "mAgicマネージャーDigitalを再起動していますのでしばらくお待ちください。"
        objProcess = New Process
        objProcess.StartInfo.FileName = curManagerExePath
        objProcess.StartInfo.Arguments = "/startup"
        objProcess.StartInfo.WorkingDirectory = IO.Path.GetDirectoryName(curManagerExePath)
        objProcess.Start()
      Else
        strManagerVer = vbCrLf & "mAgicマネージャーDigitalは再起動していません。手動で起動してください。"
      End If
    Catch ex As Exception
      If blnBatchMode Then
        objCommon.WriteLogFile(strLogFile, "◆エラー" & vbTab & "mAgicマネージャーDigitalの起動に失敗しました。")
      End If
      strManagerVer = vbCrLf & "mAgicマネージャーDigitalの再起動に失敗しました。手動で起動してください。"
      objProcess = Nothing
    End Try
    ' objProcess is set only when Start returned without an exception; it then also selects the
    ' Information icon rather than Exclamation in the final message.
    If Not objProcess Is Nothing Then
      Threading.Thread.Sleep(1000)
    End If

    objCommon.DustProcessKill()

    Me.SetEnableControls(True)
    Me.Cursor = Cursors.Default
    If blnBatchMode Then
      objCommon.WriteLogFile(strLogFile, "mAgicTV関連プロセスの再起動が完了しました。")
    Else
      If objProcess Is Nothing Then
        MessageBox.Show("mAgicTV関連サービスが再起動されました。" & strManagerVer, "サービス再起動の成功", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

      Else
        MessageBox.Show("mAgicTV関連サービスが再起動されました。" & strManagerVer, "再起動の成功", MessageBoxButtons.OK, MessageBoxIcon.Information)
      End If
    End If
  End Sub

  Private Sub btnShowLog_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnShowLog.Click
    ' A blank log path does nothing; otherwise Process.Start is given the folder path with a
    ' trailing separator, and the shell opens that folder.
    If String.IsNullOrEmpty(strCurrentLOG.Trim()) Then Exit Sub
    System.Diagnostics.Process.Start(strCurrentLOG & "\")
  End Sub


  ''' <summary>
  ''' Runs four checks in order and returns False at the first that fails: path empty, file missing,
  ''' lock file present, and IsTvDB returning False. In the empty, missing and IsTvDB cases,
  ''' interactive mode opens the config dialog and reloads the cached settings, yet still returns
  ''' False, so the caller stops and the user has to start the action again. In batch mode each
  ''' failure is only written to strLogFile.
  ''' </summary>
  Private Function chkMDBErr(ByVal strChkMDB As String, Optional ByVal strLogFile As String = "") As Boolean
    Dim objCommon As New common
    Dim objINI As New commonINI(objCommon.strIniName)
    Dim curProcessName As String = ""
    Dim curProcessMessage As String = ""

    'ファイル存在チェック
    If strChkMDB = "" Then
      curProcessName = "設定エラー"
      curProcessMessage = "MDBファイルが設定されていません。"
      If blnBatchMode Then
        objCommon.WriteLogFile(strLogFile, curProcessName & vbTab & curProcessMessage)
      Else
        Me.Cursor = Cursors.Default
        MessageBox.Show(curProcessMessage, curProcessName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        config.ShowDialog()
        'INIファイルから既存の設定を読む
        With objINI
          strCurrentMDB = .GetIniString("Application", "DbFilePath", "")
          strCurrentRBK = .GetIniString("Application", "BackupPath", "")
          strCurrentLOG = .GetIniString("Application", "LogPath", "")
          strDelRecord = .GetIniString("DbDelete", "DelRecord", "")
          If blnIsGT Then strDelRecord = "0"
        End With
      End If
      Return False
    End If
    If Not IO.File.Exists(strChkMDB) Then
      curProcessName = "設定エラー"
      curProcessMessage = "ファイルが見つかりません。"
      If blnBatchMode Then
        objCommon.WriteLogFile(strLogFile, curProcessName & vbTab & curProcessMessage)
      Else
        Me.Cursor = Cursors.Default
        MessageBox.Show(curProcessMessage, curProcessName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        config.ShowDialog()
        'INIファイルから既存の設定を読む
        With objINI
          strCurrentMDB = .GetIniString("Application", "DbFilePath", "")
          strCurrentRBK = .GetIniString("Application", "BackupPath", "")
          strCurrentLOG = .GetIniString("Application", "LogPath", "")
          strDelRecord = .GetIniString("DbDelete", "DelRecord", "")
          If blnIsGT Then strDelRecord = "0"
        End With
      End If
      Return False
    End If

    'MDBが使用中かチェック
    If System.IO.File.Exists(strChkMDB.ToUpper().Replace(".MDB", ".LDB")) Then
      ' The lock-file case opens no config dialog; the batch and interactive texts differ only in
      ' that the interactive one asks the user to retry later.
      curProcessName = "排他エラー"
      If blnBatchMode Then
        curProcessMessage = "MDBファイルが使用中です。処理は中断されました。"
        '処理が中断された旨をログに書いて終了
        objCommon.WriteLogFile(strLogFile, curProcessName & vbTab & curProcessMessage)
      Else
        Me.Cursor = Cursors.Default
        curProcessMessage = "MDBファイルが使用中です。しばらく待って再度試行してください。"
        MessageBox.Show(curProcessMessage, curProcessName, MessageBoxButtons.OK, MessageBoxIcon.Error)
      End If
      Return False
    End If

    If Not objCommon.IsTvDB(strChkMDB, blnIsGT) Then
      curProcessName = "ＤＢエラー"
      curProcessMessage = "MDBファイルがmAgicTVのものではありません。"
      If blnBatchMode Then
        objCommon.WriteLogFile(strLogFile, curProcessName & vbTab & curProcessMessage)
      Else
        Me.Cursor = Cursors.Default
        MessageBox.Show(curProcessMessage, curProcessName, MessageBoxButtons.OK, MessageBoxIcon.Error)

        config.ShowDialog()

        'INIファイルから既存の設定を読む
        With objINI
          strCurrentMDB = .GetIniString("Application", "DbFilePath", "")
          strCurrentRBK = .GetIniString("Application", "BackupPath", "")
          strCurrentLOG = .GetIniString("Application", "LogPath", "")
          strDelRecord = .GetIniString("DbDelete", "DelRecord", "")
          If blnIsGT Then strDelRecord = "0"
        End With
      End If
      Return False
    End If

    Return True
  End Function

  ''' <summary>
  ''' Only an empty name gives Unknown and only an exact match of the GT name gives GT; any other
  ''' name gives oldManager. The result is also stored as ManagerGT "-1", "1" or "0", which Load and
  ''' btnOptimize_Click read when this returns Unknown.
  ''' </summary>
  Private Function CheckGT() As ManagerVer
    Dim objCommon As New common
    Dim objINI As New commonINI(objCommon.strIniName)
    Dim gtVer As String = "0"
    Dim MtvManagerName As String = ""
    Dim retVer As ManagerVer = ManagerVer.oldManager

    MtvManagerName = objCommon.GetMtvManagerName()
    If String.IsNullOrEmpty(MtvManagerName) Then
      gtVer = "-1"
      retVer = ManagerVer.Unknown
    End If

    If MtvManagerName = "mAgicマネージャ GT" Then
      gtVer = "1"
      retVer = ManagerVer.GT
    End If

    objINI.SetIniString("Application", "ManagerGT", gtVer)

    Return retVer
  End Function

  ''' <summary>
  ''' Sizes are shown in KB truncated with Int. For example, 5,000,000 bytes shows as 4,882 KB. In
  ''' non-GT mode a missing file, and in GT mode a missing folder, leaves the label empty.
  ''' </summary>
  Private Sub ChkFileSize()
    lblMsg.Text = ""

    If String.IsNullOrEmpty(strCurrentMDB.Trim()) Then
      lblMsg.Text = "MDBファイルサイズ： -設定されていません-"
      Exit Sub
    End If

    If Not blnIsGT Then
      If IO.File.Exists(strCurrentMDB.Trim()) Then
        Dim objMDB As New FileInfo(strCurrentMDB.Trim())
        lblMsg.Text = "MDBファイルサイズ： " & Int(objMDB.Length / 1024).ToString("#,##0") & " KB"
        mdbSize = Int(objMDB.Length / 1024)
      End If
    Else
      ' The listing is recursive under the folder of strCurrentMDB, so in GT mode strCurrentMDB
      ' itself need not exist.
      If Not Directory.Exists(System.IO.Path.GetDirectoryName(strCurrentMDB)) Then Exit Sub
      Dim MdbFiles As String() = Directory.GetFiles(System.IO.Path.GetDirectoryName(strCurrentMDB), "*.mdb", SearchOption.AllDirectories)
      Dim objMDB As FileInfo
      lblMsg.Text = "MDBファイルサイズ："
      lblMsg.Text &= vbCrLf & "-----------------------------------"
      For Each mdbFile In MdbFiles
        objMDB = New FileInfo(mdbFile)
        mdbSize = Int(objMDB.Length / 1024)
        lblMsg.Text &= (vbCrLf & vbTab & System.IO.Path.GetFileName(mdbFile) & "　：" & mdbSize.ToString("#,##0") & " KB")
      Next
    End If
  End Sub

  ''' <summary>
  ''' Sets all six buttons and the main menu to blnEnable, then GT mode turns analysis and restart
  ''' off again, buttons and menu items alike, so they stay off even when everything else is
  ''' re-enabled. The two menu items are only ever set False here.
  ''' </summary>
  Private Sub SetEnableControls(ByVal blnEnable As Boolean)
    Me.menuMain.Enabled = blnEnable
    Me.btnAnalyze.Enabled = blnEnable
    Me.btnOptimize.Enabled = blnEnable
    Me.btnBackup.Enabled = blnEnable
    Me.btnRestore.Enabled = blnEnable
    Me.btnRestart.Enabled = blnEnable
    Me.btnQuit.Enabled = blnEnable
    If blnIsGT Then
      Me.btnAnalyze.Enabled = False
      Me.btnRestart.Enabled = False
      Me.File_AnalyzeMenuItem.Enabled = False
      Me.Tools_ServiceRestartMenuItem.Enabled = False
    End If
  End Sub

  ''' <summary>
  ''' The menu items call the button handlers, so they go through the same checks and batch-mode
  ''' handling.
  ''' </summary>
  Private Sub File_BackupMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles File_BackupMenuItem.Click
    btnBackup_Click(sender, e)
  End Sub

  Private Sub File_RestoreMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles File_RestoreMenuItem.Click
    btnRestore_Click(sender, e)
  End Sub

  Private Sub File_AnalyzeMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles File_AnalyzeMenuItem.Click
    btnAnalyze_Click(sender, e)
  End Sub
  Private Sub File_OptimizeMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles File_OptimizeMenuItem.Click
    btnOptimize_Click(sender, e)
  End Sub

  Private Sub File_QuitMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles File_QuitMenuItem.Click
    btnQuit_Click(sender, e)
  End Sub

  Private Sub Tools_ShowLogMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Tools_ShowLogMenuItem.Click
    btnShowLog_Click(sender, e)
  End Sub

  Private Sub Tools_ServiceRestartMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Tools_ServiceRestartMenuItem.Click
    btnRestart_Click(sender, e)
  End Sub

  Private Sub Tools_ConfigMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Tools_ConfigMenuItem.Click
    Dim objCommon As New common
    Dim objINI As New commonINI(objCommon.strIniName)

    ' The GT flag is passed before the dialog opens. Afterwards the settings are reloaded as in
    ' Load, without running CheckGT again, and the size label is refreshed.
    config.IsGT = blnIsGT
    config.ShowDialog()
    'INIファイルから既存の設定を読む
    With objINI
      strCurrentMDB = .GetIniString("Application", "DbFilePath", "")
      strCurrentRBK = .GetIniString("Application", "BackupPath", "")
      strCurrentLOG = .GetIniString("Application", "LogPath", "")
      strDelRecord = .GetIniString("DbDelete", "DelRecord", "")
      If blnIsGT Then strDelRecord = "0"
    End With
    'MDBファイルサイズのチェック
    ChkFileSize()
  End Sub

  Private Sub Help_ShowAboutMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Help_ShowAboutMenuItem.Click
    about.ShowDialog()
  End Sub

  ''' <summary>
  ''' Hovering over the form, the label or the quit button restores the size display that the other
  ''' buttons' hover texts replace.
  ''' </summary>
  Private Sub frmMain_MouseHover(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.MouseHover
    ChkFileSize()
  End Sub

  Private Sub lblMsg_MouseHover(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblMsg.MouseHover
    ChkFileSize()
  End Sub
  Private Sub btnQuit_MouseHover(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnQuit.MouseHover
    ChkFileSize()
  End Sub
  Private Sub btnAnalyze_MouseHover(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAnalyze.MouseHover
    Dim msg As New StringBuilder()
    msg.AppendLine("MDBファイルを分析し、パフォーマンスアップが可能かを診断します。")
    msg.AppendLine("実際のMDBファイルに手は加えません。")
    lblMsg.Text = msg.ToString()
  End Sub
  Private Sub btnOptimize_MouseHover(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOptimize.MouseHover
    Dim msg As New StringBuilder()
    msg.AppendLine("MDBファイルを最適化します。")
    msg.AppendLine("過去データの削除オプションが設定されている場合は削除処理後に最適化されます。")
    msg.AppendLine("")
    msg.AppendLine("削除オプションの日数の設定はご使用状況に応じて問題がない範囲で設定してください。")
    msg.AppendLine("EPG情報がなくても録画された番組の視聴に影響がないのは確認してますが、DVDムーブや編集には問題が出るかもしれません。")
    lblMsg.Text = msg.ToString()
  End Sub
  Private Sub btnBackup_MouseHover(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBackup.MouseHover
    Dim msg As New StringBuilder()
    msg.AppendLine("おまかせ録画条件のバックアップを行います。")
    msg.AppendLine("メール通知情報や個別に録画設定した情報はバックアップされません。")
    lblMsg.Text = msg.ToString()
  End Sub
  Private Sub btnRestore_MouseHover(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRestore.MouseHover
    Dim msg As New StringBuilder()
    msg.AppendLine("バックアップからおまかせ録画条件の復帰を行います。")
    msg.AppendLine("現在設定されている条件は全て上書きされます。")
    msg.AppendLine("")
    msg.AppendLine("バージョンアップなどで異なるバージョン間のリストアを保障することはできないため、" & _
                   "バージョンアップを行った場合は念のためバックアップを取り直すことをお薦めします。")
    lblMsg.Text = msg.ToString()
  End Sub

  Private Sub btnRestart_MouseHover(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRestart.MouseHover
    Dim msg As New StringBuilder()
    msg.AppendLine("mAgicTV関連サービスの再起動を試みます。")
    msg.AppendLine("")
    msg.AppendLine("mAgicマネージャーが異常終了すると、再度起動しても黒画面で正常に視聴できないなどの不具合が発生することがあります。")
    msg.AppendLine("原因は様々だと思われますが、各サービスのメモリリークであればサービスを再起動することで復帰できる可能性があります。")
    msg.AppendLine("著作権情報へのアクセス時などでクリティカルな不整合が発生した場合はPCの再起動で回復してください。")
    msg.AppendLine("（この時、おまかせ録画条件や個別の録画設定などが消去されることがあります）")
    lblMsg.Text = msg.ToString()
  End Sub

  Private Sub btnShowLog_MouseHover(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnShowLog.MouseHover
    Dim msg As New StringBuilder()
    msg.AppendLine("バッチモードで起動されたログを参照します。")
    msg.AppendLine("")
    msg.AppendLine("ログは自動で削除されないため、適宜手動で削除してください。")
    lblMsg.Text = msg.ToString()
  End Sub
End Class
