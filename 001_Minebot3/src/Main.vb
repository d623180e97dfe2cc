' Form that loads its setup from saved settings, hosts a VBScript engine that sees the form as
' "form", and talks to a server over a Winsock socket using the packet ids that getPType names. On
' load it reads the server, admin and jail lists and the command prefix, then runs the script's
' onbotload. When the socket connects, the form sends a 131-byte login packet built from bname and
' mpass. Arriving bytes are appended to buffer, with bufferlength holding the byte count, and each
' arrival calls buffer_process. loadmodules builds a new script engine, so any script variables or
' code added before the reload are dropped.
Partial Public Class Main
    Inherits System.Windows.Forms.Form

    Friend WithEvents Socket As Winsock_Orcas.Winsock
    Friend WithEvents keeper As System.Windows.Forms.Timer
    Friend WithEvents DomainUpDown1 As System.Windows.Forms.DomainUpDown
    Friend WithEvents DomainUpDown2 As System.Windows.Forms.DomainUpDown
    Friend WithEvents LinkLabel1 As System.Windows.Forms.LinkLabel

    Public vbscript As New MSScriptControl.ScriptControl
    Public admins As New List(Of String)
    Public jails As New List(Of String)
    Public modules As New List(Of String)

    ''' <summary>
    ''' Number of bytes held in buffer; zero makes Socket_DataArrival allocate a new buffer instead
    ''' of appending.
    ''' </summary>
    Public bufferlength As Integer

    Private ircport As Integer
    Private server As String
    Public channel As String
    Public mpass As String
    Private buffer() As Byte
    Public version As String = My.Application.Info.Version.ToString()
    Public keepalive As Boolean

    ''' <summary>
    ''' Shared, so every instance reads the same name; Socket_Connected pads it to 64 characters for
    ''' the login packet.
    ''' </summary>
    Public Shared bname As String


    Private Sub Main_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        LinkLabel1.Links.Remove(LinkLabel1.Links.Item(0))
        LinkLabel1.Links.Add(0, LinkLabel1.Text.Length, "http://bot-author.example")
        ' GLOBALS
        Dim irc As Boolean = GetSetting("SH", "Minebot", "IRC", "0") = "1"
        ' A saved IRC flag of "1" makes End stop the whole application before anything else loads.
        If irc = True Then
            End
        End If

        ' The current field values are the fallbacks, so a first run gives Nothing for the server
        ' and channel and 0 for the port.
        server = GetSetting("SH", "Minebot", "Ircs", server)
        ircport = GetSetting("SH", "Minebot", "Ircp", ircport)
        channel = GetSetting("SH", "Minebot", "IrcC", channel)
        updatebox("==_Visual Basic Minebot_==", Color.Blue, False)
        updatebox("==_Version " & version & "_==", Color.Blue, False)
        updatebox("==_By Jdoe_==", Color.Blue, False)
        updatebox("=-=-Begin Load-=-=", Color.Red, False)
        ' One entry for each byte value, 0 through 255.
        For i As Integer = 0 To 255
            DomainUpDown1.Items.Add(i)
            DomainUpDown2.Items.Add(i)
        Next
        Dim adminlist As String = GetSetting("SH", "Minebot", "Admins", "NULL")
        If adminlist = "NULL" Then
        Else
            Dim admin As String
            ' Admins are saved as "name;name;"; each pass cuts off the text before the first ";"
            ' plus the separator. "bob;amy;" adds bob, leaves "amy;", adds amy, leaves "" and
            ' exits. A list with no ";" makes Substring get -1 and throw, which the Catch reports.
            While True
                Try
                    admin = adminlist.Substring(0, (InStr(adminlist, ";") - 1))
                    admins.Add(admin)
                    adminlist = adminlist.Substring(admin.Length + 1)
                    If adminlist.Contains(";") = False Then Exit While
                Catch ex As Exception
                    updatebox("=-=-Error Loading admins-=-=", Color.Red, False)
                    Exit While
                End Try
            End While
        End If
        updatebox("=-=-You have " & admins.Count & " admins-=-=", Color.Blue, False)

        ' "n,n,n" is the default when nothing is saved, and it means no jails; saved jails use ":"
        ' as their separator instead.
        Dim jailsetting As String = GetSetting("SH", "Minebot", "Jail", "n,n,n")
        If jailsetting = "n,n,n" Then
        Else
            Dim inputt As String = GetSetting("SH", "Minebot", "Jail", "")
            If inputt = "" Then updatebox("=-=-Failed to load jails-=-=", Color.Red, False) : GoTo loadscripting
            Dim jx As String
            jx = inputt
' This loop works like the admin loop: "a:b:" adds a, then b, and stops once no ":" is left.
nextjail:
            Dim tempj As String
            tempj = jx.Substring(0, (InStr(jx, ":") - 1))
            jails.Add(tempj)
            jx = jx.Substring(tempj.Length + 1)
            If jx.Contains(":") Then GoTo nextjail
        End If

loadscripting:
        Try
            vbscript.Language = "VBScript"
            vbscript.AddObject("form", Me, True)
            vbscript.AllowUI = True
            vbscript.Timeout = 0
        Catch ex As Exception
            updatebox("=-=-Failed to init scripting controls-=-=", Color.Red, False)
        End Try

        ' Declares cmd as a script-wide variable so that loaded scripts can read the command
        ' prefix.
        eval("Dim cmd")
        Dim prefix As String = GetSetting("SH", "Minebot", "Prefix", "!")
        If prefix = "" Then
            eval("cmd = " & Chr(34) & "!" & Chr(34))
        Else
            ' Doubling quotes escapes them inside a VBScript string literal, so a prefix of a"b is
            ' stored with the statement cmd = "a""b".
            eval("cmd = " & Chr(34) & prefix.Replace(Chr(34), Chr(34) & Chr(34)) & Chr(34))
        End If

        loadsettings()
        ' Any errors from the color loaders are ignored, and the load goes on.
        Try
            loadcolors()
            loadcols()
        Catch ex As Exception

        End Try
        Try
            ' eval swallows script errors, so a script without onbotload does not stop the load.
            eval("onbotload")
        Catch ex As Exception

        End Try
        updatebox("=-=-End Load-=-=", Color.Red, False)
        updatebox("=-=-Minebot ready for use-=-=", Color.Green, False)
    End Sub
    Public Sub loadmodules(Optional ByVal supress As Boolean = False)
        modules.Clear()
        ' A new engine drops every earlier AddCode, so the object, settings and cmd must be set
        ' again before modules are added.
        vbscript = New MSScriptControl.ScriptControl()
        vbscript.Language = "VBScript"
        vbscript.AddObject("form", Me, True)
        vbscript.AllowUI = True
        vbscript.Timeout = 5000000
        eval("Dim cmd")
        Dim prefix As String = GetSetting("SH", "Minebot", "Prefix", "!")
        If prefix = "" Then
            eval("cmd = " & Chr(34) & "!" & Chr(34))
        Else
            eval("cmd = " & Chr(34) & prefix.Replace(Chr(34), Chr(34) & Chr(34)) & Chr(34))
        End If

        Dim plugins As String = GetSetting("SH", "Minebot", "mods", "")


        If plugins = "" Then
            If supress = False Then updatebox("=-=-No modules-=-=", Color.Blue, False)
            Exit Sub
        End If
        Dim modulepath As String = ""
        Dim code As String = ""
        While True
            ' The loop stops when no ";" is left, so a final path with no trailing ";" is never
            ' loaded.
            If plugins.Contains(";") = False Then
                If supress = False Then updatebox("=-=-=-Done loading modules-=-=-=", Color.Blue, False)
                Exit While
            End If

            modulepath = plugins.Substring(0, (InStr(plugins, ";") - 1))
            ' Replace removes every copy of "path;", so a path listed twice is loaded only once.
            plugins = plugins.Replace(modulepath & ";", "")
            Try
                Dim filereader As System.IO.StreamReader
                filereader = New System.IO.StreamReader(modulepath)
                code = filereader.ReadToEnd()
                filereader.Close()
                vbscript.AddCode(code)
                If supress = False Then updatebox("-Loaded " & modulepath, Color.Green, False)
                ' Entries are kept in the form "path:path;".
                modules.Add(modulepath & ":" & modulepath & ";")
            Catch ex As Exception
                updatebox("-Error loading module " & modulepath, Color.Red, False)
                Dim d As String = GetSetting("SH", "Minebot", "mods", "")
                d = d.Replace(modulepath & ";", "")
                SaveSetting("SH", "Minebot", "mods", d)
            End Try
        End While

    End Sub
    Public Sub addmodule(ByVal path As String)
        Dim plugins As String = GetSetting("SH", "Minebot", "mods", "")
        plugins = plugins & path & ";"
        SaveSetting("SH", "Minebot", "mods", plugins)
        ' Reloads with messages suppressed, so the only message shown is "Module Added".
        loadmodules(True)
        updatebox("=-=Module Added=-=", Color.Green, False)
    End Sub
    ''' <summary>
    ''' Runs one statement and discards any error.
    ''' </summary>
    Public Sub eval(ByVal line As String)
        Try
            vbscript.ExecuteStatement(line)
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Unlike eval, errors from Eval are not caught here and reach the caller.
    ''' </summary>
    Public Sub irceval2(ByVal line As String)
        Dim a As String
        a = "Return: " & vbscript.Eval(line)
        ircmessage(a)
    End Sub
    Public Sub eval2(ByVal line As String)
        SendMessage("Return: " & vbscript.Eval(line))
    End Sub
    ''' <summary>
    ''' Return type is Object; id 5 and any id above 15 give Nothing.
    ''' </summary>
    Public Function getPType(ByVal id As Byte)
        Select Case id
            Case 0
                Return "handshake"
            Case 1
                Return "ping"
            Case 2
                Return "level_init"
            Case 3
                Return "level_data"
            Case 4
                Return "level_end"

            Case 6
                Return "block_change"

            Case 7
                Return "add_player"
            Case 8
                Return "teleport"
            Case 9
                Return "full_move"
            Case 10
                Return "move"
            Case 11
                Return "orient"
            Case 12
                Return "despawn"

            Case 13
                Return "message"

            Case 14
                Return "disconnect"
            Case 15
                Return "auth"
        End Select
        Return Nothing
    End Function
    Private Sub Socket_Connected(ByVal sender As Object, ByVal e As Winsock_Orcas.WinsockConnectedEventArgs) Handles Socket.Connected
        ' Layout: byte 0 holds id 0 (handshake), byte 1 holds 7, bytes 2–65 hold the name, bytes
        ' 66–129 hold mpass, and byte 130 holds 7.
        Dim packet(130) As Byte
        Dim PlayerName(63) As Byte
        Dim mpassBytes(63) As Byte
        ' In VB, = treats a Nothing string as "", so an empty password also stops here, and the
        ' socket stays connected without sending a login.
        If mpass = Nothing Then
            updatebox(" -- Not logged in -- ", Color.Red, False)
            Exit Sub
        End If
        packet(0) = 0 ' 00
        packet(1) = 7
        ' PadRight fills with spaces up to 64 characters, and Array.Copy takes exactly 64 bytes.
        Array.Copy(getbytes(bname.PadRight(64)), 0, PlayerName, 0, 64)
        Array.Copy(getbytes(mpass.PadRight(64)), 0, mpassBytes, 0, 64)


        Array.Copy(PlayerName, 0, packet, 2, PlayerName.Length)
        Array.Copy(mpassBytes, 0, packet, 66, mpassBytes.Length)

        packet(130) = &H7

        Socket.Send(packet)
    End Sub

    Private Sub Socket_DataArrival(ByVal sender As Object, ByVal e As Winsock_Orcas.WinsockDataArrivalEventArgs) Handles Socket.DataArrival
        Dim Bytesincoming As Integer = e.TotalBytes
        Dim data(e.TotalBytes - 1) As Byte
        Dim backup As Integer
        Dim dum As Object = Nothing
        Try

            ' Get can return either a single byte or a byte array, and the If below handles both.
            dum = Socket.Get()
        Catch ex As Exception

        End Try
        If Not dum.GetType.IsArray Then
            Bytesincoming = 1
            ReDim data(0)
            data(0) = dum
        Else
            data = CType(dum, Byte())
        End If

        ' The first chunk creates a buffer of exactly its own size.
        If bufferlength = 0 Then
            ' Var has not been initialized

            bufferlength = Bytesincoming

            ReDim buffer(bufferlength - 1)
            Array.Copy(data, 0, buffer, 0, Bytesincoming)
            buffer_process()
        Else
            ' Var has already been initialized
            ' Backup the existing buffer
            backup = bufferlength

            ' Expand the existing buffer data
            bufferlength = bufferlength + Bytesincoming
            Dim bufferbackup() As Byte
            bufferbackup = buffer
            ' ReDim without Preserve clears the array, which is why the old contents are kept in
            ' bufferbackup and copied back. For example, with 10 bytes held and 5 arriving, the
            ' buffer becomes 15 bytes: old data goes to 0–9 and new data to 10–14.
            ReDim buffer(bufferlength - 1)

            ' Restore the backed up buffer
            Array.Copy(bufferbackup, 0, buffer, 0, bufferbackup.Length)

            ' Copy in the newly incoming data
            Array.Copy(data, 0, buffer, backup, Bytesincoming)

            buffer_process()
        End If
    End Sub

    ''' <summary>
    ''' Also stops the keeper timer and clears keepalive.
    ''' </summary>
    Private Sub Socket_Disconnected(ByVal sender As Object, ByVal e As System.EventArgs) Handles Socket.Disconnected
        Socket.Close()
        updatebox(" -- Lost Connection -- ", Color.DarkRed, False)
        keeper.Enabled = False
        keepalive = False
    End Sub
    ''' <summary>
    ''' Reads the byte as two's complement: values from 128 to 255 become -128 to -1, so 200 gives
    ''' -56.
    ''' </summary>
    Private Function convert_sbyte(ByVal mybyte As Byte) As SByte
        If mybyte > 127 Then
            Return CType(mybyte - 256, SByte)
        Else
            Return CType(mybyte, SByte)
        End If
    End Function
End Class
