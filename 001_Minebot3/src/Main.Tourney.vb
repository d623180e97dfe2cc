' Runs a chat-driven cannon war tourney and exports a box of world blocks to a text file, with a
' few IRC and text-filter helpers. start_tourney resets stats and opens joining, player_join puts
' players on teams, and getkill parses each kill line, updates player and team counters and calls
' round_end once the kill limit is hit; leader and p_stats report the live state. The mode field
' set at start picks free-for-all or team logic in every tourney method. export walks the box
' between the corner fields, buffers non-empty blocks in blox, sets writename and then calls
' write_blox, which reads both.
Imports System.IO
Partial Public Class Main
    Inherits System.Windows.Forms.Form

    Public players As New List(Of player)
    ''' <summary>
    ''' Buffer of "x,y,z,block:" lines filled by export and emptied by write_blox.
    ''' </summary>
    Public blox As New List(Of String)
    ''' <summary>
    ''' Two opposite corners of the box used by export and findvol; either corner may hold the
    ''' larger value on any axis.
    ''' </summary>
    Public x1, x2, y1, y2, z1, z2 As Integer
    Public port As Integer
    Public sname As String
    ''' <summary>
    ''' Set by export just before write_blox reads it as the output file name.
    ''' </summary>
    Private writename As String
    Public tourney As Boolean
    ''' <summary>
    ''' Team kill totals, only added to in mode 1; red is team 1 and blue is team 2.
    ''' </summary>
    Public blueteam, redteam As Integer
    Public mode As Integer
    ''' <summary>
    ''' Team alternation flag for mode 1 joins; start_tourney does not reset it.
    ''' </summary>
    Public last As Integer


    ''' <summary>
    ''' Each jails entry is read as "x,y|z"; for example "10,20|30" gives x=10, y=20 and z=30, and
    ''' placeblock is then called with the arguments ordered x, z, y and block 1.
    ''' </summary>
    Sub closejail()
        If jails.Count = 0 Then
            updatebox("No Jails", Color.Red, False)
            Exit Sub
        End If
        For i = 0 To jails.Count - 1
            Dim data As String = jails(i)
            Dim x As Short = data.Substring(0, InStr(data, ",") - 1)
            data = data.Substring(InStr(data, ","), data.Length - InStr(data, ","))
            Dim y As Short = data.Substring(0, InStr(data, "|") - 1)
            data = data.Substring(InStr(data, "|"), data.Length - InStr(data, "|"))
            Dim z As Short = data.Substring(0, data.Length)
            data = data.Substring(InStr(data, ":"), data.Length - InStr(data, ":"))
            placeblock(x, z, y, 1, False, True)
        Next

    End Sub
    ''' <summary>
    ''' Expects lines shaped like "Alice Killed by Bob": the first word is the victim and the rest,
    ''' with "Killed by" and every space removed, is the killer, so that line gives victim Alice and
    ''' killer Bob.
    ''' </summary>
    Sub getkill(ByVal killstring As String)

        If Not tourney = True Then Exit Sub
        If joining = True Then Exit Sub
        If Not killstring.Contains("Killed by") Then Exit Sub
        Dim victimname As String = killstring.Substring(0, InStr(killstring, " ") - 1)
        killstring = killstring.Substring(InStr(killstring, " "), killstring.Length - InStr(killstring, " "))
        killstring = killstring.Replace("Killed by", "")
        killstring = killstring.Replace(" ", "")
        Dim killername As String = killstring
        Dim victim As player
        Dim killer As player
        victim = getbyname(victimname)
        killer = getbyname(killername)


        ' Team 0 means not joined, so kills involving anyone who did not join are ignored.
        If victim.team = 0 Or killer.team = 0 Then Exit Sub
        killer.kills += 1
        victim.deaths += 1
        If mode = 1 Then
            ' The killer's team is credited even when the victim is a teammate.
            If killer.team = 1 Then redteam += 1 Else blueteam += 1
        End If

        If mode = 0 Then
            ' The checks use exact counts, so each warning fires once, on the kill that reaches 14
            ' here or 19 below.
            If killer.kills = 14 Then SendMessage("&4LAST KILL WARNING!")

        End If

        If mode = 1 Then
            If blueteam = 19 Or redteam = 19 Then SendMessage("&4LAST KILL WARNING!")
        End If
        ' Counts repeat kills: the victim's last death was already by this same killer.
        If victim.lastdeath = killer.name Then killer.constreak += 1
        victim.streak = 0
        killer.streak += 1
        victim.lastdeath = killer.name
        killer.lastkill = victim.name

        If mode = 1 And victim.team = killer.team Then SendMessage("&2" & killer.name & ".. &4TEAMKILLER!")

        If mode = 1 Then
            ' Revenge means the killer was last killed by this victim; clearing lastdeath stops
            ' the same revenge from being announced again.
            If killer.lastdeath = victim.name Then SendMessage("&4REVENGE KILL!") : killer.lastdeath = ""
            ' round_end sets tourney to False, so the check at the top of getkill ignores any
            ' later kill lines.
            If blueteam = 20 Or redteam = 20 Then SendMessage("&4Kill Limit Reached! &fCease Fire!") : round_end()
        Else
            If killer.lastdeath = victim.name Then SendMessage("&4REVENGE KILL!") : killer.lastdeath = ""

            If killer.kills = 15 Then SendMessage("&4Kill limit reached! Cease fire!") : round_end()


        End If

    End Sub

    ''' <summary>
    ''' type 0 gives free-for-all (mode 0). Any other value gives red against blue (mode 1). Player
    ''' stats and team totals are reset, but the alternation flag is not.
    ''' </summary>
    Sub start_tourney(ByVal type As Integer)
        ' Clears every player's counters and team, so everyone has to join again for the new
        ' round.
        For Each row In players
            row.kills = 0
            row.team = 0
            row.constreak = 0
            row.deaths = 0
            row.lastdeath = ""
            row.lastkill = ""
            row.streak = 0


        Next
        blueteam = 0
        redteam = 0
        tourney = True
        joining = True
        SendMessage("&aCannon war tourney has begun, type !join to join. You have 30 seconds to join.")
        Timer1.Enabled = True
        If type = 0 Then
            SendMessage("&aRules: &7Free for all")
            SendMessage("&7No Teams, Achivements Disabled")
            SendMessage("&2Kills to win: &e15")
            mode = 0
        Else
            SendMessage("&aRules: &7Team game! Red Vs. Blue!")
            SendMessage("&4Your team will be assigned to you automatically.")
            SendMessage("&7Achivements Enabled, 25 kills team win")
            mode = 1
        End If

    End Sub

    Sub player_join(ByVal name As String)
        ' The "@" prefix with spaces stripped addresses the reply to that one player.
        If Not tourney = True Then SendMessage("@" & name.Replace(" ", "") & " Cannonwars not active") : Exit Sub
        If joining = False Then Exit Sub
        If mode = 0 Then
            Dim p As player
            p = getbyname(name)
            If Not p.team = 0 Then SendMessage("@" & name.Replace(" ", "") & " You already joined") : Exit Sub
            ' In free-for-all the team value only marks the player as joined, so getkill counts
            ' their kills.
            p.team = 1
            SendMessage(name & " Joined cannonwars")

        End If

        If mode = 1 Then
            Dim p As player
            p = getbyname(name)
            If Not p.team = 0 Then SendMessage("@" & name.Replace(" ", "") & " You already joined") : Exit Sub
            ' Alternates teams; with last still 0 the first player goes to Blue, the next to Red,
            ' and so on.
            If last = 1 Then
                last = 2
                p.team = 1
                SendMessage(name & " Joined the Red Team")
            Else
                last = 1
                p.team = 2
                SendMessage(name & " Joined the Blue Team")
            End If
        End If

    End Sub

    Sub p_stats(ByVal name As String)
        SendMessage("&cStats for " & name)
        Dim p As player
        p = getbyname(name)
        SendMessage("&cKills:&f " & p.kills)
        SendMessage("&cDeaths:&f " & p.deaths)
        SendMessage("&cStreak:&f " & p.streak)
        SendMessage("&cCon.Streak:&f " & p.constreak)
        SendMessage("&cLast Killed:&f " & p.lastkill)
        ' The team line is only shown for team games.
        If Not mode = 1 Then Exit Sub
        If p.team = 1 Then SendMessage("&cTeam: &fRed") Else SendMessage("&cTeam: &fBlue")


    End Sub
    Sub round_end()
        tourney = False
        SendMessage("&aCannonwars round is now over!")
        SendMessage("&4The Winner is...")
        ' Pauses two seconds before the winner is announced.
        Wait(2000)
        If mode = 0 Then
            Dim no As Integer = 0
            Dim name As String = ""
            For Each row In players
                ' A strict comparison keeps the earliest player in the list on ties; if nobody has
                ' a kill the name stays empty.
                If row.kills > no Then
                    name = row.name
                    no = row.kills
                End If

            Next
            SendMessage(UCase(name) & "!!!")
        Else

            If blueteam > redteam Then SendMessage("&1Blue Team!")
            If redteam > blueteam Then SendMessage("&4Red Team!")
            If redteam = blueteam Then SendMessage("No one! It was a tie!")

        End If

    End Sub

    Sub leader(ByVal name As String)
        If mode = 1 Then
            If blueteam > redteam Then SendMessage("@" & name & " the &9Blue Team&f is winning with " & blueteam & " kills.") : Exit Sub
            If redteam > blueteam Then SendMessage("@" & name & " the &4red Team&f is winning with " & redteam & " kills.") : Exit Sub
            If redteam = blueteam Then SendMessage("@" & name & " the teams are tied at " & blueteam & " kills.") : Exit Sub
        Else
            Dim no As Integer = 0
            Dim x As String = ""
            For Each row In players
                ' Same scan as in round_end: the first player with the highest kill count wins,
                ' and x stays empty when nobody has a kill.
                If row.kills > no Then
                    x = row.name
                    no = row.kills
                End If


            Next
            SendMessage("@" & name & " " & x & " is the current leader with " & no & " kills.")

        End If
    End Sub

    Sub export(ByVal name As String)

        Dim maxx, maxy, maxz, minx, miny, minz As Integer
        Dim newy As Integer
        Dim newx As Integer
        Dim newz As Integer
        Dim block As Integer

        minx = 0
        miny = 0
        minz = 0
        maxx = 0
        maxy = 0
        maxz = 0

        ' Sorts each axis so the loops below run from low to high whatever the corner order.
        If x1 > x2 Then maxx = x1 : minx = x2 Else maxx = x2 : minx = x1
        If y1 > y2 Then maxy = y1 : miny = y2 Else maxy = y2 : miny = y1
        If z1 > z2 Then maxz = z1 : minz = z2 Else maxz = z2 : minz = z1
        For cubex = minx To maxx

            For cubey = miny To maxy

                For cubez = minz To maxz

                    ' Offsets are relative to the minimum corner, so an exported box always starts
                    ' at 0,0,0.
                    newx = Math.Abs(CInt(cubex - minx))
                    newy = Math.Abs(CInt(cubey - miny))
                    newz = Math.Abs(CInt(cubez - minz))
                    block = CInt(getblock_2(cubex, cubey, cubez))

                    ' Block id 12 is written as 210 when sname contains "D3".
                    If block = 12 And sname.Contains("D3") Then block = 210

                    ' Empty blocks (id 0) are left out of the file.
                    If block <> 0 Then
                        ' Each block becomes one line, e.g. offset 1,0,2 with block 5 gives
                        ' "1,0,2,5:".
                        blox.Add(newx & "," & newy & "," & newz & "," & block & ":")
                    End If

                Next

            Next

        Next
        writename = name
        write_blox()
    End Sub

    ''' <summary>
    ''' Counts the inclusive box size. For example, spans of 4, 2 and 3 give 24.
    ''' </summary>
    Function findvol()
        ' The loop counts one for each point, which equals the product of the inclusive spans; the
        ' return type is Object because none is declared.
        Dim count As Integer

        Dim maxx, maxy, maxz, minx, miny, minz As Integer
        count = 0
        If x1 > x2 Then maxx = x1 : minx = x2 Else maxx = x2 : minx = x1
        If y1 > y2 Then maxy = y1 : miny = y2 Else maxy = y2 : miny = y1
        If z1 > z2 Then maxz = z1 : minz = z2 Else maxz = z2 : minz = z1
        For cubex = minx To maxx

            For cubey = miny To maxy

                For cubez = minz To maxz
                    count += 1

                Next

            Next

        Next
        Return count

    End Function

    Sub write_blox()
        Dim t As New RichTextBox
        Dim basedir As String = Path.GetFullPath("imports")
        ' Resolves the file inside the "imports" folder under the current directory, with the
        ' .mbot extension added.
        Dim target As String = Path.GetFullPath(Path.Combine(basedir, writename & ".mbot"))
        ' A name such as "..\x" resolves outside "imports" and fails this prefix test; the
        ' trailing separator also rejects sibling folders such as "imports2". In that case the
        ' buffer is dropped and nothing is written.
        If Not target.StartsWith(basedir.TrimEnd(Path.DirectorySeparatorChar) & Path.DirectorySeparatorChar, StringComparison.OrdinalIgnoreCase) Then
            blox.Clear()
            Exit Sub
        End If
        ' Deletes any existing file first so the export replaces it.
        If File.Exists(target) Then Kill(target)
        Dim sw As New IO.StreamWriter(target)

        For i = 0 To blox.Count - 1
            sw.WriteLine(blox(i))
            ' Lets the form keep handling events while a large export is written.
            Application.DoEvents()
        Next
        sw.Close()
        ' Emptied so the next export does not append to this one.
        blox.Clear()
    End Sub

    Private Sub IrcToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles IrcToolStripMenuItem.Click
        ' Each prompt shows the current value as its default, and the answers are saved as
        ' application settings for later runs.
        server = InputBox("Enter IRC server", "Irc Server", server)
        ircport = InputBox("Enter IRC port", "Irc port", ircport)
        channel = InputBox("Enter IRC Channel", "Irc Channel", channel)
        SaveSetting("SH", "Minebot", "Ircs", server)
        SaveSetting("SH", "Minebot", "Ircp", ircport)
        SaveSetting("SH", "Minebot", "IrcC", channel)
    End Sub

    Private Sub ircsock_Connected(ByVal sender As Object, ByVal e As Winsock_Orcas.WinsockConnectedEventArgs) Handles ircsock.Connected
        ' NICK and USER register the connection with the IRC server, and the channel is joined
        ' after them.
        send("NICK " & bname)
        send("USER " & bname & " 0 * :" & "MineBot")
        send("JOIN " & channel)
        ' Sets user mode +B on the bot's own nick.
        send("MODE " & bname & " +B")
    End Sub

    ''' <summary>
    ''' Keeps digits, anything isalpha accepts, space and the punctuation listed below, and drops
    ''' every other character; for example "a&amp;b:c" becomes "abc".
    ''' </summary>
    Function stripillegal(ByVal text As String)
        Dim newstring As String = ""
        Dim ch As Char

        For x = 0 To text.Length - 1
            ch = text.Chars(x)
            If Not IsNumeric(ch) Then
                If Not isalpha(ch) Then

                    ' This branch is left empty, so only the listed characters reach the Else and
                    ' are kept.
                    If ch <> "!" And ch <> "@" And ch <> "#" And ch <> "$" And ch <> "%" And ch <> "*" And ch <> "(" And ch <> ")" And ch <> "=" And ch <> "-" And ch <> "_" And ch <> "+" And ch <> "/" And ch <> "\" And ch <> "<" And ch <> ">" And ch <> "?" And ch <> "." And ch <> "," And ch <> " " Then
                    Else
                        newstring += ch
                    End If
                Else
                    newstring += ch
                End If
            Else
                newstring += ch
            End If

        Next

        Return newstring
    End Function
    ''' <summary>
    ''' Keeps the same set of characters as stripillegal, but the punctuation test is written
    ''' positively.
    ''' </summary>
    Function stripillegal2(ByVal text As String)
        Dim newstring As String = ""
        Dim ch As Char

        For x = 0 To text.Length - 1
            ch = text.Chars(x)
            If Not IsNumeric(ch) Then
                If Not isalpha(ch) Then

                    If ch = "!" Or ch = "@" Or ch = "#" Or ch = "$" Or ch = "%" Or ch = "*" Or ch = "(" Or ch = ")" Or ch = "=" Or ch = "-" Or ch = "_" Or ch = "+" Or ch = "/" Or ch = "\" Or ch = "<" Or ch = ">" Or ch = "?" Or ch = "." Or ch = "," Or ch = " " Then
                        newstring += ch
                    End If

                Else
                    newstring += ch
                End If
            Else
                newstring += ch
            End If

        Next

        Return newstring
    End Function
End Class
