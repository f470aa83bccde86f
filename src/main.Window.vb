' Runs the main window: the custom minimize and close buttons, hover images, dragging the window
' by its body, and switching which of six panels is visible. main_Load checks a stored
' registration code against a hardware serial and fills the column-letter combo boxes. The first
' main_Activated loads the scheme list and copies every merge setting of the current scheme from
' its INI file into the controls. The firstrun flag links the two: Load sets it and the first
' Activated clears it, so later activations keep user edits. bFormDragging and oPointClicked are
' shared by the MouseDown, MouseMove and MouseUp handlers.
Imports System.IO
Namespace ExcelMerge
Partial Public Class main
    Inherits System.Windows.Forms.Form

    Private Sub minibutton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles minibutton.Click
        Me.WindowState = FormWindowState.Minimized
    End Sub
    ''' <summary>
    ''' Sets the hover image; it stays until main_MouseMove puts back the normal image once the
    ''' pointer is over the form itself.
    ''' </summary>
    Private Sub minibutton_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles minibutton.MouseMove
        minibutton.Image = My.Resources.最小化按钮2
    End Sub

    Private Sub main_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        Dim strii As String
        Dim str1 As String
        Dim str2 As String
        Dim str3 As String
        Dim strcshb As String
        Dim filename As String
        Dim vname As String
        ' Activated fires on every return to the window, but the settings are restored only once.
        ' This relies on main_Load having set firstrun and filled the combo boxes that the
        ' SelectedIndex assignments below index into.
        If firstrun = False Then Exit Sub
        firstrun = False
        ' The scheme list is read with the system default ANSI code page. The first line is added
        ' before the loop, so every line, including the first, becomes one item; an empty file
        ' gives none.
        Dim sr1 As New StreamReader(Application.StartupPath & "\" & "szk.z", System.Text.Encoding.Default)
        szcom.Items.Clear()
        str1 = ""
        str1 = sr1.ReadLine
        If str1 IsNot Nothing Then szcom.Items.Add(str1)
        Do While sr1.EndOfStream = False
            str1 = sr1.ReadLine
            szcom.Items.Add(str1)
        Loop
        sr1.Close()

        ' curhbsz.ini only names the current scheme; the scheme's settings live in a separate
        ' "<name>.ini" beside the executable.
        filename = Application.StartupPath & "\" & "curhbsz.ini"
        vname = GetINI("curhbfa", "hbfa", "", filename)
        szcom.Text = vname

        ' When the scheme file is missing, the handler exits before killinit, so no control is
        ' changed. firstrun is already False, so the load is not retried on a later activation.
        If System.IO.File.Exists(Application.StartupPath & "\" & vname & ".ini") = False Then
            MsgBox("当前方案文件出错，请删除后重新设置!", MsgBoxStyle.Critical, "示例工作室")
            Exit Sub
        End If

        killinit()

        filename = Application.StartupPath & "\" & vname & ".ini"

        strcshb = GetINI("hbsz", "hbfsop", "", filename)  '读出合并方式

        ' hbfsop must be numeric, because CLng throws on an empty or non-numeric entry. The value
        ' is trimmed and parsed again for each test, and a value outside 1 to 10 leaves every mode
        ' radio as it was.
        If CLng(LTrim(RTrim(strcshb))) = 1 Then
            hzhbradio.Checked = True
        End If

        If CLng(LTrim(RTrim(strcshb))) = 2 Then
            fkhbradio.Checked = True
        End If

        If CLng(LTrim(RTrim(strcshb))) = 3 Then
            dwjhbradio.Checked = True
        End If
        If CLng(LTrim(RTrim(strcshb))) = 4 Then
            gzbhzradio.Checked = True
        End If
        If CLng(LTrim(RTrim(strcshb))) = 5 Then
            dygszljradio.Checked = True
        End If
        If CLng(LTrim(RTrim(strcshb))) = 6 Then
            dygsjljradio.Checked = True
        End If
        If CLng(LTrim(RTrim(strcshb))) = 7 Then
            jdlhbradio.Checked = True
        End If
        If CLng(LTrim(RTrim(strcshb))) = 8 Then
            znlhbradio.Checked = True
        End If
        If CLng(LTrim(RTrim(strcshb))) = 9 Then
            gjzdygsz.Checked = True
        End If
        If CLng(LTrim(RTrim(strcshb))) = 10 Then
            gjzdyglj.Checked = True
        End If

        ' Only modes 5, 6, 9 and 10 store a cell range. A stored row of "0" is shown as an empty
        ' box rather than as 0.
        If CLng(LTrim(RTrim(strcshb))) = 5 Or CLng(LTrim(RTrim(strcshb))) = 6 Or CLng(LTrim(RTrim(strcshb))) = 9 Or CLng(LTrim(RTrim(strcshb))) = 10 Then

            strii = GetINI("hbsz", "cellhzcolstart", "", filename)
            ' The stored number is a list index into the letters built in main_Load. For example,
            ' 0 selects "A" and 27 selects "AB".
            Combo3.SelectedIndex = CLng(LTrim(RTrim(strii)))
            strii = GetINI("hbsz", "cellhzcolend", "", filename)
            Combo4.SelectedIndex = CLng(LTrim(RTrim(strii)))
            str2 = GetINI("hbsz", "cellhzrowstart", "", filename)
            If str2 = "0" Then
                dygszsjstartrow.Text = ""
            Else
                dygszsjstartrow.Text = str2
            End If
            str3 = GetINI("hbsz", "cellhzrowend", "", filename)
            If str3 = "0" Then
                dygszsjendrow.Text = ""
            Else
                dygszsjendrow.Text = str3
            End If
        End If

        strcshb = GetINI("hbsz", "hbsheetop", "", filename)  '工作表选项
        ' Sheet options are compared as raw strings, unlike the trimmed numeric tests above, so a
        ' value with surrounding spaces matches none of them. Options 4 and 5 both read the same
        ' hbsheetzd key into their own text box.
        If strcshb = "1" Then
            jshb.Checked = True
        End If
        If strcshb = "2" Then
            oshb.Checked = True
        End If
        If strcshb = "3" Then
            allhb.Checked = True
        End If
        If strcshb = "4" Then
            zdhb1.Checked = True
            zdhbtext1.Text = GetINI("hbsz", "hbsheetzd", "", filename)
        End If
        If strcshb = "5" Then
            zdhb2.Checked = True
            zdhbtext2.Text = GetINI("hbsz", "hbsheetzd", "", filename)
        End If

        strcshb = GetINI("hbsz", "hbcol", "", filename)  '读出默认合并列
        ' A negative stored column selects index 255, the last entry ("IV") of the 256-item list.
        If CLng(LTrim(RTrim(strcshb))) >= 0 Then
            Combo1.SelectedIndex = CLng(LTrim(RTrim(strcshb))) '读出默认合并列
        Else
            Combo1.SelectedIndex = 255 '读出默认合并列
        End If

        strcshb = GetINI("hbsz", "hbrowstart", "", filename)  '读出默认合并列开始行
        ' Defaults for values that are not positive: the start row becomes 1, the end row 0, and
        ' the per-rows box is left empty.
        If CLng(LTrim(RTrim(strcshb))) > 0 Then
            hbstartrow.Text = strcshb
        Else
            hbstartrow.Text = "1"
        End If

        strcshb = GetINI("hbsz", "hbrowend", "", filename)  '读出默认合并列结束行
        If CLng(LTrim(RTrim(strcshb))) > 0 Then
            hbendrow.Text = strcshb
        Else
            hbendrow.Text = "0"
        End If

        strcshb = GetINI("hbsz", "hbrowfor", "", filename)  '读出默认合并列每?行
        If CLng(LTrim(RTrim(strcshb))) > 0 Then
            hbprorow.Text = strcshb
        Else
            hbprorow.Text = ""
        End If

        strcshb = GetINI("hbsz", "hbrowemptynum", "", filename)  '读出默认连续空行数
        ' The stored count is used directly as the list index, and -1 clears the selection.
        If CLng(LTrim(RTrim(strcshb))) >= 0 Then
            Combo2.SelectedIndex = CLng(LTrim(RTrim(strcshb)))
        Else
            Combo2.SelectedIndex = -1
        End If

        strcshb = GetINI("hbsz", "hbnrop", "", filename)  '读出默认前面插入项目对字段最前面加字符
        If CLng(LTrim(RTrim(strcshb))) = 1 Then
            hbnrradio.Checked = True
        End If
        If CLng(LTrim(RTrim(strcshb))) = 2 Then
            hbgsradio.Checked = True
        End If
        If CLng(LTrim(RTrim(strcshb))) = 3 Then
            hbszradio.Checked = True
        End If
        If CLng(LTrim(RTrim(strcshb))) = 4 Then
            hbgssradio.Checked = True
        End If
        If CLng(LTrim(RTrim(strcshb))) = 5 Then
            hbbkradio.Checked = True
        End If

        strcshb = GetINI("hbsz", "selfilepath", "", filename)  '读保存目录
        If LTrim(RTrim(strcshb)) <> "" Then
            hbsavedir.Text = strcshb

        End If

        strcshb = GetINI("hbsz", "hbfilename", "", filename)  '读保存文件名
        If LTrim(RTrim(strcshb)) <> "" Then
            hbfilename.Text = strcshb

        End If

        strcshb = GetINI("hbsz", "hbpassword", "", filename)  '读保存密码
        ' An all-blank password selects the no-password option; any other value selects the
        ' password option and is placed in the text box as stored, untrimmed.
        If LTrim(RTrim(strcshb)) = "" Then
            nopassradio.Checked = True
        Else
            yespassradio.Checked = True
            passwordtext.Text = strcshb
        End If

        strcshb = GetINI("hbsz", "hbwcactionop", "", filename)  ' 合并 完成设置
        ' Only 1 selects opening the result; any other numeric value selects the other completion
        ' radio.
        If CLng(LTrim(RTrim(strcshb))) = 1 Then
            hbwcopen.Checked = True

        Else
            hbwcshutdown.Checked = True
        End If

    End Sub

    ''' <summary>
    ''' Moving over the form background restores the normal image of every button, undoing the hover
    ''' images set by each button's own MouseMove.
    ''' </summary>
    Private Sub main_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseMove
        minibutton.Image = My.Resources.最小化按钮1
        closebutton.Image = My.Resources.关闭按钮1
        hbbt.Image = My.Resources.合并按钮1
        szbt.Image = My.Resources.设置按钮1
        zcbt.Image = My.Resources.注册按钮1
        clearbt.Image = My.Resources.清除宏按钮
        helpbt.Image = My.Resources.帮助按钮1
        fgbt.Image = My.Resources.分割按钮1

        selfilelb.Image = My.Resources.选择文件1
        selfolder.Image = My.Resources.选择文件夹
        starthb.Image = My.Resources.开始合并1
        stophb.Image = My.Resources.停止合并1
        seldirbt.Image = My.Resources.保存文件夹1
        Button4.Image = My.Resources.生成注册文件1
        Button5.Image = My.Resources.导入授权文件1
        Button1.Image = My.Resources.导出授权文件1
        Button7.Image = My.Resources.选择文件11
        Button6.Image = My.Resources.开始清除宏病毒1
        moveup.Image = My.Resources.上移1
        delitem.Image = My.Resources.删除1
        movedown.Image = My.Resources.下移1
        delall.Image = My.Resources.删除全部1
        If bFormDragging Then
            ' The pointer's screen position, minus the offset of the original click, gives the new
            ' window position. Example: click at client (10,5), pointer now at screen (300,200),
            ' CaptionHeight 23 and border height 1 give a location of (290, 171).
            Dim oTmpLocation As Point = Me.PointToScreen(New Point(e.X, e.Y))
            oTmpLocation.Offset(oPointClicked.X * -1, (oPointClicked.Y + SystemInformation.CaptionHeight + SystemInformation.BorderSize.Height) * -1)
            Me.Location = oTmpLocation
        End If

    End Sub

    Private Sub closebutton_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles closebutton.MouseMove
        closebutton.Image = My.Resources.关闭按钮2
    End Sub
    ''' <summary>
    ''' End stops the whole process at once, without the normal form closing events.
    ''' </summary>
    Private Sub closebutton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles closebutton.Click
        End
    End Sub

    Private Sub main_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim i As Integer
        Dim ha1 As Integer
        Dim filename As String


        Dim str1 As String
        Dim str3 As String

        Dim sn As String
        Dim keysn As String
        Dim snres As Integer
        ' Armed here so that the first Activated event, which follows Load, restores the scheme
        ' settings.
        firstrun = True
        ha1 = SoftKey.FindPort(0, keysn)

        filename = Application.StartupPath & "\" & "zchardware.ini"
        str1 = GetINI("zchardware", "hardware", "", filename)  '读出zchardware.ini中的zchardware项目
        ' zchardware.ini picks which source gethardwaresn reads. For any value other than 1, 2 or
        ' 3, sn stays Nothing when it is compared below.
        If str1 = "1" Then
            sn = gethardwaresn(1)
        End If
        If str1 = "2" Then
            sn = gethardwaresn(2)
        End If
        If str1 = "3" Then
            ' A nonzero FindPort result shows a message, but loading still continues and option
            ' 3's serial is read anyway.
            If ha1 <> 0 Then
                MsgBox("没有插入加密狗，请插入加密狗后再试！", MsgBoxStyle.Information, "示例工作室")
            End If
            sn = gethardwaresn(3)
        End If

        Dim filename2 As String
        filename2 = Environment.SystemDirectory & "\exwb\" & "excelreg.z"
        If System.IO.File.Exists(filename2) = True Then

            ' Blanks and all CR and LF characters are removed, so a code saved with line breaks
            ' still matches. StrComp returns 0 only for equal strings.
            str3 = LTrim(RTrim(IO.File.ReadAllText(filename2)))
            str3 = Replace(str3, vbCr, "")
            str3 = Replace(str3, vbLf, "")
            snres = StrComp(jm(sn), str3)
            If snres <> 0 Then
                zcts.Text = "(未注册)"
            Else : zcts.Text = "(已注册)"
            End If
        Else
            zcts.Text = "(未注册)"
        End If
        ' Panel1 is the starting panel. The tab handlers below each show exactly one of Panel1 to
        ' Panel6.
        Panel1.Visible = True
        Panel2.Visible = False
        Panel3.Visible = False
        Panel4.Visible = False
        Panel5.Visible = False
        Panel6.Visible = False

        Dim str As String
        Dim str4 As String
        Dim str5 As String

        Dim n As Integer
        Dim n1 As Integer

        ' The first pass adds the 26 single letters A to Z to all five combo boxes, leaving n at
        ' 26.
        n = 0
        str4 = "A"
        n1 = 1
        Do While n1 <= 26
            n = n + 1
            Combo1.Items.Add(str4)
            Combo2.Items.Add(str4)
            Combo3.Items.Add(str4)
            Combo4.Items.Add(str4)
            fggjzl.Items.Add(str4)
            str4 = ChrW(AscW(str4) + 1)
            n1 = n1 + 1
        Loop

        str = "A"
        str5 = "A"
        ' The second pass adds two-letter names AA, AB and so on. n caps the list at 256 items, so
        ' it stops after IV: 26 + 8×26 + 22.
        For i = 0 To 25
            For i1 As Integer = 0 To 25
                str4 = ChrW(AscW(str) + i)
                str5 = ChrW(AscW(str) + i1)

                ' GoTo leaves both loops at once; an Exit For would end only the inner loop.
                If n >= 256 Then GoTo lb1

                n = n + 1
                Combo1.Items.Add(str4 + str5)
                Combo2.Items.Add(str4 + str5)
                Combo3.Items.Add(str4 + str5)
                Combo4.Items.Add(str4 + str5)
                fggjzl.Items.Add(str4 + str5)

            Next
        Next

lb1:
    End Sub

    ''' <summary>
    ''' Stores the click point in client coordinates; main_MouseMove moves the window until MouseUp
    ''' clears the flag.
    ''' </summary>
    Private Sub main_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDown
        bFormDragging = True
        oPointClicked = e.Location
    End Sub

    Private Sub main_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseUp
        bFormDragging = False
    End Sub

    Private Sub hbbt_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles hbbt.Click


        ' btback is placed 2 pixels up and left of the chosen button so that it frames that button
        ' as the active tab.
        btback.Top = hbbt.Top - 2
        btback.Left = hbbt.Left - 2

        Panel1.Visible = True
        Panel2.Visible = False
        Panel3.Visible = False
        Panel4.Visible = False
        Panel5.Visible = False
        Panel6.Visible = False
    End Sub

    Private Sub hbbt_MouseMove(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles hbbt.MouseMove
        hbbt.Image = My.Resources.合并按钮2
    End Sub

    Private Sub szbt_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles szbt.Click

        btback.Top = szbt.Top - 2
        btback.Left = szbt.Left - 2

        Panel1.Visible = False
        Panel2.Visible = True
        Panel3.Visible = False
        Panel4.Visible = False
        Panel5.Visible = False
        Panel6.Visible = False
    End Sub

    Private Sub szbt_MouseMove(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles szbt.MouseMove
        szbt.Image = My.Resources.设置按钮2

    End Sub

    Private Sub zcbt_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles zcbt.Click


        btback.Top = zcbt.Top - 2
        btback.Left = zcbt.Left - 2

        Panel1.Visible = False
        Panel2.Visible = False
        Panel3.Visible = True
        Panel4.Visible = False
        Panel5.Visible = False
        Panel6.Visible = False
    End Sub

    Private Sub zcbt_MouseMove(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles zcbt.MouseMove

        zcbt.Image = My.Resources.注册按钮2
    End Sub
End Class
End Namespace
