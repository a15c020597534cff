''' <summary>
''' Points the program's module state at this machine's stand-ins and a temporary folder, which is
''' also the current folder, where MONO_IOMAP=all puts the program's C:\ paths. The state is shared
''' by every test, so the tests run one at a time.
''' </summary>
Friend Module TestEnvironment
    Public ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "jalvetec-tests")
    Public Const ConnectionString As String = "Server=127.0.0.1,1433;uid=sa;pwd=x;database=BDPdv;Connection Timeout=10"

    Public Sub Prepare()
        Directory.CreateDirectory(Folder)
        Directory.SetCurrentDirectory(Folder)
        modSvrSQL = "127.0.0.1,1433"
        modStrCnnBDPdv = ConnectionString
        strDatFile = Path.Combine(Folder, "EvoCfg.dat")
        SetLogDirectory(Path.Combine(Folder, "log"))
        mTestEnv = 0
        mPos = "01"
    End Sub
End Module
