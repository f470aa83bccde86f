' Merges the data rows of the workbooks listed in filelistbox into one new workbook through Excel
' automation, and builds a second workbook that records, for each file, whether its rows were
' pasted. allsthztoone first sets Module1.zcjcbool by comparing jm of a hardware value with the
' text of excelreg.z, then checks the form settings and leaves through kshbbtgroupenable when one
' is missing. Files are always taken from the head of the list and removed once closed; sheets are
' chosen by the all, odd, even, number or name options. Output is split into numbered files near
' the sheet row limit, and stophbbz, which is cleared here and then tested, ends the loop at its
' next check.
Imports System.IO
Imports System.Management
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Excel


Namespace ExcelMerge
Partial Public Class main
    Inherits System.Windows.Forms.Form

    Public Sub allsthztoone()
        Dim allsyear As String
        Dim zbnumb As Long, prowsnum As Long
        Dim myxcb As Workbook
        ' Reset first, so the run counts as registered only when the comparison below succeeds.
        Module1.zcjcbool = False
        Dim ik As Integer, sheetk As Integer, saverowk As Long, nstrs As String, zdjwcs As Integer
        Dim zbhbstr() As String, efilename As String
        Dim k As Long, sheetrowsnum As Long, saverow As Long
        Dim myrow As String, aa As Integer, k1 As Long, m As Long
        Dim allh As Boolean, saverowlimit As Long, savek As Integer
        Dim dir As String
        Dim iniFilePath As String = System.Windows.Forms.Application.StartupPath & "\zchardware.ini"
        Dim hardwareginistr As String
        ' An INI value of 1, 2 or 3 selects the argument passed to gethardwaresn.
        hardwareginistr = Module1.GetINI("zchardware", "hardware", "", iniFilePath)
        If hardwareginistr = "1" Then
            allsyear = gethardwaresn(1)
        ElseIf hardwareginistr = "2" Then
            allsyear = gethardwaresn(2)
        End If
        If hardwareginistr = "3" Then
            allsyear = gethardwaresn(3)
        End If
        Dim zcpath As String
        zcpath = Environment.SystemDirectory & "\exwb\excelreg.z"
        If IO.File.Exists(zcpath) Then
            Dim zczc As Integer, bh2 As String
            ' Spaces and CR/LF are stripped so that a trailing line break in the file does not
            ' spoil the exact StrComp match, which returns 0 only on equality.
            bh2 = LTrim(RTrim(IO.File.ReadAllText(zcpath)))
            bh2 = Replace(bh2, Chr(13), "")
            bh2 = Replace(bh2, Chr(10), "")
            zczc = StrComp(jm(allsyear), bh2)
            If zczc <> 0 Then
                zcts.Text = "(未注册)"
                Module1.zcjcbool = False
            Else
                zcts.Text = "(已注册)"
                Module1.zcjcbool = True
            End If
        Else
            zcts.Text = "(未注册)"
            Module1.zcjcbool = False
        End If

        ' Cleared so that a stop request left over from an earlier run does not end this one at
        ' once.
        stophbbz = False
        If zdhb1.Checked = True Or zdhb2.Checked = True Then
            If LTrim(RTrim(zdhbtext1.Text)) = "" And zdhb1.Checked = True Then
                MsgBox("没有自定义合并工作表序号！", MsgBoxStyle.Critical, "Excel合并精灵")
                kshbbtgroupenable()
                Exit Sub
            ElseIf LTrim(RTrim(zdhbtext2.Text)) = "" And zdhb2.Checked = True Then
                MsgBox("没有自定义合并工作表名称！", MsgBoxStyle.Critical, "Excel合并精灵")
                kshbbtgroupenable()
                Exit Sub
            End If
            ' The list of the chosen option is used. Entries are later matched as "@item@", so each
            ' one must match a whole item.
            If zdhb1.Checked = True Then
                zdhbtextstr = constr(zdhbtext1.Text)
            Else
                zdhbtextstr = constr(zdhbtext2.Text)
            End If
        End If
        If Combo1.SelectedIndex < 0 Then
            MsgBox("请选择合并工作表的最后一列！", MsgBoxStyle.Critical, "Excel合并精灵")
            kshbbtgroupenable()
            Exit Sub
        End If
        If LTrim(RTrim(hbstartrow.Text)) = "" Then
            MsgBox("请设置工作从第几行开始合并！", MsgBoxStyle.Critical, "Excel合并精灵")
            kshbbtgroupenable()
            Exit Sub
        End If
        ' The k-th comma-separated entry is the first data row of the k-th sheet, read at
        ' sheetk-1; for example "2,3" starts sheet 1 at row 2 and sheet 2 at row 3.
        zbhbstr = Split(LTrim(RTrim(hbstartrow.Text)), ",")
        If LTrim(RTrim(hbendrow.Text)) = "" Then
            MsgBox("请设置每个工作表末尾的几行不合并！", MsgBoxStyle.Critical, "Excel合并精灵")
            kshbbtgroupenable()
            Exit Sub
        End If
        ' Val gives 0 for text that is not a number, which turns off trailing-row skipping.
        zbnumb = Val(LTrim(RTrim(hbendrow.Text)))
        If LTrim(RTrim(hbprorow.Text)) <> "" Then
            ' prowsnum, a fixed last row, is used only when zbnumb is 0.
            prowsnum = Val(LTrim(RTrim(hbprorow.Text)))
        End If
        If LTrim(RTrim(hbfilename.Text)) = "" Then
            MsgBox("请设置合并后的文件名！", MsgBoxStyle.Critical, "Excel合并精灵")
            kshbbtgroupenable()
            Exit Sub
        Else
            efilename = LTrim(RTrim(hbfilename.Text))
        End If
        ' From here until the merge loop starts, any error, including a folder that can't be made
        ' or failing to start Excel, goes to ExcelappError.
        On Error GoTo ExcelappError
        ' For the default folder, the folder is created if absent, otherwise the previous default
        ' output file is deleted.
        If LTrim(RTrim(hbsavedir.Text)) = "c:\exceldata" Then
            If IO.Directory.Exists("c:\exceldata") = False Then
                IO.Directory.CreateDirectory("c:\exceldata")
            ElseIf IO.File.Exists("c:\exceldata\合并后的excel文件.xls") Then
                File.Delete("c:\exceldata\合并后的excel文件.xls")
            End If
        Else
            IO.Directory.CreateDirectory(hbsavedir.Text)
        End If
        MsgBox("合并过程中请不要启动Excel程序！", MsgBoxStyle.Information, "Excel合并精灵")
        Dim exlapp As New Microsoft.Office.Interop.Excel.Application
        Dim mylxr As Workbook, mylsht As Worksheet, sht As Worksheet, sht1 As Worksheet
        Dim mygzb As Workbook
        Dim rng As Range, cx1 As Long, chj As Integer, iyr As Boolean, tsszk1 As Integer
        Dim myname As String
        ' dir always ends in a backslash so file names can be appended to it directly.
        If Mid(hbsavedir.Text, Len(hbsavedir.Text), 1) = "\" Then
            dir = hbsavedir.Text
        Else
            dir = hbsavedir.Text & "\"
        End If
        If Directory.Exists(dir) = False Then
            ' Lengths of 3 or less, such as a drive root like c:\, are not created.
            If Len(dir) > 3 Then
                Directory.CreateDirectory(dir)
            End If
        End If
        myname = dir & LTrim(RTrim(hbfilename.Text))
        ' myxcb receives the merged rows; mylxr is the report, with file names in column A and the
        ' result in column B.
        myxcb = exlapp.Workbooks.Add()
        mylxr = exlapp.Workbooks.Add()
        mylsht = mylxr.Worksheets(1)
        mylxr.Application.DisplayAlerts = False
        mylsht.Cells(1, 1) = "文件名"
        mylsht.Cells(1, 2) = "合并结果"
        exlapp.DisplayAlerts = False
        exlapp.AskToUpdateLinks = False
        iyr = False
        saverow = 1
        zdjwcs = 5 '自定义每个工作簿只合并前5行
        saverowk = 0

        If Module1.zcjcbool = False Then
            MsgBox("软件未注册只能合并每个Excel文件的前" & Str(zdjwcs) & "行，要想完整合并数据请注册正式版。", MsgBoxStyle.Information, "Excel合并精灵")
        End If
        ' From here on, errors do not stop the loop; Err.Number is read after each paste to decide
        ' the report entry.
        On Error Resume Next
        sht1 = myxcb.Sheets(1)
        ' The worksheet's row count is the threshold for splitting the output.
        saverowlimit = mylsht.Rows.Count
        ik = -1
        savek = -1
        ' Each pass handles Items(0); RemoveAt(0) at the end of the pass moves on to the next
        ' file.
        While filelistbox.Items.Count > 0
            ik = ik + 1
            ' Keeps the text after the last backslash: for d:\a\b.xls, InStrRev gives 5 and the
            ' length is 10, so Mid(s, 6, 5) is b.xls.
            myrow = Mid(filelistbox.Items(0), InStrRev(filelistbox.Items(0), "\") + 1, Len(filelistbox.Items(0)) - InStrRev(filelistbox.Items(0), "\"))
            mylsht.Cells(ik + 2, 1) = myrow
            ' Written as failure first and overwritten only after a paste without error.
            mylsht.Cells(ik + 2, 2) = "失败"
            nstrs = filelistbox.Items(0)
            filelistbox.SelectedIndex = 0
            jdlabel.Text = "正在打开文件:" + filelistbox.Items(0)
            If yespassradio.Checked = False Then
                mygzb = exlapp.Workbooks.Open(nstrs)
            Else
                mygzb = exlapp.Workbooks.Open(nstrs, , 1, , passwordtext.Text)
            End If
            exlapp.Visible = False
            sheetk = 0
            allh = True

            tsszk1 = mygzb.Sheets.Count

            If stophbbz = True Then
                GoTo ReturnAG
            End If
            ' tsszk1 drops by one per sheet, including skipped ones, so the loop runs once for
            ' each sheet in the workbook.
            Do While tsszk1 > 0
                sheetk = sheetk + 1
                sheetrowsnum = CLng(zbhbstr(sheetk - 1))
                saverowk = saverowk + 1
                If sheetk > mygzb.Sheets.Count Then
                    Exit Do
                End If
                sht = mygzb.Sheets(sheetk)
                sht.AutoFilterMode = False
                ' A sheet rejected by the odd, even, number or name option jumps to ot1, which
                ' only decrements the counter.
                If jshb.Checked = True Then
                    If sheetk Mod 2 <> 0 Then
                        sht = mygzb.Sheets(sheetk)
                    Else
                        GoTo ot1
                    End If
                End If
                If oshb.Checked = True Then
                    If sheetk Mod 2 = 0 Then
                        sht = mygzb.Sheets(sheetk)
                    Else
                        GoTo ot1
                    End If
                End If
                If zdhb1.Checked = True Then
                    ' The number list is searched for @n@, so sheet 1 does not match an entry of
                    ' 11.
                    If InStr(1, zdhbtextstr, "@" & RTrim(LTrim(Str(sheetk))) & "@") > 0 Then
                        sht = mygzb.Sheets(sheetk)
                    Else
                        GoTo ot1
                    End If
                End If
                If zdhb2.Checked = True Then
                    If InStr(1, zdhbtextstr, "@" & sht.Name & "@") > 0 Then
                        sht = mygzb.Sheets(sheetk)
                    Else
                        GoTo ot1
                    End If
                End If
                If allhb.Checked = True Then
                    sht = mygzb.Sheets(sheetk)
                End If
                sht1 = myxcb.Sheets(1)
                If stophbbz = True Then
                    GoTo ReturnAG
                End If
                jdlabel.Text = "正在合并文件:" + filelistbox.Items(0)
                k1 = 0
                cx1 = 0
                m = 0
                ' Find("*") returns Nothing on a sheet without values, which is then skipped.
                rng = sht.Cells.Find("*")
                If IsNothing(rng) Then
                    GoTo ot1
                End If
                k1 = sht.UsedRange.Rows.Count
                ' Searching backwards gives the last row that really holds a value and replaces
                ' the UsedRange count, which can include empty formatted rows.
                k1 = sht.UsedRange.Find("*", , , , , Microsoft.Office.Interop.Excel.XlSearchDirection.xlPrevious).Row
                m = k1
                If m < sheetrowsnum Then
                    GoTo ot1
                End If
                ' Last row to copy: with data ending at row 100, zbnumb 2 gives 98; with zbnumb 0
                ' and prowsnum 50 it gives 50.
                If zbnumb > 0 Then
                    m = m - zbnumb
                Else
                    If prowsnum > 0 Then
                        m = prowsnum
                    End If
                End If
                If m <= 0 Or m < sheetrowsnum Then
                    GoTo ot1
                End If
                On Error Resume Next
                chj = Combo1.SelectedIndex + 1
                ' The first sheet merged from the first file is copied from row 1, keeping its
                ' headings; later sheets start at their own start row so headings are not
                ' repeated.
                If (ik = 0 And allh = True) Then
                    allh = False
                    aa = 1
                Else
                    aa = sheetrowsnum
                End If
                If Module1.zcjcbool = False Then
                    ' When unregistered, at most zdjwcs rows are copied per sheet: start row 2
                    ' with zdjwcs 5 caps m at 6, rows 2 to 6.
                    If m > (zdjwcs - 1) + sheetrowsnum Then
                        m = (zdjwcs - 1) + sheetrowsnum
                    End If
                End If
' The output is split by jumping back here: the current sheet is copied again into the new workbook.
OUTZZ1:
                sht.Range(sht.Cells(aa, 1), sht.Cells(m, chj)).Copy()
                ' The paste fills rows saverow to saverow+m-aa. If that reaches the sheet's row
                ' limit, the current part is saved with a numeric suffix and a fresh workbook is
                ' started; a fresh workbook takes the sheet whole.
                If saverow + m - aa + 1 < saverowlimit Or saverow = 1 Then
                    ' The chosen paste option decides what is pasted into the same target block.
                    If hbnrradio.Checked = True Then
                        sht1.Paste(sht1.Range(sht1.Cells(saverow, 1), sht1.Cells(saverow + m - aa, chj)))
                    End If
                    If hbgsradio.Checked = True Then
                        sht1.Range(sht1.Cells(saverow, 1), sht1.Cells(saverow + m - aa, chj)).PasteSpecial(XlPasteType.xlPasteValues)
                        sht1.Range(sht1.Cells(saverow, 1), sht1.Cells(saverow + m - aa, chj)).PasteSpecial(XlPasteType.xlPasteFormulas)
                    End If
                    If hbszradio.Checked = True Then
                        sht1.Range(sht1.Cells(saverow, 1), sht1.Cells(saverow + m - aa, chj)).PasteSpecial(XlPasteType.xlPasteValues)
                        sht1.Range(sht1.Cells(saverow, 1), sht1.Cells(saverow + m - aa, chj)).PasteSpecial(XlPasteType.xlPasteFormats)
                    End If
                    If hbgssradio.Checked = True Then
                        sht1.Range(sht1.Cells(saverow, 1), sht1.Cells(saverow + m - aa, chj)).PasteSpecial(XlPasteType.xlPasteValues)
                    End If
                    If hbbkradio.Checked = True Then

                        sht1.Range(sht1.Cells(saverow, 1), sht1.Cells(saverow + m - aa, chj)).PasteSpecial(XlPasteType.xlPasteAllExceptBorders)

                    End If
                Else
                    savek = savek + 1
                    ' savek starts at -1, so the first part gets suffix 0 and later parts count
                    ' up.
                    sht1.SaveAs(myname & Trim(Str(savek)))
                    myxcb.Close()
                    myxcb = exlapp.Workbooks.Add
                    sht1 = myxcb.Sheets(1)
                    saverow = 1
                    GoTo OUTZZ1
                End If
                ' saverow now points at the first free row below the pasted block.
                saverow = saverow + m - aa + 1

                If Err.Number = 0 Then mylsht.Cells(ik + 2, 2) = "成功"
                ' With a key column chosen in Combo2, saverow moves up past rows whose key cell is
                ' empty, but not above the start row, so the next paste overwrites them; the +1
                ' below returns to the first free row.
                If Combo2.SelectedIndex >= 0 Then
                    '如果设置去空行
                    efilename = Convert.ToString(sht1.Cells(saverow, Combo2.SelectedIndex + 1).Value)
                    Do While efilename = "" And saverow > sheetrowsnum
                        jdlabel.Text = "正在去掉空行:" & Str(saverow)
                        saverow = saverow - 1
                        efilename = Convert.ToString(sht1.Cells(saverow, Combo2.SelectedIndex + 1).Value)
                    Loop
                End If
                If Combo2.SelectedIndex >= 0 Then
                    saverow = saverow + 1
                End If
                ' Column widths are copied only from sheet 1 of the first file, and only when that
                ' sheet is merged.
                If sheetk = 1 And ik = 0 Then  '宽度
                    For k = 1 To chj
                        sht1.Range(sht1.Cells(1, k), sht1.Cells(1, k)).ColumnWidth = sht.Range(sht.Cells(1, k), sht.Cells(1, k)).ColumnWidth
                    Next
                End If
ot1:
                tsszk1 = tsszk1 - 1
            Loop
            ' Clearing CutCopyMode drops the copy selection before the source workbook is closed.
            mygzb.Application.CutCopyMode = False
            mygzb.Close()
            filelistbox.Items.RemoveAt(0)
        End While
ReturnAG:
        ' A stop leaves the current source workbook open, so it is closed here.
        If stophbbz = True Then
            mygzb.Application.CutCopyMode = False
            mygzb.Close()
        End If
        If iyr = True Then
            mygzb.Application.CutCopyMode = False
            mygzb.Close()
        End If
        ' Save errors now go to ExcelsaveError, which leaves Excel visible so the user can save by
        ' hand.
        On Error GoTo ExcelsaveError
        mylsht.Cells.EntireColumn.AutoFit()
        ' After a split, the last part gets the next number in the sequence.
        If savek >= 0 Then
            savek = savek + 1
            myname = myname + Trim(Str(savek))
        End If
        jdlabel.Text = "正在保存合并文件"
        ' Saving through sht1 saves its workbook, myxcb.
        sht1.SaveAs(myname)
        mylxr.SaveAs(dir & "合并结果报告")
        mylxr.Application.DisplayAlerts = True
        If hbwcopen.Checked = True Then
            ' Only myxcb and mylxr are expected to be open; any extra workbook is reported as an
            ' error.
            If exlapp.Workbooks.Count > 2 Then
                MsgBox("文件合并保存遇到未知错误，建议设置合并内容为数值或安装Excel2003(包含Excel2003)以上版本再试！", MsgBoxStyle.Critical, "Excel合并精灵")
                jdlabel.Text = "合并意外中止！"
                exlapp.Quit()
                kshbbtgroupenable()
                Exit Sub
            Else
                myxcb.Application.DisplayAlerts = True
                exlapp.Visible = True
                jdlabel.Text = "合并成功完成！"
                kshbbtgroupenable()
                Exit Sub
            End If
        Else
            jdlabel.Text = "合并成功完成！"
        End If
        If hbwcshutdown.Checked = True Then
            myxcb.Close()
            exlapp.Quit()
            ' The program in the startup folder is started without waiting, after Excel has quit.
            Shell(System.Windows.Forms.Application.StartupPath & "\autoshutdowncomputer.exe", AppWinStyle.NormalFocus, False)
            kshbbtgroupenable()
            Exit Sub
        End If
        myxcb.Close()
        exlapp.Quit()
        kshbbtgroupenable()
        Exit Sub
' Reached only through the save-error handler.
ExcelsaveError:
        MsgBox("文件保存遇到未知错误，请手动保存！", MsgBoxStyle.Information, "Excel合并精灵")
        exlapp.Visible = True
        kshbbtgroupenable()
        Exit Sub
' Reached when setup before the merge loop fails, for example when the folder cannot be made or
' Excel cannot start.
ExcelappError:
        MsgBox("本机所装的Excel可能不是完整版的，请联系软件作者获取完整版的Excel！", MsgBoxStyle.Critical, "Excel合并精灵")
        If exlapp IsNot Nothing Then exlapp.Quit()
        kshbbtgroupenable()
        Exit Sub
    End Sub

End Class
End Namespace
