' Stand-in for TorneRel.Libraries.WebService.wsRef, the maker's SOAP client of its quote service,
' which can't be had. It calls the web method ReturnValue(key, code, symbol) of the service at Url;
' stubs/QuoteServer serves that method on this machine.
Imports System.ComponentModel
Imports System.Net
Imports System.Web.Services
Imports System.Web.Services.Description
Imports System.Web.Services.Protocols

Namespace TorneRel.Libraries.WebService.wsRef

    <WebServiceBinding(Name:="ServiceSoap", [Namespace]:=Service.ServiceNamespace)>
    Public Class Service
        Inherits SoapHttpClientProtocol

        Public Const ServiceNamespace As String = "http://tempuri.org/"

        Public Event ReturnValueCompleted As ReturnValueCompletedEventHandler

        ''' <summary>
        ''' Applied to each request this client sends.
        ''' </summary>
        Public Property MyKeepAlive As Boolean = True
        Public Property MyHttpVersion As Version = HttpVersion.Version11

        Protected Overrides Function GetWebRequest(ByVal uri As Uri) As WebRequest
            Dim oRequest As WebRequest = MyBase.GetWebRequest(uri)
            Dim oHttp As HttpWebRequest = TryCast(oRequest, HttpWebRequest)
            If oHttp IsNot Nothing Then
                oHttp.KeepAlive = MyKeepAlive
                oHttp.ProtocolVersion = MyHttpVersion
            End If
            Return oRequest
        End Function

        <SoapDocumentMethod(ServiceNamespace & "ReturnValue", RequestNamespace:=ServiceNamespace, ResponseNamespace:=ServiceNamespace, Use:=SoapBindingUse.Literal, ParameterStyle:=SoapParameterStyle.Wrapped)>
        Public Function ReturnValue(ByVal key As String, ByVal code As String, ByVal symbol As String) As String
            Return CStr(Invoke("ReturnValue", New Object() {key, code, symbol})(0))
        End Function

        ''' <summary>
        ''' ReturnValueCompleted is raised on the caller's synchronization context (the UI thread).
        ''' </summary>
        Public Sub ReturnValueAsync(ByVal key As String, ByVal code As String, ByVal symbol As String)
            InvokeAsync("ReturnValue", New Object() {key, code, symbol}, AddressOf OnReturnValueDone, Nothing)
        End Sub

        Private Sub OnReturnValueDone(ByVal arg As Object)
            Dim e As InvokeCompletedEventArgs = CType(arg, InvokeCompletedEventArgs)
            RaiseEvent ReturnValueCompleted(Me, New ReturnValueCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState))
        End Sub
    End Class

    Public Delegate Sub ReturnValueCompletedEventHandler(ByVal sender As Object, ByVal e As ReturnValueCompletedEventArgs)

    Public Class ReturnValueCompletedEventArgs
        Inherits AsyncCompletedEventArgs

        Private ReadOnly arrResults() As Object

        Friend Sub New(ByVal results() As Object, ByVal [error] As Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New([error], cancelled, userState)
            arrResults = results
        End Sub

        ''' <summary>
        ''' Raises the call's error when the call failed or was cancelled.
        ''' </summary>
        Public ReadOnly Property Result As String
            Get
                RaiseExceptionIfNecessary()
                Return CStr(arrResults(0))
            End Get
        End Property
    End Class
End Namespace
