' Polls Exchange calendars over WebDAV for appointments whose reminder is due and whose location
' field holds e-mail addresses, then mails the appointment subject to those addresses. Main loads
' registry values into the shared form, adds tooltips and the log's context menu, and runs the
' message loop. StartScan sets both timer intervals, starts the timers and runs a first search.
' ExchangeStartSearch and ExchangeStartSend walk the "|"-separated user list and call
' ExchangeSearch or ExchangeSend for each user, and ExchangeSend hands each address to
' SendReminderMail. Server, account and user list are read from the registry through Settings on
' every call, while the check boxes on the form steer logging, testing and error pop-ups.
Imports System.Xml
Imports System.Text
Imports System.Net
Imports System.IO


Public Class ReminderScanner

    ''' <summary>
    ''' The single form instance that every method reads its options from (check boxes) and writes
    ''' its status to (labels and the list view).
    ''' </summary>
    Private Shared WithEvents frm1 As New Form1
    ''' <summary>
    ''' Earliest reminder time found by ExchangeSearch over all users and scans. It holds
    ''' Date.MinValue until the first reminder is seen.
    ''' </summary>
    Public Shared NextRemTime As Date

    <STAThread()> _
    Public Shared Sub Main()
        ' With the cross-thread check off, code running on other threads can set control
        ' properties without raising an exception.
        Control.CheckForIllegalCrossThreadCalls = False
        Try
            ' Settings passes "" as the default, so a key that was never saved leaves its text box
            ' empty.
            frm1.TextBox1.Text = Settings("usrlst", Nothing, 0)
            frm1.TextBox2.Text = Settings("srvr", Nothing, 0)
            frm1.TextBox3.Text = Settings("usa", Nothing, 0)
            frm1.TextBox4.Text = Settings("usb", Nothing, 0)
            frm1.TextBox6.Text = Settings("usc", Nothing, 0)

            ' The interval is stored in milliseconds and shown in minutes, so 900000 shows as 15.
            ' A missing or non-numeric value shows as 1.
            If IsNumeric(Settings("timint", Nothing, 0)) Then
                frm1.TextBox5.Text = CDec(Settings("timint", Nothing, 0) / 60000)
            Else
                frm1.TextBox5.Text = 1
            End If
            ' A missing key reads back as "", which compares equal to Nothing. On first run False
            ' is saved, and the string "False" read back converts to an unchecked box. The same
            ' pattern follows for the other three boxes.
            If Settings("log", Nothing, 0) = Nothing Then
                Settings("log", False, 1)
                frm1.CheckBox1.Checked = Settings("log", Nothing, 0)
            Else
                frm1.CheckBox1.Checked = Settings("log", Nothing, 0)
            End If

            If Settings("auto", Nothing, 0) = Nothing Then
                Settings("auto", False, 1)
                frm1.CheckBox2.Checked = Settings("auto", Nothing, 0)
            Else
                frm1.CheckBox2.Checked = Settings("auto", Nothing, 0)
            End If

            If Settings("scrol", Nothing, 0) = Nothing Then
                Settings("scrol", False, 1)
                frm1.CheckBox7.Checked = Settings("scrol", Nothing, 0)
            Else
                frm1.CheckBox7.Checked = Settings("scrol", Nothing, 0)
            End If

            If Settings("sendas", Nothing, 0) = Nothing Then
                Settings("sendas", False, 1)
                frm1.CheckBox8.Checked = Settings("sendas", Nothing, 0)
            Else
                frm1.CheckBox8.Checked = Settings("sendas", Nothing, 0)
            End If

            ' With auto-start on, the first search runs before the form is shown.
            If frm1.CheckBox2.Checked Then StartScan()
            frm1.Timer1.Interval = 1000
            toolTips()
            rMenu()
            frm1.Show()
            ' Run without a form keeps the message loop alive after the form closes, until
            ' Application.Exit is called.
            Application.Run()
        Catch ex As Exception
            ' Every handler in this class shows a message box only when CheckBox6 is checked.
            ' Otherwise the exception is swallowed.
            If frm1.CheckBox6.Checked Then MsgBox("Main: " & ex.Message)
        End Try

    End Sub

    ' Starts scanning, from Main when auto-start is on and from the Start button.
    Public Shared Sub StartScan()
        ' The interval is taken in minutes. Zero or non-numeric text falls back to 15, and 2.5
        ' becomes 2.5 × 60000 = 150000 ms.
        If IsNumeric(frm1.TextBox5.Text) Then
            If CDec(frm1.TextBox5.Text) = 0 Then
                frm1.TextBox5.Text = 15
            End If
            frm1.Timer2.Interval = CDec(frm1.TextBox5.Text) * 60000
        Else
            frm1.TextBox5.Text = 15
            frm1.Timer2.Interval = 15 * 60000
        End If
        ' Disabling the start button keeps a second start from stacking another scan.
        frm1.Button1.Enabled = False
        frm1.Timer1.Start()
        frm1.Timer2.Start()
        ' A search runs at once, so the next reminder time appears without waiting a full
        ' interval.
        ExchangeStartSearch()
    End Sub

    ''' <summary>
    ''' Sends due reminders for every listed user, then searches again so the next-reminder label
    ''' reflects the calendars after sending.
    ''' </summary>
    Public Shared Sub ExchangeStartSend()
        Dim Cnt As Integer = 0
        Dim users As String()
        Dim userList As String
        Try
            userList = Settings("usrlst", Nothing, 0)
            ' "Jim | Joe" splits into "Jim " and " Joe". Both are trimmed of spaces before use.
            users = userList.Split("|")
            For Cnt = 0 To UBound(users)
                frm1.Label2.BackColor = Color.PaleGreen
                frm1.Label2.Text = "Sending: " & users(Cnt)
                ExchangeSend(users(Cnt).TrimStart(" ").TrimEnd(" "))
            Next
            frm1.Label2.Text = Nothing
            frm1.Label2.BackColor = Control.DefaultBackColor
            ExchangeStartSearch()
        Catch ex As Exception
            If frm1.CheckBox6.Checked Then MsgBox("ExchangeStartSend: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Asks one user's calendar for appointments whose reminder falls in the current minute (or
    ''' within ±12 hours in test mode) and whose location is not empty. Each location with an "@" is
    ''' split into addresses that are mailed. The subject outside parentheses becomes the mail
    ''' subject, and the text inside becomes the body.
    ''' </summary>
    Public Shared Sub ExchangeSend(ByVal exUser As String)

        Dim eUser, ePass, eDomain As String
        Dim eServer, eUri As String
        Dim eFilter As String

        Try
            eUser = Settings("usa", Nothing, 0)
            ePass = Settings("usb", Nothing, 0)
            eDomain = Settings("usc", Nothing, 0)
            eServer = Settings("srvr", Nothing, 0)
            eServer = eServer.Replace("http://", "")
            eServer = eServer.Replace("https://", "")
            ' The URI is always built with http, whatever scheme was entered.
            eUri = "http://" & eServer & "/exchange/" & exUser & "/calendar/"

            Dim mailto, mailText, mailSubject As String
            Dim mailAddresses() As String
            Dim searchBody() As Byte
            Dim fromDate As String
            Dim toDate As String
            Dim elm As Integer
            Dim mailCnt As Integer

            mailto = Nothing
            mailText = Nothing


            If frm1.CheckBox5.Checked Then
                ' The test window runs from 12 hours before now to 12 hours and one minute after
                ' now, in UTC.
                fromDate = Now.ToUniversalTime.AddHours(-12).ToString("yyyy-MM-dd HH:mm") & ":00"
                toDate = Now.ToUniversalTime.AddMinutes(1).AddHours(12).ToString("yyyy-MM-dd HH:mm") & ":00"
            Else
                ' Times are cut to the minute with seconds forced to 00. At 14:37:42 UTC the
                ' window is [14:37:00, 14:38:00), so only reminders due in that minute match.
                fromDate = Now.ToUniversalTime.ToString("yyyy-MM-dd HH:mm") & ":00"
                toDate = Now.AddMinutes(1).ToUniversalTime.ToString("yyyy-MM-dd HH:mm") & ":00"
            End If

            ' Apostrophes are doubled first because the URI sits inside a single-quoted SQL
            ' literal. Escape then makes it valid XML text, and the XML parser turns &apos;&apos;
            ' back into the doubled quotes the SQL needs. Reversing the order would double
            ' nothing, because the quotes would already be escaped.
            Dim scopeUri As String = System.Security.SecurityElement.Escape(eUri.Replace("'", "''"))

            ' The condition "NOT ... >= toDate" gives an exclusive upper bound. Results come back
            ' earliest reminder first.
            eFilter = "<?xml version=""1.0""?>" & _
              "<g:searchrequest xmlns:g=""DAV:"">" & _
              "<g:sql>SELECT ""urn:schemas:calendar:location"", ""urn:schemas:httpmail:subject"", ""urn:schemas:calendar:dtstart"", ""urn:schemas:calendar:dtend"", ""urn:schemas:calendar:busystatus"", ""urn:schemas:calendar:instancetype"", ""urn:schemas:calendar:remindernexttime"", ""urn:schemas:calendar:contacts"" FROM Scope('SHALLOW TRAVERSAL OF """ & scopeUri & """') " & _
              "WHERE ""DAV:contentclass"" = 'urn:content-classes:appointment' " & _
              "AND ""urn:schemas:calendar:remindernexttime"" >= '" & fromDate & "'" & _
              " AND NOT ""urn:schemas:calendar:remindernexttime"" >= '" & toDate & "'" & _
              " AND ""urn:schemas:calendar:location"" > '' " & _
              "ORDER BY ""urn:schemas:calendar:remindernexttime"" ASC" & _
              "</g:sql></g:searchrequest>"


            Dim myCredentials As New CredentialCache()
            ' NTLM credentials are registered for the calendar URI, so the request below picks
            ' them up.
            myCredentials.Add(New Uri(eUri), "NTLM", New NetworkCredential(eUser, ePass, eDomain))
            Dim myRequest As HttpWebRequest = DirectCast(WebRequest.Create(eUri), HttpWebRequest)
            myRequest.Credentials = myCredentials
            myRequest.ContentType = "text/xml"
            myRequest.Method = "SEARCH"
            searchBody = System.Text.Encoding.UTF8.GetBytes(eFilter)
            myRequest.ContentLength = searchBody.Length
            Dim dataStream As Stream = myRequest.GetRequestStream()
            dataStream.Write(searchBody, 0, searchBody.Length)
            dataStream.Close()
            myRequest.Headers.Add("Translate", "F")
            Dim returnedData As HttpWebResponse = DirectCast(myRequest.GetResponse(), HttpWebResponse)
            Dim responseStream As Stream = returnedData.GetResponseStream()
            Dim xmlDOM As New XmlDocument
            xmlDOM.Load(responseStream)
            ' Elements are matched by their prefixed names as the server returns them. The subject
            ' and location lists are paired by index, one entry per returned appointment.
            Dim subjectNodes As XmlNodeList = xmlDOM.GetElementsByTagName("e:subject")
            Dim locationNodes As XmlNodeList = xmlDOM.GetElementsByTagName("d:location")
            ' The count is logged whether or not e-mail logging is on.
            logging(exUser, subjectNodes.Count, "DisplayNameNodes.Count")

            If subjectNodes.Count > 0 Then
                For elm = 0 To subjectNodes.Count - 1
                    mailto = locationNodes(elm).InnerText
                    'cut out everything between "(" ")"
                    mailSubject = CutSub(subjectNodes(elm).InnerText)(0)

                    mailText = CutSub(subjectNodes(elm).InnerText)(1)

                    ' Only locations containing "@" are mailed. Others are treated as ordinary
                    ' reminders and only logged.
                    If mailto.Contains("@") Then
                        mailto = mailto.Replace(" ", "")
                        mailAddresses = mailto.Split("|")
                        For mailCnt = 0 To UBound(mailAddresses)
                            If frm1.CheckBox1.Checked Then
                                logging(exUser, mailAddresses(mailCnt), mailSubject, "Pending..")
                            End If
                            ' CheckBox4 is test mode: addresses are logged as pending but nothing
                            ' is sent.
                            If frm1.CheckBox4.Checked Then
                            Else
                                SendReminderMail(mailAddresses(mailCnt), mailText, mailSubject, exUser)
                                ' Each sent mail is followed by a two-second pause before the next
                                ' address.
                                Threading.Thread.Sleep(2000)
                            End If
                            ' Indices 0 to 4 are processed, so at most five addresses receive each
                            ' reminder.
                            If mailCnt >= 4 Then
                                logging(exUser, Nothing, "Max 5 eMails per one reminder.")
                                Exit For
                            End If
                        Next

                    Else
                        If frm1.CheckBox1.Checked Then
                            logging(exUser, Nothing, "Regular reminders..")
                        End If
                    End If
                    ' Indices 0 to 9 are processed, so at most ten appointments are handled per
                    ' call.
                    If elm >= 9 Then
                        logging(exUser, Nothing, "Max 10 reminders per time.")
                        Exit For
                    End If
                Next
            Else
                If frm1.CheckBox1.Checked Then
                    logging(exUser, "Nothing to send..", Nothing)
                End If
            End If

            responseStream.Close()
            returnedData.Close()

            mailto = Nothing
            mailAddresses = Nothing
            mailSubject = Nothing
            frm1.Label2.Text = Nothing
            mailCnt = 0
            elm = 0

        Catch ex As Exception
            ' Errors are logged even when e-mail logging is off.
            logging(exUser, "errors...", ex.Message)
            If frm1.CheckBox6.Checked Then MsgBox("ExchangeSend: " & ex.Message)
        End Try
    End Sub

    Public Shared Sub ExchangeStartSearch()
        Dim Cnt As Integer = 0
        Dim users As String()
        Dim userList As String
        Try
            userList = Settings("usrlst", Nothing, 0)
            users = userList.Split("|")
            For Cnt = 0 To UBound(users)
                frm1.Label9.BackColor = Color.PaleGoldenrod
                frm1.Label9.Text = "Searching: " & users(Cnt)
                ExchangeSearch(users(Cnt).TrimStart(" ").TrimEnd(" "))
            Next
            frm1.Label9.Text = Nothing
            frm1.Label9.BackColor = Control.DefaultBackColor
        Catch ex As Exception
            If frm1.CheckBox6.Checked Then MsgBox("ExchangeStartSearch: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Finds all of one user's future reminders whose location contains "@". It lowers the shared
    ''' NextRemTime when an earlier one turns up and logs this user's earliest when CheckBox3 is
    ''' checked.
    ''' </summary>
    Public Shared Sub ExchangeSearch(ByVal exUser As String)

        Dim eUser, ePass, eDomain As String
        Dim eServer, eUri As String
        Dim eFilter As String
        Try
            eUser = Settings("usa", Nothing, 0)
            ePass = Settings("usb", Nothing, 0)
            eDomain = Settings("usc", Nothing, 0)
            eServer = Settings("srvr", Nothing, 0)
            eServer = eServer.Replace("http://", "")
            eServer = eServer.Replace("https://", "")

            eUri = "http://" & eServer & "/exchange/" & exUser & "/calendar/"

            Dim filterNow As String


            If frm1.CheckBox5.Checked Then
                ' In test mode the lower bound moves 24 hours back, so reminders from the past day
                ' also count.
                filterNow = Now.AddMinutes(1).ToUniversalTime.AddHours(-24).ToString("yyyy-MM-dd HH:mm") & ":00"
            Else
                ' The bound starts at the next whole minute. At 14:37:42 UTC it is 14:38:00, so a
                ' reminder in the current minute is not counted as upcoming.
                filterNow = Now.AddMinutes(1).ToUniversalTime.ToString("yyyy-MM-dd HH:mm") & ":00"
            End If

            ' This is the same quote-then-escape order as in ExchangeSend, for the same reason.
            Dim scopeUri As String = System.Security.SecurityElement.Escape(eUri.Replace("'", "''"))

            eFilter = "<?xml version=""1.0""?>" & _
                      "<g:searchrequest xmlns:g=""DAV:"">" & _
                      "<g:sql>SELECT ""urn:schemas:calendar:location"", ""urn:schemas:calendar:dtstart"", ""urn:schemas:calendar:dtend"", ""urn:schemas:calendar:instancetype"", ""urn:schemas:calendar:remindernexttime""" & _
                      "FROM Scope('SHALLOW TRAVERSAL OF """ & scopeUri & """') " & _
                      "WHERE ""DAV:contentclass"" = 'urn:content-classes:appointment' " & _
                      "AND ""urn:schemas:calendar:remindernexttime"" >= '" & filterNow & "'" & _
                      " AND ""urn:schemas:calendar:location"" > ''" & _
                      " AND ""urn:schemas:calendar:location"" LIKE '%@%'" & _
                      " ORDER BY ""urn:schemas:calendar:remindernexttime"" ASC" & _
                      "</g:sql></g:searchrequest>"

            Dim searchBody() As Byte
            Dim elm As Integer

            Dim myCredentials As New CredentialCache()
            myCredentials.Add(New Uri(eUri), "NTLM", New NetworkCredential(eUser, ePass, eDomain))
            Dim myRequest As HttpWebRequest = DirectCast(WebRequest.Create(eUri), HttpWebRequest)
            myRequest.Credentials = myCredentials
            myRequest.ContentType = "text/xml"
            myRequest.Method = "SEARCH"
            searchBody = System.Text.Encoding.UTF8.GetBytes(eFilter)
            myRequest.ContentLength = searchBody.Length
            Dim dataStream As Stream = myRequest.GetRequestStream()
            dataStream.Write(searchBody, 0, searchBody.Length)
            dataStream.Close()
            myRequest.Headers.Add("Translate", "F")
            Dim returnedData As HttpWebResponse = DirectCast(myRequest.GetResponse(), HttpWebResponse)
            Dim responseStream As Stream = returnedData.GetResponseStream()
            Dim xmlDOM As New XmlDocument
            xmlDOM.Load(responseStream)

            ' Only the reminder times are read; the other selected properties are ignored here.
            Dim reminderNodes As XmlNodeList = xmlDOM.GetElementsByTagName("d:remindernexttime")
            Dim userNextRemTime As Date
            If reminderNodes.Count > 0 Then
                For elm = 0 To reminderNodes.Count - 1
                    ' A Date compared with Nothing is compared with Date.MinValue. NextRemTime is
                    ' shared and never reset here, so it keeps the earliest time seen across all
                    ' users and scans. userNextRemTime is the earliest for this user only.
                    If NextRemTime = Nothing Then NextRemTime = CDate(reminderNodes(elm).InnerText)
                    If CDate(reminderNodes(elm).InnerText) < NextRemTime Then
                        NextRemTime = CDate(reminderNodes(elm).InnerText)
                    End If
                    If userNextRemTime = Nothing Then userNextRemTime = CDate(reminderNodes(elm).InnerText)
                    If CDate(reminderNodes(elm).InnerText) < userNextRemTime Then
                        userNextRemTime = CDate(reminderNodes(elm).InnerText)
                    End If
                Next
                If frm1.CheckBox3.Checked Then
                    logging(exUser, "reminders", "Total: " & reminderNodes.Count & _
                            "  first available: " & userNextRemTime.ToString("dd.MM.yy - HH:mm"))
                End If
            Else
                If frm1.CheckBox3.Checked Then logging(exUser, "reminders", "no reminders")
            End If
            ' The label is updated even when nothing is found. Before any reminder is seen it
            ' shows Date.MinValue, printed as "01.01.01 - 00:00".
            frm1.Label8.Text = "Next rem.: " & NextRemTime.ToString("dd.MM.yy - HH:mm")
            responseStream.Close()
            returnedData.Close()
            elm = 0

        Catch ex As Exception
            logging(exUser, "next reminder", ex.Message, "error..")
            If frm1.CheckBox6.Checked Then MsgBox("ExchangeSearch: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Builds a plain-text RFC 822 message and PUTs it as an .eml file into the sender's drafts
    ''' folder. It then MOVEs that file to the mailbox's special submission URI, which tells
    ''' Exchange to send it. The send is logged only after the MOVE returns.
    ''' </summary>
    Public Shared Sub SendReminderMail(ByVal eMail As String, ByVal eMailtxt As String, _
                                       ByVal eMailSub As String, ByVal eMailSender As String)

        Dim mailBody As String
        Dim mailboxUrl As String
        Dim user1, pass1, domain1, server1 As String
        Dim receiver, subject, mailTxt, submissionUrl, draftUrl As String

        Dim putRequest As HttpWebRequest
        Dim putBody As Byte()
        Dim putStream As Stream

        Dim moveRequest As HttpWebRequest
        Dim moveResponse As HttpWebResponse
        Dim putResponse As HttpWebResponse

        Try


            server1 = Settings("srvr", Nothing, 0)
            pass1 = Settings("usb", Nothing, 0)
            domain1 = Settings("usc", Nothing, 0)
            user1 = Settings("usa", Nothing, 0)

            ' HeaderText turns CR and LF into spaces, so the address and subject each stay on one
            ' header line.
            receiver = HeaderText(eMail)

            subject = HeaderText(eMailSub)
            mailTxt = eMailtxt

            ' With CheckBox8 unchecked the mail goes out from the stored account's mailbox; with
            ' it checked, from the calendar owner's mailbox.
            If frm1.CheckBox8.Checked = False Then eMailSender = user1

            ' mailboxUrl only keys the credential cache, which matches requests by URI prefix. Both
            ' the drafts and the submission URLs fall under it.
            ' Any scheme is stripped from the URLs, as the search does; server1 stays as entered
            ' for the banner check below.
            Dim eServer As String = server1.Replace("http://", "").Replace("https://", "")
            mailboxUrl = "http://" & eServer & "/exchange/" & eMailSender
            submissionUrl = "http://" & eServer & "/exchange/" & eMailSender & "/##DavMailSubmissionURI##/"
            ' The draft file is named after the escaped subject. Appending "" turns a Nothing
            ' subject into "", so EscapeDataString gets a string.
            draftUrl = "http://" & eServer & "/exchange/" & eMailSender & "/drafts/" & Uri.EscapeDataString(subject & "") & ".eml"

            ' Both conditions must be true, so the banner lines wrap the text unless the server or
            ' the domain matches the fixed name it is compared with.
            If Not LCase(server1) = "mailsrv01" And Not LCase(domain1) = "corpnet" Then
                mailTxt = "BradaTo Exchange Calendary Scanner" & vbCrLf & mailTxt & vbCrLf & "BradaTo Exchange Calendary Scanner"
            End If


            ' The blank line (two CRLFs) ends the headers. The charset and 8bit encoding declared
            ' here match the UTF-8 bytes written below, and the indented charset line continues
            ' the Content-Type header.
            mailBody = "To: " & receiver & _
            vbCrLf & "Subject: " & subject & _
            vbCrLf & "Date: " & Date.Now & _
            vbCrLf & "X-Mailer: test mailer" & _
            vbCrLf & "MIME-Version: 1.0" & _
            vbCrLf & "Content-Type: text/plain;" & _
            vbCrLf & " charset=""utf-8""" & _
            vbCrLf & "Content-Transfer-Encoding: 8bit" & _
            vbCrLf & vbCrLf & _
            mailTxt


            Dim myCredentials As New CredentialCache()
            ' The credentials are keyed by the mailbox root, so they apply to both the draft URL
            ' and the submission URL beneath it.
            myCredentials.Add(New Uri(mailboxUrl), "NTLM", New NetworkCredential(user1, pass1, domain1))

            putRequest = DirectCast(WebRequest.Create(draftUrl), HttpWebRequest)
            putRequest.Credentials = myCredentials
            putRequest.Method = "PUT"

            putBody = Encoding.UTF8.GetBytes(mailBody)
            putRequest.ContentLength = putBody.Length

            putStream = putRequest.GetRequestStream

            putStream.Write(putBody, 0, putBody.Length)
            putStream.Close()

            putRequest.ContentType = "message/rfc822"

            putResponse = DirectCast(putRequest.GetResponse(), HttpWebResponse)
            ' Closed before the MOVE: the SEARCH response may still hold a connection, and
            ' HttpWebRequest opens at most two to one server.
            putResponse.Close()

            ' MOVE targets the same draft URL that was just written, with the submission URI as
            ' its destination.
            moveRequest = DirectCast(WebRequest.Create(draftUrl), HttpWebRequest)
            moveRequest.Credentials = myCredentials
            ' Set its Method property to "MOVE".
            moveRequest.Method = "MOVE"
            ' Add the "Destination" header.
            moveRequest.Headers.Add("Destination", submissionUrl)
            ' Get a WebResponse object using its GetResponse method.
            moveResponse = DirectCast(moveRequest.GetResponse, HttpWebResponse)

            If frm1.CheckBox1.Checked Then
                ' The logged text is the body as received, without the banner lines.
                logging(eMailSender, eMail, eMailtxt, "Sent")
            End If

            moveResponse.Close()

        Catch ex As Exception
            If frm1.CheckBox1.Checked Then
                ' Send errors are logged with no sender, and only when e-mail logging is on.
                logging(Nothing, eMail, ex.Message, "errors...")
            End If
            If frm1.CheckBox6.Checked Then MsgBox("SendReminderMail: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Nothing passes through unchanged. Any other value has every CR and LF replaced by a space.
    ''' </summary>
    Private Shared Function HeaderText(ByVal value As String) As String
        If value Is Nothing Then Return Nothing
        Return value.Replace(vbCr, " ").Replace(vbLf, " ")
    End Function

    Public Shared Function Settings(ByVal key As String, ByVal keyValue As Object, ByVal toDo As Integer) As Object
        Try
            If toDo = 0 Then
                Settings = GetSetting("Exchange Calendary Scanner", "Settings", key, "")
            ElseIf toDo = 1 Then
                SaveSetting("Exchange Calendary Scanner", "Settings", key, keyValue)
            End If
            Exit Function
        Catch ex As Exception
            If frm1.CheckBox6.Checked Then MsgBox("Settings: " & ex.Message)
            Settings = Nothing
            Exit Function
        End Try
        '0 = read, 1 = write
    End Function
    ''' <summary>
    ''' Returns a three-slot array. Slot 0 holds the input with the first "(...)" removed and the
    ''' ends trimmed; slot 1 holds the text inside it. For example, "Call (bring notes) now" gives
    ''' "Call  now" and "bring notes". Without a "(" followed by a ")", slot 0 is the input and slot
    ''' 1 is Nothing.
    ''' </summary>
    Public Shared Function CutSub(ByVal instring As String) As Array
        ' The array has three slots (0 to 2); slot 2 is never filled.
        Dim outString(2) As String
        Dim endp As Integer = 0
        Dim startp As Integer = 0
        Try
            ' With no "(", startp is -1 and the ")" search starts at index 0. The check below
            ' still fails because startp is -1.
            startp = instring.IndexOf("(")
            ' The ")" is the first one after the "(", so a ")" before it is left in the text.
            endp = instring.IndexOf(")", startp + 1)
            If startp > -1 And endp > -1 Then
                outString(1) = instring.Substring(startp + 1, endp - startp - 1)
                ' The removal length covers both parentheses: for "(" at 2 and ")" at 5, four
                ' characters go.
                outString(0) = instring.Remove(startp, endp - startp + 1).TrimEnd(" ").TrimStart(" ")
            Else
                outString(1) = Nothing
                outString(0) = instring
            End If
            Return outString
        Catch ex As Exception
            ' Null input throws here, so Nothing is returned. A caller that indexes the result
            ' then throws in turn.
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Adds one log row: the current time, then four sub-items. A Nothing argument still adds a
    ''' sub-item, so the columns stay aligned.
    ''' </summary>
    Public Shared Sub logging(ByVal txt1 As String, ByVal txt2 As String, ByVal txt3 As String, Optional ByVal txt4 As String = Nothing)
        Dim itemCount As Integer
        Try

            ' The Date is converted to text for the item's first column.
            frm1.ListView1.Items.Add(Now)

            ' The new item is the last one, so its index is Count - 1.
            itemCount = frm1.ListView1.Items.Count

            frm1.ListView1.Items(itemCount - 1).SubItems.Add(txt1)
            frm1.ListView1.Items(itemCount - 1).SubItems.Add(txt2)
            frm1.ListView1.Items(itemCount - 1).SubItems.Add(txt3)
            frm1.ListView1.Items(itemCount - 1).SubItems.Add(txt4)
            ' CheckBox7 turns on auto-scroll to the newest row.
            If frm1.CheckBox7.Checked = True Then
                frm1.ListView1.Items(itemCount - 1).EnsureVisible()
            End If

        Catch ex As Exception
            If frm1.CheckBox6.Checked Then MsgBox("logging: " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' The signature matches EventHandler, which lets rMenu attach this method to the menu item's
    ''' Click event.
    ''' </summary>
    Public Shared Sub ClearLog(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Clear the ListView control when the user 
        ' selects the Clear Log menu option
        Try
            frm1.ListView1.Items.Clear()
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' One ToolTip instance serves all the controls. Any failure while setting the tips is ignored
    ''' silently.
    ''' </summary>
    Public Shared Sub toolTips()
        Dim tooltip1 As New ToolTip()
        Try
            tooltip1.AutoPopDelay = 7000
            tooltip1.InitialDelay = 200
            tooltip1.ReshowDelay = 500
            tooltip1.ShowAlways = True

            tooltip1.SetToolTip(frm1.Button3, "Delete all Exchange Scanner registry keys")

            tooltip1.SetToolTip(frm1.TextBox2, "localhost, myserver, my.server.com (http not https)")

            tooltip1.SetToolTip(frm1.TextBox5, "How often to check for new reminders.")
            tooltip1.SetToolTip(frm1.TextBox1, "Jim | Joe | Bella|BigJoe|Williams")
            tooltip1.SetToolTip(frm1.TextBox4, "!! Stored in registry as plain text !!")

            tooltip1.SetToolTip(frm1.CheckBox2, "Start scanning automatically on program start")
            tooltip1.SetToolTip(frm1.CheckBox1, "Log eMails")
            tooltip1.SetToolTip(frm1.CheckBox3, "More logging")
            tooltip1.SetToolTip(frm1.CheckBox4, "Do not send. For testing purpose")
            tooltip1.SetToolTip(frm1.CheckBox5, "+/-12H from now will collected. For testing purpose")
            tooltip1.SetToolTip(frm1.CheckBox8, "Send eMail as user or send as credentials set")
        Catch ex As Exception

        End Try


    End Sub
    ''' <summary>
    ''' Builds a one-item context menu ("Clear Log") for the log list, which calls ClearLog when
    ''' clicked.
    ''' </summary>
    Public Shared Sub rMenu()

        Dim contextMenu1 As New ContextMenu()
        Dim menuItem1 As New MenuItem()

        ' Initialize MenuItem1.
        menuItem1.Text = "Clear Log"

        ' Add menuItem1 to the ContextMenu control.
        contextMenu1.MenuItems.Add(menuItem1)

        ' Attach the Click event-handling method.
        AddHandler menuItem1.Click, AddressOf ClearLog

        ' Associate the ContextMenu control with the ListView.
        frm1.ListView1.ContextMenu = contextMenu1

    End Sub
End Class
