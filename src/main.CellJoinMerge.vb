' Merges the matching worksheets of every Excel file in filelistbox into one target sheet by
' appending cell text, then saves the result. It first sets the registration flag zcjcbool by
' comparing jm of a hardware id, chosen through zchardware.ini, with the text of excelreg.z under
' the system directory. It then checks the custom-merge and file-name inputs. While merging, the
' first sheet that fits the chosen mode (odd, even, by number, by name or all) becomes mysheet in
' mworkbooka, and each later fitting sheet, in that file or a later one, is read into it through
' m_worksheets. stophbbz is tested inside the loops, so a stop ends the run early but still saves
' what was merged, and every exit path calls kshbbtgroupenable.
Imports System.IO
Imports Microsoft.Office.Interop.Excel

Namespace ExcelMerge
Partial Public Class main
    Inherits System.Windows.Forms.Form

    Sub dygsjljhb()
        Dim reIndex As Long
        Dim hddeviceId As String
        ' Starts False, so the run counts as unregistered unless the comparison below finds an
        ' exact match.
        zcjcbool = False

        Dim usebu As Boolean

        Dim inifilepath As String
        Dim hardwarelx As String
        inifilepath = System.Windows.Forms.Application.StartupPath & "\zchardware.ini"
        ' The ini value picks which argument is passed to gethardwaresn. Only "1", "2" and "3"
        ' lead to a call.
        hardwarelx = GetINI("zchardware", "hardware", "", inifilepath)
        If hardwarelx = "1" Then
            hddeviceId = gethardwaresn(1)
        Else
            If hardwarelx = "2" Then
                hddeviceId = gethardwaresn(2)
            End If

            If hardwarelx = "3" Then
                hddeviceId = gethardwaresn(3)
            End If

        End If


        Dim regfilepath As String
        regfilepath = Environment.SystemDirectory & "\exwb\excelreg.z"

        If File.Exists(regfilepath) Then
            Dim reglisence As String
            ' Surrounding spaces and every CR and LF are removed, so a registration file that ends
            ' in a line break still compares equal.
            reglisence = LTrim(RTrim(File.ReadAllText(regfilepath)))
            reglisence = Replace(reglisence, Chr(13), "")
            reglisence = Replace(reglisence, Chr(10), "")

            Dim s As Integer
            ' StrComp gives 0 only when both strings are equal. Any other result falls to the
            ' unregistered branch.
            s = StrComp(jm(hddeviceId), reglisence)

            If s <> 0 Then
                '现在未注册
                zcts.Text = "(未注册)"
                zcjcbool = False
            Else
                '现在已经注册
                zcts.Text = "(已注册)"
                zcjcbool = True
            End If
        Else
            '现在未注册
            zcts.Text = "(未注册)"
            zcjcbool = False

        End If

        ' Cleared before the run starts. The loops below test it at three points and end the merge
        ' when it is True.
        stophbbz = False


        ' '如果是自定义汇总
        If zdhb1.Checked Or zdhb2.Checked Then
            If LTrim(RTrim(zdhbtext1.Text)) = "" And zdhb1.Checked Then
                MsgBox("没有自定义合并工作表序号！", MsgBoxStyle.Critical, "Excel合并精灵")
                kshbbtgroupenable()
                Exit Sub
            End If

            If LTrim(RTrim(zdhbtext2.Text)) = "" And zdhb2.Checked Then
                MsgBox("没有自定义合并工作表名称！", MsgBoxStyle.Critical, "Excel合并精灵")
                kshbbtgroupenable()
                Exit Sub
            End If


            ' Builds the search text from the sheet-number box when sheets are chosen by number,
            ' otherwise from the name box.
            If zdhb1.Checked Then
                ' Both modes store their text in zdhbtextstr. The sheet loop then searches it for
                ' "@index@" or "@name@".
                zdhbtextstr = constr(zdhbtext1.Text)

            Else
                zdhbtextstr = constr(zdhbtext2.Text)

            End If

        End If


        ' '要检查是否设置合并之后保存的文件名
        If LTrim(RTrim(hbfilename.Text)) = "" Then
            MsgBox("请设置合并后的文件名！", MsgBoxStyle.Critical, "Excel合并精灵")
            ' '解锁ui控件
            kshbbtgroupenable()
            Exit Sub
        End If
        Dim hbfilenamestr As String

        hbfilenamestr = LTrim(RTrim(hbfilename.Text))

        ' This applies only when the default folder is chosen. The folder is created if it is
        ' missing; if it exists, the fixed default output file in it is deleted.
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
        Dim XLApp As Microsoft.Office.Interop.Excel.Application

        ' Any error from here on, such as a file that will not open or a row box that is not a
        ' number, ends at errhandle0.
        On Error GoTo errhandle0
        XLApp = New Microsoft.Office.Interop.Excel.Application
        Dim m_Workbooks, mworkbooka As Workbook
        Dim m_worksheets, mysheet As Worksheet

        Dim savehbdir As String
        ' Adds a trailing backslash when there is none, so the file name can be appended directly.
        ' For example, "d:\data" becomes "d:\data\".
        If Mid(hbsavedir.Text, Len(hbsavedir.Text), 1) = "\" Then
            savehbdir = hbsavedir.Text
        Else
            savehbdir = hbsavedir.Text & "\"
        End If


        If Not Directory.Exists(savehbdir) Then
            ' Paths of three characters or fewer, such as "d:\", are drive roots and are not
            ' created.
            If Len(savehbdir) > 3 Then
                Directory.CreateDirectory(savehbdir)
            End If

        End If

        Dim savehbfilename, savehbfilename2 As String

        savehbfilename = savehbdir & LTrim(RTrim(hbfilename.Text))
        savehbfilename2 = savehbdir & LTrim(RTrim(hbfilename.Text))


        ' Suppresses Excel prompts, such as the overwrite question on SaveAs and link-update
        ' questions when opening files, so the hidden instance never waits for input.
        XLApp.DisplayAlerts = False
        XLApp.AskToUpdateLinks = False
        '打开多个excel文件
        Dim fname As String
        Dim mycount As Long
        Dim findmysheet As Boolean
        usebu = False
        findmysheet = False

        mycount = 0

        '待汇总的工作表1的行  
        Dim zdhbstartrow As Long
        zdhbstartrow = 1

        Dim zichhbcount As Integer
        zichhbcount = 5

        reIndex = 0

        If Not zcjcbool Then
            MsgBox("未注册该软件，汇总出来的部分数据将以*显示！", MsgBoxStyle.Critical, "Excel合并精灵")
        End If

        For j As Integer = 0 To filelistbox.Items.Count - 1
            fname = filelistbox.Items(j)
            ' A file without a sheet to merge is closed before the next one opens in its place.
            If findmysheet = False And j > 0 Then mworkbooka.Close()
            '如果不是带密码打开的
            If yespassradio.Checked = False Then
                ' Each workbook opens into mworkbooka until a target sheet is found. After
                ' that, every file opens into m_Workbooks and is closed at the end of its pass.
                If findmysheet = False Then
                    mworkbooka = XLApp.Workbooks.Open(fname)
                Else
                    m_Workbooks = XLApp.Workbooks.Open(fname)
                End If
            Else
                If findmysheet = False Then
                    ' The positional arguments open the file read-only with the password from
                    ' passwordtext. mworkbooka is later written only through SaveAs to a new name.
                    mworkbooka = XLApp.Workbooks.Open(fname, , 1, , passwordtext.Text)
                Else
                    m_Workbooks = XLApp.Workbooks.Open(fname, , 1, , passwordtext.Text)
                End If
            End If
            ' m_Workbooks always names the file being read, so a target found in a later file is read on from it too.
            If findmysheet = False Then m_Workbooks = mworkbooka

            XLApp.Visible = False
            ' Highlights the file being merged in the list.
            filelistbox.SelectedIndex = j


            Dim mysheetindex, oldsheetcount As Integer
            mysheetindex = 0
            If findmysheet = True Then
                ' The sheet count is taken once, before the loop. The loop runs at most that many
                ' times, and continueDo2 leaves it early once the index passes the real count.
                oldsheetcount = m_Workbooks.Sheets.Count
            Else
                oldsheetcount = mworkbooka.Sheets.Count
            End If
            Dim isbuhb As Boolean
            isbuhb = True

            '如果停止汇总操作,那么停止循环
            If stophbbz Then
                Exit For
            End If
            While (oldsheetcount > 0)


                mysheetindex = mysheetindex + 1
                reIndex = reIndex + 1

                If findmysheet = False Then
                    If mysheetindex > mworkbooka.Sheets.Count Then
                        GoTo continueDo2
                    End If
                    mysheet = mworkbooka.Sheets(mysheetindex)
                    ' AutoFilter is turned off on each sheet before it is read.
                    mysheet.AutoFilterMode = False
                End If
                '在文件大于0的时候
                If findmysheet And j > 0 Then
                    If mysheetindex > m_Workbooks.Sheets.Count Then
                        GoTo continueDo2
                    End If
                    m_worksheets = m_Workbooks.Sheets(mysheetindex)
                    m_worksheets.AutoFilterMode = False
                End If

                If findmysheet And j = 0 Then
                    If mysheetindex > mworkbooka.Sheets.Count Then
                        GoTo continueDo2
                    End If
                    m_worksheets = mworkbooka.Sheets(mysheetindex)
                    m_worksheets.AutoFilterMode = False
                End If

                '奇数合并
                If jshb.Checked = True Then
                    ' Odd mode skips even indices. With five sheets, sheet 1 becomes the target
                    ' and sheets 3 and 5 are merged into it.
                    If (mysheetindex Mod 2 = 0) Then
                        GoTo continueDo
                    End If

                    If findmysheet = False Then
                        mysheet = mworkbooka.Sheets(mysheetindex)
                        ' The first fitting sheet becomes the target. GoTo continueDo skips the
                        ' cell loop, so the target is never merged into itself.
                        findmysheet = True
                        GoTo continueDo
                    End If

                    If j = 0 Then
                        m_worksheets = mworkbooka.Sheets(mysheetindex)
                    Else
                        '  '如果已经有了，那么要标印到最开头的文件中
                        ' '如果是第二个，第三个，第四个   
                        m_worksheets = m_Workbooks.Sheets(mysheetindex)

                    End If


                End If

                If oshb.Checked = True Then
                    ' Even mode is the mirror case: with five sheets, sheet 2 becomes the target
                    ' and sheet 4 is merged into it.
                    If (mysheetindex Mod 2 <> 0) Then
                        GoTo continueDo
                    End If

                    If findmysheet = False Then
                        mysheet = mworkbooka.Sheets(mysheetindex)
                        findmysheet = True
                        GoTo continueDo
                    End If

                    If j = 0 Then
                        m_worksheets = mworkbooka.Sheets(mysheetindex)
                    Else
                        '  '如果已经有了，那么要标印到最开头的文件中
                        ' '如果是第二个，第三个，第四个   
                        m_worksheets = m_Workbooks.Sheets(mysheetindex)

                    End If

                End If

                '自定义合并-按工作表序号
                If zdhb1.Checked Then
                    '如果没有找到
                    If InStr(1, zdhbtextstr, "@" & RTrim(LTrim(Str(mysheetindex))) & "@") <= 0 Then
                        ' Str gives a leading space, which is trimmed, so sheet 3 fits only if
                        ' zdhbtextstr contains "@3@".
                        GoTo continueDo
                    End If



                    If findmysheet = False Then
                        mysheet = mworkbooka.Sheets(mysheetindex)
                        findmysheet = True
                        GoTo continueDo
                    End If

                    If j = 0 Then
                        m_worksheets = mworkbooka.Sheets(mysheetindex)
                    Else
                        ' '如果是第二个，第三个，第四个   
                        m_worksheets = m_Workbooks.Sheets(mysheetindex)

                    End If

                End If

                ' '如果是自定义汇总
                If zdhb2.Checked Then
                    Dim cursheetname As String
                    If findmysheet Then
                        ' Once a target exists, the current sheet is m_worksheets (set above for
                        ' this index); before that, it is mysheet.
                        cursheetname = m_worksheets.Name
                    Else
                        cursheetname = mysheet.Name
                    End If
                    If InStr(1, zdhbtextstr, "@" & cursheetname & "@") <= 0 Then
                        GoTo continueDo
                    End If

                    If findmysheet = False Then
                        mysheet = mworkbooka.Sheets(mysheetindex)
                        findmysheet = True
                        GoTo continueDo
                    End If


                    If j = 0 Then
                        m_worksheets = mworkbooka.Sheets(mysheetindex)
                    Else
                        ' '如果已经有了，那么要标印到最开头的文件中
                        ' '如果是第二个，第三个，第四个   
                        m_worksheets = m_Workbooks.Sheets(mysheetindex)

                    End If


                    '    '合并所有工作表（取消默认创建的空白工作表）
                End If
                If allhb.Checked Then
                    If findmysheet = False Then
                        mysheet = mworkbooka.Sheets(mysheetindex)
                        findmysheet = True
                        GoTo continueDo
                    End If

                    If j = 0 Then
                        m_worksheets = mworkbooka.Sheets(mysheetindex)
                    Else
                        '  '如果已经有了，那么要标印到最开头的文件中
                        ' '如果是第二个，第三个，第四个     
                        m_worksheets = m_Workbooks.Sheets(mysheetindex)

                    End If

                End If

                If stophbbz Then
                    Exit For
                End If

                ' Shows the file being merged, plus the current row and column, in jdlabel.
                jdlabel.Text = "正在合并文件:" + filelistbox.Items(j)

                ' The row boxes are converted to Long for the bounds. A start row greater than the
                ' end row runs the loop zero times.
                For i As Long = LTrim(RTrim(dygszsjstartrow.Text)) To LTrim(RTrim(dygszsjendrow.Text))
                    ' The combo positions are zero-based, so the +1 turns them into column
                    ' numbers. For example, position 0 gives column 1 (A).
                    For k As Long = Combo3.SelectedIndex + 1 To Combo4.SelectedIndex + 1
                        jdlabel.Text = "正在汇总当前文件的第" & Str(i) & "行" & Str(k) & "列"
                        If stophbbz Then
                            GoTo hbstopend
                        End If
                        If Convert.ToString(m_worksheets.Cells(i, k).value) <> "" Then
                            ' Values are joined as text, not added. Target "12" and source "5"
                            ' give "125". Empty source cells leave the target unchanged.
                            mysheet.Cells(i, k) = (Convert.ToString(mysheet.Cells(i, k).value) + Convert.ToString(m_worksheets.Cells(i, k).value))
                        End If
                        If zcjcbool = False Then
                            Randomize()
                            Dim randms As Long
                            randms = Int(Rnd() * 100)

                            ' randms is 0 to 99. The test is true only for multiples of 9 (0, 9, …
                            ' 99), which is 12 of the 100 values. For example, 27 is masked
                            ' because 27/9 = 3 exactly; 28 is not masked because 28/9 is about
                            ' 3.11.
                            If Int(randms / 9) = (randms / 9) Then
                                mysheet.Cells(i, k) = "***"
                            End If

                        End If
                    Next

                Next
continueDo:
                ' Reached after every sheet, whether it was skipped, became the target or was
                ' merged, so the countdown always moves on.
                oldsheetcount = oldsheetcount - 1

            End While
continueDo2:
            ' Only the other workbooks are closed. The one that holds the target sheet stays open
            ' and is saved at the end.
            If m_Workbooks IsNot mworkbooka Then
                m_Workbooks.Close()
            End If

        Next

' Reached from a stop inside the cell loop, and by falling through when the file loop ends or is
' left with Exit For. The other workbook is closed only on a stop, since the normal path closes it
' at continueDo2.
hbstopend:
        If stophbbz And m_Workbooks IsNot mworkbooka Then
            m_Workbooks.Close()
        End If
        ' The target workbook is saved under the new name, whether the run finished or was
        ' stopped.
        mworkbooka.SaveAs(savehbfilename2)
        jdlabel.Text = "汇总成功完成！"

        If hbwcshutdown.Checked Then
            mworkbooka.Close()
            XLApp.Quit()
            ' Closes the workbook and quits Excel before starting autoshutdowncomputer.exe from
            ' the program folder. Wait is False, so the call returns without waiting for the
            ' program.
            Shell(System.Windows.Forms.Application.StartupPath & "\autoshutdowncomputer.exe", AppWinStyle.NormalFocus, False, -1)


            kshbbtgroupenable()
            Exit Sub
        End If

        If hbwcopen.Checked Then
            ' Excel is left running and visible, with the saved workbook open for the user.
            XLApp.Visible = True
            kshbbtgroupenable()
            Exit Sub
        End If

        XLApp.Quit()
        kshbbtgroupenable()
        Exit Sub
errhandle0:
        MsgBox("本机所装的Excel可能不是完整版的，请联系软件作者获取完整版的Excel！", MsgBoxStyle.Critical, "Excel合并精灵")
        ' XLApp is Nothing if the error came from creating it. Otherwise the hidden instance is
        ' quit, so no Excel process is left behind.
        If XLApp IsNot Nothing Then XLApp.Quit()
        kshbbtgroupenable()

    End Sub


End Class
End Namespace
