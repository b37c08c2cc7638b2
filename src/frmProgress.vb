''' <summary>
''' 過去データ削除の進捗ダイアログ。表示されると Timer1 を開始し、そのTickで strMDBpath の
''' datDelDate より前の番組表データを1つのトランザクションで削除する。
''' 完了で DialogResult.OK、キャンセル・失敗は Cancel（理由は strMSG）。
''' </summary>
Public Class frmProgress

    ''' <summary>
    ''' The reason for a Cancel result, read by the caller after the dialog closes.
    ''' </summary>
    Public strMSG As String = ""
    Public strMDBpath As String = ""
    Public datDelDate As Date
    ''' <summary>
    ''' Set by the Cancel button and checked before each record is deleted.
    ''' </summary>
    Public blnCancel As Boolean = False

    Private Sub frmProgress_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.VisibleChanged
        ' Starting the work from a timer lets the dialog paint before the long deletion begins.
        If Me.Visible Then Timer1.Start()
    End Sub

    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        ' Stopped first, because the DoEvents calls inside DelRecord could otherwise run another
        ' Tick and start DelRecord again.
        Timer1.Stop()
        ' Setting DialogResult closes the modal dialog with that result.
        Me.DialogResult = DelRecord()
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        blnCancel = True
    End Sub

    Private Function DelRecord() As DialogResult
        Dim objCommon As New common
        Dim objDB As New commonDB
        Dim objSql As New SqlInterface
        Try
            lblStatus.Text = "削除するデータを検索しています。"
            Application.DoEvents()
            objSql.Connect(objCommon.GetConnectionString(strMDBpath, False), -1)
            Dim dt As DataTable = objDB.GetDelRecord(objSql, datDelDate)
            If dt Is Nothing Then Throw New InvalidOperationException("サポート外のＤＢ形式です。")

            lblStatus.Text = datDelDate.ToString("yyyy/MM/dd") & " より前のデータを削除しています。"
            ' With zero rows the bar keeps the range 0 to 1 and stays empty.
            prgStatus.Maximum = Math.Max(dt.Rows.Count, 1)
            objSql.BeginTransaction()
            For i As Integer = 0 To dt.Rows.Count - 1
                ' Lets the Cancel click arrive. Cancelling rolls back every record already deleted
                ' in this run.
                Application.DoEvents()
                If blnCancel Then
                    objSql.Rollback()
                    strMSG = "削除はキャンセルされました。"
                    Return DialogResult.Cancel
                End If
                objCommon.DelEventRecord(objSql, objDB, dt.Rows(i))
                prgStatus.Value = i + 1
                lblProgress.Text = (i + 1).ToString("#,##0") & " / " & dt.Rows.Count.ToString("#,##0") & " 件"
            Next
            ' Cancel is disabled so that it cannot be pressed once the commit starts.
            btnCancel.Enabled = False
            objSql.Commit()
            Return DialogResult.OK
        Catch ex As Exception
            ' Does nothing when the failure came before BeginTransaction.
            objSql.Rollback()
            strMSG = ex.Message
            Return DialogResult.Cancel
        Finally
            objSql.Disconnect()
        End Try
    End Function

End Class
