Public Class ProtocolTests
    <Fact>
    Sub ConnectLoadsTheLevelAndListsPlayers()
        Run(Sub(f)
                Assert.Contains("==_Version " & f.version & "_==", Output(f))
                Connect(f)
                Assert.Equal("Test D3", f.sname)
                Assert.Contains("A plain local test server", Output(f))
                ' The test level is grass up to height 15 with air above, read in the bot's (x, y,
                ' height) order.
                Assert.Equal(2, f.getblock_2(5, 5, 15))
                Assert.Equal(0, f.getblock_2(5, 5, 16))
                Dim me1 = f.getbypid(255)
                Assert.Equal(New Integer() {f.myx, f.myy, f.myz}, {me1.x, me1.y, me1.z})
                ' 1040 = 32 * 32 + 16, the centre of block 32 in 32nds.
                Assert.Equal(32 * 32 + 16, f.myx)
            End Sub)
    End Sub

    <Fact>
    Sub OthersJoinMoveAndLeave()
        Run(Sub(f)
                Dim ann = WithAnn(f)
                ann.MoveTo(100, 200, 300)
                WaitFor(Function() f.getbyname("Ann").x = 100, "Ann's move")
                Dim pl = f.getbyname("Ann")
                ' MoveTo sends x, height, z while the bot stores x, y, height, so 200 and 300
                ' swap.
                Assert.Equal({100, 300, 200}, {pl.x, pl.y, pl.z})
                ann.Close()
                WaitFor(Function() Not f.pList.Items.Contains("Ann"), "Ann gone")
                Assert.Null(f.getbyname("Ann"))
            End Sub)
    End Sub

    <Fact>
    Sub ChatGoesOutAndComesInColour()
        Run(Sub(f)
                Dim ann = WithAnn(f)
                Type(f, "hello all")
                WaitFor(Function() ann.Chat().Contains("&fMinebot: hello all"), "the chat")
                ' Sending clears the Console box.
                Assert.Equal("", f.Console.Text)
                ' '&c' is a colour code, dropped from the text and turning 'there' red; '& ' is no
                ' code and stays.
                ann.Say("hi &cthere & co")
                WaitFor(Function() Output(f).Contains("Ann: hi there & co"), "Ann's chat")
                Assert.Equal(Color.White, ColourOf(f, "Ann: hi"))
                Assert.Equal(Color.Red, ColourOf(f, "there"))
            End Sub)
    End Sub

    <Fact>
    Sub LongTextGoesInPiecesOf64()
        ' Console output is captured, synchronized across threads, to count the chat pieces the
        ' bot prints.
        Dim said As New StringWriter, was = System.Console.Out
        System.Console.SetOut(TextWriter.Synchronized(said))
        Try
            Run(Sub(f)
                    Connect(f)
                    ' The numbers 10 to 39, each with 'abc', make 150 characters, sent as pieces
                    ' of 64, 64 and 22.
                    Dim text = String.Concat(Enumerable.Range(10, 30).Select(Function(i) i & "abc"))
                    Type(f, text)
                    ' 9 is the length of 'Minebot: '; TrimEnd drops trailing spaces before the
                    ' pieces are rejoined.
                    Dim pieces = Function() said.ToString().Split(CChar(vbLf)).Where(Function(l) l.StartsWith("Minebot: ")).Select(Function(l) l.Substring(9).TrimEnd()).ToList()
                    WaitFor(Function() pieces().Count = 3, "three pieces")
                    Assert.Equal(text, String.Concat(pieces()))
                End Sub)
        Finally
            System.Console.SetOut(was)
        End Try
    End Sub

    <Fact>
    Sub SilentStopsTheBotsChat()
        Run(Sub(f)
                Dim ann = WithAnn(f)
                f.SilentToolStripMenuItem.PerformClick()
                Type(f, "quiet")
                f.SilentToolStripMenuItem.PerformClick()
                Type(f, "loud")
                WaitFor(Function() ann.Chat().Contains("&fMinebot: loud"), "the chat")
                Assert.DoesNotContain("&fMinebot: quiet", ann.Chat())
            End Sub)
    End Sub

    <Fact>
    Sub ChatLoggingWritesTheLog()
        Run(Sub(f)
                Connect(f)
                ' The first click turns logging on and the second turns it off, so only the first
                ' line reaches the log.
                For Each s In {"&eIn the log", "&eNot in it"}
                    f.ChatLoggingToolStripMenuItem.PerformClick()
                    Srv.Say(s)
                    WaitFor(Function() Output(f).Contains(s.Substring(2)), s)
                Next
                Dim log = File.ReadAllLines("chatlog.txt")
                Assert.Equal(" -- Visual basic Minebot v3 Chat log -- ", log(0))
                ' The second log line is left unchecked; the logged line keeps its colour codes.
                Assert.Equal({"----", "&eIn the log", "---- End Chat Log ----"}, log.Skip(2))
            End Sub)
    End Sub

    <Fact>
    Sub MoveButtonsAndHeadingMoveTheBot()
        Run(Sub(f)
                Dim ann = WithAnn(f)
                ' x +4 (wire X), y -2 (wire Z), z +4 (wire Y, the height).
                For Each b In {f.Button2, f.Button2, f.Button2, f.Button5, f.Button4, f.Button3, f.Button3, f.Button6, f.Button6, f.Button6, f.Button7}
                    b.PerformClick()
                Next
                f.DomainUpDown1.SelectedIndex = 10
                f.DomainUpDown2.SelectedIndex = 20
                ' Byte 9 of packet 8 is the pitch, so this waits for the move carrying the new
                ' angles.
                WaitFor(Function() ann.Last(8) IsNot Nothing AndAlso ann.Last(8)(9) = 20, "the bot's move")
                ' X 1040 + 4, height 548 = 544 + 4, Z 1040 - 2, heading 10 and pitch 20; the id
                ' byte Ann receives is 0.
                Assert.Equal(Pk(8, 0, CShort(1044), CShort(548), CShort(1038), 10, 20), ann.Last(8))
            End Sub)
    End Sub

    <Fact>
    Sub PlayerListClickAddsTheName()
        Run(Sub(f)
                Connect(f)
                f.Console.Text = "hi "
                f.pList.SelectedItem = "Minebot"
                ' OnClick is protected, so reflection raises the click; the bot appends the
                ' selected name to the Console text.
                GetType(Control).GetMethod("OnClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(f.pList, {EventArgs.Empty})
                Assert.Equal("hi Minebot", f.Console.Text)
            End Sub)
    End Sub

    <Fact>
    Sub ArrowsWidenAndNarrowTheWindow()
        Run(Sub(f)
                Dim w = f.Width
                f.Button1.PerformClick()
                ' Button1 widens the form by 200 and shows <<; a second click undoes both.
                Assert.Equal({w + 200, "<<"}, {f.Width, f.Button1.Text})
                f.Button1.PerformClick()
                Assert.Equal({w, ">>"}, {f.Width, f.Button1.Text})
            End Sub)
    End Sub

    <Fact>
    Sub ReconnectDisconnectAndLostConnection()
        Run(Sub(f)
                Dim ann = WithAnn(f)
                ' Ann's spawns (id 7): herself, then the bot at each join; despawns (12): the bot's.
                Dim count = Function(id As Integer) ann.Got.ToArray().Count(Function(p) p(0) = id)
                ' Split returns one more part than there are 'Level loaded' lines, so loads(n)
                ' means n loads.
                Dim loads = Function(n As Integer) Split(Output(f), "Level loaded").Length = n + 1 AndAlso f.pList.Items.Contains("Minebot")
                f.ReconnectToolStripMenuItem.PerformClick()
                ' Reconnect gives a second load; Ann has seen three spawns: herself, then the bot
                ' on each load.
                WaitFor(Function() count(7) = 3 AndAlso loads(2) AndAlso f.pList.Items.Contains("Ann"), "back in")
                Assert.Equal({"Minebot", "Ann"}, f.pList.Items.Cast(Of String))
                f.DisconnectToolStripMenuItem.PerformClick()
                ' Two despawns: the reconnect and the disconnect each remove the bot.
                WaitFor(Function() count(12) = 2, "the bot gone")
                ann.Close()
                f.ReconnectToolStripMenuItem.PerformClick()
                ' Ann has left, so the third load lists only Minebot.
                WaitFor(Function() loads(3) AndAlso f.pList.Items.Count = 1, "back without Ann")
                Srv.Stop()
                WaitFor(Function() Output(f).Contains(" -- Lost Connection -- "), "Lost Connection")
                Assert.False(f.keeper.Enabled)
            End Sub)
    End Sub

    <Fact>
    Sub EmptyMppassIsNotLoggedInAndSendsNothing()
        Run(Sub(f)
                Dim c = Fake(f, "")
                WaitFor(Function() Output(f).Contains(" -- Not logged in -- "), "Not logged in")
                ' Pumps 200 ms, then checks that the fake server got no byte.
                Pump(200)
                Assert.Equal(0, c.Available)
            End Sub)
    End Sub

    ' Rule cases, against a fake server writing crafted arrivals.

    <Fact>
    Sub PacketsSplitAndJoinedInArrivals()
        Run(Sub(f)
                Dim c = Fake(f)
                ' The handshake is 131 bytes (id, version, two 64-byte strings, a byte); addMe,
                ' which spawns the bot as id 255, is 74.
                Dim hs = Pk(0, 7, "Fake D3", "Fake motd", 0), addMe = Pk(7, 255, "Minebot", CShort(1000), CShort(500), CShort(700), 10, 20)
                ' The bot keeps 1 byte, then 70; the third arrival completes the handshake and
                ' leaves 10 of addMe kept.
                Feed(f, c, hs.Take(1), 1)
                Feed(f, c, hs.Skip(1).Take(69), 70)
                Feed(f, c, hs.Skip(70).Concat(addMe.Take(10)), 10)
                Assert.Equal("Fake D3", f.sname)
                f.keepalive = True
                ' Ann starts at (100, height 200, 300), moves by -3,-2,-1 and -1,-128,5, and ends
                ' at x 96, height 70, y 304. The bot starts at (1000, 500, 700) and moves by
                ' -2,-4,6 and -1,-1,-1 to 997, 495, 705; packet 11 then sets heading 50 and pitch
                ' 60.
                Feed(f, c, Pk(addMe.Skip(10), Pk(7, 5, "Ann", CShort(100), CShort(200), CShort(300), 0, 0),
                    Pk(9, 5, -3, -2, -1, 1, 2), Pk(10, 5, -1, -128, 5), Pk(10, 255, -2, -4, 6), Pk(9, 255, -1, -1, -1, 30, 40),
                    Pk(11, 255, 50, 60), Pk(1), Pk(1), Pk(15, 100), Pk(14, "Kicked")), 0)
                Assert.Contains("Fake motd", Output(f))
                Assert.Contains(" -- User type: 100 -- ", Output(f))
                Assert.Contains(" -- Disconnected: Kicked -- ", Output(f))
                Assert.Equal({"Minebot", "Ann"}, f.pList.Items.Cast(Of String))
                Dim ann = f.getbyname("Ann"), me1 = f.getbypid(255)
                Assert.Equal({96, 304, 70}, {ann.x, ann.y, ann.z})
                Assert.Equal({997, 705, 495, 50, 60}, {f.myx, f.myy, f.myz, f.myh, f.myp})
                Assert.Equal({997, 705, 495}, {me1.x, me1.y, me1.z})
                ' Two pings while keepalive is set: the position goes once.
                Pump(200)
                ' Packet 8 goes back in wire order: X 997, height 495, Z 705.
                Assert.Equal(Pk(8, 255, CShort(997), CShort(495), CShort(705), 50, 60), Read(c, c.Available))
            End Sub)
    End Sub

    <Fact>
    Sub LevelInPiecesAndBlockChanges()
        Run(Sub(f)
                Dim c = Fake(f)
                ' Wire sizes X 3, Y (height) 4, Z 5; block (X, Y, Z) = (Y * 5 + Z) * 3 + X + 1.
                Dim m As New MemoryStream
                Using g As New Compression.GZipStream(m, Compression.CompressionMode.Compress, True)
                    ' The gzip data holds a big-endian length of 60, then the block bytes 1 to 60.
                    g.Write({0, 0, 0, 60}, 0, 4)
                    g.Write(Enumerable.Range(1, 60).Select(Function(i) CByte(i)).ToArray(), 0, 60)
                End Using
                ' Packet 3 carries one chunk: a Short length, the chunk padded to 1024 bytes and a
                ' percent byte, 1028 bytes in all.
                Dim gz = m.ToArray(), ld = Function(b As IEnumerable(Of Byte)) Pk(3, CShort(b.Count), b, New Byte(1023 - b.Count) {}, 50)
                ' all is 131 + 1 + 1028 + 1028 + 7 + 8 = 2203 bytes; packet 4 gives the sizes, and
                ' packet 6 sets wire (1, 2, 3) to 7.
                Dim all = Pk(Pk(0, 7, "Fake", "", 0), Pk(2), ld(gz.Take(40)), ld(gz.Skip(40)), Pk(4, CShort(3), CShort(4), CShort(5)), Pk(6, CShort(1), CShort(2), CShort(3), 7))
                ' 132 bytes of handshake and level start, then 500 of the first chunk, which the
                ' bot keeps.
                Feed(f, c, all.Take(632), 500)
                ' 528 bytes finish the first chunk; the other 1027 are all but one byte of the
                ' second.
                Feed(f, c, all.Skip(632).Take(1555), 1027)
                ' Of the last 16 bytes, one ends the second chunk and packets 4 and 6 take the
                ' rest, so nothing is kept.
                Feed(f, c, all.Skip(2187), 0)
                ' getblock_2(2, 4, 3) is wire (2, 3, 4): (3 * 5 + 4) * 3 + 2 + 1 = 60. (1, 2, 0)
                ' gives (0 * 5 + 2) * 3 + 2 = 8. (1, 3, 2) was 41 until packet 6 set it to 7.
                Assert.Equal({60, 8, 7}, {f.getblock_2(2, 4, 3), f.getblock_2(1, 2, 0), f.getblock_2(1, 3, 2)})
                ' Each read is one past an edge (x 3, y 5, height 4) or negative, and gives 0.
                Assert.Equal({0, 0, 0, 0}, {f.getblock_2(3, 0, 0), f.getblock_2(0, 5, 0), f.getblock_2(0, 0, 4), f.getblock_2(0, 0, -1)})
            End Sub)
    End Sub

    ''' <summary>Connects, then a second player Ann joins; the bot lists her.</summary>
    Private Shared Function WithAnn(f As Main) As Player2
        Connect(f)
        Dim ann As New Player2("Ann")
        WaitFor(Function() f.pList.Items.Contains("Ann"), "Ann in pList")
        Return ann
    End Function

    Private Shared Function ColourOf(f As Main, s As String) As Color
        ' Selects the last occurrence, so a repeated text checks the newest line.
        f.RichTextBox1.Select(f.RichTextBox1.Text.LastIndexOf(s), s.Length)
        Return f.RichTextBox1.SelectionColor
    End Function

    ''' <summary>A packet: a String as 64 padded bytes, a Short as two, bytes as they are, other numbers one byte.</summary>
    Private Shared Function Pk(ParamArray a() As Object) As Byte()
        Dim m As New MemoryStream
        For Each o In a
            If TypeOf o Is String Then
                m.Write(System.Text.Encoding.ASCII.GetBytes(CStr(o).PadRight(64)), 0, 64)
            ElseIf TypeOf o Is IEnumerable(Of Byte) Then
                Dim b = CType(o, IEnumerable(Of Byte)).ToArray()
                m.Write(b, 0, b.Length)
            ElseIf TypeOf o Is Short Then
                ' High byte first; And 255 keeps each byte in range for negative values.
                m.WriteByte((o >> 8) And 255) : m.WriteByte(o And 255)
            Else
                ' Only the low byte is kept, so -3 goes out as 253.
                m.WriteByte(o And 255)
            End If
        Next
        Return m.ToArray()
    End Function

    ''' <summary>Connects the bot to a fake server; with a mppass, its handshake is checked.</summary>
    Private Shared Function Fake(f As Main, Optional mppass As String = "pass") As TcpClient
        Dim l As New TcpListener(Net.IPAddress.Loopback, 0)
        l.Start()
        ' Port 0 lets the system choose; the bot is pointed at that port with the given mppass.
        Connect(f, mppass:=mppass, toPort:=CType(l.LocalEndpoint, Net.IPEndPoint).Port)
        Dim c = l.AcceptTcpClient()
        l.Stop()
        ' NoDelay sends each Feed write without Nagle delay.
        c.NoDelay = True
        If mppass <> "" Then
            ' The bot's handshake is 131 bytes: id 0, version 7, name, mppass and a final 7.
            WaitFor(Function() c.Available >= 131, "the handshake")
            Assert.Equal(Pk(0, 7, "Minebot", mppass, 7), Read(c, 131))
        End If
        Return c
    End Function

    Private Shared Function Read(c As TcpClient, n As Integer) As Byte()
        Dim b(n - 1) As Byte
        c.GetStream().Read(b, 0, n)
        Return b
    End Function

    ''' <summary>Writes one arrival; the bot keeps the bytes of a part packet, left.</summary>
    Private Shared Sub Feed(f As Main, c As TcpClient, data As IEnumerable(Of Byte), left As Integer)
        c.GetStream().Write(data.ToArray(), 0, data.Count)
        ' bufferlength is the bot's count of held bytes; reaching left shows the bot has taken in
        ' the arrival.
        WaitFor(Function() f.bufferlength = left, left & " bytes kept")
    End Sub
End Class
