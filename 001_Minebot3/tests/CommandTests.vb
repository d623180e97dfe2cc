''' <summary>
''' The bot's commands through Main: the owner types at the Console, players (Player2) chat, and the
''' server stand-in holds the level. Blocks are read back in wire order (x, height, z).
''' </summary>
Public Class CommandTests
    ''' <summary>
    ''' Writes four blueprint files into the build folder beside the loaded assembly. Each file is a
    ''' header line, one '#' line per block and rows of digits. The test then checks !build a flip
    ''' against one file, !build t against t, t_2 and t_3 as three layers, and a missing name.
    ''' </summary>
    <Fact>
    Sub BuildPlacesBlueprintsAtTheBot()
        ' makeobj reads My.Application.Info.DirectoryPath + "\build\", the folder of Minebot3.exe as
        ' loaded (under xunit its shadow copy).
        Dim dir = Path.Combine(Path.GetDirectoryName(GetType(Main).Assembly.Location), "build")
        ' made is taken before CreateDirectory, so Finally removes the folder only when this test
        ' created it; the blueprint files are deleted either way.
        Dim made = Not Directory.Exists(dir)
        Dim names = {"a", "t", "t_2", "t_3"}
        Dim files = {"#stone|#dirt|12 |2 1", "#gold|%2|111|1 1", "#brick| 1 |111", "#glass|#tnt|1 2|2 1"}
        ' ids(i) lists the block ids for the '#' lines of files(i) in order, so digit 1 is the
        ' first and 2 the second; files(1) has one '#' line, hence one id.
        Dim ids = {({1, 3}), ({41}), ({45}), ({20, 46})}
        Directory.CreateDirectory(dir)
        For i = 0 To 3
            ' Each '|' becomes CRLF, so files(0) is written as the lines &2,3:, #stone, #dirt, '12
            ' ' and '2 1', ending in a line break; Grid reads the same strings split on '|'.
            File.WriteAllText(Path.Combine(dir, names(i) & ".txt"), ("&2,3:|" & files(i) & "|").Replace("|", vbCrLf))
        Next
        Try
            Run(Sub(f)
                    Connect(f)
                    ' The bot stands at block (32, 17, 32). Flip: columns along x, the layer one
                    ' block back along z, rows down from the bot's height.
                    Type(f, "!build a flip")
                    ' Trace of row 0 '12 ': blocks (32,17,31) = 1, (33,17,31) = 3 and (34,17,31) =
                    ' 0; row 1 '2 1' is one lower at height 16 and gives 3, 0, 1.
                    Grid(Function(r, c) Srv.GetBlock(32 + c, 17 - r, 31), files(0), ids(0))
                    ' Positions are in 32nds of a block with the centre at +16: 1040 is block 32,
                    ' and 1136 = 35 * 32 + 16 is block 35, three columns past the start, where the
                    ' next build begins.
                    WaitFor(Function() f.getbypid(255).x = 1040 + 3 * 32, "the bot past the build")
                    ' Three files, layer n at x + n from the bot's new block x 35, columns along z.
                    Type(f, "!build t")
                    For n = 1 To 3
                        ' k copies n so each lambda captures its own value, not the loop variable.
                        Dim k = n
                        ' For n = 1, rows '111' and '1 1' must give 41 at (36,17,32), (36,17,33)
                        ' and (36,17,34), then 41, 0, 41 at height 16.
                        Grid(Function(r, c) Srv.GetBlock(35 + k, 17 - r, 32 + c), files(k), ids(k))
                    Next
                    Type(f, "!build nope")
                    WaitFor(Function() Output(f).Contains("Minebot: No blueprint nope"), "the missing blueprint told")
                End Sub)
        Finally
            For Each n In names : File.Delete(Path.Combine(dir, n & ".txt")) : Next
            If made Then Directory.Delete(dir)
        End Try
    End Sub

    ' The digit rows of one blueprint file against at(row, column): digit d is ids(d - 1), space air.
    Private Shared Sub Grid(at As Func(Of Integer, Integer, Byte), file As String, ids As Integer())
        ' Drops the '#' block lines and the '%' line, leaving the two digit rows; no segment here
        ' is empty, so l(0) always has a character.
        Dim rows = file.Split("|"c).Where(Function(l) Not "#%".Contains(l(0))).ToArray()
        ' Cell i is row i \ 3, column i Mod 3, so six cells cover a 2 x 3 grid; Val turns the
        ' digit into its number, and WaitFor polls until every placement matches.
        WaitFor(Function() Enumerable.Range(0, 6).All(
            Function(i) at(i \ 3, i Mod 3) = If(rows(i \ 3)(i Mod 3) = " "c, 0, ids(Val(rows(i \ 3)(i Mod 3)) - 1))), "blocks of " & file)
    End Sub

    ''' <summary>
    ''' With p1 at the low corner, each line is 'x,y,z,id:' as offsets from it, with z the height.
    ''' The height-15 layer is all grass (2). Above it, only the stone, brick and sand cells have
    ''' lines (the sand reads 210), so air cells are left out: 9 lines for 12 cells. Bob is stored
    ''' as the only admin, so his commands are obeyed.
    ''' </summary>
    <Fact>
    Sub P1P2ExportWritesTheRegion()
        Run(Sub(f)
                Connect(f)
                Assert.Equal({"0,0,0,2:", "0,0,1,1:", "0,1,0,2:", "1,0,0,2:", "1,0,1,45:", "1,1,0,2:", "2,0,0,2:", "2,1,0,2:", "2,1,1,210:"},
                             Region(f, False))
            End Sub, Sub() SaveSetting("SH", "Minebot", "Admins", "Bob;"))
    End Sub

    ''' <summary>
    ''' Picks the same box from the high corner first, then compares each Rotation.mbot the bot
    ''' writes with Turn applied to that export; 360 must give the export unchanged.
    ''' </summary>
    <Fact>
    Sub RotateTurnsANonCubeBoxAboutTheHeight()
        Run(Sub(f)
                Connect(f)
                Dim reg = Region(f, True)
                For Each deg In {90, 180, 270, 360}
                    Type(f, "!rotate " & deg)
                    Assert.Equal(Turn(reg, deg), File.ReadAllLines("imports/Rotation.mbot").OrderBy(Function(l) l))
                Next
            End Sub, Sub() SaveSetting("SH", "Minebot", "Admins", "Bob;"))
    End Sub

    ' Bob (an admin) puts stone, brick and sand on the grass, picks the 3 x 2 x 2 box x 20-22,
    ' y 40-41, z 15-16 (z the height) with p1 and p2, and exports it as reg.
    Private Shared Function Region(f As Main, highFirst As Boolean) As String()
        Dim bob = Join(f, "Bob")
        ' Packet 5 sets a block: id 5, Shorts X = b(0), height 16 and Z = b(1) as high/low byte
        ' pairs, mode 1, then the block id, so all three land just above the grass.
        For Each b In {({20, 40, 1}), ({21, 40, 45}), ({22, 41, 12})}
            bob.Send(New Byte() {5, 0, b(0), 0, 16, 0, b(1), 1, b(2)})
        Next
        ' getblock_2 takes (x, y, height); waiting for the last placement in the bot's level copy
        ' comes before the corners are picked.
        WaitFor(Function() f.getblock_2(22, 41, 16) = 12, "the sand")
        Dim lo = {20, 40, 15}, hi = {22, 41, 16}
        Dim c = If(highFirst, {hi, lo}, {lo, hi})
        For i = 0 To 1
            ' MoveTo takes x, height, y; for lo that is 656, 496, 1296, the centres of blocks 20,
            ' 15 and 40.
            bob.MoveTo(c(i)(0) * 32 + 16, c(i)(2) * 32 + 16, c(i)(1) * 32 + 16)
            ' + binds tighter than &, so this says !p1 and then !p2.
            bob.Say("!p" & i + 1)
        Next
        bob.Say("!export reg")
        ' The export is written under imports in the working directory; WaitFor polls until the
        ' file exists.
        WaitFor(Function() File.Exists("imports/reg.mbot"), "the export")
        Return File.ReadAllLines("imports/reg.mbot")
    End Function

    ' The exported 3 x 2 box turned by deg about the height axis (x toward y), sorted.
    Private Shared Function Turn(reg As String(), deg As Integer) As IEnumerable(Of String)
        Dim r As New List(Of String)
        For Each l In reg
            Dim v = l.TrimEnd(":"c).Split(","c).Select(AddressOf Integer.Parse).ToArray()
            Dim x = v(0), y = v(1)
            ' The box spans x 0-2 and y 0-1, so each turn adds a span to keep offsets
            ' non-negative. For example, (2,1,1,210) becomes (0,2) at 90, (0,0) at 180 and (1,0)
            ' at 270, and 360 leaves it as parsed.
            If deg = 90 Then x = 1 - v(1) : y = v(0)
            If deg = 180 Then x = 2 - v(0) : y = 1 - v(1)
            If deg = 270 Then x = v(1) : y = 2 - v(0)
            r.Add(x & "," & y & "," & v(2) & "," & v(3) & ":")
        Next
        ' Both sides are sorted alike, so the order the bot writes lines in does not matter.
        Return r.OrderBy(Function(l) l)
    End Function

    <Fact>
    Sub JailsFromTheSettingsCloseAndOpen()
        Run(Sub(f)
                Connect(f)
                Dim bob = Join(f, "Bob")
                ' "x,y|z" in wire order, y the height: one jail in the air, one in the ground.
                SaveSettings(f, admins:="Bob;", jails:="10,20|16:12,14|17:")
                bob.Say("!closejail")
                ' Closing sets both jail blocks to 1 and opening sets them to 0, in the air and in
                ' the ground alike.
                WaitFor(Function() Srv.GetBlock(10, 20, 16) = 1 AndAlso Srv.GetBlock(12, 14, 17) = 1, "the jails closed")
                bob.Say("!openjail")
                WaitFor(Function() Srv.GetBlock(10, 20, 16) = 0 AndAlso Srv.GetBlock(12, 14, 17) = 0, "the jails open")
            End Sub)
    End Sub

    ''' <summary>
    ''' Free-for-all (!tourney 0): only kills after the join window count, a 14th kill brings the
    ''' warning, and the 15th ends the round with the winner named.
    ''' </summary>
    <Fact>
    Sub FreeForAllTourney()
        Run(Sub(f)
                Connect(f)
                Dim bob = Join(f, "Bob"), cat = Join(f, "Cat")
                Type(f, "!tourney 0")
                bob.Say("!join") : Sees(bob, "Bob Joined cannonwars")
                Srv.Say("Bob Killed by Cat") ' in the join window: not counted
                cat.Say("!join") : Sees(bob, "Cat Joined cannonwars")
                f.Timer1.Interval = 1 ' the 30 s window ends now
                Sees(bob, "&4BEGIN FIRE")
                Type(f, "!join") ' too late
                ' "A Killed by B": B gets the kill, A the death; only joined players count.
                For i = 1 To 13 : Srv.Say("Bob Killed by Cat") : Next : Srv.Say("Minebot Killed by Cat")
                bob.Say("!leader") : Sees(bob, "@Bob Cat is the current leader with 13 kills.")
                Assert.Equal(0, Said(bob, "Minebot Joined cannonwars"))
                Srv.Say("Cat Killed by Bob") : Sees(bob, "&4REVENGE KILL!")
                Assert.Equal(0, Said(bob, "&4LAST KILL WARNING!"))
                ' Cat's 14th kill brings the warning, one short of the limit.
                Srv.Say("Bob Killed by Cat") : Sees(bob, "&4LAST KILL WARNING!")
                ' Bob has one kill and 14 deaths, 13 plus this one; the death in the join window
                ' was not counted.
                bob.Say("!stats") : Sees(bob, "&cKills:&f 1") : Sees(bob, "&cDeaths:&f 14")
                ' The 15th kill ends the round, and the winner is announced in capitals.
                Srv.Say("Bob Killed by Cat") : Sees(bob, "&4Kill limit reached! Cease fire!")
                Sees(bob, "CAT!!!")
            End Sub)
    End Sub

    ''' <summary>
    ''' Team mode (!tourney 1) scores per team: the warning comes at 19 team kills and the limit at
    ''' 20.
    ''' </summary>
    <Fact>
    Sub TeamTourney()
        Run(Sub(f)
                Connect(f)
                Dim bob = Join(f, "Bob"), cat = Join(f, "Cat"), dan = Join(f, "Dan")
                Type(f, "!tourney 1")
                ' Joiners alternate, blue first.
                bob.Say("!join") : Sees(bob, "Bob Joined the Blue Team")
                cat.Say("!join") : Sees(bob, "Cat Joined the Red Team")
                dan.Say("!join") : Sees(bob, "Dan Joined the Blue Team")
                bob.Say("!join") : Sees(bob, "@Bob You already joined")
                f.Timer1.Interval = 1
                Sees(bob, "&4BEGIN FIRE")
                ' A team kill still scores for the killer's team.
                Srv.Say("Dan Killed by Bob") : Sees(bob, "&2Bob.. &4TEAMKILLER!")
                Srv.Say("Bob Killed by Cat")
                ' Blue now has 2 (Dan's team kill and Cat) and Red has 1 (Bob).
                Srv.Say("Cat Killed by Bob") : Sees(bob, "&4REVENGE KILL!")
                bob.Say("!leader") : Sees(bob, "@Bob the &9Blue Team&f is winning with 2 kills.")
                bob.Say("!stats") : Sees(bob, "&cTeam: &fBlue")
                ' 17 more Blue kills reach 19, the warning.
                For i = 1 To 17 : Srv.Say("Cat Killed by Bob") : Next : Sees(bob, "&4LAST KILL WARNING!")
                Srv.Say("Cat Killed by Bob") : Sees(bob, "&4Kill Limit Reached! &fCease Fire!")
                Sees(bob, "&1Blue Team!")
                ' Back to 30 s, so the next round's join window stays open for the join below.
                f.Timer1.Interval = 30000
                ' The next round starts at 0 - 0 and the alternation goes on from the last joiner.
                Type(f, "!tourney 1")
                bob.Say("!leader") : Sees(bob, "@Bob the teams are tied at 0 kills.")
                ' Dan, the last joiner, was Blue, so Bob now goes Red.
                bob.Say("!join") : Sees(bob, "Bob Joined the Red Team")
            End Sub)
    End Sub

    ''' <summary>
    ''' one.vbs is named in minebot.ini and loads at start, where its onbotload sets state to
    ''' booted; !addmodule two.vbs then reloads the modules.
    ''' </summary>
    <Fact>
    Sub ModulesLoadAndEvalAnswers()
        Run(Sub(f)
                Assert.Contains("-Loaded " & Path.Combine(Bot.Dir, "one.vbs"), Output(f))
                Connect(f)
                Type(f, "!eval2 state") : Shows(f, "Return: booted")
                Type(f, "!addmodule two.vbs")
                Assert.Contains("=-=Module Added=-=", Output(f))
                Type(f, "!eval greet ""Bob""") : Shows(f, "Hello Bob")
                ' The reload added both files again (onbotload runs at start only).
                Type(f, "!eval2 state & sname") : Shows(f, "Return: topTest D3")
            End Sub, Sub()
                Put("minebot.ini", "script@one.vbs")
                Put("one.vbs", "Dim state|state = ""top""|Sub onbotload|state = ""booted""|End Sub".Replace("|", vbCrLf))
                Put("two.vbs", "Sub greet(who)|SendMessage ""Hello "" & who|End Sub".Replace("|", vbCrLf))
            End Sub)
    End Sub

    ' A line that is neither "#..." nor "script@..." stops reading minebot.ini; no module loads.
    <Fact>
    Sub AnIniLineOfNeitherKindStopsTheModules()
        ' The 'ab' line ends reading, so the script@ line after it never loads.
        Run(Sub(f) Assert.Empty(f.modules), Sub() Put("minebot.ini", "ab" & vbCrLf & "script@one.vbs"))
    End Sub

    <Fact>
    Sub IrcRelaysBothWaysAndAnswers()
        ' ircd stays Nothing until the setup lambda starts it, so Finally kills only a server that
        ' started.
        Dim ircd As Process = Nothing, ircPort = FreePort()
        Try
            Run(Sub(f)
                    Dim t As New Irc(ircPort)
                    ' 366 ends the server's NAMES reply, so the tester is in #mb before the bot
                    ' arrives.
                    t.Send("JOIN #mb") : t.Wait(" 366 ")
                    Connect(f)
                    Dim bob = Join(f, "Bob")
                    ' The pattern matches the server echoing the bot's JOIN under the nick
                    ' Minebot.
                    Type(f, "!irc 3") : t.Wait("^:Minebot!.* JOIN ", True)
                    bob.Say("hello irc") : t.Heard("Bob: hello irc")
                    ' Only letters, digits and the listed signs come through; lines other than PRIVMSG relay nothing.
                    t.Say("hi 'game'") : Sees(bob, "&4IRC:&e<tester> hi game")
                    ' +time must answer with a time as h:mm:ss or hh:mm:ss.
                    t.Say("+time") : t.Heard("\d{1,2}:\d\d:\d\d", True)
                    t.Say("+say echoed") : t.Heard("echoed")
                    t.Say("+ssay shouted") : Sees(bob, "shouted")
                    t.Say("+eval SendMessage ""evaled""") : Sees(bob, "evaled")
                    t.Say("+eval2 sname") : t.Heard("Return: Test D3")
                    t.Say("+help") : t.Heard("Commands are +time, +say, +ssay, +eval, +eval2, and +help.")
                    ' Said compares whole lines, so this counts relayed IRC lines with empty text;
                    ' JOIN, QUIT and other non-PRIVMSG lines must give none.
                    Assert.Equal(0, Said(bob, "&4IRC:&e"))
                    ' !irc 0 makes the bot leave, seen as its QUIT.
                    Type(f, "!irc 0") : t.Wait(" QUIT ")
                    t.Close()
                End Sub, Sub()
                    ' Server, port and channel the bot reads for !irc.
                    SaveSetting("SH", "Minebot", "Ircs", "127.0.0.1")
                    SaveSetting("SH", "Minebot", "Ircp", ircPort)
                    SaveSetting("SH", "Minebot", "IrcC", "#mb")
                    ' ngircd (Debian's package) on its own config; MaxPenaltyTime 0 lifts its flood delays.
                    Dim conf = Put("ngircd.conf", String.Join(vbLf, "[Global]", "Name = irc.test", "Listen = 127.0.0.1", "Ports = " & ircPort,
                        "[Limits]", "MaxPenaltyTime = 0", "[Options]", "DNS = no", "Ident = no", "PAM = no"))
                    ' -n keeps ngircd in the foreground so Kill stops it; -f points it at the
                    ' config written above.
                    ircd = Process.Start(New ProcessStartInfo("/usr/sbin/ngircd", "-n -f " & conf) With {
                        .UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True})
                    ' Reading both redirected streams keeps their pipes from filling and stalling
                    ' the server.
                    ircd.BeginOutputReadLine() : ircd.BeginErrorReadLine()
                End Sub)
        Finally
            If ircd IsNot Nothing Then ircd.Kill() : ircd.WaitForExit()
        End Try
    End Sub

    ''' <summary>
    ''' Only Ann is an admin, so Bob's !tourney and !closejail must change nothing, and the owner's
    ''' !nosuch must not answer in chat; the owner's own !closejail still works.
    ''' </summary>
    <Fact>
    Sub OthersAdminCommandsAndUnknownCommandsDoNothing()
        Run(Sub(f)
                Connect(f)
                Dim bob = Join(f, "Bob")
                bob.Say("!tourney 0") : bob.Say("!closejail")
                Type(f, "!nosuch")
                bob.Say("!stats") : Sees(bob, "&cStats for Bob")
                Assert.False(f.tourney)
                Assert.Equal(0, Srv.GetBlock(10, 20, 16))
                ' Every bot line Bob saw must carry &c right after the name, as the stats lines
                ' do.
                Assert.All(bob.Chat().Where(Function(l) l.StartsWith("&fMinebot:")), Sub(l) Assert.StartsWith("&fMinebot: &c", l))
                Type(f, "!closejail") : WaitFor(Function() Srv.GetBlock(10, 20, 16) = 1, "the owner's jail")
            End Sub, Sub()
                SaveSetting("SH", "Minebot", "Admins", "Ann;")
                SaveSetting("SH", "Minebot", "Jail", "10,20|16:")
            End Sub)
    End Sub

    ''' <summary>
    ''' Prefix '.' is stored first; SaveSettings later switches it to '?', and only commands with
    ''' the current prefix answer.
    ''' </summary>
    <Fact>
    Sub PrefixComesFromTheSettings()
        ' The leader name is empty while nobody joined, hence two spaces.
        Const Lead = "@Bob  is the current leader with 0 kills."
        Run(Sub(f)
                Connect(f)
                Dim bob = Join(f, "Bob")
                ' Under '.', !stats is ignored and .leader answers.
                bob.Say("!stats") : bob.Say(".leader") : Sees(bob, Lead)
                SaveSettings(f, prefix:="?")
                bob.Say(".stats") : bob.Say("?leader")
                ' .stats is now ignored and ?leader answers, which makes two leader lines.
                WaitFor(Function() Said(bob, Lead) = 2, "the second leader line")
                Assert.Equal(0, Said(bob, "&cStats for Bob"))
            End Sub, Sub() SaveSetting("SH", "Minebot", "Prefix", "."))
    End Sub

    ''' <summary>
    ''' 'Ann;Bob;' splits into two admins; 'Ann' without a trailing ';' fails to load and leaves the
    ''' list empty.
    ''' </summary>
    <Theory>
    <InlineData("Ann;Bob;", "Ann,Bob", "=-=-You have 2 admins-=-=")>
    <InlineData("Ann", "", "=-=-Error Loading admins-=-=")>
    Sub AdminsLoadFromTheSettings(stored As String, admins As String, line As String)
        Run(Sub(f)
                Assert.Equal(admins, String.Join(",", f.admins))
                Assert.Contains(line, Output(f))
            End Sub, Sub() SaveSetting("SH", "Minebot", "Admins", stored))
    End Sub

    Private Shared Function Join(f As Main, name As String) As Player2
        Dim p As New Player2(name)
        ' The Player2 connects when constructed; this returns once the bot lists the name.
        WaitFor(Function() f.pList.Items.Contains(name), name & " in pList")
        Return p
    End Function

    ' Waits until p has seen the bot say line.
    Private Shared Sub Sees(p As Player2, line As String)
        WaitFor(Function() Said(p, line) > 0, line)
    End Sub

    Private Shared Function Said(p As Player2, line As String) As Integer
        ' Counts exact lines from the bot, so lines with extra text do not match.
        Return p.Chat().Where(Function(l) l = "&fMinebot: " & line).Count()
    End Function

    Private Shared Sub Shows(f As Main, line As String)
        WaitFor(Function() Output(f).Contains("Minebot: " & line), line)
    End Sub

    ' Connection → Connect opens Settings; tab 0 filled in and saved.
    Private Shared Sub SaveSettings(f As Main, Optional admins$ = Nothing, Optional prefix$ = Nothing, Optional jails$ = Nothing)
        f.ConnectToolStripMenuItem.PerformClick()
        Dim s = Global.Minebot_3.My.MyProject.Forms.Settings
        s.TabControl1.SelectedIndex = 0
        If admins IsNot Nothing Then s.TextBox1.Text = admins
        If prefix IsNot Nothing Then s.TextBox2.Text = prefix
        If jails IsNot Nothing Then s.TextBox3.Text = jails
        ' Button1 saves, so the bot uses the new values from here on.
        s.Button1.PerformClick()
    End Sub

    Private Shared Function FreePort() As Integer
        Dim l As New TcpListener(Net.IPAddress.Loopback, 0)
        ' Port 0 lets the system choose a free port; the listener stops at once so ngircd can bind
        ' it.
        l.Start() : FreePort = CType(l.LocalEndpoint, Net.IPEndPoint).Port : l.Stop()
    End Function

    ' A raw IRC client, registered as "tester"; it keeps every line it gets.
    Private Class Irc
        Private tcp As TcpClient
        Private ReadOnly lines As New List(Of String)

        Sub New(port As Integer)
            ' ngircd may still be starting, so connecting is retried until it succeeds.
            WaitFor(Function()
                        Try
                            tcp = New TcpClient("127.0.0.1", port) : Return True
                        Catch ex As SocketException
                            Return False
                        End Try
                    End Function, "ngircd up")
            ' A background thread stores incoming lines and never keeps the test process alive.
            Call New Threading.Thread(AddressOf Read) With {.IsBackground = True}.Start()
            Send("NICK tester") : Send("USER tester 0 * :t")
            ' 001 is the server's welcome after registration.
            Wait(" 001 ")
        End Sub

        Private Sub Read()
            Dim r As New StreamReader(tcp.GetStream())
            ' The read throws once Close shuts the socket, which ends the thread quietly.
            Try
                Dim l = r.ReadLine()
                Do While l IsNot Nothing
                    ' lines is shared with Wait on the test thread, hence the lock.
                    SyncLock lines : lines.Add(l) : End SyncLock
                    l = r.ReadLine()
                Loop
            Catch
            End Try
        End Sub

        Sub Say(text As String)
            Send("PRIVMSG #mb :" & text)
        End Sub

        Sub Heard(text As String, Optional pattern As Boolean = False)
            Wait("PRIVMSG #mb :" & text, pattern)
        End Sub

        Sub Send(line As String)
            Dim b = Text.Encoding.ASCII.GetBytes(line & vbCrLf)
            tcp.GetStream().Write(b, 0, b.Length)
        End Sub

        ' Waits for a line that holds text (or matches it, as a pattern).
        Sub Wait(text As String, Optional pattern As Boolean = False)
            WaitFor(Function()
                        SyncLock lines
                            Return lines.Any(Function(l) If(pattern, System.Text.RegularExpressions.Regex.IsMatch(l, text), l.Contains(text)))
                        End SyncLock
                    End Function, text)
        End Sub

        Sub Close()
            tcp.Close()
        End Sub
    End Class
End Class
