Imports System.IO
Imports System.IO.Compression
Partial Public Class Main
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Message of the day, taken from the handshake packet.
    ''' </summary>
    Public motd As String
    ' The level as the server sent it: wire X, Y (height) and Z sizes, blocks at (Y * lz + Z) * lx + X.
    Private level() As Byte
    ''' <summary>
    ''' All three are set on level_end. setblock and getblock_2 compare y with lz and z with ly,
    ''' because the bot's y is the wire Z and its z is the wire height.
    ''' </summary>
    Private lx, ly, lz As Integer
    ''' <summary>
    ''' Collects the compressed chunks between level_init and level_end.
    ''' </summary>
    Private levelstream As MemoryStream
    ''' <summary>
    ''' Sixteen colours, indexed by the hex digit of an "&amp;" code and filled by loadcolors. While
    ''' this is Nothing, updatebox prints chat uncoloured.
    ''' </summary>
    Private chatcolors() As Color
    ' Packet sizes by id; 0 marks an id that getPType does not name.
    Private ReadOnly psize() As Integer = {131, 1, 1, 1028, 7, 0, 8, 74, 10, 7, 5, 4, 2, 66, 65, 2}

    Public Function getbytes(ByVal text As String) As Byte()
        Return System.Text.Encoding.ASCII.GetBytes(text)
    End Function
    ''' <summary>
    ''' A negative count means everything from start to the end of the array.
    ''' </summary>
    Public Function getstring(ByVal data() As Byte, Optional ByVal start As Integer = 0, Optional ByVal count As Integer = -1) As String
        If count < 0 Then count = data.Length - start
        Return System.Text.Encoding.ASCII.GetString(data, start, count)
    End Function
    ''' <summary>
    ''' Big-endian signed 16-bit. For example, bytes 255 and 254 give 65534, which becomes -2.
    ''' </summary>
    Private Function getshort(ByVal data() As Byte, ByVal start As Integer) As Integer
        Dim v As Integer = data(start) * 256 + data(start + 1)
        If v > 32767 Then v -= 65536
        Return v
    End Function
    ''' <summary>
    ''' Writes the inverse of getshort. For example, -2 is written as 255 and 254.
    ''' </summary>
    Private Sub putshort(ByVal data() As Byte, ByVal start As Integer, ByVal value As Integer)
        data(start) = (value >> 8) And 255
        data(start + 1) = value And 255
    End Sub

    ''' <summary>
    ''' Takes every whole packet from the front of buffer and acts on it. A part packet stays in
    ''' the buffer for the next arrival; bufferlength is always the bytes left.
    ''' </summary>
    Sub buffer_process()
        ' buffer(0) is always the id of the next packet. Its size in psize includes that id byte.
        Do While bufferlength > 0
            Dim ptype As String = getPType(buffer(0))
            If ptype Is Nothing Then
                ' An unknown id gives no size, so the rest cannot be split: it is dropped.
                bufferlength = 0
                Exit Sub
            End If
            Dim size As Integer = psize(buffer(0))
            ' A partial packet waits until more bytes arrive.
            If bufferlength < size Then Exit Sub
            Dim p(size - 1) As Byte
            Array.Copy(buffer, p, size)
            bufferlength -= size
            ' When nothing is left, rest(-1) declares an empty array, so buffer never holds stale
            ' bytes.
            Dim rest(bufferlength - 1) As Byte
            Array.Copy(buffer, size, rest, 0, bufferlength)
            buffer = rest
            Dim pl As player = Nothing
            ' For packets longer than one byte, p(1) is treated as the player id. Packet types
            ' that carry no id simply leave pl unused.
            If size > 1 Then pl = getbypid(p(1))
            Select Case ptype
                Case "handshake"
                    sname = getstring(p, 2, 64).Trim()
                    motd = getstring(p, 66, 64).Trim()
                    updatebox(" -- Connected to " & sname & " -- ", Color.Green, False)
                    updatebox(motd, Color.White, True)
                Case "ping"
                    ' A position is sent only if the keeper timer has set keepalive since the last
                    ' ping.
                    If keepalive Then sendpos() : keepalive = False
                Case "level_init"
                    ' A new level invalidates the known players as well as the old data.
                    levelstream = New MemoryStream()
                    players.Clear()
                    pList.Items.Clear()
                Case "level_data"
                    ' Bytes 1-2 give the chunk length, and the data itself starts at byte 3.
                    levelstream.Write(p, 3, getshort(p, 1))
                Case "level_end"
                    ' Wire order is X, then Y (the height), then Z.
                    lx = getshort(p, 1) : ly = getshort(p, 3) : lz = getshort(p, 5)
                    ReDim level(lx * ly * lz - 1)
                    levelstream.Position = 0
                    Dim gz As New GZipStream(levelstream, CompressionMode.Decompress)
                    ' The first four bytes hold the block count.
                    Dim head(3) As Byte
                    gz.Read(head, 0, 4)
                    Dim got As Integer = 0
                    ' Read may return fewer bytes than asked, so the loop keeps reading. If the
                    ' stream ends early, the remaining cells stay 0.
                    Do While got < level.Length
                        Dim n As Integer = gz.Read(level, got, level.Length - got)
                        If n = 0 Then Exit Do
                        got += n
                    Loop
                    gz.Close()
                    updatebox(" -- Level loaded: " & lx & "x" & ly & "x" & lz & " -- ", Color.Green, False)
                    ' The keeper timer being enabled marks the bot as connected; Main_Paint sends
                    ' positions only when it is.
                    keeper.Enabled = True
                Case "block_change"
                    ' Wire X, Y (height) and Z sit at bytes 1, 3 and 5. They are passed as (X, Z,
                    ' Y) to match the bot's convention, where z is the height.
                    setblock(getshort(p, 1), getshort(p, 5), getshort(p, 3), p(7))
                Case "add_player"
                    ' An existing entry with the same id is replaced, so a re-spawn does not
                    ' duplicate the player in the list.
                    If pl IsNot Nothing Then players.Remove(pl) : pList.Items.Remove(pl.name)
                    pl = New player()
                    pl.pid = p(1)
                    pl.name = getstring(p, 2, 64).Trim()
                    players.Add(pl)
                    pList.Items.Add(pl.name)
                    ' Spawn coordinates sit at bytes 66, 68 and 70 (wire X, Y, Z) and are
                    ' reordered as for block changes.
                    moveplayer(pl, getshort(p, 66), getshort(p, 70), getshort(p, 68), p(72), p(73), False)
                Case "teleport"
                    moveplayer(pl, getshort(p, 2), getshort(p, 6), getshort(p, 4), p(8), p(9), False)
                Case "full_move"
                    ' Positions here are deltas from the last known position, applied with
                    ' relative = True.
                    moveplayer(pl, convert_sbyte(p(2)), convert_sbyte(p(4)), convert_sbyte(p(3)), p(5), p(6), True)
                Case "move"
                    ' This packet type has no heading bytes. The bot's own myh and myp are passed
                    ' in, and moveplayer stores them only for id 255.
                    moveplayer(pl, convert_sbyte(p(2)), convert_sbyte(p(4)), convert_sbyte(p(3)), myh, myp, True)
                Case "orient"
                    If p(1) = 255 Then myh = p(2) : myp = p(3)
                Case "despawn"
                    If pl IsNot Nothing Then players.Remove(pl) : pList.Items.Remove(pl.name)
                Case "message"
                    ' Order of steps: show the text, log it, relay it to IRC, then hand it to
                    ' getkill and commands.
                    Dim text As String = getstring(p, 2, 64).TrimEnd()
                    updatebox(text, Color.White, True)
                    If logging Then log(text)
                    If irc = 2 Or irc = 3 Then ircmessage(nocolor(text))
                    getkill(text)
                    commands(text)
                Case "disconnect"
                    updatebox(" -- Disconnected: " & getstring(p, 1, 64).Trim() & " -- ", Color.DarkRed, False)
                Case "auth"
                    updatebox(" -- User type: " & p(1) & " -- ", Color.Blue, False)
            End Select
        Loop
    End Sub

    ''' <summary>
    ''' Puts a player at (x, y, z) in the bot's convention, or moves it by that much when
    ''' relative. Id 255 is the bot itself, whose position is also myx, myy, myz.
    ''' </summary>
    Private Sub moveplayer(ByVal pl As player, ByVal x As Integer, ByVal y As Integer, ByVal z As Integer, ByVal h As Integer, ByVal pitch As Integer, ByVal relative As Boolean)
        If pl Is Nothing Then Exit Sub
        If relative Then x += pl.x : y += pl.y : z += pl.z
        pl.x = x : pl.y = y : pl.z = z
        ' Keeping myx, myy and myz in step means the next sendpos or makeobj starts from where the
        ' server put the bot.
        If pl.pid = 255 Then myx = x : myy = y : myz = z : myh = h : myp = pitch
    End Sub

    Private Sub setblock(ByVal x As Integer, ByVal y As Integer, ByVal z As Integer, ByVal type As Byte)
        ' Out-of-range or pre-level writes are ignored. With lx = lz = 64, the cell (1, 2, 3)
        ' lands at (3*64 + 2)*64 + 1 = 12417.
        If level Is Nothing Or x < 0 Or y < 0 Or z < 0 Or x >= lx Or y >= lz Or z >= ly Then Exit Sub
        level((z * lz + y) * lx + x) = type
    End Sub

    ''' <summary>
    ''' The block at (x, y, z), z the height, from the bot's copy of the level; 0 outside it.
    ''' </summary>
    Public Function getblock_2(ByVal x As Integer, ByVal y As Integer, ByVal z As Integer) As Byte
        If level Is Nothing Or x < 0 Or y < 0 Or z < 0 Or x >= lx Or y >= lz Or z >= ly Then Return 0
        Return level((z * lz + y) * lx + x)
    End Function

    ''' <summary>
    ''' Writes packet 5 with coordinates in wire order (x, height z, y), then mode 0 to remove or 1
    ''' to place, then the type. For example, placeblock(10, 20, 5, ...) sends X = 10, Y = 5, Z =
    ''' 20. With update set, the local copy changes too, to air when removing.
    ''' </summary>
    Public Sub placeblock(ByVal x As Short, ByVal y As Short, ByVal z As Short, ByVal type As Byte, ByVal remove As Boolean, ByVal update As Boolean)
        Dim p(8) As Byte
        p(0) = 5
        putshort(p, 1, x)
        putshort(p, 3, z)
        putshort(p, 5, y)
        p(7) = If(remove, 0, 1)
        p(8) = type
        Socket.Send(p)
        If update Then setblock(x, y, z, If(remove, 0, type))
    End Sub

    ''' <summary>
    ''' Sends text as chat, 64 characters a packet, unless the bot is silent.
    ''' </summary>
    Public Sub SendMessage(ByVal text As String)
        If silence Then Exit Sub
        ' Text is split into 64-character packets, the last one space-padded. For example, 100
        ' characters are sent as 64 then 36. Characters outside ASCII are encoded as "?".
        Do While text <> ""
            Dim p(65) As Byte
            p(0) = 13
            p(1) = 255
            Array.Copy(getbytes(Mid(text, 1, 64).PadRight(64)), 0, p, 2, 64)
            Socket.Send(p)
            text = Mid(text, 65)
        Loop
    End Sub

    ''' <summary>
    ''' Packet 8 carries the position in wire order (x, height z, y) plus heading and pitch, low
    ''' byte only. The bot's own player entry is updated to match.
    ''' </summary>
    Private Sub sendpos()
        Dim p(9) As Byte
        p(0) = 8
        p(1) = 255
        putshort(p, 2, myx)
        putshort(p, 4, myz)
        putshort(p, 6, myy)
        p(8) = myh And 255
        p(9) = myp And 255
        Socket.Send(p)
        Dim me1 As player = getbypid(255)
        If me1 IsNot Nothing Then me1.x = myx : me1.y = myy : me1.z = myz
    End Sub

    ' Me.Refresh() after a move repaints the form, which sends the position while connected.
    Private Sub Main_Paint(ByVal sender As Object, ByVal e As PaintEventArgs) Handles Me.Paint
        If keeper.Enabled Then sendpos()
    End Sub

    Public Function getbypid(ByVal id As Integer) As player
        For Each pl As player In players
            If pl.pid = id Then Return pl
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Finds a player by name, ignoring &amp;-colour codes, spaces and case.
    ''' </summary>
    Public Function getbyname(ByVal name As String) As player
        For Each pl As player In players
            ' Two names match after removing "&" colour codes and spaces and lowering case. For
            ' example, "&aBob Smith" matches "bobsmith".
            If LCase(nocolor(pl.name).Replace(" ", "")) = LCase(nocolor(name).Replace(" ", "")) Then Return pl
        Next
        Return Nothing
    End Function

    Public Function nocolor(ByVal text As String) As String
        ' Removes "&" followed by exactly one hex digit, so "&z" is left in place.
        Return System.Text.RegularExpressions.Regex.Replace(text, "&[0-9a-fA-F]", "")
    End Function

    ''' <summary>
    ''' Adds one line to the output box in colour; with chat, each &amp;0 to &amp;f code paints what
    ''' follows it.
    ''' </summary>
    Public Sub updatebox(ByVal text As String, ByVal colour As Color, ByVal chat As Boolean)
        ' With chat on, the text is split at "&". For example, "&ahi &zok" gives "", "ahi " and
        ' "zok". "hi " prints in Lime, and "zok" has no hex code, so it prints as "&zok" in the
        ' current colour.
        Dim parts() As String = {text}
        If chat And chatcolors IsNot Nothing Then parts = text.Split("&"c)
        For i As Integer = 0 To parts.Length - 1
            Dim part As String = parts(i)
            If i > 0 Then
                Dim c As Integer = -1
                If part <> "" Then c = "0123456789abcdef".IndexOf(LCase(part.Chars(0)))
                If c >= 0 Then colour = chatcolors(c) : part = part.Substring(1) Else part = "&" & part
            End If
            ' The caret must be at the end before the colour is set, so that the appended part
            ' takes that colour.
            RichTextBox1.SelectionStart = RichTextBox1.TextLength
            RichTextBox1.SelectionColor = colour
            RichTextBox1.AppendText(part)
        Next
        RichTextBox1.AppendText(vbNewLine)
        RichTextBox1.ScrollToCaret()
    End Sub

    Sub loadcolors()
        chatcolors = New Color() {Color.Black, Color.DarkBlue, Color.DarkGreen, Color.DarkCyan, Color.DarkRed, Color.Purple, Color.Gold, Color.Silver,
            Color.Gray, Color.RoyalBlue, Color.Lime, Color.Cyan, Color.Red, Color.Magenta, Color.Yellow, Color.White}
    End Sub

    Sub loadcols()
        RichTextBox1.BackColor = Color.FromArgb(24, 24, 24)
    End Sub

    Public Sub log(ByVal text As String)
        ' The file is named relative to the working directory and is created on the first append.
        File.AppendAllText("chatlog.txt", text & vbNewLine)
    End Sub

    Public Sub fresize(ByVal w As Integer, ByVal h As Integer)
        Me.Size = New Size(w, h)
    End Sub

    ''' <summary>
    ''' line is "name: text". Text that starts with the script's cmd prefix is a command: join,
    ''' stats and leader for anyone, the rest for admins only.
    ''' </summary>
    Public Sub commands(ByVal line As String)
        ' For example, with cmd "!", the line "bob: !build house flip" gives name "bob", args
        ' {"build", "house", "flip"} and arg "house flip".
        If Not line.Contains(": ") Then Exit Sub
        Dim name As String = nocolor(line.Substring(0, line.IndexOf(": ")))
        Dim text As String = line.Substring(line.IndexOf(": ") + 2)
        Dim cmd As String = vbscript.Eval("cmd")
        If Not text.StartsWith(cmd) Then Exit Sub
        Dim args() As String = text.Substring(cmd.Length).Split(" "c)
        Dim arg As String = text.Substring(cmd.Length + args(0).Length).Trim()
        Select Case LCase(args(0))
            Case "join"
                player_join(name)
            Case "stats"
                p_stats(name)
            Case "leader"
                leader(name)
        End Select
        ' join, stats and leader run before this check. Admin status is an exact match on the name
        ' after colour codes are removed.
        If Not admins.Contains(name) Then Exit Sub
        ' pl is Nothing if the name is not among the known players. p1 and p2 read their
        ' coordinates from it.
        Dim pl As player = getbyname(name)
        Select Case LCase(args(0))
            Case "tourney"
                start_tourney(arg)
            Case "build"
                If args.Length > 1 AndAlso Not makeobj(args(1), args.Length > 2 AndAlso LCase(args(2)) = "flip") Then SendMessage("&cNo blueprint " & args(1))
            Case "p1"
                ' Corners are stored in block units, so 1/32-block positions are divided by 32.
                ' For example, 320 gives 10.
                x1 = pl.x \ 32 : y1 = pl.y \ 32 : z1 = pl.z \ 32
            Case "p2"
                x2 = pl.x \ 32 : y2 = pl.y \ 32 : z2 = pl.z \ 32
            Case "export"
                export(arg)
            Case "rotate"
                ' arg is converted implicitly, so it must be numeric text.
                wat = arg
                rotate()
            Case "openjail"
                openjail()
            Case "closejail"
                closejail()
            Case "addmodule"
                addmodule(arg)
            Case "reload"
                loadmodules()
            Case "eval"
                eval(arg)
            Case "eval2"
                eval2(arg)
            Case "irc"
                ' Any value above 0 (re)connects the IRC socket, and 0 or below closes it.
                irc = arg
                If irc > 0 Then ircsock.Connect(server, ircport) Else ircsock.Close()
        End Select
    End Sub
End Class
