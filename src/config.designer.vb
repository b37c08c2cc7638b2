<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class config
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
        Me.components = New System.ComponentModel.Container()
        Me.dlgOpenMDB = New System.Windows.Forms.OpenFileDialog()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.txtBackDay = New System.Windows.Forms.TextBox()
        Me.cbxDBDelete = New System.Windows.Forms.CheckBox()
        Me.btnMDBRefer = New System.Windows.Forms.Button()
        Me.txtMDB = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.btnBAKRefer = New System.Windows.Forms.Button()
        Me.txtBackupPath = New System.Windows.Forms.TextBox()
        Me.btnLOGRefer = New System.Windows.Forms.Button()
        Me.txtLogPath = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.dlgBrowseFolder = New System.Windows.Forms.FolderBrowserDialog()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.lbxDeviceID = New System.Windows.Forms.ListBox()
        Me.menuDeviceEdit = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.menuItemAppend = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuItemDelete = New System.Windows.Forms.ToolStripMenuItem()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.cbxRestartDriver = New System.Windows.Forms.CheckBox()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.menuDeviceEdit.SuspendLayout()
        Me.SuspendLayout()
        '
        'dlgOpenMDB
        '
        Me.dlgOpenMDB.DefaultExt = "mdb"
        Me.dlgOpenMDB.Filter = "MDBファイル(*.mdb)|*.mdb"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.Label2)
        Me.GroupBox1.Controls.Add(Me.txtBackDay)
        Me.GroupBox1.Controls.Add(Me.cbxDBDelete)
        Me.GroupBox1.Controls.Add(Me.btnMDBRefer)
        Me.GroupBox1.Controls.Add(Me.txtMDB)
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Location = New System.Drawing.Point(8, 8)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(512, 112)
        Me.GroupBox1.TabIndex = 1
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "最適化するMDBファイル"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(72, 84)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(119, 12)
        Me.Label2.TabIndex = 6
        Me.Label2.Text = "日前までのデータを削除"
        '
        'txtBackDay
        '
        Me.txtBackDay.Location = New System.Drawing.Point(40, 80)
        Me.txtBackDay.Name = "txtBackDay"
        Me.txtBackDay.Size = New System.Drawing.Size(32, 19)
        Me.txtBackDay.TabIndex = 5
        Me.txtBackDay.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'cbxDBDelete
        '
        Me.cbxDBDelete.AutoSize = True
        Me.cbxDBDelete.Location = New System.Drawing.Point(16, 56)
        Me.cbxDBDelete.Name = "cbxDBDelete"
        Me.cbxDBDelete.Size = New System.Drawing.Size(195, 16)
        Me.cbxDBDelete.TabIndex = 4
        Me.cbxDBDelete.Text = "最適化時に過去のデータを削除する"
        Me.cbxDBDelete.UseVisualStyleBackColor = True
        '
        'btnMDBRefer
        '
        Me.btnMDBRefer.Location = New System.Drawing.Point(480, 30)
        Me.btnMDBRefer.Name = "btnMDBRefer"
        Me.btnMDBRefer.Size = New System.Drawing.Size(24, 24)
        Me.btnMDBRefer.TabIndex = 3
        Me.btnMDBRefer.Text = "…"
        Me.btnMDBRefer.UseVisualStyleBackColor = True
        '
        'txtMDB
        '
        Me.txtMDB.Location = New System.Drawing.Point(8, 32)
        Me.txtMDB.Name = "txtMDB"
        Me.txtMDB.Size = New System.Drawing.Size(472, 19)
        Me.txtMDB.TabIndex = 2
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(8, 16)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(67, 12)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "DBファイル名"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(8, 128)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(204, 12)
        Me.Label3.TabIndex = 2
        Me.Label3.Text = "バックアップ/リストア保存データの格納場所"
        '
        'btnBAKRefer
        '
        Me.btnBAKRefer.Location = New System.Drawing.Point(496, 142)
        Me.btnBAKRefer.Name = "btnBAKRefer"
        Me.btnBAKRefer.Size = New System.Drawing.Size(24, 24)
        Me.btnBAKRefer.TabIndex = 5
        Me.btnBAKRefer.Text = "…"
        Me.btnBAKRefer.UseVisualStyleBackColor = True
        '
        'txtBackupPath
        '
        Me.txtBackupPath.Location = New System.Drawing.Point(8, 144)
        Me.txtBackupPath.Name = "txtBackupPath"
        Me.txtBackupPath.Size = New System.Drawing.Size(488, 19)
        Me.txtBackupPath.TabIndex = 4
        '
        'btnLOGRefer
        '
        Me.btnLOGRefer.Location = New System.Drawing.Point(496, 182)
        Me.btnLOGRefer.Name = "btnLOGRefer"
        Me.btnLOGRefer.Size = New System.Drawing.Size(24, 24)
        Me.btnLOGRefer.TabIndex = 8
        Me.btnLOGRefer.Text = "…"
        Me.btnLOGRefer.UseVisualStyleBackColor = True
        '
        'txtLogPath
        '
        Me.txtLogPath.Location = New System.Drawing.Point(8, 184)
        Me.txtLogPath.Name = "txtLogPath"
        Me.txtLogPath.Size = New System.Drawing.Size(488, 19)
        Me.txtLogPath.TabIndex = 7
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(8, 168)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(109, 12)
        Me.Label4.TabIndex = 6
        Me.Label4.Text = "ログデータの格納場所"
        '
        'btnOK
        '
        Me.btnOK.Location = New System.Drawing.Point(344, 376)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(75, 32)
        Me.btnOK.TabIndex = 10
        Me.btnOK.Text = "OK"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(432, 376)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 32)
        Me.btnCancel.TabIndex = 11
        Me.btnCancel.Text = "キャンセル"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.lbxDeviceID)
        Me.GroupBox2.Controls.Add(Me.Label5)
        Me.GroupBox2.Controls.Add(Me.cbxRestartDriver)
        Me.GroupBox2.Location = New System.Drawing.Point(8, 216)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(512, 152)
        Me.GroupBox2.TabIndex = 9
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "サービスの再起動"
        '
        'lbxDeviceID
        '
        Me.lbxDeviceID.BackColor = System.Drawing.SystemColors.Window
        Me.lbxDeviceID.ContextMenuStrip = Me.menuDeviceEdit
        Me.lbxDeviceID.FormattingEnabled = True
        Me.lbxDeviceID.ItemHeight = 12
        Me.lbxDeviceID.Location = New System.Drawing.Point(24, 56)
        Me.lbxDeviceID.Name = "lbxDeviceID"
        Me.lbxDeviceID.Size = New System.Drawing.Size(480, 88)
        Me.lbxDeviceID.TabIndex = 4
        '
        'menuDeviceEdit
        '
        Me.menuDeviceEdit.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.menuItemAppend, Me.menuItemDelete})
        Me.menuDeviceEdit.Name = "menuDeviceEdit"
        Me.menuDeviceEdit.ShowImageMargin = False
        Me.menuDeviceEdit.Size = New System.Drawing.Size(122, 48)
        '
        'menuItemAppend
        '
        Me.menuItemAppend.Name = "menuItemAppend"
        Me.menuItemAppend.Size = New System.Drawing.Size(127, 22)
        Me.menuItemAppend.Text = "デバイスの登録"
        '
        'menuItemDelete
        '
        Me.menuItemDelete.Name = "menuItemDelete"
        Me.menuItemDelete.Size = New System.Drawing.Size(127, 22)
        Me.menuItemDelete.Text = "デバイスの削除"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(24, 40)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(312, 12)
        Me.Label5.TabIndex = 2
        Me.Label5.Text = "再起動するデバイス インスタンスID (右クリックで登録/削除します)"
        '
        'cbxRestartDriver
        '
        Me.cbxRestartDriver.AutoSize = True
        Me.cbxRestartDriver.Location = New System.Drawing.Point(8, 16)
        Me.cbxRestartDriver.Name = "cbxRestartDriver"
        Me.cbxRestartDriver.Size = New System.Drawing.Size(294, 16)
        Me.cbxRestartDriver.TabIndex = 1
        Me.cbxRestartDriver.Text = "デバイスドライバの再起動を実施する(devcon.exeが必要)"
        Me.cbxRestartDriver.UseVisualStyleBackColor = True
        '
        'config
        '
        Me.AcceptButton = Me.btnOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(529, 418)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.btnLOGRefer)
        Me.Controls.Add(Me.txtLogPath)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.btnBAKRefer)
        Me.Controls.Add(Me.txtBackupPath)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.GroupBox1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "config"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "設定"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.menuDeviceEdit.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents dlgOpenMDB As System.Windows.Forms.OpenFileDialog
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents btnMDBRefer As System.Windows.Forms.Button
    Friend WithEvents txtMDB As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtBackDay As System.Windows.Forms.TextBox
    Friend WithEvents cbxDBDelete As System.Windows.Forms.CheckBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents btnBAKRefer As System.Windows.Forms.Button
    Friend WithEvents txtBackupPath As System.Windows.Forms.TextBox
    Friend WithEvents btnLOGRefer As System.Windows.Forms.Button
    Friend WithEvents txtLogPath As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents dlgBrowseFolder As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents lbxDeviceID As System.Windows.Forms.ListBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents cbxRestartDriver As System.Windows.Forms.CheckBox
    Friend WithEvents menuDeviceEdit As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents menuItemAppend As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuItemDelete As System.Windows.Forms.ToolStripMenuItem

End Class
