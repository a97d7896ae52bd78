Imports System.IO
Imports System.Runtime.Remoting

Public Class Service2
    Inherits System.ServiceProcess.ServiceBase

    Friend WithEvents TimeRunInterval As System.Timers.Timer

    Public Sub New()
        MyBase.New()

        'This call is required by the Component Designer.
        InitializeComponent()
    End Sub

    'UserService overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    ' The main entry point for the process
    <MTAThread()> _
    Shared Sub Main()
        Dim ServicesToRun() As System.ServiceProcess.ServiceBase

        ' More than one user Service may run within the same process. To add
        ' another service to this process, change the following line to
        ' create a second service object. For example,
        '
        '   ServicesToRun = New System.ServiceProcess.ServiceBase () {New Service1, New MySecondUserService}
        '
        ServicesToRun = New System.ServiceProcess.ServiceBase() {New Service2}

        System.ServiceProcess.ServiceBase.Run(ServicesToRun)
    End Sub

    'Required by the Component Designer
    Private components As System.ComponentModel.IContainer
    Private myThreadpool As New ArrayList
    ' NOTE: The following procedure is required by the Component Designer
    ' It can be modified using the Component Designer.  Do not modify it
    ' using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.TimeRunInterval = New System.Timers.Timer
        CType(Me.TimeRunInterval, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'TimeRunInterval
        '
        Me.TimeRunInterval.Enabled = False
        '
        'Service2
        '
        Me.ServiceName = "obreNor Customer Import XML Service"
        CType(Me.TimeRunInterval, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub

    Dim bFirstPool As Boolean

    Protected Overrides Sub OnStart(ByVal args() As String)
        Try
            bFirstPool = True
            TimeRunInterval.Enabled = True
            ' 10000 ms means one upload attempt every 10 seconds.
            TimeRunInterval.Interval = 10000
            TimeRunInterval.Start()

            WriteLog("Export Customer - Import Customer Data Started.")
        Catch ex As Exception
            WriteLog(ex.Message)
        End Try

    End Sub

    Protected Overrides Sub OnStop()

        TimeRunInterval.Stop()
        TimeRunInterval.Enabled = False

        For i As Integer = 0 To myThreadpool.Count - 1
            ' Errors are swallowed so the remaining threads are still visited and the stop message
            ' is still logged.
            Try
                Dim th As Threading.Thread = CType(myThreadpool(i), Threading.Thread)
                th.Abort()
            Catch ex As Exception
            End Try
        Next
        WriteLog("Export Customer - Import Customer Data Stoped.")
    End Sub

    Private Sub TimeRunInterval_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles TimeRunInterval.Elapsed

        ' No new thread starts while the previous tick's thread still runs, so uploads do not
        ' overlap.
        If myThreadpool.Count > 0 AndAlso CType(myThreadpool(0), Threading.Thread).IsAlive Then Exit Sub
        Dim th As New Threading.Thread(AddressOf InsertCustomerData)
        th.Name = "Thread" & myThreadpool.Count
        ' The running thread is kept so OnStop can abort it; the finished one is dropped.
        myThreadpool.Clear()
        myThreadpool.Add(th)
        th.Start()

    End Sub

    Private row As DataRow
    Private xmlfile As String
    Public Sub GetXML_Location()
        Dim ds1 As DataSet = New DataSet
        ' The settings file is looked up in the executable's folder, not the process's current
        ' directory.
        ds1.ReadXml(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Import.xml"), XmlReadMode.ReadSchema)
        ' The last row's Location wins. With no rows, xmlfile keeps whatever value an earlier tick
        ' stored. With no tables, Tables(0) throws, and InsertCustomerData's Catch logs it.
        For Each row In ds1.Tables(0).Rows
            xmlfile = row.Item("Location")
        Next
    End Sub
    Public Sub InsertCustomerData()
        Try
            GetXML_Location()
            Dim ds As DataSet = New DataSet
            ' An empty path or a missing file ends the tick silently, with no log entry.
            If xmlfile <> "" Then
                If File.Exists(xmlfile) Then
                    ds.ReadXml(xmlfile)
                    Dim objxml As New obriTra.WebReference.Service1
                    Dim sStatus As String = objxml.Get_CustomerData(ds)
                    ' Only the exact, case-sensitive reply "Successfull", spelled as here, deletes
                    ' the file. Any other reply keeps it, so the same file is sent again on the
                    ' next tick.
                    If sStatus = "Successfull" Then
                        File.Delete(xmlfile)
                    End If

                    WriteLog("Status:- " & sStatus)
                End If
            End If
        Catch ex As Exception
            WriteLog("Status:-" & ex.Message)
            Threading.Thread.CurrentThread.Abort()
        End Try
    End Sub

    ''' <summary>
    ''' Each call opens the log in append mode and closes it again. Write failures are ignored and
    ''' the result is always True.
    ''' </summary>
    Private Function WriteLog(ByVal strData As String) As Boolean
        Dim strLogPath As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Export_Status.Log")
        strData = "[ " & Date.Now.ToString & " ] " & strData & vbCrLf
        Try
            Dim objWriter As New StreamWriter(strLogPath, True)
            objWriter.Write(strData)
            objWriter.Close()
        Catch ex As Exception
        End Try
        Return True
    End Function

End Class
