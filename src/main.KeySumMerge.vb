' Runs the form's split and key-sum merge actions on Excel workbooks through Office interop. The
' split button checks its inputs and then starts fgtorow on a new thread held in pubthread. The
' stop button only sets the shared stophbbz flag, which the merge loops check between files,
' sheets and rows. gjzflszljhb first sets zcjcbool by comparing a stored registration string with
' jm applied to a hardware string. It then opens each listed workbook, copies the first processed
' sheet whole into a new workbook, and folds every later sheet into it by key, summing a range of
' columns. The result is saved to the chosen folder.
Imports Microsoft.Office.Interop
Imports Microsoft.Win32
Imports System.IO
Imports Microsoft.Office.Interop.Excel
Imports System.Threading
Imports System.Text

Namespace ExcelMerge
Partial Public Class main
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Each failed check re-enables the button and exits, so the worker starts only after every
    ''' check for the chosen mode passes.
    ''' </summary>
    Private Sub ksfgbt_Click(sender As System.Object, e As System.EventArgs) Handles ksfgbt.Click
        If Trim(fgfiletext.Text) = "" Then
            MsgBox("请选择要分割的文件！", MsgBoxStyle.Critical, "Excel合并精灵")
            ksfgbt.Enabled = True
            Exit Sub
        End If
        If Trim(fgsavedir.Text) = "" Then
            MsgBox("请设置分割文件保存位置！", MsgBoxStyle.Critical, "Excel合并精灵")
            ksfgbt.Enabled = True
            Exit Sub
        End If
        If fgfs1.Checked = True Then
            ' Val reads leading digits only, so "abc" gives 0 and is rejected, while "10x" gives
            ' 10 and is accepted.
            If Val(fgrow.Text) < 1 Then
                MsgBox("请设置分割行数！", MsgBoxStyle.Critical, "Excel合并精灵")
                ksfgbt.Enabled = True
                Exit Sub
            End If
        End If
        If fgfs2.Checked = True Then
            If fggjzl.SelectedIndex < 0 Then
                MsgBox("请选择分割关键字列！", MsgBoxStyle.Critical, "Excel合并精灵")
                ksfgbt.Enabled = True
                Exit Sub
            End If
        End If

        ' The thread goes into the shared pubthread, and the button stays disabled while it runs.
        pubthread = New Thread(AddressOf fgtorow)
        pubthread.Start()
        ksfgbt.Enabled = False
    End Sub

    Private Sub tzfgbt_Click(sender As System.Object, e As System.EventArgs) Handles tzfgbt.Click
        ' Nothing is interrupted at once; the flag takes effect at the next point where a loop
        ' checks it.
        stophbbz = True
    End Sub

    Private Sub fgfs2_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles fgfs2.CheckedChanged
        ' Key-column splitting forces fgbtcheck on and locks it; selecting fgfs1 later re-enables
        ' it but leaves it checked.
        If fgfs2.Checked = True Then
            fgbtcheck.Checked = True
            fgbtcheck.Enabled = False
            fgsavefile.Enabled = False
            fgrow.Enabled = False
            fggjzl.Enabled = True
        End If
    End Sub

    Private Sub fgfs1_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles fgfs1.CheckedChanged
        If fgfs1.Checked = True Then
            fgbtcheck.Enabled = True
            fgsavefile.Enabled = True
            fgrow.Enabled = True
            fggjzl.Enabled = False
        End If
    End Sub

    Private Sub fgfs3_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles fgfs3.CheckedChanged
        If fgfs3.Checked = True Then
            fgbtcheck.Enabled = False
            fgsavefile.Enabled = False
            fgrow.Enabled = False
            fggjzl.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Merges every file in filelistbox into one new workbook keyed on column zjh. It stops early
    ''' when stophbbz is set, and any error under ErrHandler2 ends the run with a message.
    ''' </summary>
    Public Sub gjzflszljhb()
        Dim f As String
        Dim xlsap As Excel.Application '这里要创建一个Excel App对象
        Dim Mybook As Excel.Workbook   '然后创建工作簿对象,用于显示当前表
        Dim MysheetN As Excel.Worksheet   '创建一个EXCEL工作表,用于记录循环中的当前工作表
        Dim MysheetTemp As Excel.Worksheet   '创建工作表,用于记录循环中的当前工作表
        Dim MyCell As Range  '创建一个EXCEL单元格,大家可以自己看情况用
        Dim mybookall As Excel.Workbook   '然后创建工作簿对象,用于显示db表

        Dim xNum As Long  'Excel 行数
        Dim excelFileName As String
        Dim keystartrow As Long
        Dim excelRowNum As Long
        Dim i As Long
        Dim k As Integer
        Dim kstrow As Long
        Dim wcrow As Long
        Dim si As Long
        Dim saveFileName As String

        Dim wjzs As Integer
        Dim sheetcount As Integer
        Dim saveFileurl As String
        Dim rsoi As Long
        Dim shij As Long
        Dim zjh As Long
        Dim zlcol As Long
        Dim gxzlcol As Long
        Dim hbgxzlcol As Long
        Dim gjzf As Boolean '是否有关键字段相同
        Dim finds As Long
        Dim yfind As Long
        Dim firstaddr As String '第一个Find对象
        Dim nextaddr As String '被匹配的范围
        Dim startrow As Long
        Dim lastrow As Long
        Dim perfilename As String
        Dim fzjhlist As Boolean
        Dim zcjchardware As String
        Dim hwsnstr As String

        ' Registration is re-evaluated on every run; it starts as unregistered.
        zcjcbool = False

        Dim zchwinifile As String = System.Windows.Forms.Application.StartupPath & "\zchardware.ini"
        zcjchardware = GetINI("zchardware", "hardware", "", zchwinifile)

        ' For any ini value other than 1, 2 or 3, hwsnstr stays Nothing when it reaches jm.
        If zcjchardware = "1" Then
            hwsnstr = gethardwaresn(1)
        ElseIf zcjchardware = "2" Then
            hwsnstr = gethardwaresn(2)
        ElseIf zcjchardware = "3" Then
            hwsnstr = gethardwaresn(3)
        End If

        Dim excelregfiles As String = Environment.SystemDirectory & "\exwb\excelreg.z"
        If System.IO.File.Exists(excelregfiles) = True Then
            Dim regtext As String
            Dim regtext2 As String
            Dim kksord As Integer
            ' Surrounding spaces and all CR/LF characters are removed, so a trailing newline in
            ' the file does not break the comparison.
            regtext = LTrim(RTrim(System.IO.File.ReadAllText(excelregfiles)))
            regtext = Replace(regtext, vbCr, "", , , vbBinaryCompare)
            regtext = Replace(regtext, vbLf, "", , , vbBinaryCompare)

            regtext2 = jm(hwsnstr) '加密
            ' This is a binary, case-sensitive comparison, so only an exact match sets zcjcbool,
            ' which later controls the masking of merged cells.
            kksord = StrComp(regtext2, regtext, vbBinaryCompare)
            If kksord <> 0 Then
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
        ' The selection string from constr is searched later for "@number@" or "@name@" to decide
        ' which sheets are kept.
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
                zdhbtextstr = constr(zdhbtext1.Text) '创建判断条件字串
            Else
                zdhbtextstr = constr(zdhbtext2.Text) '创建判断条件字串
            End If

        End If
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
        excelFileName = LTrim(RTrim(hbfilename.Text))

        ' From here on, a failure in folder handling, the Excel launch or a workbook open jumps to
        ' ErrHandler2.
        On Error GoTo ErrHandler2
        ' Only the default folder has an earlier output with a fixed name deleted; other folders
        ' are just created, and CreateDirectory does nothing if the folder already exists.
        If LTrim(RTrim(hbsavedir.Text)) = "c:\exceldata" Then
            If System.IO.Directory.Exists("c:\exceldata") = False Then
                System.IO.Directory.CreateDirectory("c:\exceldata")
            Else '文件存在
                If System.IO.File.Exists("c:\exceldata\合并后的excel文件.xls") Then
                    System.IO.File.Delete("c:\exceldata\合并后的excel文件.xls")
                End If
            End If
        Else
            System.IO.Directory.CreateDirectory(hbsavedir.Text)
        End If

        MsgBox("合并过程中请不要启动Excel程序！", MsgBoxStyle.Information, "Excel合并精灵")
        xlsap = New Excel.Application()

        Dim savedirstr As String
        ' Makes sure the folder ends with a backslash, so "d:\out" becomes "d:\out\".
        If Mid(hbsavedir.Text, Len(hbsavedir.Text), 1) = "\" Then
            savedirstr = hbsavedir.Text
        Else
            savedirstr = hbsavedir.Text & "\"
        End If

        If System.IO.Directory.Exists(savedirstr) = False Then
            ' The length test keeps a bare root such as "c:\" from being passed to
            ' CreateDirectory.
            If Len(savedirstr) > 3 Then
                System.IO.Directory.CreateDirectory(savedirstr)
            End If

        End If

        saveFileName = savedirstr & LTrim(RTrim(hbfilename.Text))
        ' MysheetN, the first sheet of this new workbook, collects every merged row.
        Mybook = xlsap.Workbooks.Add()
        MysheetN = Mybook.Sheets(1) '设置工作表

        xlsap.DisplayAlerts = False
        xlsap.AskToUpdateLinks = False
        fzjhlist = False 'excel文件本文件是否有相同字段

        excelRowNum = 0
        si = 1
        shij = 0

        If zcjcbool = False Then
            MsgBox("软件未注册部分数据将以***显示，要想完整合并数据请注册正式版。", MsgBoxStyle.Information, "Excel合并精灵")
        End If

        sheetcount = 1
        ' The first data row for key matching. Non-numeric text fails the conversion and goes to
        ' ErrHandler2.
        keystartrow = LTrim(RTrim(hbstartrow.Text))
        ' The combo indexes are zero-based, so adding 1 gives Excel column numbers. Columns zlcol
        ' through gxzlcol are the ones summed; if zlcol is greater than gxzlcol, no column is
        ' updated.
        zjh = Combo1.SelectedIndex + 1  '获取主字段列的索引号 
        zlcol = Combo3.SelectedIndex + 1 '获取关键字列的索引号
        gxzlcol = Combo4.SelectedIndex + 1 '获取更新字段列的索引号
        For k = 0 To filelistbox.Items.Count - 1 '合并的excel文件多个
            If stophbbz = True Then
                Exit For
            End If

            ' Takes the text after the last backslash; for "d:\a\b.xls" InStrRev gives 5, so Mid
            ' starts at 6 with length 10-5=5 and yields "b.xls".
            perfilename = Mid(filelistbox.Items(k), InStrRev(filelistbox.Items(k), "\", -1, vbBinaryCompare) + 1, Len(filelistbox.Items(k)) - InStrRev(filelistbox.Items(k), "\", -1, vbBinaryCompare))

            excelFileName = filelistbox.Items(k)

            filelistbox.SelectedIndex = k
            If yespassradio.Checked = False Then 'excel文件无密码
                mybookall = xlsap.Workbooks.Open(excelFileName)
            Else 'excel文件有密码
                ' With a password, the workbook is opened read-only (third argument) and the
                ' password is passed as the fifth argument.
                mybookall = xlsap.Workbooks.Open(excelFileName, , 1, , passwordtext.Text)
            End If

            xlsap.Visible = False

            sheetcount = 0

            wjzs = mybookall.Sheets.Count

            i = 0
            gjzf = True
            If stophbbz = True Then
                Exit For
            End If

            wjzs = wjzs - i
            ' wjzs stays positive, so the loop ends only at the sheetcount bound or through Exit
            ' Do/Exit For. sheetcount goes up first, so each Continue Do moves to the next sheet.
            Do While wjzs > 0

                sheetcount = sheetcount + 1

                If sheetcount > mybookall.Sheets.Count Then
                    Exit Do
                End If
                MysheetTemp = mybookall.Sheets(sheetcount) ' '设置工作表
                MysheetTemp.AutoFilterMode = False


                ' The filters are independent checks. For example, with jshb on, sheets 1, 3 and 5
                ' go on while 2 and 4 are skipped.
                If jshb.Checked = True Then
                    If sheetcount Mod 2 <> 0 Then
                        MysheetTemp = mybookall.Sheets(sheetcount) ' '设置工作表
                    Else
                        Continue Do
                    End If
                End If
                If oshb.Checked = True Then
                    If sheetcount Mod 2 = 0 Then
                        MysheetTemp = mybookall.Sheets(sheetcount) ' '设置工作表
                    Else
                        Continue Do
                    End If
                End If
                If zdhb1.Checked = True Then

                    ' Str(3) gives " 3", which is trimmed to "3", so the string searched for is
                    ' "@3@".
                    If InStr(1, zdhbtextstr, "@" & RTrim(LTrim(Str(sheetcount))) & "@") > 0 Then
                        MysheetTemp = mybookall.Sheets(sheetcount) ' '设置工作表
                    Else
                        Continue Do
                    End If
                End If
                If zdhb2.Checked = True Then
                    If InStr(1, zdhbtextstr, "@" & MysheetTemp.Name & "@") > 0 Then
                        MysheetTemp = mybookall.Sheets(sheetcount) ' '设置工作表
                    Else
                        Continue Do
                    End If
                End If
                If allhb.Checked = True Then
                    MysheetTemp = mybookall.Sheets(sheetcount) ' '设置工作表
                End If

                If stophbbz = True Then
                    Exit For
                End If


                jdlabel.Text = "正在合并文件:" + filelistbox.Items(k)

                startrow = 0
                yfind = 0
                lastrow = 0


                ' A sheet where a search for "*" finds nothing is empty and is skipped.
                MyCell = MysheetTemp.Cells.Find(What:="*", After:=Type.Missing, LookAt:=Type.Missing, LookIn:=Type.Missing, SearchOrder:=Type.Missing, SearchDirection:=XlSearchDirection.xlNext, MatchCase:=Type.Missing, MatchByte:=Type.Missing, SearchFormat:=Type.Missing)
                If IsNothing(MyCell) Then
                    Continue Do
                End If
                xNum = MysheetTemp.UsedRange.Rows.Count '行数                
                ' The end row and column come from a backward search for any content, so the block
                ' copied below always starts at A1 whatever range UsedRange covers.
                xNum = MysheetTemp.UsedRange.Find("*", Type.Missing, Type.Missing, Type.Missing, Type.Missing, XlSearchDirection.xlPrevious, Type.Missing, Type.Missing, Type.Missing).Row '行数
                rsoi = MysheetTemp.UsedRange.Find("*", Type.Missing, Type.Missing, Type.Missing, Type.Missing, XlSearchDirection.xlPrevious, Type.Missing, Type.Missing, Type.Missing).Column '列数

                lastrow = xNum

                ' Pasting values and number formats over the block itself replaces its formulas
                ' with their results, so the whole-sheet copy into MysheetN carries values, not
                ' formulas.
                MysheetTemp.Range(MysheetTemp.Cells(1, 1), MysheetTemp.Cells(xNum, rsoi)).Copy()
                MysheetTemp.Range(MysheetTemp.Cells(1, 1), MysheetTemp.Cells(xNum, rsoi)).PasteSpecial(Excel.XlPasteType.xlPasteValuesAndNumberFormats, Excel.XlPasteSpecialOperation.xlPasteSpecialOperationNone)

                If lastrow <= 0 Then
                    Exit Do
                End If

                ' From here until the save, errors no longer jump to ErrHandler2; under Resume Next
                ' each failing statement is skipped and the merge carries on.
                On Error Resume Next
                ' shij counts processed sheets across all files. The first processed sheet of file
                ' 0, including its header rows, becomes the base that later keys are matched
                ' against.
                shij = shij + 1
                If k = 0 And shij = 1 Then

                    MysheetTemp.Range(MysheetTemp.Cells(1, 1), MysheetTemp.Cells(lastrow, rsoi)).Copy()
                    MysheetN.Paste(MysheetN.Range(MysheetN.Cells(1, 1), MysheetN.Cells(lastrow, rsoi)))

                Else

                    ' Rows are read from keystartrow down to the first row whose key cell is
                    ' blank, which ends this sheet.
                    excelRowNum = keystartrow

                    Do While LTrim(RTrim(System.Convert.ToString(MysheetTemp.Cells(excelRowNum, zjh).value))) <> ""

                        jdlabel.Text = "正在合并当前文件的第" + Str(excelRowNum) + "行数据"

                        wcrow = 0

                        ' Exit For leaves the whole file loop and leaves this workbook open; it is
                        ' closed after the loop.
                        If stophbbz = True Then
                            Exit For
                        End If

                        On Error Resume Next

                        Dim splistzhu As String
                        splistzhu = LTrim(RTrim(System.Convert.ToString(MysheetTemp.Cells(excelRowNum, zjh).value)))

                        ' finds is the last used row of the output, and new keys are appended just
                        ' below it.
                        finds = MysheetN.UsedRange.Find("*", Type.Missing, Type.Missing, Type.Missing, Type.Missing, XlSearchDirection.xlPrevious, Type.Missing, Type.Missing, Type.Missing).Row '行数

                        ' If no whole-cell match exists, Find returns Nothing and reading .Row
                        ' fails. Under Resume Next that statement is skipped, so wcrow keeps the 0
                        ' set above and the key is appended.
                        wcrow = MysheetN.Range(MysheetN.Cells(keystartrow, zjh), MysheetN.Cells(finds, zjh)).Find(splistzhu, , , XlLookAt.xlWhole, , XlSearchDirection.xlPrevious).Row

                        If wcrow <> 0 Then
                            si = wcrow
                            For wi = zlcol To gxzlcol
                                ' When both cells are numeric, the sum is written back in Str
                                ' form; for example, 12 and 3.5 give " 15.5".
                                If IsNumeric(System.Convert.ToString(MysheetN.Cells(si, wi).value)) = True And IsNumeric(LTrim(RTrim(System.Convert.ToString(MysheetTemp.Cells(excelRowNum, wi).value)))) = True Then
                                    MysheetN.Cells(si, wi) = Str(CDbl(LTrim(RTrim(System.Convert.ToString(MysheetN.Cells(si, wi).value)))) + CDbl(LTrim(RTrim(System.Convert.ToString(MysheetTemp.Cells(excelRowNum, wi).value)))))
                                End If
                                '关键字是空的，合并文件对应行是数字，那么就把合并文件数字复制
                                If LTrim(RTrim(System.Convert.ToString(MysheetN.Cells(si, wi).value))) = "" And IsNumeric(LTrim(RTrim(System.Convert.ToString(MysheetTemp.Cells(excelRowNum, wi).value)))) Then
                                    MysheetN.Cells(si, wi) = CDbl(LTrim(RTrim(System.Convert.ToString(MysheetTemp.Cells(excelRowNum, wi).value))))
                                End If

                                ' When unregistered, Int(100*Rnd()) gives 0 to 99. Twelve of those
                                ' values (0, 9, ... 99) are multiples of 9, so about 12% of the
                                ' updated cells become "***".
                                If zcjcbool = False Then
                                    Randomize()
                                    Dim rndint = CInt(Int((100 * Rnd())))
                                    If (Int(rndint / 9) = (rndint / 9)) Then
                                        MysheetN.Cells(si, wi) = "***"
                                    End If
                                End If


                            Next

                        Else


                            ' The new key goes into the first free row; source columns that are
                            ' not numeric are left blank there.
                            MysheetN.Cells(finds + 1, zjh) = splistzhu
                            si = finds + 1

                            For wi = zlcol To gxzlcol

                                '关键字是空的，合并文件对应行是数字，那么就把合并文件数字复制
                                If IsNumeric(LTrim(RTrim(System.Convert.ToString(MysheetTemp.Cells(excelRowNum, wi).value)))) = True Then
                                    MysheetN.Cells(si, wi) = Str(CDbl(LTrim(RTrim(System.Convert.ToString(MysheetTemp.Cells(excelRowNum, wi).value)))))
                                End If


                                If zcjcbool = False Then
                                    Randomize()
                                    Dim rndint = CInt(Int((100 * Rnd())))
                                    If (Int(rndint / 9) = (rndint / 9)) Then
                                        MysheetN.Cells(si, wi) = "***"
                                    End If
                                End If

                            Next


                        End If

                        excelRowNum = excelRowNum + 1
                    Loop
                End If
            Loop


            ' Each source workbook is closed once all of its sheets have been processed.
            mybookall.Close()

        Next

        On Error Resume Next
        ' After a stop, the workbook left open by Exit For is closed here and copy mode is
        ' cleared; Resume Next ignores failures such as a workbook that is already closed.
        If stophbbz = True Then
            mybookall.Application.CutCopyMode = False
            mybookall.Close()
        End If


        On Error GoTo ErrHandler2
        ' Saving goes back under ErrHandler2, so a failed save shows the handler's message and
        ' quits Excel.
        MysheetN.SaveAs(saveFileName)

        '合并文件成功单选
        If hbwcopen.Checked = True Then
            ' If more than two workbooks are open, the run is reported as aborted and Excel quits;
            ' otherwise Excel is made visible with alerts back on, and the result is left open for
            ' the user.
            If xlsap.Workbooks.Count > 2 Then

                MsgBox("文件合并保存遇到未知错误，导致合并意外终止！", MsgBoxStyle.Critical, "Excel合并精灵")
                jdlabel.Text = "合并意外中止！"
                xlsap.Quit()
                kshbbtgroupenable()
                Return
            Else
                Mybook.Application.DisplayAlerts = True
                xlsap.Visible = True
                jdlabel.Text = "合并成功完成！"

                kshbbtgroupenable()
                Return
            End If
        Else
            jdlabel.Text = "合并成功完成！"
        End If

        ' With the shutdown option on, the workbook and Excel are closed before the shutdown
        ' program next to the executable is started.
        If hbwcshutdown.Checked = True Then
            Mybook.Close()
            xlsap.Quit()
            Shell(System.Windows.Forms.Application.StartupPath & "\autoshutdowncomputer.exe", vbNormalFocus, False)
            kshbbtgroupenable()
            Return
        Else
            Mybook.Close()
            xlsap.Quit()
            kshbbtgroupenable()
            Return
        End If

' The same message appears whatever the error was; Excel is quit only if it was created, and the
' buttons are re-enabled through kshbbtgroupenable.
ErrHandler2:
        MsgBox("本机所装的Excel可能不是完整版的，请联系软件作者获取完整版的Excel！", MsgBoxStyle.Critical, "Excel合并精灵")
        If xlsap IsNot Nothing Then xlsap.Quit()
        kshbbtgroupenable()
        Exit Sub

    End Sub
End Class

End Namespace
