' Event handlers for the main form's controls: they gather Excel and CSV paths into filelistbox
' (and filelist2), reorder or remove them, switch option panels and help text when a merge mode is
' chosen, and start the chosen merge or macro cleanup on a worker thread held in pubthread.
' Starting work follows a fixed order: confirm with the user, call killexcel, then start the
' worker. Stopping only sets stophbbz for that worker to see. The file pickers share
' FolderBrowserDialog1 and OpenFileDialog1, and the last source folder is kept in sz.ini under
' section hbsz, key selfilepath. The license import checks a .wb file against a value built from a
' hardware serial and then writes excelreg.z, which the export handler copies out.
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Threading
Namespace ExcelMerge
Partial Public Class main
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Adds every .xls, .xlsx and .xlsm file (pattern "*.xls*") and every .csv file under the
    ''' chosen folder, subfolders included, to filelistbox. Existing entries are kept, so the count
    ''' in the closing message is the list total, not just this batch.
    ''' </summary>
    Private Sub selfolder_Click_1(sender As System.Object, e As System.EventArgs) Handles selfolder.Click
        Dim s As String
        Dim tcsfile As String
        Dim sfiles As String
        Dim filepath As String
        ' Cancelling leaves the list unchanged.
        If FolderBrowserDialog1.ShowDialog() = Windows.Forms.DialogResult.Cancel Then
            Exit Sub
        End If
        Dim coname As String = Dir(FolderBrowserDialog1.SelectedPath + "\*.xls", FileAttribute.System Or FileAttribute.Hidden Or FileAttribute.ReadOnly)
        ' Appends a backslash only when it is missing, so "D:\data" becomes "D:\data\" while "C:\"
        ' stays as it is.
        If Strings.Right(FolderBrowserDialog1.SelectedPath, 1) <> "\" Then
            filepath = FolderBrowserDialog1.SelectedPath + "\"
        Else
            filepath = FolderBrowserDialog1.SelectedPath
        End If
        ' Any error raised while listing or adding files jumps to tcs, not only an access failure.
        ' Files added before the error stay in the list.
        On Error GoTo tcs
        For Each s In My.Computer.FileSystem.GetFiles(filepath, FileIO.SearchOption.SearchAllSubDirectories, "*.xls*")
            filelistbox.Items.Add(s)
        Next
        For Each sfiles In My.Computer.FileSystem.GetFiles(filepath, FileIO.SearchOption.SearchAllSubDirectories, "*.csv")
            filelistbox.Items.Add(sfiles)
        Next
        MsgBox("本次加入到合并列表文件共：" + Str(filelistbox.Items.Count) + " 个文件,请注意检查！", MsgBoxStyle.Information, "Excel合并精灵")
        Exit Sub
tcs:
        MsgBox("没有足够的权限访问选择的目录！", MsgBoxStyle.Critical, "Excel合并精灵")
    End Sub

    Private Sub selfolder_MouseMove(sender As System.Object, e As System.Windows.Forms.MouseEventArgs) Handles selfolder.MouseMove
        selfolder.Image = My.Resources.选择文件夹2
    End Sub

    ''' <summary>
    ''' Starts the merge chosen by the mode options on a worker thread. An empty list or a No answer
    ''' stops before any Excel process is touched.
    ''' </summary>
    Private Sub starthb_Click(sender As System.Object, e As System.EventArgs) Handles starthb.Click
        If filelistbox.Items.Count = 0 Then
            MsgBox("请添加要合并的文件！", MsgBoxStyle.Critical, "Excel合并精灵")
            Exit Sub
        End If
        If MsgBox("如果你已经打开了Excel文件，请立即保存并关闭，否则程序将自动关闭所有已经打开的Excel文件，是否继续？", vbYesNo + vbQuestion, "Excel合并精灵") = vbNo Then
            Exit Sub
        End If
        ' Runs only after the user has answered Yes to the warning that open Excel files will be
        ' closed.
        killexcel()
        ' Turning off the form's cross-thread check lets the worker methods started below read and
        ' update controls directly, without raising InvalidOperationException.
        CheckForIllegalCrossThreadCalls = False
        ' Each checked option starts its own Thread running the matching merge method, and
        ' pubthread keeps the last one started. The handler returns right after starting, so the
        ' form stays responsive while the merge runs.
        If hzhbradio.Checked = True Then
            pubthread = New Thread(AddressOf allsthztoone)
            pubthread.Start()
        End If
        If fkhbradio.Checked = True Then
            pubthread = New Thread(AddressOf sttost)
            pubthread.Start()
        End If
        If dwjhbradio.Checked = True Then
            pubthread = New Thread(AddressOf dwjtoworkbook)
            pubthread.Start()
        End If
        If gzbhzradio.Checked = True Then
            pubthread = New Thread(AddressOf sheettogzb)
            pubthread.Start()
        End If
        If dygszljradio.Checked = True Then
            pubthread = New Thread(AddressOf dygszljhb)
            pubthread.Start()
        End If
        If dygsjljradio.Checked = True Then
            pubthread = New Thread(AddressOf dygsjljhb)
            pubthread.Start()
        End If
        If jdlhbradio.Checked = True Then
            pubthread = New Thread(AddressOf jdlhb)
            pubthread.Start()
        End If
        If znlhbradio.Checked = True Then
            pubthread = New Thread(AddressOf znlhb)
            pubthread.Start()
        End If
        If gjzdygsz.Checked = True Then
            pubthread = New Thread(AddressOf gjzflszljhb)
            pubthread.Start()
        End If
        If gjzdyglj.Checked = True Then
            pubthread = New Thread(AddressOf gjzflsjljhb)
            pubthread.Start()
        End If
        kshbbtgroupunenable()
    End Sub

    Private Sub starthb_MouseMove(sender As System.Object, e As System.Windows.Forms.MouseEventArgs) Handles starthb.MouseMove
        starthb.Image = My.Resources.开始合并2
    End Sub

    ''' <summary>
    ''' Only raises the shared stophbbz flag. The thread in pubthread is not aborted, so the merge
    ''' stops only when its worker code reads this flag.
    ''' </summary>
    Private Sub stophb_Click_1(sender As System.Object, e As System.EventArgs) Handles stophb.Click
        stophbbz = True
    End Sub

    Private Sub stophb_MouseMove(sender As System.Object, e As System.Windows.Forms.MouseEventArgs) Handles stophb.MouseMove
        stophb.Image = My.Resources.停止合并2
    End Sub

    ''' <summary>
    ''' Moving from seldirbt onto the surrounding panel restores its first image, undoing the swap
    ''' in seldirbt_MouseMove.
    ''' </summary>
    Private Sub Panel2_MouseMove(sender As System.Object, e As System.Windows.Forms.MouseEventArgs) Handles Panel2.MouseMove
        seldirbt.Image = My.Resources.保存文件夹1
    End Sub

    ''' <summary>
    ''' Stores the chosen output folder in hbsavedir. Cancelling keeps the previous text.
    ''' </summary>
    Private Sub seldirbt_Click(sender As System.Object, e As System.EventArgs) Handles seldirbt.Click
        If FolderBrowserDialog1.ShowDialog() = Windows.Forms.DialogResult.Cancel Then
            Exit Sub
        End If
        hbsavedir.Text = FolderBrowserDialog1.SelectedPath
    End Sub

    Private Sub seldirbt_MouseMove(sender As System.Object, e As System.Windows.Forms.MouseEventArgs) Handles seldirbt.MouseMove
        seldirbt.Image = My.Resources.保存文件夹2
    End Sub

    Private Sub TabPage5_Click(sender As System.Object, e As System.EventArgs) Handles TabPage5.Click

    End Sub

    Private Sub GroupBox7_Enter(sender As System.Object, e As System.EventArgs) Handles GroupBox7.Enter

    End Sub

    Private Sub GroupBox7_MouseMove(sender As System.Object, e As System.Windows.Forms.MouseEventArgs) Handles GroupBox7.MouseMove
        seldirbt.Image = My.Resources.保存文件夹1
    End Sub

    ''' <summary>
    ''' Opens zcbdxz modally, so this handler waits until that form closes.
    ''' </summary>
    Private Sub Button4_Click(sender As System.Object, e As System.EventArgs) Handles Button4.Click
        zcbdxz.ShowDialog()
    End Sub

    Private Sub Button4_MouseMove(sender As System.Object, e As System.Windows.Forms.MouseEventArgs) Handles Button4.MouseMove
        Button4.Image = My.Resources.生成注册文件2
    End Sub

    ''' <summary>
    ''' Moving from the buttons onto Panel3 restores the first image of Button4, Button5 and
    ''' Button1.
    ''' </summary>
    Private Sub Panel3_MouseMove(sender As System.Object, e As System.Windows.Forms.MouseEventArgs) Handles Panel3.MouseMove
        Button4.Image = My.Resources.生成注册文件1
        Button5.Image = My.Resources.导入授权文件1
        Button1.Image = My.Resources.导出授权文件1
    End Sub

    ''' <summary>
    ''' Imports a license file. It builds a value from a hardware serial, compares it with the
    ''' chosen .wb file's text, and on a match regenerates the files in the system directory's exwb
    ''' folder.
    ''' </summary>
    Private Sub Button5_Click(sender As System.Object, e As System.EventArgs) Handles Button5.Click
        Dim dire As String
        Dim ninput As String
        Dim zcdir As String
        Dim sourfile As String
        Dim desfile As String
        Dim selfile As String
        Dim ninputfile As String
        Dim uninput As String
        Dim zchardl As String
        Dim inifile As String
        ' The hardware key in zchardware.ini picks the gethardwaresn argument: "1", "2" or "3".
        ' For any other value, including a missing key (default ""), ninput stays Nothing.
        inifile = Application.StartupPath + "\zchardware.ini"
        zchardl = GetINI("zchardware", "hardware", "", inifile)
        If zchardl = "1" Then
            ninput = gethardwaresn(1)
        Else
            If zchardl = "2" Then
                ninput = gethardwaresn(2)
            End If
            If zchardl = "3" Then
                ninput = gethardwaresn(3)
            End If
        End If
        With OpenFileDialog1
            .Title = "选择授权文件"
            .Filter = "授权文件|*.wb"
            .Multiselect = False
            .FileName = ""
        End With
        If OpenFileDialog1.ShowDialog() = Windows.Forms.DialogResult.Cancel Then Exit Sub
        ninputfile = OpenFileDialog1.FileName
        ' Surrounding spaces and every CR and LF are removed, so a file saved with a trailing
        ' newline or split across lines still compares equal.
        uninput = LTrim$(RTrim$(System.IO.File.ReadAllText(ninputfile)))
        uninput = Replace(uninput, vbCr, "")
        uninput = Replace(uninput, vbLf, "")
        Dim inputres As Integer
        ' StrComp returns 0 only on a match. Any other result rejects the file before the exwb
        ' folder is touched.
        inputres = StrComp(jm(ninput), uninput)
        If inputres <> 0 Then
            MsgBox("导入注册信息错误，请重新导入！", MsgBoxStyle.Critical, "Excel合并精灵")
            Exit Sub
        End If
        MsgBox("注册信息导入成功！", MsgBoxStyle.Information, "Excel合并精灵")
        zcts.Text = "(已注册)"
        ninput = jmzcm(ninput)
        dire = System.Environment.SystemDirectory
        sourfile = (dire & "\exwb\excelregsource.w")
        ' The exwb folder is deleted with all its contents and then recreated, so no
        ' excelregsource.w or excelreg.z from an earlier import survives.
        If IO.Directory.Exists(dire & "\exwb\") = True Then IO.Directory.Delete(dire & "\exwb\", True)
        IO.Directory.CreateDirectory(dire & "\exwb\")
        ' ninput now holds the jmzcm result. It is written to excelregsource.w and read straight
        ' back below.
        writearray(sourfile, ninput)
        zcdir = sourfile
        ' Reading the file back, stripping line breaks, then applying mizcm and jm produces
        ' excelreg.z, the file Button1_Click_1 exports as 授权文件.wb.
        If System.IO.File.Exists(zcdir) = True Then
            uninput = System.IO.File.ReadAllText(zcdir)
            uninput = Replace(uninput, vbCr, "")
            uninput = Replace(uninput, vbLf, "")
            uninput = mizcm(uninput)
            desfile = (dire & "\exwb\excelreg.z")
            uninput = jm(uninput)
            writearray(desfile, uninput)
        End If
    End Sub

    Private Sub Button5_MouseMove(sender As System.Object, e As System.Windows.Forms.MouseEventArgs) Handles Button5.MouseMove
        Button5.Image = My.Resources.导入授权文件2
    End Sub

    ''' <summary>
    ''' Copies excelreg.z into a user-chosen folder as 授权文件.wb. It reports an error if no import has
    ''' produced that file.
    ''' </summary>
    Private Sub Button1_Click_1(sender As System.Object, e As System.EventArgs) Handles Button1.Click
        Dim dire As String
        Dim sourfile As String
        Dim desfile As String
        If FolderBrowserDialog1.ShowDialog() = Windows.Forms.DialogResult.Cancel Then
            Exit Sub
        End If
        If Strings.Right(FolderBrowserDialog1.SelectedPath, 1) <> "\" Then
            dire = FolderBrowserDialog1.SelectedPath + "\"
        Else
            dire = FolderBrowserDialog1.SelectedPath
        End If
        sourfile = (System.Environment.SystemDirectory & "\exwb\excelreg.z")
        If File.Exists(sourfile) Then
            ' File.Copy without an overwrite flag throws if the target exists, so an existing file
            ' is deleted first, and only after the user confirms.
            If File.Exists(dire + "授权文件.wb") Then
                If MsgBox("导出路径下已经存在授权文件.wb，是否覆盖？", vbYesNo + vbQuestion, "Excel合并精灵") = vbNo Then
                    Exit Sub
                End If
                File.Delete(dire + "授权文件.wb")
            End If
            File.Copy(sourfile, dire + "授权文件.wb")
        Else
            MsgBox("授权文件不存在，你可能没注册！", MsgBoxStyle.Critical, "Excel合并精灵")
            Exit Sub
        End If
        MsgBox("授权文件导出成功！", MsgBoxStyle.Information, "Excel合并精灵")
    End Sub

    Private Sub Button1_MouseMove(sender As System.Object, e As System.Windows.Forms.MouseEventArgs) Handles Button1.MouseMove
        Button1.Image = My.Resources.导出授权文件2
    End Sub

    ''' <summary>
    ''' Adds the chosen files to both filelistbox and filelist2 and remembers their folder for the
    ''' next dialog.
    ''' </summary>
    Private Sub Button7_Click(sender As System.Object, e As System.EventArgs) Handles Button7.Click
        Dim spath As String
        OpenFileDialog1.Multiselect = True
        OpenFileDialog1.InitialDirectory = GetINI("hbsz", "selfilepath", "", Application.StartupPath + "\sz.ini")
        OpenFileDialog1.RestoreDirectory = True
        OpenFileDialog1.FileName = ""
        ' Each extension is a separate filter entry, so the dialog lists one file type at a time.
        OpenFileDialog1.Filter = "Excel文件(*.xls)|*.xls|Excel文件(*.xlsx)|*.xlsx|Excel文件(*.csv)|*.csv|Excel文件(*.xlsm)|*.xlsm"
        If OpenFileDialog1.ShowDialog() <> Windows.Forms.DialogResult.Cancel Then
            ' Cuts the first file's path at its last separator. For "C:\data\a.xls", InStrRev
            ' returns 8, so Mid keeps 7 characters, giving "C:\data". All names in one selection
            ' share that folder.
            spath = Mid(OpenFileDialog1.FileNames(0), 1, InStrRev(OpenFileDialog1.FileNames(0), IO.Path.DirectorySeparatorChar) - 1)
            WriteINI("hbsz", "selfilepath", spath, Application.StartupPath + "\sz.ini")
            filelistbox.Items.AddRange(OpenFileDialog1.FileNames)
            filelist2.Items.AddRange(OpenFileDialog1.FileNames)
            ' The count shown is filelist2's total, which includes files added earlier.
            MsgBox("本次加入到列表文件共：" + Str(filelist2.Items.Count) + " 个文件,请注意检查！", MsgBoxStyle.Information, "Excel合并精灵")
        End If
    End Sub

    Private Sub Button7_MouseMove(sender As System.Object, e As System.Windows.Forms.MouseEventArgs) Handles Button7.MouseMove
        Button7.Image = My.Resources.选择文件22
    End Sub

    ''' <summary>
    ''' Moving from the buttons onto Panel4 restores the first image of Button7 and Button6.
    ''' </summary>
    Private Sub Panel4_MouseMove(sender As System.Object, e As System.Windows.Forms.MouseEventArgs) Handles Panel4.MouseMove
        Button7.Image = My.Resources.选择文件11
        Button6.Image = My.Resources.开始清除宏病毒1
    End Sub

    Private Sub Panel4_Paint(sender As System.Object, e As System.Windows.Forms.PaintEventArgs) Handles Panel4.Paint

    End Sub

    ''' <summary>
    ''' Starts threaddelmac on a worker thread after the same warning and killexcel call used by
    ''' starthb_Click. Unlike that handler, it does not check whether any files were added.
    ''' </summary>
    Private Sub Button6_Click(sender As System.Object, e As System.EventArgs) Handles Button6.Click
        If MsgBox("如果你已经打开了Excel文件，请立即保存并关闭，否则程序将自动关闭所有已经打开的Excel程序，是否继续？", vbYesNo + vbQuestion, "Excel合并精灵") = vbNo Then
            Exit Sub
        End If
        killexcel()
        CheckForIllegalCrossThreadCalls = False
        pubthread = New Thread(AddressOf threaddelmac)
        pubthread.Start()
    End Sub

    Private Sub Button6_MouseMove(sender As System.Object, e As System.Windows.Forms.MouseEventArgs) Handles Button6.MouseMove
        Button6.Image = My.Resources.开始清除宏病毒2
    End Sub

    ''' <summary>
    ''' Swaps the selected item with the one above it: all items are copied to an array, the list is
    ''' cleared, two slots are swapped and the items re-added. For example, A,B,C with index 2
    ''' selected becomes A,C,B with index 1 selected. Index 0 or no selection (-1) fails the first
    ''' test, and nothing happens.
    ''' </summary>
    Private Sub moveup_Click(sender As System.Object, e As System.EventArgs) Handles moveup.Click
        If filelistbox.SelectedIndex > 0 And filelistbox.SelectedIndex < filelistbox.Items.Count Then
            Dim icount As Integer
            icount = filelistbox.Items.Count
            Dim index As Integer
            index = filelistbox.SelectedIndex
            ' The buffer has one slot per item.
            Dim iteminfo(icount) As String
            For n = 0 To filelistbox.Items.Count - 1
                iteminfo(n) = filelistbox.Items(n)
            Next
            filelistbox.Items.Clear()
            Dim m As String
            m = iteminfo(index)
            iteminfo(index) = iteminfo(index - 1)
            iteminfo(index - 1) = m
            ' Only indices 0 to icount-1 are re-added, so the item count is unchanged.
            For k = 0 To icount - 1
                filelistbox.Items.Add(iteminfo(k))
            Next
            ' The selection follows the moved item.
            filelistbox.SelectedIndex = index - 1
        End If
    End Sub

    Private Sub moveup_MouseMove(sender As System.Object, e As System.Windows.Forms.MouseEventArgs) Handles moveup.MouseMove
        moveup.Image = My.Resources.上移2
    End Sub

    ''' <summary>
    ''' Rebuilds filelistbox without the selected item. For example, A,B,C with index 1 selected
    ''' becomes A,C with A selected. Deleting index 0 leaves nothing selected. filelist2 is not
    ''' changed.
    ''' </summary>
    Private Sub delitem_Click_1(sender As System.Object, e As System.EventArgs) Handles delitem.Click
        Dim n As Integer
        If filelistbox.SelectedIndex >= 0 Then
            Dim icount As Integer
            icount = filelistbox.Items.Count
            Dim index As Integer
            index = filelistbox.SelectedIndex
            Dim iteminfo(icount) As String
            For n = 0 To filelistbox.Items.Count - 1
                iteminfo(n) = filelistbox.Items(n)
            Next
            filelistbox.Items.Clear()
            For n = 0 To icount - 1
                If n <> index Then
                    filelistbox.Items.Add(iteminfo(n))
                End If
            Next
            If index > 0 Then
                filelistbox.SelectedIndex = index - 1
            End If
        Else
            MsgBox("请选择要删除的项目！", MsgBoxStyle.Critical, "Excel合并精灵")
        End If
    End Sub

    Private Sub delitem_MouseMove(sender As System.Object, e As System.Windows.Forms.MouseEventArgs) Handles delitem.MouseMove
        delitem.Image = My.Resources.删除2
    End Sub

    ''' <summary>
    ''' Mirror of moveup_Click. The test admits indices 0 to Count-2, so the last item or no
    ''' selection does nothing. For example, A,B,C with index 0 selected becomes B,A,C with index 1
    ''' selected.
    ''' </summary>
    Private Sub movedown_Click(sender As System.Object, e As System.EventArgs) Handles movedown.Click
        If filelistbox.SelectedIndex < filelistbox.Items.Count - 1 And filelistbox.SelectedIndex >= 0 Then
            Dim icount As Integer
            Dim n As Integer
            icount = filelistbox.Items.Count
            Dim index As Integer
            index = filelistbox.SelectedIndex
            Dim iteminfo(icount) As String
            For n = 0 To filelistbox.Items.Count - 1
                iteminfo(n) = filelistbox.Items(n)
            Next
            filelistbox.Items.Clear()
            Dim m As String
            m = iteminfo(index)
            iteminfo(index) = iteminfo(index + 1)
            iteminfo(index + 1) = m
            For k = 0 To icount - 1
                filelistbox.Items.Add(iteminfo(k))
            Next
            filelistbox.SelectedIndex = index + 1
        End If
    End Sub

    Private Sub movedown_MouseMove(sender As System.Object, e As System.Windows.Forms.MouseEventArgs) Handles movedown.MouseMove
        movedown.Image = My.Resources.下移2
    End Sub

    ''' <summary>
    ''' Clears both lists. Besides Button7_Click, this is the only handler here that touches
    ''' filelist2.
    ''' </summary>
    Private Sub delall_Click(sender As System.Object, e As System.EventArgs) Handles delall.Click
        filelistbox.Items.Clear()
        filelist2.Items.Clear()
    End Sub

    Private Sub delall_MouseMove(sender As System.Object, e As System.Windows.Forms.MouseEventArgs) Handles delall.MouseMove
        delall.Image = My.Resources.删除全部2
    End Sub

    ''' <summary>
    ''' Checking any of jshb, oshb or allhb empties zdhbtext1 and zdhbtext2. These handlers act only
    ''' when the option becomes checked, not when it is cleared.
    ''' </summary>
    Private Sub jshb_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles jshb.CheckedChanged
        If jshb.Checked = True Then
            zdhbtext1.Text = ""
            zdhbtext2.Text = ""
        End If
    End Sub

    Private Sub oshb_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles oshb.CheckedChanged
        If oshb.Checked = True Then
            zdhbtext1.Text = ""
            zdhbtext2.Text = ""
        End If
    End Sub

    Private Sub allhb_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles allhb.CheckedChanged
        If allhb.Checked = True Then
            zdhbtext1.Text = ""
            zdhbtext2.Text = ""
        End If
    End Sub

    Private Sub Label33_Click(sender As System.Object, e As System.EventArgs) Handles Label33.Click

    End Sub

    ''' <summary>
    ''' Each mode handler acts only when its option becomes checked. It then sets the state for its
    ''' mode: the help text in szsm, which of GroupBox5 and GroupBox6 is enabled, the row inputs,
    ''' Combo1, Combo2 and Label1's caption. The four row-merge modes leave dygszsjstartrow and
    ''' dygszsjendrow as the previous mode set them.
    ''' </summary>
    Private Sub hzhbradio_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles hzhbradio.CheckedChanged
        If hzhbradio.Checked = True Then
            szsm.Text = "    将多个Excel文件中的指定工作表合并到一个excel文件的一个工作表中,你可以设置行列、工作薄工作表、合并内容来达到你的合并需求！"
            GroupBox5.Enabled = False
            GroupBox6.Enabled = True
            hbstartrow.Enabled = True
            hbendrow.Enabled = True
            hbprorow.Enabled = True
            Combo2.Enabled = True
            Combo1.Enabled = True
            Label1.Text = "有数据的最末一列"
        End If
    End Sub

    Private Sub fkhbradio_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles fkhbradio.CheckedChanged
        If fkhbradio.Checked = True Then
            szsm.Text = "    将多个Excel文件中的指定工作表分别对应合并到一个Excel文件的各对应表中,你可以设置行列、工作薄工作表、合并内容来达到你的合并需求！"
            GroupBox5.Enabled = False
            GroupBox6.Enabled = True
            hbstartrow.Enabled = True
            hbendrow.Enabled = True
            hbprorow.Enabled = True
            Combo2.Enabled = True
            Combo1.Enabled = True
            Label1.Text = "有数据的最末一列"
        End If
    End Sub

    Private Sub gzbhzradio_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles gzbhzradio.CheckedChanged
        If gzbhzradio.Checked = True Then
            szsm.Text = "    将多个Excel文件中指定工作表合并至一个Excel文件中的各个工作表中,你可以设置行列、工作薄工作表、合并内容来达到你的合并需求！"
            GroupBox5.Enabled = False
            GroupBox6.Enabled = True
            hbstartrow.Enabled = True
            hbendrow.Enabled = True
            hbprorow.Enabled = True
            Combo2.Enabled = True
            Combo1.Enabled = True
            Label1.Text = "有数据的最末一列"
        End If
    End Sub

    Private Sub dwjhbradio_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles dwjhbradio.CheckedChanged
        If dwjhbradio.Checked = True Then
            szsm.Text = "    将所有Excel文件中所有工作表合并至每个Excel文件中的第一个工作表中并以:合并+当前文件名保存,你可以设置行列、工作薄工作表、合并内容来达到你的合并需求！"
            GroupBox5.Enabled = False
            GroupBox6.Enabled = True
            hbstartrow.Enabled = True
            hbendrow.Enabled = True
            hbprorow.Enabled = True
            Combo2.Enabled = True
            Combo1.Enabled = True
            Label1.Text = "有数据的最末一列"
        End If
    End Sub

    ''' <summary>
    ''' The two cell-range modes enable GroupBox5 with its start and end row inputs. They disable
    ''' GroupBox6, the merge row inputs and both combos.
    ''' </summary>
    Private Sub dygszljradio_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles dygszljradio.CheckedChanged
        If dygszljradio.Checked = True Then
            szsm.Text = "    将指定工作表指定范围内的单元格数值进行累加合并，需要在行列设置中设置汇总开始行，汇总结束行，汇总开始列，汇总结束列。"
            GroupBox5.Enabled = True
            dygszsjstartrow.Enabled = True
            dygszsjendrow.Enabled = True
            GroupBox6.Enabled = False
            hbstartrow.Enabled = False
            hbendrow.Enabled = False
            hbprorow.Enabled = False
            Combo2.Enabled = False
            Combo1.Enabled = False
            Label1.Text = "有数据的最末一列"
        End If
    End Sub

    Private Sub dygsjljradio_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles dygsjljradio.CheckedChanged
        If dygsjljradio.Checked = True Then
            szsm.Text = "    将指定工作表指定范围内的单元格数据进行连接合并，需要在行列设置中设置汇总开始行，汇总结束行，汇总开始列，汇总结束列。"
            GroupBox5.Enabled = True
            dygszsjstartrow.Enabled = True
            dygszsjendrow.Enabled = True
            GroupBox6.Enabled = False
            hbstartrow.Enabled = False
            hbendrow.Enabled = False
            hbprorow.Enabled = False
            Combo2.Enabled = False
            Combo1.Enabled = False
            Label1.Text = "有数据的最末一列"
        End If
    End Sub

    ''' <summary>
    ''' The two keyword modes enable GroupBox5 but disable its range row inputs. Outside it, only
    ''' hbstartrow and Combo1 stay active, and Label1 switches to the key-column caption.
    ''' </summary>
    Private Sub gjzdygsz_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles gjzdygsz.CheckedChanged
        If gjzdygsz.Checked = True Then
            szsm.Text = "    将指定工作表按关键字校对进行单元格数值累加合并，需要在行列设置中设置从第2个工作表开始从第几行开始合并，关键字列，汇总开始列，汇总结束列。"
            GroupBox5.Enabled = True
            dygszsjstartrow.Enabled = False
            dygszsjendrow.Enabled = False
            GroupBox6.Enabled = False
            hbstartrow.Enabled = True
            hbendrow.Enabled = False
            hbprorow.Enabled = False
            Combo2.Enabled = False
            Combo1.Enabled = True
            Label1.Text = "分类关键字所在列"
        End If
    End Sub

    Private Sub gjzdyglj_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles gjzdyglj.CheckedChanged
        If gjzdyglj.Checked = True Then
            szsm.Text = "    将指定工作表按关键字校对进行单元格数据连接合并，需要在行列设置中设置从第2个工作表开始从第几行开始合并，关键字列，汇总开始列，汇总结束列。"
            GroupBox5.Enabled = True
            dygszsjstartrow.Enabled = False
            dygszsjendrow.Enabled = False
            GroupBox6.Enabled = False
            hbstartrow.Enabled = True
            hbendrow.Enabled = False
            hbprorow.Enabled = False
            Combo2.Enabled = False
            Combo1.Enabled = True
            Label1.Text = "分类关键字所在列"
        End If
    End Sub

    ''' <summary>
    ''' The two column-merge modes disable every group, row input and combo, so none of those
    ''' settings take part.
    ''' </summary>
    Private Sub jdlhbradio_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles jdlhbradio.CheckedChanged
        If jdlhbradio.Checked = True Then
            szsm.Text = "    将多个Excel文件中的指定工作表的所有列进行横向简单合并，请确保你的Excel文件是规范的表格，不能有合并单元格。"
            GroupBox5.Enabled = False
            dygszsjstartrow.Enabled = False
            dygszsjendrow.Enabled = False
            GroupBox6.Enabled = False
            hbstartrow.Enabled = False
            hbendrow.Enabled = False
            hbprorow.Enabled = False
            Combo2.Enabled = False
            Combo1.Enabled = False
            Label1.Text = "有数据的最末一列"
        End If
    End Sub

    Private Sub znlhbradio_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles znlhbradio.CheckedChanged
        If znlhbradio.Checked = True Then
            szsm.Text = "    将多个Excel文件中的指定工作表的所有列进行横向智能合并，请确保你的Excel文件是规范的表格，不能有合并单元格。"
            GroupBox5.Enabled = False
            dygszsjstartrow.Enabled = False
            dygszsjendrow.Enabled = False
            GroupBox6.Enabled = False
            hbstartrow.Enabled = False
            hbendrow.Enabled = False
            hbprorow.Enabled = False
            Combo2.Enabled = False
            Combo1.Enabled = False
            Label1.Text = "有数据的最末一列"
        End If
    End Sub

    ''' <summary>
    ''' Places the btback highlight 2 pixels above and left of fgbt (fgbt at Top 100 puts btback at
    ''' 98). Then shows only Panel6 by hiding Panel1 to Panel5.
    ''' </summary>
    Private Sub fgbt_Click(sender As System.Object, e As System.EventArgs) Handles fgbt.Click
        btback.Top = fgbt.Top - 2
        btback.Left = fgbt.Left - 2
        Panel1.Visible = False
        Panel2.Visible = False
        Panel3.Visible = False
        Panel4.Visible = False
        Panel5.Visible = False
        Panel6.Visible = True
    End Sub

    Private Sub fgbt_MouseMove(sender As System.Object, e As System.Windows.Forms.MouseEventArgs) Handles fgbt.MouseMove
        fgbt.Image = My.Resources.分割按钮2
    End Sub

    ''' <summary>
    ''' Stores the chosen split output folder in fgsavedir. Cancelling keeps the previous text.
    ''' </summary>
    Private Sub Button10_Click(sender As System.Object, e As System.EventArgs) Handles Button10.Click
        If FolderBrowserDialog1.ShowDialog() = Windows.Forms.DialogResult.Cancel Then
            Exit Sub
        End If
        fgsavedir.Text = FolderBrowserDialog1.SelectedPath
    End Sub

    ''' <summary>
    ''' Picks one source file into fgfiletext and saves its folder to the same sz.ini key
    ''' Button7_Click uses. Both dialogs therefore open in the last folder chosen through either
    ''' one.
    ''' </summary>
    Private Sub Button9_Click(sender As System.Object, e As System.EventArgs) Handles Button9.Click
        Dim spath As String
        OpenFileDialog1.Multiselect = False
        OpenFileDialog1.InitialDirectory = GetINI("hbsz", "selfilepath", "", Application.StartupPath + "\sz.ini")
        OpenFileDialog1.RestoreDirectory = True
        OpenFileDialog1.FileName = ""
        OpenFileDialog1.Filter = "Excel文件(*.xls*)|*.xls*|Excel文件(*.csv)|*.csv"
        If OpenFileDialog1.ShowDialog() <> Windows.Forms.DialogResult.Cancel Then
            ' Same folder cut as in Button7_Click. With one file selected, FileNames(0) equals
            ' FileName.
            spath = Mid(OpenFileDialog1.FileNames(0), 1, InStrRev(OpenFileDialog1.FileNames(0), IO.Path.DirectorySeparatorChar) - 1)
            WriteINI("hbsz", "selfilepath", spath, Application.StartupPath + "\sz.ini")
            fgfiletext.Text = OpenFileDialog1.FileName
        End If
    End Sub

    ''' <summary>
    ''' Blocks every key except digits and backspace. Char.IsDigit also accepts non-ASCII
    ''' decimal digits such as full-width ones.
    ''' </summary>
    Private Sub fgrow_KeyPress(sender As System.Object, e As System.Windows.Forms.KeyPressEventArgs) Handles fgrow.KeyPress
        If Char.IsDigit(e.KeyChar) Or e.KeyChar = ControlChars.Back Then
            e.Handled = False
        Else
            e.Handled = True
        End If
    End Sub

    Private Sub fgrow_TextChanged(sender As System.Object, e As System.EventArgs) Handles fgrow.TextChanged

    End Sub
End Class
End Namespace
