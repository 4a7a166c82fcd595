' Provides a SOAP client for a remote messaging service whose operations take a user name and
' password on every call. The rest of each call is either a recipient list with text or a dataset
' of messages. Each operation has a blocking method and a Begin/End pair, and all of them pass
' their arguments by position to the inherited Invoke or BeginInvoke. These post a
' document/literal wrapped request to the address set in the constructor. Replies arrive as an
' object array: index 0 is the result, and for the dataset operations index 1 is the dataset sent
' back, which replaces the caller's reference. The class keeps no fields of its own, only the
' settings it inherits.
Imports System.ComponentModel
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace Vgsm

    ''' <summary>
    ''' The per-method attributes below repeat this binding's namespace for request and response
    ''' elements, and all of them must agree with what the service declares.
    ''' </summary>
    <System.ComponentModel.DesignerCategoryAttribute("code"), _
     System.Web.Services.WebServiceBindingAttribute(Name:="vgsmSoap", [Namespace]:="http://ws.smsgateway.example/vGSM/vgsm"), _
     System.Diagnostics.DebuggerStepThroughAttribute()> _
    Public Class vgsm
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol

        Public Sub New()
            MyBase.New
            ' Url can be changed on an instance before calling; every request goes to whatever it
            ' holds at that moment.
            Me.Url = "https://ws.smsgateway.example/vgsm/vgsm.asmx"
        End Sub

        ''' <summary>
        ''' Username and UserPassword travel inside each request body as ordinary elements, not
        ''' through the inherited Credentials property. The QStatus reply is returned as
        ''' deserialized, without inspection.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://ws.smsgateway.example/vGSM/vgsm/SendEvt", RequestNamespace:="http://ws.smsgateway.example/vGSM/vgsm", ResponseNamespace:="http://ws.smsgateway.example/vGSM/vgsm", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)> _
        Public Function SendEvt(ByVal Username As String, ByVal UserPassword As String, ByVal Recipients() As String, ByVal SMStext As String, ByVal MaxSMSCount As Integer) As QStatus
            ' Invoke uses the name "SendEvt" to find the attribute above, and serializes the array
            ' by position, so element order must match the parameter list.
            Dim results() As Object = Me.Invoke("SendEvt", New Object() {Username, UserPassword, Recipients, SMStext, MaxSMSCount})
            Return CType(results(0), QStatus)
        End Function

        ''' <summary>
        ''' Begin methods carry no attribute. BeginInvoke takes the metadata from the blocking
        ''' method of the same name, so renaming one without the other breaks the asynchronous call.
        ''' </summary>
        Public Function BeginSendEvt(ByVal Username As String, ByVal UserPassword As String, ByVal Recipients() As String, ByVal SMStext As String, ByVal MaxSMSCount As Integer, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("SendEvt", New Object() {Username, UserPassword, Recipients, SMStext, MaxSMSCount}, callback, asyncState)
        End Function

        ''' <summary>
        ''' Needs the IAsyncResult from BeginSendEvt on this instance; any fault from the call is
        ''' rethrown here.
        ''' </summary>
        Public Function EndSendEvt(ByVal asyncResult As System.IAsyncResult) As QStatus
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0), QStatus)
        End Function

        ''' <summary>
        ''' dsSMS is ByRef: the caller's dataset is serialized into the request, and afterwards the
        ''' caller's variable is replaced by the dataset at reply index 1. Other references to the
        ''' object passed in are not changed by that assignment.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://ws.smsgateway.example/vGSM/vgsm/InsertSMS3", RequestNamespace:="http://ws.smsgateway.example/vGSM/vgsm", ResponseNamespace:="http://ws.smsgateway.example/vGSM/vgsm", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)> _
        Public Function InsertSMS3(ByVal Username As String, ByVal UserPassword As String, ByRef dsSMS As DataSet) As QStatus
            Dim results() As Object = Me.Invoke("InsertSMS3", New Object() {Username, UserPassword, dsSMS})
            ' If reply index 1 is Nothing, CType yields Nothing and the caller's variable becomes
            ' Nothing as well.
            dsSMS = CType(results(1), DataSet)
            Return CType(results(0), QStatus)
        End Function

        ''' <summary>
        ''' Takes dsSMS ByVal because it only sends it; the returned dataset comes back through
        ''' EndInsertSMS3.
        ''' </summary>
        Public Function BeginInsertSMS3(ByVal Username As String, ByVal UserPassword As String, ByVal dsSMS As DataSet, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("InsertSMS3", New Object() {Username, UserPassword, dsSMS}, callback, asyncState)
        End Function

        ''' <summary>
        ''' Writes reply index 1 into dsSMS before returning the status at index 0, matching
        ''' InsertSMS3.
        ''' </summary>
        Public Function EndInsertSMS3(ByVal asyncResult As System.IAsyncResult, ByRef dsSMS As DataSet) As QStatus
            Dim results() As Object = Me.EndInvoke(asyncResult)
            dsSMS = CType(results(1), DataSet)
            Return CType(results(0), QStatus)
        End Function

        ''' <summary>
        ''' Same exchange as InsertSMS3 with senderID added as the fourth element. The dataset still
        ''' comes back at index 1, because only ByRef parameters are returned in the reply and
        ''' senderID is ByVal.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://ws.smsgateway.example/vGSM/vgsm/InsertSMS2", RequestNamespace:="http://ws.smsgateway.example/vGSM/vgsm", ResponseNamespace:="http://ws.smsgateway.example/vGSM/vgsm", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)> _
        Public Function InsertSMS2(ByVal Username As String, ByVal UserPassword As String, ByRef dsSMS As DataSet, ByVal senderID As SendIDType) As QStatus
            Dim results() As Object = Me.Invoke("InsertSMS2", New Object() {Username, UserPassword, dsSMS, senderID})
            dsSMS = CType(results(1), DataSet)
            Return CType(results(0), QStatus)
        End Function

        Public Function BeginInsertSMS2(ByVal Username As String, ByVal UserPassword As String, ByVal dsSMS As DataSet, ByVal senderID As SendIDType, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("InsertSMS2", New Object() {Username, UserPassword, dsSMS, senderID}, callback, asyncState)
        End Function

        ''' <summary>
        ''' senderID is absent here since it is never returned; only the dataset and status are read
        ''' back.
        ''' </summary>
        Public Function EndInsertSMS2(ByVal asyncResult As System.IAsyncResult, ByRef dsSMS As DataSet) As QStatus
            Dim results() As Object = Me.EndInvoke(asyncResult)
            dsSMS = CType(results(1), DataSet)
            Return CType(results(0), QStatus)
        End Function

        ''' <summary>
        ''' Takes recipients and text directly instead of a dataset, plus senderID. With no ByRef
        ''' parameters, only the status at index 0 is read from the reply.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://ws.smsgateway.example/vGSM/vgsm/InsertSMSNow2", RequestNamespace:="http://ws.smsgateway.example/vGSM/vgsm", ResponseNamespace:="http://ws.smsgateway.example/vGSM/vgsm", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)> _
        Public Function InsertSMSNow2(ByVal Username As String, ByVal UserPassword As String, ByVal Recipients() As String, ByVal SMStext As String, ByVal MaxSMSCount As Integer, ByVal senderID As SendIDType) As QStatus
            Dim results() As Object = Me.Invoke("InsertSMSNow2", New Object() {Username, UserPassword, Recipients, SMStext, MaxSMSCount, senderID})
            Return CType(results(0), QStatus)
        End Function

        Public Function BeginInsertSMSNow2(ByVal Username As String, ByVal UserPassword As String, ByVal Recipients() As String, ByVal SMStext As String, ByVal MaxSMSCount As Integer, ByVal senderID As SendIDType, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("InsertSMSNow2", New Object() {Username, UserPassword, Recipients, SMStext, MaxSMSCount, senderID}, callback, asyncState)
        End Function

        Public Function EndInsertSMSNow2(ByVal asyncResult As System.IAsyncResult) As QStatus
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0), QStatus)
        End Function

        ''' <summary>
        ''' Same shape and same ByRef replacement of dsSMS as InsertSMS3; the two differ on the
        ''' client side only in the operation name sent.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://ws.smsgateway.example/vGSM/vgsm/InsertSMS", RequestNamespace:="http://ws.smsgateway.example/vGSM/vgsm", ResponseNamespace:="http://ws.smsgateway.example/vGSM/vgsm", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)> _
        Public Function InsertSMS(ByVal Username As String, ByVal UserPassword As String, ByRef dsSMS As DataSet) As QStatus
            Dim results() As Object = Me.Invoke("InsertSMS", New Object() {Username, UserPassword, dsSMS})
            dsSMS = CType(results(1), DataSet)
            Return CType(results(0), QStatus)
        End Function

        Public Function BeginInsertSMS(ByVal Username As String, ByVal UserPassword As String, ByVal dsSMS As DataSet, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("InsertSMS", New Object() {Username, UserPassword, dsSMS}, callback, asyncState)
        End Function

        Public Function EndInsertSMS(ByVal asyncResult As System.IAsyncResult, ByRef dsSMS As DataSet) As QStatus
            Dim results() As Object = Me.EndInvoke(asyncResult)
            dsSMS = CType(results(1), DataSet)
            Return CType(results(0), QStatus)
        End Function

        ''' <summary>
        ''' Same argument list as SendEvt but bound to a separate operation name, so any difference
        ''' between them lies in the service.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://ws.smsgateway.example/vGSM/vgsm/InsertSMSNow", RequestNamespace:="http://ws.smsgateway.example/vGSM/vgsm", ResponseNamespace:="http://ws.smsgateway.example/vGSM/vgsm", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)> _
        Public Function InsertSMSNow(ByVal Username As String, ByVal UserPassword As String, ByVal Recipients() As String, ByVal SMStext As String, ByVal MaxSMSCount As Integer) As QStatus
            Dim results() As Object = Me.Invoke("InsertSMSNow", New Object() {Username, UserPassword, Recipients, SMStext, MaxSMSCount})
            Return CType(results(0), QStatus)
        End Function

        Public Function BeginInsertSMSNow(ByVal Username As String, ByVal UserPassword As String, ByVal Recipients() As String, ByVal SMStext As String, ByVal MaxSMSCount As Integer, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("InsertSMSNow", New Object() {Username, UserPassword, Recipients, SMStext, MaxSMSCount}, callback, asyncState)
        End Function

        Public Function EndInsertSMSNow(ByVal asyncResult As System.IAsyncResult) As QStatus
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0), QStatus)
        End Function

        ''' <summary>
        ''' Sends only the credentials and returns reply index 0 as an Integer. CType turns a
        ''' Nothing element into 0, and an element that cannot be converted raises an exception.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://ws.smsgateway.example/vGSM/vgsm/GetCreditBalance", RequestNamespace:="http://ws.smsgateway.example/vGSM/vgsm", ResponseNamespace:="http://ws.smsgateway.example/vGSM/vgsm", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)> _
        Public Function GetCreditBalance(ByVal Username As String, ByVal UserPassword As String) As Integer
            Dim results() As Object = Me.Invoke("GetCreditBalance", New Object() {Username, UserPassword})
            Return CType(results(0), Integer)
        End Function

        ''' <summary>
        ''' Starts the same query without blocking; pass the returned IAsyncResult to
        ''' EndGetCreditBalance to obtain the number.
        ''' </summary>
        Public Function BeginGetCreditBalance(ByVal Username As String, ByVal UserPassword As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("GetCreditBalance", New Object() {Username, UserPassword}, callback, asyncState)
        End Function

        ''' <summary>
        ''' Blocks until the reply arrives and applies the same Integer conversion to index 0 as
        ''' GetCreditBalance.
        ''' </summary>
        Public Function EndGetCreditBalance(ByVal asyncResult As System.IAsyncResult) As Integer
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0), Integer)
        End Function
    End Class

End Namespace
