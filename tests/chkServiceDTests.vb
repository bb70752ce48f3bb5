Imports System.IO
Imports Xunit

' Each test writes its own service states under a temporary SCM_ROOT.
Public Class chkServiceDTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit builds a new instance for each test, so each test gets its own random root folder.
    ''' </summary>
    Private ReadOnly strRoot As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
    ''' <summary>
    ''' The stub reads computer PC1's service Spooler from this file, which each test writes itself.
    ''' </summary>
    Private ReadOnly strFile As String = Path.Combine(strRoot, "PC1", "Spooler")
    Private ReadOnly objChk As New ZenvaVex.chkServiceD()

    Public Sub New()
        Directory.CreateDirectory(Path.Combine(strRoot, "PC1"))
        ' The stub reads SCM_ROOT each time it resolves a path, so this redirects every service
        ' lookup to this root.
        Environment.SetEnvironmentVariable("SCM_ROOT", strRoot)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The recursive delete also removes the PC1 folder and the service file inside it.
        Directory.Delete(strRoot, True)
    End Sub

    <Fact>
    Public Sub CheckIsTrueOnlyWhenRunning()
        File.WriteAllText(strFile, "Running")
        ' These two-argument calls compile because the show flag is an optional parameter.
        Assert.True(objChk.gfnc_blnCheckService("PC1", "Spooler"))
        File.WriteAllText(strFile, "Stopped")
        Assert.False(objChk.gfnc_blnCheckService("PC1", "Spooler"))
    End Sub

    <Fact>
    Public Sub StartStartsOnlyAStoppedService()
        File.WriteAllText(strFile, "Stopped")
        Assert.True(objChk.gfnc_blnStartService("PC1", "Spooler"))
        Assert.Equal("Running", File.ReadAllText(strFile))
        ' Neither Running nor Paused may be touched; starting applies only to Stopped.
        For Each strState As String In {"Running", "Paused"}
            File.WriteAllText(strFile, strState)
            Assert.False(objChk.gfnc_blnStartService("PC1", "Spooler"))
            Assert.Equal(strState, File.ReadAllText(strFile))
        Next
    End Sub

    <Fact>
    Public Sub StopStopsOnlyARunningService()
        File.WriteAllText(strFile, "Running")
        Assert.True(objChk.gfnc_blnStopService("PC1", "Spooler"))
        Assert.Equal("Stopped", File.ReadAllText(strFile))
        ' The state is now Stopped, so a second stop reports false.
        Assert.False(objChk.gfnc_blnStopService("PC1", "Spooler"))
    End Sub

    <Fact>
    Public Sub UnknownServiceOrComputerGivesFalse()
        File.WriteAllText(strFile, "Running")
        ' In the first pair the computer folder exists but the service file does not; in the
        ' second the folder is missing, and the stub throws in both cases.
        For Each strTarget As String() In {({"PC1", "NoSuchService"}), ({"NoSuchPC", "Spooler"})}
            Assert.False(objChk.gfnc_blnCheckService(strTarget(0), strTarget(1), False))
            Assert.False(objChk.gfnc_blnStartService(strTarget(0), strTarget(1), False))
            Assert.False(objChk.gfnc_blnStopService(strTarget(0), strTarget(1), False))
        Next
    End Sub

End Class
