' The clear-macros panel (清除宏): files from Button7 or dropped on filelist2, threaddelmac (what Button6 starts).
Public Class ClearMacroTests
    ''' <summary>
    ''' Rows of one header and two data lines, written as the visible sheet of each test workbook
    ''' and read back after the run to show that its cell values are unchanged.
    ''' </summary>
    Private Shared ReadOnly Data As Object()() = {New Object() {"名称", "数量"}, New Object() {"甲", 1.0}, New Object() {"乙", 2.0}}
    ''' <summary>
    ''' ISO-8859-1 maps each char from 0 to 255 to the one byte of the same value, so strings built
    ''' with ChrW become exact byte streams.
    ''' </summary>
    Private Shared ReadOnly Latin1 As Text.Encoding = Text.Encoding.GetEncoding(28591)

    ' A workbook with the visible sheet 表一, the hidden sheet 隐藏, the very hidden sheet 深藏, the hidden name 秘密
    ' and a VBA project (ThisWorkbook and Module1, each with a Sub): in .xls the _VBA_PROJECT_CUR storage, in .xlsm the
    ' vbaProject.bin part. The project holds what Excel reads first (PROJECT, VBA/dir, the module streams) and no more.
    Private Shared Function Macro(file As String) As String
        ' Make writes the three sheets at indices 0, 1 and 2; the next lines hide indices 1 and 2
        ' in place and write the file again.
        Books.Make(file, ("表一", Data), ("隐藏", {New Object() {"h"}}), ("深藏", {New Object() {"v"}}))
        Dim book As IWorkbook
        Using s As New FileStream(file, FileMode.Open)
            book = WorkbookFactory.Create(s)
        End Using
        book.SetSheetHidden(1, SheetState.Hidden)
        book.SetSheetHidden(2, SheetState.VeryHidden)
        Dim name As IName = book.CreateName()
        name.NameName = "秘密"
        name.RefersToFormula = "'表一'!$A$1"
        Dim vba As New POIFSFileSystem(), ms As New MemoryStream()
        If TypeOf book Is NPOI.HSSF.UserModel.HSSFWorkbook Then
            ' Sets bit 0, the hidden flag, in the option flags of the one name record, the name
            ' just created.
            CType(book, NPOI.HSSF.UserModel.HSSFWorkbook).GetNameRecord(0).OptionFlag = 1
            book.Write(ms)
            ' An .xls is itself a compound file, so its bytes are reopened as one and the VBA
            ' storage is added beside the workbook stream.
            vba = New POIFSFileSystem(New MemoryStream(ms.ToArray()))
            Project(vba.Root.CreateDirectory("_VBA_PROJECT_CUR"))
            ' A fresh stream, since ms still holds the workbook bytes read at the line before.
            ms = New MemoryStream()
            vba.WriteFileSystem(ms)
        Else
            ' Reflection reaches the name's non-public CT_DefinedName so that its hidden attribute
            ' can be set in the .xlsx XML.
            CType(name.GetType().GetMethod("GetCTName", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(name, Nothing), NPOI.OpenXmlFormats.Spreadsheet.CT_DefinedName).hidden = True
            Dim x As NPOI.XSSF.UserModel.XSSFWorkbook = CType(book, NPOI.XSSF.UserModel.XSSFWorkbook)
            Dim part = x.Package.CreatePart(NPOI.OpenXml4Net.OPC.PackagingUriHelper.CreatePartName("/xl/vbaProject.bin"), "application/vnd.ms-office.vbaProject")
            ' Links the part from the workbook part with the vbaProject relationship type.
            x.GetPackagePart().AddRelationship(part.PartName, NPOI.OpenXml4Net.OPC.TargetMode.Internal, "http://schemas.microsoft.com/office/2006/relationships/vbaProject")
            ' In an .xlsm, vbaProject.bin is a compound file of its own, so the project goes at
            ' that file's root, not under a storage.
            Project(vba.Root)
            Using s As Stream = part.GetOutputStream()
                vba.WriteFileSystem(s)
            End Using
            ' The package is written after the part's stream is closed, so the part's bytes are in
            ' it.
            book.Write(ms)
        End If
        IO.File.WriteAllBytes(file, ms.ToArray())
        Return file
    End Function

    Private Shared Sub Project(root As DirectoryEntry)
        ' Names one document module and one standard module, matching the two module streams and
        ' dir records made below.
        root.CreateDocument("PROJECT", New MemoryStream(Latin1.GetBytes("Document=ThisWorkbook/&H00000000" & vbCrLf & "Module=Module1" & vbCrLf)))
        Dim vba As DirectoryEntry = root.CreateDirectory("VBA"), dir As String = ""
        ' A dir record is a 2-byte id and a 4-byte length, both little-endian, then the data. Here
        ' the length is one char and three zeros, so data must be under 256 chars.
        Dim rec = Function(id As Integer, s As String) ChrW(id) & ChrW(0) & ChrW(s.Length) & New String(ChrW(0), 3) & s
        For Each m As String In {"ThisWorkbook", "Module1"}
            ' MODULENAME, MODULESTREAMNAME, MODULEOFFSET 0, end of module.
            dir &= rec(&H19, m) & rec(&H1A, m) & rec(&H31, New String(ChrW(0), 4)) & rec(&H2B, "")
            ' Each module stream is compressed source text with its VB_Name attribute and one
            ' empty Sub.
            vba.CreateDocument(m, Pack("Attribute VB_Name = """ & m & """" & vbCrLf & "Sub Run" & m & "()" & vbCrLf & "End Sub" & vbCrLf))
        Next
        vba.CreateDocument("dir", Pack(dir))
    End Sub

    ' An MS-OVBA compressed container of one chunk holding only literal bytes (for text under 4096 bytes).
    Private Shared Function Pack(s As String) As Stream
        Dim body As String = ""
        ' Each group of up to 8 chars gets a flag byte of 0, marking all of them as literal bytes.
        For i As Integer = 0 To s.Length - 1 Step 8
            body &= ChrW(0) & s.Substring(i, Math.Min(8, s.Length - i))
        Next
        ' The chunk header stores the chunk size minus 3. With the 2 header bytes, that is
        ' body.Length - 1. For 20 chars, body is 3 flags + 20 = 23, so n = 22 and the header bytes
        ' are 22 and &HB0.
        Dim n As Integer = body.Length - 1
        ' The leading 1 is the container signature. &HB0 sets the compressed flag and the chunk
        ' signature bits above the top 4 bits of n.
        Return New MemoryStream(Latin1.GetBytes(ChrW(1) & ChrW(n And 255) & ChrW(&HB0 Or n >> 8) & body))
    End Function

    ' What a saved file still holds: hidden sheets, defined names, a VBA project.
    Private Shared Function Kept(file As String) As (Hidden As Integer, Names As Integer, Vba As Boolean)
        Dim bytes As Byte() = IO.File.ReadAllBytes(file)
        Dim book As IWorkbook = WorkbookFactory.Create(New MemoryStream(bytes))
        ' Counts sheets that are hidden or very hidden, so one count covers both states.
        Dim hidden As Integer = Enumerable.Range(0, book.NumberOfSheets).Count(Function(i) book.IsSheetHidden(i) OrElse book.IsSheetVeryHidden(i))
        ' A compound file begins with byte &HD0, which marks the .xls case; any other file is
        ' opened as the zip of an .xlsx or .xlsm.
        If bytes(0) = &HD0 Then Return (hidden, book.NumberOfNames, New POIFSFileSystem(New MemoryStream(bytes)).Root.HasEntry("_VBA_PROJECT_CUR"))
        Using z As New ICSharpCode.SharpZipLib.Zip.ZipFile(New MemoryStream(bytes))
            Return (hidden, book.NumberOfNames, z.GetEntry("xl/vbaProject.bin") IsNot Nothing)
        End Using
    End Function

    <Fact>
    Public Sub PickedFilesLoseHiddenSheetsMacrosAndHiddenNames()
        Dim dir As String = Books.NewFolder()
        Dim xlsm As String = Macro(Path.Combine(dir, "宏.xlsm")), xls As String = Macro(Path.Combine(dir, "宏.xls")), plain As String = Path.Combine(dir, "无宏.xlsx")
        Books.Make(plain, ("数据", Data))
        Try
            ' The first reply fills the file dialog with the three names. OK answers the count
            ' message, and Yes answers the trial notice and each of the four hidden-sheet
            ' questions.
            Using f As main = Window.Open(), d As New Dialogs(xlsm & "|" & xls & "|" & plain, "OK", "Yes", "Yes", "Yes", "Yes", "Yes")
                Window.Handle(f, "clearbt_Click")
                Window.Handle(f, "Button7_Click")
                f.delmacrocheck.Checked = True
                ' Called directly on the test thread, so the dialogs are answered by the timer on
                ' that same thread.
                f.threaddelmac()
                Dim ask As String = "当前文件中有隐藏工作表:{0}，是否将其删除？"
                ' The plain file has no hidden sheet, so it raises no question; each macro file
                ' raises one per hidden sheet.
                Assert.Equal({"本次加入到列表文件共： 3 个文件,请注意检查！", "软件未注册，有隐藏工作表将被直接删除，不进行提示，是否继续？",
                              String.Format(ask, "隐藏"), String.Format(ask, "深藏"), String.Format(ask, "隐藏"), String.Format(ask, "深藏"), "你选择的文件宏已清除完毕！"}, d.Messages)
                Assert.Equal("宏清除完毕！", f.jdlabel2.Text)
            End Using
            For Each file As String In {xlsm, xls}
                ' Both hidden sheets are deleted.
                Assert.Equal({"表一"}, Books.SheetNames(file))
                Assert.Equal((0, 0, False), Kept(file))
                Assert.Equal(Data, Books.Rows(file, "表一"))
            Next
            Assert.Equal(Data, Books.Rows(plain))
        Finally
            ' Runs even when an assertion fails.
            IO.File.Delete(Path.Combine(Application.StartupPath, "sz.ini"))
        End Try
    End Sub

    <Fact>
    Public Sub DroppedFileKeepsMacrosAndNamesWithoutTheMacroBox()
        Dim xls As String = Macro(Path.Combine(Books.NewFolder(), "宏.xls"))
        ' No answers Button6's question. Yes answers the trial notice, No answers the 隐藏 question
        ' and Yes answers the 深藏 question.
        Using f As main = Window.Open(), d As New Dialogs("No", "Yes", "No", "Yes")
            Dim before As Threading.Thread = pubthread
            Window.Handle(f, "Button6_Click")
            ' The same thread object after No shows that Button6 started no new thread.
            Assert.Same(before, pubthread)
            ' Only .xls, .xlsx and .csv are taken from a drop.
            Dim drop As New DragEventArgs(New DataObject(DataFormats.FileDrop, {xls, "/tmp/b.xlsm", "/tmp/c.txt"}), 0, 0, 0, DragDropEffects.Link, DragDropEffects.Link)
            ' The drop handler is non-public, so it is invoked through reflection with a made-up
            ' drag event.
            f.GetType().GetMethod("filelist2_DragDrop", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(f, {f.filelist2, drop})
            Assert.Equal({xls}, f.filelist2.Items.Cast(Of String))
            ' A dropped file is also added to the main file list.
            Assert.Equal({xls}, f.filelistbox.Items.Cast(Of String))
            f.threaddelmac()
            ' Button6's question, then the trial notice, the two sheets and the end.
            Assert.Equal(5, d.Messages.Count)
            Assert.StartsWith("如果你已经打开了Excel文件", d.Messages(0))
        End Using
        ' No to 隐藏 keeps it hidden; 深藏 is deleted; the macros and the hidden name stay.
        Assert.Equal({"表一", "隐藏"}, Books.SheetNames(xls))
        Assert.Equal((1, 1, True), Kept(xls))
        Assert.Equal(Data, Books.Rows(xls, "表一"))
    End Sub

    <Fact>
    Public Sub PasswordOptionStillSavesTheFile()
        Dim xlsm As String = Macro(Path.Combine(Books.NewFolder(), "宏.xlsm"))
        Using f As main = Window.Open(), d As New Dialogs("Yes", "Yes", "Yes")
            f.filelist2.Items.Add(xlsm)
            f.delmacrocheck.Checked = True
            ' The password option is chosen with a password, and the run still ends in its
            ' completion message.
            f.yespassradio.Checked = True
            f.passwordtext.Text = "pw"
            f.threaddelmac()
            Assert.Equal("你选择的文件宏已清除完毕！", d.Messages.Last())
        End Using
        Assert.Equal({"表一"}, Books.SheetNames(xlsm))
        ' The hidden name and the VBA project are gone, as in the picked-files case.
        Assert.Equal((0, 0, False), Kept(xlsm))
    End Sub

    <Fact>
    Public Sub AFileThatFailsToOpenIsNotReportedCleared()
        Dim dir As String = Books.NewFolder()
        Dim xls As String = Macro(Path.Combine(dir, "宏.xls")), bad As String = Path.Combine(dir, "坏.xls")
        ' Text that no workbook reader can open, placed after a valid file in the list.
        IO.File.WriteAllText(bad, "不是工作簿")
        ' The error handler ends with pubthread.Abort(): here a thread that has already ended.
        pubthread = New Threading.Thread(Sub() Return)
        pubthread.Start()
        pubthread.Join()
        ' Three Yes replies answer the trial notice and the two hidden-sheet questions of the
        ' valid file.
        Using f As main = Window.Open(), d As New Dialogs("Yes", "Yes", "Yes")
            f.filelist2.Items.AddRange({xls, bad})
            f.delmacrocheck.Checked = True
            f.threaddelmac()
            ' The last box is the error handler's text, not the completion message.
            Assert.StartsWith("     当你看到该提示时", d.Messages.Last())
            Assert.DoesNotContain("你选择的文件宏已清除完毕！", d.Messages)
        End Using
        ' The valid file listed before the failing one has still been cleared and saved.
        Assert.Equal({"表一"}, Books.SheetNames(xls))
    End Sub
End Class
