Public Class ProtocolTests
    <Fact>
    Sub ConnectLoadsTheLevelAndListsPlayers()
        Run(Sub(f)
                Assert.Contains("==_Version " & f.version & "_==", Output(f))
                Connect(f)
                Assert.Equal("Test D3", f.sname)
                Assert.Contains("A plain local test server", Output(f))
                Assert.Equal(2, f.getblock_2(5, 5, 15))
                Assert.Equal(0, f.getblock_2(5, 5, 16))
                Dim me1 = f.getbypid(255)
                Assert.Equal(New Integer() {f.myx, f.myy, f.myz}, {me1.x, me1.y, me1.z})
                Assert.Equal(32 * 32 + 16, f.myx)
            End Sub)
    End Sub
End Class
