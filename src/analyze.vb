''' <summary>
''' Shows a read-only diagnosis of an MDB database when the form appears, written line by line into
''' txtPrint. AnalyzeMDB copies the file named by strCurrentMDB to a temporary file and queries that
''' copy through commonDB and SqlInterface. It reports the total, past and deletable record counts
''' and the file size, then picks advice from the share of deletable records. strCurrentMDB and
''' strDelDay must be set before the form is shown. The OK button stays disabled until the analysis
''' returns.
''' </summary>
Public Class analyze

    Public strCurrentMDB As String
    Public strDelDay As String

    ''' <summary>
    ''' Shown fires once the form is visible, so the cleared text box and each appended line can be
    ''' painted while the analysis runs.
    ''' </summary>
    Private Sub analyze_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Shown
        btnOK.Enabled = False       'OKボタンを停止
        AnalyzeMDB()                'データを分析
        btnOK.Enabled = True        'OKボタンを有効に
        btnOK.Focus()
    End Sub

    Private Sub AnalyzeMDB()
        Dim objDB As commonDB = New commonDB

        'オープンするファイル名を取得　※最適化完了後に解凍を行ったときに更適化前にすり替わる際に
        'ファイル共有違反のエラーが出る為、テンポラリファイルを作り、それを元に処理を行う
        Dim tempFile As String = System.IO.Path.GetTempFileName()

        ' --- 処理開始
        txtPrint.Clear()

        Dim strCon As String = "Provider=Microsoft.Jet.OLEDB.4.0;"
        ' common.MDB_PASS is joined into the connection string as is.
        Dim strPass As String = ";Persist Security Info=False;User ID=Admin;Jet OLEDB:Database Password=" & common.MDB_PASS

        ' --- コネクション文字列作成
        Dim strConnection As String = _
        strCon & "Data Source=" + tempFile.Trim + strPass

        ' --- SQLインターフェイス作成 ---
        Dim objSqlInterface As SqlInterface = New SqlInterface
        Dim intAllRecordNum As Integer = 0
        Dim intHitRecordNum As Integer = 0
        Dim dtmDelDay As DateTime = Nothing

        Try
            ' Overwrite must be True because GetTempFileName has already created an empty file at
            ' that path. A copy that fails ends in the catch, and the temp file is still deleted.
            System.IO.File.Copy(strCurrentMDB, tempFile, True)

            ' --- 接続 ---
            objSqlInterface.Connect(strConnection, -1)

            ' --- データ要素取得
            Dim dt As DataTable

            '全体データ
            Me.AppendLine("全体のデータ件数：")
            ' The first and last rows, in the order GetAllRecord returns them, give the date range
            ' below. An empty table makes Rows(0) throw, which lands in the catch.
            dt = objDB.GetAllRecord(objSqlInterface)
            intAllRecordNum = dt.Rows.Count       'データ総数
            Me.AppendLine( _
            "　　" + intAllRecordNum.ToString("#,##0") + " 件" _
            , True)
            Me.AppendLine( _
            "　　" + CDate(dt.Rows(0).Item("event_etime")).ToString("yyyy/MM/dd") _
            + " ～ " _
            + CDate(dt.Rows(intAllRecordNum - 1).Item("event_etime")).ToString("yyyy/MM/dd") _
            + " までのEPGデータがあります。" _
            )

            '過去のデータ
            Me.AppendLine("")
            Me.AppendLine("過去のデータ件数：")
            dt = objDB.GetPastRecord(objSqlInterface)
            Me.AppendLine( _
            "　　" + dt.Rows.Count.ToString("#,##0") + " 件" _
            )

            '削除可能なデータ
            Me.AppendLine("")
            Me.AppendLine("設定値に基づいた削除可能なデータ件数：")
            ' A blank value is written back to the public field as "10", so the default stays for
            ' later use. A value that is not numeric makes CInt throw into the catch.
            If strDelDay = "" Then
                Me.AppendLine( _
                "　　※設定値が無いか無効なため、10日前として算出します。" _
                )
                strDelDay = "10"
            End If
            ' The cutoff is today's midnight minus strDelDay days. For example, "7" on the 20th
            ' gives the 13th at 00:00.
            dtmDelDay = DateAdd(DateInterval.Day, CInt(strDelDay) * -1, Now.Date)
            dt = objDB.GetDelRecord(objSqlInterface, dtmDelDay)
            intHitRecordNum = dt.Rows.Count                    '削除対象のデータ総数
            Me.AppendLine( _
            "　　" + intHitRecordNum.ToString("#,##0") + " 件" _
            )

            ' --- ファイルサイズ取得
            Dim efCurrent As System.IO.FileInfo = New System.IO.FileInfo(strCurrentMDB)
            Me.AppendLine("")
            Me.AppendLine("MDBファイルサイズ：")
            ' The size comes from the original file, not the temp copy. Int truncates the KB
            ' figure, so 1,536,000 bytes shows as 1,500 KB and 1,500 bytes as 1 KB.
            Me.AppendLine( _
            "　　" _
            + Int(efCurrent.Length / 1024).ToString("#,##0") _
            + " KB (" _
            + efCurrent.Length.ToString("#,##0") _
            + " Byte)" _
            )

            ' --- 診断結果
            Me.AppendLine("")
            Me.AppendLine("-----------------------------")
            Me.AppendLine("診断結果：")
            ' Branches are tested from lowest to highest ratio. For example, 150 deletable of
            ' 1,000 gives 0.15, which fails the first test and takes the 30% branch. The last line
            ' of each branch passes False, so no trailing newline is added.
            If (intHitRecordNum / intAllRecordNum) < (1 / 10) Then 'データの1/10未満
                Me.AppendLine("　　削除できるデータは全体の10％未満です。")
                Me.AppendLine("　　データ削除は今のところ必要ありません。")
                Me.AppendLine("　　最適化を行うことで多少のファイルサイズ圧縮が期待できます。", False)

            ElseIf (intHitRecordNum / intAllRecordNum) < (3 / 10) Then 'データの3/10未満
                Me.AppendLine("　　削除できるデータは全体の30％未満です。")
                Me.AppendLine("　　データ削除をすることで多少のレスポンスアップが期待できます。")
                Me.AppendLine("　　最適化を行うことでファイルサイズ圧縮が期待できます。", False)

            ElseIf (intHitRecordNum / intAllRecordNum) < (5 / 10) Then 'データの半分未満
                Me.AppendLine("　　削除できるデータは全体の50％未満です。")
                Me.AppendLine("　　データ削除をすることでレスポンスアップが期待できます。")
                Me.AppendLine("　　データ削除と併用した最適化を行うことでかなりのファイルサイズ圧縮が期待できます。", False)

            Else
                Me.AppendLine("　　削除できるデータは全体の半分以上を占めています。")
                Me.AppendLine("　　データ削除をお薦めします。")
                Me.AppendLine("　　データ削除と併用した最適化を行うことでかなりのファイルサイズ圧縮が期待できます。", False)
            End If

        Catch ex As Exception
            'DBオープンに失敗した場合はエラー
            Me.AppendLine("　　* データの取得に失敗しました。")

            Me.AppendLine("", True)
            Me.AppendLine("処理は中断されました。", True)
        Finally
            ' --- DB切断 ---
            objSqlInterface.Disconnect()
        End Try

        ' This runs after Finally has disconnected, so the connection has been closed before the
        ' temp file is deleted. It also runs when the copy or a query failed.
        If System.IO.File.Exists(tempFile) Then System.IO.File.Delete(tempFile)
        Me.Cursor = System.Windows.Forms.Cursors.Default
    End Sub


    ' --- データの最後に文字を追記する処理
    Private Sub AppendLine(ByVal strMsg As String, Optional ByVal blnCR As Boolean = True)
        Dim strTemp As String = ""
        If blnCR = True Then strTemp = vbNewLine
        ' ScrollToCaret and Refresh repaint after every line, because AnalyzeMDB runs to the end
        ' without returning to the message loop.
        txtPrint.AppendText(strMsg + strTemp)
        txtPrint.ScrollToCaret()
        txtPrint.Refresh()

    End Sub
End Class
