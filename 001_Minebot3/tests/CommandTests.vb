Public Class CommandTests
    <Fact>
    Sub Probe()
        Run(Sub(f)
                Dim d = Global.Minebot_3.My.MyProject.Application.Info.DirectoryPath
                Directory.CreateDirectory(Path.Combine(d, "build"))
                File.WriteAllText(Path.Combine(d, "build", "q.txt"), "x")
                File.WriteAllText("/tmp/probe_dir.txt", d & vbLf & IO.File.Exists(d + "\build\" + "q.txt") & vbLf & Environment.GetEnvironmentVariable("MONO_IOMAP") & vbLf & String.Join(",", Directory.GetFileSystemEntries(d)))
            End Sub)
    End Sub
End Class
