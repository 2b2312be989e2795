Imports System.Reflection

' The tests drive the program's one window and its saved settings, so they run one at a time.
' They overwrite the settings that the program keeps for the user who runs them.
Public Class ScannerTests

    ' The window that ReminderScanner creates and fills, shown as Main shows it.
    Private Shared Function MainForm() As Form1
        Control.CheckForIllegalCrossThreadCalls = False
        Dim form As Form1 = GetType(ReminderScanner).GetProperty("frm1", BindingFlags.NonPublic Or BindingFlags.Static).GetValue(Nothing)
        form.Show()
        Return form
    End Function

    ' Starts the stand-in Exchange server on a free port with these calendar lines; returns its
    ' server setting and its outbox folder.
    Private Shared Function StandIn(ByVal ParamArray lines As String()) As String()
        Dim folder As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Directory.CreateDirectory(folder)
        File.WriteAllLines(Path.Combine(folder, "calendar.txt"), lines)
        Dim probe As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        probe.Start()
        Dim port As Integer = CType(probe.LocalEndpoint, Net.IPEndPoint).Port
        probe.Stop()
        Dim server As New Stubs.ExchangeServer(port, Path.Combine(folder, "calendar.txt"), Path.Combine(folder, "outbox"))
        server.Start()
        Return {"localhost:" & port, Path.Combine(folder, "outbox")}
    End Function

    Private Shared Function Line(ByVal user As String, ByVal subject As String, ByVal location As String, ByVal reminder As Date) As String
        Return user & vbTab & subject & vbTab & location & vbTab & reminder.ToString("yyyy-MM-ddTHH:mm:ssZ")
    End Function

    <Fact>
    Public Sub SaveWritesTheSettingsThatMainReadsBack()
        Dim form As Form1 = MainForm()
        form.TextBox1.Text = "jim | joe"
        form.TextBox2.Text = "mail.example.org"
        form.TextBox5.Text = "0.5"
        form.CheckBox7.Checked = True
        form.Button2.PerformClick()
        Assert.Equal("jim | joe", ReminderScanner.Settings("usrlst", Nothing, 0))
        ' Main shows the stored milliseconds as minutes.
        Assert.Equal(30000D, CDec(ReminderScanner.Settings("timint", Nothing, 0)))
        Assert.Equal(0.5D, CDec(ReminderScanner.Settings("timint", Nothing, 0) / 60000))
        Assert.True(CBool(ReminderScanner.Settings("scrol", Nothing, 0)))

        ' An interval that is not a number does not keep the rest from being saved.
        form.TextBox5.Text = ""
        form.TextBox2.Text = "other.example.org"
        form.Button2.PerformClick()
        Assert.Equal("other.example.org", ReminderScanner.Settings("srvr", Nothing, 0))
        Assert.False(IsNumeric(ReminderScanner.Settings("timint", Nothing, 0)))
    End Sub

    <Fact>
    Public Sub StartFindsTheNextReminderAndTimer1SendsItWhenDue()
        If Date.UtcNow.Second > 45 Then Threading.Thread.Sleep((62 - Date.UtcNow.Second) * 1000)
        Dim due As Date = Date.UtcNow.Date.AddHours(Date.UtcNow.Hour).AddMinutes(Date.UtcNow.Minute)
        Dim server As String() = StandIn(
            Line("jim", "Past", "old@example.org", due.AddHours(-1)),
            Line("jim", "Plain reminder", "Room 4", due.AddMinutes(10)),
            Line("jim", "Review", "carl@example.org", due.AddMinutes(30)),
            Line("jim", "Later", "dora@example.org", due.AddMinutes(60)),
            Line("joe", "Other user", "eve@example.org", due.AddMinutes(20)),
            Line("jim", "Call :) (bring notes)", "anna@example.org | bob@example.org", due))
        Dim form As Form1 = MainForm()
        form.TextBox1.Text = "jim"
        ' Entered with its scheme, which the search and the send both drop.
        form.TextBox2.Text = "http://" & server(0)
        form.TextBox3.Text = "tester"
        form.TextBox4.Text = "secret"
        form.TextBox6.Text = "example"
        form.TextBox5.Text = "0"
        form.Button2.PerformClick()
        ReminderScanner.NextRemTime = Nothing

        form.Button1.PerformClick()
        Assert.False(form.Button1.Enabled)
        Assert.Equal("15", form.TextBox5.Text)
        Assert.Equal(900000, form.Timer2.Interval)
        Assert.True(form.Timer1.Enabled And form.Timer2.Enabled)
        ' Past reminders, ones due this minute and ones with no address in their location are passed.
        Assert.Equal(due.AddMinutes(30).ToLocalTime(), ReminderScanner.NextRemTime)
        Assert.Equal("Next rem.: " & due.AddMinutes(30).ToLocalTime().ToString("dd.MM.yy - HH:mm"), form.Label8.Text)

        ' Once the time has come, Timer1 sends the reminder due this minute, then searches again.
        ReminderScanner.NextRemTime = due.ToLocalTime()
        Dim watch As Stopwatch = Stopwatch.StartNew()
        Do While ReminderScanner.NextRemTime <> due.AddMinutes(30).ToLocalTime() And watch.Elapsed.TotalSeconds < 30
            Application.DoEvents()
            Threading.Thread.Sleep(50)
        Loop
        form.Timer1.Stop()
        form.Timer2.Stop()
        Assert.InRange(watch.Elapsed.TotalSeconds, 0, 30)
        Dim mails As String() = Array.ConvertAll(Directory.GetFiles(server(1)), Function(f) File.ReadAllText(f))
        Array.Sort(mails)
        Assert.Equal(2, mails.Length)
        Assert.StartsWith("To: anna@example.org" & vbCrLf & "Subject: Call :)" & vbCrLf, mails(0))
        Assert.StartsWith("To: bob@example.org" & vbCrLf & "Subject: Call :)" & vbCrLf, mails(1))
        Assert.Contains(vbCrLf & "bring notes" & vbCrLf, mails(0))
    End Sub

    <Fact>
    Public Sub SearchOfAUserTheServerDoesNotKnowIsLoggedAsAnError()
        Dim form As Form1 = MainForm()
        ReminderScanner.Settings("srvr", StandIn(Line("jim", "Review", "carl@example.org", Date.UtcNow.AddHours(1)))(0), 1)
        Dim before As Date = ReminderScanner.NextRemTime
        ReminderScanner.ExchangeSearch("nobody")
        Dim row As ListViewItem = form.ListView1.Items(form.ListView1.Items.Count - 1)
        Assert.Equal({"nobody", "next reminder", "error.."}, {row.SubItems(1).Text, row.SubItems(2).Text, row.SubItems(4).Text})
        Assert.Contains("404", row.SubItems(3).Text)
        Assert.Equal(before, ReminderScanner.NextRemTime)
    End Sub

    <Fact>
    Public Sub CutSubCutsTheFirstBracketPairAfterItsOpening()
        Dim cut = Function(subject As String) DirectCast(ReminderScanner.CutSub(subject), String())
        Assert.Equal({"Call  now", "bring notes", Nothing}, cut("Call (bring notes) now"))
        Assert.Equal({"Call", Nothing, Nothing}, cut("Call"))
        Assert.Equal({"Call :)", "bring notes", Nothing}, cut("Call :) (bring notes)"))
        Assert.Equal({"Call (bring notes", Nothing, Nothing}, cut("Call (bring notes"))
    End Sub
End Class
