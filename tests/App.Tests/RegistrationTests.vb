' The registration panel, with the licence check in force: every run here is unregistered.
Public Class RegistrationTests
    Implements IDisposable

    ''' <summary>
    ''' Ini file beside the program that the CPU binding writes and the second test seeds; Dispose
    ''' deletes it so each test starts without a value left by another.
    ''' </summary>
    Private ReadOnly hardwareIni As String = Path.Combine(Application.StartupPath, "zchardware.ini")
    Private ReadOnly request As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory), "注册申请文件.wb")

    ''' <summary>
    ''' xUnit builds a new instance for each test and disposes it afterwards, so both files go after
    ''' every test; File.Delete does nothing when a file is absent.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        File.Delete(hardwareIni)
        File.Delete(request)
    End Sub

    <Fact>
    Public Sub CpuBindingWritesTheRequestFileAndTheWindowStaysUnregistered()
        ' The desktop folder may be missing on a test machine; CreateDirectory leaves an existing
        ' one alone.
        Directory.CreateDirectory(Path.GetDirectoryName(request))
        File.Delete(request)
        Using f As main = Window.Open(), d As New Dialogs("cpubd,OK_Button,Cancel_Button", "OK")
            Window.Handle(f, "Button4_Click")
            Assert.Equal({"注册向导", "注册申请文件已在桌面上生成。"}, d.Messages.ToArray())
        End Using
        ' The binding records 1 under hardware, the same value the import test writes to start
        ' bound.
        Assert.Equal("1", GetINI("zchardware", "hardware", "", hardwareIni))
        Dim cpu As String = PhysicalDrive.getcpuid()
        Assert.Matches("^[0-9A-F]{16}$", cpu)
        Assert.Equal(jmzcm(cpu) & vbCrLf, File.ReadAllText(request))
        ' Bound to the CPU, a merge reads the CPU id again and still runs as the trial: 5 rows of the file, from row 1.
        Dim dir As String = Books.NewFolder()
        ' Nine rows, more than the trial keeps, so the 5 rows in the output come from the limit
        ' and not from the file's size.
        Books.Make(Path.Combine(dir, "a.xlsx"), ("S", Enumerable.Range(0, 9).Select(Function(i) New Object() {"r" & i}).ToArray()))
        Using f As main = Window.Open(), d As New Dialogs()
            Assert.Equal("(未注册)", f.zcts.Text)
            f.filelistbox.Items.Add(Path.Combine(dir, "a.xlsx"))
            f.hbsavedir.Text = dir
            f.allsthztoone()
            Assert.Equal("(未注册)", f.zcts.Text)
        End Using
        Assert.Equal(5, Books.Rows(Path.Combine(dir, "合并后的excel文件.xlsx")).Count)
    End Sub

    <Fact>
    Public Sub ImportOfAFileThatDoesNotMatchAndExportWithoutLicenceAreRefused()
        WriteINI("zchardware", "hardware", "1", hardwareIni)
        Dim dir As String = Books.NewFolder()
        Dim licence As String = Path.Combine(dir, "授权文件.wb")
        ' Licence text that cannot match this machine's request, so the import is refused.
        File.WriteAllText(licence, "0123456789" & vbCrLf)
        ' Answers in the order the boxes appear: the licence path to the open dialog, OK, the
        ' folder to the export picker, OK.
        Using f As main = Window.Open(), d As New Dialogs(licence, "OK", dir, "OK")
            Window.Handle(f, "Button5_Click")
            Window.Handle(f, "Button1_Click_1")
            Assert.Equal({"导入注册信息错误，请重新导入！", "授权文件不存在，你可能没注册！"}, d.Messages.ToArray())
            Assert.Equal("(未注册)", f.zcts.Text)
        End Using
        ' The refused export writes nothing beside the licence and leaves its content unchanged.
        Assert.Equal({licence}, Directory.GetFiles(dir))
        Assert.Equal("0123456789" & vbCrLf, File.ReadAllText(licence))
    End Sub
End Class
