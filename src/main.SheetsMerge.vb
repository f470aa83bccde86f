' Merges rows from the worksheets of every workbook listed in filelistbox into one new Excel
' workbook through COM interop, and writes a second workbook that marks each file as merged or
' failed. A registration check first sets zcjcbool; when it is false, each copied block is cut to
' a few rows past the start row. Form inputs are then validated, and every source sheet that
' passes the odd, even, index or name filter is copied into its own result sheet using the chosen
' paste mode. On Error targets are switched between stages so that each stage fails to its own
' handler, and every exit path calls kshbbtgroupenable before returning.
Imports Microsoft.Office.Interop

Namespace ExcelMerge
Partial Public Class main
    Inherits System.Windows.Forms.Form

#Region "合并模块"
    Public Sub sheettogzb()
        Dim lxszzb, sgs, gnr, lints As Long
        Dim ppoint, pcolumn As Integer
        Dim allwbnum, myhs, hyjs, xsn, nlcz, ix As Integer
        Dim mylbz, myxunh As Boolean
        Dim t, textstr, hbfn, msg, savebkdir As String
        ' hbstartrw is the first data row, hbendrw the number of trailing rows to drop, hbprorw a
        ' fixed last row, Py1 the next free row on the current result sheet, and lastcz the number
        ' of result sheets used so far.
        Dim hbstartrw, hbendrw, hbprorw, lastcz, allrownum, hsns, ts, Py1, icolumn As Long
        Dim hbwb, xinwb, bk As Excel.Workbook
        Dim xinsh, asheet, ssh As Excel.Worksheet
        Dim hardsn, filename, initcontent, content As String
        '判断是否注册
        zcjcbool = False
        filename = System.Windows.Forms.Application.StartupPath & "\zchardware.ini"
        ' The stored value picks which hardware reading to use; any value other than "1", "2" or
        ' "3" leaves hardsn unassigned.
        content = GetINI("zchardware", "hardware", "", filename)
        If content = "1" Then
            hardsn = gethardwaresn(1)
        Else
            If content = "2" Then
                hardsn = gethardwaresn(2)
            End If
            If content = "3" Then
                hardsn = gethardwaresn(3)
            End If
        End If
        initcontent = System.Environment.SystemDirectory & "\exwb\excelreg.z"
        If System.IO.File.Exists(initcontent) Then
            content = System.IO.File.ReadAllText(initcontent)
            ' Spaces, CR and LF are removed so that a trailing newline in the key file does not
            ' stop StrComp from returning 0 on an exact match.
            content = LTrim(RTrim(content))
            content = Replace(content, vbCr, "")
            content = Replace(content, vbLf, "")
            xsn = StrComp(jm(hardsn), content)
            If xsn <> 0 Then
                zcts.Text = "(未注册)"
                zcjcbool = False
            Else
                zcts.Text = "(已注册)"
                zcjcbool = True
            End If
        Else
            zcts.Text = "(未注册)"
            zcjcbool = False
        End If
        stophbbz = False '停止合并标志清零
        ' Each custom option is rejected only when its own text box is blank, so filled text in
        ' the other box is ignored.
        If zdhb1.Checked = True Or zdhb2.Checked = True Then
            If LTrim(RTrim(zdhbtext1.Text)) = "" And zdhb1.Checked = True Then
                MsgBox("没有自定义合并工作表序号！", MsgBoxStyle.Critical, "Excel合并精灵")
                kshbbtgroupenable()
                Exit Sub
            End If
            If LTrim(RTrim(zdhbtext2.Text)) = "" And zdhb2.Checked = True Then
                MsgBox("没有自定义合并工作表名称！", MsgBoxStyle.Critical, "Excel合并精灵")
                kshbbtgroupenable()
                Exit Sub
            End If
            ' The box of the selected option gives the list.
            If zdhb1.Checked = True Then
                zdhbtextstr = constr(zdhbtext1.Text)
            Else
                zdhbtextstr = constr(zdhbtext2.Text)
            End If
        End If
        '检查需要的填入的框是否填入了
        If Combo1.SelectedIndex < 0 Then
            MsgBox("请选择合并工作表的最后一列！", MsgBoxStyle.Critical, "Excel合并精灵")
            kshbbtgroupenable()
            Exit Sub
        End If
        If LTrim(RTrim(hbstartrow.Text)) = "" Then
            MsgBox("请设置工作从第几行开始合并！", MsgBoxStyle.Critical, "Excel合并精灵")
            kshbbtgroupenable()
            Exit Sub
        Else
            ' Read as a number before any On Error is set: a list such as "2,3" gives its first
            ' number, text that is not a number 0.
            hbstartrw = Val(LTrim(RTrim(hbstartrow.Text)))
        End If
        If LTrim(RTrim(hbendrow.Text)) = "" Then
            MsgBox("请设置每个工作表末尾的几行不合并！", MsgBoxStyle.Critical, "Excel合并精灵")
            kshbbtgroupenable()
            Exit Sub
        Else
            ' hbendrw takes priority over hbprorw, which is used only when hbendrw is 0; a blank
            ' hbprorow leaves hbprorw at its default of 0.
            hbendrw = Val(LTrim(RTrim(hbendrow.Text)))
        End If
        If LTrim(RTrim(hbprorow.Text)) <> "" Then
            hbprorw = Val(LTrim(RTrim(hbprorow.Text)))
        End If
        If LTrim(RTrim(hbfilename.Text)) = "" Then
            MsgBox("请设置合并后的文件名！", MsgBoxStyle.Critical, "Excel合并精灵")
            kshbbtgroupenable()
            Exit Sub
        Else
            hbfn = LTrim(RTrim(hbfilename.Text))
        End If
        ' For the default folder, the folder is created if it is missing; if it already exists, a
        ' previous output with the fixed default name is deleted.
        If LTrim(RTrim(hbsavedir.Text)) = "c:\exceldata" Then
            If Not System.IO.Directory.Exists("c:\exceldata") Then
                System.IO.Directory.CreateDirectory("c:\exceldata")
            Else
                '检查文件是否存在，存在就删除掉
                If System.IO.File.Exists("c:\exceldata\合并后的excel文件.xls") Then
                    System.IO.File.Delete("c:\exceldata\合并后的excel文件.xls")
                End If
            End If
        End If
        MsgBox("合并过程中请不要启动Excel程序！", MsgBoxStyle.Information, "Excel合并精灵")
        On Error GoTo errorline
        Dim oexcelapp As New Excel.Application, myexf As String
        ' A trailing backslash is ensured, so "D:\out" becomes "D:\out\" before file names are
        ' appended.
        If Mid(hbsavedir.Text, Len(hbsavedir.Text), 1) = "\" Then
            myexf = hbsavedir.Text
        Else
            myexf = hbsavedir.Text & "\"
        End If
        If System.IO.Directory.Exists(myexf) = False Then
            ' Paths of three characters or fewer, such as "D:\", are drive roots and are not
            ' created.
            If Len(myexf) > 3 Then
                System.IO.Directory.CreateDirectory(myexf)
            End If
        End If
        savebkdir = myexf & LTrim(RTrim(hbfilename.Text))
        ' hbwb receives the merged sheets, and xinwb holds the per-file report.
        hbwb = oexcelapp.Workbooks.Add
        '用于保存合并结果的工作薄
        xinwb = oexcelapp.Workbooks.Add
        xinsh = xinwb.Worksheets(1)
        xinwb.Application.DisplayAlerts = False
        xinsh.Cells(1, 1) = "文件名"
        xinsh.Cells(1, 2) = "合并结果"
        ' Turning alerts off lets sheet deletion and overwriting SaveAs run without prompts, and
        ' turning link prompts off keeps Workbooks.Open from asking to update links.
        oexcelapp.DisplayAlerts = False
        oexcelapp.AskToUpdateLinks = False
        myxunh = False
        hsns = 0
        Py1 = 1
        nlcz = 5
        ts = 0
        If zcjcbool = False Then
            MsgBox("软件未注册只能合并每个Excel文件的前" & Str(nlcz) & "行，要想完整合并数据请注册正式版。", MsgBoxStyle.Information, "Excel合并精灵")
        End If
        ' From here on a failing statement is skipped, so a file that fails to open or copy keeps
        ' the "失败" mark written for it below.
        On Error Resume Next
        ' allrownum is the row capacity of a worksheet and is checked before each paste.
        allrownum = xinsh.Rows.Count
        lastcz = 0
        '删除默认工作表
        If hbwb.Sheets.Count > 1 Then
            Do While hbwb.Sheets.Count > 1
                ssh = hbwb.Sheets(1)
                ssh.Delete()
            Loop
        End If
        For ix = 0 To filelistbox.Items.Count - 1
            ' The text after the last backslash is taken: for "D:\a\b.xls" InStrRev gives 5 and
            ' the length is 10, so Mid returns the 5 characters from position 6, "b.xls".
            t = Mid(filelistbox.Items.Item(ix), InStrRev(filelistbox.Items.Item(ix), "\") + 1, Len(filelistbox.Items.Item(ix)) - InStrRev(filelistbox.Items.Item(ix), "\"))
            ' Report row ix+2 sits below the header row; the failure mark is overwritten only when
            ' a paste succeeds.
            xinsh.Cells(ix + 2, 1) = t
            xinsh.Cells(ix + 2, 2) = "失败"
            t = filelistbox.Items.Item(ix)
            filelistbox.SelectedIndex = ix
            If yespassradio.Checked = False Then
                bk = oexcelapp.Workbooks.Open(t)
            Else
                ' In the positional arguments of Workbooks.Open, the third sets read-only and the
                ' fifth supplies the password.
                bk = oexcelapp.Workbooks.Open(t, , 1, , passwordtext.Text)
            End If
            oexcelapp.Visible = False
            allwbnum = 0
            hyjs = bk.Sheets.Count
            myhs = 0
            mylbz = True
            ' The stop flag is checked before each file and each sheet; treturn then closes the
            ' workbook that is still open.
            If stophbbz = True Then GoTo treturn
            hyjs = hyjs - myhs
            On Error Resume Next
            '把所有工作表遍历一遍把符合条件的工作表合并
            Do While hyjs > 0
                allwbnum = allwbnum + 1
                ts = ts + 1
                If allwbnum > bk.Sheets.Count Then Exit Do
                asheet = bk.Sheets(allwbnum)
                ' Removing any AutoFilter makes the rows it had hidden part of the copy.
                asheet.AutoFilterMode = False
                '是否合并奇数表
                If jshb.Checked = True Then
                    If allwbnum Mod 2 <> 0 Then
                        asheet = bk.Sheets(allwbnum)
                    Else
                        GoTo 10
                    End If
                End If
                '是否合并偶数表
                If oshb.Checked = True Then
                    If allwbnum Mod 2 = 0 Then
                        asheet = bk.Sheets(allwbnum)
                    Else
                        GoTo 10
                    End If
                End If
                '自定义合并工作表序号
                If zdhb1.Checked = True Then
                    ' Every index is wrapped in @ signs, so sheet 3 matches only "@3@" and is not
                    ' matched inside "@13@".
                    If InStr(1, zdhbtextstr, "@" & RTrim(LTrim(Str(allwbnum))) & "@") > 0 Then
                        asheet = bk.Sheets(allwbnum)
                    Else
                        GoTo 10
                    End If
                End If
                '自定义名称
                If zdhb2.Checked = True Then
                    If InStr(1, zdhbtextstr, "@" & asheet.Name & "@") > 0 Then
                        asheet = bk.Sheets(allwbnum)
                    Else
                        GoTo 10
                    End If
                End If
                '全部工作表
                If allhb.Checked = True Then
                    asheet = bk.Sheets(allwbnum)
                End If
                If stophbbz = True Then GoTo treturn
                jdlabel.Text = "正在合并文件:" + filelistbox.Items.Item(ix)
                gnr = 0
                lints = 0
                sgs = 0

                ' A used range of exactly one row is skipped; otherwise a backward Find for any
                ' value returns the row of the last filled cell.
                lxszzb = asheet.UsedRange.Rows.Count
                If lxszzb <> 1 Then
                    lxszzb = asheet.UsedRange.Find("*", , , , , Excel.XlSearchDirection.xlPrevious).Row
                    '实际记录行
                    sgs = lxszzb
                    ' The start row is only a threshold here: the copy always begins at row 1,
                    ' because pcolumn serves as the first row of the range.
                    If sgs >= hbstartrw Then
                        If hbendrw > 0 Then
                            ' Example: last row 50 with hbendrw 2 copies rows 1 to 48; with
                            ' hbendrw 0 and hbprorw 30, rows 1 to 30 are copied.
                            sgs = sgs - hbendrw
                        ElseIf hbprorw > 0 Then
                            sgs = hbprorw
                        End If
                        If sgs > 0 Then
                            On Error Resume Next
                            ppoint = Combo1.SelectedIndex + 1 '合并的最后一列
                            pcolumn = 1
                            If zcjcbool = False Then
                                ' With nlcz 5 and start row 2, sgs is capped at 6, so rows 1 to 6
                                ' are copied.
                                If (sgs > nlcz - 1 + hbstartrw) Then
                                    sgs = nlcz - 1 + hbstartrw
                                End If
                            End If
                            asheet.Range(asheet.Cells(pcolumn, 1), asheet.Cells(sgs, ppoint)).Copy()
                            ' Each merged source sheet gets its own result sheet, named by its
                            ' position; sheets after the first are added at the end.
                            lastcz = lastcz + 1
                            If lastcz > hbwb.Sheets.Count Then
                                On Error GoTo error1
                                ssh = hbwb.Sheets.Add(, hbwb.Sheets(hbwb.Sheets.Count))
                                '把结果表设置到最后一个结果表
                                ssh.Name = LTrim(RTrim(Str(hbwb.Sheets.Count)))
                                ' error1 is only for adding the sheet; later failures skip as before.
                                On Error Resume Next
                            Else
                                ssh = hbwb.Sheets(lastcz)
                                ssh.Name = LTrim(RTrim(Str(lastcz)))
                            End If
                            Py1 = 1
                            ' The block from Py1 to Py1+sgs-1 must fit: for sgs 48 the test is 49
                            ' < allrownum.
                            If (Py1 + sgs - pcolumn + 1) < allrownum Then

                                ' Paste modes: plain Paste copies everything; the other modes
                                ' paste values first, then add formulas or formats, or paste all
                                ' except borders.
                                If hbnrradio.Checked = True Then
                                    ssh.Paste(ssh.Range(ssh.Cells(Py1, 1), ssh.Cells(Py1 + sgs - pcolumn, ppoint)))
                                End If
                                If hbgsradio.Checked = True Then
                                    ssh.Range(ssh.Cells(Py1, 1), ssh.Cells(Py1 + sgs - pcolumn, ppoint)).PasteSpecial(Excel.XlPasteType.xlPasteValues, Excel.XlPasteSpecialOperation.xlPasteSpecialOperationNone)
                                    ssh.Range(ssh.Cells(Py1, 1), ssh.Cells(Py1 + sgs - pcolumn, ppoint)).PasteSpecial(Excel.XlPasteType.xlPasteFormulas, Excel.XlPasteSpecialOperation.xlPasteSpecialOperationNone)
                                End If
                                If hbszradio.Checked = True Then
                                    ssh.Range(ssh.Cells(Py1, 1), ssh.Cells(Py1 + sgs - pcolumn, ppoint)).PasteSpecial(Excel.XlPasteType.xlPasteValues, Excel.XlPasteSpecialOperation.xlPasteSpecialOperationNone)
                                    ssh.Range(ssh.Cells(Py1, 1), ssh.Cells(Py1 + sgs - pcolumn, ppoint)).PasteSpecial(Excel.XlPasteType.xlPasteFormats, Excel.XlPasteSpecialOperation.xlPasteSpecialOperationNone)
                                End If
                                If hbgssradio.Checked = True Then
                                    ssh.Range(ssh.Cells(Py1, 1), ssh.Cells(Py1 + sgs - pcolumn, ppoint)).PasteSpecial(Excel.XlPasteType.xlPasteValues, Excel.XlPasteSpecialOperation.xlPasteSpecialOperationNone)
                                End If
                                If hbbkradio.Checked = True Then
                                    ssh.Range(ssh.Cells(Py1, 1), ssh.Cells(Py1 + sgs - pcolumn, ppoint)).PasteSpecial(Excel.XlPasteType.xlPasteAllExceptBorders, Excel.XlPasteSpecialOperation.xlPasteSpecialOperationNone)
                                End If
                            Else
                                MsgBox("合并的行数大于了" & Str(allrownum) & "！", MsgBoxStyle.Critical, "Excel合并精灵")
                                ' myxunh tells treturn to close the source workbook that is still
                                ' open before the partial result is saved.
                                myxunh = True
                                GoTo treturn
                            End If
                            ' Py1 moves to the row after the block: 1+48-1+1 = 49.
                            Py1 = Py1 + sgs - pcolumn + 1
                            If Err.Number = 0 Then xinsh.Cells(ix + 2, 2) = "成功"
                            '去掉空行
                            If Combo2.SelectedIndex >= 0 Then
                                textstr = Convert.ToString(ssh.Cells(Py1, Combo2.SelectedIndex + 1).Value)
                                Do While textstr = "" And Py1 > hbstartrw
                                    jdlabel.Text = "正在去掉空行:" + Str(Py1)
                                    Py1 = Py1 - 1
                                    textstr = Convert.ToString(ssh.Cells(Py1, Combo2.SelectedIndex + 1).Value)
                                Loop
                            End If
                            If Combo2.SelectedIndex >= 0 Then
                                Py1 = Py1 + 1
                            End If
                            ' Each merged column takes the width of the same column in the source
                            ' sheet.
                            For icolumn = 1 To ppoint
                                ssh.Range(ssh.Cells(1, icolumn), ssh.Cells(1, icolumn)).ColumnWidth = asheet.Range(asheet.Cells(1, icolumn), asheet.Cells(1, icolumn)).ColumnWidth
                            Next icolumn
                        End If
                    End If
                End If
10:             hyjs = hyjs - 1

            Loop
            ' Clearing CutCopyMode releases the copied range before the source workbook is closed.
            bk.Application.CutCopyMode = False
            bk.Close()
        Next ix
' Reached after the last file, or early on a stop request or a row overflow.
treturn:
        If stophbbz = True Then
            bk.Application.CutCopyMode = False
            bk.Close()
        End If
        If myxunh = True Then
            bk.Application.CutCopyMode = False
            bk.Close()
        End If
        ' From here on, save failures jump to error2, which makes Excel visible so the user can
        ' save by hand.
        On Error GoTo error2
        '调整实际大小
        xinsh.Cells.EntireColumn.AutoFit()
        ' Saves every merged sheet in hbwb (ssh is unset when no sheet was merged).
        hbwb.SaveAs(savebkdir)
        ' The report is saved in the same folder as the merged file, under a fixed name.
        xinwb.SaveAs(myexf & "合并结果报告")
        xinwb.Application.DisplayAlerts = True
        If hbwcopen.Checked = True Then
            ' Only hbwb and xinwb should be open at this point; any extra workbook is treated as a
            ' failed save and Excel is quit.
            If oexcelapp.Workbooks.Count > 2 Then
                MsgBox("文件合并保存遇到未知错误，建议设置合并内容为数值或安装Excel2003(包含Excel2003)以上版本再试！", MsgBoxStyle.Critical, "Excel合并精灵")
                jdlabel.Text = "合并意外中止！"
                oexcelapp.Quit()
                kshbbtgroupenable()
                Exit Sub
            Else
                hbwb.Application.DisplayAlerts = True
                oexcelapp.Visible = True
                jdlabel.Text = "合并成功完成！"
                kshbbtgroupenable()
                Exit Sub
            End If
        End If
        jdlabel.Text = "合并成功完成！"
        If hbwcshutdown.Checked = True Then
            hbwb.Close()
            oexcelapp.Quit()
            ' Excel is closed and quit before the helper program in the startup folder is
            ' launched.
            Shell(System.Windows.Forms.Application.StartupPath & "\autoshutdowncomputer.exe", AppWinStyle.NormalFocus)
            kshbbtgroupenable()
            Exit Sub
        End If
        hbwb.Close()
        oexcelapp.Quit()
        kshbbtgroupenable()
        Exit Sub
error2:
        MsgBox("文件保存遇到未知错误，请手动保存！", MsgBoxStyle.Information, "Excel合并精灵")
        oexcelapp.Visible = True
        kshbbtgroupenable()
        Exit Sub
errorline:
        MsgBox("本机所装的Excel可能不是完整版的，请联系软件作者获取完整版的Excel！", MsgBoxStyle.Critical, "Excel合并精灵")
        If oexcelapp IsNot Nothing Then oexcelapp.Quit()
        kshbbtgroupenable()
        Exit Sub
' Handles a failed sheet add; nothing is saved, and Excel is left visible.
error1:
        MsgBox("合并工作表数达到了Excel的最大值或者当前Excel文件打开失败！", MsgBoxStyle.Critical, "Excel合并精灵")
        kshbbtgroupenable()
        oexcelapp.Visible = True
        Exit Sub
error3:
        msg = "     当你看到该提示时，可能是以下原因造成的：     " + vbCrLf & vbCrLf
        msg = msg + "     1、你选择的Excel 文件可能不是有效的 Excel 文件。    " + vbCrLf & vbCrLf
        msg = msg + "     2、你的设置可能问题。     " + vbCrLf & vbCrLf
        msg = msg + "     3、合并过程中你是否启动了Excel。     " + vbCrLf & vbCrLf
        msg = msg + "     问题解决：     " + vbCrLf & vbCrLf
        msg = msg + "     1、请把你合并的文件发给软件作者分析具体原因。     " + vbCrLf & vbCrLf
        msg = msg + "     2、你也可以重新设置再试试。     "
        MsgBox(msg, MsgBoxStyle.Critical, "Excel合并精灵")
        ' After the message, the merged workbook is closed and Excel is quit.
        hbwb.Close()
        kshbbtgroupenable()
        oexcelapp.Quit()
    End Sub
#End Region
End Class
End Namespace
