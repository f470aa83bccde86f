Public Class IniTests
    <Fact>
    Public Sub WriteThenReadKeepsValuesAndMissingKeyGivesDefault()
        Dim file As String = Path.Combine(Path.GetTempPath(), "initest_" & Guid.NewGuid().ToString("N") & ".ini")
        WriteINI("hbsz", "hbfsop", "3", file)
        WriteINI("hbsz", "hbfilename", "合并结果", file)
        WriteINI("other", "k", "v", file)
        WriteINI("hbsz", "hbfsop", "7", file)
        Assert.Equal("7", GetINI("hbsz", "hbfsop", "", file))
        Assert.Equal("合并结果", GetINI("HBSZ", "hbfilename", "", file))
        Assert.Equal("v", GetINI("other", "k", "", file))
        Assert.Equal("dflt", GetINI("hbsz", "nokey", "dflt", file))
        Assert.Equal("dflt", GetINI("nosection", "k", "dflt", file))
        Assert.Equal("dflt", GetINI("hbsz", "k", "dflt", file & ".missing"))
    End Sub
End Class
