' The registration panel, with the licence check in force: every run here is unregistered.
Public Class RegistrationTests
    Implements IDisposable

    Private ReadOnly hardwareIni As String = Path.Combine(Application.StartupPath, "zchardware.ini")
    Private ReadOnly request As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory), "注册申请文件.wb")

    Public Sub Dispose() Implements IDisposable.Dispose
        File.Delete(hardwareIni)
        File.Delete(request)
    End Sub

    <Fact>
    Public Sub CpuBindingWritesTheRequestFileAndTheWindowStaysUnregistered()
        Directory.CreateDirectory(Path.GetDirectoryName(request))
        File.Delete(request)
        Using f As main = Window.Open(), d As New Dialogs("cpubd,OK_Button,Cancel_Button", "OK")
            Window.Handle(f, "Label53_Click_2")
            Assert.Equal({"注册向导", "注册申请文件已在桌面上生成。"}, d.Messages.ToArray())
        End Using
        Assert.Equal("1", GetINI("zchardware", "hardware", "", hardwareIni))
        Dim cpu As String = PhysicalDrive.getcpuid()
        Assert.Matches("^[0-9A-F]{16}$", cpu)
        Assert.Equal(jmzcm(cpu) & vbCrLf, File.ReadAllText(request))
        Using f As main = Window.Open()
            Assert.Equal("(未注册)", f.zcts.Text)
        End Using
    End Sub

    <Fact>
    Public Sub ImportOfAFileThatDoesNotMatchAndExportWithoutLicenceAreRefused()
        WriteINI("zchardware", "hardware", "1", hardwareIni)
        Dim dir As String = Books.NewFolder()
        Dim licence As String = Path.Combine(dir, "授权文件.wb")
        File.WriteAllText(licence, "0123456789" & vbCrLf)
        Using f As main = Window.Open(), d As New Dialogs(licence, "OK", dir, "OK")
            Window.Handle(f, "Button5_Click")
            Window.Handle(f, "Button1_Click_1")
            Assert.Equal({"导入注册信息错误，请重新导入！", "授权文件不存在，你可能没注册！"}, d.Messages.ToArray())
            Assert.Equal("(未注册)", f.zcts.Text)
        End Using
        Assert.Equal({licence}, Directory.GetFiles(dir))
        Assert.Equal("0123456789" & vbCrLf, File.ReadAllText(licence))
    End Sub
End Class
