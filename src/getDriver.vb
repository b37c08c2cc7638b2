''' <summary>
''' 再起動するデバイスのインスタンスIDを入力するダイアログ。config が txtDeviceID を読む。
''' </summary>
Public Class getDriver

    Private Sub getDriver_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.VisibleChanged
        If Me.Visible Then txtDeviceID.Clear()
    End Sub

End Class
