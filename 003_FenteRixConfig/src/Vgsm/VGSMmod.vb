' Two enums whose XML attribute fixes the namespace they use in XML serialization.
Namespace Vgsm
    <System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://ws.inspire-tech.com/vGSM/vgsm")>
    Public Enum QStatus
        ''' <summary>
        ''' Zero is the default, so an unset QStatus reads as AllQueue.
        ''' </summary>
        AllQueue = 0
        InsufficientCredit = 1
        NonAuthorise = 2
        OtherErrors = 3
    End Enum

    <System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://ws.inspire-tech.com/vGSM/vgsm")>
    Public Enum SendIDType
        SenderName = 0
        SenderMobile = 1
    End Enum

End Namespace
