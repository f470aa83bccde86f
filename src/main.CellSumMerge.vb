' Sums a fixed block of cells across Excel workbooks through Office interop, driven by form
' controls that supply the file list, sheet filter, row and column bounds and output path. The one
' routine first sets the form-level registration flag zcjcbool, then checks the inputs, starts a
' hidden Excel instance and walks the files in list order. The first sheet that passes the filter
' becomes the base; each later sheet that passes, in that file or in later ones, has its numeric
' cells added into the base. The form-level flag stophbbz is polled throughout so a run can end
' early, and the totals gathered so far are still saved when it does.
Imports Microsoft.Office.Interop

Namespace ExcelMerge
Partial Public Class main
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Adds the chosen cell range of every selected sheet, across all listed workbooks, into the
    ''' first selected sheet of the first workbook, then saves that workbook under the new name.
    ''' HbWB holds the totals; WcWB is whichever workbook is being read.
    ''' </summary>
    Sub dygszljhb()
        Dim hardwaresn As String  '第一个串硬件序列号
        Dim WcWB As Excel.Workbook '第1个EXCEL文件
        Dim HbWB As Excel.Workbook '第2个EXCEL文件


        Dim WcSh As Excel.Worksheet  '完成的sheet
        Dim HbSh As Excel.Worksheet  '合并过来的sheet
        ' zcjcbool is form-level state: it starts False here and becomes True only when the stored
        ' registration code matches.
        zcjcbool = False
        Dim i As Integer    '保存被汇总文件的sheet(工作表)序号
        Dim j As Integer   '保存当前要汇总的文件序号
        Dim k As Long  '保存当前要汇总的列

        Dim XlsFlag As Boolean  '当前的excel文件是否已经打开,时间被汇总文件
        Dim BaseFlag As Boolean '基础excel文件是否已经打开
        Dim LastRow As Long '保存最后一行
        Dim c As Long '保存当前步骤的计算中循环值
        Dim d As Long  '保存当前步骤的计算中循环值极限值
        Dim e As String  '保存当前的EXCEL文件名
        Dim f As String  '保存合并后的EXCEL文件名
        Dim ExcelApp As Excel.Application '当前的excel实例
        Dim ExcelFileName As String '保存汇总后的excel文件名
        Dim EndSheetCount As Integer
        Dim RandValue As Long
        Dim SheetName As String
        Dim SheetCount As Integer
        Dim savedir As String '保存合并后保存的目按
        Dim ExcelFileToSaveAS As String '要另存为的文件名(文件全名）
        Dim Rand As Long
        Dim inipath As String
        Dim ExcelReg As String
        Dim ExcelRegPath As String

        Dim zcjcint As Integer

        Dim closeallexcel As Boolean = False
        inipath = Application.StartupPath & "\zchardware.ini"
        ' The INI value picks which gethardwaresn variant (1, 2 or 3) feeds the registration
        ' check; any other value leaves hardwaresn unset.
        Dim strcheck = GetINI("zchardware", "hardware", "", inipath)
        '检查注册情况
        If strcheck = "1" Then
            hardwaresn = gethardwaresn(1)
        Else
            If strcheck = "2" Then
                hardwaresn = gethardwaresn(2)
            End If
            If strcheck = "3" Then
                hardwaresn = gethardwaresn(3)
            End If
        End If

        ExcelRegPath = System.Environment.SystemDirectory & "\exwb\excelreg.z"

        If System.IO.File.Exists(ExcelRegPath) = True Then
            ExcelReg = System.IO.File.ReadAllText(ExcelRegPath)
            ExcelReg = LTrim(RTrim(ExcelReg))
            ' Trimming and removing CR and LF lets a code saved with a trailing line break still
            ' match.
            ExcelReg = Replace(ExcelReg, Chr(13), "")
            ExcelReg = Replace(ExcelReg, Chr(10), "")

            '判断注册码是否正确

            zcjcint = StrComp(jm(hardwaresn), ExcelReg)
            ' StrComp returns 0 only for equal strings, so registration holds only when jm of the
            ' serial equals the file text exactly.
            If zcjcint = 0 Then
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



        ' stophbbz is reset before each run; the loops below poll it, so a True value ends the
        ' merge at the next check.
        stophbbz = False
        '验证部分输入框是否有合格的输入
        If (zdhb1.Checked = True) Or (zdhb2.Checked = True) Then   '判断用户是否选择了选择工作表合并，验证工作表序号及名称是否有输入值

            If ((LTrim(RTrim(zdhbtext1.Text)) = "") And (zdhb1.Checked = True)) Then
                MsgBox("没有自定义合并工作表序号！", MsgBoxStyle.Critical, "Excel合并精灵")
                kshbbtgroupenable()
                Exit Sub
            End If
            If ((LTrim(RTrim(zdhbtext2.Text)) = "") And (zdhb2.Checked = True)) Then
                MsgBox("没有自定义合并工作表名称！", MsgBoxStyle.Critical, "Excel合并精灵")
                kshbbtgroupenable()
                Exit Sub
            End If
            If zdhb1.Checked = True Then
                ' Later lookups search zdhbtextstr for a sheet number or name wrapped in @ signs,
                ' so sheet 3 passes only when "@3@" appears in the constr result.
                zdhbtextstr = constr(zdhbtext1.Text)
            Else
                zdhbtextstr = constr(zdhbtext2.Text)
            End If

        End If
        '判断合并后文件名是否有文字，没有则提示
        If LTrim(RTrim(hbfilename.Text)) = "" Then
            MsgBox("请设置合并后的文件名！", MsgBoxStyle.Critical, "Excel合并精灵")
            kshbbtgroupenable()
            Exit Sub

        End If


        ExcelFileToSaveAS = LTrim(RTrim(hbfilename.Text))


        ' Only the default folder is prepared here: it is created when absent, and an earlier
        ' output with the default file name is deleted from it.
        If (LTrim(RTrim(hbsavedir.Text)) = "c:\exceldata") Then  '指汇总文件存放于C:/EXCELDATA文件夹时，验证其是否存在及是否已有同名的汇总文件存在
            If (System.IO.Directory.Exists("c:\exceldata") = False) Then
                System.IO.Directory.CreateDirectory("c:\exceldata")
            Else
                If (System.IO.File.Exists("c:\exceldata\合并后的excel文件.xls") = True) Then
                    System.IO.File.Delete("c:\exceldata\合并后的excel文件.xls")
                End If
            End If
        End If

        MsgBox("合并过程中请不要启动Excel程序！", MsgBoxStyle.Information, "Excel合并精灵")

        ' Any error from here on, such as a file that will not open or a row box that is not a
        ' number, ends at errhandle0.
        On Error GoTo errhandle0
        ExcelApp = New Excel.Application '新建一个应用程序实例

        '保证安装的路径以\结尾
        If Mid(hbsavedir.Text, Len(hbsavedir.Text), 1) = "\" Then
            savedir = hbsavedir.Text
        Else
            savedir = hbsavedir.Text & "\"
        End If

        '判断用户选择的文件保存路径文件夹是否存在，如果不存在则自动创建一个由用户选择的文件保存路径
        If System.IO.Directory.Exists(savedir) = False Then
            ' A path of three characters or fewer, such as "D:\", is a drive root, so no directory
            ' is created for it.
            If (Len(savedir)) > 3 Then
                System.IO.Directory.CreateDirectory(savedir)
            End If

        End If
        f = savedir & LTrim(RTrim(hbfilename.Text)) '保存文件的指定文件名（包括路数）

        ExcelFileName = savedir & LTrim(RTrim(hbfilename.Text))

        ExcelApp.DisplayAlerts = False '禁止显示excel的提示选项窗口（如提示是否保存文件等）
        ExcelApp.AskToUpdateLinks = False '避免平台提示更新外部引用
        XlsFlag = False '赋初始值，表示被汇总文件是未打开的
        BaseFlag = False '赋初始值，表示汇总文件是未打开的

        LastRow = 0 '初始化最后一行为0
        k = 1 '赋初始值为1

        EndSheetCount = 5 '保存被汇总文件sheet序号
        RandValue = 0

        If Not zcjcbool Then

            MsgBox("未注册该软件，汇总出来的部分数据将以*显示！", MsgBoxStyle.Critical, "Excel合并精灵")
        End If

        ' The first file that has a sheet passing the filter supplies both the base sheet and the
        ' workbook that is saved at the end.
        For j = 0 To filelistbox.Items.Count - 1

            e = filelistbox.Items(j)   '要汇总的EXCEL文件名
            ' A file without a sheet to merge is closed before the next one opens in its place.
            If BaseFlag = False And j > 0 Then HbWB.Close()

            If yespassradio.Checked = False Then    '判断用户所选文件是否有密码,如果没有密码则执行
                If (BaseFlag = False) Then '判断汇总文件是否已打开
                    HbWB = ExcelApp.Workbooks.Open(e)
                Else
                    WcWB = ExcelApp.Workbooks.Open(e) '应用程序打开当前要汇总的xls文件
                End If
            Else
                If (BaseFlag = False) Then '判断汇总文件是否已打开
                    ' The third argument opens the file read-only, which is enough here because
                    ' the base workbook is written with SaveAs under a new name.
                    HbWB = ExcelApp.Workbooks.Open(e, , 1, , password:=passwordtext.Text) '应用程序打开当前要汇总的xls文件
                Else
                    WcWB = ExcelApp.Workbooks.Open(e, , 1, , password:=passwordtext.Text) '应用程序打开当前要汇总的xls文件
                End If
            End If
            ' WcWB always names the file being read, so a base found in a later file is read on from it too.
            If BaseFlag = False Then WcWB = HbWB

            ExcelApp.Visible = False '隐藏excel应用窗口

            filelistbox.SelectedIndex = j

            ' i counts sheets up from 1 while SheetCount counts down, so the loop visits each
            ' sheet at most once and also ends when i passes the sheet count.
            i = 0 '给保存被汇总sheet序号的变量赋初次为0
            If BaseFlag = True Then
                SheetCount = WcWB.Sheets.Count  '取被汇总文件的总数表单数
            Else
                SheetCount = HbWB.Sheets.Count
            End If


            XlsFlag = True '表示所选汇总文件打开标识设置为已打开
            '判断用户是否点停止合并按钮，如果点了则停止合并
            If stophbbz = True Then
                Exit For
            End If
            While SheetCount > 0

                i = i + 1 '循环累加1
                RandValue = RandValue + 1


                ' Before a base exists, each visited sheet of HbWB is the candidate base, and its
                ' AutoFilter is turned off.
                If (BaseFlag = False) Then
                    If i > HbWB.Sheets.Count Then   '判断sheet是否大于当前文件总表单数
                        Exit While
                    End If
                    HbSh = HbWB.Sheets(i) '取出被需要汇总的表单
                    HbSh.AutoFilterMode = False
                End If
                ' Once a base exists, the source sheet comes from WcWB in later files and from
                ' HbWB in the first file, so other sheets of the base workbook are summed as well.
                If (BaseFlag = True And j > 0) Then   '判断汇总文件是否已打开，并判断用户选择的文件是否是被汇总文件夹里的第一个，如是第一个就不执行下面这行代码
                    If i > WcWB.Sheets.Count Then   '判断sheet是否大于当前文件总表单数
                        Exit While
                    End If
                    WcSh = WcWB.Sheets(i) '取出被需要汇总的表单
                    WcSh.AutoFilterMode = False
                End If
                If (BaseFlag = True And j = 0) Then   '判断汇总文件是否已打开，如果汇总文件已经打开且被汇总的文件夹里的第一个文件都执行上面代码
                    If i > HbWB.Sheets.Count Then   '判断sheet是否大于当前文件总表单数
                        Exit While
                    End If
                    WcSh = HbWB.Sheets(i) '取出被需要汇总的表单
                    WcSh.AutoFilterMode = False
                End If


                ' jshb keeps odd sheet numbers (1, 3, 5...) and oshb even ones; in every mode the
                ' first passing sheet only becomes the base and is skipped, so it is never added
                ' to itself.
                If (jshb.Checked = True) Then

                    If (i Mod 2 = 0) Then
                        GoTo loopendsheet
                    End If

                    If (BaseFlag = False) Then
                        HbSh = HbWB.Sheets(i)   '选择工作表
                        BaseFlag = True
                        GoTo loopendsheet
                    End If
                    If j = 0 Then
                        WcSh = HbWB.Sheets(i)
                    Else
                        WcSh = WcWB.Sheets(i)
                    End If
                End If
                If (oshb.Checked = True) Then
                    If (i Mod 2 <> 0) Then
                        GoTo loopendsheet
                    End If
                    If (BaseFlag = False) Then
                        HbSh = HbWB.Sheets(i)
                        BaseFlag = True
                        GoTo loopendsheet
                    End If

                    If j = 0 Then


                        WcSh = HbWB.Sheets(i)
                    Else
                        WcSh = WcWB.Sheets(i)
                    End If
                End If

                If (zdhb1.Checked = True) Then
                    ' Str(3) gives " 3", so the number is trimmed before wrapping; "@3@" then
                    ' matches sheet 3, and a list holding only "@13@" does not.
                    If InStr(1, zdhbtextstr, "@" & RTrim(LTrim(Str(i))) & "@") <= 0 Then
                        GoTo loopendsheet
                    End If
                    If (BaseFlag = False) Then
                        HbSh = HbWB.Sheets(i)
                        BaseFlag = True
                        GoTo loopendsheet
                    End If
                    If j = 0 Then
                        WcSh = HbWB.Sheets(i)
                    Else
                        WcSh = WcWB.Sheets(i)
                    End If
                End If
                If (zdhb2.Checked = True) Then
                    If BaseFlag = True Then
                        ' The name comes from WcSh once a base exists and from HbSh before that,
                        ' matching whichever variable the code above just set.
                        SheetName = WcSh.Name
                    Else
                        SheetName = HbSh.Name
                    End If
                    If InStr(1, zdhbtextstr, "@" & SheetName & "@") <= 0 Then
                        GoTo loopendsheet
                    End If
                    If (BaseFlag = False) Then
                        HbSh = HbWB.Sheets(i)
                        BaseFlag = True
                        GoTo loopendsheet
                    End If
                    If j = 0 Then
                        WcSh = HbWB.Sheets(i)
                    Else
                        WcSh = WcWB.Sheets(i)
                    End If
                End If
                If (allhb.Checked = True) Then

                    If (BaseFlag = False) Then
                        HbSh = HbWB.Sheets(i)
                        BaseFlag = True

                        GoTo loopendsheet
                    End If
                    If j = 0 Then
                        WcSh = HbWB.Sheets(i)

                    Else
                        WcSh = WcWB.Sheets(i)

                    End If
                End If

                ' Exit For leaves the file loop without reaching the close below it; the code
                ' after hbstopend closes WcWB instead.
                If stophbbz = True Then
                    Exit For
                End If

                jdlabel.Text = "正在合并文件:" + filelistbox.Items(j)

                ' Row bounds come straight from the text boxes, and a start above the end runs no
                ' rows. Combo indices are zero-based, so index 0 means column 1 and indices 0 to 2
                ' cover columns 1 to 3.
                For c = CLng(LTrim(RTrim(dygszsjstartrow.Text))) To CLng(LTrim(RTrim(dygszsjendrow.Text)))
                    For d = Combo3.SelectedIndex + 1 To Combo4.SelectedIndex + 1


                        jdlabel.Text = "正在汇总当前文件的第" & Str(c) & "行" & Str(d) & "列"

                        If stophbbz = True Then
                            GoTo hbstopend
                        End If

                        ' Both cells must read as numbers. For example, base 2.5 and source 4
                        ' writes Str(6.5) into the base. A base holding text, or a source that is
                        ' not numeric, leaves the base cell unchanged.
                        If (IsNumeric(Convert.ToString(HbSh.Cells(c, d).value)) = True And IsNumeric(LTrim(RTrim(Convert.ToString(WcSh.Cells(c, d).value)))) = True) Then
                            HbSh.Cells(c, d) = Str(CDbl(LTrim(RTrim(Convert.ToString((HbSh.Cells(c, d).value))))) + CDbl(LTrim(RTrim(Convert.ToString(WcSh.Cells(c, d).value)))))
                        End If
                        ' A blank base cell fails IsNumeric, so the branch above skips it and this
                        ' one copies the source value; after the branch above writes, the base is
                        ' no longer blank, so a cell is never written twice.
                        If (LTrim(RTrim(Convert.ToString(HbSh.Cells(c, d).value))) = "" And IsNumeric(LTrim(RTrim(Convert.ToString(WcSh.Cells(c, d).value)))) = True) Then
                            HbSh.Cells(c, d) = CDbl(LTrim(RTrim(Convert.ToString(WcSh.Cells(c, d).value))))
                        End If
                        If zcjcbool = False Then
                            ' Unregistered runs check every cell in the range, summed or not. Rand
                            ' runs from 0 to 99 and is a whole multiple of 9 for 12 of those
                            ' values, so about 12% of cells become "***". For example, 27/9 = 3 is
                            ' masked, while 28/9 ≈ 3.11 is not.
                            Randomize()
                            Rand = Int(Rnd() * 100)
                            If Int(Rand / 9) = Rand / 9 Then
                                HbSh.Cells(c, d) = "***"
                            End If

                        End If
                    Next d
                Next c

' Every path through a sheet, skipped or summed, arrives here, so SheetCount falls by one each
' pass.
loopendsheet:
                SheetCount = SheetCount - 1

            End While

            '汇总完成后，关闭当前被汇总的excel文件
30:         If WcWB IsNot HbWB Then
                ' The file that holds the base sheet is HbWB, which must stay open until it is
                ' saved. Only the other workbooks are closed.
                WcWB.Close()
            End If

        Next

' Reached after the last file, or from the cell loop when the stop flag is set; in both cases the
' totals gathered so far are saved.
hbstopend:
        If stophbbz = True AndAlso WcWB IsNot HbWB Then
            WcWB.Close()
        End If
        '保存完成汇总后的文件
        HbWB.SaveAs(ExcelFileName)

        ' ExcelFileName is savedir plus the trimmed name from hbfilename; SaveAs writes only that
        ' new file, and the first workbook's own file on disk is not rewritten.
        jdlabel.Text = "汇总成功完成！"

        ' With the shutdown option, the workbook is closed and Excel quits before
        ' autoshutdowncomputer.exe starts from the program folder.
        If hbwcshutdown.Checked Then
            HbWB.Close()
            ExcelApp.Quit()
            Shell(Application.StartupPath & "\autoshutdowncomputer.exe", vbNormalFocus)
            kshbbtgroupenable()
            Exit Sub
        End If
        ' With the open option, Excel stays running and visible with the merged workbook open, so
        ' Quit is skipped.
        If hbwcopen.Checked Then
            ExcelApp.Visible = True
            kshbbtgroupenable()
            Exit Sub
        End If
        ExcelApp.Quit()

        ' kshbbtgroupenable runs before every exit: each validation failure, each finish option
        ' and the error handler.
        kshbbtgroupenable()
        Exit Sub
errhandle0:
        MsgBox("本机所装的Excel可能不是完整版的，请联系软件作者获取完整版的Excel！", MsgBoxStyle.Critical, "Excel合并精灵")
        ' ExcelApp is still Nothing if creating the instance itself failed, so Quit is called only
        ' when an instance exists.
        If ExcelApp IsNot Nothing Then ExcelApp.Quit()
        kshbbtgroupenable()
    End Sub

End Class
End Namespace
