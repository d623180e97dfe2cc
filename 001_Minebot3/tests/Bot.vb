<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Each test runs on its own STA thread, in a fresh folder, with that thread's default Main (as
''' Settings sees it) against a ClassicServer on a free loopback port. Waits pump the messages.
''' </summary>
Module Bot
    Public Srv As ClassicServer.Server
    ''' <summary>
    ''' Player2 connects to this port, so the clients reach the test server.
    ''' </summary>
    Public Port As Integer
    Public Dir As String
    Public Errors As New List(Of Exception)

    Sub Run(body As Action(Of Main), Optional setup As Action = Nothing)
        Dim err As Exception = Nothing
        ' Exceptions thrown inside form event handlers reach this handler instead of the test, so
        ' they are collected and checked once the body ends.
        Dim caught As Threading.ThreadExceptionEventHandler = Sub(s, e) Errors.Add(e.Exception)
        Dim t As New Threading.Thread(
            Sub()
                Dim old = Environment.CurrentDirectory
                OwnContext()
                Try
                    ' Removing the saved "SH" settings gives each test the defaults. The Catch
                    ' covers the case where no settings exist yet.
                    Try : DeleteSetting("SH") : Catch : End Try
                    Errors.Clear()
                    AddHandler Application.ThreadException, caught
                    Dir = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())).FullName
                    Directory.CreateDirectory(Path.Combine(Dir, "imports"))
                    Environment.CurrentDirectory = Dir
                    ' Binding to port 0 lets the system choose a free port. The listener is
                    ' stopped at once so the server can bind that port.
                    Dim l As New TcpListener(Net.IPAddress.Loopback, 0)
                    l.Start() : Port = CType(l.LocalEndpoint, Net.IPEndPoint).Port : l.Stop()
                    Srv = New ClassicServer.Server(Port, "Test D3")
                    Srv.Start()
                    If setup IsNot Nothing Then setup()
                    ' This reads the default Main instance of this thread. The Finally block
                    ' disposes it, so the next test gets a new one.
                    Dim f As Main = Global.Minebot_3.My.MyProject.Forms.Main
                    f.Show()
                    Application.DoEvents()
                    body(f)
                    Assert.Empty(Errors)
                Catch ex As Exception
                    err = ex
                Finally
                    For Each o In Application.OpenForms.Cast(Of Form).ToArray() : o.Dispose() : Next
                    Srv.Stop()
                    RemoveHandler Application.ThreadException, caught
                    Environment.CurrentDirectory = old
                End Try
            End Sub) With {.IsBackground = True}
        ' Windows Forms needs a single-threaded apartment.
        t.SetApartmentState(Threading.ApartmentState.STA)
        t.Start()
        Assert.True(t.Join(60000), "hung")
        ' The failure is rethrown on the test's own thread with its original stack trace.
        If err IsNot Nothing Then Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(err).Throw()
        ' This runs only after the form thread has finished. Deletion errors are ignored.
        Try : Directory.Delete(Dir, True) : Catch : End Try
    End Sub

    ''' <summary>Pumps messages until cond holds; fails after ten seconds.</summary>
    Sub WaitFor(cond As Func(Of Boolean), Optional what As String = "condition")
        Dim sw = Stopwatch.StartNew()
        Do Until cond()
            Assert.True(sw.ElapsedMilliseconds < 10000, "timed out waiting for " & what)
            Application.DoEvents()
            Threading.Thread.Sleep(5)
        Loop
    End Sub

    Sub Pump(ms As Integer)
        Dim sw = Stopwatch.StartNew()
        Do While sw.ElapsedMilliseconds < ms : Application.DoEvents() : Threading.Thread.Sleep(5) : Loop
    End Sub

    ''' <summary>Connection → Connect, then the Connect tab filled in and pressed, as a user does.</summary>
    Sub Connect(f As Main, Optional name As String = "Minebot", Optional mppass As String = "pass", Optional toPort As Integer = 0)
        ' Opening the Connection menu must show Settings on tab 1, the connect tab.
        f.ConnectToolStripMenuItem.PerformClick()
        Application.DoEvents()
        Dim s = Global.Minebot_3.My.MyProject.Forms.Settings
        Assert.Equal(1, s.TabControl1.SelectedIndex)
        s.TextBox4.Text = "127.0.0.1"
        ' A toPort of 0 means the test server's port.
        s.TextBox5.Text = If(toPort = 0, Port, toPort)
        s.TextBox6.Text = name
        s.TextBox7.Text = mppass
        s.Button2.PerformClick()
        ' The bot is awaited in pList only when a password is given and the port is the test
        ' server's. The other cases are not expected to join.
        If mppass <> "" And toPort = 0 Then WaitFor(Function() f.pList.Items.Contains(name), "the bot in pList")
    End Sub

    Sub Type(f As Main, text As String)
        f.Console.Text = text
        f.Button8.PerformClick()
    End Sub

    Function Output(f As Main) As String
        Return f.RichTextBox1.Text
    End Function

    ''' <summary>Writes a file under the test folder.</summary>
    Function Put(name As String, text As String) As String
        Dim p = Path.Combine(Dir, name)
        Directory.CreateDirectory(Path.GetDirectoryName(p))
        File.WriteAllText(p, text)
        Return p
    End Function

    ''' <summary>
    ''' Mono's WindowsFormsSynchronizationContext posts to a control of the first thread that made
    ''' one, dead after the first test; this gives each test thread a context posting to itself.
    ''' </summary>
    Sub OwnContext()
        ' Turning off AutoInstall stops Windows Forms from replacing the context set on the next
        ' line when controls are created.
        WindowsFormsSynchronizationContext.AutoInstall = False
        Threading.SynchronizationContext.SetSynchronizationContext(New ThreadContext())
    End Sub

    Private Class ThreadContext
        Inherits Threading.SynchronizationContext
        Private ReadOnly c As New Control()
        Sub New()
            c.CreateControl()
            ' Reading Handle forces the window handle to exist, because BeginInvoke on the control
            ' needs it.
            Dim h = c.Handle
        End Sub
        Public Overrides Sub Post(d As Threading.SendOrPostCallback, state As Object)
            ' Posted work is queued on this thread's message loop and runs only when that loop is
            ' pumped, for example by WaitFor or Pump.
            c.BeginInvoke(d, state)
        End Sub
        Public Overrides Function CreateCopy() As Threading.SynchronizationContext
            Return Me
        End Function
    End Class
End Module

''' <summary>A second player on the server: a raw Classic client that keeps every packet it gets.</summary>
Class Player2
    Private ReadOnly tcp As New TcpClient()
    Public ReadOnly Got As New List(Of Byte())
    ''' <summary>
    ''' The entry at each packet id is that packet's full length, id byte included. For example, id
    ''' 13 (chat) is 66 bytes.
    ''' </summary>
    Private Shared ReadOnly sizes() As Integer = {131, 1, 1, 1028, 7, 0, 8, 74, 10, 7, 5, 4, 2, 66, 65, 2}

    Sub New(name As String)
        tcp.Connect("127.0.0.1", Port)
        ' The identification packet is 131 bytes: id 0, protocol 7, a 64-byte padded name and a
        ' 64-byte key, then one zero byte.
        Dim p(130) As Byte
        p(1) = 7
        System.Text.Encoding.ASCII.GetBytes(name.PadRight(64) & "x".PadRight(64)).CopyTo(p, 2)
        Send(p)
        Dim t As New Threading.Thread(AddressOf Read) With {.IsBackground = True}
        t.Start()
    End Sub

    Sub Send(p() As Byte)
        tcp.GetStream().Write(p, 0, p.Length)
    End Sub

    Sub Say(text As String)
        Dim p(65) As Byte
        ' Chat is id 13. Byte 1 is 255, the sender's own id, and 64 bytes of padded text follow.
        p(0) = 13 : p(1) = 255
        System.Text.Encoding.ASCII.GetBytes(text.PadRight(64)).CopyTo(p, 2)
        Send(p)
    End Sub

    Sub MoveTo(x As Integer, y As Integer, z As Integer)
        ' Each coordinate is sent as a big-endian 16-bit value. For example, x=1000 gives bytes 3
        ' and 232. The final two zeros are the yaw and the pitch.
        Send(New Byte() {8, 255, x >> 8, x And 255, y >> 8, y And 255, z >> 8, z And 255, 0, 0})
    End Sub

    Sub Close()
        tcp.Close()
    End Sub

    Private Sub Read()
        Dim s = tcp.GetStream()
        Try
            Do
                Dim id = s.ReadByte()
                ' ReadByte returns -1 when the server closes the stream.
                If id < 0 Then Exit Do
                Dim p(sizes(id) - 1) As Byte
                p(0) = id
                Dim n = 1
                ' Read may return fewer bytes than asked, so it repeats until the packet is full.
                Do While n < p.Length : n += s.Read(p, n, p.Length - n) : Loop
                ' The lock is needed because the test thread reads Got while this thread adds to
                ' it.
                SyncLock Got : Got.Add(p) : End SyncLock
            Loop
        Catch
        End Try
    End Sub

    ''' <summary>Chat lines received, without the padding.</summary>
    Function Chat() As List(Of String)
        SyncLock Got
            Return Got.Where(Function(p) p(0) = 13).Select(Function(p) System.Text.Encoding.ASCII.GetString(p, 2, 64).TrimEnd()).ToList()
        End SyncLock
    End Function

    Function Last(id As Integer) As Byte()
        SyncLock Got
            ' Returns Nothing when no packet with that id has arrived.
            Return Got.LastOrDefault(Function(p) p(0) = id)
        End SyncLock
    End Function
End Class
