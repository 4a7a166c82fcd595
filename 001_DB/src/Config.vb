Imports System.Data.SqlClient

''' <summary>
''' Reads and writes rows of the tblConfig table, keyed by ModuleName and SectionName, through one
''' connection opened in the constructor and held open until Dispose is called. The class does not
''' implement IDisposable, so callers must call Dispose themselves.
''' </summary>
Public Class Config
    Private cnSQL As SqlConnection
    ''' <summary>
    ''' Opening here means a bad connection string or an unreachable server throws from New, while
    ''' every later method catches its own errors and returns a fallback.
    ''' </summary>
    Sub New(ByVal cs As String)
        cnSQL = New SqlConnection(cs)
        cnSQL.Open()
    End Sub
    Public Sub Dispose()
        cnSQL.Dispose()
    End Sub

    ''' <summary>
    ''' ExecuteScalar gives Nothing when no row matches and the first row's value when several
    ''' match; the no-row case and any exception, such as a failed conversion, both return
    ''' defaultvalue.
    ''' </summary>
    Public Function GetValue(ByVal modulename As String, ByVal sectionname As String, ByVal defaultvalue As String) As String
        Dim sSQL As String = "SELECT ConfigValue FROM tblConfig WHERE ModuleName=@ModuleName AND SectionName=@SectionName"
        Dim cmd As New SqlCommand(sSQL, cnSQL)
        Try
            cmd.Parameters.Add(New SqlParameter("@ModuleName", modulename))
            cmd.Parameters.Add(New SqlParameter("@SectionName", sectionname))
            Dim sVal As String = CStr(cmd.ExecuteScalar)
            If sVal Is Nothing Then
                Return defaultvalue
            Else
                Return sVal
            End If
        Catch ex As Exception
            Return defaultvalue
        Finally
            cmd.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Unlike the overload above, a missing row and a failed query both return Nothing, so callers
    ''' cannot tell them apart.
    ''' </summary>
    Public Function GetValue(ByVal modulename As String, ByVal sectionname As String) As String
        Dim sSQL As String = "SELECT ConfigValue FROM tblConfig WHERE ModuleName=@ModuleName AND SectionName=@SectionName"
        Dim cmd As New SqlCommand(sSQL, cnSQL)
        Try
            cmd.Parameters.Add(New SqlParameter("@ModuleName", modulename))
            cmd.Parameters.Add(New SqlParameter("@SectionName", sectionname))
            Return CStr(cmd.ExecuteScalar)
        Catch ex As Exception
            Return Nothing
        Finally
            cmd.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Returns Nothing when the EES CountryCode row is missing or the query fails.
    ''' </summary>
    ReadOnly Property CountryCode() As String
        Get
            Return GetValue("EES", "CountryCode")
        End Get
    End Property
    'To check how many devices they are using
    ReadOnly Property EESDevices() As Integer
        Get
            ' The license row is keyed to this machine's processor ID: its section name is
            ' "ProductKey" encrypted under that ID, and its value decrypts under the same ID to
            ' text like "EES25", which gives 25 once "EES" is removed. Any failure, including no
            ' matching row, gives 0.
            Dim _EnCryptor As New DB.Encryption64
            Try
                Return _
                    CInt(_EnCryptor.DecryptFromBase64String(GetValue("EES", _
                                                            _EnCryptor.EncryptToBase64String("ProductKey", _
                                                                                                _EnCryptor.GetPID)), _EnCryptor.GetPID).Replace("EES", ""))
            Catch ex As Exception
                Return 0
            Finally
                _EnCryptor = Nothing
            End Try
        End Get
    End Property
    ''' <summary>
    ''' Same scheme as EESDevices for any module: the row sits under modulename, and every
    ''' occurrence of modulename is stripped from the decrypted value before conversion, so
    ''' "Payroll12" for module "Payroll" gives 12.
    ''' </summary>
    Function GetLicenseCount(ByVal modulename As String) As Integer

        Dim _EnCryptor As New DB.Encryption64
        Try
            Return _
                CInt(_EnCryptor.DecryptFromBase64String(GetValue(modulename, _
                                                        _EnCryptor.EncryptToBase64String("ProductKey", _
                                                                                            _EnCryptor.GetPID)), _EnCryptor.GetPID).Replace(modulename, ""))
        Catch ex As Exception
            Return 0
        Finally
            _EnCryptor = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Rows added this way get CanEdit "Y", so the ID-based UpdateValue can change them later.
    ''' </summary>
    Public Function NewValue(ByVal modulename As String, ByVal sectionname As String, ByVal configvalue As String, ByVal description As String) As Boolean
        Return NewValue(modulename, sectionname, configvalue, "Y", description)
    End Function
    ''' <summary>
    ''' Nothing here checks for an existing ModuleName and SectionName pair; any database error
    ''' returns False instead of throwing.
    ''' </summary>
    Public Function NewValue(ByVal modulename As String, ByVal sectionname As String, ByVal configvalue As String, ByVal canedit As String, ByVal description As String) As Boolean
        Dim sSQL As String = "INSERT INTO tblConfig (ModuleName,SectionName,ConfigValue,CanEdit,Description) " & _
                "VALUES (@ModuleName,@SectionName,@ConfigValue,@CanEdit,@Description) "
        Dim cmd As New SqlCommand(sSQL, cnSQL)
        cmd.Parameters.Add(New SqlParameter("@ModuleName", modulename))
        cmd.Parameters.Add(New SqlParameter("@SectionName", sectionname))
        cmd.Parameters.Add(New SqlParameter("@ConfigValue", configvalue))
        cmd.Parameters.Add(New SqlParameter("@CanEdit", canedit))
        cmd.Parameters.Add(New SqlParameter("@Description", description))
        Try
            cmd.ExecuteNonQuery()
            Return True
        Catch ex As Exception
            Return False
        Finally
            cmd.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Only rows with CanEdit 'Y' are changed, so a locked row is left as it is.
    ''' </summary>
    Public Function UpdateValue(ByVal ConfigID As Int64, ByVal modulename As String, ByVal sectionname As String, ByVal configvalue As String, ByVal description As String) As Boolean
        Dim sSQL As String = "UPDATE tblConfig SET ModuleName=@ModuleName,ConfigValue=@ConfigValue,Description=@Description,SectionName=@SectionName WHERE CanEdit='Y' AND ConfigID=@ConfigID"
        Dim cmd As New SqlCommand(sSQL, cnSQL)
        cmd.Parameters.Add(New SqlParameter("@ConfigID", ConfigID))
        cmd.Parameters.Add(New SqlParameter("@ModuleName", modulename))
        cmd.Parameters.Add(New SqlParameter("@SectionName", sectionname))
        cmd.Parameters.Add(New SqlParameter("@ConfigValue", configvalue))
        cmd.Parameters.Add(New SqlParameter("@Description", description))
        Try
            ' The affected-row count is discarded, so True means the statement ran, not that a row
            ' changed.
            cmd.ExecuteNonQuery()
            Return True
        Catch ex As Exception
            Return False
        Finally
            cmd.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Matches on ModuleName and SectionName without the CanEdit check, so it also updates locked
    ''' rows and every row sharing that pair.
    ''' </summary>
    Public Function UpdateValue(ByVal modulename As String, ByVal sectionname As String, ByVal configvalue As String, ByVal description As String) As Boolean
        Dim sSQL As String = "UPDATE tblConfig SET ConfigValue=@ConfigValue,Description=@Description" & _
                " WHERE ModuleName=@ModuleName AND SectionName=@SectionName "
        Dim cmd As New SqlCommand(sSQL, cnSQL)
        cmd.Parameters.Add(New SqlParameter("@ModuleName", modulename))
        cmd.Parameters.Add(New SqlParameter("@SectionName", sectionname))
        cmd.Parameters.Add(New SqlParameter("@ConfigValue", configvalue))
        cmd.Parameters.Add(New SqlParameter("@Description", description))
        Try
            cmd.ExecuteNonQuery()
            Return True
        Catch ex As Exception
            Return False
        Finally
            cmd.Dispose()
        End Try
    End Function
End Class
