Imports System.Security.Cryptography
Imports System.Text
Imports System.Text.Encoding
Imports System.IO
Imports System.Convert
Imports System.Management

''' <summary>
'''  DES Encryptor and Decryptor
''' </summary>
Friend Class Encryption64
    ''' <summary>
    ''' Overwritten by each encrypt or decrypt call from the first eight characters of the given
    ''' key, so it holds whichever key was used last.
    ''' </summary>
    Private key() As Byte = {}
    ''' <summary>
    ''' The same fixed IV serves both directions, so text encrypted here decrypts only with this IV
    ''' and the matching key.
    ''' </summary>
    Private IV() As Byte = {5, 7, 25, 114, 40, 18, 25, 118}

    Public Function DecryptFromBase64String(ByVal stringToDecrypt As String, _
                            ByVal sEncryptionKey As String) As String

        Dim inputByteArray(stringToDecrypt.Length) As Byte
        ' DES needs an eight-byte key, so a key shorter than eight characters, or characters that
        ' encode to more than eight bytes, makes CreateDecryptor throw.
        key = System.Text.Encoding.UTF8.GetBytes(Left(sEncryptionKey, 8))
        Dim des As New DESCryptoServiceProvider
        inputByteArray = System.Convert.FromBase64String(stringToDecrypt)
        Dim ms As New System.IO.MemoryStream
        Dim cs As CryptoStream = New CryptoStream(ms, des.CreateDecryptor(key, IV), CryptoStreamMode.Write)
        cs.Write(inputByteArray, 0, inputByteArray.Length)
        cs.FlushFinalBlock()
        Dim encoding As Encoding = System.Text.UTF8Encoding.UTF8
        Return encoding.GetString(ms.ToArray())

    End Function
    Public Function EncryptToBase64String(ByVal stringToEncrypt As String, _
                           ByVal SEncryptionKey As String) As String
        ' With a fixed key and IV the same text and key always give the same Base64 string, which
        ' is what lets Config use an encrypted name as a lookup key.
        key = System.Text.Encoding.UTF8.GetBytes(Left(SEncryptionKey, 8))
        Dim des As New DESCryptoServiceProvider
        Dim inputByteArray() As Byte
        inputByteArray = System.Text.Encoding.UTF8.GetBytes(stringToEncrypt)
        Dim ms As New System.IO.MemoryStream
        Dim cs As CryptoStream = New CryptoStream(ms, des.CreateEncryptor(key, IV), CryptoStreamMode.Write)
        cs.Write(inputByteArray, 0, inputByteArray.Length)
        cs.FlushFinalBlock()

        Return System.Convert.ToBase64String(ms.ToArray())

    End Function
    ''' <summary>
    ''' Returns the ProcessorID of the first processor WMI reports, or Nothing if it reports none.
    ''' </summary>
    Function GetPID() As String
        Dim moSearcher As New ManagementObjectSearcher("Select ProcessorID from Win32_Processor")
        For Each moItem As ManagementObject In moSearcher.Get

            Return CStr(moItem.GetPropertyValue("ProcessorID"))
        Next
    End Function
    Function GetLicenseKeyByProcessorID(ByVal licenseKey As String) As String
        Return DecryptFromBase64String(licenseKey, GetPID)
    End Function
    Function MySecretCode() As String
        Return "SECRET_CODE_PLACEHOLDER"
    End Function
End Class
