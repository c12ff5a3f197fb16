' SOAP client proxy that sends a byte array to a remote web service and returns the byte array it
' answers with. The call can be synchronous through ProcessPackage, or asynchronous through the
' Begin/End pair.
Option Strict Off
Option Explicit On


Imports System
Imports System.ComponentModel
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Diagnostics

<System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Web.Services.WebServiceBindingAttribute(Name:="WEBDataServerSoap", [Namespace]:="http://www.dranevio.com/")> _
Friend Class WEBDataServer
    Inherits System.Web.Services.Protocols.SoapHttpClientProtocol

    <System.Diagnostics.DebuggerStepThrough()> _
    Public Sub New()
        MyBase.New()
        ' Every instance targets this fixed endpoint unless Url is changed afterwards.
        Me.Url = "http://www.dranevio.com/WEBDataServer.asmx"
    End Sub

    <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.dranevio.com/ProcessPackage", RequestNamespace:="http://www.dranevio.com/", ResponseNamespace:="http://www.dranevio.com/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)> _
    Public Function ProcessPackage(ByVal pk() As Byte) As Byte()
        ' The wrapped response holds the return value as its first element.
        Dim results() As Object = Me.Invoke("ProcessPackage", New Object() {pk})
        Return CType(results(0), Byte())
    End Function

    Public Function BeginProcessPackage(ByVal pk() As Byte, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        Return Me.BeginInvoke("ProcessPackage", New Object() {pk}, callback, asyncState)
    End Function

    ''' <summary>
    ''' Takes the IAsyncResult returned by BeginProcessPackage. It finishes that call and unwraps
    ''' the result the same way ProcessPackage does.
    ''' </summary>
    Public Function EndProcessPackage(ByVal asyncResult As System.IAsyncResult) As Byte()
        Dim results() As Object = Me.EndInvoke(asyncResult)
        Return CType(results(0), Byte())
    End Function
End Class
