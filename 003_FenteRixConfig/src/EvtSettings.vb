' Plain holder of public fields with no logic; callers set and read proxy, credential, delivery,
' recipient and message-part settings directly.
Imports System.Data.SqlClient

Public Class EvtSettings

    ''' <summary>
    ''' Members start at 1, so an unset SendVia is 0, matching neither.
    ''' </summary>
    Enum DeliveryOption
        RapidSMS = 1
        EES = 2
    End Enum

    Public vGSM_Username As String
    Public vGSM_Password As String
    Public Proxy_Required As Boolean
    Public Proxy_Server As String
    Public Proxy_Port As Long
    Public Proxy_Username As String
    Public Proxy_Password As String
    Public SendVia As DeliveryOption
    Public EES_Connectionstring As String
    Public EES_SMTP As String
    Public Recipient_Mobile As String
    Public Recipient_Email As String
    ''' <summary>
    ''' All SendMsg flags start False, so no part is chosen until set.
    ''' </summary>
    Public SendMsg_Type As Boolean = False
    Public SendMsg_Date As Boolean = False
    Public SendMsg_Time As Boolean = False
    Public SendMsg_Source As Boolean = False
    Public SendMsg_Category As Boolean = False
    Public SendMsg_EventID As Boolean = False
    Public SendMsg_User As Boolean = False
    Public SendMsg_Computer As Boolean = False
    Public SendMsg_Description As Boolean = False
    Public SMSMax As Integer

    ''' <summary>
    ''' Starts empty, unlike the other strings, which start as Nothing.
    ''' </summary>
    Public licenseKey As String = String.Empty

End Class
