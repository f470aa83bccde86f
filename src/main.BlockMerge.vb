' Merges rows from several Excel workbooks into one new workbook through Excel automation, after
' setting zcjcbool from an INI-selected gethardwaresn value compared with a stored registration
' text. Form inputs are checked first; each failure shows a message, calls kshbbtgroupenable and
' leaves. For every file in filelistbox, each sheet that passes the chosen filter has a row block
' copied below the last filled row of the same-named sheet in mergedwb, and reportwb logs a
' per-file outcome. The stophbbz flag and the row-capacity check both jump to quitshowsheet, which
' closes the open workbook and then saves both workbooks.
Imports System.Management
Imports System.IO
Imports Excel = Microsoft.Office.Interop.Excel

Namespace ExcelMerge
Partial Public Class main
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Checks registration, validates the form, then opens each listed workbook in a hidden Excel
    ''' instance. Selected rows go into a same-named sheet of mergedwb, a per-file result is
    ''' written to reportwb's first sheet, and both workbooks are saved.
    ''' </summary>
    Sub sttost()
        Dim plantcode As String
        Dim tempstr As String
        zcjcbool = False
        Dim jxz As Integer
        Dim tempstr1 As String
        Dim dirstr As String
        Dim mergefilename As String
        Dim tempstr3 As String
        tempstr = System.Windows.Forms.Application.StartupPath() + "\zchardware.ini"

        ' The INI key hardware picks which of three gethardwaresn variants fills plantcode; any
        ' other value leaves plantcode unassigned before it reaches jm.
        tempstr3 = GetINI("zchardware", "hardware", "", tempstr)
        If tempstr3 = "1" Then
            plantcode = gethardwaresn(1)
        ElseIf tempstr3 = "2" Then
            plantcode = gethardwaresn(2)
        End If
        If tempstr3 = "3" Then
            plantcode = gethardwaresn(3)
        End If
        Dim filenamereg As String
        filenamereg = System.Environment.SystemDirectory + "\exwb\excelreg.z"

        If System.IO.File.Exists(filenamereg) Then
            tempstr1 = System.IO.File.ReadAllText(filenamereg)
            ' Trimming and removing CR and LF means a trailing newline in the file does not spoil
            ' the exact, case-sensitive StrComp below, where zero means equal.
            tempstr1 = LTrim(RTrim(tempstr1))
            tempstr1 = Replace(tempstr1, Chr(13), "")
            tempstr1 = Replace(tempstr1, Chr(10), "")
            jxz = StrComp(jm(plantcode), tempstr1, CompareMethod.Binary)
            If jxz <> 0 Then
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
        ' The file loop tests stophbbz before each file's sheets and again before each sheet's
        ' copy, so it starts cleared.
        stophbbz = False
        If zdhb1.Checked = True Or zdhb2.Checked = True Then
            ' Each custom mode only needs its own text box filled; the other box may stay empty.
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
            ' The box of the checked radio button gives the list.
            If zdhb1.Checked = True Then
                ' The result is later searched for "@n@" or "@name@" tokens, so a sheet matches
                ' only a whole entry, and "1" is not found inside "@11@".
                zdhbtextstr = constr(zdhbtext1.Text)
            Else
                zdhbtextstr = constr(zdhbtext2.Text)
            End If
        End If

        ' Combo1's index plus one becomes zhb, the number of columns copied from each sheet, so a
        ' selection is required.
        If Combo1.SelectedIndex < 0 Then
            MsgBox("请选择合并工作表的最后一列！", MsgBoxStyle.Critical, "Excel合并精灵")
            kshbbtgroupenable()
            Exit Sub
        End If

        Dim startrowarray() As String
        If LTrim(RTrim(hbstartrow.Text)) = "" Then
            MsgBox("请设置工作从第几行开始合并！", MsgBoxStyle.Critical, "Excel合并精灵")
            kshbbtgroupenable()
            Exit Sub
        Else
            ' One comma-separated entry per sheet position: with "2,3", sheet 1 starts at row 2
            ' and sheet 2 at row 3.
            startrowarray = Split(LTrim(RTrim(hbstartrow.Text)), ",")
        End If

        Dim mustsavedata As Long
        If LTrim(RTrim(hbendrow.Text)) = "" Then
            MsgBox("请设置每个工作表末尾的几行不合并！", MsgBoxStyle.Critical, "Excel合并精灵")
            kshbbtgroupenable()
            Exit Sub
        Else
            ' Val turns non-numeric text into 0, which means no trailing rows are dropped.
            mustsavedata = Val(LTrim(RTrim(hbendrow.Text)))
        End If
        Dim proknownrows As Long
        If LTrim(RTrim(hbprorow.Text)) <> "" Then
            ' proknownrows is used only when mustsavedata is 0, and then acts as a fixed last row.
            proknownrows = Val(LTrim(RTrim(hbprorow.Text)))
        End If

        If LTrim(RTrim(hbfilename.Text)) = "" Then
            MsgBox("请设置合并后的文件名！", MsgBoxStyle.Critical, "Excel合并精灵")
            kshbbtgroupenable()
            Exit Sub
        Else
            mergefilename = LTrim(RTrim(hbfilename.Text))
        End If
        ' Only for the default folder is the earlier output file with the fixed default name
        ' deleted.
        If LTrim(RTrim(hbsavedir.Text)) = "c:\exceldata" Then
            If Not Directory.Exists("c:\exceldata") Then
                Directory.CreateDirectory("c:\exceldata")
            Else
                If File.Exists("c:\exceldata\合并后的excel文件.xls") Then
                    File.Delete("c:\exceldata\合并后的excel文件.xls")
                End If
            End If
        End If


        MsgBox("合并过程中请不要启动Excel程序！", MsgBoxStyle.Information, "Excel合并精灵")
        On Error GoTo handle2
        Dim Excelapp As Excel.Application
        Dim openwb As Excel.Workbook
        Dim mergedwb As Excel.Workbook
        Dim reportwb As Excel.Workbook
        Dim sourcesheet As Excel.Worksheet
        Dim tempsheet As Excel.Worksheet
        Dim reportsheet As Excel.Worksheet
        Dim lastdatarow As Long
        Dim recordendrow As Long
        Dim recordstartrow As Long
        Dim maxrowcount As Long
        Dim zhb As Integer
        Dim zhbstart As Integer
        Excelapp = New Excel.Application
        ' dirstr always ends in a backslash so file names can be appended directly.
        If Mid(hbsavedir.Text, Len(hbsavedir.Text), 1) = "\" Then
            dirstr = hbsavedir.Text
        Else
            dirstr = hbsavedir.Text + "\"
        End If

        If Not Directory.Exists(dirstr) Then
            ' A path of three characters or fewer, such as a drive root "d:\", is never created.
            If Len(dirstr) > 3 Then
                Directory.CreateDirectory(dirstr)
            End If

        End If
        mergefilename = dirstr + LTrim(RTrim(hbfilename.Text))
        ' mergedwb receives merged rows; reportwb only holds the report. DisplayAlerts is
        ' application-wide, so later SaveAs calls overwrite without prompting.
        mergedwb = Excelapp.Workbooks.Add
        reportwb = Excelapp.Workbooks.Add
        reportsheet = reportwb.Worksheets(1)
        reportwb.Application.DisplayAlerts = False
        ' Row 1 holds headers, and file j is reported on row j+2.
        reportsheet.Cells(1, 1) = "文件名"
        reportsheet.Cells(1, 2) = "合并结果"
        Dim is256line As Boolean
        is256line = False
        lastdatarow = 0
        Dim masterrecordcount As Long
        masterrecordcount = 1
        Dim limitmaxlinenumber As Integer
        limitmaxlinenumber = 5

        Dim mergefilecount As Long
        mergefilecount = 0
        If Not zcjcbool Then
            MsgBox("软件未注册只能合并每个Excel文件的前" + Str(limitmaxlinenumber) + "行，要想完整合并数据请注册正式版。", MsgBoxStyle.Information, "Excel合并精灵")
        End If

        ' From here each failing statement is skipped rather than stopping the run; Err is cleared
        ' before the copy and tested after the paste.
        On Error Resume Next
        Dim j As Integer
        tempsheet = mergedwb.Sheets(1)
        ' Sheet row capacity, used as the bound for each paste target.
        maxrowcount = reportsheet.Rows.Count
        Dim intempstr As String
        Dim inrecordcount As Long
        For j = 0 To filelistbox.Items.Count - 1
            ' Takes the text after the last backslash: for "c:\a\b.xls", InStrRev gives 5 and Len
            ' minus 5 is 5, so Mid from 6 yields "b.xls".
            intempstr = Mid(filelistbox.Items.Item(j), InStrRev(filelistbox.Items.Item(j), "\") + 1, Len(filelistbox.Items.Item(j)) - InStrRev(filelistbox.Items.Item(j), "\"))
            reportsheet.Cells(j + 2, 1) = intempstr
            ' Preset to failure; it becomes success only after a paste with no error.
            reportsheet.Cells(j + 2, 2) = "失败"
            intempstr = filelistbox.Items.Item(j)
            filelistbox.SelectedIndex = j
            If yespassradio.Checked = False Then
                openwb = Excelapp.Workbooks.Open(intempstr)
            Else
                ' The third argument opens the workbook read-only, and passwordtext supplies the
                ' open password.
                openwb = Excelapp.Workbooks.Open(intempstr, , 1, , passwordtext.Text)
            End If
            Excelapp.Visible = False
            Dim sheetnum As Integer
            sheetnum = 0
            Dim insheetnum As Long
            Dim insheetcount As Integer
            Dim inscnt As Integer
            inscnt = 0
            insheetcount = openwb.Sheets.Count
            If stophbbz Then
                GoTo quitshowsheet
            End If
            ' inscnt is 0 here, so the loop counts down once per sheet, decrementing at outsheet.
            insheetcount = insheetcount - inscnt
            Do While insheetcount > 0
                sheetnum = sheetnum + 1
                ' Sheet position n reads start-row entry n-1.
                insheetnum = startrowarray(sheetnum - 1)
                mergefilecount = mergefilecount + 1
                If sheetnum > openwb.Sheets.Count Then
                    Exit Do
                End If
                sourcesheet = openwb.Sheets.Item(sheetnum)


                ' Removing AutoFilter shows filtered-out rows again, so the copy includes them.
                sourcesheet.AutoFilterMode = False
                ' Filters: jshb keeps odd positions, oshb even ones, zdhb1 listed positions and
                ' zdhb2 listed names; a rejected sheet skips to outsheet.
                If jshb.Checked = True Then
                    If sheetnum Mod 2 <> 0 Then
                        sourcesheet = openwb.Sheets(sheetnum)
                    Else
                        GoTo outsheet
                    End If
                End If
                If oshb.Checked = True Then
                    If sheetnum Mod 2 = 0 Then
                        sourcesheet = openwb.Sheets(sheetnum)
                    Else
                        GoTo outsheet
                    End If
                End If
                If zdhb1.Checked = True Then
                    If InStr(1, zdhbtextstr, "@" + RTrim(LTrim(Str(sheetnum))) + "@", CompareMethod.Binary) > 0 Then
                        sourcesheet = openwb.Sheets(sheetnum)
                    Else
                        GoTo outsheet
                    End If
                End If
                If zdhb2.Checked = True Then
                    If InStr(1, zdhbtextstr, "@" + sourcesheet.Name + "@", CompareMethod.Binary) > 0 Then
                        sourcesheet = openwb.Sheets(sheetnum)
                    Else
                        GoTo outsheet
                    End If
                End If
                If allhb.Checked = True Then
                    sourcesheet = openwb.Sheets.Item(sheetnum)
                End If
                Dim insheetname1 As String
                Dim isbz As Boolean
                isbz = False
                insheetname1 = sourcesheet.Name
                ' Looks for a merged sheet with the same name, pushing the counter past Count to
                ' stop early; if none exists a sheet is added after the last one and renamed, so
                ' rows from every file's same-named sheet collect together.
                For inrecordcount = 1 To mergedwb.Sheets.Count
                    tempsheet = mergedwb.Sheets(inrecordcount)
                    If tempsheet.Name = insheetname1 Then
                        isbz = True
                        inrecordcount = mergedwb.Sheets.Count + 1
                    End If
                Next inrecordcount
                If isbz = False Then
                    mergedwb.Worksheets.Add(, mergedwb.Sheets.Item(mergedwb.Worksheets.Count))
                    tempsheet = mergedwb.Sheets(mergedwb.Worksheets.Count)
                    tempsheet.Name = insheetname1
                End If
                If stophbbz Then
                    GoTo quitshowsheet
                End If

                jdlabel.Text = "正在合并文件:" + filelistbox.Items.Item(j)
                recordendrow = 0
                recordstartrow = 0
                lastdatarow = 0
                lastdatarow = sourcesheet.UsedRange.Rows.Count
                ' A backward Find for "*" gives the last row holding any content, which replaces
                ' the UsedRange count.
                lastdatarow = sourcesheet.UsedRange.Find("*", , , , , Excel.XlSearchDirection.xlPrevious).Row
                recordendrow = lastdatarow
                ' A sheet whose data ends above its start row adds nothing.
                If recordendrow < insheetnum Then GoTo outsheet
                ' Example: last row 100 with mustsavedata 2 gives 98; with mustsavedata 0 and
                ' proknownrows 50 the end is row 50.
                If mustsavedata > 0 Then
                    recordendrow = recordendrow - mustsavedata
                Else
                    If proknownrows > 0 Then
                        recordendrow = proknownrows
                    End If
                End If
                If recordendrow <= 0 Or recordendrow < insheetnum Then GoTo outsheet
                On Error Resume Next
                zhb = Combo1.SelectedIndex + 1
                ' Every sheet of the first file is copied from row 1 so its header rows come over
                ' once; later files start at their start row.
                If j = 0 Then
                    zhbstart = 1
                Else
                    zhbstart = insheetnum
                End If

                If Not zcjcbool Then
                    ' Example: start row 3 caps the end at 5-1+3 = 7.
                    If recordendrow > (limitmaxlinenumber - 1 + insheetnum) Then
                        recordendrow = (limitmaxlinenumber - 1 + insheetnum)
                    End If
                End If

                masterrecordcount = tempsheet.UsedRange.Rows.Count
                ' On an empty new sheet Find returns Nothing and the skipped error leaves the
                ' UsedRange count of 1, so the first file writes from row 1.
                masterrecordcount = tempsheet.UsedRange.Find("*", , , , , Excel.XlSearchDirection.xlPrevious).Row
                ' For later files with a key column chosen in Combo2, the write position climbs
                ' past trailing rows whose key cell is empty, but not above the start row, so the
                ' next block overwrites them.
                If Combo2.SelectedIndex >= 0 And j > 0 Then
                    tempstr = Convert.ToString(tempsheet.Cells(masterrecordcount, Combo2.SelectedIndex + 1).Value)
                    Do While tempstr = "" And masterrecordcount > insheetnum
                        jdlabel.Text = "正在去掉空行:" + Str(masterrecordcount)
                        masterrecordcount = masterrecordcount - 1
                        tempstr = Convert.ToString(tempsheet.Cells(masterrecordcount, Combo2.SelectedIndex + 1).Value)
                    Loop
                End If

                ' Later files write on the row after the last filled one.
                If j > 0 Then masterrecordcount = masterrecordcount + 1
                ' Only an error of the copy or paste below keeps the file's "失败" mark.
                Err.Clear()
                sourcesheet.Range(sourcesheet.Cells(zhbstart, 1), sourcesheet.Cells(recordendrow, zhb)).Copy()
                ' The target spans recordendrow-zhbstart+1 rows, the copied height; example:
                ' writing at row 100 rows 3..98 ends at 195, which must stay below maxrowcount,
                ' else the run stops.
                If (masterrecordcount + recordendrow - zhbstart + 1) < maxrowcount Then
                    ' Paste modes: plain Paste, values then formulas, values then formats, values
                    ' only, or all except borders.
                    If hbnrradio.Checked Then
                        tempsheet.Paste(tempsheet.Range(tempsheet.Cells(masterrecordcount, 1), tempsheet.Cells(masterrecordcount + recordendrow - zhbstart, zhb)))
                    End If
                    If hbgsradio.Checked Then
                        tempsheet.Range(tempsheet.Cells(masterrecordcount, 1), tempsheet.Cells(masterrecordcount + recordendrow - zhbstart, zhb)).PasteSpecial(Excel.XlPasteType.xlPasteValues, Excel.XlPasteSpecialOperation.xlPasteSpecialOperationNone)
                        tempsheet.Range(tempsheet.Cells(masterrecordcount, 1), tempsheet.Cells(masterrecordcount + recordendrow - zhbstart, zhb)).PasteSpecial(Excel.XlPasteType.xlPasteFormulas, Excel.XlPasteSpecialOperation.xlPasteSpecialOperationNone)
                    End If
                    If hbszradio.Checked Then
                        tempsheet.Range(tempsheet.Cells(masterrecordcount, 1), tempsheet.Cells(masterrecordcount + recordendrow - zhbstart, zhb)).PasteSpecial(Excel.XlPasteType.xlPasteValues, Excel.XlPasteSpecialOperation.xlPasteSpecialOperationNone)
                        tempsheet.Range(tempsheet.Cells(masterrecordcount, 1), tempsheet.Cells(masterrecordcount + recordendrow - zhbstart, zhb)).PasteSpecial(Excel.XlPasteType.xlPasteFormats, Excel.XlPasteSpecialOperation.xlPasteSpecialOperationNone)
                    End If
                    If hbgssradio.Checked Then
                        tempsheet.Range(tempsheet.Cells(masterrecordcount, 1), tempsheet.Cells(masterrecordcount + recordendrow - zhbstart, zhb)).PasteSpecial(Excel.XlPasteType.xlPasteValues, Excel.XlPasteSpecialOperation.xlPasteSpecialOperationNone)
                    End If
                    If hbbkradio.Checked Then

                        tempsheet.Range(tempsheet.Cells(masterrecordcount, 1), tempsheet.Cells(masterrecordcount + recordendrow - zhbstart, zhb)).PasteSpecial(Excel.XlPasteType.xlPasteAllExceptBorders, Excel.XlPasteSpecialOperation.xlPasteSpecialOperationNone)

                    End If
                Else
                    MsgBox("合并的行数大于了" + Str(maxrowcount) + "！", MsgBoxStyle.Critical, "Excel合并精灵")
                    is256line = True
                    GoTo quitshowsheet
                End If
                masterrecordcount = masterrecordcount + recordendrow - zhbstart + 1
                If Err.Number = 0 Then reportsheet.Cells(j + 2, 2) = "成功"
                ' For the first file the target sheet takes its column widths from the source for
                ' columns 1 to zhb.
                If j = 0 Then
                    For inrecordcount = 1 To zhb
                        tempsheet.Range(tempsheet.Cells(1, inrecordcount), tempsheet.Cells(1, inrecordcount)).ColumnWidth = sourcesheet.Range(sourcesheet.Cells(1, inrecordcount), sourcesheet.Cells(1, inrecordcount)).ColumnWidth
                    Next inrecordcount
                End If
outsheet:
                insheetcount = insheetcount - 1
            Loop
            ' Clears the copy marquee before closing the source, leaving nothing on the clipboard
            ' tied to it.
            openwb.Application.CutCopyMode = False
            openwb.Close()
        Next j

quitshowsheet:
        ' Both early exits skip the per-file close inside the loop, so the open source workbook is
        ' closed here.
        If stophbbz = True Then
            openwb.Application.CutCopyMode = False
            openwb.Close()

        End If
        If is256line = True Then
            openwb.Application.CutCopyMode = False
            openwb.Close()
        End If
        ' Save errors go to handle, which leaves Excel visible for manual saving.
        On Error GoTo handle
        reportsheet.Cells.EntireColumn.AutoFit()
        ' Worksheet.SaveAs saves the whole containing workbook, mergedwb, under the chosen name.
        tempsheet.SaveAs(mergefilename)
        ' The report goes into the same folder as the merged file.
        reportwb.SaveAs(dirstr + "合并结果报告", , , , , , Excel.XlSaveAsAccessMode.xlNoChange)
        reportwb.Application.DisplayAlerts = True
        If hbwcopen.Checked = True Then
            ' Only mergedwb and reportwb should still be open; any extra workbook means one was
            ' not closed in the loop, so the run stops.
            If Excelapp.Workbooks.Count > 2 Then
                MsgBox("文件合并保存遇到未知错误，建议设置合并内容为数值或安装Excel2003(包含Excel2003)以上版本再试！", MsgBoxStyle.Critical, "Excel合并精灵")
                jdlabel.Text = "合并意外中止！"
                Excelapp.Quit()
                kshbbtgroupenable()
                Exit Sub
            End If
            mergedwb.Application.DisplayAlerts = True
            Excelapp.Visible = True
            jdlabel.Text = "合并成功完成！"
            kshbbtgroupenable()
        Else
            jdlabel.Text = "合并成功完成！"
            If hbwcshutdown.Checked Then
                mergedwb.Close()
                Excelapp.Quit()
                ' Excel is quit first, then autoshutdowncomputer.exe from the startup folder is
                ' started with window style 1.
                Shell(Application.StartupPath + "\autoshutdowncomputer.exe", 1)
                kshbbtgroupenable()
                Exit Sub
            End If
            mergedwb.Close()
            Excelapp.Quit()
            kshbbtgroupenable()
        End If
        Exit Sub
handle:
        MsgBox("文件保存遇到未知错误，请手动保存！", MsgBoxStyle.Information, "Excel合并精灵")
        Excelapp.Visible = True
        kshbbtgroupenable()
        Exit Sub
handle2:
        MsgBox("本机所装的Excel可能不是完整版的，请联系软件作者获取完整版的Excel！", MsgBoxStyle.Critical, "Excel合并精灵")
        ' Excelapp is tested because the error may have come before or during its creation.
        If Excelapp IsNot Nothing Then Excelapp.Quit()
        kshbbtgroupenable()
        Exit Sub
    End Sub
End Class
End Namespace
