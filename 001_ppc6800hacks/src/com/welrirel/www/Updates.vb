' Client for a SOAP web service: each operation sends a version string and returns the single
' string in the reply. Each operation comes as a blocking call and as a Begin/End pair. The Begin
' call starts the request and returns an IAsyncResult, which must be handed to the matching End
' call to get the result or have any fault raised. Requests go to the address set in the
' constructor unless Url is changed first.
Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace com.welrirel.www
    
    <System.Web.Services.WebServiceBindingAttribute(Name:="UpdatesSoap", [Namespace]:="http://tempuri.org/"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class Updates
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        '<remarks/>
        Public Sub New()
            MyBase.New
            Me.Url = "http://www.welrirel.example/ppc/updates.asmx"
        End Sub
        
        '<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/ThreaderWM6Pro", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ThreaderWM6Pro(ByVal version As String) As String
            ' Invoke finds the SOAP settings from the attribute on this method by name, wraps the
            ' version in the request and returns the reply's values as an array, so the string
            ' result is element 0.
            Dim results() As Object = Me.Invoke("ThreaderWM6Pro", New Object() {version})
            Return CType(results(0),String)
        End Function
        
        '<remarks/>
        Public Function BeginThreaderWM6Pro(ByVal version As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("ThreaderWM6Pro", New Object() {version}, callback, asyncState)
        End Function
        
        '<remarks/>
        Public Function EndThreaderWM6Pro(ByVal asyncResult As System.IAsyncResult) As String
            ' EndInvoke waits for the request started by BeginThreaderWM6Pro to finish and throws
            ' any fault it met.
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),String)
        End Function
        
        '<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/PPC6800Hacks", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function PPC6800Hacks(ByVal version As String) As String
            Dim results() As Object = Me.Invoke("PPC6800Hacks", New Object() {version})
            Return CType(results(0),String)
        End Function
        
        '<remarks/>
        Public Function BeginPPC6800Hacks(ByVal version As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' The callback runs when the reply arrives; asyncState comes back on the returned
            ' IAsyncResult.
            Return Me.BeginInvoke("PPC6800Hacks", New Object() {version}, callback, asyncState)
        End Function
        
        '<remarks/>
        Public Function EndPPC6800Hacks(ByVal asyncResult As System.IAsyncResult) As String
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),String)
        End Function
    End Class
End Namespace
