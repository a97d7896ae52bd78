' Stand-in for the real import web service (Service1.asmx), a server that can't be had here.
' It answers the SOAP 1.1 calls of obriTra.WebReference.Service1 on 127.0.0.1 and keeps the
' customer rows it receives in a DataSet file in its working folder.
Public Module ImportWebService

    Public Const StoreFile As String = "CustomerStore.xml"
    Const AsmxPath As String = "/Obrenor_Import_WebService/Service1.asmx"
    Const ServiceNamespace As String = "http://tempuri.org/Obrenor_Import_WebService/Service1"

    Sub Main(ByVal args() As String)
        Start(If(args.Length > 0, CInt(args(0)), 18080))
        Threading.Thread.Sleep(Threading.Timeout.Infinite)
    End Sub

    ''' <summary>
    ''' Listens on the port and answers requests one at a time on a background thread.
    ''' </summary>
    Public Sub Start(ByVal port As Integer)
        Dim listener As New HttpListener
        listener.Prefixes.Add("http://127.0.0.1:" & port & "/")
        listener.Start()
        Dim th As New Threading.Thread(Sub()
                                           Do
                                               Answer(listener.GetContext())
                                           Loop
                                       End Sub)
        th.IsBackground = True
        th.Start()
    End Sub

    Private Sub Answer(ByVal context As HttpListenerContext)
        Dim response As HttpListenerResponse = context.Response
        Try
            Dim action As String = context.Request.Headers("SOAPAction").Trim(""""c)
            action = action.Substring(action.LastIndexOf("/"c) + 1)
            Dim request As New XmlDocument
            request.Load(context.Request.InputStream)
            Dim operation As XmlNode = request.GetElementsByTagName(action, ServiceNamespace)(0)
            Dim result As String
            If context.Request.Url.AbsolutePath = AsmxPath AndAlso action = "Get_CustomerData" Then
                result = StoreCustomerData(operation("dset", ServiceNamespace))
            ElseIf context.Request.Url.AbsolutePath = AsmxPath AndAlso action = "InsertData" Then
                result = StoreInsertData(operation)
            Else
                Throw New ArgumentException("No such operation: " & context.Request.Url.AbsolutePath & " " & action)
            End If
            Dim reply As String = "<?xml version=""1.0"" encoding=""utf-8""?>" &
                "<soap:Envelope xmlns:soap=""http://schemas.xmlsoap.org/soap/envelope/""><soap:Body>" &
                "<" & action & "Response xmlns=""" & ServiceNamespace & """><" & action & "Result>" &
                Security.SecurityElement.Escape(result) & "</" & action & "Result></" & action & "Response>" &
                "</soap:Body></soap:Envelope>"
            response.ContentType = "text/xml; charset=utf-8"
            Dim bytes() As Byte = Text.Encoding.UTF8.GetBytes(reply)
            response.OutputStream.Write(bytes, 0, bytes.Length)
        Catch ex As Exception
            Console.Error.WriteLine(ex.Message)
            response.StatusCode = 500
        End Try
        response.Close()
    End Sub

    ''' <summary>
    ''' dset holds an inline schema and then a diffgram, as a DataSet serializes itself.
    ''' </summary>
    Private Function StoreCustomerData(ByVal dset As XmlNode) As String
        Dim received As New DataSet
        For Each node As XmlNode In dset.ChildNodes
            If node.LocalName = "schema" Then received.ReadXmlSchema(New XmlNodeReader(node))
            If node.LocalName = "diffgram" Then received.ReadXml(New XmlNodeReader(node), XmlReadMode.DiffGram)
        Next
        Dim rows As Integer = 0
        For Each table As DataTable In received.Tables
            rows += table.Rows.Count
        Next
        If rows = 0 Then Return "No customer rows received."
        Dim store As DataSet = ReadStore()
        store.Merge(received)
        store.WriteXml(StoreFile, XmlWriteMode.WriteSchema)
        Return "Successfull"
    End Function

    ''' <summary>
    ''' Each parameter element of the call becomes a column of one row in the Customer table.
    ''' </summary>
    Private Function StoreInsertData(ByVal operation As XmlNode) As String
        Dim store As DataSet = ReadStore()
        If Not store.Tables.Contains("Customer") Then store.Tables.Add("Customer")
        Dim table As DataTable = store.Tables("Customer")
        Dim row As DataRow = table.NewRow()
        For Each node As XmlNode In operation.ChildNodes
            If Not table.Columns.Contains(node.LocalName) Then table.Columns.Add(node.LocalName)
            row(node.LocalName) = node.InnerText
        Next
        table.Rows.Add(row)
        store.WriteXml(StoreFile, XmlWriteMode.WriteSchema)
        Return "Successfull"
    End Function

    Private Function ReadStore() As DataSet
        Dim store As New DataSet
        If File.Exists(StoreFile) Then store.ReadXml(StoreFile, XmlReadMode.ReadSchema)
        Return store
    End Function

End Module
