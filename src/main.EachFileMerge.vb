' Merges the sheets of each file listed in filelistbox into a new workbook of its own, using a
' hidden Excel instance through COM interop. It also builds a report workbook that marks each
' processed file as failed or succeeded. dwjtoworkbook first sets the registration flag zcjcbool
' and checks the form settings. For each file it then opens the file, picks sheets by the chosen
' mode, stacks each picked sheet's row block under the previous one, and saves the result to the
' output folder. The fields stophbbz, zdhbtextstr and zcjcbool are shared with the rest of the
' partial class, and stophbbz is read between sheets so a run can be stopped.
Imports System.IO
Imports Microsoft.Office.Interop.Excel
Namespace ExcelMerge
Partial Public Class main
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Every exit path, early or late, calls kshbbtgroupenable before leaving, so any new exit
    ''' should do the same.
    ''' </summary>
    Public Sub dwjtoworkbook()
        '选定并合并文件
        Dim startrowstr() As String
        Dim l As Long
        Dim i As Long, j As Integer

        Dim sourcewb As Microsoft.Office.Interop.Excel.Workbook
        Dim mergedwb As Microsoft.Office.Interop.Excel.Workbook
        Dim reportwb As Microsoft.Office.Interop.Excel.Workbook
        Dim mergedsheet As Worksheet
        Dim sourcesheet As Worksheet, reportsheet As Worksheet
        zcjcbool = False
        Dim wjpath As String
        Dim shti As Integer
        Dim str As String
        Dim strcopybegin As Integer, hbsavestr As String
        Dim begincopybool As Boolean
        Dim unsheetcount As Long
        Dim shtj As Integer
        Dim sheetxh As Long
        Dim pathdir As String

        Dim inipath As String
        Dim hardanme As String, hardSN As String
        inipath = System.Windows.Forms.Application.StartupPath & "\zchardware.ini"
        ' The INI value picks which id gethardwaresn reads; a value other than "1", "2" or "3"
        ' leaves hardSN unset.
        hardanme = GetINI("zchardware", "hardware", "", inipath)

        If hardanme = "1" Then
            hardSN = gethardwaresn(1)
        Else
            If hardanme = "2" Then
                hardSN = gethardwaresn(2)
            End If
            If hardanme = "3" Then
                hardSN = gethardwaresn(3)
            End If
        End If

        Dim zcpath As String
        ' The file is trimmed and stripped of CR and LF, then compared with jm(hardSN). Only a
        ' StrComp result of 0 sets zcjcbool True, and a missing file counts as unregistered.
        zcpath = Environment.SystemDirectory & "\exwb\excelreg.z"
        If File.Exists(zcpath) Then
            Dim zcstr As String
            zcstr = LTrim(RTrim(File.ReadAllText(zcpath)))
            zcstr = Replace(zcstr, vbCr, "")
            zcstr = Replace(zcstr, vbLf, "")
            Dim zcn As Integer
            zcn = StrComp(jm(hardSN), zcstr)
            If zcn <> 0 Then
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

        ' Cleared at the start so a stop request left from an earlier run does not end this one at
        ' once.
        stophbbz = False

        If zdhb1.Checked = True Or zdhb2.Checked = True Then
            If LTrim(RTrim(zdhbtext1.Text)) = "" And zdhb1.Checked = True Then
                MsgBox("没有自定义合并工作表序号！", MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, "Excel合并精灵")
                kshbbtgroupenable()
                Exit Sub
            End If
            If LTrim(RTrim(zdhbtext2.Text)) = "" And zdhb2.Checked = True Then
                MsgBox("没有自定义合并工作表名称！", MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, "Excel合并精灵")
                kshbbtgroupenable()
                Exit Sub
            End If
            If zdhb1.Checked = True Then
                zdhbtextstr = constr(zdhbtext1.Text)
            Else
                zdhbtextstr = constr(zdhbtext2.Text)
            End If
        End If
        ' The selected index gives the last copied column: index 0 is column 1, because uacol is
        ' SelectedIndex + 1.
        If Combo1.SelectedIndex < 0 Then
            MsgBox("请选择合并工作表的最后一列！", MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, "Excel合并精灵")
            kshbbtgroupenable()
            Exit Sub
        End If
        If LTrim(RTrim(hbstartrow.Text)) = "" Then
            MsgBox("请设置第2个工作表从第几行开始合并！", MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, "Excel合并精灵")
            kshbbtgroupenable()
            Exit Sub
        End If
        startrowstr = Split(LTrim(RTrim(hbstartrow.Text)), ",")

        If LTrim(RTrim(hbendrow.Text)) = "" Then
            MsgBox("请设置每个工作表末尾的几行不合并！", MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, "Excel合并精灵")
            kshbbtgroupenable()
            Exit Sub
        Else
            ' Number of trailing rows left out of each sheet; text that is not a number counts as 0.
            l = Val(LTrim(RTrim(hbendrow.Text)))
        End If

        ' i is used only when no trailing rows are dropped (l is 0), and then it fixes the last
        ' copied row.
        If LTrim(RTrim(hbprorow.Text)) <> "" Then
            i = Val(LTrim(RTrim(hbprorow.Text)))
        End If

        If LTrim(RTrim(hbfilename.Text)) = "" Then
            MsgBox("请设置合并后的文件名！", MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, "Excel合并精灵")
            kshbbtgroupenable()
            Exit Sub
        Else
            wjpath = LTrim(RTrim(hbfilename.Text))
        End If
        ' For the default folder, the folder is created if missing; otherwise an older output file
        ' of that fixed name is deleted.
        If LTrim(RTrim(hbsavedir.Text)) = "c:\exceldata" Then
            If Directory.Exists("c:\exceldata") = False Then
                Directory.CreateDirectory("c:\exceldata")
            Else
                If File.Exists("c:\exceldata\合并后的excel文件.xls") Then
                    File.Delete("c:\exceldata\合并后的excel文件.xls")
                End If
            End If
        End If
        MsgBox("合并过程中请不要启动Excel程序！", MsgBoxStyle.OkOnly + MsgBoxStyle.Information, "Excel合并精灵")
        Dim newmypath As String
        Dim hbxh As Integer, startrow As Long
        Dim shcopycol As Integer
        Dim hbhssheetrowcount As Long, shtcolcount As Long, sheetcol As Long, hdhbsheetrow As Long
        Dim copyrge As Range
        Dim exapp As Microsoft.Office.Interop.Excel.Application
        Dim uacol As Integer, ufdtjl As Long
        Dim hbmaxrow As Long
        ' Errors while starting Excel and preparing the folders and report go to APPERR.
        On Error GoTo APPERR

        exapp = New Microsoft.Office.Interop.Excel.Application
        ' Guarantees a trailing backslash so file names can be appended directly.
        If Mid(hbsavedir.Text, Len(hbsavedir.Text), 1) = "\" Then
            newmypath = hbsavedir.Text
        Else
            newmypath = hbsavedir.Text & "\"
        End If

        If Directory.Exists(newmypath) = False Then
            ' A path of three characters or fewer, such as "c:\", is a drive root and is not
            ' created.
            If Len(newmypath) > 3 Then
                Directory.CreateDirectory(newmypath)
            End If
        End If

        pathdir = newmypath & LTrim(RTrim(hbfilename.Text))
        ' Row 1 holds the headers. File j gets row j + 2, first marked "失败" and overwritten with
        ' "成功" once a sheet copy ends with no pending error.
        reportwb = exapp.Workbooks.Add
        reportsheet = reportwb.Worksheets(1)
        reportwb.Application.DisplayAlerts = False
        reportsheet.Cells(1, 1) = "文件名"
        reportsheet.Cells(1, 2) = "合并结果"

        ' With alerts off, Excel takes its default answer, so SaveAs overwrites existing files
        ' without asking and links are not updated on open.
        exapp.DisplayAlerts = False
        exapp.AskToUpdateLinks = False
        Dim fzcjcbj As Boolean
        fzcjcbj = False
        unsheetcount = 0
        shcopycol = 5
        ufdtjl = 0
        If zcjcbool = False Then
            MsgBox("软件未注册只能合并每个Excel文件的前" & Conversion.Str(shcopycol) & "行，要想完整合并数据请注册正式版。", MsgBoxStyle.OkOnly + MsgBoxStyle.Information, "Excel合并精灵")
        End If
        On Error Resume Next
        hbmaxrow = reportsheet.Rows.Count
        For j = 0 To filelistbox.Items.Count - 1
            ' Each source file gets its own fresh output workbook, and its sheets are stacked on
            ' sheet 1.
            mergedwb = exapp.Workbooks.Add
            mergedsheet = mergedwb.Worksheets(1)
            ' Takes the file name after the last backslash for the report.
            str = Mid(filelistbox.Items(j), InStrRev(filelistbox.Items(j), "\") + 1, Len(filelistbox.Items(j)) - InStrRev(filelistbox.Items(j), "\"))
            reportsheet.Cells(j + 2, 1) = str
            reportsheet.Cells(j + 2, 2) = "失败"
            str = filelistbox.Items(j)
            filelistbox.SelectedIndex = j
            ' hdhbsheetrow is the next free row in the output sheet and restarts at 1 for each
            ' file.
            hdhbsheetrow = 1
            If yespassradio.Checked = False Then
                With exapp
                    sourcewb = .Workbooks.Open(str)
                End With
            Else
                With exapp
                    ' Positional arguments: ReadOnly is passed as 1 and the password is the fifth
                    ' parameter, Password.
                    sourcewb = .Workbooks.Open(str, , 1, , Me.passwordtext.Text)
                End With
            End If
            exapp.Visible = False
            shti = 0
            hbxh = sourcewb.Sheets.Count '得到要合并工作表的个数
            shtj = 0
            ' The first sheet copied from a file starts at row 1 so its header rows are kept;
            ' later sheets start at their startrow.
            begincopybool = True
            If stophbbz = True Then
                GoTo hbEND
            End If
            hbxh = hbxh - shtj
            ' Runs once per sheet. Skipped sheets jump to lsaskssj so the counter still drops, and
            ' only stop, overflow or a too-short sheet count leave it early.
            Do While hbxh > 0
                shti = shti + 1
                startrow = startrowstr(shti - 1)
                ufdtjl = ufdtjl + 1
                If shti > sourcewb.Sheets.Count Then
                    GoTo lsask
                End If
                sourcesheet = sourcewb.Sheets(shti)
                ' Turning off AutoFilter makes filter-hidden rows count in Find and Copy, since
                ' copying a filtered range takes only visible rows.
                sourcesheet.AutoFilterMode = False

                ' Only one mode is expected to be checked: odd sheets, even sheets, listed
                ' numbers, listed names, or all. A sheet that does not match goes to lsaskssj.
                If jshb.Checked = True Then
                    If shti Mod 2 <> 0 Then
                        sourcesheet = sourcewb.Sheets(shti)
                    Else
                        GoTo lsaskssj
                    End If
                End If
                If oshb.Checked = True Then
                    If shti Mod 2 = 0 Then
                        sourcesheet = sourcewb.Sheets(shti)
                    Else
                        GoTo lsaskssj
                    End If
                End If

                If zdhb1.Checked = True Then

                    If InStr(1, zdhbtextstr, "@" & RTrim(LTrim(Str(shti))) & "@") > 0 Then
                        sourcesheet = sourcewb.Sheets(shti)
                    Else
                        GoTo lsaskssj
                    End If
                End If

                If zdhb2.Checked = True Then
                    If InStr(1, zdhbtextstr, "@" & sourcesheet.Name & "@") > 0 Then
                        sourcesheet = sourcewb.Sheets(shti)
                    Else
                        GoTo lsaskssj
                    End If
                End If
                If allhb.Checked = True Then
                    sourcesheet = sourcewb.Sheets(shti)
                End If
                mergedsheet = mergedwb.Worksheets(1)
                If stophbbz = True Then
                    GoTo hbEND
                End If
                Me.jdlabel.Text = "正在合并文件:" + filelistbox.Items(j)
                shtcolcount = 0
                hbhssheetrowcount = 0
                sheetcol = 0
                ' If a search for any content finds nothing, the sheet is empty and is skipped.
                copyrge = sourcesheet.Cells.Find(What:="*", SearchDirection:=XlSearchDirection.xlNext)
                If IsNothing(copyrge) Then
                    GoTo lsaskssj
                End If
                shtcolcount = sourcesheet.UsedRange.Rows.Count
                ' A reverse search from the start of the used range gives the last row holding
                ' content, replacing the row count set on the line above.
                shtcolcount = sourcesheet.UsedRange.Find(What:="*", SearchDirection:=XlSearchDirection.xlPrevious).Row
                sheetcol = shtcolcount

                If sheetcol < startrow Then
                    GoTo lsaskssj
                End If
                ' Example: last content row 20 with l = 2 gives sheetcol 18. With l = 0 and i =
                ' 15, sheetcol becomes 15 whatever the content.
                If l > 0 Then
                    sheetcol = sheetcol - l
                ElseIf i > 0 Then
                    sheetcol = i
                End If

                If sheetcol <= 0 Or sheetcol < startrow Then
                    GoTo lsaskssj
                End If
                On Error Resume Next
                uacol = Combo1.SelectedIndex + 1
                If begincopybool = True Then
                    strcopybegin = 1
                Else
                    strcopybegin = startrow
                End If

                ' Example: startrow 2 caps sheetcol at 6, so the first sheet gives rows 1 to 6 and
                ' later sheets give rows 2 to 6.
                If zcjcbool = False Then
                    If sheetcol > (shcopycol - 1 + startrow) Then
                        sheetcol = (shcopycol - 1 + startrow)
                    End If
                End If
                ' Copies rows strcopybegin to sheetcol over columns 1 to uacol. Each paste mode
                ' below pastes into a range of exactly that size starting at hdhbsheetrow.
                sourcesheet.Range(sourcesheet.Cells(strcopybegin, 1), sourcesheet.Cells(sheetcol, uacol)).Copy()
                ' The block would end on row hdhbsheetrow + sheetcol - strcopybegin. Jumping to
                ' hbEND here leaves this file's output workbook unsaved.
                If hdhbsheetrow + sheetcol - strcopybegin + 1 >= hbmaxrow Then
                    MsgBox("合并的行数大于了" & Str(hbmaxrow) & "！", MsgBoxStyle.Critical, "Excel合并精灵")
                    fzcjcbj = True
                    GoTo hbEND
                Else
                    ' Full paste, carrying values, formulas and formats.
                    If hbnrradio.Checked = True Then
                        mergedsheet.Paste(mergedsheet.Range(mergedsheet.Cells(hdhbsheetrow, 1), mergedsheet.Cells(hdhbsheetrow + sheetcol - strcopybegin, uacol)))

                    End If


                    ' Values first, then formulas over them.
                    If hbgsradio.Checked = True Then
                        mergedsheet.Range(mergedsheet.Cells(hdhbsheetrow, 1), mergedsheet.Cells(hdhbsheetrow + sheetcol - strcopybegin, uacol)).PasteSpecial(XlPasteType.xlPasteValues)
                        mergedsheet.Range(mergedsheet.Cells(hdhbsheetrow, 1), mergedsheet.Cells(hdhbsheetrow + sheetcol - strcopybegin, uacol)).PasteSpecial(XlPasteType.xlPasteFormulas)
                    End If
                    ' Values first, then the source formats.
                    If hbszradio.Checked = True Then
                        mergedsheet.Range(mergedsheet.Cells(hdhbsheetrow, 1), mergedsheet.Cells(hdhbsheetrow + sheetcol - strcopybegin, uacol)).PasteSpecial(XlPasteType.xlPasteValues)
                        mergedsheet.Range(mergedsheet.Cells(hdhbsheetrow, 1), mergedsheet.Cells(hdhbsheetrow + sheetcol - strcopybegin, uacol)).PasteSpecial(XlPasteType.xlPasteFormats)
                    End If

                    ' Values only, with no formulas or formats.
                    If hbgssradio.Checked = True Then
                        mergedsheet.Range(mergedsheet.Cells(hdhbsheetrow, 1), mergedsheet.Cells(hdhbsheetrow + sheetcol - strcopybegin, uacol)).PasteSpecial(XlPasteType.xlPasteValues)
                    End If

                    ' Everything except borders.
                    If hbbkradio.Checked = True Then
                        mergedsheet.Range(mergedsheet.Cells(hdhbsheetrow, 1), mergedsheet.Cells(hdhbsheetrow + sheetcol - strcopybegin, uacol)).PasteSpecial(XlPasteType.xlPasteAllExceptBorders)
                    End If

                End If
                ' Example: rows 1 to 18 pasted at row 1 make the next free row 19. A second sheet
                ' with rows 2 to 10 lands on 19 to 27, leaving 28.
                hdhbsheetrow = hdhbsheetrow + sheetcol - strcopybegin + 1
                If Err.Number = 0 Then reportsheet.Cells(j + 2, 2) = "成功"

                ' Walks up from the free row while the Combo2 column is blank and the row is above
                ' startrow. Example: rows 26 and 27 blank there, check 28, 27, 26 and stop at 25;
                ' the +1 below gives 26, so the next sheet overwrites the blank tail.
                If Combo2.SelectedIndex >= 0 Then
                    hbsavestr = Convert.ToString(mergedsheet.Cells(hdhbsheetrow, Combo2.SelectedIndex + 1).Value)
                    Do While hbsavestr = "" And hdhbsheetrow > startrow
                        Me.jdlabel.Text = "正在去掉空行:" + Str(hdhbsheetrow)
                        hdhbsheetrow = hdhbsheetrow - 1
                        hbsavestr = Convert.ToString(mergedsheet.Cells(hdhbsheetrow, Combo2.SelectedIndex + 1).Value)
                    Loop

                End If
                If Combo2.SelectedIndex >= 0 Then
                    hdhbsheetrow = hdhbsheetrow + 1
                End If
                ' Column widths are copied once, from the first sheet copied for this file.
                If begincopybool = True Then
                    begincopybool = False
                    For sheetxh = 1 To uacol
                        mergedsheet.Range(mergedsheet.Cells(1, sheetxh), mergedsheet.Cells(1, sheetxh)).ColumnWidth = sourcesheet.Range(sourcesheet.Cells(1, sheetxh), sourcesheet.Cells(1, sheetxh)).ColumnWidth
                    Next
                End If
lsaskssj:
                hbxh = hbxh - 1
            Loop
            ' Builds the output name from the base file name without extension. Example:
            ' "d:\in\a.xls" becomes "合并a" in the output folder, and SaveAs adds Excel's default
            ' format.
            str = Mid(filelistbox.Items(j), InStrRev(filelistbox.Items(j), IO.Path.DirectorySeparatorChar) + 1, Len(filelistbox.Items(j)) - InStrRev(filelistbox.Items(j), IO.Path.DirectorySeparatorChar))
            str = Mid(str, 1, InStrRev(str, ".") - 1)
            wjpath = newmypath & "合并" & str
            mergedwb.SaveAs(wjpath)

            mergedwb.Close()
lsask:
            ' Clears the pending copy before closing the workbook the clipboard range came from.
            sourcewb.Application.CutCopyMode = False

            sourcewb.Close()
        Next

' Reached after the file loop, or by a stop request or row overflow, in which cases the current
' source workbook is still open and is closed here.
hbEND:
        If stophbbz = True Then
            sourcewb.Application.CutCopyMode = False

            sourcewb.Close()
        End If

        If fzcjcbj = True Then
            sourcewb.Application.CutCopyMode = False

            sourcewb.Close()
        End If
        ' From here, failures while saving the report go to hberr instead of being skipped.
        On Error GoTo hberr
        reportsheet.Cells.EntireColumn.AutoFit()



        reportwb.SaveAs(newmypath & "合并结果报告")

        reportwb.Application.DisplayAlerts = True
        reportwb.Close()
        jdlabel.Text = "合并成功完成！"
        ' Excel is quit first, then the shutdown helper in the program folder is started.
        If hbwcshutdown.Checked = True Then
            exapp.Quit()
            Call Shell(System.Windows.Forms.Application.StartupPath & "\autoshutdowncomputer.exe", 1)
            kshbbtgroupenable()
            Exit Sub
        Else
            exapp.Quit()
            kshbbtgroupenable()
            Exit Sub
        End If
' Makes the hidden Excel visible so the report workbook still open can be saved by hand.
hberr:
        MsgBox("文件保存遇到未知错误，请手动保存！", MsgBoxStyle.Information, "Excel合并精灵")
        exapp.Visible = True
        kshbbtgroupenable()
        Exit Sub
' Excel is quit only if it was created before the error.
APPERR:
        MsgBox("本机所装的Excel可能不是完整版的，请联系软件作者获取完整版的Excel！", MsgBoxStyle.Critical, "Excel合并精灵")
        If exapp IsNot Nothing Then exapp.Quit()
        kshbbtgroupenable()
        Exit Sub
DYMSG:
        Dim exerrmsg As String
        exerrmsg = "     当你看到该提示时，可能是以下原因造成的：     " & vbCrLf & vbCrLf
        exerrmsg = exerrmsg & "     1、你选择的Excel 文件可能不是有效的 Excel 文件。    " & vbCrLf & vbCrLf

        exerrmsg = exerrmsg & "     2、你的设置可能问题。     " & vbCrLf & vbCrLf

        exerrmsg = exerrmsg & "     3、合并过程中你是否启动了Excel。     " & vbCrLf & vbCrLf

        exerrmsg = exerrmsg & "     问题解决：     " & vbCrLf & vbCrLf
        exerrmsg = exerrmsg & "     1、请把你合并的文件发给软件作者分析具体原因。     " & vbCrLf & vbCrLf
        exerrmsg = exerrmsg & "     2、你也可以重新设置再试试。     "
        MsgBox(exerrmsg, MsgBoxStyle.Critical, "Excel合并精灵")
        mergedwb.Close()
        exapp.Quit()
        kshbbtgroupenable()

    End Sub

End Class
End Namespace
