' Stands in for a Classic-protocol (version 7) game server, to try the bot on loopback:
' a plain flat-level test server, not a rebuild of any real server.

Public Class Server
    Const XS = 64, YS = 32, ZS = 64

    Private Class Client
        Public Tcp As TcpClient
        Public S As NetworkStream
        Public Id As Integer
        Public Name As String = ""
        Public Pos As Integer() = {0, 0, 0, 0, 0}
        Public Ready As Boolean
    End Class

    Private ReadOnly port As Integer, name As String, motd As String
    Private ReadOnly level(XS * YS * ZS - 1) As Byte
    ' This list's lock also guards the level, the Ready flags and broadcasts.
    Private ReadOnly clients As New List(Of Client)
    Private listener As TcpListener
    Private pinger As Timer

    Public Sub New(port As Integer, name As String, Optional motd As String = "A plain local test server")
        Me.port = port
        Me.name = name
        Me.motd = motd
        For y = 0 To 15
            Dim t As Byte = If(y = 15, 2, If(y >= 12, 3, 1))
            For i = y * XS * ZS To (y + 1) * XS * ZS - 1
                level(i) = t
            Next
        Next
    End Sub

    Public Sub Start()
        listener = New TcpListener(IPAddress.Loopback, port)
        listener.Start()
        pinger = New Timer(Sub(o) Broadcast(P(1), Nothing), Nothing, 2000, 2000)
        Dim t As New Thread(AddressOf AcceptLoop)
        t.IsBackground = True
        t.Start()
    End Sub

    Public Sub [Stop]()
        If pinger IsNot Nothing Then pinger.Dispose()
        If listener IsNot Nothing Then listener.Stop()
        SyncLock clients
            For Each c In clients
                c.Tcp.Close()
            Next
        End SyncLock
    End Sub

    Public Sub Say(text As String)
        Broadcast(P(13, 255, text), Nothing)
    End Sub

    Public Function GetBlock(x As Integer, y As Integer, z As Integer) As Byte
        If x < 0 OrElse y < 0 OrElse z < 0 OrElse x >= XS OrElse y >= YS OrElse z >= ZS Then Return 0
        SyncLock clients
            Return level((y * ZS + z) * XS + x)
        End SyncLock
    End Function

    Private Sub AcceptLoop()
        Do
            Dim c As New Client
            Try
                c.Tcp = listener.AcceptTcpClient()
            Catch
                Return
            End Try
            c.Tcp.SendTimeout = 5000
            c.S = c.Tcp.GetStream()
            Dim t As New Thread(Sub() Serve(c))
            t.IsBackground = True
            t.Start()
        Loop
    End Sub

    Private Sub Serve(c As Client)
        SyncLock clients
            c.Id = 0
            While clients.Exists(Function(o) o.Id = c.Id)
                c.Id += 1
            End While
            clients.Add(c)
        End SyncLock
        Try
            If c.Id > 126 Then
                Send(c, P(14, "Server is full"))
                Return
            End If
            Do
                Dim id = c.S.ReadByte()
                Dim k = Array.IndexOf({0, 5, 8, 13}, id)
                If k < 0 Then Return
                Dim b({131, 9, 10, 66}(k) - 1) As Byte
                b(0) = id
                Dim got = 1
                While got < b.Length
                    Dim n = c.S.Read(b, got, b.Length - got)
                    If n <= 0 Then Return
                    got += n
                End While
                Dim x = Short16(b, 1), y = Short16(b, 3), z = Short16(b, 5)
                Select Case id
                    Case 0
                        c.Name = Text64(b, 2)
                        Join(c)
                    Case 5
                        If x >= 0 AndAlso y >= 0 AndAlso z >= 0 AndAlso x < XS AndAlso y < YS AndAlso z < ZS Then
                            SyncLock clients
                                Dim t = If(b(7) = 0, 0, b(8))
                                level((y * ZS + z) * XS + x) = t
                                Broadcast(P(6, CShort(x), CShort(y), CShort(z), t), Nothing)
                            End SyncLock
                        End If
                    Case 8
                        c.Pos = {Short16(b, 2), Short16(b, 4), Short16(b, 6), b(8), b(9)}
                        If c.Ready Then Broadcast(Teleport(c.Id, c), c)
                    Case 13
                        Dim msg = Text64(b, 2)
                        Console.WriteLine(c.Name & ": " & msg)
                        Broadcast(P(13, c.Id, "&f" & c.Name & ": " & msg), Nothing)
                End Select
            Loop
        Catch
        Finally
            c.Tcp.Close()
            SyncLock clients
                clients.Remove(c)
                If c.Ready Then Broadcast(P(12, c.Id), Nothing)
            End SyncLock
        End Try
    End Sub

    Private Sub Join(c As Client)
        If c.Ready Then Return
        Dim m As New MemoryStream
        SyncLock clients
            Using g As New GZipStream(m, CompressionMode.Compress, True)
                Dim n = level.Length
                g.Write({CByte(n >> 24), CByte((n >> 16) And 255), CByte((n >> 8) And 255), CByte(n And 255)}, 0, 4)
                g.Write(level, 0, n)
            End Using
            Dim gz = m.ToArray()
            Send(c, P(0, 7, name, motd, 0))
            Send(c, P(2))
            For i = 0 To gz.Length - 1 Step 1024
                Dim n = Math.Min(1024, gz.Length - i)
                Dim chunk(1023) As Byte
                Array.Copy(gz, i, chunk, 0, n)
                Send(c, P(3, CShort(n), chunk, (i + n) * 100 \ gz.Length))
            Next
            Send(c, P(4, CShort(XS), CShort(YS), CShort(ZS)))
            c.Pos = {32 * 32 + 16, 17 * 32, 32 * 32 + 16, 0, 0}
            Send(c, Spawn(255, c))
            For Each o In clients
                If o.Ready Then
                    Send(c, Spawn(o.Id, o))
                    Send(o, Spawn(c.Id, c))
                End If
            Next
            c.Ready = True
        End SyncLock
        Console.WriteLine(c.Name & " joined as " & c.Id)
    End Sub

    Private Shared Function Spawn(id As Integer, o As Client) As Byte()
        Return P(7, id, o.Name, CShort(o.Pos(0)), CShort(o.Pos(1)), CShort(o.Pos(2)), o.Pos(3), o.Pos(4))
    End Function

    Private Shared Function Teleport(id As Integer, o As Client) As Byte()
        Return P(8, id, CShort(o.Pos(0)), CShort(o.Pos(1)), CShort(o.Pos(2)), o.Pos(3), o.Pos(4))
    End Function

    ' To every joined client but skip.
    Private Sub Broadcast(d As Byte(), skip As Client)
        SyncLock clients
            For Each o In clients
                If o.Ready AndAlso o IsNot skip Then Send(o, d)
            Next
        End SyncLock
    End Sub

    Private Shared Sub Send(c As Client, d As Byte())
        SyncLock c
            Try
                c.S.Write(d, 0, d.Length)
            Catch
                c.Tcp.Close()
            End Try
        End SyncLock
    End Sub

    ' Builds a packet: a String is 64 ASCII bytes padded with spaces (cut if longer),
    ' a Short two bytes big-endian, a Byte() as is, any other number one byte.
    Private Shared Function P(ParamArray a() As Object) As Byte()
        Dim m As New MemoryStream
        For Each o In a
            If TypeOf o Is String Then
                m.Write(Encoding.ASCII.GetBytes(CStr(o).PadRight(64).Substring(0, 64)), 0, 64)
            ElseIf TypeOf o Is Byte() Then
                m.Write(o, 0, o.Length)
            ElseIf TypeOf o Is Short Then
                m.WriteByte((CInt(o) >> 8) And 255)
                m.WriteByte(CInt(o) And 255)
            Else
                m.WriteByte(CInt(o) And 255)
            End If
        Next
        Return m.ToArray()
    End Function

    Private Shared Function Short16(b As Byte(), i As Integer) As Integer
        If i + 1 >= b.Length Then Return 0
        Dim v = (CInt(b(i)) << 8) Or b(i + 1)
        Return If(v > 32767, v - 65536, v)
    End Function

    Private Shared Function Text64(b As Byte(), i As Integer) As String
        Return Encoding.ASCII.GetString(b, i, 64).TrimEnd(" "c, ChrW(0))
    End Function
End Class
