' Runs the macro-clearing and help screens of the main form, the input for the file lists, and the
' job that strips VBA code, hidden names and hidden sheets from chosen Excel workbooks. Files
' dropped on either list are filtered by extension and added to both lists, so filelist2, which
' threaddelmac walks, matches what the user sees. The number boxes accept only typed digits, and
' the end-row and pro-row boxes clear each other. threaddelmac checks registration from an INI
' choice and a file in the system directory, then drives Excel through Interop: it opens each
' workbook, marks hidden sheets, removes code and hidden names, deletes the marked sheets, and
' saves and closes the file. The shared fields zcjcbool, stophbbz and pubthread tie it to the rest
' of the class.
Imports System.Windows.Forms.UserControl
Imports System.Security.Cryptography
Imports Microsoft.Office.Interop
Imports Microsoft.Win32

Namespace ExcelMerge
Partial Public Class main
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Places btback 2 pixels above and left of this button to frame it as the selected tab, and
    ''' shows Panel4 alone; helpbt_Click does the same for Panel5.
    ''' </summary>
    Private Sub clearbt_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles clearbt.Click
        btback.Top = Me.clearbt.Top - 2
        btback.Left = Me.clearbt.Left - 2
        Me.Panel1.Visible = False
        Me.Panel2.Visible = False
        Me.Panel3.Visible = False
        Me.Panel4.Visible = True
        Me.Panel5.Visible = False
        Me.Panel6.Visible = False
    End Sub

    Private Sub clearbt_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles clearbt.MouseMove
        ' Swaps in the second image on each mouse move over the button; nothing in these handlers
        ' puts the first image back.
        Me.clearbt.Image = My.Resources.清除宏按钮2
    End Sub

    Private Sub helpbt_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles helpbt.Click
        btback.Top = Me.helpbt.Top - 2
        btback.Left = Me.helpbt.Left - 2
        Me.Panel1.Visible = False
        Me.Panel2.Visible = False
        Me.Panel3.Visible = False
        Me.Panel4.Visible = False
        Me.Panel5.Visible = True
        Me.Panel6.Visible = False
    End Sub

    Private Sub helpbt_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles helpbt.MouseMove
        Me.helpbt.Image = My.Resources.帮助按钮2
    End Sub


    Private Sub selfolder_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub


    Private Sub filelistbox_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles filelistbox.DragDrop
        ' Each dropped path that passes the extension test is added to the list it was dropped on
        ' (sender) and to filelist2, so the two lists stay in step.
        For Each File As String In e.Data.GetData(DataFormats.FileDrop)
            ' This takes the text after the last dot, in lower case. For "d.xlsx", InStrRev gives 2,
            ' so Mid(File, 3, 4) = "xlsx". A path with no dot yields the whole path and is rejected.
            Dim fileinfo As String = LCase(Mid(File, InStrRev(File, ".") + 1, Len(File) - InStrRev(File, ".")))
            ' Because of LCase, "Book.XLSX" passes; "Book.xlsm" does not.
            If fileinfo = "xls" Or fileinfo = "xlsx" Or fileinfo = "csv" Then
                sender.Items.Add(File)
                filelist2.Items.Add(File)
            End If
        Next

    End Sub

    Private Sub filelistbox_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles filelistbox.DragEnter
        ' An effect other than None is what lets DragDrop fire; Link means the files are only
        ' listed by path, never moved or copied.
        e.Effect = DragDropEffects.Link
    End Sub

    Private Sub filelistbox_DragOver(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles filelistbox.DragOver

    End Sub

    Private Sub filelistbox_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles filelistbox.SelectedIndexChanged

    End Sub

    Private Sub filelist2_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles filelist2.DragDrop

        ' Mirror of filelistbox_DragDrop: accepted files go to this list and to filelistbox.
        For Each File As String In e.Data.GetData(DataFormats.FileDrop)
            Dim fileinfo As String = LCase(Mid(File, InStrRev(File, ".") + 1, Len(File) - InStrRev(File, ".")))
            If fileinfo = "xls" Or fileinfo = "xlsx" Or fileinfo = "csv" Then
                sender.Items.Add(File)
                filelistbox.Items.Add(File)
            End If
        Next
    End Sub

    Private Sub filelist2_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles filelist2.DragEnter
        e.Effect = DragDropEffects.Link
    End Sub

    Private Sub delitem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub

    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Clears both lists together so their contents stay the same.
        filelistbox.Items.Clear()
        filelist2.Items.Clear()
    End Sub

    Private Sub hbstartrow_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles hbstartrow.KeyPress
        ' Backspace stays allowed so entries can be erased. Only this field also
        ' accepts a comma. KeyPress filters typed keys only, not pasted text.
        If Char.IsDigit(e.KeyChar) Or e.KeyChar = ControlChars.Back Or e.KeyChar = ","c Then
            e.Handled = False
        Else
            e.Handled = True
        End If
    End Sub

    Private Sub hbendrow_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles hbendrow.KeyPress
        ' Same filter as hbstartrow but without the comma, so only whole numbers can be typed.
        If Char.IsDigit(e.KeyChar) Or e.KeyChar = ControlChars.Back Then
            e.Handled = False
        Else
            e.Handled = True
        End If
    End Sub

    Private Sub hbendrow_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles hbendrow.TextChanged
        ' The end-row and pro-row boxes exclude each other: typing 5 here clears hbprorow, and its
        ' TextChanged then sees "" and changes nothing.
        If Not hbendrow.Text = "" Then
            If Val(hbendrow.Text) > 0 Then
                hbprorow.Text = ""
            End If
        End If

    End Sub

    Private Sub hbprorow_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles hbprorow.KeyPress
        If Char.IsDigit(e.KeyChar) Or e.KeyChar = ControlChars.Back Then
            e.Handled = False
        Else
            e.Handled = True
        End If
    End Sub

    Private Sub hbprorow_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles hbprorow.MouseMove

    End Sub

    Private Sub hbprorow_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles hbprorow.TextChanged
        ' Typing 3 here sets hbendrow to "0"; hbendrow_TextChanged then finds Val("0") = 0, not
        ' above 0, so hbprorow keeps 3 and the two handlers do not loop.
        If Not hbprorow.Text = "" Then
            If Val(hbprorow.Text) > 0 Then
                hbendrow.Text = "0"
            End If
        End If
    End Sub
    Private Sub hbkwrow_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        If Char.IsDigit(e.KeyChar) Or e.KeyChar = ControlChars.Back Then
            e.Handled = False
        Else
            e.Handled = True
        End If
    End Sub

    Private Sub hbkwrow_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub
    Private Sub dygszsjstartrow_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles dygszsjstartrow.KeyPress
        If Char.IsDigit(e.KeyChar) Or e.KeyChar = ControlChars.Back Then
            e.Handled = False
        Else
            e.Handled = True
        End If
    End Sub

    Private Sub dygszsjstartrow_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles dygszsjstartrow.TextChanged

    End Sub

    Private Sub dygszsjendrow_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles dygszsjendrow.KeyPress
        If Char.IsDigit(e.KeyChar) Or e.KeyChar = ControlChars.Back Then
            e.Handled = False
        Else
            e.Handled = True
        End If
    End Sub

    Private Sub dygszsjendrow_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles dygszsjendrow.TextChanged

    End Sub
    ''' <summary>
    ''' Runs the whole clearing job: registration check, Excel work on every path in filelist2, then
    ''' a completion or error message. Both the success and the error exit end by aborting
    ''' pubthread; declining the unregistered prompt leaves earlier, before Excel is started.
    ''' </summary>
    Sub threaddelmac()
        Dim jqlx As String
        jqlx = ""
        zcjcbool = False
        Dim sname As String
        Dim allrows As Long
        Dim mcstrdz As String
        mcstrdz = Application.StartupPath & "\zchardware.ini"
        Dim jqsel As String
        ' The hardware key in section zchardware of the INI beside the executable selects the
        ' gethardwaresn argument, 1 to 3; any other value leaves jqlx empty.
        jqsel = GetINI("zchardware", "hardware", "", mcstrdz)
        If jqsel = "1" Then
            jqlx = gethardwaresn(1)
        ElseIf jqsel = "2" Then
            jqlx = gethardwaresn(2)
        End If
        If jqsel = "3" Then
            jqlx = gethardwaresn(3)
        End If
        Dim xApp As Excel.Application
        Dim xWBk As Excel.Workbook
        Dim xWSh As Excel.Worksheet
        Dim regstr As String
        ' The registration text is read from exwb\excelreg.z under the Windows system directory.
        regstr = Environment.SystemDirectory() & "\exwb\excelreg.z"
        Dim chkstr As String
        If System.IO.File.Exists(regstr) Then
            Dim ini As String
            ini = System.IO.File.ReadAllText(regstr)
            ' Outer spaces and every CR and LF are removed so a trailing newline in the file does
            ' not make the compare fail.
            ini = LTrim(RTrim(ini))
            ini = Replace(ini, vbCr, "")
            ini = Replace(ini, vbLf, "")
            ' StrComp returns 0 only when jm(jqlx) equals the file text; the result is stored as a
            ' String, hence the test against "0".
            chkstr = StrComp(jm(jqlx), ini)
            If Not chkstr = "0" Then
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

        If zcjcbool = False Then
            ' An unregistered user is warned that hidden sheets will be deleted without asking;
            ' answering No exits before anything is started.
            If MsgBox("软件未注册，有隐藏工作表将被直接删除，不进行提示，是否继续？", vbQuestion + vbYesNo, "Excel合并精灵") = vbNo Then

                Exit Sub
            End If
        End If

        ' stophbbz is cleared before the run; if it is True after the loop, the workbook in xWBk
        ' is closed.
        stophbbz = False
        zcjcbool = True
        ' From here a failure jumps to eerror, which quits Excel and shows the error box.
        On Error GoTo eerror

        ' vbarun.exe is started before Excel is created, and vbanorun.exe is started on both the
        ' success and the error exit.
        Shell(Application.StartupPath & "\vbarun.exe", AppWinStyle.NormalFocus)
        xApp = New Excel.Application
        ' DisplayAlerts off stops Excel asking for confirmation when sheets are deleted or files
        ' saved; EnableEvents off keeps workbook event handlers from firing during open, edit and
        ' save.
        xApp.DisplayAlerts = False
        xApp.DisplayAlerts = False
        xApp.Application.DisplayAlerts = False
        xApp.EnableEvents = False
        allrows = 0
        ' A file that fails to open or to save goes to eerror, so it is not reported as cleared.
        ' Between the two, errors are skipped (a component or sheet that can't be removed).
        For t = 0 To filelist2.Items.Count - 1
            sname = filelist2.Items(t)
            ' Selecting the current item shows progress in the list.
            filelist2.SelectedIndex = t

            If yespassradio.Checked = False Then
                xWBk = xApp.Workbooks.Open(sname)
            Else
                ' The password text goes in as the fifth Open argument, Password, for protected
                ' workbooks.
                xWBk = xApp.Workbooks.Open(sname, , , , passwordtext.Text)
            End If
            On Error Resume Next
            jdlabel2.Text = "正在删除文件:" & sname & "宏"
            For i = 1 To xWBk.Sheets.Count
                xWSh = xWBk.Sheets(i)
                ' Hidden and very hidden sheets are both handled. A sheet to remove is made
                ' visible and renamed to the marker plus its index, e.g. sheet 3 becomes
                ' delsheettsbdsheet3, which keeps the names distinct; the deletion happens after
                ' the macro step.
                If xWSh.Visible = Excel.XlSheetVisibility.xlSheetHidden Or xWSh.Visible = Excel.XlSheetVisibility.xlSheetVeryHidden Then
                    If zcjcbool = True Then
                        If MsgBox("当前文件中有隐藏工作表:" & xWSh.Name & "，是否将其删除？", vbQuestion + vbYesNo, "Excel合并精灵") = vbYes Then
                            xWSh.Visible = Excel.XlSheetVisibility.xlSheetVisible
                            xWSh.Name = "delsheettsbdsheet" & i
                        End If
                    Else
                        xWSh.Visible = Excel.XlSheetVisibility.xlSheetVisible
                        xWSh.Name = "delsheettsbdsheet" & i
                    End If
                End If
            Next
            If delmacrocheck.Checked = True Then

                ' The first pass empties the code of every component, including sheet and workbook
                ' modules.
                For i = 1 To xWBk.VBProject.VBComponents.Count
                    xWBk.VBProject.VBComponents(i).CodeModule.DeleteLines(1, xWBk.VBProject.VBComponents(i).CodeModule.CountOfLines)
                Next

                For Each vbcomp In xWBk.VBProject.VBComponents
                    ' Types 1, 2 and 3 are standard modules, class modules and forms in the VBIDE
                    ' component-type enumeration and can be removed whole; other types, such as
                    ' document modules, cannot, so their code is cleared instead.
                    Select Case vbcomp.Type
                        Case 1, 2, 3
                            xWBk.VBProject.VBComponents.Remove(vbcomp)
                        Case Else
                            vbcomp.CodeModule.DeleteLines(1, vbcomp.CodeModule.CountOfLines)
                    End Select

                Next
                ' Runs from the last name down because each Delete shifts the indexes after it:
                ' with three names, deleting item 3 first leaves items 1 and 2 in place. Only
                ' names whose Visible is False are deleted.
                For i = xWBk.Names.Count To 1 Step -1
                    If Not xWBk.Names.Item(i).Visible Then
                        xWBk.Names.Item(i).Delete()
                    End If
                Next
            End If

            '关于隐藏工作表
            For Each sheet2 In xWBk.Sheets
                ' Like with * matches every name that starts with the marker, so only sheets
                ' renamed above are deleted; DisplayAlerts is set again before each delete so no
                ' confirmation appears.
                If sheet2.name Like "delsheettsbdsheet*" Then
                    xApp.DisplayAlerts = False
                    sheet2.Delete()
                End If
            Next
            ' Save errors go to eerror again, so a workbook that cannot be saved stops the run.
            On Error GoTo eerror
            xWBk.Save()
            xWBk.Close()
        Next
        ' Errors are ignored in the finishing steps so Excel is still quit and the messages are
        ' still shown.
        On Error Resume Next

        If stophbbz = True Then
            xWBk.Close()
        End If
        MsgBox("你选择的文件宏已清除完毕！", MsgBoxStyle.Information, "Excel合并精灵")
        jdlabel2.Text = "宏清除完毕！"
        Shell(Application.StartupPath & "\vbanorun.exe", AppWinStyle.NormalFocus)
        xApp.Quit()
        pubthread.Abort()

        Exit Sub
eerror:
        Dim strerror As String
        ' The error text is built line by line, with blank lines between items, and shown in one
        ' critical message box.
        strerror = "     当你看到该提示时，可能是以下原因造成的：     " & vbCrLf & vbCrLf
        strerror = strerror & "     1、你选择的Excel 文件可能不是有效的 Excel 文件。    " & vbCrLf & vbCrLf
        strerror = strerror & "     2、你安装的Excel可能是精简版而否完整版。     " & vbCrLf & vbCrLf
        strerror = strerror & "     3、你的设置可能问题。     " & vbCrLf & vbCrLf
        strerror = strerror & "     问题解决：     " & vbCrLf & vbCrLf
        strerror = strerror & "     1、请把你的文件发给软件作者分析具体原因。     " & vbCrLf & vbCrLf
        strerror = strerror & "     2、你也可以重新设置再试试。     "
        MsgBox(strerror, vbCritical, "Excel合并精灵")
        ' xApp is Nothing when the failure came before Excel was created, so Quit is guarded.
        If xApp IsNot Nothing Then xApp.Quit()
        Shell(Application.StartupPath & "\vbanorun.exe", AppWinStyle.NormalFocus)
        pubthread.Abort()
    End Sub

    Private Sub LinkLabel1_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel1.LinkClicked
        ' Opens the link in the default browser through the shell.
        Process.Start("http://shop.example")
    End Sub
End Class
End Namespace
