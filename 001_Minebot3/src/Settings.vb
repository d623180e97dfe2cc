''' <summary>
''' Loads the admin list, command prefix and jail list from the saved "SH"/"Minebot" settings into
''' the text boxes, showing the stored "n,n,n" placeholder as an empty jail box. Saving writes the
''' boxes back and hands the parsed lists and prefix to the running Main. The connect button copies
''' port, bot name and password onto Main before opening its socket.
''' </summary>
Public Class Settings

    Private Sub Settings_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        TextBox1.Text = GetSetting("SH", "Minebot", "Admins", "")
        TextBox2.Text = GetSetting("SH", "Minebot", "Prefix", "!")
        TextBox3.Text = GetSetting("SH", "Minebot", "Jail", "")
        If TextBox3.Text = "n,n,n" Then TextBox3.Text = ""
        TextBox6.Text = Main.bname
    End Sub

    ''' <summary>
    ''' Stores the lists as Main_Load reads them (admins "a;b;", jails "x,y|z:", no jails "n,n,n")
    ''' and hands them to the running bot.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        SaveSetting("SH", "Minebot", "Admins", TextBox1.Text)
        SaveSetting("SH", "Minebot", "Prefix", TextBox2.Text)
        SaveSetting("SH", "Minebot", "Jail", If(TextBox3.Text = "", "n,n,n", TextBox3.Text))
        Main.admins.Clear()
        Main.admins.AddRange(TextBox1.Text.Split(New Char() {";"c}, StringSplitOptions.RemoveEmptyEntries))
        Main.jails.Clear()
        Main.jails.AddRange(TextBox3.Text.Split(New Char() {":"c}, StringSplitOptions.RemoveEmptyEntries))
        ' The empty-prefix fallback runs after the save, so the stored setting stays empty while
        ' the running bot gets "!".
        If TextBox2.Text = "" Then TextBox2.Text = "!"
        ' Any double quote in the prefix is doubled so the prefix stays a single quoted literal
        ' inside the evaluated text.
        Main.eval("cmd = " & Chr(34) & TextBox2.Text.Replace(Chr(34), Chr(34) & Chr(34)) & Chr(34))
        Me.Close()
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        ' Main.port is an Integer, so a non-numeric port box throws here.
        Main.port = TextBox5.Text
        Main.bname = TextBox6.Text
        Main.mpass = TextBox7.Text
        Main.Socket.Connect(TextBox4.Text, Main.port)
        Me.Close()
    End Sub
End Class
