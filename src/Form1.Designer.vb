<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form1
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.TextBox1 = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.TextBox2 = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.TextBox3 = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.TextBox4 = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.TextBox6 = New System.Windows.Forms.TextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.TextBox5 = New System.Windows.Forms.TextBox()
        Me.CheckBox1 = New System.Windows.Forms.CheckBox()
        Me.CheckBox2 = New System.Windows.Forms.CheckBox()
        Me.CheckBox3 = New System.Windows.Forms.CheckBox()
        Me.CheckBox4 = New System.Windows.Forms.CheckBox()
        Me.CheckBox5 = New System.Windows.Forms.CheckBox()
        Me.CheckBox6 = New System.Windows.Forms.CheckBox()
        Me.CheckBox7 = New System.Windows.Forms.CheckBox()
        Me.CheckBox8 = New System.Windows.Forms.CheckBox()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.Button3 = New System.Windows.Forms.Button()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.ListView1 = New System.Windows.Forms.ListView()
        Me.ColumnHeader1 = New System.Windows.Forms.ColumnHeader()
        Me.ColumnHeader2 = New System.Windows.Forms.ColumnHeader()
        Me.ColumnHeader3 = New System.Windows.Forms.ColumnHeader()
        Me.ColumnHeader4 = New System.Windows.Forms.ColumnHeader()
        Me.ColumnHeader5 = New System.Windows.Forms.ColumnHeader()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.Timer2 = New System.Windows.Forms.Timer(Me.components)
        Me.SuspendLayout()
        '
        'Label1 .. Label7, TextBox1 .. TextBox6
        '
        Me.Label1.Location = New System.Drawing.Point(12, 15)
        Me.Label1.Size = New System.Drawing.Size(95, 20)
        Me.Label1.Text = "Users:"
        Me.TextBox1.Location = New System.Drawing.Point(110, 12)
        Me.TextBox1.Size = New System.Drawing.Size(520, 20)
        Me.Label3.Location = New System.Drawing.Point(12, 43)
        Me.Label3.Size = New System.Drawing.Size(95, 20)
        Me.Label3.Text = "Server:"
        Me.TextBox2.Location = New System.Drawing.Point(110, 40)
        Me.TextBox2.Size = New System.Drawing.Size(200, 20)
        Me.Label4.Location = New System.Drawing.Point(12, 71)
        Me.Label4.Size = New System.Drawing.Size(95, 20)
        Me.Label4.Text = "User name:"
        Me.TextBox3.Location = New System.Drawing.Point(110, 68)
        Me.TextBox3.Size = New System.Drawing.Size(200, 20)
        Me.Label5.Location = New System.Drawing.Point(12, 99)
        Me.Label5.Size = New System.Drawing.Size(95, 20)
        Me.Label5.Text = "Password:"
        Me.TextBox4.Location = New System.Drawing.Point(110, 96)
        Me.TextBox4.Size = New System.Drawing.Size(200, 20)
        Me.TextBox4.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.Label6.Location = New System.Drawing.Point(12, 127)
        Me.Label6.Size = New System.Drawing.Size(95, 20)
        Me.Label6.Text = "Domain:"
        Me.TextBox6.Location = New System.Drawing.Point(110, 124)
        Me.TextBox6.Size = New System.Drawing.Size(200, 20)
        Me.Label7.Location = New System.Drawing.Point(12, 155)
        Me.Label7.Size = New System.Drawing.Size(95, 20)
        Me.Label7.Text = "Interval (min):"
        Me.TextBox5.Location = New System.Drawing.Point(110, 152)
        Me.TextBox5.Size = New System.Drawing.Size(60, 20)
        '
        'CheckBox1 .. CheckBox8
        '
        Me.CheckBox1.Location = New System.Drawing.Point(330, 40)
        Me.CheckBox1.Size = New System.Drawing.Size(150, 22)
        Me.CheckBox1.Text = "Log e-mails"
        Me.CheckBox2.Location = New System.Drawing.Point(330, 64)
        Me.CheckBox2.Size = New System.Drawing.Size(150, 22)
        Me.CheckBox2.Text = "Start automatically"
        Me.CheckBox3.Location = New System.Drawing.Point(330, 88)
        Me.CheckBox3.Size = New System.Drawing.Size(150, 22)
        Me.CheckBox3.Text = "More logging"
        Me.CheckBox4.Location = New System.Drawing.Point(330, 112)
        Me.CheckBox4.Size = New System.Drawing.Size(150, 22)
        Me.CheckBox4.Text = "Do not send (testing)"
        Me.CheckBox5.Location = New System.Drawing.Point(480, 40)
        Me.CheckBox5.Size = New System.Drawing.Size(160, 22)
        Me.CheckBox5.Text = "+/-12 h (testing)"
        Me.CheckBox6.Location = New System.Drawing.Point(480, 64)
        Me.CheckBox6.Size = New System.Drawing.Size(160, 22)
        Me.CheckBox6.Text = "Show error messages"
        Me.CheckBox7.Location = New System.Drawing.Point(480, 88)
        Me.CheckBox7.Size = New System.Drawing.Size(160, 22)
        Me.CheckBox7.Text = "Scroll the log"
        Me.CheckBox8.Location = New System.Drawing.Point(480, 112)
        Me.CheckBox8.Size = New System.Drawing.Size(160, 22)
        Me.CheckBox8.Text = "Send as calendar's user"
        '
        'Button1, Button2, Button3
        '
        Me.Button1.Location = New System.Drawing.Point(330, 150)
        Me.Button1.Size = New System.Drawing.Size(90, 24)
        Me.Button1.Text = "Start"
        Me.Button2.Location = New System.Drawing.Point(430, 150)
        Me.Button2.Size = New System.Drawing.Size(90, 24)
        Me.Button2.Text = "Save"
        Me.Button3.Location = New System.Drawing.Point(530, 150)
        Me.Button3.Size = New System.Drawing.Size(100, 24)
        Me.Button3.Text = "Delete settings"
        '
        'Label9 (searching), Label2 (sending), Label8 (next reminder)
        '
        Me.Label9.Location = New System.Drawing.Point(12, 185)
        Me.Label9.Size = New System.Drawing.Size(200, 20)
        Me.Label2.Location = New System.Drawing.Point(220, 185)
        Me.Label2.Size = New System.Drawing.Size(200, 20)
        Me.Label8.Location = New System.Drawing.Point(430, 185)
        Me.Label8.Size = New System.Drawing.Size(200, 20)
        '
        'ListView1
        '
        Me.ListView1.Anchor = CType(System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom _
            Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.ListView1.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader1, Me.ColumnHeader2, Me.ColumnHeader3, Me.ColumnHeader4, Me.ColumnHeader5})
        Me.ListView1.FullRowSelect = True
        Me.ListView1.Location = New System.Drawing.Point(12, 210)
        Me.ListView1.Size = New System.Drawing.Size(618, 240)
        Me.ListView1.View = System.Windows.Forms.View.Details
        Me.ColumnHeader1.Text = "Time"
        Me.ColumnHeader1.Width = 130
        Me.ColumnHeader2.Text = "User"
        Me.ColumnHeader2.Width = 90
        Me.ColumnHeader3.Text = "Recipient / result"
        Me.ColumnHeader3.Width = 150
        Me.ColumnHeader4.Text = "Subject / message"
        Me.ColumnHeader4.Width = 160
        Me.ColumnHeader5.Text = "Status"
        Me.ColumnHeader5.Width = 80
        '
        'Form1
        '
        Me.ClientSize = New System.Drawing.Size(642, 462)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.Label1, Me.TextBox1, Me.Label3, Me.TextBox2, _
            Me.Label4, Me.TextBox3, Me.Label5, Me.TextBox4, Me.Label6, Me.TextBox6, Me.Label7, Me.TextBox5, _
            Me.CheckBox1, Me.CheckBox2, Me.CheckBox3, Me.CheckBox4, Me.CheckBox5, Me.CheckBox6, Me.CheckBox7, _
            Me.CheckBox8, Me.Button1, Me.Button2, Me.Button3, Me.Label9, Me.Label2, Me.Label8, Me.ListView1})
        Me.Text = "ExchangeSmsScanner"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1, Label2, Label3, Label4, Label5, Label6, Label7, Label8, Label9 As System.Windows.Forms.Label
    Friend WithEvents TextBox1, TextBox2, TextBox3, TextBox4, TextBox5, TextBox6 As System.Windows.Forms.TextBox
    Friend WithEvents CheckBox1, CheckBox2, CheckBox3, CheckBox4, CheckBox5, CheckBox6, CheckBox7, CheckBox8 As System.Windows.Forms.CheckBox
    Friend WithEvents Button1, Button2, Button3 As System.Windows.Forms.Button
    Friend WithEvents ListView1 As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader1, ColumnHeader2, ColumnHeader3, ColumnHeader4, ColumnHeader5 As System.Windows.Forms.ColumnHeader
    Friend WithEvents Timer1, Timer2 As System.Windows.Forms.Timer
End Class
