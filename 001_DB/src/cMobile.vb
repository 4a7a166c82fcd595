''' <summary>
''' Normalises a phone number to digits with a country-code prefix, using the code given at
''' construction; IsMobile both validates and rewrites Mobile.
''' </summary>
Class cMobile
    Private sMobile As String
    Private ccode As String
    Public Property Mobile() As String
        Get
            Return sMobile
        End Get
        Set(ByVal Value As String)
            sMobile = Value
        End Set
    End Property
    Public Function IsMobile() As Boolean
        Dim S As String
        ' Input with no digits leaves S as Nothing, so StartsWith throws and the Catch returns
        ' False.
        Try
            For Each s1 As Char In sMobile
                If Char.IsNumber(s1) Then
                    S &= s1
                End If
            Next
            ' With code "44": "0044 7700" becomes "447700", "07700" becomes "447700", and "12345"
            ' becomes "4412345".
            If S.StartsWith("00") Then
                sMobile = S.Substring(2)
                Return True
            ElseIf S.StartsWith("0") Then
                S = ccode & S.TrimStart("0"c)
                sMobile = S
                Return True
            ElseIf S.Length >= 4 Then
                If S.Length <= 8 Then
                    S = ccode & S
                End If
                sMobile = S
                Return True
            End If
            Return False
        Catch ex As Exception
            Return False
        End Try
    End Function
    Sub New(ByVal countrycode As String)
        ccode = countrycode
    End Sub
End Class
