' Stands in for a Classic game server's console: starts the test Server and sends each
' line typed on standard input to every client as a server chat message.

Module Program
    Sub Main(args As String())
        If args.Length < 2 Then
            Console.WriteLine("usage: ClassicServer <port> <server name> [motd]")
            Return
        End If
        Dim s = If(args.Length > 2, New Server(CInt(args(0)), args(1), args(2)), New Server(CInt(args(0)), args(1)))
        s.Start()
        Console.WriteLine("Listening on 127.0.0.1:" & args(0))
        Do
            Dim line = Console.ReadLine()
            If line Is Nothing Then Exit Do
            s.Say(line)
        Loop
        ' Without standard input it goes on serving until it is ended.
        Thread.Sleep(Timeout.Infinite)
    End Sub
End Module
