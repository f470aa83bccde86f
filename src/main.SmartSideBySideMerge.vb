' Merges the workbooks listed in filelistbox into one new Excel workbook through COM automation,
' after setting the registration flag zcjcbool from an ini-selected hardware value and a stored
' code file. Each opened workbook's sheets are filtered by the checked option (odd, even, listed
' numbers, listed names or all). The first non-empty sheet is copied into sheet 1 of the output as
' a block, and later sheets are added column by column, matched by their row-1 headers. A second
' workbook records a result beside each file name, and the shared stophbbz flag is checked between
' steps so a stop ends the loops.
Imports Microsoft.Office.Interop
Imports Microsoft.Win32
Imports System.Management
Namespace ExcelMerge
Partial Public Class main
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs one whole merge, and every exit path, including ErrHandle, calls kshbbtgroupenable
    ''' before leaving.
    ''' </summary>
    Public Sub znlhb()
        Dim zcjcstr As String
        Dim caozuobook As Excel.Workbook
        zcjcbool = False
        '检测软件注册和修改注册码提示
        Dim temppath, templujing, maczmestr, tempstr1 As String
        Dim rr As Integer
        templujing = Application.StartupPath & "\zchardware.ini"
        ' The ini value "1", "2" or "3" picks which gethardwaresn variant supplies the value
        ' compared against the stored code.
        tempstr1 = GetINI("zchardware", "hardware", "", templujing)
        If tempstr1 = "1" Then
            zcjcstr = gethardwaresn(1)
        ElseIf tempstr1 = "2" Then
            zcjcstr = gethardwaresn(2)
        End If
        If tempstr1 = "3" Then
            zcjcstr = gethardwaresn(3)
        End If
        temppath = Environment.SystemDirectory & "\exwb\excelreg.z"
        If System.IO.File.Exists(temppath) Then
            ' Surrounding spaces and all CR/LF characters are stripped so a code saved with a line
            ' break still compares equal; StrComp returns 0 only on a match.
            maczmestr = LTrim(RTrim(System.IO.File.ReadAllText(temppath)))
            maczmestr = Replace(maczmestr, vbCr, "")
            maczmestr = Replace(maczmestr, vbLf, "")
            rr = StrComp(jm(zcjcstr), maczmestr)
            If rr <> 0 Then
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
        ' The list box is checked only for the custom option that is actually selected.
        If zdhb1.Checked = True Or zdhb2.Checked = True Then
            If LTrim(RTrim(zdhbtext1.Text)) = "" And zdhb1.Checked = True Then
                MsgBox("没有自定义合并工作表序号！", MsgBoxStyle.OkOnly + MsgBoxStyle.Critical, "Excel合并精灵")
                kshbbtgroupenable()
                Exit Sub
            End If
            If LTrim(RTrim(zdhbtext2.Text)) = "" And zdhb2.Checked = True Then
                MsgBox("没有自定义合并工作表名称！", MsgBoxStyle.OkOnly + MsgBoxStyle.Critical, "Excel合并精灵")
                kshbbtgroupenable()
                Exit Sub
            End If
            ' The box of the checked option gives the list.
            If zdhb1.Checked = True Then
                zdhbtextstr = constr(zdhbtext1.Text)
            Else
                zdhbtextstr = constr(zdhbtext2.Text)
            End If
        End If
        If LTrim(RTrim(hbfilename.Text)) = "" Then
            MsgBox("请设置合并后的文件名！", MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, "Excel合并精灵")
            kshbbtgroupenable()
            Exit Sub
        End If
        Dim newName As String = LTrim(RTrim(hbfilename.Text))
        ' From here until the loop changes it, any runtime error jumps to ErrHandle.
        On Error GoTo ErrHandle
        ' For the default folder, the folder is created if missing, otherwise a previous output
        ' file with the default name is deleted.
        If LTrim(RTrim(hbsavedir.Text)) = "c:\exceldata" Then
            If System.IO.Directory.Exists("c:\exceldata") = False Then
                System.IO.Directory.CreateDirectory("c:\exceldata")
            Else
                If System.IO.File.Exists("c:\exceldata\合并后的excel文件.xls") Then
                    System.IO.File.Delete("c:\exceldata\合并后的excel文件.xls")
                End If
            End If
        Else
            System.IO.Directory.CreateDirectory(hbsavedir.Text)
        End If
        MsgBox("合并过程中请不要启动Excel程序！", vbInformation, "Excel合并精灵")
        Dim j As Integer
        Dim FName As String
        Dim maxcolumns As Long
        Dim vers As Integer
        Dim hbfilepath As String
        Dim objExcelApp As New Excel.Application
        ' Val reads the leading number of the version string, e.g. "12.0" gives 12 and the
        ' 16384-column grid, "11.0" gives 256.
        vers = Val(LTrim(RTrim(objExcelApp.Application.Version)))
        If vers >= 12 Then
            maxcolumns = 16384
        Else
            maxcolumns = 256
        End If
        Dim hbsaveoldstr As String
        ' A trailing backslash is ensured, e.g. "d:\out" becomes "d:\out\", so the file name can
        ' be appended directly.
        If Mid(hbsavedir.Text, Len(hbsavedir.Text), 1) = "\" Then
            hbsaveoldstr = hbsavedir.Text
        Else
            hbsaveoldstr = hbsavedir.Text & "\"
        End If
        If System.IO.Directory.Exists(hbsaveoldstr) = False Then
            ' A length of 3 or less, such as "d:\", is a drive root and is not created.
            If Len(hbsaveoldstr) > 3 Then
                System.IO.Directory.CreateDirectory(hbsaveoldstr)
            End If
        End If
        hbfilepath = hbsaveoldstr & LTrim(RTrim(hbfilename.Text))
        Dim objExcelbook As Excel.Workbook
        Dim objsheet1 As Excel.Worksheet
        Dim cursheet As Excel.Worksheet
        ' objExcelbook sheet 1 receives all merged data; resbook is the report, with a header row
        ' and one row per file at j + 2.
        objExcelbook = objExcelApp.Workbooks.Add
        objsheet1 = objExcelbook.Sheets(1)
        Dim resbook As Excel.Workbook
        resbook = objExcelApp.Workbooks.Add
        Dim ressheet As Excel.Worksheet
        ressheet = resbook.Worksheets(1)
        resbook.Application.DisplayAlerts = False
        ressheet.Cells(1, 1) = "文件名"
        ressheet.Cells(1, 2) = "合并结果"
        objExcelApp.DisplayAlerts = False
        objExcelApp.AskToUpdateLinks = False
        Dim xbool As Boolean
        xbool = False
        Dim nn As Long
        nn = 0
        Dim y As Long
        y = 1
        Dim hbcfbz As Integer
        hbcfbz = 10
        Dim xh As Long
        xh = 0
        If zcjcbool = False Then
            MsgBox("软件未注册只能合并每个Excel文件的前" & Str(hbcfbz) & "行，要想完整合并数据请注册正式版。", vbInformation, "Excel合并精灵")
        End If
        Dim xh1 As Long
        xh1 = 1
        For j = 0 To filelistbox.Items.Count - 1
            If stophbbz = True Then
                Exit For
            End If
            Dim newName1 As String
            ' Takes the text after the last backslash, e.g. "d:\a\b.xls": InStrRev gives 5, Mid(…,
            ' 6, 10 - 5) yields "b.xls".
            newName1 = Mid(filelistbox.Items(j), InStrRev(filelistbox.Items(j), "\") + 1, Len(filelistbox.Items(j)) - InStrRev(filelistbox.Items(j), "\"))
            ressheet.Cells(j + 2, 1) = newName1
            ressheet.Cells(j + 2, 2) = "失败"
            FName = filelistbox.Items(j)
            filelistbox.SelectedIndex = j
            If yespassradio.Checked = False Then
                caozuobook = objExcelApp.Workbooks.Open(FName)
            Else
                ' The third argument opens the workbook read-only, and the password box text is
                ' passed as its password.
                caozuobook = objExcelApp.Workbooks.Open(FName, , 1, , passwordtext.Text)
            End If
            objExcelApp.Visible = False
            Dim k As Integer
            k = 0
            Dim manysheet As Integer
            manysheet = caozuobook.Sheets.Count
            Dim bz1 As Long
            bz1 = 0
            Dim bz As Boolean
            bz = True
            If stophbbz = True Then
                Exit For
            End If
            manysheet = manysheet - bz1
            ' k advances at the top, so each Continue While moves to the next sheet, and the loop
            ' ends once k passes the sheet count.
            While manysheet > 0
                k = k + 1
                xh = xh + 1
                If k > caozuobook.Sheets.Count Then
                    Exit While
                End If
                cursheet = caozuobook.Sheets(k)
                cursheet.AutoFilterMode = False
                ' The filters are applied in turn, and any that rejects sheet k skips it. With
                ' jshb, sheets 1, 3 and 5 of a five-sheet book are merged.
                If jshb.Checked Then
                    If k Mod 2 <> 0 Then
                        cursheet = caozuobook.Sheets(k)
                    Else
                        Continue While
                    End If
                End If
                If oshb.Checked Then
                    If k Mod 2 = 0 Then
                        cursheet = caozuobook.Sheets(k)
                    Else
                        Continue While
                    End If
                End If
                If zdhb1.Checked Then
                    ' Str(5) gives " 5", which is trimmed and searched as "@5@", so an entry
                    ' "@15@" does not select sheet 5.
                    If InStr(1, zdhbtextstr, "@" & RTrim(LTrim(Str(k))) & "@") > 0 Then
                        cursheet = caozuobook.Sheets(k)
                    Else
                        Continue While
                    End If
                End If
                If zdhb2.Checked Then
                    If InStr(1, zdhbtextstr, "@" & cursheet.Name & "@") > 0 Then
                        cursheet = caozuobook.Sheets(k)
                    Else
                        Continue While
                    End If
                End If
                If allhb.Checked Then
                    cursheet = caozuobook.Sheets(k)
                End If
                If stophbbz = True Then
                    Exit For
                End If
                Dim a, n1, n2, n3, n4, n6, n7, n8, n8n As Long
                jdlabel.Text = "正在合并文件:" + filelistbox.Items(j)
                n4 = 0
                n1 = 0
                n2 = 0
                Dim ran As Excel.Range
                ran = cursheet.Cells.Find("*")
                ' An empty sheet is skipped; the file's later sheets are still merged.
                If IsNothing(ran) Then
                    Continue While
                End If
                a = cursheet.UsedRange.Rows.Count
                a = cursheet.UsedRange.Find("*", , , , , Excel.XlSearchDirection.xlPrevious).Row
                n2 = a
                If n2 <= 0 Then
                    Exit While
                End If
                On Error Resume Next
                ' Gives the last used column. A used range B:D gives 2 + 3 - 1 = 4, so the block
                ' copy from column A covers it.
                n3 = cursheet.UsedRange.Column + cursheet.UsedRange.Columns.Count - 1
                n6 = objsheet1.UsedRange.Columns.Count
                If zcjcbool = False Then
                    If n2 > hbcfbz Then
                        n2 = hbcfbz
                    End If
                End If
                ' Merging stops when the output's used columns plus this sheet's columns would
                ' exceed the grid width.
                If n6 + n3 > maxcolumns Then
                    MsgBox("超过了Excel的最大列限制，合并终止！", vbInformation, "Excel合并精灵")
                    caozuobook.Close()
                    Exit For
                End If
                ' Only while the output is still empty on the first file is the sheet copied
                ' whole, header included, rows 1..n2 by columns 1..n3.
                If j = 0 And n6 = 1 And IsNothing(objsheet1.Cells.Find("*")) Then
                    cursheet.Range(cursheet.Cells(1, 1), cursheet.Cells(n2, n3)).Copy()
                    objsheet1.Paste(objsheet1.Range(objsheet1.Cells(1, 1), objsheet1.Cells(n2, n3)))
                Else
                    n7 = 1
                    ' n8n is the last filled output row, and new data is pasted from n8n + 1.
                    n8n = objsheet1.UsedRange.Find("*", , , , , Excel.XlSearchDirection.xlPrevious).Row
                    If n8n = 1 Then
                        n8n = 2
                    End If
                    ' Source headers are read left to right and stop at the first blank row-1
                    ' cell.
                    While LTrim(RTrim(Convert.ToString(cursheet.Cells(1, n7).value))) <> ""
                        jdlabel.Text = "正在合并当前文件的第" & Str(n7) & "列数据"
                        ' Raising 1 to 2 keeps the copied range rows 2..n4 valid for a header-only
                        ' sheet.
                        n4 = cursheet.UsedRange.Find("*", , , , , Excel.XlSearchDirection.xlPrevious).Row
                        If n4 = 1 Then
                            n4 = 2
                        End If
                        If stophbbz = True Then
                            Exit For
                        End If
                        Dim ncoluln As String
                        On Error Resume Next
                        n6 = 0
                        n8 = 0
                        n6 = objsheet1.Range(objsheet1.Cells(1, 1), objsheet1.Cells(1, maxcolumns)).Find("*", , , , , Excel.XlSearchDirection.xlPrevious).Column
                        ncoluln = LTrim(RTrim(Convert.ToString(cursheet.Cells(1, n7).value)))
                        n8 = objsheet1.Range(objsheet1.Cells(1, 1), objsheet1.Cells(1, maxcolumns)).Find(ncoluln, , , Excel.XlLookAt.xlWhole, , Excel.XlSearchDirection.xlPrevious).Column
                        cursheet.Range(cursheet.Cells(2, n7), cursheet.Cells(n4, n7)).Copy()
                        Dim tempn1 As Long
                        If n8 <> 0 Then
                            tempn1 = n8
                        Else
                            ' If output headers fill A..C and the source header is not among them,
                            ' tempn1 = 4.
                            tempn1 = n6 + 1
                        End If
                        objsheet1.Cells(1, tempn1) = ncoluln
                        ' Pastes the n4 - 1 data rows, e.g. with n8n = 10 and n4 = 6, source rows
                        ' 2..6 go to output rows 11..15.
                        objsheet1.Paste(objsheet1.Range(objsheet1.Cells(n8n + 1, tempn1), objsheet1.Cells(n8n + n4 - 1, tempn1)))
                        n7 = n7 + 1
                    End While
                End If
                ressheet.Cells(j + 2, 2) = "成功"
            End While
            ' Each source workbook is closed after its sheets, so only the output and report books
            ' stay open.
            caozuobook.Close()
        Next
        ' The stopped file's workbook may be closed already; a failed save ends at ErrHandle.
        On Error Resume Next
        If stophbbz = True Then
            ' Clears the pending copy so closing the workbook raises no clipboard prompt.
            caozuobook.Application.CutCopyMode = False
            Call caozuobook.Close()
        End If
        On Error GoTo ErrHandle
        ressheet.Cells.EntireColumn.AutoFit()
        ' The output is saved under the chosen name, and the report is saved in the same folder
        ' under a fixed name.
        objsheet1.SaveAs(hbfilepath)
        resbook.SaveAs(hbsaveoldstr & "合并结果报告")
        resbook.Application.DisplayAlerts = True
        If hbwcopen.Checked Then
            ' More than the two created workbooks still open is treated as a failed merge.
            If objExcelApp.Workbooks.Count > 2 Then
                Call MsgBox("文件合并保存遇到未知错误，建议设置合并内容为数值或安装Excel2003(包含Excel2003)以上版本再试！", MsgBoxStyle.Critical, "Excel合并精灵")
                jdlabel.Text = "合并意外中止！"
                objExcelApp.Quit()
                kshbbtgroupenable()
                Exit Sub
            End If
            objExcelbook.Application.DisplayAlerts = True
            ' Excel is left running and shown so the merged result can be viewed.
            objExcelApp.Visible = True
            jdlabel.Text = "合并成功完成！"
            kshbbtgroupenable()
            Exit Sub
        Else
            jdlabel.Text = "合并成功完成！"
            If hbwcshutdown.Checked Then
                Call objExcelbook.Close()
                objExcelApp.Quit()
                ' Excel is closed before the program in the startup folder is launched.
                Shell(Application.StartupPath & "\autoshutdowncomputer.exe", AppWinStyle.NormalFocus)
                kshbbtgroupenable()
                Exit Sub
            End If
            Call objExcelbook.Close()
            objExcelApp.Quit()
            kshbbtgroupenable()
            Exit Sub
        End If
ErrHandle:
        MsgBox("本机所装的Excel可能不是完整版的，请联系软件作者获取完整版的Excel！", MsgBoxStyle.Critical, "Excel合并精灵")
        If objExcelApp IsNot Nothing Then objExcelApp.Quit()
        kshbbtgroupenable()
        Exit Sub
    End Sub
End Class
End Namespace
