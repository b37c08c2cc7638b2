Namespace My
    ''' <summary>
    ''' アプリケーションの開始。frmMain をメインフォームとして起動する。
    ''' </summary>
    Partial Friend Class MyApplication
        ''' <summary>
        ''' Called by the Visual Basic application framework at startup; the form assigned here
        ''' becomes the application's main form.
        ''' </summary>
        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.mAgicTV_DbOptimizer.frmMain
        End Sub
    End Class
End Namespace
