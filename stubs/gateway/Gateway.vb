' Stand-in for the hosted SMS gateway (vgsm.asmx: GetCreditBalance, SendEvt) and the licence
' server (ebreg.asmx: RSW2), for this project's runs and tests. SOAP 1.1 document/literal wrapped
' over https on 127.0.0.1:443; setup.sh points the code's host names here. Only these three calls.
'   Accounts file: lines "user,password,credit" (# comments); SendEvt takes the credit from it.
'   Outbox file: one tab-separated line per SMS part and per email (see OutLine).
'   RSW2 always refuses (returns False).
' Usage: Gateway.exe [--accounts=FILE] [--outbox=FILE] [--cert=PFX] [--certpass=X] [--port=N]
Imports System.Net
Imports System.Net.Security
Imports System.Net.Sockets
Imports System.Security.Authentication
Imports System.Security.Cryptography.X509Certificates
Imports System.Threading

Module Program
    Const SoapNs As String = "http://schemas.xmlsoap.org/soap/envelope/"
    Private AccountsFile, OutboxFile As String
    Private Cert As X509Certificate2
    Private ReadOnly FileLock As New Object

    Function Main(ByVal args As String()) As Integer
        Dim state As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "state"))
        AccountsFile = Path.Combine(state, "accounts.txt")
        Dim certFile As String = Path.Combine(state, "server.pfx"), certPass As String = "stand-in", port As Integer = 443
        For Each a As String In args
            Dim v As String = a.Substring(a.IndexOf("="c) + 1)
            If a.StartsWith("--accounts=") Then AccountsFile = Path.GetFullPath(v)
            If a.StartsWith("--outbox=") Then OutboxFile = Path.GetFullPath(v)
            If a.StartsWith("--cert=") Then certFile = v
            If a.StartsWith("--certpass=") Then certPass = v
            If a.StartsWith("--port=") Then port = CInt(v)
        Next
        If OutboxFile Is Nothing Then OutboxFile = Path.Combine(Path.GetDirectoryName(AccountsFile), "outbox.txt")
        If Not File.Exists(AccountsFile) Then
            Console.Error.WriteLine("Accounts file not found: " & AccountsFile)
            Return 2
        End If
        Cert = New X509Certificate2(certFile, certPass)
        Dim listener As New TcpListener(IPAddress.Loopback, port)
        listener.Start()
        Console.WriteLine("Gateway stand-in on https://127.0.0.1:{0}/ accounts={1} outbox={2}", port, AccountsFile, OutboxFile)
        Do
            Dim client As TcpClient = listener.AcceptTcpClient()
            ThreadPool.QueueUserWorkItem(AddressOf Serve, client)
        Loop
    End Function

    ' One request per connection (the answer says Connection: close).
    Private Sub Serve(ByVal o As Object)
        Dim client As TcpClient = o
        Try
            Using ssl As New SslStream(client.GetStream(), False)
                ssl.AuthenticateAsServer(Cert, False, SslProtocols.Tls12 Or SslProtocols.Tls11 Or SslProtocols.Tls, False)
                Dim head As String = ReadHead(ssl)
                Dim lines As String() = head.Split(New String() {vbCrLf}, StringSplitOptions.None)
                Dim requestLine As String() = lines(0).Split(" "c)
                Dim headers As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
                For Each l As String In lines.Skip(1)
                    Dim i As Integer = l.IndexOf(":"c)
                    If i > 0 Then headers(l.Substring(0, i).Trim()) = l.Substring(i + 1).Trim()
                Next
                If headers.ContainsKey("Expect") AndAlso headers("Expect").ToLower() = "100-continue" Then
                    Dim cont As Byte() = Encoding.ASCII.GetBytes("HTTP/1.1 100 Continue" & vbCrLf & vbCrLf)
                    ssl.Write(cont, 0, cont.Length)
                End If
                ' The body is read only by Content-Length. A chunked body with no Content-Length
                ' is read as empty here and ends in a SOAP fault, whereas an HTTP/1.1 server
                ' decodes chunked bodies.
                Dim body(If(headers.ContainsKey("Content-Length"), CInt(headers("Content-Length")), 0) - 1) As Byte
                Dim got As Integer = 0
                While got < body.Length
                    Dim n As Integer = ssl.Read(body, got, body.Length - got)
                    If n <= 0 Then Exit While
                    got += n
                End While
                Dim status As String = "200 OK", reply As String
                Try
                    reply = Dispatch(requestLine(0), requestLine(1), headers, Encoding.UTF8.GetString(body, 0, got))
                Catch ex As Exception
                    Console.WriteLine("{0:s} fault: {1}", DateTime.Now, ex.Message)
                    status = "500 Internal Server Error"
                    reply = Envelope("<soap:Fault><faultcode>soap:Client</faultcode><faultstring>" & Esc(ex.Message) & "</faultstring></soap:Fault>")
                End Try
                Dim payload As Byte() = Encoding.UTF8.GetBytes(reply)
                Dim resp As Byte() = Encoding.ASCII.GetBytes("HTTP/1.1 " & status & vbCrLf & "Content-Type: text/xml; charset=utf-8" & vbCrLf & "Content-Length: " & payload.Length & vbCrLf & "Connection: close" & vbCrLf & vbCrLf)
                ssl.Write(resp, 0, resp.Length)
                ssl.Write(payload, 0, payload.Length)
                ssl.Flush()
            End Using
        Catch ex As Exception
            Console.WriteLine("{0:s} connection error: {1}", DateTime.Now, ex.Message)
        Finally
            client.Close()
        End Try
    End Sub

    Private Function ReadHead(ByVal s As Stream) As String
        Dim sb As New StringBuilder
        Do
            Dim b As Integer = s.ReadByte()
            If b < 0 Then Throw New IOException("connection closed in the request head")
            sb.Append(ChrW(b))
            If sb.Length > 65536 Then Throw New IOException("request head too long")
        Loop Until sb.Length >= 4 AndAlso sb.ToString(sb.Length - 4, 4) = vbCrLf & vbCrLf
        Return sb.ToString(0, sb.Length - 4)
    End Function

    ' The operation is the body's element; SOAPAction must name it, and the gateway's namespace
    ' follows the host asked for (the two clients use different ones).
    Private Function Dispatch(ByVal method As String, ByVal url As String, ByVal headers As Dictionary(Of String, String), ByVal body As String) As String
        If method <> "POST" Then Throw New ArgumentException("Only SOAP POST requests are served.")
        Dim doc As New XmlDocument
        doc.LoadXml(body)
        Dim nsm As New XmlNamespaceManager(doc.NameTable)
        nsm.AddNamespace("soap", SoapNs)
        Dim op As XmlElement = doc.SelectSingleNode("/soap:Envelope/soap:Body/*", nsm)
        If op Is Nothing Then Throw New ArgumentException("No SOAP 1.1 body element.")
        Dim action As String = If(headers.ContainsKey("SOAPAction"), headers("SOAPAction").Trim(""""c), "")
        If action <> op.NamespaceURI & "/" & op.LocalName Then Throw New ArgumentException("SOAPAction '" & action & "' does not fit " & op.LocalName & ".")
        Dim host As String = If(headers.ContainsKey("Host"), headers("Host").Split(":"c)(0).ToLower(), "")
        Dim ns As String = If(url.ToLower().StartsWith("/vgsm/"), "http://" & host & "/vGSM/vgsm", "http://tempuri.org/EBRegister/ebreg")
        If op.NamespaceURI <> ns Then Throw New ArgumentException("Namespace " & op.NamespaceURI & " is not served at " & host & url & ".")
        Dim p As Func(Of String, String) = Function(n) If(op(n, op.NamespaceURI) Is Nothing, Nothing, op(n, op.NamespaceURI).InnerText)
        Dim result As String
        Select Case (url & "#" & op.LocalName).ToLower()
            Case "/vgsm/vgsm.asmx#getcreditbalance"
                result = CStr(GetCreditBalance(p("Username"), p("UserPassword")))
            Case "/vgsm/vgsm.asmx#sendevt"
                Dim recipients As New List(Of String)
                If op("Recipients", op.NamespaceURI) IsNot Nothing Then
                    For Each r As XmlNode In op("Recipients", op.NamespaceURI).ChildNodes
                        If r.NodeType = XmlNodeType.Element Then recipients.Add(r.InnerText)
                    Next
                End If
                result = SendEvt(p("Username"), p("UserPassword"), recipients, If(p("SMStext"), ""), CInt(p("MaxSMSCount")), p("EmailAddress"), p("EmailBody"))
            Case "/ebregister/ebreg.asmx#rsw2"
                ' The licence server of this stand-in refuses every registration.
                Console.WriteLine("{0:s} RSW2 from {1} {2} <{3}> PID {4}: refused", DateTime.Now, p("FirstName"), p("LastName"), p("Email"), p("PID"))
                Return Envelope(Wrap(op, "<RSW2Result>false</RSW2Result><ModuleName /><EncValue /><SecName />"))
            Case Else
                Throw New ArgumentException("Server did not recognize " & op.LocalName & " at " & url & ".")
        End Select
        Return Envelope(Wrap(op, "<" & op.LocalName & "Result>" & Esc(result) & "</" & op.LocalName & "Result>"))
    End Function

    Private Function Wrap(ByVal op As XmlElement, ByVal inner As String) As String
        Return "<" & op.LocalName & "Response xmlns=""" & Esc(op.NamespaceURI) & """>" & inner & "</" & op.LocalName & "Response>"
    End Function

    Private Function Envelope(ByVal body As String) As String
        Return "<?xml version=""1.0"" encoding=""utf-8""?><soap:Envelope xmlns:soap=""" & SoapNs & """ xmlns:xsi=""http://www.w3.org/2001/XMLSchema-instance"" xmlns:xsd=""http://www.w3.org/2001/XMLSchema""><soap:Body>" & body & "</soap:Body></soap:Envelope>"
    End Function

    Private Function Esc(ByVal s As String) As String
        Return System.Security.SecurityElement.Escape(If(s, ""))
    End Function

    ' The credit of the account, or -101 for a wrong user name or password.
    Private Function GetCreditBalance(ByVal user As String, ByVal pwd As String) As Integer
        SyncLock FileLock
            Dim lines As String() = File.ReadAllLines(AccountsFile)
            Dim i As Integer = FindAccount(lines, user, pwd)
            Dim answer As Integer = If(i < 0, -101, CInt(lines(i).Split(","c)(2)))
            Console.WriteLine("{0:s} GetCreditBalance {1}: {2}", DateTime.Now, user, answer)
            Return answer
        End SyncLock
    End Function

    ' SMS parts of one text: 160 characters a part, 70 when any character is outside ASCII
    ' (Unicode SMS), at least 1 and at most MaxSMSCount (the text is cut there). Each non-blank
    ' recipient costs that many parts of credit; the email costs nothing.
    Private Function SendEvt(ByVal user As String, ByVal pwd As String, ByVal recipients As List(Of String), ByVal text As String, ByVal maxSms As Integer, ByVal email As String, ByVal emailBody As String) As String
        SyncLock FileLock
            Dim lines As String() = File.ReadAllLines(AccountsFile)
            Dim i As Integer = FindAccount(lines, user, pwd), answer As String
            recipients = recipients.Select(Function(r) r.Trim()).Where(Function(r) r <> "").ToList()
            Dim per As Integer = If(text.Any(Function(c) AscW(c) > 127), 70, 160)
            Dim parts As Integer = Math.Min(Math.Max(1, (text.Length + per - 1) \ per), Math.Max(1, maxSms))
            If i < 0 Then
                answer = "NonAuthorise"
            ElseIf recipients.Count = 0 AndAlso String.IsNullOrEmpty(email) Then
                answer = "OtherErrors" ' nothing to send
            Else
                Dim f As String() = lines(i).Split(","c)
                Dim credit As Integer = CInt(f(2)), cost As Integer = parts * recipients.Count
                If cost > credit Then
                    answer = "InsufficientCredit"
                Else
                    Dim out As New List(Of String)
                    For Each r As String In recipients
                        For k As Integer = 0 To parts - 1
                            Dim piece As String = If(k * per < text.Length, text.Substring(k * per, Math.Min(per, text.Length - k * per)), "")
                            out.Add(OutLine("SMS", user, r, (k + 1) & "/" & parts, piece))
                        Next
                    Next
                    If Not String.IsNullOrEmpty(email) Then out.Add(OutLine("EMAIL", user, email, "", emailBody))
                    File.AppendAllLines(OutboxFile, out)
                    lines(i) = f(0) & "," & f(1) & "," & (credit - cost)
                    File.WriteAllLines(AccountsFile, lines)
                    answer = "AllQueue"
                End If
            End If
            Console.WriteLine("{0:s} SendEvt {1} to {2} recipient(s), {3} part(s), email '{4}': {5}", DateTime.Now, user, recipients.Count, parts, email, answer)
            Return answer
        End SyncLock
    End Function

    Private Function FindAccount(ByVal lines As String(), ByVal user As String, ByVal pwd As String) As Integer
        For i As Integer = 0 To lines.Length - 1
            Dim f As String() = lines(i).Split(","c)
            If Not lines(i).StartsWith("#") AndAlso f.Length = 3 AndAlso f(0).Trim() = user AndAlso f(1).Trim() = pwd Then Return i
        Next
        Return -1
    End Function

    ' Outbox line: time, kind (SMS/EMAIL), account, to, part "k/n" (SMS), text; tab-separated,
    ' with backslash, tab, CR and LF in the text written as \\ \t \r \n.
    Private Function OutLine(ByVal kind As String, ByVal user As String, ByVal toAddr As String, ByVal part As String, ByVal text As String) As String
        Dim t As String = If(text, "").Replace("\", "\\").Replace(vbTab, "\t").Replace(vbCr, "\r").Replace(vbLf, "\n")
        Return String.Join(vbTab, DateTime.Now.ToString("s"), kind, user, toAddr, part, t)
    End Function
End Module
