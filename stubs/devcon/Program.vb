' 代替品: Windows のデバイス管理ツール devcon.exe の代わり。
' "restart <ID>" は、隣の devcon-devices.txt（1行に1つのデバイスインスタンスID）にある ID なら
' 成功 (0)、それ以外は失敗 (1) を返す。
Imports System.IO

Module Program
    Function Main(ByVal args() As String) As Integer
        If args.Length <> 2 OrElse Not String.Equals(args(0), "restart", StringComparison.OrdinalIgnoreCase) Then
            Console.Error.WriteLine("usage: devcon restart <device instance ID>")
            Return 2
        End If
        Dim listFile As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "devcon-devices.txt")
        ' Devices come from this list file, not the system; a missing file means nothing matches.
        Dim devices As String() = If(File.Exists(listFile), File.ReadAllLines(listFile), New String() {})
        For Each device As String In devices
            If String.Equals(device.Trim(), args(1).Trim(), StringComparison.OrdinalIgnoreCase) Then
                Console.WriteLine(device.Trim() & ": restarted")
                Return 0
            End If
        Next
        Console.Error.WriteLine(args(1) & ": no such device")
        Return 1
    End Function
End Module
