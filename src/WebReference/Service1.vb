' SOAP client proxy for a remote web service with two operations, Get_CustomerData and InsertData.
' Each operation has a blocking method built on Invoke and a Begin/End pair built on
' BeginInvoke/EndInvoke, where End must receive the IAsyncResult returned by the matching Begin.
' Arguments are packed into an object array in parameter order, and the first element of the
' result array is cast to String as the reply. Service2 calls Get_CustomerData synchronously with
' a DataSet read from the import file and deletes that file only when the reply equals
' "Successfull".
Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Data
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace WebReference
    
    ''' <summary>
    ''' The binding namespace here matches the RequestNamespace and ResponseNamespace on each method
    ''' attribute below, so the SOAP messages sent by this proxy carry that namespace.
    ''' </summary>
    <System.Web.Services.WebServiceBindingAttribute(Name:="Service1Soap", [Namespace]:="http://tempuri.org/Obrenor_Import_WebService/Service1"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class Service1
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        Public Sub New()
            MyBase.New
            ' Every instance starts with the endpoint from appSettings, else this fixed one.
            ' Changing Url on an instance redirects only that instance.
            Dim urlSetting As String = System.Configuration.ConfigurationManager.AppSettings("obriTra.WebReference.Service1")
            ' AppSettings returns Nothing when the key is absent, which selects the fixed endpoint
            ' below.
            If (Not (urlSetting) Is Nothing) Then
                Me.Url = urlSetting
            Else
                Me.Url = "http://203.0.113.10/Obrenor_Import_WebService/Service1.asmx"
            End If
        End Sub
        
        ''' <summary>
        ''' The SOAP action, literal use and wrapped style decide how the DataSet is serialized into
        ''' the request body, so they must agree with the server's method.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/Obrenor_Import_WebService/Service1/Get_CustomerData", RequestNamespace:="http://tempuri.org/Obrenor_Import_WebService/Service1", ResponseNamespace:="http://tempuri.org/Obrenor_Import_WebService/Service1", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function Get_CustomerData(ByVal dset As DataSet) As String
            ' Invoke blocks the calling thread until the reply arrives; a SOAP fault or network
            ' error surfaces as an exception, which Service2 catches and logs.
            Dim results() As Object = Me.Invoke("Get_CustomerData", New Object() {dset})
            Return CType(results(0),String)
        End Function
        
        Public Function BeginGet_CustomerData(ByVal dset As DataSet, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' This returns at once, and the callback, if any, fires when the reply arrives; the
            ' DataSet is carried in the same one-element array as the blocking call.
            Return Me.BeginInvoke("Get_CustomerData", New Object() {dset}, callback, asyncState)
        End Function
        
        Public Function EndGet_CustomerData(ByVal asyncResult As System.IAsyncResult) As String
            ' EndInvoke blocks until the call completes and rethrows any error raised during it.
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),String)
        End Function
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/Obrenor_Import_WebService/Service1/InsertData", RequestNamespace:="http://tempuri.org/Obrenor_Import_WebService/Service1", ResponseNamespace:="http://tempuri.org/Obrenor_Import_WebService/Service1", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function InsertData(ByVal dealer As String, ByVal showroom As String, ByVal last_name As String, ByVal first_name As String, ByVal emp_id As Integer, ByVal home_phone As String, ByVal work_phone As String, ByVal extension As String, ByVal cell_phone As String, ByVal add As String, ByVal city As String, ByVal state As String, ByVal zip As Integer, ByVal country As String, ByVal email As String, ByVal Company As String, ByVal birthdate As String, ByVal invoice As Integer, ByVal item_sold As Integer, ByVal adv_code As Integer, ByVal sale_amt As Integer, ByVal acc_amt As Integer, ByVal warr_amt As Integer, ByVal square_feet As Integer, ByVal import_time As String) As String
            ' These are the 25 values in the same order as the parameters; swapping two of the
            ' same type would still compile and still be sent.
            Dim results() As Object = Me.Invoke("InsertData", New Object() {dealer, showroom, last_name, first_name, emp_id, home_phone, work_phone, extension, cell_phone, add, city, state, zip, country, email, Company, birthdate, invoice, item_sold, adv_code, sale_amt, acc_amt, warr_amt, square_feet, import_time})
            Return CType(results(0),String)
        End Function
        
        Public Function BeginInsertData(ByVal dealer As String, ByVal showroom As String, ByVal last_name As String, ByVal first_name As String, ByVal emp_id As Integer, ByVal home_phone As String, ByVal work_phone As String, ByVal extension As String, ByVal cell_phone As String, ByVal add As String, ByVal city As String, ByVal state As String, ByVal zip As Integer, ByVal country As String, ByVal email As String, ByVal Company As String, ByVal birthdate As String, ByVal invoice As Integer, ByVal item_sold As Integer, ByVal adv_code As Integer, ByVal sale_amt As Integer, ByVal acc_amt As Integer, ByVal warr_amt As Integer, ByVal square_feet As Integer, ByVal import_time As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' The last two parameters are not sent to the service; they only control the
            ' asynchronous completion.
            Return Me.BeginInvoke("InsertData", New Object() {dealer, showroom, last_name, first_name, emp_id, home_phone, work_phone, extension, cell_phone, add, city, state, zip, country, email, Company, birthdate, invoice, item_sold, adv_code, sale_amt, acc_amt, warr_amt, square_feet, import_time}, callback, asyncState)
        End Function
        
        Public Function EndInsertData(ByVal asyncResult As System.IAsyncResult) As String
            ' As with EndGet_CustomerData, element zero is the service's string reply.
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),String)
        End Function
    End Class
End Namespace
