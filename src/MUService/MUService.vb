Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace MUService
    
    ''' <summary>
    ''' Client proxy for a SOAP web service, built on SoapHttpClientProtocol, which does the HTTP
    ''' and XML work. Each remote operation has a blocking method and a Begin/End pair. The
    ''' IAsyncResult returned by a Begin method is passed to the matching End method to collect the
    ''' results.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThrough(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="MUServiceSoap", [Namespace]:="http://calnenex.com/MU/MUService")>  _
    Public Class MUService
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        Public Sub New()
            MyBase.New
            ' Default endpoint used by every call from this instance; callers can assign Url after
            ' construction to reach a different server.
            Me.Url = "http://localhost/MU/MU.asmx"
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://calnenex.com/MU/MUService/TestWebService", RequestNamespace:="http://calnenex.com/MU/MUService", ResponseNamespace:="http://calnenex.com/MU/MUService", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function TestWebService() As Boolean
            ' The operation takes no parameters, so an empty argument array is sent. Invoke
            ' returns the reply values with the method's return value at index 0.
            Dim results() As Object = Me.Invoke("TestWebService", New Object(-1) {})
            ' Index 0 carries the Boolean the server returned for the call.
            Return CType(results(0),Boolean)
        End Function
        
        Public Function BeginTestWebService(ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("TestWebService", New Object(-1) {}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Only accepts an IAsyncResult from BeginTestWebService; it blocks until the reply arrives
        ''' if the call has not finished.
        ''' </summary>
        Public Function EndTestWebService(ByVal asyncResult As System.IAsyncResult) As Boolean
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Boolean)
        End Function
        
        ''' <summary>
        ''' ByRef parameters are sent to the server with their current values and are also read back
        ''' from the reply.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://calnenex.com/MU/MUService/GetUpdateList", RequestNamespace:="http://calnenex.com/MU/MUService", ResponseNamespace:="http://calnenex.com/MU/MUService", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetUpdateList(ByVal sDeviceId As String, ByVal sAppName As String, ByVal iVersion As Integer, ByRef sFileNames() As String, ByRef sClientLocations() As String, ByRef iVersions() As Integer, ByRef iRegister() As Integer, ByRef iNumRows As Integer, ByRef sError As String) As Integer
            ' The order of this argument array must match the parameter order in the signature. In
            ' the results, index 0 is the return value and indexes 1 to 6 are the ByRef values in
            ' declaration order: sFileNames is 1 and sError is 6.
            Dim results() As Object = Me.Invoke("GetUpdateList", New Object() {sDeviceId, sAppName, iVersion, sFileNames, sClientLocations, iVersions, iRegister, iNumRows, sError})
            sFileNames = CType(results(1),String())
            sClientLocations = CType(results(2),String())
            iVersions = CType(results(3),Integer())
            iRegister = CType(results(4),Integer())
            ' The row count comes back as its own value and is not checked here against the
            ' lengths of the four arrays.
            iNumRows = CType(results(5),Integer)
            sError = CType(results(6),String)
            ' The Integer status is only passed on; its meaning is decided by the server.
            Return CType(results(0),Integer)
        End Function
        
        ''' <summary>
        ''' Parameters are ByVal because nothing is written back until EndGetUpdateList. The output
        ''' arrays are still sent in the request, as in the blocking call.
        ''' </summary>
        Public Function BeginGetUpdateList(ByVal sDeviceId As String, ByVal sAppName As String, ByVal iVersion As Integer, ByVal sFileNames() As String, ByVal sClientLocations() As String, ByVal iVersions() As Integer, ByVal iRegister() As Integer, ByVal iNumRows As Integer, ByVal sError As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("GetUpdateList", New Object() {sDeviceId, sAppName, iVersion, sFileNames, sClientLocations, iVersions, iRegister, iNumRows, sError}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Unpacks the same result indexes as GetUpdateList, so the two must be changed together if
        ''' the operation's parameters change.
        ''' </summary>
        Public Function EndGetUpdateList(ByVal asyncResult As System.IAsyncResult, ByRef sFileNames() As String, ByRef sClientLocations() As String, ByRef iVersions() As Integer, ByRef iRegister() As Integer, ByRef iNumRows As Integer, ByRef sError As String) As Integer
            Dim results() As Object = Me.EndInvoke(asyncResult)
            sFileNames = CType(results(1),String())
            sClientLocations = CType(results(2),String())
            iVersions = CType(results(3),Integer())
            iRegister = CType(results(4),Integer())
            iNumRows = CType(results(5),Integer)
            sError = CType(results(6),String)
            Return CType(results(0),Integer)
        End Function
        
        ''' <summary>
        ''' The base64Binary element attribute makes the byte array travel as base64 text in the
        ''' XML, in both directions.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://calnenex.com/MU/MUService/GetUpdateFile", RequestNamespace:="http://calnenex.com/MU/MUService", ResponseNamespace:="http://calnenex.com/MU/MUService", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetUpdateFile(ByVal sDeviceId As String, ByVal sAppName As String, ByVal sFileName As String, <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByRef oFileContents() As Byte, ByRef sError As String) As Integer
            Dim results() As Object = Me.Invoke("GetUpdateFile", New Object() {sDeviceId, sAppName, sFileName, oFileContents, sError})
            ' Index 1 is the file bytes and index 2 is the error text, matching the order of the
            ' ByRef parameters.
            oFileContents = CType(results(1),Byte())
            sError = CType(results(2),String)
            Return CType(results(0),Integer)
        End Function
        
        Public Function BeginGetUpdateFile(ByVal sDeviceId As String, ByVal sAppName As String, ByVal sFileName As String, ByVal oFileContents() As Byte, ByVal sError As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("GetUpdateFile", New Object() {sDeviceId, sAppName, sFileName, oFileContents, sError}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Uses the same index layout as GetUpdateFile. It must receive the IAsyncResult from
        ''' BeginGetUpdateFile.
        ''' </summary>
        Public Function EndGetUpdateFile(ByVal asyncResult As System.IAsyncResult, ByRef oFileContents() As Byte, ByRef sError As String) As Integer
            Dim results() As Object = Me.EndInvoke(asyncResult)
            oFileContents = CType(results(1),Byte())
            sError = CType(results(2),String)
            Return CType(results(0),Integer)
        End Function
    End Class
End Namespace
