<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Reaches the protected OnStart and OnStop as the service host does.
''' </summary>
Public Class HostedService
    Inherits obriTra.Service2

    Public Sub StartService()
        OnStart(Nothing)
    End Sub

    Public Sub StopService()
        OnStop()
    End Sub
End Class

''' <summary>
''' These tests run serially because of the assembly attribute above, since they and UploadTests
''' delete and read the same Export_Status.Log.
''' </summary>
Public Class ServiceTests

    Private ReadOnly LogFile As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Export_Status.Log")

    <Fact>
    Public Sub StartRunsTimerEveryTenSecondsAndStopHaltsIt()
        ' Deleting the log first means the Contains checks below see only lines written by this
        ' start and stop; File.Delete does not throw when the file is absent.
        File.Delete(LogFile)
        Dim service As New HostedService
        service.StartService()
        Assert.True(service.TimeRunInterval.Enabled)
        ' Interval is a Double in milliseconds, so 10000.0 is ten seconds.
        Assert.Equal(10000.0, service.TimeRunInterval.Interval)
        Assert.Contains("Export Customer - Import Customer Data Started.", File.ReadAllText(LogFile))

        service.StopService()
        Assert.False(service.TimeRunInterval.Enabled)
        Assert.Contains("Export Customer - Import Customer Data Stoped.", File.ReadAllText(LogFile))
    End Sub

    <Fact>
    Public Sub InstallerInstallsServiceByNameAsLocalSystemStartedManually()
        Dim installer As New obriTra.ProjectInstaller
        ' A fresh HostedService carries the ServiceName that Service2 sets, and the installer must
        ' register the service under that same name.
        Assert.Equal(New HostedService().ServiceName, installer.ServiceInstaller1.ServiceName)
        Assert.Equal(ServiceProcess.ServiceAccount.LocalSystem, installer.ServiceProcessInstaller1.Account)
        Assert.Equal(ServiceProcess.ServiceStartMode.Manual, installer.ServiceInstaller1.StartType)
    End Sub

End Class
