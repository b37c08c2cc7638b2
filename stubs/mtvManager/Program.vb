' 代替品: 録画機のマネージャ (mtvManager) の代わり。
' 起動するとマネージャ名をレジストリ (HKEY_LOCAL_MACHINE) に書き、終了させられるまで待機する。
'   /gt   : GT のマネージャ名を書く（既定は旧マネージャの名前）
'   /busy : 1コアを使い続ける（動作中のマネージャ）
Imports Microsoft.Win32

Module Program
    ' common.MTV_REG_KEY / MTV_REG_VALUE と同じ場所
    Const MTV_REG_KEY As String = "SOFTWARE\mAgicTV\Manager"
    Const MTV_REG_VALUE As String = "ProductName"

    Sub Main(ByVal args() As String)
        Dim options As New List(Of String)
        For Each arg As String In args
            options.Add(arg.ToLowerInvariant())
        Next
        Dim name As String = If(options.Contains("/gt"), "mAgicマネージャ GT", "mAgicマネージャ Digital")
        If options.Contains("/register") Then
            Using key As RegistryKey = Registry.LocalMachine.CreateSubKey(MTV_REG_KEY)
                key.SetValue(MTV_REG_VALUE, name)
                key.Flush()     ' Mono は保存を遅らせるため、他のプロセスから読めるようすぐ書き出す
            End Using
            Return
        End If
        ' Mono のレジストリは書き込みの後にスレッドを起こして保存し、そのスレッドは十数秒後に終わる。
        ' その CPU 時間で待機中のマネージャが「動作中」に見えないよう、書き込みは別プロセスで行う
        Using register As Process = Process.Start(New ProcessStartInfo("/proc/self/exe", "/register " & String.Join(" ", args)) With {.UseShellExecute = False})
            register.WaitForExit()
        End Using
        Console.WriteLine(name)
        If options.Contains("/busy") Then
            Do
            Loop
        End If
        Threading.Thread.Sleep(Threading.Timeout.Infinite)
    End Sub
End Module
