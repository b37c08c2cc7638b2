' 代替品 (Windows 以外のみ): Windows のサービスマネージャ (System.ServiceProcess.ServiceController) の代わり。
' サービスごとの状態を、実行ファイルの隣の services フォルダにあるサービス名のファイル
' ("Running" または "Stopped") に持つ。ファイルの無いサービスは存在しない。
Imports System.IO

Public Class ServiceController
    Implements IDisposable
    Private ReadOnly strName As String
    Private ReadOnly strMachine As String

    ''' <summary>
    ''' machineName is used only in error text. The real class manages services on that computer.
    ''' </summary>
    Public Sub New(ByVal name As String, ByVal machineName As String)
        strName = name
        strMachine = machineName
    End Sub

    Private ReadOnly Property StateFile As String
        Get
            Return Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "services", strName)
        End Get
    End Property

    Public ReadOnly Property Status As ServiceControllerStatus
        Get
            If Not File.Exists(StateFile) Then
                Throw New InvalidOperationException("Service " & strName & " was not found on computer '" & strMachine & "'.")
            End If
            Return CType([Enum].Parse(GetType(ServiceControllerStatus), File.ReadAllText(StateFile).Trim()), ServiceControllerStatus)
        End Get
    End Property

    Public Sub Start()
        If Status <> ServiceControllerStatus.Stopped Then Throw New InvalidOperationException("Cannot start service " & strName & ": it is not stopped.")
        ' The state becomes Running at once; the real Start returns while the service may still be
        ' starting.
        File.WriteAllText(StateFile, ServiceControllerStatus.Running.ToString())
    End Sub

    Public Sub [Stop]()
        If Status <> ServiceControllerStatus.Running Then Throw New InvalidOperationException("Cannot stop service " & strName & ": it is not running.")
        File.WriteAllText(StateFile, ServiceControllerStatus.Stopped.ToString())
    End Sub

    Public Sub WaitForStatus(ByVal desiredStatus As ServiceControllerStatus, ByVal timeout As TimeSpan)
        Dim limit As Date = Now.Add(timeout)
        While Status <> desiredStatus
            If Now > limit Then Throw New System.ServiceProcess.TimeoutException("Time out has expired and the operation has not been completed.")
            Threading.Thread.Sleep(100)
        End While
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
    End Sub
End Class
