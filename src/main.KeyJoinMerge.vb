' Merges rows from a list of workbooks into one new workbook by a key column, driving Excel
' through COM interop. gjzflsjljhb first sets the registration flag zcjcbool and checks the form's
' options. It then opens each listed file and walks its sheets through the chosen sheet filter.
' The first sheet with data is copied whole as the base, and later rows are joined to it by key.
' The stop flag stophbbz ends the file loop between rows, and errors outside the skipped section
' go to aaaa, which quits Excel.
Imports Microsoft.Office.Interop
Namespace ExcelMerge
Partial Public Class main
    Inherits System.Windows.Forms.Form

    Public Sub gjzflsjljhb()
        Dim wkbname As String, newwkb As Excel.Workbook
        ' The flag starts as unregistered and becomes True only when the stored registration text
        ' matches exactly.
        zcjcbool = False
        Dim wkbid As Integer, zrid As Long, pbid As Long, path1 As String, saveas1 As String, Srow As Long, Jsrow As Long, y As Integer, newwks1 As Excel.Worksheet, path As String, newwks As Excel.Worksheet, sheetid As Integer, n1 As Integer
        Dim Lrow As Long, i As Boolean, pasterow As Long, zzlrow As Long, l As Long
        Dim cpuserial, xph As String, as667 As Integer
        ' A setting in the application folder chooses which of three hardware serial sources
        ' gethardwaresn reads.
        cpuserial = Application.StartupPath + "\zchardware.ini"
        xph = GetINI("zchardware", "hardware", "", cpuserial)
        If xph = "1" Then
            wkbname = gethardwaresn(1)
        ElseIf xph = "2" Then
            wkbname = gethardwaresn(2)
        ElseIf xph = "3" Then
            wkbname = gethardwaresn(3)
        End If
        Dim sysdir As String
        sysdir = Environment.SystemDirectory + "\exwb\excelreg.z"
        If System.IO.File.Exists(sysdir) Then
            Dim str2 As String = System.IO.File.ReadAllText(sysdir)
            ' Surrounding spaces and all CR and LF characters are stripped, so a trailing newline
            ' in the file does not break the StrComp match.
            str2 = LTrim(RTrim(str2))
            str2 = Replace(str2, Chr(13), "")
            str2 = Replace(str2, Chr(10), "")
            as667 = StrComp(jm(wkbname), str2)
            If as667 <> 0 Then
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
        ' A stop pressed in an earlier run is cleared.
        stophbbz = False
        ' The custom list is built only for the two custom modes, and an empty list ends the run
        ' before Excel is started.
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
            If zdhb1.Checked = True Then
                zdhbtextstr = constr(zdhbtext1.Text)
            Else
                zdhbtextstr = constr(zdhbtext2.Text)
            End If
        End If
        ' The key, start and end columns come from zero-based combo indexes, so an index of 0
        ' means column 1.
        If Combo1.SelectedIndex < 0 Then
            MsgBox("请选择分类关键字所在列！", MsgBoxStyle.Critical, "Excel合并精灵")
            kshbbtgroupenable()
            Exit Sub
        End If
        If LTrim(RTrim(hbfilename.Text)) = "" Then
            MsgBox("请设置合并后的文件名！", MsgBoxStyle.Critical, "Excel合并精灵")
            kshbbtgroupenable()
            Exit Sub
        End If
        Dim savefilename As String = LTrim(RTrim(hbfilename.Text))
        On Error GoTo aaaa
        ' For the default folder, an existing output file with the default name is deleted before
        ' the run.
        If LTrim(RTrim(hbsavedir.Text)) = "c:\exceldata" Then
            If Not System.IO.Directory.Exists("c:\exceldata") Then
                System.IO.Directory.CreateDirectory("c:\exceldata")
            Else
                If System.IO.File.Exists("c:\exceldata\合并后的excel文件.xls") Then
                    System.IO.File.Delete("c:\exceldata\合并后的excel文件.xls")
                End If
            End If
        Else
            System.IO.Directory.CreateDirectory(hbsavedir.Text)
        End If
        MsgBox("合并过程中请不要启动Excel程序！", MsgBoxStyle.Information, "Excel合并精灵")

        Dim lrowcl As Long, lccl As Long
        Dim mybook As Excel.Workbook, firstcell As Excel.Range, ex As New Excel.Application
        Dim jstzrid As Long, ZhID As Long, keycol As Long, startcol As Long, endcol As Long
        ' A trailing backslash is added when missing so the file name can be appended directly.
        If Mid(hbsavedir.Text, Len(hbsavedir.Text), 1) = "\" Then
            saveas1 = hbsavedir.Text
        Else
            saveas1 = hbsavedir.Text + "\"
        End If
        If Not System.IO.Directory.Exists(saveas1) Then
            ' Paths of three characters or fewer, such as a drive root, are not created.
            If Len(saveas1) > 3 Then
                System.IO.Directory.CreateDirectory(saveas1)
            End If
        End If
        path1 = saveas1 + LTrim(RTrim(hbfilename.Text))
        newwkb = ex.Workbooks.Add
        newwks1 = newwkb.Sheets(1)
        ' Alerts are off so Excel does not stop on prompts, such as the overwrite question at
        ' SaveAs.
        ex.DisplayAlerts = False
        ex.AskToUpdateLinks = False
        Dim sfgd As Boolean = False
        pasterow = 0
        Srow = 1
        zzlrow = 0
        If zcjcbool = False Then
            MsgBox("软件未注册部分数据将以***显示，要想完整合并数据请注册正式版。", MsgBoxStyle.Information, "Excel合并精灵")
        End If
        Jsrow = 1
        ' A start row that is not numeric raises an error here, which goes to the aaaa handler.
        Srow = CLng(LTrim(RTrim(hbstartrow.Text)))
        keycol = Combo1.SelectedIndex + 1
        startcol = Combo3.SelectedIndex + 1
        endcol = Combo4.SelectedIndex + 1
        For wkbid = 0 To filelistbox.Items.Count - 1
            If stophbbz = True Then Exit For
            ' This takes the text after the last backslash, e.g. "C:\a\b.xls" gives InStrRev 5 and
            ' Mid(…, 6, 5) = "b.xls". It reuses wkbname, which earlier held the hardware serial.
            wkbname = Mid(CStr(filelistbox.Items(wkbid)), InStrRev(CStr(filelistbox.Items(wkbid)), "\") + 1, Len(filelistbox.Items(wkbid)) - InStrRev(CStr(filelistbox.Items(wkbid)), "\"))
            path = CStr(filelistbox.Items(wkbid))
            filelistbox.SelectedIndex = wkbid
            If yespassradio.Checked = False Then
                mybook = ex.Workbooks.Open(path)
            Else
                mybook = ex.Workbooks.Open(path, , 1, , passwordtext.Text)
            End If
            ex.Visible = False
            sheetid = 0
            n1 = mybook.Sheets.Count
            Lrow = 0
            i = True
            If stophbbz = True Then Exit For
            n1 = n1 - Lrow
            ' n1 is never lowered, so the loop ends only through the sheet-count check, Exit Do or
            ' Exit For.
            Do While n1 > 0
                sheetid = sheetid + 1
                If sheetid > mybook.Sheets.Count Then
                    Exit Do
                End If
                newwks = mybook.Sheets(sheetid)
                newwks.AutoFilterMode = False
                ' Each checked filter skips the sheets it rejects with Continue Do, which moves on
                ' to the next sheet index.
                If jshb.Checked = True Then
                    If sheetid Mod 2 <> 0 Then
                        newwks = mybook.Sheets(sheetid)
                    Else
                        Continue Do
                    End If
                End If
                If oshb.Checked = True Then
                    If sheetid Mod 2 = 0 Then
                        newwks = mybook.Sheets(sheetid)
                    Else
                        Continue Do
                    End If
                End If
                If zdhb1.Checked = True Then
                    ' Str puts a leading space before positive numbers, hence the trim. The number
                    ' is wrapped in @ marks, so sheet 3 matches only "@3@" and not "@13@".
                    If InStr(1, zdhbtextstr, "@" + RTrim(LTrim(Str(sheetid))) + "@") > 0 Then
                        newwks = mybook.Sheets(sheetid)
                    Else
                        Continue Do
                    End If
                End If
                If zdhb2.Checked = True Then
                    If InStr(1, zdhbtextstr, "@" + newwks.Name + "@") > 0 Then
                        newwks = mybook.Sheets(sheetid)
                    Else
                        Continue Do
                    End If
                End If
                If allhb.Checked = True Then
                    newwks = mybook.Sheets(sheetid)
                End If

                If stophbbz = True Then Exit For
                jdlabel.Text = "正在合并文件:" + CStr(filelistbox.Items(wkbid))
                lrowcl = 0
                lccl = 0
                Lrow = 0
                With newwks
                    ' A sheet with no non-empty cell is skipped.
                    firstcell = .Cells.Find("*", , , , , Excel.XlSearchDirection.xlNext)
                    If IsNothing(firstcell) Then Continue Do
                    lrowcl = newwks.UsedRange.Rows.Count
                    ' Searching backward for "*" gives the last row and column that hold a value,
                    ' which can be smaller than UsedRange.
                    lrowcl = newwks.UsedRange.Find(What:="*", SearchDirection:=Excel.XlSearchDirection.xlPrevious).Row
                    lccl = newwks.UsedRange.Find(What:="*", SearchDirection:=Excel.XlSearchDirection.xlPrevious).Column
                    Lrow = lrowcl
                    '设置最后一行
                    .Range(.Cells(1, 1), .Cells(lrowcl, lccl)).Copy()
                    ' Pasting values and number formats over the same block replaces formulas with
                    ' their results before rows are read.
                    .Range(.Cells(1, 1), .Cells(lrowcl, lccl)).PasteSpecial(Excel.XlPasteType.xlPasteValuesAndNumberFormats, Excel.XlPasteSpecialOperation.xlPasteSpecialOperationNone)
                    If Lrow > 0 Then
                        ' From here until the save, errors are skipped instead of jumping to
                        ' aaaa.
                        On Error Resume Next
                        jstzrid = jstzrid + 1
                        ' The first sheet that reaches this point in the first file is copied
                        ' whole through the clipboard, headers included, and becomes the base that
                        ' later keys are matched against.
                        If wkbid = 0 And jstzrid = 1 Then
                            .Range(.Cells(1, 1), .Cells(Lrow, lccl)).Copy()
                            newwks1.Paste(newwks1.Range(newwks1.Cells(1, 1), newwks1.Cells(Lrow, lccl)))
                        Else
                            l = Srow
                            ' Reading stops at the first blank key cell. With Srow = 2 and a blank
                            ' key in row 5, only rows 2 to 4 are merged.
                            Do While LTrim(RTrim(Convert.ToString(.Cells(l, keycol).value))) <> ""
                                jdlabel.Text = "正在合并当前文件的第" + Str(l) + "行数据"
                                Dim lyzdrid As Long = 0
                                If stophbbz = True Then Exit For
                                On Error Resume Next
                                Dim rj As String
                                rj = LTrim(RTrim(Convert.ToString(.Cells(l, keycol).value)))
                                ' The last target row is found again for each source row because
                                ' unmatched keys append rows.
                                zrid = newwks1.UsedRange.Find(What:="*", SearchDirection:=Excel.XlSearchDirection.xlPrevious).Row
                                ' Only key cells from Srow down are searched, so header rows never
                                ' match. When no key matches, Find returns Nothing and reading
                                ' .Row fails. Resume Next then skips the error and lyzdrid keeps
                                ' the 0 set just above, which selects the new-row branch.
                                lyzdrid = newwks1.Range(newwks1.Cells(Srow, keycol), newwks1.Cells(zrid, keycol)).Find(What:=rj, LookAt:=Excel.XlLookAt.xlWhole, SearchDirection:=Excel.XlSearchDirection.xlPrevious).Row
                                If lyzdrid <> 0 Then
                                    ZhID = lyzdrid
                                    For pbid = startcol To endcol
                                        If Convert.ToString(.Cells(l, pbid).value) <> "" Then
                                            ' Values are joined as text, so an existing 3 and a
                                            ' new 4 become "34". Empty source cells leave the
                                            ' target unchanged.
                                            newwks1.Cells(ZhID, pbid) = Convert.ToString(newwks1.Cells(ZhID, pbid).value) + Convert.ToString(.Cells(l, pbid).value)
                                        End If
                                        If zcjcbool = False Then
                                            Randomize()
                                            ' y runs from 0 to 99, and the test is true for
                                            ' multiples of 9. That is 12 of the 100 values, so
                                            ' about one cell in eight is overwritten, whether or
                                            ' not it had data. For example, y = 27 is masked and y
                                            ' = 28 is not.
                                            y = CInt(Int(Rnd() * 100))
                                            If Int(y / 9) = y / 9 Then
                                                newwks1.Cells(ZhID, pbid) = "***"
                                            End If
                                        End If
                                    Next
                                Else
                                    ' An unmatched key goes into the row after the last used one,
                                    ' along with its selected columns.
                                    newwks1.Cells(zrid + 1, keycol) = rj
                                    ZhID = zrid + 1
                                    For pbid = startcol To endcol
                                        If Convert.ToString(.Cells(l, pbid).value) <> "" Then
                                            newwks1.Cells(ZhID, pbid) = Convert.ToString(.Cells(l, pbid).value)
                                        End If
                                        If zcjcbool = False Then
                                            Randomize()
                                            y = CInt(Int(Rnd() * 100))
                                            If Int(y / 9) = y / 9 Then
                                                newwks1.Cells(ZhID, pbid) = "***"
                                            End If
                                        End If
                                    Next
                                End If
                                l = l + 1
                            Loop
                        End If
                    Else
                        Exit Do
                    End If
                End With
            Loop
            mybook.Close()
        Next
' The loop also arrives here by falling through. After a stop, the open source book skipped its
' Close in the loop, so it is closed here.
aaa:
        On Error Resume Next
        If stophbbz = True Then
            mybook.Application.CutCopyMode = False
            mybook.Close()
        End If
        ' Error jumping to aaaa is restored so that a failed save shows the handler's message.
        On Error GoTo aaaa
        newwks1.SaveAs(path1)
        If hbwcopen.Checked = True Then
            ' More than two open workbooks is treated as a failed merge, and Excel is closed
            ' without being shown.
            If ex.Workbooks.Count > 2 Then
                MsgBox("文件合并保存遇到未知错误，导致合并意外终止！", MsgBoxStyle.Critical, "Excel合并精灵")
                jdlabel.Text = "合并意外中止！"
                ex.Quit()
                kshbbtgroupenable()
                Exit Sub
            Else
                ' Alerts are turned back on before the Excel window is handed to the user.
                newwkb.Application.DisplayAlerts = True
                ex.Visible = True
                jdlabel.Text = "合并成功完成！"
                kshbbtgroupenable()
                Exit Sub
            End If
        Else
            jdlabel.Text = "合并成功完成！"
            If hbwcshutdown.Checked = True Then
                newwkb.Close()
                ex.Quit()
                ' The output is closed and Excel quit before the helper program in the application
                ' folder is started.
                Shell(Application.StartupPath + "\autoshutdowncomputer.exe", AppWinStyle.NormalFocus)
                kshbbtgroupenable()
                Exit Sub
            Else
                newwkb.Close()
                ex.Quit()
                kshbbtgroupenable()
                Exit Sub
            End If
        End If
' This is reached only by error jumps, because every normal path above ends with Exit Sub.
aaaa:   MsgBox("本机所装的Excel可能不是完整版的，请联系软件作者获取完整版的Excel！", MsgBoxStyle.Critical, "Excel合并精灵")
        If ex IsNot Nothing Then ex.Quit()
        kshbbtgroupenable()
        Exit Sub

    End Sub
End Class
End Namespace
