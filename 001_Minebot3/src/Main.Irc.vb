Imports System.Text.Encoding
Imports System.Data
Imports System.Drawing.Color
Imports System.IO.Compression
Partial Public Class Main
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Relay mode, set by the "irc" command. Values 1 and 3 pass IRC chat into the game. Values 2
    ''' and 3 pass game chat to IRC, and 0 disconnects.
    ''' </summary>
    Private irc As Integer
    Friend WithEvents ircsock As Winsock_Orcas.Winsock

    ''' <summary>
    ''' Matches only A to Z in either case. An empty string returns False, but any input longer than
    ''' one character returns the String "Too Long", so the result is not always Boolean.
    ''' </summary>
    Public Function isalpha(ByVal letter As String)
        'This function checks if a character is in the alphabet. It is not case-sensitive

        If letter.Length > 1 Then Return "Too Long"
        'Could return a False (but it's not very descriptive. True False is good enough for most functions
        If letter = "A" Or letter = "a" Then Return True
        If letter = "B" Or letter = "b" Then Return True
        If letter = "C" Or letter = "c" Then Return True
        If letter = "D" Or letter = "d" Then Return True
        If letter = "E" Or letter = "e" Then Return True
        If letter = "F" Or letter = "f" Then Return True
        If letter = "G" Or letter = "g" Then Return True
        If letter = "H" Or letter = "h" Then Return True
        If letter = "I" Or letter = "i" Then Return True
        If letter = "J" Or letter = "j" Then Return True
        If letter = "K" Or letter = "k" Then Return True
        If letter = "L" Or letter = "l" Then Return True
        If letter = "M" Or letter = "m" Then Return True
        If letter = "N" Or letter = "n" Then Return True
        If letter = "O" Or letter = "o" Then Return True
        If letter = "P" Or letter = "p" Then Return True
        If letter = "Q" Or letter = "q" Then Return True
        If letter = "R" Or letter = "r" Then Return True
        If letter = "S" Or letter = "s" Then Return True
        If letter = "T" Or letter = "t" Then Return True
        If letter = "U" Or letter = "u" Then Return True
        If letter = "V" Or letter = "v" Then Return True
        If letter = "W" Or letter = "w" Then Return True
        If letter = "X" Or letter = "x" Then Return True
        If letter = "Y" Or letter = "y" Then Return True
        If letter = "Z" Or letter = "z" Then Return True
        Return False
    End Function
    ''' <summary>
    ''' Rotation angle in degrees, read by rotate. Only 90, 180, 270 and 360 fill the turned array.
    ''' Any other value leaves it all zero, so no blocks are queued.
    ''' </summary>
    Public wat As Integer
    ''' <summary>
    ''' Each arrival is handled as one string. A PING is answered at once. A PRIVMSG becomes
    ''' "&lt;nick&gt; text", is relayed into the game, and may run a "+" command.
    ''' </summary>
    Private Sub ircsock_DataArrival(ByVal sender As System.Object, ByVal e As Winsock_Orcas.WinsockDataArrivalEventArgs) Handles ircsock.DataArrival
        Dim data = ircsock.Get(Of String)
        Dim person As String = ""
        Dim message As String = ""
        Dim final As String = ""
        If data.Contains(" ") Then
            If data.StartsWith("PING") Then
                ' Echoes the text after the first colon. For example, "PING :abc" is answered with
                ' "PONG :abc".
                Dim msg = data.Substring(data.IndexOf(":") + 1, data.Length - (data.IndexOf(":") + 1))
                send("PONG :" & msg)
            Else 'different type of message recieved
                ' The second word decides the message type. For example, ":bob!u@h PRIVMSG #c :hi"
                ' loses its leading colon, the nick is "bob" (before "!"), and the message is "hi"
                ' (after the next colon).
                If data.Substring(data.IndexOf(" ") + 1).StartsWith("PRIVMSG") Then
                    Dim data_split As String() = Nothing
                    data = data.Remove(0, 1)
                    data_split = data.Split("!"c)
                    person = data_split(0)
                    message = data.Substring(data.IndexOf(":") + 1, data.Length - (data.IndexOf(":") + 1))
                    final = "<" + person + "> " + message
                End If
                ' Any line that is not a PRIVMSG leaves final empty, so the test below relays
                ' nothing for it.
                final = final.TrimEnd(Chr(0))
                final = final.Replace(vbCr, "")
                final = final.Replace(vbLf, "")
                final = stripillegal2(final)
                If final <> "" And (irc = 1 Or irc = 3) Then
                    ' A message starting with "#" keeps a leading "#" in front of the in-game
                    ' line.
                    If message.StartsWith("#") Then
                        SendMessage("#&4IRC:&e" & final)
                    Else
                        SendMessage("&4IRC:&e" & final)
                    End If
                    ' When a space is present, the command keeps its trailing space. For example,
                    ' "+say hi" gives IndexOf(" ") = 4 and Substring(1, 4) = "say ", which is why
                    ' those cases end in a space. "+time" gives "time", but "+time x" gives "time
                    ' ", which matches no case.
                    If message.StartsWith("+") Then
                        Dim command As String
                        If message.Contains(" ") Then
                            command = message.Substring(1, message.IndexOf(" "))
                        Else
                            command = message.Substring(1).TrimEnd(Chr(0)).Trim()
                        End If
                        Select Case command
                            Case "time"
                                ircmessage(TimeOfDay)
                            Case "say "
                                ' Everything after the first space is the argument.
                                Dim msg As String = message.Substring(message.IndexOf(" ") + 1, message.Length - (message.IndexOf(" ") + 1))
                                ircmessage(msg)
                            Case "ssay "
                                Dim msg As String = message.Substring(message.IndexOf(" ") + 1, message.Length - (message.IndexOf(" ") + 1))
                                SendMessage(msg)
                            Case "eval "
                                Dim msg As String = message.Substring(message.IndexOf(" ") + 1, message.Length - (message.IndexOf(" ") + 1))
                                eval(msg)
                            Case "eval2 "
                                Dim msg As String = message.Substring(message.IndexOf(" ") + 1, message.Length - (message.IndexOf(" ") + 1))
                                irceval2(msg)
                            Case "help"
                                ircmessage("Minebot IRC Client. Version 1.5")
                                ircmessage("Only functional to relay and send messages between irc and minecraft servers")
                                ircmessage("Commands are +time, +say, +ssay, +eval, +eval2, and +help.")
                        End Select
                    End If
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Every line is terminated with CRLF and sent as UTF-8 bytes.
    ''' </summary>
    Public Sub send(ByVal msg As String)
        'sends msg
        msg = msg + vbCrLf
        Dim bytes() As Byte
        bytes = UTF8.GetBytes(msg)
        ircsock.Send(bytes)
    End Sub
    Public Sub ircmessage(ByVal text As String)
        send("PRIVMSG " & channel & " :" & text)
    End Sub
    ''' <summary>
    ''' Copies the box between the two stored corners from the bot's level copy into region. It then
    ''' turns the box about the height axis by wat degrees and queues each non-air block into blox,
    ''' relative to the box origin, before write_blox.
    ''' </summary>
    Public Sub rotate()
        Dim vol As Integer = findvol()
        Dim region(vol - 1) As Byte
        Dim turned(vol - 1) As Byte
        Dim xc As Integer = 0
        Dim yc As Integer = 0
        Dim zc As Integer = 0
        Dim bltype As Integer
        Dim xloop As Integer
        Dim yloop As Integer
        Dim zloop As Integer
        Dim newxc As Integer
        Dim newyc As Integer
        Dim index As Integer
        Dim xadd As Integer
        Dim yadd As Integer
        Dim zadd As Integer
        Dim lx As Integer = 0
        Dim hx As Integer = 0
        Dim ly As Integer = 0
        Dim hy As Integer = 0
        Dim lz As Integer = 0
        Dim hz As Integer = 0
        ' The corners may come in any order, so low and high bounds are taken for each axis.
        If x1 > x2 Then
            hx = x1
            lx = x2
        Else
            hx = x2
            lx = x1
        End If
        If y1 > y2 Then
            hy = y1
            ly = y2
        Else
            hy = y2
            ly = y1
        End If
        If z1 > z2 Then
            hz = z1
            lz = z2
        Else
            hz = z2
            lz = z1
        End If
        ' Sizes are inclusive. For example, x1 = 5 and x2 = 3 give lx = 3, hx = 5 and xc = 3.
        xc = hx - lx + 1
        yc = hy - ly + 1
        zc = hz - lz + 1
        xadd = lx
        yadd = ly
        zadd = lz
        For x As Integer = lx To hx
            For y As Integer = ly To hy
                For z As Integer = lz To hz
                    xloop = Math.Abs(xadd - x)
                    yloop = Math.Abs(yadd - y)
                    zloop = Math.Abs(zadd - z)
                    bltype = getblock_2(x, y, z)
                    ' When the server name contains "D3", block 12 is stored as 210 instead.
                    If bltype = 12 And sname.Contains("D3") Then bltype = 210
                    ' x varies fastest, then y, then z. For example, with xc = 3 and yc = 2, the
                    ' cell (1, 1, 0) lands at (0*2 + 1)*3 + 1 = 4.
                    index = (zloop * yc + yloop) * xc + xloop
                    region(index) = bltype
                Next
            Next
        Next
        ' The turned box swaps its x and y sizes at 90 and 270 degrees.
        newxc = xc
        newyc = yc
        ' At 90 and 270 degrees the turned box swaps its x and y sizes. For example, a 3-by-2
        ' footprint becomes 2-by-3.
        If wat = 90 Or wat = 270 Then newxc = yc : newyc = xc
        For z As Integer = 0 To zc - 1
            For y As Integer = 0 To yc - 1
                For x As Integer = 0 To xc - 1
                    bltype = region((z * yc + y) * xc + x)
                    Select Case wat
                        Case 90
                            ' At 90 degrees, new x = yc-1-y and new y = x. With xc = 3 and yc = 2,
                            ' cell (0, 0) moves to (1, 0). 270 uses new x = y and new y = xc-1-x,
                            ' and 360 copies unchanged.
                            turned((z * newyc + x) * newxc + yc - 1 - y) = bltype
                        Case 180
                            turned((z * newyc + yc - 1 - y) * newxc + xc - 1 - x) = bltype
                        Case 270
                            turned((z * newyc + xc - 1 - x) * newxc + y) = bltype
                        Case 360
                            turned((z * newyc + y) * newxc + x) = bltype
                    End Select
                Next
            Next
        Next
        ' Entries take the form "x,y,z,type:" with z as the layer. Cells holding 0 (air) are
        ' skipped.
        For x As Integer = 0 To newxc - 1
            For y As Integer = 0 To newyc - 1
                For z As Integer = 0 To zc - 1
                    index = (z * newyc + y) * newxc + x
                    If Not turned(index) = 0 Then
                        blox.Add(x & "," & y & "," & z & "," & turned(index) & ":")
                    End If
                Next
            Next
        Next
        writename = "Rotation"
        write_blox()
    End Sub
    ''' <summary>
    ''' The link's data is handed to Process.Start, which opens it with the system's default
    ''' handler.
    ''' </summary>
    Private Sub LinkLabel1_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel1.LinkClicked
        Dim sInfo As New ProcessStartInfo(e.Link.LinkData.ToString)
        Process.Start(sInfo)
    End Sub
End Class
