''' <summary>
''' EvoCfg.dat, read at start when there are no arguments.
''' </summary>
Public Class DatFileTests

    ''' <summary>
    ''' Each test starts from the prepared environment with EvoCfg.dat deleted, so LeerArchivoDat
    ''' takes its missing-file path unless the test writes a file first.
    ''' </summary>
    Public Sub New()
        TestEnvironment.Prepare()
        File.Delete(strDatFile)
    End Sub

    <Fact>
    Public Sub AMissingFileIsCreatedWithDefaultsAndRead()
        ' With no file, LeerArchivoDat writes a six-line file of defaults and then reads it back
        ' as it would any file.
        Assert.True(LeerArchivoDat())

        Dim lines As String() = File.ReadAllLines(strDatFile)
        Assert.Equal(6, lines.Length)
        ' The default server is this machine's SQLEXPRESS instance on port 1433, and the
        ' connection string is built from it.
        Assert.Equal(Net.Dns.GetHostName() & "\SQLEXPRESS,1433", modSvrSQL)
        Assert.Equal("01", mPos)
        Assert.Equal("1071", mEmp)
        Assert.Contains("Server=" & modSvrSQL & ";", modStrCnnBDPdv)
    End Sub

    <Fact>
    Public Sub AFullFileSetsEveryValue()
        File.WriteAllLines(strDatFile, {"127.0.0.1,1433", "07", "2002", "1", "40001", "40003"})

        Assert.True(LeerArchivoDat())

        Assert.Equal("127.0.0.1,1433", modSvrSQL)
        Assert.Equal("07", mPos)
        Assert.Equal("2002", mEmp)
        Assert.Equal(1, mTestEnv)
        Assert.Equal("40001", mInitPort)
        Assert.Equal("40003", mVtasPort)
        Assert.StartsWith("Server=127.0.0.1,1433;", modStrCnnBDPdv)
    End Sub

    <Fact>
    Public Sub AShortFileKeepsTheDefaultEnvironmentAndPorts()
        ' mTestEnv is set to 1 first, so the assertion below shows that a three-line file resets
        ' it to 0 and does not leave the earlier value.
        mTestEnv = 1
        File.WriteAllLines(strDatFile, {"127.0.0.1,1433", "07", "2002"})

        Assert.True(LeerArchivoDat())

        Assert.Equal(0, mTestEnv)
        Assert.Equal("30171", mInitPort)
        Assert.Equal("30173", mVtasPort)
    End Sub

End Class
