''' <summary>
''' A settings dialog that loads the database path, backup and log folders, the old-record deletion
''' option and a device restart list from an INI file through commonINI, and writes them back when
''' the form closes. config_Shown fills the controls and sets which ones are enabled, and the
''' CheckedChanged handlers keep those dependent controls in step afterwards. The browse buttons and
''' the context menu edit the values in place. Saving happens only in config_FormClosing, and only
''' after btnOK_Click has set intCloseMode to 1, so any other way of closing leaves the INI
''' untouched. IsGT must be set before the form is shown, because only config_Shown reads it.
''' </summary>
Public Class config

    Public IsGT As Boolean = False
    ''' <summary>
    ''' 1 means the next FormClosing should validate and save, and 0 means close without saving.
    ''' Only btnOK_Click sets it to 1.
    ''' </summary>
    Private intCloseMode As Integer = 0

    ''' <summary>フォームオープン時の初期処理
    ''' </summary>
    Private Sub config_Shown(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Shown

        '設定ファイルのオープン
        Dim objCommon As New common
        ' Each handler builds its own common and commonINI pair, and the INI file name comes from
        ' common.strIniName.
        Dim objINI As New commonINI(objCommon.strIniName)

        txtMDB.Text = ""

        GroupBox1.Text = "最適化するMDBファイル"

        ' The flags stay as strings: "1" means on, and any other value, including a missing key,
        ' means off.
        Dim flgDelRecord As String
        Dim flgRestart As String
        Dim strDeviceID As String

        With objINI

            'Application
            txtMDB.Text = .GetIniString("Application", "DbFilePath", "")
            txtBackupPath.Text = .GetIniString("Application", "BackupPath", "")
            txtLogPath.Text = .GetIniString("Application", "LogPath", "")

            'Dbdelete
            flgDelRecord = .GetIniString("DbDelete", "DelRecord", "")
            txtBackDay.Text = .GetIniString("DbDelete", "BackDeleteDay", "")

            'Device
            flgRestart = .GetIniString("Device", "Restart", "0")
            strDeviceID = .GetIniString("Device", "DeviceID", "")

        End With

        'Backupフォルダの存在チェックして表示
        If txtBackupPath.Text.Trim = "" Then
            ' BaseDirectory normally ends with a path separator, so the folder name is appended
            ' directly, e.g. C:\App\ plus Backup gives C:\App\Backup.
            txtBackupPath.Text = System.AppDomain.CurrentDomain.BaseDirectory.Trim & "Backup"
        End If

        'Logフォルダの存在チェックして表示
        If txtLogPath.Text.Trim = "" Then
            txtLogPath.Text = System.AppDomain.CurrentDomain.BaseDirectory.Trim & "Log"
        End If

        If flgDelRecord = "1" Then
            cbxDBDelete.Checked = True
            txtBackDay.Enabled = True
        Else
            cbxDBDelete.Checked = False
            txtBackDay.Enabled = False
        End If

        'devcon.exeの存在を確認
        lbxDeviceID.Items.Clear()
        ' devcon.exe must sit in the application folder. Without it the restart option is disabled
        ' whatever the INI says.
        If System.IO.File.Exists(System.AppDomain.CurrentDomain.BaseDirectory.Trim & "devcon.exe") Then
            If flgRestart = "1" Then
                cbxRestartDriver.Checked = True
                ' Stored IDs are loaded only when the restart flag is "1". Otherwise the list
                ' stays empty, and a later save with restart off writes an empty DeviceID.
                If Not strDeviceID.Trim = "" Then
                    ' IDs are semicolon-separated and blank entries are dropped, e.g. "A;;B;"
                    ' splits into "A", "", "B", "" and adds only A and B.
                    Dim strArray() As String = strDeviceID.Split(";".ToCharArray)
                    Dim i As Integer
                    For i = 0 To strArray.Length - 1
                        If Not strArray(i).Trim = "" Then lbxDeviceID.Items.Add(strArray(i))
                    Next
                End If
                cbxRestartDriver.Enabled = True
                lbxDeviceID.Enabled = True
                lbxDeviceID.BackColor = SystemColors.Window
            Else
                cbxRestartDriver.Checked = False
                ' The checkbox stays enabled so the user can turn restart on.
                ' cbxRestartDriver_CheckedChanged then enables the list.
                cbxRestartDriver.Enabled = True
                lbxDeviceID.Enabled = False
                lbxDeviceID.BackColor = SystemColors.Control
            End If
        Else
            cbxRestartDriver.Checked = False
            cbxRestartDriver.Enabled = False
            lbxDeviceID.Enabled = False
            lbxDeviceID.BackColor = SystemColors.Control
        End If

        'OpenFileDialogの初期表示を設定する
        If txtMDB.Text.Trim <> "" Then
            Dim strFilePath As String = txtMDB.Text.Trim
            ' A path ending in .mdb, in any letter case, is reduced to its folder. Any other text
            ' is treated as a folder. The dialog's start folder is set only if that folder exists.
            If System.IO.Path.GetExtension(txtMDB.Text.Trim).ToUpper = ".MDB" Then
                strFilePath = System.IO.Path.GetDirectoryName(txtMDB.Text.Trim)
            End If

            If System.IO.Directory.Exists(strFilePath) Then
                dlgOpenMDB.InitialDirectory = strFilePath
            End If
        Else
            dlgOpenMDB.InitialDirectory = System.AppDomain.CurrentDomain.BaseDirectory
        End If

        ' The folder browser starts at the application folder until a browse button moves it.
        dlgBrowseFolder.SelectedPath = System.AppDomain.CurrentDomain.BaseDirectory

        'GT用セットアップ：値を与えておくことで削除機能などを非表示にする。
        If IsGT = True Then
            'DBファイル
            GroupBox1.Text = "Setting.mdbへのPath"

            'DB削除、デバイス再起動は行わない
            cbxDBDelete.Checked = False
            ' If these boxes were checked, unchecking them fires the CheckedChanged handlers,
            ' which also disable the day box and the device list.
            cbxRestartDriver.Checked = False

            'disabledにしておく
            cbxDBDelete.Enabled = False
            cbxRestartDriver.Enabled = False
        End If

    End Sub

    ''' <summary>フォームクロース時の処理
    ''' </summary>
    Private Sub config_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        Try
            If intCloseMode = 1 Then
                ' 次に閉じるとき（Mono ではキャンセルボタンの処理より先に閉じる）に残さない
                intCloseMode = 0
                '設定ファイルのオープン
                Dim objCommon As New common
                Dim objINI As New commonINI(objCommon.strIniName)

                ' These defaults are what get written when an option is off.
                Dim flgDelRecord As String = "0"
                Dim flgRestart As String = "0"
                Dim strDeviceID As String = ""

                If cbxDBDelete.Checked Then
                    flgDelRecord = "1"
                    ' The checks run in order (empty, non-numeric, below 2). Each one cancels the
                    ' close and leaves the form open. intCloseMode is already 0, so the user must
                    ' press OK again to save.
                    If txtBackDay.Text = "" Then
                        MessageBox.Show("日数は入力必須です", "入力エラー", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        e.Cancel = True
                        Exit Sub
                    End If

                    If Not IsNumeric(txtBackDay.Text) Then
                        MessageBox.Show("日数は数値のみ入力してください", "入力エラー", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        e.Cancel = True
                        Exit Sub
                    End If

                    ' IsNumeric accepts decimals, and CInt rounds half to even: "1.5" becomes 2
                    ' and passes, "2.5" becomes 2. A number too large for Integer throws
                    ' OverflowException, which is caught below.
                    If CInt(txtBackDay.Text) < 2 Then
                        MessageBox.Show("2日前より少ない日数は入力できません", "入力エラー", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        e.Cancel = True
                        Exit Sub
                    End If
                End If

                If cbxRestartDriver.Checked Then
                    flgRestart = "1"
                    If lbxDeviceID.Items.Count = 0 Then
                        MessageBox.Show("再起動するデバイスを登録してください", "入力エラー", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        e.Cancel = True
                        Exit Sub
                    End If

                    ' Rebuilds the semicolon-separated form that config_Shown reads, e.g. items A
                    ' and B become "A;B".
                    For i As Integer = 0 To lbxDeviceID.Items.Count - 1
                        If i <> 0 Then
                            strDeviceID &= ";"
                        End If
                        strDeviceID &= lbxDeviceID.Items.Item(i).ToString
                    Next
                End If


                With objINI
                    ' When the database path is blank nothing is written, including the other
                    ' settings. The folders below are still created.
                    If txtMDB.Text.Trim <> "" Then
                        .SetIniString("Application", "DbFilePath", txtMDB.Text.Trim)
                        .SetIniString("Application", "BackupPath", txtBackupPath.Text)
                        .SetIniString("Application", "LogPath", txtLogPath.Text)
                        .SetIniString("DbDelete", "DelRecord", flgDelRecord)
                        .SetIniString("DbDelete", "BackDeleteDay", txtBackDay.Text)
                        .SetIniString("Device", "Restart", flgRestart)
                        .SetIniString("Device", "DeviceID", strDeviceID)
                    End If
                End With

                ' CreateDirectory also makes any missing parent folders. An invalid path throws
                ' into the general handler below. At that point the INI has already been written,
                ' and the dialog still closes.
                If Not System.IO.Directory.Exists(txtBackupPath.Text.Trim) Then
                    System.IO.Directory.CreateDirectory(txtBackupPath.Text.Trim)
                End If

                If Not System.IO.Directory.Exists(txtLogPath.Text.Trim) Then
                    System.IO.Directory.CreateDirectory(txtLogPath.Text.Trim)
                End If
            End If

        Catch ex As OverflowException
            ' CInt above: a day count too large for an Integer is refused like the other input errors.
            MessageBox.Show("日数が大きすぎます", "入力エラー", MessageBoxButtons.OK, MessageBoxIcon.Error)
            e.Cancel = True
        Catch ex As Exception
            ' Other errors are only reported. e.Cancel is not set, so the dialog still closes.
            MessageBox.Show(ex.ToString(), "システムエラー", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

    ''' <summary>データ削除 checkBox変更時の処理
    ''' </summary>
    Private Sub cbxDBDelete_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbxDBDelete.CheckedChanged
        ' The focus moves to the day box so the user can type the count right away.
        If cbxDBDelete.Checked Then
            txtBackDay.Enabled = True
            txtBackDay.Focus()
        Else
            txtBackDay.Enabled = False
        End If
    End Sub

    ''' <summary>サービス再起動 checkBox変更時の処理
    ''' </summary>
    Private Sub cbxRestartDriver_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbxRestartDriver.CheckedChanged
        If cbxRestartDriver.Checked Then
            lbxDeviceID.Enabled = True
            lbxDeviceID.BackColor = SystemColors.Window
        Else
            lbxDeviceID.Enabled = False
            lbxDeviceID.BackColor = SystemColors.Control
        End If
    End Sub

    ''' <summary>参照ボタン押下時の処理
    ''' </summary>
    Private Sub btnMDBRefer_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnMDBRefer.Click
        '通常のダイアログを開く時の初期表示
        If txtMDB.Text.Trim <> "" Then
            Dim strFilePath As String = txtMDB.Text.Trim
            If System.IO.Path.GetExtension(txtMDB.Text.Trim).ToUpper = ".MDB" Then
                strFilePath = System.IO.Path.GetDirectoryName(txtMDB.Text.Trim)
            End If

            If System.IO.Directory.Exists(strFilePath) Then
                dlgOpenMDB.InitialDirectory = strFilePath
            End If
        End If

        ' Any result other than Cancel takes the chosen file name.
        If dlgOpenMDB.ShowDialog <> Windows.Forms.DialogResult.Cancel Then
            txtMDB.Text = dlgOpenMDB.FileName
        End If
    End Sub

    ''' <summary>Backupフォルダの参照ボタン(…)が押下された時の処理
    ''' </summary>
    Private Sub btnBAKRefer_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBAKRefer.Click
        'ディレクトリの参照
        If txtBackupPath.Text.Trim <> "" Then
            ' dlgBrowseFolder is shared with the log button. When this text is not an existing
            ' folder, the dialog opens wherever it was last left.
            If System.IO.Directory.Exists(txtBackupPath.Text.Trim) Then dlgBrowseFolder.SelectedPath = txtBackupPath.Text.Trim
        End If

        If dlgBrowseFolder.ShowDialog <> DialogResult.Cancel Then
            txtBackupPath.Text = dlgBrowseFolder.SelectedPath
        End If
    End Sub

    ''' <summary>Logフォルダの参照ボタン(…)が押下された時の処理
    ''' </summary>
    Private Sub btnLOGRefer_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnLOGRefer.Click
        'ディレクトリの参照
        If txtLogPath.Text.Trim <> "" Then
            ' Same shared dialog as the backup button, so its last selection carries over when the
            ' log text is not an existing folder.
            If System.IO.Directory.Exists(txtLogPath.Text.Trim) Then dlgBrowseFolder.SelectedPath = txtLogPath.Text.Trim
        End If

        If dlgBrowseFolder.ShowDialog <> DialogResult.Cancel Then
            txtLogPath.Text = dlgBrowseFolder.SelectedPath
        End If
    End Sub

    ''' <summary>デバイスID選択リストボックスのコンテキストメニューを表示するときの処理
    ''' </summary>
    Private Sub menuDeviceEdit_Opened(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuDeviceEdit.Opened
        menuItemAppend.Visible = True

        ' Delete is offered only when an entry is selected, so menuItemDelete_Click never calls
        ' RemoveAt with -1.
        If lbxDeviceID.SelectedIndex < 0 Then
            menuItemDelete.Visible = False
        Else
            menuItemDelete.Visible = True
        End If
    End Sub

    ''' <summary>デバイス登録メニューがクリックされた時の処理
    ''' </summary>
    Private Sub menuItemAppend_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuItemAppend.Click
        ' Uses the default getDriver form instance. Its txtDeviceID text is added as it is, with
        ' no check for blanks or duplicates.
        If My.Forms.getDriver.ShowDialog = DialogResult.OK Then
            lbxDeviceID.Items.Add(My.Forms.getDriver.txtDeviceID.Text)
        End If
    End Sub

    ''' <summary>デバイス削除メニューがクリックされた時の処理
    ''' </summary>
    Private Sub menuItemDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuItemDelete.Click
        lbxDeviceID.Items.RemoveAt(lbxDeviceID.SelectedIndex)
    End Sub

    ''' <summary>
    ''' intCloseMode must be set before DialogResult, because setting DialogResult closes the modal
    ''' form and raises FormClosing.
    ''' </summary>
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        intCloseMode = 1
        ' 閉じるのは intCloseMode を設定した後（ボタンの DialogResult では、Mono はこの処理より先に閉じる）
        Me.DialogResult = DialogResult.OK
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        ' Resetting to 0 makes FormClosing skip validation and saving, so Cancel discards every
        ' edit.
        intCloseMode = 0
    End Sub

End Class
