''' <summary>
''' Window that drives ReminderScanner: Button1 starts scanning, Button2 saves the fields as
''' settings, and Button3 deletes them. Afterwards Timer2 repeats the search, while Timer1 polls the
''' shared ReminderScanner.NextRemTime and starts the send once that time passes.
''' </summary>
Public Class Form1

    Private Sub Button1_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Button1.Click
        ReminderScanner.StartScan()
    End Sub

    Private Sub Button2_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Button2.Click
        ' A third argument of 1 writes the value under the key; 0 reads it back, as the tests do.
        ReminderScanner.Settings("usrlst", TextBox1.Text, 1)
        ReminderScanner.Settings("srvr", TextBox2.Text, 1)
        ReminderScanner.Settings("usa", TextBox3.Text, 1)
        ReminderScanner.Settings("usb", TextBox4.Text, 1)
        ReminderScanner.Settings("usc", TextBox6.Text, 1)
        ' Minutes are stored as milliseconds; anything not numeric is stored as typed and reads
        ' back as 1.
        If IsNumeric(TextBox5.Text) Then
            ReminderScanner.Settings("timint", CDec(TextBox5.Text) * 60000, 1)
        Else
            ReminderScanner.Settings("timint", TextBox5.Text, 1)
        End If
        ReminderScanner.Settings("log", CheckBox1.Checked, 1)
        ReminderScanner.Settings("auto", CheckBox2.Checked, 1)
        ReminderScanner.Settings("scrol", CheckBox7.Checked, 1)
        ReminderScanner.Settings("sendas", CheckBox8.Checked, 1)
    End Sub

    Private Sub Button3_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Button3.Click
        Try
            ' Removes every setting under this name at once; a failure only shows a message.
            DeleteSetting("Exchange Calendary Scanner")
        Catch ex As Exception
            MsgBox("Delete settings: " & ex.Message)
        End Try
    End Sub

    Private Sub Timer1_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles Timer1.Tick
        If ReminderScanner.NextRemTime <> Nothing AndAlso Now >= ReminderScanner.NextRemTime Then
            ' Cleared before sending, so later ticks do nothing until a new time is set and a
            ' reminder is not sent twice.
            ReminderScanner.NextRemTime = Nothing
            ReminderScanner.ExchangeStartSend()
        End If
    End Sub

    Private Sub Timer2_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles Timer2.Tick
        ReminderScanner.ExchangeStartSearch()
    End Sub

    Private Sub Form1_FormClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs) Handles Me.FormClosed
        Application.Exit()
    End Sub
End Class
