' Stand-in for the Windows service control manager, used when not building on Windows.
' Service S on computer M is the file <root>/<M>/<S>, whose text is the state's name;
' root is the environment variable SCM_ROOT, else the folder "services" in the current directory.
Imports System.IO
Imports System.Threading

Public Enum ServiceControllerStatus
    Stopped = 1
    StartPending = 2
    StopPending = 3
    Running = 4
    ContinuePending = 5
    PausePending = 6
    Paused = 7
End Enum

Public Class TimeoutException
    Inherits Exception

    Public Sub New(ByVal message As String)
        MyBase.New(message)
    End Sub
End Class

Public Class ServiceController
    Implements IDisposable

    Public Property ServiceName As String
    Public Property MachineName As String = "."

    Private ReadOnly Property MachineFolder As String
        Get
            Dim root As String = Environment.GetEnvironmentVariable("SCM_ROOT")
            If String.IsNullOrEmpty(root) Then root = "services"
            Return Path.Combine(root, MachineName)
        End Get
    End Property

    Private ReadOnly Property ServiceFile As String
        Get
            Return Path.Combine(MachineFolder, ServiceName)
        End Get
    End Property

    Public ReadOnly Property Status As ServiceControllerStatus
        Get
            If Not Directory.Exists(MachineFolder) Then
                Throw New InvalidOperationException("The service control manager of computer '" & MachineName & "' can't be reached.")
            End If
            If Not File.Exists(ServiceFile) Then
                Throw New InvalidOperationException("Service '" & ServiceName & "' is not found on computer '" & MachineName & "'.")
            End If
            Return [Enum].Parse(GetType(ServiceControllerStatus), File.ReadAllText(ServiceFile).Trim())
        End Get
    End Property

    Public Sub Start()
        File.WriteAllText(ServiceFile, "Running")
    End Sub

    Public Sub [Stop]()
        File.WriteAllText(ServiceFile, "Stopped")
    End Sub

    ' The files hold no handle, so there is nothing to release.
    Public Sub Dispose() Implements IDisposable.Dispose
    End Sub

    Public Sub WaitForStatus(ByVal desiredStatus As ServiceControllerStatus, ByVal timeout As TimeSpan)
        Dim dtmLimit As DateTime = DateTime.Now + timeout
        Do Until Status = desiredStatus
            If DateTime.Now > dtmLimit Then
                Throw New TimeoutException("Service '" & ServiceName & "' did not reach " & desiredStatus.ToString() & " in time.")
            End If
            Thread.Sleep(250)
        Loop
    End Sub

End Class
