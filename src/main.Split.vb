' Splits the workbook named in fgfiletext into separate files through Excel automation, in one of
' three ways: fixed-size row chunks (fgfs1), one file per distinct value of a chosen key column
' (fgfs2), or one file per worksheet (fgfs3). Before splitting, fgtorow compares a stored value
' with jm of a hardware code to set zcjcbool, and when that is False it caps row counts and sheet
' counts. The loops poll stophbbz, which stophb_Click sets, and they jump to the shared cleanup
' label. The rest of the file handles file picking for the merge list and the button hover images.
Imports System.IO
Imports System.Reflection
Imports Excel = Microsoft.Office.Interop.Excel
Namespace ExcelMerge
Partial Public Class main
    Inherits System.Windows.Forms.Form

    Public Sub fgtorow()
        ' Both an empty label and its prompt text count as "no folder chosen", but the files are
        ' later written to fgsavedir.Text.
        If selfolder.Text = "" Then
            MsgBox("请选择分割后的文件保存位置！", MsgBoxStyle.Critical, "Excel合并精灵")
            Return
        Else
            If selfolder.Text = "选择保存文件夹" Then
                MsgBox("请选择分割后的文件保存位置！", MsgBoxStyle.Critical, "Excel合并精灵")
                Return
            End If
        End If
        zcjcbool = False
        Dim inipath2 As String = Application.StartupPath & "\zchardware.ini"
        Dim hardwarexz As String = GetINI("zchardware", "hardware", "", inipath2)
        Dim harddiskcode As String = ""
        ' Only the values "1", "2" and "3" pick a gethardwaresn argument; any other setting leaves
        ' harddiskcode empty before it is passed to jm.
        If hardwarexz = "1" Then
            harddiskcode = gethardwaresn(1)
        ElseIf hardwarexz = "2" Then
            harddiskcode = gethardwaresn(2)
        End If
        If hardwarexz = "3" Then
            harddiskcode = gethardwaresn(3)
        End If
        Dim zcmbpath As String = System.Environment.SystemDirectory + "\exwb\excelreg.z"
        Dim ifzc As Boolean = False
        If File.Exists(zcmbpath) Then
            ' The stored value is trimmed and stripped of CR/LF so a trailing newline in the file
            ' does not break the binary StrComp match, where 0 means equal.
            Dim strFileName As String = LTrim(RTrim(File.ReadAllText(zcmbpath)))
            strFileName = Replace(strFileName, vbCr, "")
            strFileName = Replace(strFileName, vbLf, "")
            Dim comer As Integer = StrComp(jm(harddiskcode), strFileName)
            If comer = 0 Then
                zcts.Text = "(已注册)"
                zcjcbool = True
            Else
                zcts.Text = "(未注册)"
                zcjcbool = False
            End If
        Else
            zcts.Text = "(未注册)"
            zcjcbool = False
        End If
        If Directory.Exists(LTrim(RTrim(fgsavedir.Text))) = False Then
            Directory.CreateDirectory(LTrim(RTrim(fgsavedir.Text)))
        End If
        ' Reset the stop flag so a stop request from an earlier run does not end this one at once.
        stophbbz = False
        MsgBox("分割过程中请不要启动Excel程序！", MsgBoxStyle.Information, "Excel合并精灵")
        ' Until the next On Error, any failure while starting Excel goes to jjj, which does not
        ' call Quit.
        On Error GoTo jjj
        Dim xlapp As New Excel.Application
        Dim currentfile As String = LTrim(RTrim(fgfiletext.Text))
        ' Three scratch workbooks share one Excel instance: xlbook receives each output file,
        ' xlsave stages filtered rows, and xlsavexs holds the list of distinct keys. DisplayAlerts
        ' is an Application setting, so each of these assignments sets the same flag.
        Dim xlbook As Excel.Workbook = xlapp.Workbooks.Add
        Dim xlsheet As Excel.Worksheet = xlbook.Worksheets(1)
        xlbook.Application.DisplayAlerts = False
        Dim xlsave As Excel.Workbook = xlapp.Workbooks.Add
        Dim xlsheetsave As Excel.Worksheet = xlsave.Worksheets(1)
        xlsave.Application.DisplayAlerts = False
        Dim xlsavexs As Excel.Workbook = xlapp.Workbooks.Add
        Dim xlsheetsavexs As Excel.Worksheet = xlsavexs.Worksheets(1)
        xlsavexs.Application.DisplayAlerts = False
        Dim num, num2 As Int64
        Dim savexiangming, filenameto, sheetname As String
        '以上是判断注册状态的及申明一些变量和对象
        Dim xlbook2 As Excel.Workbook
        Dim xlsheet2 As Excel.Worksheet
        ' From here on, errors go to its1, which quits Excel before reporting.
        On Error GoTo its1
        jdlabel3.Text = "正在打开 " & currentfile & " 文件"
        xlbook2 = xlapp.Workbooks.Open(currentfile)
        xlsheet2 = xlbook2.Worksheets(1)

        Dim y, y2 As Int64
        ' When the header box is checked, data starts at row 2 for both the chunk cursor y and the
        ' key cursor y2.
        If fgbtcheck.Checked = True Then
            y = 2
            y2 = 2
        Else
            y = 1
            y2 = 1
        End If

        Dim iknum As Int64 = Val(fgrow.Text)
        If zcjcbool = False And (fgfs1.Checked = True Or fgfs2.Checked = True) Then
            MsgBox("软件未注册前只能按8行数据进行分割！", MsgBoxStyle.Critical, "Excel合并精灵")
            If iknum > 8 Then
                iknum = 8
            End If
        ElseIf zcjcbool = False And fgfs3.Checked = True Then
            MsgBox("软件未注册前只能分割出3个工作表！", MsgBoxStyle.Critical, "Excel合并精灵")
        End If

        num = 0
        ' Find("*") searching backward (xlPrevious) wraps to the last non-empty cell,
        ' so num2 is the last data row. On an empty sheet Find returns Nothing, and reading .Row
        ' raises an error that goes to its1.
        num2 = xlsheet2.UsedRange.Find("*", System.Reflection.Missing.Value, System.Reflection.Missing.Value, System.Reflection.Missing.Value, System.Reflection.Missing.Value, Excel.XlSearchDirection.xlPrevious, System.Reflection.Missing.Value, System.Reflection.Missing.Value, System.Reflection.Missing.Value).Row()
        Dim kk, kk2 As Int64
        ' kk is the last column of the used range, so a last row with blank cells on its right
        ' does not narrow it. It is used as the data width for every copy below.
        kk = xlsheet2.UsedRange.Column + xlsheet2.UsedRange.Columns.Count - 1
        ' Guarantees a trailing backslash, so "C:\out" and "C:\out\" both give "C:\out\".
        If Mid(fgsavedir.Text, Len(fgsavedir.Text), 1) = "\" Then
            filenameto = fgsavedir.Text
        Else
            filenameto = fgsavedir.Text & "\"
        End If
        If fgfs2.Checked = True Then
            Dim gjz As String = ""
            jdlabel3.Text = "正在对关键字进行唯一性筛选"
            ' AdvancedFilter with Unique:=True copies the key column, rows 1..num2, to column
            ' kk+2. This leaves one blank column, so the copy does not join the data region. Row 1
            ' is taken as the header, so the distinct keys start at row 2.
            xlsheet2.Range(xlsheet2.Cells(1, fggjzl.SelectedIndex + 1), xlsheet2.Cells(num2, fggjzl.SelectedIndex + 1)).AdvancedFilter(Excel.XlFilterAction.xlFilterCopy, , xlsheet2.Range(xlsheet2.Cells(1, kk + 2), xlsheet2.Cells(1, kk + 2)), True)
            jdlabel3.Text = "正在对唯一性关键字进行临时存储"
            ' Worksheet.Paste with no destination pastes at that sheet's selection, which is A1 on
            ' the new workbook.
            xlsheet2.Range(xlsheet2.Cells(1, kk + 2), xlsheet2.Cells(num2, kk + 2)).Copy()
            xlsheetsavexs.Paste()
            ' Closing with alerts off discards the helper column, and reopening gives a clean
            ' sheet for AutoFilter.
            xlbook2.Close()

            jdlabel3.Text = "再次打开 " & currentfile & " 文件"
            xlbook2 = xlapp.Workbooks.Open(currentfile)
            xlsheet2 = xlbook2.Worksheets(1)

            kk2 = xlsheetsavexs.UsedRange.Find("*", System.Reflection.Missing.Value, System.Reflection.Missing.Value, System.Reflection.Missing.Value, System.Reflection.Missing.Value, Excel.XlSearchDirection.xlPrevious, System.Reflection.Missing.Value, System.Reflection.Missing.Value, System.Reflection.Missing.Value).Row()

            Do While (y2 <= kk2)
                If stophbbz = True Then
                    GoTo outhere
                End If
                savexiangming = xlsheetsavexs.Cells(y2, 1).value
                jdlabel3.Text = "正在生成 " & savexiangming & " 的分割文件"

                ' gjz holds the last key processed, so a repeat of the same value in consecutive
                ' list rows is skipped.
                If gjz <> savexiangming Then
                    gjz = savexiangming
                    ' Filters the data on column SelectedIndex+1 equal to the key. The visible
                    ' cells copied next include the header row plus the matching rows.
                    xlsheet2.Range(xlsheet2.Cells(1, 1), xlsheet2.Cells(num2, kk)).AutoFilter(fggjzl.SelectedIndex + 1, savexiangming)
                    xlsheet2.Range(xlsheet2.Cells(1, 1), xlsheet2.Cells(num2, kk)).SpecialCells(Excel.XlCellType.xlCellTypeVisible).Copy()
                    xlsheetsave.Paste()
                    Dim hangshusave, liehaoshusave As Int64
                    hangshusave = xlsheetsave.UsedRange.Find("*", System.Reflection.Missing.Value, System.Reflection.Missing.Value, System.Reflection.Missing.Value, System.Reflection.Missing.Value, Excel.XlSearchDirection.xlPrevious, System.Reflection.Missing.Value, System.Reflection.Missing.Value, System.Reflection.Missing.Value).Row()
                    liehaoshusave = xlsheetsave.UsedRange.Column + xlsheetsave.UsedRange.Columns.Count - 1
                    ' A cap of 9 rows means the header plus 8 data rows when zcjcbool is False.
                    If zcjcbool = False And hangshusave > 9 Then
                        hangshusave = 9
                    End If

                    xlsheetsave.Range(xlsheetsave.Cells(1, 1), xlsheetsave.Cells(hangshusave, liehaoshusave)).Copy()
                    xlsheet.Range(xlsheet.Cells(1, 1), xlsheet.Cells(hangshusave, liehaoshusave)).PasteSpecial(PasteType:=Excel.XlPasteType.xlPasteAll, Operation:=Excel.XlPasteSpecialOperation.xlPasteSpecialOperationNone)
                    xlsheet.Range(xlsheet.Cells(1, 1), xlsheet.Cells(hangshusave, liehaoshusave)).Columns.AutoFit()

                    ' Strips characters that are invalid in Windows file names, and also brackets
                    ' and dots. Example: "A/B.1" becomes "AB1", saved as "AB1_分割" in the target
                    ' folder.
                    Dim jihepath As String = savexiangming
                    jihepath = Replace(jihepath, "\", "")
                    jihepath = Replace(jihepath, "/", "")
                    jihepath = Replace(jihepath, ":", "")
                    jihepath = Replace(jihepath, "*", "")
                    jihepath = Replace(jihepath, "?", "")
                    jihepath = Replace(jihepath, """", "")
                    jihepath = Replace(jihepath, ">", "")
                    jihepath = Replace(jihepath, "<", "")
                    jihepath = Replace(jihepath, "|", "")
                    jihepath = Replace(jihepath, "[", "")
                    jihepath = Replace(jihepath, "]", "")
                    jihepath = Replace(jihepath, ".", "")
                    xlsheet.SaveAs(filenameto & jihepath & "_分割")
                    ' Fresh output and staging workbooks for each key keep rows from a larger
                    ' earlier key out of the next file.
                    xlbook.Close()
                    xlbook = xlapp.Workbooks.Add
                    xlsheet = xlbook.Worksheets(1)
                    xlbook.Application.DisplayAlerts = False
                    xlsave.Close()
                    xlsave = xlapp.Workbooks.Add
                    xlsheetsave = xlsave.Worksheets(1)
                    xlsave.Application.DisplayAlerts = False
                End If
                y2 = y2 + 1
                savexiangming = xlsheetsavexs.Cells(y2, 1).value
            Loop
            xlsavexs.Close()
        End If
        If fgfs1.Checked = True Then
            Do While (y <= num2)
                If stophbbz = True Then
                    GoTo outhere
                End If
                ' Example: header on, iknum 8, num2 20. The chunks are rows 2–9, 10–17 and 18–25,
                ' saved as the prefix plus 1, 2 and 3; rows past num2 copy as blanks.
                num = num + 1
                jdlabel3.Text = "正在生成第" & Str(num) & "个分割文件"
                currentfile = filenameto & LTrim(RTrim(fgsavefile.Text)) & LTrim(RTrim(Str(num)))
                xlbook = xlapp.Workbooks.Add
                xlsheet = xlbook.Worksheets(1)
                xlbook.Application.DisplayAlerts = False
                ' The header row is pasted into row 1 of every chunk, so data is pasted from row
                ' 2.
                If fgbtcheck.Checked = True Then
                    xlsheet2.Range(xlsheet2.Cells(1, 1), xlsheet2.Cells(1, kk)).Copy()
                    xlsheet.Range(xlsheet.Cells(1, 1), xlsheet.Cells(1, kk)).PasteSpecial(PasteType:=Excel.XlPasteType.xlPasteAll, Operation:=Excel.XlPasteSpecialOperation.xlPasteSpecialOperationNone)
                    xlsheet.Range(xlsheet.Cells(1, 1), xlsheet.Cells(1, kk)).Columns.AutoFit()
                End If
                xlsheet2.Range(xlsheet2.Cells(y, 1), xlsheet2.Cells(y + iknum - 1, kk)).Copy()
                If fgbtcheck.Checked = True Then
                    xlsheet.Range(xlsheet.Cells(2, 1), xlsheet.Cells(2 + iknum - 1, kk)).PasteSpecial(PasteType:=Excel.XlPasteType.xlPasteAll, Operation:=Excel.XlPasteSpecialOperation.xlPasteSpecialOperationNone)
                    xlsheet.Range(xlsheet.Cells(2, 1), xlsheet.Cells(2 + iknum - 1, kk)).Columns.AutoFit()
                Else
                    xlsheet.Range(xlsheet.Cells(1, 1), xlsheet.Cells(1 + iknum - 1, kk)).PasteSpecial(PasteType:=Excel.XlPasteType.xlPasteAll, Operation:=Excel.XlPasteSpecialOperation.xlPasteSpecialOperationNone)
                    xlsheet.Range(xlsheet.Cells(1, 1), xlsheet.Cells(1 + iknum - 1, kk)).Columns.AutoFit()
                End If
                y = y + iknum
                xlsheet.SaveAs(currentfile)
                xlbook.Close()
            Loop
        End If
        If fgfs3.Checked = True Then
            ' num is reused here as the number of sheets to export.
            num = xlbook2.Sheets.Count()
            If zcjcbool = False And num > 3 Then
                num = 3
            End If
            xlbook2.Close()
            Dim h5 As Integer
            For h5 = 1 To num
                ' The source is reopened for each sheet because the deletes below change it.
                ' SaveAs under a new name leaves the original file on disk untouched.
                xlbook2 = xlapp.Workbooks.Open(currentfile)
                xlsheet2 = xlbook2.Worksheets(h5)
                sheetname = xlsheet2.Name
                Dim sheetnamestr As String = sheetname
                sheetnamestr = Replace(sheetnamestr, "\", "")
                sheetnamestr = Replace(sheetnamestr, "/", "")
                sheetnamestr = Replace(sheetnamestr, ":", "")
                sheetnamestr = Replace(sheetnamestr, "*", "")
                sheetnamestr = Replace(sheetnamestr, "?", "")
                sheetnamestr = Replace(sheetnamestr, """", "")
                sheetnamestr = Replace(sheetnamestr, ">", "")
                sheetnamestr = Replace(sheetnamestr, "<", "")
                sheetnamestr = Replace(sheetnamestr, "|", "")
                sheetnamestr = Replace(sheetnamestr, "[", "")
                sheetnamestr = Replace(sheetnamestr, "]", "")
                sheetnamestr = Replace(sheetnamestr, ".", "")
                Dim sheetfilename As String = filenameto & sheetnamestr & "_分割"
                ' Deletes every sheet whose name differs from the current one, leaving a
                ' single-sheet workbook.
                For Each sheet As Object In xlbook2.Sheets
                    If sheet.name <> sheetname Then
                        xlapp.DisplayAlerts = False
                        sheet.Delete
                    End If
                Next
                xlbook2.SaveAs(sheetfilename)
                jdlabel3.Text = "正在保存第" & Str(h5) & "个工作表！"
                xlbook2.Close()
            Next
        End If
' Reached on normal completion and when a stop is requested.
outhere:
        jdlabel3.Text = "拆分完成！"
        ' In sheet mode, each reopened workbook was already closed inside the loop.
        If fgfs3.Checked = False Then
            xlbook2.Close()
        End If
        xlapp.Quit()
        ' When checked, starts autoshutdowncomputer.exe from the program folder after the split.
        If fgwcdz.Checked = True Then
            ksfgbt.Enabled = True
            Call Shell(Application.StartupPath & "\autoshutdowncomputer.exe", AppWinStyle.NormalFocus)
        Else
            ksfgbt.Enabled = True
        End If
        Exit Sub
jjj:
        ksfgbt.Enabled = True
        MsgBox("本机所装的Excel可能不是完整版的，请联系软件作者获取完整版的Excel！", MsgBoxStyle.Critical, "Excel合并精灵")
        Exit Sub
' Reached for any later failure, including Find returning Nothing on an empty sheet.
its1:
        ksfgbt.Enabled = True
        xlapp.Quit()
        MsgBox("按关键字分割，必须为规范的表格，不能有合并的单元格！", MsgBoxStyle.Critical, "Excel合并精灵")
    End Sub
    ''' <summary>
    ''' Disables the file, folder and start controls while a merge runs; kshbbtgroupenable turns the
    ''' same three back on.
    ''' </summary>
    Public Sub kshbbtgroupunenable()
        selfilelb.Enabled = False
        selfolder.Enabled = False
        starthb.Enabled = False
    End Sub
    Public Sub kshbbtgroupenable()
        selfilelb.Enabled = True
        selfolder.Enabled = True
        starthb.Enabled = True
    End Sub
    ''''''''''''停止合并'''''
    Private Sub stophb_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        stophbbz = True
    End Sub
    Private Sub selfilelb_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles selfilelb.Click
        OpenFileDialog1.Multiselect = True
        ' The start folder comes from sz.ini, and RestoreDirectory puts the process's current
        ' folder back after the dialog closes.
        OpenFileDialog1.InitialDirectory = GetINI("hbsz", "hbfilepath", "", Application.StartupPath & "\sz.ini")
        OpenFileDialog1.RestoreDirectory = True
        OpenFileDialog1.FileName = ""
        OpenFileDialog1.Filter = "Excel文件(*.xls*)|*.xls*|Excel文件(*.csv)|*.csv|Excel文件(*.xml)|*.xml|所有文件(*.*)|*.*"
        If OpenFileDialog1.ShowDialog() <> Windows.Forms.DialogResult.Cancel Then
            ' Cuts the first selected path at its last separator, so "C:\data\a.xls" gives
            ' "C:\data", which becomes the next start folder.
            Dim fgfilefirstpath As String = Mid(OpenFileDialog1.FileNames(0), 1, InStrRev(OpenFileDialog1.FileNames(0), IO.Path.DirectorySeparatorChar) - 1)
            WriteINI("hbsz", "hbfilepath", fgfilefirstpath, Application.StartupPath & "\sz.ini")
            ' The same names go into both lists. The message shows the total in filelistbox, not
            ' just this batch.
            filelistbox.Items.AddRange(OpenFileDialog1.FileNames)
            filelist2.Items.AddRange(OpenFileDialog1.FileNames)
            MsgBox("本次加入到合并列表文件共：" & Str(filelistbox.Items.Count) & " 个文件,请注意检查！", MsgBoxStyle.Information, "Excel合并精灵")
        End If
    End Sub
    Private Sub selfilelb_MouseMove(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles selfilelb.MouseMove
        selfilelb.Image = My.Resources.选择文件2
    End Sub
    ''' <summary>
    ''' Moving over the panel restores the normal image of every button, undoing hover images such
    ''' as the one set by selfilelb_MouseMove.
    ''' </summary>
    Private Sub Panel1_MouseMove(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Panel1.MouseMove
        selfilelb.Image = My.Resources.选择文件1
        selfolder.Image = My.Resources.选择文件夹
        starthb.Image = My.Resources.开始合并1
        stophb.Image = My.Resources.停止合并1
        moveup.Image = My.Resources.上移1
        delitem.Image = My.Resources.删除1
        movedown.Image = My.Resources.下移1
        delall.Image = My.Resources.删除全部1
    End Sub
    Private Sub Panel1_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Panel1.Paint

    End Sub

End Class
End Namespace
