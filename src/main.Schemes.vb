' Saves, loads, applies and deletes named merge-setting schemes for the form. Each scheme is an
' .ini file named after the scheme in the application folder, written through WriteINI and read
' through GetINI under the section hbsz. The file szk.z keeps the scheme names, one per
' CRLF-separated line, and szcom lists them. Save and load use the same numeric codes for each
' group of radio buttons, so the two handlers must change together. Applying a scheme only records
' its name in curhbsz.ini. Deleting one removes its file, its index line and its list entry, and
' makes 默认设置 current.
Namespace ExcelMerge
Partial Public Class main
    Inherits System.Windows.Forms.Form

#Region "合并设置-方案管理"

    ''' <summary>
    ''' Saves the current form settings as the scheme named in szcom. Each key is written to the
    ''' .ini as soon as its check passes, so a save stopped by a later check (file name, sheet
    ''' number or sheet name) leaves the earlier keys in the file. A retry then finds the file and
    ''' asks to overwrite, which is why the index update at the end also covers an existing file.
    ''' </summary>
    Private Sub Button11_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button11.Click

        Dim fa, tmp, szk, fan1, qsz As String
        Dim i As Long
        Dim schemeexists, szsrag As Boolean
        fa = Trim(szcom.Text)
        If fa = "" Then
            MsgBox("请输入方案名称!", MsgBoxStyle.Critical, "Excel合并精灵")
            szcom.Focus()
            Exit Sub
        End If
        schemeexists = False
        ' szk.z must already exist, because ReadAllText throws if it does not. qsz keeps the index
        ' as read, and szk is that index with the new name added as a last line: "A" CRLF "B" plus
        ' "C" becomes "A" CRLF "B" CRLF "C".
        szk = System.IO.File.ReadAllText(Application.StartupPath + "\szk.z", System.Text.Encoding.Default)
        qsz = szk
        szk = szk & vbCrLf & fa
        fan1 = Application.StartupPath + "\" + fa + ".ini"
        ' An existing .ini marks the scheme as already saved. Answering No leaves that file as it
        ' was, since nothing has been written yet.
        If IO.File.Exists(fan1) = True Then
            schemeexists = True
            If MsgBox(fa + "方案已经存在,是否覆盖?", MsgBoxStyle.YesNo + MsgBoxStyle.Question, "bellanix") = MsgBoxResult.No Then Exit Sub
        End If

        ' Cell range keys apply only to modes 5, 6, 9 and 10 (see the codes below). Both columns
        ' are required for all four modes, but the start and end rows are required only for 5 and
        ' 6. For 9 and 10 a blank row box is written as blank.
        If dygszljradio.Checked Or dygsjljradio.Checked Or gjzdygsz.Checked Or gjzdyglj.Checked Then
            If Combo3.SelectedIndex < 0 Then
                MsgBox("请设置单元格数值/数据汇总合并的起始列！", MsgBoxStyle.Critical, "Excel合并精灵")
                Exit Sub
            Else
                ' The column is stored as the combo index, not the column text, and loading sets
                ' SelectedIndex back from it.
                WriteINI("hbsz", "cellhzcolstart", Combo3.SelectedIndex, fan1)
            End If

            If Combo4.SelectedIndex < 0 Then
                MsgBox("请设置单元格数值/数据汇总合并的终止列！", MsgBoxStyle.Critical, "Excel合并精灵")
                Exit Sub
            Else
                WriteINI("hbsz", "cellhzcolend", Combo4.SelectedIndex, fan1)
            End If

            If LTrim(RTrim(dygszsjstartrow.Text)) = "" And (dygszljradio.Checked = True Or dygsjljradio.Checked = True) Then
                MsgBox("请设置单元格数值/数据汇总合并的起始行！", MsgBoxStyle.Critical, "Excel合并精灵")
                Exit Sub
            Else
                ' Row text is written untrimmed. Loading shows a stored "0" as an empty box.
                WriteINI("hbsz", "cellhzrowstart", dygszsjstartrow.Text, fan1)
            End If

            If LTrim(RTrim(dygszsjendrow.Text)) = "" And (dygszljradio.Checked = True Or dygsjljradio.Checked = True) Then
                MsgBox("请设置单元格数值/数据汇总合并的终止行！", MsgBoxStyle.Critical, "Excel合并精灵")
                Exit Sub
            Else
                WriteINI("hbsz", "cellhzrowend", dygszsjendrow.Text, fan1)
            End If

        End If

        ' hbfsop codes 1 to 10, one per radio button. The load handler maps the same numbers back,
        ' so both lists must change together. They are written after the cell range is checked, so
        ' a save stopped there leaves no mode 5, 6, 9 or 10 without its cell range keys.
        If hzhbradio.Checked = True Then WriteINI("hbsz", "hbfsop", "1", fan1) 'hbfsop合并方式：  1、汇总合并  2、分块合并 
        If fkhbradio.Checked = True Then WriteINI("hbsz", "hbfsop", "2", fan1)
        If dwjhbradio.Checked = True Then WriteINI("hbsz", "hbfsop", "3", fan1)
        If gzbhzradio.Checked = True Then WriteINI("hbsz", "hbfsop", "4", fan1)
        If dygszljradio.Checked = True Then WriteINI("hbsz", "hbfsop", "5", fan1)
        If dygsjljradio.Checked = True Then WriteINI("hbsz", "hbfsop", "6", fan1)
        If jdlhbradio.Checked = True Then WriteINI("hbsz", "hbfsop", "7", fan1)
        If znlhbradio.Checked = True Then WriteINI("hbsz", "hbfsop", "8", fan1)
        If gjzdygsz.Checked = True Then WriteINI("hbsz", "hbfsop", "9", fan1)
        If gjzdyglj.Checked = True Then WriteINI("hbsz", "hbfsop", "10", fan1)

        If jshb.Checked = True Then WriteINI("hbsz", "hbsheetop", "1", fan1)  'hbsheetop 合并表操作 1:仅合并第一张表，2:仅合并最后一张表，3：合并当前excel的全部表，4：合并指定序号的表,5:合并指定名称的表
        If oshb.Checked = True Then WriteINI("hbsz", "hbsheetop", "2", fan1)
        If allhb.Checked = True Then WriteINI("hbsz", "hbsheetop", "3", fan1)
        ' Codes 4 and 5 share the key hbsheetzd: 4 stores the text of zdhbtext1 and 5 the text of
        ' zdhbtext2. The other box is cleared, so the form shows only the value that was saved.
        If zdhb1.Checked = True Then
            WriteINI("hbsz", "hbsheetop", "4", fan1)
            If LTrim(RTrim(zdhbtext1.Text)) <> "" Then
                WriteINI("hbsz", "hbsheetzd", zdhbtext1.Text, fan1)
                zdhbtext2.Text = ""
            Else
                MsgBox("请设置自定义表序列号！", MsgBoxStyle.Critical, "Excel合并精灵")
                Exit Sub
            End If

        End If

        If zdhb2.Checked = True Then
            WriteINI("hbsz", "hbsheetop", "5", fan1)
            If Not LTrim(RTrim(zdhbtext2.Text)) = "" Then
                WriteINI("hbsz", "hbsheetzd", zdhbtext2.Text, fan1)
                zdhbtext1.Text = ""
            Else
                MsgBox("请设置自定义表名称！", MsgBoxStyle.Critical, "Excel合并精灵")
                Exit Sub
            End If
        End If

        If Combo1.SelectedIndex >= 0 Then
            ' Str puts a leading space before a non-negative number, so index 3 is stored as " 3",
            ' and loading trims it before CLng. With no column chosen, 255 is stored, meaning all
            ' columns are handled automatically.
            WriteINI("hbsz", "hbcol", Str(Combo1.SelectedIndex), fan1)
        Else
            WriteINI("hbsz", "hbcol", "255", fan1)
        End If


        'hbcol 合并列    hbrowstart 合并行起始    hbrowend 合并行结束     hbrowfor 合并行结束标识符  hbrowemptynum 合并行如果空行则跳行数
        'e.g.   hbcol=1     hbrowstart=1     hbrowend=100          hbrowfor=序号   hbrowemptynum=3
        'hbcol 为255 的话，表示所有列自动处理   hbcol =255 优先权高于 hbrowend
        'hbrowfor 和 hbrowend 只能启用一个。 如果 hbrowfor 和 hbrowend都启用的话，采用先到者为结束标识符号
        'hbrowfor 留空的话，hbrowend采用
        If LTrim(RTrim(hbstartrow.Text)) <> "" Then  'EXCEL每一列，从第hbrowstart行开始到以下任意一个条件
            ' Blank row settings get defaults: start row 1, end row 0 and end marker 0. Loading
            ' turns an end row of 0 back into "0" and an end marker of 0 or less into an empty
            ' box.
            WriteINI("hbsz", "hbrowstart", hbstartrow.Text, fan1)
        Else
            WriteINI("hbsz", "hbrowstart", "1", fan1)
        End If

        If LTrim(RTrim(hbendrow.Text)) <> "" Then  '1、到第hbrowend行
            WriteINI("hbsz", "hbrowend", hbendrow.Text, fan1)
        Else
            WriteINI("hbsz", "hbrowend", "0", fan1)
        End If

        If LTrim(RTrim(hbprorow.Text)) <> "" Then  '2、到出现hbrowfor时  
            WriteINI("hbsz", "hbrowfor", hbprorow.Text, fan1)
        Else
            WriteINI("hbsz", "hbrowfor", "0", fan1)
        End If


        ' Here the index is trimmed before writing, so index 2 is stored as "2". The value -1
        ' records that no empty-row count is chosen and is restored as no selection.
        If Combo2.SelectedIndex >= 0 Then  '3、到出现hbrowemptynum个空行时
            WriteINI("hbsz", "hbrowemptynum", LTrim(RTrim(Str(Combo2.SelectedIndex))), fan1)
        Else
            WriteINI("hbsz", "hbrowemptynum", "-1", fan1)
        End If


        If hbnrradio.Checked = True Then WriteINI("hbsz", "hbnrop", "1", fan1)
        If hbgsradio.Checked = True Then WriteINI("hbsz", "hbnrop", "2", fan1)
        If hbszradio.Checked = True Then WriteINI("hbsz", "hbnrop", "3", fan1)
        If hbgssradio.Checked = True Then WriteINI("hbsz", "hbnrop", "4", fan1)
        If hbbkradio.Checked = True Then WriteINI("hbsz", "hbnrop", "5", fan1)


        ' Only an empty string takes the C:\exceldata default. A path made of spaces is written as
        ' it is.
        If hbsavedir.Text <> "" Then
            WriteINI("hbsz", "selfilepath", hbsavedir.Text, fan1)
        Else
            WriteINI("hbsz", "selfilepath", "C:\exceldata", fan1)
        End If

        If LTrim(RTrim(hbfilename.Text)) <> "" Then
            WriteINI("hbsz", "hbfilename", hbfilename.Text, fan1)
        Else
            MsgBox("请设置合并保存的文件名！", MsgBoxStyle.Critical, "Excel合并精灵")
            Exit Sub
        End If

        ' No password is stored as a single space. Loading treats a value that trims to blank as
        ' no password, so this round-trips to nopassradio.
        If nopassradio.Checked = True Then
            WriteINI("hbsz", "hbpassword", " ", fan1)
        Else
            WriteINI("hbsz", "hbpassword", passwordtext.Text, fan1)
        End If

        If hbwcopen.Checked = True Then
            WriteINI("hbsz", "hbwcactionop", "1", fan1)
        Else
            WriteINI("hbsz", "hbwcactionop", "2", fan1)
        End If
        'hbwcactionop  是否打开完成后的文件 1:打开  2:不打开


        If schemeexists = False Then
            szcom.Items.Add(fa)
            System.IO.File.WriteAllText(Application.StartupPath + "\szk.z", szk, System.Text.Encoding.Default)
        Else
            szsrag = False
            For i = 0 To szcom.Items.Count - 1
                tmp = Trim(szcom.Items(i))
                If tmp = fa Then
                    szsrag = True
                    ' Setting i to Count ends the For loop after this pass, so the scan stops at
                    ' the first match.
                    i = szcom.Items.Count
                End If
            Next
            If szsrag = False Then
                szcom.Items.Add(fa)
                ' Only a whole line of the index counts as present ("A" is not found in "AB").
                If Not InStr(vbCrLf & qsz & vbCrLf, vbCrLf & fa & vbCrLf) > 0 Then
                    System.IO.File.WriteAllText(Application.StartupPath + "\szk.z", szk, System.Text.Encoding.Default)
                End If
            End If
        End If
        MsgBox(fa + " 方案保存成功！", MsgBoxStyle.Information, "Excel合并精灵")
    End Sub

    ''' <summary>
    ''' Records the scheme named in szcom as current in curhbsz.ini under curhbfa/hbfa and sets
    ''' firstrun. The name is not checked against the saved schemes, and an empty name is written as
    ''' it is.
    ''' </summary>
    Private Sub Button12_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button12.Click  '应用方案
        Dim fan1, fan2 As String

        firstrun = True
        fan1 = Application.StartupPath + "\" + "curhbsz.ini"
        fan2 = Trim(szcom.Text)
        WriteINI("curhbfa", "hbfa", fan2, fan1)
        MsgBox("已设置 " & fan2 & " 为当前方案！", MsgBoxStyle.Information, "Excel合并精灵")

    End Sub


    '新建方案
    Private Sub Button2_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        ' Only the name is cleared. All other controls keep their values, so a new scheme starts
        ' as a copy of what the form shows.
        szcom.Text = ""
        MsgBox("请修改各项设置后，输入方案名称并保存方案，如果要使用新方案请点击应用方案。", MsgBoxStyle.Information, "Excel合并精灵")

    End Sub

    '设置方案的时候，选择方案名称，从文件中读取出已经保存的设置
    Private Sub szcom_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles szcom.SelectedIndexChanged
        ' Loads the chosen scheme's .ini into the form. Each numeric key must read back as a
        ' number, because CLng throws on text such as an empty string. Codes outside the mapped
        ' ranges match no branch, so the matching radio, combo or text keeps whatever was shown
        ' before. The cell range fields likewise stay unchanged when the mode is not 5, 6, 9 or
        ' 10.
        Dim t1, fan1 As String

        t1 = szcom.Text
        fan1 = Application.StartupPath + "\" + t1 + ".ini"


        If Not IO.File.Exists(Application.StartupPath + "\" + t1 + ".ini") Then
            MsgBox(t1 & "方案文件不存", MsgBoxStyle.Critical, "Excel合并精灵")
            ' A missing file runs the delete handler for this name. That handler asks before
            ' removing the name from szk.z and the list, then makes 默认设置 current.
            Button3.PerformClick()
            Exit Sub
        Else
            t1 = GetINI("hbsz", "hbfsop", "", fan1) 'hbsz 合表设置
            If CLng(LTrim(RTrim(t1))) = 1 Then hzhbradio.Checked = True
            If CLng(LTrim(RTrim(t1))) = 2 Then fkhbradio.Checked = True
            If CLng(LTrim(RTrim(t1))) = 3 Then dwjhbradio.Checked = True
            If CLng(LTrim(RTrim(t1))) = 4 Then gzbhzradio.Checked = True
            If CLng(LTrim(RTrim(t1))) = 5 Then dygszljradio.Checked = True
            If CLng(LTrim(RTrim(t1))) = 6 Then dygsjljradio.Checked = True
            If CLng(LTrim(RTrim(t1))) = 7 Then jdlhbradio.Checked = True
            If CLng(LTrim(RTrim(t1))) = 8 Then znlhbradio.Checked = True
            If CLng(LTrim(RTrim(t1))) = 9 Then gjzdygsz.Checked = True
            If CLng(LTrim(RTrim(t1))) = 10 Then gjzdyglj.Checked = True


            ' This is the same mode set as the save check, and only these modes read the cell
            ' range keys.
            If CLng(LTrim(RTrim(t1))) = 5 Or CLng(LTrim(RTrim(t1))) = 6 Or CLng(LTrim(RTrim(t1))) = 9 Or CLng(LTrim(RTrim(t1))) = 10 Then

                t1 = GetINI("hbsz", "cellhzcolstart", "", fan1) 'hbsz 合表设置
                Combo3.SelectedIndex = CLng(LTrim(RTrim(t1)))


                t1 = GetINI("hbsz", "cellhzcolend", "", fan1) 'hbsz 合表设置
                Combo4.SelectedIndex = CLng(LTrim(RTrim(t1)))

                t1 = GetINI("hbsz", "cellhzrowstart", "", fan1) 'hbsz 合表设置
                If t1 = "0" Then
                    dygszsjstartrow.Text = ""
                Else
                    dygszsjstartrow.Text = t1
                End If

                t1 = GetINI("hbsz", "cellhzrowend", "", fan1) 'hbsz 合表设置
                If t1 = "0" Then
                    dygszsjendrow.Text = ""
                Else
                    dygszsjendrow.Text = t1
                End If
            End If

            t1 = GetINI("hbsz", "hbsheetop", "", fan1) 'hbsz 合表设置
            If t1 = "1" Then jshb.Checked = True  'hbsheetop 合并表操作 1:仅合并第一张表，2:仅合并最后一张表，3：合并当前excel的全部表，4：合并指定序号的表,5:合并指定名称的表
            If t1 = "2" Then oshb.Checked = True
            If t1 = "3" Then allhb.Checked = True
            If t1 = "4" Then
                zdhb1.Checked = True
                zdhbtext1.Text = GetINI("hbsz", "hbsheetzd", "", fan1)
            End If
            If t1 = "5" Then
                zdhb2.Checked = True
                zdhbtext2.Text = GetINI("hbsz", "hbsheetzd", "", fan1)
            End If

            t1 = GetINI("hbsz", "hbcol", "", fan1) 'hbsz 合表设置

            If CLng(LTrim(RTrim(t1))) >= 0 Then
                Combo1.SelectedIndex = CLng(LTrim(RTrim(t1)))
            Else
                Combo1.SelectedIndex = 255
            End If

            t1 = GetINI("hbsz", "hbrowstart", "", fan1)
            ' A start row of 0 or less is shown as 1, matching the save default.
            If CLng(LTrim(RTrim(t1))) > 0 Then
                hbstartrow.Text = t1
            Else
                hbstartrow.Text = "1"
            End If

            t1 = GetINI("hbsz", "hbrowend", "", fan1)
            If CLng(LTrim(RTrim(t1))) > 0 Then
                hbendrow.Text = t1
            Else
                hbendrow.Text = "0"
            End If

            t1 = GetINI("hbsz", "hbrowfor", "", fan1)
            If CLng(LTrim(RTrim(t1))) > 0 Then
                hbprorow.Text = t1
            Else
                hbprorow.Text = ""
            End If


            t1 = GetINI("hbsz", "hbrowemptynum", "", fan1)
            If CLng(LTrim(RTrim(t1))) >= 0 Then
                Combo2.SelectedIndex = CLng(LTrim(RTrim(t1)))
            Else
                Combo2.SelectedIndex = -1
            End If


            t1 = GetINI("hbsz", "hbnrop", "", fan1)
            If CLng(LTrim(RTrim(t1))) = 1 Then hbnrradio.Checked = True
            If CLng(LTrim(RTrim(t1))) = 2 Then hbgsradio.Checked = True
            If CLng(LTrim(RTrim(t1))) = 3 Then hbszradio.Checked = True
            If CLng(LTrim(RTrim(t1))) = 4 Then hbgssradio.Checked = True
            If CLng(LTrim(RTrim(t1))) = 5 Then hbbkradio.Checked = True

            t1 = GetINI("hbsz", "selfilepath", "", fan1)
            If LTrim(RTrim(t1)) <> "" Then
                hbsavedir.Text = t1
            End If

            t1 = GetINI("hbsz", "hbfilename", "", fan1)
            If LTrim(RTrim(t1)) <> "" Then
                hbfilename.Text = t1
            End If

            ' A password of a single space, as written for no password, trims to blank and selects
            ' nopassradio. In that case passwordtext is left unchanged.
            t1 = GetINI("hbsz", "hbpassword", "", fan1)  '新添加Password的设置项目
            If LTrim(RTrim(t1)) = "" Then
                nopassradio.Checked = True
            Else
                yespassradio.Checked = True
                passwordtext.Text = t1
            End If

            t1 = GetINI("hbsz", "hbwcactionop", "", fan1) 'hbwcactionop  是否打开完成后的文件 1:打开  2:不打开
            ' Any value other than 1 selects the not-open option, which matches code 2 from the
            ' save.
            If CLng(LTrim(RTrim(t1))) = 1 Then hbwcopen.Checked = True Else hbwcshutdown.Checked = True

        End If

    End Sub

    '删除方案
    Public Sub Button3_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click

        ' Deletes the scheme named in szcom: its line in szk.z, its .ini file and its list entry,
        ' then makes 默认设置 current. Blank names and 默认设置 itself are refused. A name with no
        ' whole-line match in szk.z leaves everything unchanged and shows no message.
        Dim sz, sz1, fan1 As String
        Dim schemeexists As Boolean

        sz = Trim(szcom.Text)
        If sz = "" Then
            MsgBox("请选择要删除的方案!", MsgBoxStyle.Critical, "Excel合并精灵")
            szcom.Focus()
            Exit Sub
        End If
        If sz = "默认设置" Then
            MsgBox("默认设置方案禁止删除!", MsgBoxStyle.Critical, "Excel合并精灵")
            szcom.Focus()
            Exit Sub
        End If

        If MsgBox("确实要删除 " & sz & " 方案吗?", MsgBoxStyle.YesNo + MsgBoxStyle.Question, "Excel合并精灵") = MsgBoxResult.No Then Exit Sub
        schemeexists = False
        sz1 = sz
        sz = sz & vbCrLf
        Dim szk2 As String
        Dim szk As String = System.IO.File.ReadAllText(Application.StartupPath + "\szk.z", System.Text.Encoding.Default)
        ' Only a whole line matches: "CRLF+name+CRLF" with a CRLF put before the list matches
        ' entries followed by another line. Otherwise, with a CRLF put after it, the same matches
        ' the last entry, which has no trailing CRLF.
        If InStr(vbCrLf & szk, vbCrLf & sz) > 0 Then
            ' Take szk = A CRLF B CRLF C and delete B. CRLF+szk is CRLF A CRLF B CRLF C. Replacing
            ' CRLF B CRLF with CRLF gives CRLF A CRLF C, and Mid from 3 drops the two added
            ' characters, leaving A CRLF C. Replace removes every such match, not only the first.
            szk2 = Mid(Replace(vbCrLf & szk, vbCrLf & sz, vbCrLf), 3)
            schemeexists = True
        Else
            If InStr(szk & vbCrLf, vbCrLf + sz1 + vbCrLf) > 0 Then
                ' Deleting C from the same list: A CRLF B CRLF C CRLF loses CRLF C CRLF, leaving A
                ' CRLF B with no trailing CRLF, the form a save appends to.
                szk2 = Replace(szk & vbCrLf, vbCrLf + sz1 + vbCrLf, "")
                schemeexists = True
            End If
        End If

        If schemeexists = True Then
            ' The .ini is removed before the index is rewritten. File.Delete does not throw when
            ' the file is already gone, so a scheme whose file is missing, as when called from the
            ' load handler, can still be dropped.
            System.IO.File.Delete(Application.StartupPath + "\" + sz1 + ".ini")
            szcom.Items.Remove(sz1)
            System.IO.File.WriteAllText(Application.StartupPath + "\szk.z", szk2, System.Text.Encoding.Default)
            MsgBox(sz & " 方案已经删除！", MsgBoxStyle.Information, "Excel合并精灵")
            firstrun = True

            ' The current scheme is reset to 默认设置 whether or not the deleted scheme was the
            ' current one.
            fan1 = Application.StartupPath + "\" + "curhbsz.ini"
            sz1 = "默认设置"
            szcom.Text = sz1
            WriteINI("curhbfa", "hbfa", sz1, fan1)
            MsgBox("已设置 " & sz1 & " 为当前方案！", MsgBoxStyle.Information, "Excel合并精灵")
        End If
    End Sub

#End Region


End Class
End Namespace
