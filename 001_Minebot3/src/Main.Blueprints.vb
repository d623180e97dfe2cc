' Partial class of the main form holding the bot's manual controls, a blueprint builder and
' startup helpers. Button and menu handlers change shared fields (the myx/myy/myz position, myh,
' myp, silence, logging, joining) that other code reads, and call Refresh after each position
' change. makeobj reads a text blueprint from the build folder, turns "#" material names into ids
' with blocka, and places blocks next to the position of the player from getbypid(255), then moves
' myx/myy/myz past the finished object. loadsettings merges script paths from minebot.ini into a
' list kept with GetSetting/SaveSetting before calling loadmodules, and openjail turns stored jail
' strings into block placements.
Imports System.Threading
Imports System.IO
Imports Winsock_Orcas
Partial Public Class Main
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Position fields moved in steps of 2 by the arrow buttons and overwritten by makeobj when a
    ''' build finishes; myh and myp come from the two up-down controls.
    ''' </summary>
    Public myx, myy, myz, myh, myp As Integer
    Public silence As Boolean
    Public logging As Boolean

    Public joining As Boolean

    ''' <summary>
    ''' Four-integer Win32 declaration; the one-argument SendMessage calls with chat text below
    ''' cannot match it and bind to another overload.
    ''' </summary>
    Public Declare Ansi Function SendMessage Lib "user32.dll" Alias "SendMessageA" (ByVal hWnd As IntPtr, ByVal msg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Integer

    Friend WithEvents Console As System.Windows.Forms.TextBox
    Friend WithEvents pList As System.Windows.Forms.ListBox
    Friend WithEvents ChatLoggingToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents Button1 As System.Windows.Forms.Button

    ''' <summary>
    ''' The button caption records the panel state: "&gt;&gt;" widens the form by 200 pixels through
    ''' fresize, "&lt;&lt;" narrows it back, so the two sizes stay paired.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        If Button1.Text = ">>" Then

            fresize(Me.Size.Width + 200, Me.Size.Height)
            Button1.Text = "<<"
        Else
            Button1.Text = ">>"
            fresize(Me.Size.Width - 200, Me.Size.Height)

        End If
    End Sub
    Private Sub SilentToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SilentToolStripMenuItem.Click
        If silence = True Then
            silence = False

        Else
            silence = True
        End If

    End Sub

    ''' <summary>
    ''' Each arrow button shifts one coordinate by 2 and redraws so the shown position follows the
    ''' field.
    ''' </summary>
    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        myx = myx + 2
        Me.Refresh()
    End Sub

    ''' <summary>
    ''' The up-down text is converted implicitly to Integer on assignment, so the items must be
    ''' numeric.
    ''' </summary>
    Private Sub DomainUpDown1_SelectedItemChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DomainUpDown1.SelectedItemChanged
        myh = DomainUpDown1.Text
        Me.Refresh()
    End Sub

    Private Sub DomainUpDown2_SelectedItemChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DomainUpDown2.SelectedItemChanged
        myp = DomainUpDown2.Text
        Me.Refresh()
    End Sub

    Private Sub Button5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button5.Click
        myx = myx - 2
        Me.Refresh()
    End Sub

    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click

        myy = myy - 2
        Me.Refresh()
    End Sub

    Private Sub Button4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4.Click
        myy = myy + 2
        Me.Refresh()
    End Sub

    Private Sub Button6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button6.Click
        myz = myz + 2
        Me.Refresh()
    End Sub

    Private Sub Button7_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button7.Click
        myz = myz - 2
        Me.Refresh()
    End Sub

    ''' <summary>
    ''' Turning logging on writes a three-line header (title, time, separator) through log; turning
    ''' it off writes a closing line after the flag is cleared.
    ''' </summary>
    Private Sub ChatLoggingToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ChatLoggingToolStripMenuItem.Click
        If logging = False Then
            ChatLoggingToolStripMenuItem.Checked = True
            logging = True
            Me.log(" -- Visual basic Minebot v3 Chat log -- ")
            Me.log(TimeOfDay)
            Me.log("----")
        Else
            ChatLoggingToolStripMenuItem.Checked = False
            logging = False
            Me.log("---- End Chat Log ----")
        End If
    End Sub
    Private Sub pList_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles pList.Click
        ' Clicking a player name appends it to the console text, so a name can be inserted while
        ' typing.
        If (Not (pList.SelectedItem = Nothing)) Then
            Console.Text = (Console.Text + pList.SelectedItem)
        End If
    End Sub
    Private Sub Button8_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button8.Click
        Dim cmd As String
        ' The command prefix is read by evaluating cmd in the vbscript object, so scripts can
        ' change it at run time.
        cmd = vbscript.Eval("cmd")
        If Console.Text.StartsWith(cmd) = True Then
            ' The bot's own name is added to admins once, so commands typed here pass as a chat
            ' line "bname: text" from an admin.
            If admins.Contains(bname) = False Then
                admins.Add(bname)
            End If

            commands(bname + ": " + Console.Text)
            Console.Clear()
        Else
            SendMessage(Console.Text)
            Console.Clear()
        End If
    End Sub
    Private Sub ConnectToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ConnectToolStripMenuItem.Click
        Settings.Show()
        Settings.TabControl1.SelectedIndex = 1
    End Sub

    Private Sub ReconnectToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ReconnectToolStripMenuItem.Click
        ' Reconnect closes and then opens the same socket; the order matters because Connect is
        ' made on the closed socket.
        Socket.Close()
        Socket.Connect()
    End Sub

    Private Sub DisconnectToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DisconnectToolStripMenuItem.Click
        Socket.Close()
    End Sub

    ''' <summary>
    ''' Maps a block id 0 to 49 to its name; any other id gives "error". With no As clause, both
    ''' lookup functions return Object.
    ''' </summary>
    Public Function blockb(ByVal block As Integer)
        Select Case block
            Case 0
                Return "air"
            Case 1
                Return "stone"
            Case 2
                Return "grass"
            Case 3
                Return "dirt"
            Case 4
                Return "cobble stone"
            Case 5
                Return "wood"
            Case 6
                Return "plant"
            Case 7
                Return "rock"
            Case 8
                Return "water"
            Case 9
                Return "still water"
            Case 10
                Return "lava"
            Case 11
                Return "still lava"
            Case 12
                Return "sand"
            Case 13
                Return "gravel"
            Case 14
                Return "gold ore"
            Case 15
                Return "iron ore"
            Case 16
                Return "coal"
            Case 17
                Return "tree"
            Case 18
                Return "leaves"
            Case 19
                Return "sponge"
            Case 20
                Return "glass"
            Case 21
                Return "red cloth"
            Case 22
                Return "orange cloth"
            Case 23
                Return "yellow cloth"
            Case 24
                Return "light green cloth"
            Case 25
                Return "green cloth"
            Case 26
                Return "blue green cloth"
            Case 27
                Return "cyan cloth"
            Case 28
                Return "blue cloth"
            Case 29
                Return "purple cloth"
            Case 30
                Return "indigo cloth"
            Case 31
                Return "violet cloth"
            Case 32
                Return "magenta cloth"
            Case 33
                Return "pink cloth"
            Case 34
                Return "black cloth"
            Case 35
                Return "gray cloth"
            Case 36
                Return "white cloth"
            Case 37
                Return "yellow flower"
            Case 38
                Return "red flower"
            Case 39
                Return "brown shroom"
            Case 40
                Return "red shroom"
            Case 41
                Return "gold"
            Case 42
                Return "iron"
            Case 43
                Return "double stair"
            Case 44
                Return "stair"
            Case 45
                Return "brick"
            Case 46
                Return "tnt"
            Case 47
                Return "books"
            Case 48
                Return "mossy cobble stone"
            Case 49
                Return "obsidian"
            Case Else

                Return "error"
        End Select
    End Function
    ''' <summary>
    ''' Inverse of blockb; the name is lowercased first, so "Gold Ore" and "gold ore" both give 14,
    ''' and any unknown name gives 1 (the id blockb names "stone").
    ''' </summary>
    Public Function blocka(ByVal text As String)
        text = LCase(text)

        Select Case (text)
            Case "air"
                Return 0
            Case "stone"
                Return 1
            Case "grass"
                Return 2
            Case "dirt"
                Return 3
            Case "cobble stone"
                Return 4
            Case "wood"
                Return 5
            Case "plant"
                Return 6
            Case "rock"
                Return 7
            Case "water"
                Return 8
            Case "still water"
                Return 9
            Case "lava"
                Return 10
            Case "still lava"
                Return 11
            Case "sand"
                Return 12
            Case "gravel"
                Return 13
            Case "gold ore"
                Return 14
            Case "iron ore"
                Return 15
            Case "coal"
                Return 16
            Case "tree"
                Return 17
            Case "leaves"
                Return 18
            Case "sponge"
                Return 19
            Case "glass"
                Return 20
            Case "red cloth"
                Return 21
            Case "orange cloth"
                Return 22
            Case "yellow cloth"
                Return 23
            Case "light green cloth"
                Return 24
            Case "green cloth"
                Return 25
            Case "blue green cloth"
                Return 26
            Case "cyan cloth"
                Return 27
            Case "blue cloth"
                Return 28
            Case "purple cloth"
                Return 29
            Case "indigo cloth"
                Return 30
            Case "violet cloth"
                Return 31
            Case "magenta cloth"
                Return 32
            Case "pink cloth"
                Return 33
            Case "black cloth"
                Return 34
            Case "gray cloth"
                Return 35
            Case "white cloth"
                Return 36
            Case "yellow flower"
                Return 37
            Case "red flower"
                Return 38
            Case "brown shroom"
                Return 39
            Case "red shroom"
                Return 40
            Case "gold"
                Return 41
            Case "iron"
                Return 42
            Case "double stair"
                Return 43
            Case "stair"
                Return 44
            Case "brick"
                Return 45
            Case "tnt"
                Return 46
            Case "books"
                Return 47
            Case "mossy cobble stone"
                Return 48
            Case "obsidian"
                Return 49
            Case Else
                Return 1
        End Select
    End Function
    ''' <summary>
    ''' Builds a blueprint from build\name.txt, starting at the position of the player from
    ''' getbypid(255). It returns False if the file is missing or lacks the "&amp;" header, and True
    ''' after every layer file is placed.
    ''' </summary>
    Public Function makeobj(ByVal name As String, Optional ByVal flip As Boolean = False)
        Dim me1 As player = getbypid(255)
        Dim blocknumber As Integer = -1
        Dim sizex As Integer = 0
        ' Material slots 0 to 9, indexed by digit characters in row text; slot 1 starts as 1 and
        ' is what "X" uses, slot 0 is never assigned and stays 0.
        Dim materials(9) As Byte
        materials(1) = 1
        Dim mat As Integer = 0
        Dim multi As Boolean = False
        ' Layer count plus 1; each "%n" line in any layer file read adds n, and layers keep
        ' loading until layer equals this sum.
        Dim skipsum As Integer = 1
        Dim layer As Integer = 1
        Dim idata As Integer = 0
        Dim xx As Short = me1.x
        Dim yy As Short = me1.y
        Dim zz As Short = me1.z
    ' Each layer file re-enters here; mat and blocknumber reset so "#" lines refill slots from 1
    ' and rows restart at 0, while materials, skipsum, layer and the start position carry over.
    restart:
        mat = 0
        blocknumber = -1
        Dim headerread As Boolean = False
        If Not IO.File.Exists(My.Application.Info.DirectoryPath + "\build\" + name + ".txt") Then
            Return False
        End If
        Dim file As StreamReader
        file = New StreamReader(My.Application.Info.DirectoryPath + "\build\" + name + ".txt")
        Dim text As String

        Do While Not file.EndOfStream
            text = file.ReadLine()

            ' Lines starting with "-" are skipped both before and after the header.
            If text.StartsWith("-") Then

            ElseIf headerread = False Then
                If Not text.StartsWith("&") Then
                    file.Close()
                    Return False
                Else : idata = text.Substring(1, (InStr(text, ",")) - 2)
                    sizex = text.Substring((InStr(text, ",")), (InStr(text, ":") - InStr(text, ",")) - 1)
                    sizex = sizex - 1
                    headerread = True
                End If
            Else

                If text.StartsWith("%") Then
                    multi = True
                    Dim value As Integer = text.Substring(1, text.Length - 1)
                    skipsum = skipsum + value
                ElseIf text.StartsWith("#") Then
                    ' Each "#name" line fills the next slot from 1, so the first one replaces the
                    ' default stone in slot 1, the second fills slot 2, and so on.
                    Dim replaceblock As Byte = blocka(text.Substring(1, text.Length - 1))
                    mat = mat + 1

                    materials(mat) = replaceblock
                Else
                    blocknumber = blocknumber + 1
                    ' Rows past index idata are ignored; with idata 5 only rows 0 to 5 are built.
                    If blocknumber > idata Then
                        GoTo nextline
                    End If
                    For xs = 0 To (sizex)
                        Dim stts As String
                        ' A row shorter than the width makes Substring throw, so every column from
                        ' that point is skipped instead of placed.
                        Try
                            stts = text.Substring(xs, 1)
                        Catch ex As Exception
                            GoTo nextcolumn
                        End Try
                        Dim bl As String = text.Substring(xs, 1)

                        ' "S" and space place nothing, "X" uses slot 1, and any other character
                        ' must be a digit 0 to 9 to index materials.
                        Select Case bl

                            Case "S"
                            Case " "
                            Case "X"
                                If flip = False Then
                                    ' Positions are integer-divided by 32. Unflipped, the layer
                                    ' steps along x, the column along y and the row downward in z.
                                    ' From xx=320, yy=640, zz=160, layer 1, column 2, row 0 this
                                    ' gives (11, 22, 5); flipped it gives (12, 19, 5).
                                    placeblock(CShort(xx \ 32 + layer), CShort(yy \ 32 + xs), CShort(zz \ 32 - blocknumber), materials(1), False, True)
                                Else
                                    placeblock(CShort(xx \ 32 + xs), CShort(yy \ 32 - layer), CShort(zz \ 32 - blocknumber), materials(1), False, True)
                                End If
                            Case Else


                                If flip = False Then
                                    placeblock(CShort(xx \ 32 + layer), CShort(yy \ 32 + xs), CShort(zz \ 32 - blocknumber), materials(CType(text.Substring(xs, 1), Integer)), False, True)
                                Else
                                    placeblock(CShort(xx \ 32 + xs), CShort(yy \ 32 - layer), CShort(zz \ 32 - blocknumber), materials(CType(text.Substring(xs, 1), Integer)), False, True)

                                End If


                        End Select
nextcolumn:
                    Next
nextline:
                End If
            End If
        Loop

        file.Close()
        ' Extra layers load from name_2, name_3 and so on. With "%2" in the first file and none
        ' later, skipsum is 3, so name_2 and then name_3 are read.
        If multi = True Then
            If Not layer = skipsum Then
                If layer = 1 Then
                    layer = layer + 1
                    name = name + "_" + CStr(layer)
                    GoTo restart
                End If
                ' Strips the old "_n" suffix before adding the next one, so "house_2" becomes
                ' "house_3" instead of "house_2_3".
                name = name.Substring(0, name.Length - Len("_" + CStr(layer)))
                layer = layer + 1
                name = name + "_" + CStr(layer)
                GoTo restart
            End If
        End If

        ' Moves the stored position past the object by the header width times 32: width 8 gives
        ' 256, added to y when unflipped and to x when flipped.
        If flip = False Then
            Dim updatex = sizex + 1
            updatex = updatex * 32
            myx = xx
            myy = yy + updatex
            myz = zz
            Refresh()
        Else
            Dim updatex = sizex + 1
            updatex = updatex * 32
            myx = xx + updatex
            myy = yy
            myz = zz
            Refresh()
        End If
        Return True
    End Function
    ''' <summary>
    ''' One-shot timer: it sends two chat lines, clears joining and disables itself, so it fires
    ''' once each time it is enabled.
    ''' </summary>
    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        SendMessage("&aJoining disabled")
        SendMessage("&4BEGIN FIRE")
        joining = False

        Timer1.Enabled = False
    End Sub


    ''' <summary>
    ''' Sets keepalive on every tick of keeper.
    ''' </summary>
    Private Sub keeper_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles keeper.Tick
        keepalive = True
    End Sub

    ''' <summary>
    ''' Busy-waits on a Stopwatch while pumping Application.DoEvents, so the form keeps handling
    ''' events and other handlers can run during the wait.
    ''' </summary>
    Sub Wait(ByVal Milliseconds As Integer)
        Dim sw As New Stopwatch

        sw.Start()
        Do While sw.ElapsedMilliseconds < Milliseconds
            Application.DoEvents()
        Loop
        sw.Stop()
    End Sub


    ''' <summary>
    ''' Merges "script@path" lines from minebot.ini into the stored "mods" list, then calls
    ''' loadmodules; it passes True when the ini is missing, has a line of another kind, or fails to
    ''' read, and False only after a full read.
    ''' </summary>
    Sub loadsettings()


        Dim settings As String
        Dim paths As String = ""
        If Not IO.File.Exists("minebot.ini") Then
            updatebox("Settings file is non-existent", Color.Red, False)

            loadmodules(True)
            Exit Sub
        End If
        settings = GetSetting("SH", "Minebot", "mods", "")
        Dim file As StreamReader
        file = New StreamReader("minebot.ini")
        Dim text As String = ""

        Do
            If file.EndOfStream = True Then
                paths = settings + paths
                SaveSetting("SH", "Minebot", "mods", paths)
                loadmodules(False)
                file.Close()
                Exit Sub
            End If
            Try
                text = file.ReadLine
            Catch ex As Exception
                paths = settings + paths
                SaveSetting("SH", "Minebot", "mods", paths)
                loadmodules(True)
                file.Close()
                Exit Sub
            End Try
            If text.StartsWith("#") Then

            ElseIf text.StartsWith("script@") Then
                Dim scriptpath As String = text.Substring(7, text.Length - 7)
                Dim script As IO.FileInfo = New IO.FileInfo(scriptpath)
                ' Removing the full path from the stored list before appending it avoids
                ' duplicates: stored "C:\a.vb;C:\b.vb;" plus ini entry C:\b.vb leaves settings
                ' "C:\a.vb;" and paths "C:\b.vb;", saved as "C:\a.vb;C:\b.vb;".
                settings = settings.Replace(script.FullName + ";", "")
                paths = paths + script.FullName + ";"
            Else
                ' Any other line, including an empty one, stops the read without saving the merged
                ' list.
                file.Close()
                loadmodules(True)

                Exit Sub
            End If
        Loop


    End Sub

    ''' <summary>
    ''' Each jail entry has the form "x,y|z"; the part after "|" is parsed whole into a Short.
    ''' </summary>
    Sub openjail()
        If jails.Count = 0 Then
            updatebox("No Jails", Color.Red, False)
            Exit Sub
        End If
        For k = 0 To jails.Count - 1
            Dim data As String
            Dim x, y, z As Short
            data = jails(k)

            ' For "10,20|30": the comma is at 3, giving x=10 and rest "20|30"; the bar is at 3,
            ' giving y=20 and z=30.
            x = CType(data.Substring(0, InStr(data, ",") - 1), Short)
            data = data.Substring(InStr(data, ","), data.Length - InStr(data, ","))

            y = CType(data.Substring(0, InStr(data, "|") - 1), Short)
            data = data.Substring(InStr(data, "|"), data.Length - InStr(data, "|"))
            z = CType(data.Substring(0, data.Length), Short)
            data = data.Substring(InStr(data, ":"), data.Length - InStr(data, ":"))

            ' Places block 1 at each jail with the parsed values passed in the order x, z, y.
            placeblock(x, z, y, 1, True, True)


        Next
    End Sub

End Class
