' A stand-in for an Exchange server, for running and testing ExchangeSmsScanner where no Exchange
' server can be had. It is not Exchange: it answers, on localhost only, the WebDAV requests that
' ReminderScanner makes, from a plain-text calendar file, and writes what it is asked to send into
' an outbox folder.
' - SEARCH /exchange/<user>/calendar/: the WHERE conditions of the query are applied to that
'   user's appointments (404 for a user with no appointment), ordered by reminder time.
' - PUT /exchange/<user>/drafts/<name>.eml keeps a draft; MOVE of it to a Destination ending in
'   /##DavMailSubmissionURI##/ sends it: the message lands in the outbox as an .eml file.
' Sign-in is not rebuilt: the NTLM credentials that the program offers are never asked for or
' checked.
' Start: ExchangeServer.exe <port> <calendar file> <outbox folder>
' The calendar file holds one appointment a line, tab-separated: mailbox user, subject, location,
' reminder time (UTC, ISO 8601). It is read again at each SEARCH.
Public Class ExchangeServer

    Private ReadOnly listener As New HttpListener()
    Private ReadOnly calendarFile, outbox As String
    Private ReadOnly drafts As New Dictionary(Of String, Byte())
    Private ReadOnly prefixes As New Dictionary(Of String, String) From {
        {"DAV:", "a"}, {"urn:schemas:calendar:", "d"}, {"urn:schemas:httpmail:", "e"}}
    Private sent As Integer

    Public Shared Sub Main(ByVal args As String())
        Dim server As New ExchangeServer(CInt(args(0)), args(1), args(2))
        server.Start()
        Console.WriteLine("Listening on http://localhost:" & args(0) & "/")
        Threading.Thread.Sleep(Threading.Timeout.Infinite)
    End Sub

    Public Sub New(ByVal port As Integer, ByVal calendarFile As String, ByVal outbox As String)
        listener.Prefixes.Add("http://localhost:" & port & "/")
        Me.calendarFile = calendarFile
        Me.outbox = outbox
    End Sub

    Public Sub Start()
        Directory.CreateDirectory(outbox)
        listener.Start()
        Dim serving As New Threading.Thread(AddressOf Serve)
        serving.IsBackground = True
        serving.Start()
    End Sub

    Private Sub Serve()
        Do
            Dim context As HttpListenerContext = listener.GetContext()
            Try
                Answer(context.Request, context.Response)
            Catch ex As Exception
                Console.WriteLine(context.Request.HttpMethod & " " & context.Request.Url.AbsolutePath & ": " & ex.Message)
                context.Response.StatusCode = 500
            End Try
            context.Response.Close()
        Loop
    End Sub

    Private Sub Answer(ByVal request As HttpListenerRequest, ByVal response As HttpListenerResponse)
        ' /exchange/<mailbox>/<folder>/...
        Dim path As String = request.Url.AbsolutePath
        Dim mailbox As String = Uri.UnescapeDataString(path.Split("/"c)(2))
        Dim body As New MemoryStream()
        request.InputStream.CopyTo(body)
        Select Case request.HttpMethod
            Case "SEARCH"
                Search(response, mailbox, Encoding.UTF8.GetString(body.ToArray()))
            Case "PUT"
                drafts(path) = body.ToArray()
                response.StatusCode = 201
            Case "MOVE"
                If Not drafts.ContainsKey(path) Then
                    response.StatusCode = 404
                ElseIf request.Headers("Destination").EndsWith("/##DavMailSubmissionURI##/") Then
                    Submit(mailbox, drafts(path))
                    drafts.Remove(path)
                    response.StatusCode = 201
                Else
                    response.StatusCode = 403
                End If
            Case Else
                response.StatusCode = 405
        End Select
    End Sub

    Private Sub Search(ByVal response As HttpListenerResponse, ByVal mailbox As String, ByVal query As String)
        Dim request As New XmlDocument()
        request.LoadXml(query)
        Dim sql As String = request.DocumentElement.InnerText
        Dim rows As New List(Of Dictionary(Of String, String))
        For Each line As String In File.ReadAllLines(calendarFile)
            Dim fields As String() = line.Split(ControlChars.Tab)
            If fields.Length >= 4 AndAlso fields(0) = mailbox Then
                Dim row As New Dictionary(Of String, String)
                row("DAV:contentclass") = "urn:content-classes:appointment"
                row("urn:schemas:httpmail:subject") = fields(1)
                row("urn:schemas:calendar:location") = fields(2)
                ' Held as the query writes times, so that comparing the text compares the times.
                row("urn:schemas:calendar:remindernexttime") = Date.Parse(fields(3), Globalization.CultureInfo.InvariantCulture,
                    Globalization.DateTimeStyles.AdjustToUniversal Or Globalization.DateTimeStyles.AssumeUniversal).ToString("yyyy-MM-dd HH:mm:ss")
                rows.Add(row)
            End If
        Next
        If rows.Count = 0 Then
            response.StatusCode = 404
            Return
        End If
        ' Conditions such as "prop" >= 'value', NOT "prop" >= 'value', "prop" > '', "prop" LIKE '%@%'
        For Each condition As Match In Regex.Matches(sql, "(NOT\s+)?""([^""]+)""\s*(>=|>|=|LIKE)\s*'([^']*)'")
            Dim negated As Boolean = condition.Groups(1).Success
            Dim prop As String = condition.Groups(2).Value
            Dim literal As String = condition.Groups(4).Value
            rows.RemoveAll(Function(row) Holds(row, prop, condition.Groups(3).Value, literal) = negated)
        Next
        rows.Sort(Function(x, y) String.CompareOrdinal(x("urn:schemas:calendar:remindernexttime"), y("urn:schemas:calendar:remindernexttime")))

        Dim selected As String = sql.Substring(0, sql.IndexOf("FROM"))
        Dim xml As New StringBuilder("<?xml version=""1.0""?><a:multistatus")
        For Each prefix As KeyValuePair(Of String, String) In prefixes
            xml.Append(" xmlns:" & prefix.Value & "=""" & prefix.Key & """")
        Next
        xml.Append(">")
        For Each row As Dictionary(Of String, String) In rows
            xml.Append("<a:response><a:propstat><a:status>HTTP/1.1 200 OK</a:status><a:prop>")
            For Each column As Match In Regex.Matches(selected, """([^""]+)""")
                Dim prop As String = column.Groups(1).Value
                If row.ContainsKey(prop) Then
                    Dim value As String = row(prop)
                    If prop.EndsWith(":remindernexttime") Then value = value.Replace(" ", "T") & ".000Z"
                    Dim name As String = prefixes(prop.Substring(0, prop.LastIndexOf(":") + 1)) & ":" & prop.Substring(prop.LastIndexOf(":") + 1)
                    xml.Append("<" & name & ">" & Security.SecurityElement.Escape(value) & "</" & name & ">")
                End If
            Next
            xml.Append("</a:prop></a:propstat></a:response>")
        Next
        xml.Append("</a:multistatus>")
        Dim answer As Byte() = Encoding.UTF8.GetBytes(xml.ToString())
        response.StatusCode = 207
        response.ContentType = "text/xml"
        response.OutputStream.Write(answer, 0, answer.Length)
    End Sub

    Private Shared Function Holds(ByVal row As Dictionary(Of String, String), ByVal prop As String,
                                  ByVal op As String, ByVal literal As String) As Boolean
        If Not row.ContainsKey(prop) Then Return False
        Dim value As String = row(prop)
        Select Case op
            Case ">="
                Return String.CompareOrdinal(value, literal) >= 0
            Case ">"
                Return String.CompareOrdinal(value, literal) > 0
            Case "="
                Return value = literal
            Case Else
                ' LIKE: % stands for any text, _ for one character.
                Return Regex.IsMatch(value, "^" & Regex.Escape(literal).Replace("%", ".*").Replace("_", ".") & "$", RegexOptions.Singleline)
        End Select
    End Function

    Private Sub Submit(ByVal mailbox As String, ByVal message As Byte())
        sent += 1
        File.WriteAllBytes(Path.Combine(outbox, Date.Now.ToString("yyyyMMdd-HHmmss-") & sent & ".eml"), message)
        Dim headers As String = Encoding.UTF8.GetString(message).Split({vbCrLf & vbCrLf}, 2, StringSplitOptions.None)(0)
        Console.WriteLine(mailbox & ", To: " & Regex.Match(headers, "^To: ?(.*?)\r?$", RegexOptions.Multiline).Groups(1).Value &
                          ", Subject: " & Regex.Match(headers, "^Subject: ?(.*?)\r?$", RegexOptions.Multiline).Groups(1).Value)
    End Sub
End Class
