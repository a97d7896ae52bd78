''' <summary>
''' Starts the stand-in web service once, on the port that App.config names.
''' </summary>
Public Class StandInServer
    ''' <summary>
    ''' xUnit builds this fixture once for UploadTests and shares it among all its tests, so the
    ''' listener on 18080 is bound only once; binding that prefix a second time in one process would
    ''' fail.
    ''' </summary>
    Public Sub New()
        ImportWebService.Start(18080)
    End Sub
End Class

Public Class UploadTests
    Implements IClassFixture(Of StandInServer)

    ''' <summary>
    ''' Import.xml, the log and Customer.xml all sit in the test output folder, where these tests
    ''' expect the service to read and write.
    ''' </summary>
    Private ReadOnly Folder As String = AppDomain.CurrentDomain.BaseDirectory
    Private ReadOnly LogFile As String = Path.Combine(Folder, "Export_Status.Log")
    Private ReadOnly CustomerFile As String = Path.Combine(Folder, "Customer.xml")

    ''' <summary>
    ''' Writes Import.xml naming the location, then runs one tick.
    ''' </summary>
    Private Sub Tick(ByVal location As String)
        WriteSettings(location)
        RunTick()
    End Sub

    Private Sub WriteSettings(ByVal location As String)
        Dim settings As New DataSet
        ' The settings DataSet has one table, Import, with one Location column and one row; for
        ' example, Tick("") writes a single row whose Location is empty.
        settings.Tables.Add("Import").Columns.Add("Location")
        settings.Tables(0).Rows.Add(location)
        settings.WriteXml(Path.Combine(Folder, "Import.xml"), XmlWriteMode.WriteSchema)
    End Sub

    ''' <summary>
    ''' Runs InsertCustomerData on a thread of its own, as the timer does, with a new log.
    ''' </summary>
    Private Sub RunTick()
        ' The log is deleted before each tick so that assertions see only this tick's lines, or,
        ' in the empty-location test, no log at all.
        File.Delete(LogFile)
        ' Join blocks until InsertCustomerData returns on its own thread, so the assertions run
        ' only after the whole tick is done.
        Dim th As New Threading.Thread(AddressOf New HostedService().InsertCustomerData)
        th.Start()
        th.Join()
    End Sub

    Private Function StoredCustomers() As Integer
        Dim store As New DataSet
        ' The store persists across tests and runs, so tests compare counts before and after; a
        ' missing file or table counts as 0.
        If File.Exists(ImportWebService.StoreFile) Then store.ReadXml(ImportWebService.StoreFile)
        Return If(store.Tables.Contains("Customer"), store.Tables("Customer").Rows.Count, 0)
    End Function

    <Fact>
    Public Sub TickUploadsCustomerFileAndDeletesIt()
        File.WriteAllText(CustomerFile, "<Customers><Customer><last_name>Lee</last_name></Customer><Customer><last_name>Ray</last_name></Customer></Customers>")
        Dim before As Integer = StoredCustomers()
        Tick(CustomerFile)
        ' The two Customer elements become two stored rows, so the count grows by exactly 2.
        Assert.Equal(before + 2, StoredCustomers())
        Assert.False(File.Exists(CustomerFile))
        Assert.Contains("Status:- Successfull", File.ReadAllText(LogFile))
    End Sub

    <Fact>
    Public Sub TicksDuringAnUploadStartNoSecondUpload()
        WriteSettings(CustomerFile)
        Dim before As Integer = StoredCustomers()
        Dim service As New HostedService
        ' With a 20 ms interval many ticks fire while the 300-row upload is still running.
        service.TimeRunInterval.Interval = 20
        service.TimeRunInterval.Start()
        ' The second file shows that ticks after a finished upload still send.
        For Each rows As Integer In {300, 1}
            File.WriteAllText(CustomerFile, "<Customers>" & String.Concat(Enumerable.Repeat("<Customer><last_name>Lee</last_name></Customer>", rows)) & "</Customers>")
            ' Waits up to 301 × 100 ms, about 30 s, for the service to delete the file once its
            ' upload succeeds.
            For waited As Integer = 0 To 300
                If Not File.Exists(CustomerFile) Then Exit For
                Threading.Thread.Sleep(100)
            Next
            ' This extra second lets more ticks fire after the deletion, so any repeated send
            ' would show up in the count.
            Threading.Thread.Sleep(1000)
        Next
        service.StopService()
        ' 300 + 1 rows: a second send of the 300-row file would push the count to at least before
        ' + 601.
        Assert.Equal(before + 301, StoredCustomers())
    End Sub

    <Fact>
    Public Sub TickKeepsFileWhenReplyIsNotSuccessfull()
        File.WriteAllText(CustomerFile, "<Customers />")
        Tick(CustomerFile)
        Assert.True(File.Exists(CustomerFile))
        Assert.Contains("Status:- No customer rows received.", File.ReadAllText(LogFile))
    End Sub

    <Fact>
    Public Sub TickWithEmptyLocationSendsNothing()
        Dim before As Integer = StoredCustomers()
        Tick("")
        Assert.Equal(before, StoredCustomers())
        Assert.False(File.Exists(LogFile))
    End Sub

    <Fact>
    Public Sub TickLogsUnreadableSettings()
        ' This file has no Import table or Location value, so reading the settings fails; the test
        ' checks only that some status line was logged.
        File.WriteAllText(Path.Combine(Folder, "Import.xml"), "<NewDataSet />")
        RunTick()
        Assert.Contains("Status:-", File.ReadAllText(LogFile))
    End Sub

    <Fact>
    Public Sub InsertDataStoresOneCustomer()
        Dim before As Integer = StoredCustomers()
        Dim reply As String = New obriTra.WebReference.Service1().InsertData("D1", "S1", "Lee", "Ann", 7, "555-0100", "555-0101", "12", "555-0102", "1 Main St", "Springfield", "IL", 62701, "USA", "ann@example.com", "Acme", "1980-01-01", 1001, 2, 3, 500, 50, 25, 1200, "2026-12-15 10:00")
        Assert.Equal("Successfull", reply)
        Assert.Equal(before + 1, StoredCustomers())
    End Sub

    <Fact>
    Public Sub BeginEndGetCustomerDataReturnsReply()
        Dim ds As New DataSet
        ds.Tables.Add("Customer").Columns.Add("last_name")
        ds.Tables(0).Rows.Add("Orr")
        Dim client As New obriTra.WebReference.Service1
        ' Passing Nothing for both the callback and the state is allowed, because
        ' EndGet_CustomerData blocks until the reply arrives.
        Dim result As IAsyncResult = client.BeginGet_CustomerData(ds, Nothing, Nothing)
        Assert.Equal("Successfull", client.EndGet_CustomerData(result))
    End Sub

End Class
