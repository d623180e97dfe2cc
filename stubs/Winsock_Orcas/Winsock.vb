' Stands in for the third-party "Winsock Orcas" .NET socket component (Winsock_Orcas.dll),
' which no package registry serves: a small working replacement on TcpClient.

Public Class WinsockConnectedEventArgs
    Inherits EventArgs
End Class

Public Class WinsockDataArrivalEventArgs
    Inherits EventArgs
    Private ReadOnly n As Integer
    Public Sub New(totalBytes As Integer)
        n = totalBytes
    End Sub
    Public ReadOnly Property TotalBytes As Integer
        Get
            Return n
        End Get
    End Property
End Class

Public Class Winsock
    Inherits Component

    Public Property RemoteHost As String = "localhost"
    Public Property RemotePort As Integer = 80

    Public Event Connected(sender As Object, e As WinsockConnectedEventArgs)
    Public Event DataArrival(sender As Object, e As WinsockDataArrivalEventArgs)
    Public Event Disconnected(sender As Object, e As EventArgs)

    ' gen counts connections: events of an older one are dropped, so Close silences it.
    Private ReadOnly q As New Queue(Of Byte())
    Private client As TcpClient
    Private gen As Integer

    Public Sub New()
    End Sub

    Public Sub New(container As IContainer)
        If container IsNot Nothing Then container.Add(Me)
    End Sub

    Public Sub Connect(host As String, port As Integer)
        RemoteHost = host
        RemotePort = port
        Connect()
    End Sub

    Public Sub Connect()
        Close()
        Dim c As New TcpClient()
        Dim g As Integer
        SyncLock q
            gen += 1
            g = gen
            client = c
        End SyncLock
        Dim ctx = SynchronizationContext.Current
        Dim host = RemoteHost, port = RemotePort
        Dim t As New Thread(Sub() Run(c, g, ctx, host, port))
        t.IsBackground = True
        t.Start()
    End Sub

    Private Sub Run(c As TcpClient, g As Integer, ctx As SynchronizationContext, host As String, port As Integer)
        Try
            c.Connect(host, port)
        Catch
            Raise(g, ctx, Sub() RaiseEvent Disconnected(Me, EventArgs.Empty))
            Return
        End Try
        Raise(g, ctx, Sub() RaiseEvent Connected(Me, New WinsockConnectedEventArgs()))
        Dim buf(8191) As Byte
        Do
            Dim n As Integer
            Try
                n = c.GetStream().Read(buf, 0, buf.Length)
            Catch
                n = 0
            End Try
            If n <= 0 Then Exit Do
            Dim d(n - 1) As Byte
            Array.Copy(buf, d, n)
            SyncLock q
                If g <> gen Then Return
                q.Enqueue(d)
            End SyncLock
            Raise(g, ctx, Sub() RaiseEvent DataArrival(Me, New WinsockDataArrivalEventArgs(n)))
        Loop
        Raise(g, ctx, Sub() RaiseEvent Disconnected(Me, EventArgs.Empty))
    End Sub

    ' Raises on the thread of the context caught at Connect, unless that connection was closed since.
    Private Sub Raise(g As Integer, ctx As SynchronizationContext, a As Action)
        Dim cb As SendOrPostCallback =
            Sub(o)
                Dim live As Boolean
                SyncLock q
                    live = (g = gen)
                End SyncLock
                If live Then a()
            End Sub
        If ctx Is Nothing Then cb(Nothing) Else ctx.Post(cb, Nothing)
    End Sub

    Public Sub Close()
        Dim c As TcpClient
        SyncLock q
            gen += 1
            c = client
            client = Nothing
            q.Clear()
        End SyncLock
        If c IsNot Nothing Then c.Close()
    End Sub

    Public Sub Send(data As Byte())
        Dim c = client
        ' Nothing is sent while not connected; a lost connection is told by Disconnected.
        If c Is Nothing OrElse Not c.Connected Then Return
        Try
            c.GetStream().Write(data, 0, data.Length)
        Catch ex As IO.IOException
        End Try
    End Sub

    ' The oldest arrival not yet taken (an empty array when there is none).
    Public Function [Get]() As Object
        SyncLock q
            If q.Count = 0 Then Return New Byte() {}
            Return q.Dequeue()
        End SyncLock
    End Function

    Public Function [Get](Of T)() As T
        Dim d As Byte() = [Get]()
        If GetType(T) Is GetType(String) Then Return CObj(Encoding.UTF8.GetString(d))
        Return CObj(d)
    End Function

    Protected Overrides Sub Dispose(disposing As Boolean)
        If disposing Then Close()
        MyBase.Dispose(disposing)
    End Sub
End Class
