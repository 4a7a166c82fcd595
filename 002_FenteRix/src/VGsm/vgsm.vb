Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Data
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace VGsm
    
    ''' <summary>
    ''' SOAP client for the SMS gateway. Every operation has a blocking method plus a Begin/End pair
    ''' that runs the same call asynchronously.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="vgsmSoap", [Namespace]:="http://ws.sms-gateway.example/vGSM/vgsm")>  _
    Public Class vgsm
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        ''' <summary>
        ''' The default endpoint is fixed here. Assigning Url after construction sends calls
        ''' elsewhere.
        ''' </summary>
        Public Sub New()
            MyBase.New
            ' MyBase.New runs first, as Visual Basic requires, so the base protocol defaults are
            ' in place before Url replaces the endpoint. Url belongs to the instance, so each new
            ' client starts at this address and changing it on one client leaves the others alone.
            Me.Url = "https://ws.sms-gateway.example/vgsm/vgsm.asmx"
        End Sub
        
        ''' <summary>
        ''' The action URI and namespaces must match the service description exactly, or the server
        ''' cannot dispatch the call. Because of the document/literal wrapped style, parameter names
        ''' become XML element names, so renaming a parameter changes the message on the wire.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://ws.sms-gateway.example/vGSM/vgsm/SendEvt", RequestNamespace:="http://ws.sms-gateway.example/vGSM/vgsm", ResponseNamespace:="http://ws.sms-gateway.example/vGSM/vgsm", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function SendEvt(ByVal Username As String, ByVal UserPassword As String, ByVal Recipients() As String, ByVal SMStext As String, ByVal MaxSMSCount As Integer, ByVal EmailAddress As String, ByVal EmailBody As String) As QStatus
            ' The object array must list the arguments in parameter order. Invoke returns the
            ' return value first.
            Dim results() As Object = Me.Invoke("SendEvt", New Object() {Username, UserPassword, Recipients, SMStext, MaxSMSCount, EmailAddress, EmailBody})
            ' Index 0 holds the deserialized return value. With no ByRef parameters, this is the
            ' only element the array carries.
            Return CType(results(0),QStatus)
        End Function
        
        ''' <summary>
        ''' This call does not block. EndSendEvt collects the result and rethrows any failure from
        ''' the call.
        ''' </summary>
        Public Function BeginSendEvt(ByVal Username As String, ByVal UserPassword As String, ByVal Recipients() As String, ByVal SMStext As String, ByVal MaxSMSCount As Integer, ByVal EmailAddress As String, ByVal EmailBody As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' The base class finds the SOAP attribute of SendEvt through this method name string.
            ' The Begin/End pair carries no attribute of its own, so the string must stay equal to
            ' the name of the synchronous method. The argument array keeps the same order as in
            ' SendEvt.
            Return Me.BeginInvoke("SendEvt", New Object() {Username, UserPassword, Recipients, SMStext, MaxSMSCount, EmailAddress, EmailBody}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Expects the IAsyncResult that BeginSendEvt returned. The results array has the same
        ''' layout as in the blocking call, so the status is at index 0.
        ''' </summary>
        Public Function EndSendEvt(ByVal asyncResult As System.IAsyncResult) As QStatus
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),QStatus)
        End Function
        
        ''' <summary>
        ''' On the client side InsertSMS3 matches InsertSMS argument for argument. Only the action
        ''' URI and the wrapper element name it sends differ.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://ws.sms-gateway.example/vGSM/vgsm/InsertSMS3", RequestNamespace:="http://ws.sms-gateway.example/vGSM/vgsm", ResponseNamespace:="http://ws.sms-gateway.example/vGSM/vgsm", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function InsertSMS3(ByVal Username As String, ByVal UserPassword As String, ByRef dsSMS As DataSet) As QStatus
            ' dsSMS is sent as the caller passed it. The server's copy comes back in the response,
            ' and the caller's variable is then pointed at that returned set.
            Dim results() As Object = Me.Invoke("InsertSMS3", New Object() {Username, UserPassword, dsSMS})
            ' Any ByRef values follow the return value, so the returned data set is at index 1.
            dsSMS = CType(results(1),DataSet)
            Return CType(results(0),QStatus)
        End Function
        
        ''' <summary>
        ''' Here dsSMS is passed by value. The updated set is returned only through the ByRef
        ''' argument of EndInsertSMS3.
        ''' </summary>
        Public Function BeginInsertSMS3(ByVal Username As String, ByVal UserPassword As String, ByVal dsSMS As DataSet, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' This method has no ByRef argument, so the caller's variable stays as it is until
            ' EndInsertSMS3 assigns the returned set to it.
            Return Me.BeginInvoke("InsertSMS3", New Object() {Username, UserPassword, dsSMS}, callback, asyncState)
        End Function
        
        Public Function EndInsertSMS3(ByVal asyncResult As System.IAsyncResult, ByRef dsSMS As DataSet) As QStatus
            Dim results() As Object = Me.EndInvoke(asyncResult)
            ' The layout matches the blocking call: the status is at 0 and the returned data set
            ' at 1.
            dsSMS = CType(results(1),DataSet)
            Return CType(results(0),QStatus)
        End Function
        
        ''' <summary>
        ''' InsertSMS2 is the data set call with an added sender identifier of type SendIDType,
        ''' which is serialized as an extra element after dsSMS.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://ws.sms-gateway.example/vGSM/vgsm/InsertSMS2", RequestNamespace:="http://ws.sms-gateway.example/vGSM/vgsm", ResponseNamespace:="http://ws.sms-gateway.example/vGSM/vgsm", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function InsertSMS2(ByVal Username As String, ByVal UserPassword As String, ByRef dsSMS As DataSet, ByVal senderID As SendIDType) As QStatus
            ' senderID comes after dsSMS. Changing this order changes the request.
            Dim results() As Object = Me.Invoke("InsertSMS2", New Object() {Username, UserPassword, dsSMS, senderID})
            ' senderID is ByVal, so the response does not echo it. For the four arguments
            ' {Username, UserPassword, dsSMS, senderID}, results holds two items: the status at 0
            ' and dsSMS at 1.
            dsSMS = CType(results(1),DataSet)
            Return CType(results(0),QStatus)
        End Function
        
        Public Function BeginInsertSMS2(ByVal Username As String, ByVal UserPassword As String, ByVal dsSMS As DataSet, ByVal senderID As SendIDType, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' senderID stays last, as in InsertSMS2, and the string "InsertSMS2" is what locates
            ' that method's SOAP attribute.
            Return Me.BeginInvoke("InsertSMS2", New Object() {Username, UserPassword, dsSMS, senderID}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Only the data set returns through ByRef. senderID is not part of the response, so
        ''' EndInsertSMS2 has no parameter for it.
        ''' </summary>
        Public Function EndInsertSMS2(ByVal asyncResult As System.IAsyncResult, ByRef dsSMS As DataSet) As QStatus
            Dim results() As Object = Me.EndInvoke(asyncResult)
            dsSMS = CType(results(1),DataSet)
            Return CType(results(0),QStatus)
        End Function
        
        ''' <summary>
        ''' This call passes the recipients and the text directly instead of a data set, and adds
        ''' the sender identifier.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://ws.sms-gateway.example/vGSM/vgsm/InsertSMSNow2", RequestNamespace:="http://ws.sms-gateway.example/vGSM/vgsm", ResponseNamespace:="http://ws.sms-gateway.example/vGSM/vgsm", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function InsertSMSNow2(ByVal Username As String, ByVal UserPassword As String, ByVal Recipients() As String, ByVal SMStext As String, ByVal MaxSMSCount As Integer, ByVal senderID As SendIDType) As QStatus
            ' Same arguments as InsertSMSNow, with senderID appended last.
            Dim results() As Object = Me.Invoke("InsertSMSNow2", New Object() {Username, UserPassword, Recipients, SMStext, MaxSMSCount, senderID})
            ' The response carries only the status. The recipients array and the text are not sent
            ' back.
            Return CType(results(0),QStatus)
        End Function
        
        Public Function BeginInsertSMSNow2(ByVal Username As String, ByVal UserPassword As String, ByVal Recipients() As String, ByVal SMStext As String, ByVal MaxSMSCount As Integer, ByVal senderID As SendIDType, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' The order of the argument array must match InsertSMSNow2 exactly, because the
            ' elements are serialized by position against that method's parameters.
            Return Me.BeginInvoke("InsertSMSNow2", New Object() {Username, UserPassword, Recipients, SMStext, MaxSMSCount, senderID}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' The IAsyncResult must come from BeginInsertSMSNow2. The status is read from index 0, as
        ''' in the blocking call.
        ''' </summary>
        Public Function EndInsertSMSNow2(ByVal asyncResult As System.IAsyncResult) As QStatus
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),QStatus)
        End Function
        
        ''' <summary>
        ''' This is the basic data set variant. InsertSMS2 and InsertSMS3 share its first three
        ''' arguments in the same order.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://ws.sms-gateway.example/vGSM/vgsm/InsertSMS", RequestNamespace:="http://ws.sms-gateway.example/vGSM/vgsm", ResponseNamespace:="http://ws.sms-gateway.example/vGSM/vgsm", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function InsertSMS(ByVal Username As String, ByVal UserPassword As String, ByRef dsSMS As DataSet) As QStatus
            Dim results() As Object = Me.Invoke("InsertSMS", New Object() {Username, UserPassword, dsSMS})
            ' results(1) is the returned dsSMS, because the only ByRef parameter follows the
            ' return value at index 0.
            dsSMS = CType(results(1),DataSet)
            Return CType(results(0),QStatus)
        End Function
        
        Public Function BeginInsertSMS(ByVal Username As String, ByVal UserPassword As String, ByVal dsSMS As DataSet, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' As with the other Begin methods, the string "InsertSMS" ties this call to the
            ' attributed blocking method of the same name.
            Return Me.BeginInvoke("InsertSMS", New Object() {Username, UserPassword, dsSMS}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' The ByRef argument is the only way an asynchronous caller receives the data set the
        ''' server returns.
        ''' </summary>
        Public Function EndInsertSMS(ByVal asyncResult As System.IAsyncResult, ByRef dsSMS As DataSet) As QStatus
            Dim results() As Object = Me.EndInvoke(asyncResult)
            ' The array has the same two-element layout as the blocking call, so the returned set
            ' is at index 1.
            dsSMS = CType(results(1),DataSet)
            Return CType(results(0),QStatus)
        End Function
        
        ''' <summary>
        ''' This is the direct-recipient call without a sender identifier. InsertSMSNow2 sends the
        ''' same elements plus senderID.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://ws.sms-gateway.example/vGSM/vgsm/InsertSMSNow", RequestNamespace:="http://ws.sms-gateway.example/vGSM/vgsm", ResponseNamespace:="http://ws.sms-gateway.example/vGSM/vgsm", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function InsertSMSNow(ByVal Username As String, ByVal UserPassword As String, ByVal Recipients() As String, ByVal SMStext As String, ByVal MaxSMSCount As Integer) As QStatus
            ' There is no ByRef argument, so only the status comes back.
            Dim results() As Object = Me.Invoke("InsertSMSNow", New Object() {Username, UserPassword, Recipients, SMStext, MaxSMSCount})
            Return CType(results(0),QStatus)
        End Function
        
        Public Function BeginInsertSMSNow(ByVal Username As String, ByVal UserPassword As String, ByVal Recipients() As String, ByVal SMStext As String, ByVal MaxSMSCount As Integer, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' callback runs when the call completes, and asyncState comes back to the caller
            ' through the AsyncState property of the returned IAsyncResult.
            Return Me.BeginInvoke("InsertSMSNow", New Object() {Username, UserPassword, Recipients, SMStext, MaxSMSCount}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' The results array holds only the status at index 0, matching InsertSMSNow.
        ''' </summary>
        Public Function EndInsertSMSNow(ByVal asyncResult As System.IAsyncResult) As QStatus
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),QStatus)
        End Function
        
        ''' <summary>
        ''' Only the credentials are sent. The response body is a single integer element.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://ws.sms-gateway.example/vGSM/vgsm/GetCreditBalance", RequestNamespace:="http://ws.sms-gateway.example/vGSM/vgsm", ResponseNamespace:="http://ws.sms-gateway.example/vGSM/vgsm", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetCreditBalance(ByVal Username As String, ByVal UserPassword As String) As Integer
            ' This call returns a plain Integer instead of a QStatus.
            Dim results() As Object = Me.Invoke("GetCreditBalance", New Object() {Username, UserPassword})
            ' CType unboxes the Integer at index 0. There is no status object, so a failure
            ' reaches the caller only as an exception thrown by Invoke.
            Return CType(results(0),Integer)
        End Function
        
        Public Function BeginGetCreditBalance(ByVal Username As String, ByVal UserPassword As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' The two-element argument array must keep Username before UserPassword, matching the
            ' parameters of GetCreditBalance.
            Return Me.BeginInvoke("GetCreditBalance", New Object() {Username, UserPassword}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' EndInvoke rethrows any failure from the call, and otherwise the balance is unboxed from
        ''' index 0, as in the blocking call.
        ''' </summary>
        Public Function EndGetCreditBalance(ByVal asyncResult As System.IAsyncResult) As Integer
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Integer)
        End Function
    End Class
End Namespace
