' Provides a SOAP client for a remote registration service. Each operation has a blocking method
' and a Begin/End pair for calling it without blocking. Every method packs its arguments into an
' object array in declaration order and hands it to the inherited Invoke or BeginInvoke. These
' send a document/literal wrapped request to the address set in the constructor. The reply comes
' back as an object array: the return value is first, followed by the values of any ByRef
' parameters.
Imports System.ComponentModel
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace RegSW

    ''' <summary>
    ''' The binding name and namespace must agree with what the service declares.
    ''' DebuggerStepThrough makes the debugger step over these members, and DesignerCategory("code")
    ''' opens the class in code view.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.Web.Services.WebServiceBindingAttribute(Name:="EBRegSoap", [Namespace]:="http://tempuri.org/EBRegister/ebreg"), _
     System.ComponentModel.DesignerCategoryAttribute("code")> _
    Public Class EBReg
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol

        Public Sub New()
            MyBase.New
            ' The endpoint is fixed here, but Url can be reassigned on an instance before any call
            ' to target another server.
            Me.Url = "https://ws.smsgateway.example/ebregister/ebreg.asmx"
        End Sub

        ''' <summary>
        ''' Invoke finds this attribute by the method name passed to it, so the string
        ''' "TrialRegister" in the body must stay identical to this method's name.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/EBRegister/ebreg/TrialRegister", RequestNamespace:="http://tempuri.org/EBRegister/ebreg", ResponseNamespace:="http://tempuri.org/EBRegister/ebreg", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)> _
        Public Function TrialRegister(ByVal FirstName As String, ByVal LastName As String, ByVal Email As String, ByVal Mobile As String, ByVal Company As String) As Boolean
            ' Elements are serialized by position, so the array order must follow the operation's
            ' parameter order; a transport failure or SOAP fault comes out of Invoke as an
            ' exception, not as a False result.
            Dim results() As Object = Me.Invoke("TrialRegister", New Object() {FirstName, LastName, Email, Mobile, Company})
            Return CType(results(0), Boolean)
        End Function

        ''' <summary>
        ''' Has no attribute of its own: BeginInvoke takes the operation's metadata from
        ''' TrialRegister by name, and asyncState is handed back through the returned IAsyncResult.
        ''' </summary>
        Public Function BeginTrialRegister(ByVal FirstName As String, ByVal LastName As String, ByVal Email As String, ByVal Mobile As String, ByVal Company As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("TrialRegister", New Object() {FirstName, LastName, Email, Mobile, Company}, callback, asyncState)
        End Function

        ''' <summary>
        ''' Needs the IAsyncResult from BeginTrialRegister on this same instance, blocks until the
        ''' reply arrives and rethrows any error from the call.
        ''' </summary>
        Public Function EndTrialRegister(ByVal asyncResult As System.IAsyncResult) As Boolean
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0), Boolean)
        End Function

        ''' <summary>
        ''' The string reply is returned as received; nothing here interprets it.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/EBRegister/ebreg/RSW", RequestNamespace:="http://tempuri.org/EBRegister/ebreg", ResponseNamespace:="http://tempuri.org/EBRegister/ebreg", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)> _
        Public Function RSW(ByVal FirstName As String, ByVal LastName As String, ByVal Email As String, ByVal Mobile As String, ByVal Company As String, ByVal PID As String, ByVal ReferBy As String, ByVal RegCode As String) As String
            Dim results() As Object = Me.Invoke("RSW", New Object() {FirstName, LastName, Email, Mobile, Company, PID, ReferBy, RegCode})
            Return CType(results(0), String)
        End Function

        Public Function BeginRSW(ByVal FirstName As String, ByVal LastName As String, ByVal Email As String, ByVal Mobile As String, ByVal Company As String, ByVal PID As String, ByVal ReferBy As String, ByVal RegCode As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("RSW", New Object() {FirstName, LastName, Email, Mobile, Company, PID, ReferBy, RegCode}, callback, asyncState)
        End Function

        Public Function EndRSW(ByVal asyncResult As System.IAsyncResult) As String
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0), String)
        End Function

        ''' <summary>
        ''' ModuleName, EncValue and SecName are ByRef: their incoming values are sent with the
        ''' request, then overwritten by the values the reply carries back.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/EBRegister/ebreg/RSW2", RequestNamespace:="http://tempuri.org/EBRegister/ebreg", ResponseNamespace:="http://tempuri.org/EBRegister/ebreg", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)> _
        Public Function RSW2(ByVal FirstName As String, ByVal LastName As String, ByVal Email As String, ByVal Mobile As String, ByVal Company As String, ByVal PID As String, ByVal ReferBy As String, ByVal RegCode As String, ByRef ModuleName As String, ByRef EncValue As String, ByRef SecName As String) As Boolean
            Dim results() As Object = Me.Invoke("RSW2", New Object() {FirstName, LastName, Email, Mobile, Company, PID, ReferBy, RegCode, ModuleName, EncValue, SecName})
            ' The reply holds the Boolean at index 0 and the three ByRef values at indices 1 to 3
            ' in declaration order, so reordering those parameters would scramble these
            ' assignments.
            ModuleName = CType(results(1), String)
            EncValue = CType(results(2), String)
            SecName = CType(results(3), String)
            Return CType(results(0), Boolean)
        End Function

        ''' <summary>
        ''' The three trailing values are ByVal here because they are only sent; the returned ones
        ''' arrive through EndRSW2.
        ''' </summary>
        Public Function BeginRSW2(ByVal FirstName As String, ByVal LastName As String, ByVal Email As String, ByVal Mobile As String, ByVal Company As String, ByVal PID As String, ByVal ReferBy As String, ByVal RegCode As String, ByVal ModuleName As String, ByVal EncValue As String, ByVal SecName As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("RSW2", New Object() {FirstName, LastName, Email, Mobile, Company, PID, ReferBy, RegCode, ModuleName, EncValue, SecName}, callback, asyncState)
        End Function

        ''' <summary>
        ''' Mirrors RSW2, copying reply indices 1 to 3 into the ByRef arguments before returning
        ''' index 0.
        ''' </summary>
        Public Function EndRSW2(ByVal asyncResult As System.IAsyncResult, ByRef ModuleName As String, ByRef EncValue As String, ByRef SecName As String) As Boolean
            Dim results() As Object = Me.EndInvoke(asyncResult)
            ModuleName = CType(results(1), String)
            EncValue = CType(results(2), String)
            SecName = CType(results(3), String)
            Return CType(results(0), Boolean)
        End Function
    End Class

End Namespace
