''' <summary>
''' The daily log every job writes to.
''' </summary>
Public Class LogTests

    ''' <summary>
    ''' Each instance logs into its own new folder, so the day's file starts empty and holds only
    ''' this test's lines.
    ''' </summary>
    Private ReadOnly _folder As String = Path.Combine(TestEnvironment.Folder, "log-" & Guid.NewGuid().ToString("N"))
    Private ReadOnly _file As String

    Public Sub New()
        TestEnvironment.Prepare()
        SetLogDirectory(_folder)
        _file = Path.Combine(_folder, "BradaDex-" & DateTime.Now.ToString("yyyyMMdd") & ".log")
    End Sub

    <Fact>
    Public Sub ALineHoldsTimeLevelPosFormElapsedAndTheSanitisedMessage()
        ' In the POS the pipe becomes "/". In the message the pipe becomes "¦" and CR LF become
        ' two spaces. The elapsed 1234 ms is written with group separators and zero-padded to
        ' seven characters, for example 001,234 under a comma culture.
        LogInfo("uno|dos" & vbCrLf & "tres", "0|1", "T060S000", 1234)

        Dim line As String = File.ReadAllLines(_file).Last()
        Dim expected As String = "\| INFO\|BradaDex\|TID=\d+\|POS=0/1\|DCS=T060S000\|ms=" &
            Text.RegularExpressions.Regex.Escape((1234L).ToString("N0").PadLeft(7, "0"c)) & "\|uno¦dos  tres$"
        Assert.Matches("^\d{4}-\d\d-\d\d \d\d:\d\d:\d\d\.\d{3}" & expected, line)

        ' With no POS, form or elapsed time given, those fields are left out of the line.
        LogWarn("sin datos")
        Assert.EndsWith("| WARN|BradaDex|TID=" & Threading.Thread.CurrentThread.ManagedThreadId & "|sin datos", File.ReadAllLines(_file).Last())
    End Sub

    <Fact>
    Public Sub AFileOfFiveMegabytesIsRotatedBeforeTheNextLine()
        ' 5 × 1024 × 1024 = 5,242,880 zero bytes. At that size the next line goes into a fresh
        ' file of one line, and the old file stays beside it: two files.
        File.WriteAllBytes(_file, New Byte(5 * 1024 * 1024 - 1) {})

        LogInfo("nuevo")

        Assert.Single(File.ReadAllLines(_file))
        Assert.Equal(2, Directory.GetFiles(_folder).Length)
    End Sub

End Class
