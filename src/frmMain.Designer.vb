<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMain
  Inherits System.Windows.Forms.Form

  'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
  <System.Diagnostics.DebuggerNonUserCode()> _
  Protected Overrides Sub Dispose(ByVal disposing As Boolean)
    Try
      If disposing AndAlso components IsNot Nothing Then
        components.Dispose()
      End If
    Finally
      MyBase.Dispose(disposing)
    End Try
  End Sub

  'Windows フォーム デザイナーで必要です。
  Private components As System.ComponentModel.IContainer

  'メモ: 以下のプロシージャは Windows フォーム デザイナーで必要です。
  'Windows フォーム デザイナーを使用して変更できます。  
  'コード エディターを使って変更しないでください。
  <System.Diagnostics.DebuggerStepThrough()> _
  Private Sub InitializeComponent()
    Me.GroupBox1 = New System.Windows.Forms.GroupBox
    Me.btnAnalyze = New System.Windows.Forms.Button
    Me.btnOptimize = New System.Windows.Forms.Button
    Me.GroupBox2 = New System.Windows.Forms.GroupBox
    Me.btnRestore = New System.Windows.Forms.Button
    Me.btnBackup = New System.Windows.Forms.Button
    Me.btnQuit = New System.Windows.Forms.Button
    Me.dlgOpenRBK = New System.Windows.Forms.OpenFileDialog
    Me.dlgSaveRBK = New System.Windows.Forms.SaveFileDialog
    Me.btnShowLog = New System.Windows.Forms.Button
    Me.GroupBox3 = New System.Windows.Forms.GroupBox
    Me.btnRestart = New System.Windows.Forms.Button
    Me.menuMain = New System.Windows.Forms.MenuStrip
    Me.FileMenuItem = New System.Windows.Forms.ToolStripMenuItem
    Me.File_BackupMenuItem = New System.Windows.Forms.ToolStripMenuItem
    Me.File_RestoreMenuItem = New System.Windows.Forms.ToolStripMenuItem
    Me.ToolStripMenuItem2 = New System.Windows.Forms.ToolStripSeparator
    Me.File_AnalyzeMenuItem = New System.Windows.Forms.ToolStripMenuItem
    Me.File_OptimizeMenuItem = New System.Windows.Forms.ToolStripMenuItem
    Me.ToolStripMenuItem3 = New System.Windows.Forms.ToolStripSeparator
    Me.File_QuitMenuItem = New System.Windows.Forms.ToolStripMenuItem
    Me.ToolsMenuItem = New System.Windows.Forms.ToolStripMenuItem
    Me.Tools_ShowLogMenuItem = New System.Windows.Forms.ToolStripMenuItem
    Me.Tools_ServiceRestartMenuItem = New System.Windows.Forms.ToolStripMenuItem
    Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripSeparator
    Me.Tools_ConfigMenuItem = New System.Windows.Forms.ToolStripMenuItem
    Me.HelpMenuItem = New System.Windows.Forms.ToolStripMenuItem
    Me.Help_ShowAboutMenuItem = New System.Windows.Forms.ToolStripMenuItem
    Me.lblMsg = New System.Windows.Forms.Label
    Me.GroupBox1.SuspendLayout()
    Me.GroupBox2.SuspendLayout()
    Me.GroupBox3.SuspendLayout()
    Me.menuMain.SuspendLayout()
    Me.SuspendLayout()
    '
    'GroupBox1
    '
    Me.GroupBox1.Controls.Add(Me.btnAnalyze)
    Me.GroupBox1.Controls.Add(Me.btnOptimize)
    Me.GroupBox1.Location = New System.Drawing.Point(8, 32)
    Me.GroupBox1.Name = "GroupBox1"
    Me.GroupBox1.Size = New System.Drawing.Size(144, 96)
    Me.GroupBox1.TabIndex = 0
    Me.GroupBox1.TabStop = False
    Me.GroupBox1.Text = "MDB最適化"
    '
    'btnAnalyze
    '
    Me.btnAnalyze.Location = New System.Drawing.Point(8, 16)
    Me.btnAnalyze.Name = "btnAnalyze"
    Me.btnAnalyze.Size = New System.Drawing.Size(128, 32)
    Me.btnAnalyze.TabIndex = 1
    Me.btnAnalyze.Text = "分析"
    Me.btnAnalyze.UseVisualStyleBackColor = True
    '
    'btnOptimize
    '
    Me.btnOptimize.Location = New System.Drawing.Point(8, 56)
    Me.btnOptimize.Name = "btnOptimize"
    Me.btnOptimize.Size = New System.Drawing.Size(128, 32)
    Me.btnOptimize.TabIndex = 2
    Me.btnOptimize.Text = "最適化"
    Me.btnOptimize.UseVisualStyleBackColor = True
    '
    'GroupBox2
    '
    Me.GroupBox2.Controls.Add(Me.btnRestore)
    Me.GroupBox2.Controls.Add(Me.btnBackup)
    Me.GroupBox2.Location = New System.Drawing.Point(8, 136)
    Me.GroupBox2.Name = "GroupBox2"
    Me.GroupBox2.Size = New System.Drawing.Size(144, 96)
    Me.GroupBox2.TabIndex = 3
    Me.GroupBox2.TabStop = False
    Me.GroupBox2.Text = "おまかせ録画条件"
    '
    'btnRestore
    '
    Me.btnRestore.Location = New System.Drawing.Point(8, 56)
    Me.btnRestore.Name = "btnRestore"
    Me.btnRestore.Size = New System.Drawing.Size(128, 32)
    Me.btnRestore.TabIndex = 5
    Me.btnRestore.Text = "リストア"
    Me.btnRestore.UseVisualStyleBackColor = True
    '
    'btnBackup
    '
    Me.btnBackup.Location = New System.Drawing.Point(8, 16)
    Me.btnBackup.Name = "btnBackup"
    Me.btnBackup.Size = New System.Drawing.Size(128, 32)
    Me.btnBackup.TabIndex = 4
    Me.btnBackup.Text = "バックアップ"
    Me.btnBackup.UseVisualStyleBackColor = True
    '
    'btnQuit
    '
    Me.btnQuit.Location = New System.Drawing.Point(360, 264)
    Me.btnQuit.Name = "btnQuit"
    Me.btnQuit.Size = New System.Drawing.Size(72, 32)
    Me.btnQuit.TabIndex = 9
    Me.btnQuit.Text = "閉じる"
    Me.btnQuit.UseVisualStyleBackColor = True
    '
    'dlgOpenRBK
    '
    Me.dlgOpenRBK.DefaultExt = "rbk"
    Me.dlgOpenRBK.Filter = "録画設定バックアップファイル(*.rbk)|*.rbk"
    '
    'dlgSaveRBK
    '
    Me.dlgSaveRBK.DefaultExt = "rbk"
    Me.dlgSaveRBK.Filter = "録画設定バックアップファイル(*.rbk)|*.rbk"
    '
    'btnShowLog
    '
    Me.btnShowLog.Location = New System.Drawing.Point(168, 264)
    Me.btnShowLog.Name = "btnShowLog"
    Me.btnShowLog.Size = New System.Drawing.Size(72, 32)
    Me.btnShowLog.TabIndex = 8
    Me.btnShowLog.Text = "ログ管理"
    Me.btnShowLog.UseVisualStyleBackColor = True
    '
    'GroupBox3
    '
    Me.GroupBox3.Controls.Add(Me.btnRestart)
    Me.GroupBox3.Location = New System.Drawing.Point(8, 240)
    Me.GroupBox3.Name = "GroupBox3"
    Me.GroupBox3.Size = New System.Drawing.Size(144, 56)
    Me.GroupBox3.TabIndex = 6
    Me.GroupBox3.TabStop = False
    Me.GroupBox3.Text = "サービスの再起動"
    '
    'btnRestart
    '
    Me.btnRestart.Location = New System.Drawing.Point(8, 16)
    Me.btnRestart.Name = "btnRestart"
    Me.btnRestart.Size = New System.Drawing.Size(128, 31)
    Me.btnRestart.TabIndex = 7
    Me.btnRestart.Text = "再起動"
    Me.btnRestart.UseVisualStyleBackColor = True
    '
    'menuMain
    '
    Me.menuMain.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FileMenuItem, Me.ToolsMenuItem, Me.HelpMenuItem})
    Me.menuMain.Location = New System.Drawing.Point(0, 0)
    Me.menuMain.Name = "menuMain"
    Me.menuMain.Size = New System.Drawing.Size(449, 26)
    Me.menuMain.TabIndex = 13
    Me.menuMain.Text = "MenuStrip1"
    '
    'FileMenuItem
    '
    Me.FileMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.File_BackupMenuItem, Me.File_RestoreMenuItem, Me.ToolStripMenuItem2, Me.File_AnalyzeMenuItem, Me.File_OptimizeMenuItem, Me.ToolStripMenuItem3, Me.File_QuitMenuItem})
    Me.FileMenuItem.Name = "FileMenuItem"
    Me.FileMenuItem.Size = New System.Drawing.Size(85, 22)
    Me.FileMenuItem.Text = "ファイル(&F)"
    '
    'File_BackupMenuItem
    '
    Me.File_BackupMenuItem.Name = "File_BackupMenuItem"
    Me.File_BackupMenuItem.Size = New System.Drawing.Size(174, 22)
    Me.File_BackupMenuItem.Text = "バックアップ (&B)"
    '
    'File_RestoreMenuItem
    '
    Me.File_RestoreMenuItem.Name = "File_RestoreMenuItem"
    Me.File_RestoreMenuItem.Size = New System.Drawing.Size(174, 22)
    Me.File_RestoreMenuItem.Text = "リストア (&R)"
    '
    'ToolStripMenuItem2
    '
    Me.ToolStripMenuItem2.Name = "ToolStripMenuItem2"
    Me.ToolStripMenuItem2.Size = New System.Drawing.Size(171, 6)
    '
    'File_AnalyzeMenuItem
    '
    Me.File_AnalyzeMenuItem.Name = "File_AnalyzeMenuItem"
    Me.File_AnalyzeMenuItem.Size = New System.Drawing.Size(174, 22)
    Me.File_AnalyzeMenuItem.Text = "MDBの分析 (&A)"
    '
    'File_OptimizeMenuItem
    '
    Me.File_OptimizeMenuItem.Name = "File_OptimizeMenuItem"
    Me.File_OptimizeMenuItem.Size = New System.Drawing.Size(174, 22)
    Me.File_OptimizeMenuItem.Text = "MDBの最適化 (&O)"
    '
    'ToolStripMenuItem3
    '
    Me.ToolStripMenuItem3.Name = "ToolStripMenuItem3"
    Me.ToolStripMenuItem3.Size = New System.Drawing.Size(171, 6)
    '
    'File_QuitMenuItem
    '
    Me.File_QuitMenuItem.Name = "File_QuitMenuItem"
    Me.File_QuitMenuItem.Size = New System.Drawing.Size(174, 22)
    Me.File_QuitMenuItem.Text = "終了 (&Q)"
    '
    'ToolsMenuItem
    '
    Me.ToolsMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.Tools_ShowLogMenuItem, Me.Tools_ServiceRestartMenuItem, Me.ToolStripMenuItem1, Me.Tools_ConfigMenuItem})
    Me.ToolsMenuItem.Name = "ToolsMenuItem"
    Me.ToolsMenuItem.Size = New System.Drawing.Size(74, 22)
    Me.ToolsMenuItem.Text = "ツール(&T)"
    '
    'Tools_ShowLogMenuItem
    '
    Me.Tools_ShowLogMenuItem.Name = "Tools_ShowLogMenuItem"
    Me.Tools_ShowLogMenuItem.Size = New System.Drawing.Size(172, 22)
    Me.Tools_ShowLogMenuItem.Text = "ログ管理 (&L)"
    '
    'Tools_ServiceRestartMenuItem
    '
    Me.Tools_ServiceRestartMenuItem.Name = "Tools_ServiceRestartMenuItem"
    Me.Tools_ServiceRestartMenuItem.Size = New System.Drawing.Size(172, 22)
    Me.Tools_ServiceRestartMenuItem.Text = "サービスの再起動"
    '
    'ToolStripMenuItem1
    '
    Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
    Me.ToolStripMenuItem1.Size = New System.Drawing.Size(169, 6)
    '
    'Tools_ConfigMenuItem
    '
    Me.Tools_ConfigMenuItem.Name = "Tools_ConfigMenuItem"
    Me.Tools_ConfigMenuItem.Size = New System.Drawing.Size(172, 22)
    Me.Tools_ConfigMenuItem.Text = "設定"
    '
    'HelpMenuItem
    '
    Me.HelpMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.Help_ShowAboutMenuItem})
    Me.HelpMenuItem.Name = "HelpMenuItem"
    Me.HelpMenuItem.Size = New System.Drawing.Size(75, 22)
    Me.HelpMenuItem.Text = "ヘルプ(&H)"
    '
    'Help_ShowAboutMenuItem
    '
    Me.Help_ShowAboutMenuItem.Name = "Help_ShowAboutMenuItem"
    Me.Help_ShowAboutMenuItem.Size = New System.Drawing.Size(160, 22)
    Me.Help_ShowAboutMenuItem.Text = "バージョン情報"
    '
    'lblMsg
    '
    Me.lblMsg.BackColor = System.Drawing.SystemColors.Info
    Me.lblMsg.Location = New System.Drawing.Point(168, 32)
    Me.lblMsg.Name = "lblMsg"
    Me.lblMsg.Size = New System.Drawing.Size(272, 216)
    Me.lblMsg.TabIndex = 14
    Me.lblMsg.Text = "Label2"
    '
    'frmMain
    '
    Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
    Me.ClientSize = New System.Drawing.Size(449, 305)
    Me.Controls.Add(Me.lblMsg)
    Me.Controls.Add(Me.GroupBox3)
    Me.Controls.Add(Me.btnShowLog)
    Me.Controls.Add(Me.btnQuit)
    Me.Controls.Add(Me.GroupBox2)
    Me.Controls.Add(Me.GroupBox1)
    Me.Controls.Add(Me.menuMain)
    Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
    Me.MainMenuStrip = Me.menuMain
    Me.MaximizeBox = False
    Me.MinimizeBox = False
    Me.Name = "frmMain"
    Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
    Me.Text = "mAgicTV DB最適化ツール"
    Me.GroupBox1.ResumeLayout(False)
    Me.GroupBox2.ResumeLayout(False)
    Me.GroupBox3.ResumeLayout(False)
    Me.menuMain.ResumeLayout(False)
    Me.menuMain.PerformLayout()
    Me.ResumeLayout(False)
    Me.PerformLayout()

  End Sub
  Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
  Friend WithEvents btnOptimize As System.Windows.Forms.Button
  Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
  Friend WithEvents btnRestore As System.Windows.Forms.Button
  Friend WithEvents btnBackup As System.Windows.Forms.Button
  Friend WithEvents btnQuit As System.Windows.Forms.Button
  Friend WithEvents dlgOpenRBK As System.Windows.Forms.OpenFileDialog
  Friend WithEvents dlgSaveRBK As System.Windows.Forms.SaveFileDialog
  Friend WithEvents btnShowLog As System.Windows.Forms.Button
  Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
  Friend WithEvents btnRestart As System.Windows.Forms.Button
  Friend WithEvents menuMain As System.Windows.Forms.MenuStrip
  Friend WithEvents FileMenuItem As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents File_BackupMenuItem As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents File_RestoreMenuItem As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents ToolsMenuItem As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents Tools_ServiceRestartMenuItem As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents ToolStripMenuItem1 As System.Windows.Forms.ToolStripSeparator
  Friend WithEvents Tools_ConfigMenuItem As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents ToolStripMenuItem2 As System.Windows.Forms.ToolStripSeparator
  Friend WithEvents File_OptimizeMenuItem As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents ToolStripMenuItem3 As System.Windows.Forms.ToolStripSeparator
  Friend WithEvents File_QuitMenuItem As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents HelpMenuItem As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents Help_ShowAboutMenuItem As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents Tools_ShowLogMenuItem As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents btnAnalyze As System.Windows.Forms.Button
  Friend WithEvents lblMsg As System.Windows.Forms.Label
  Friend WithEvents File_AnalyzeMenuItem As System.Windows.Forms.ToolStripMenuItem

End Class
