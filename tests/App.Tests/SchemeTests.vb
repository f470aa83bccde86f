' The scheme buttons of the settings panel, on the data files beside the program (restored after each test).
Public Class SchemeTests
    Implements IDisposable

    ''' <summary>
    ''' The scheme files are read and written beside the running program, so the tests change real
    ''' data and must put it back.
    ''' </summary>
    Private ReadOnly dir As String = Application.StartupPath
    Private ReadOnly kept As New Dictionary(Of String, String)

    ''' <summary>
    ''' Snapshots the three files for each test; ReadAllText throws if one is missing, so these
    ''' tests need all three present.
    ''' </summary>
    Public Sub New()
        For Each name As String In {"szk.z", "curhbsz.ini", "默认设置.ini"}
            kept(name) = File.ReadAllText(Path.Combine(dir, name))
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each pair In kept
            File.WriteAllText(Path.Combine(dir, pair.Key), pair.Value)
        Next
        ' Only the scheme files that tests here create are deleted; the others are restored from
        ' kept.
        File.Delete(Path.Combine(dir, "月报.ini"))
        File.Delete(Path.Combine(dir, "年报.ini"))
    End Sub

    <Fact>
    Public Sub SaveThenChooseLoadsTheSchemeApplyAndDelete()
        Using f As main = Window.Open(), d As New Dialogs()
            f.fkhbradio.Checked = True
            f.oshb.Checked = True
            f.hbstartrow.Text = "3,2"
            f.Combo1.SelectedIndex = 4
            f.hbszradio.Checked = True
            f.yespassradio.Checked = True
            f.passwordtext.Text = "pw"
            f.hbfilename.Text = "月报合并"
            f.szcom.Text = "月报"
            ' Saving appends the name to szk.z after a CRLF and writes the panel's settings to
            ' 月报.ini, whose hbfsop value reflects the options set above.
            Window.Handle(f, "Button11_Click")
            Assert.Equal("月报 方案保存成功！", d.Messages.Last())
            Assert.Equal("默认设置" & vbCrLf & "月报", File.ReadAllText(Path.Combine(dir, "szk.z")))
            Assert.Equal("2", GetINI("hbsz", "hbfsop", "", Path.Combine(dir, "月报.ini")))

            ' Clearing the selection first makes each later SelectedItem a change that loads that
            ' scheme; 默认设置 loads hzhbradio, 月报 the settings saved here.
            f.szcom.SelectedIndex = -1
            f.szcom.SelectedItem = "默认设置"
            Assert.True(f.hzhbradio.Checked)
            f.szcom.SelectedItem = "月报"
            Assert.True(f.fkhbradio.Checked)
            Assert.True(f.oshb.Checked)
            Assert.Equal("3,2", f.hbstartrow.Text)
            Assert.Equal(4, f.Combo1.SelectedIndex)
            Assert.True(f.hbszradio.Checked)
            Assert.Equal("pw", f.passwordtext.Text)
            Assert.Equal("月报合并", f.hbfilename.Text)

            ' Applying records 月报 as the current scheme in curhbsz.ini, which the next window
            ' reads at start.
            Window.Handle(f, "Button12_Click")
            Assert.Equal("月报", GetINI("curhbfa", "hbfa", "", Path.Combine(dir, "curhbsz.ini")))
        End Using
        ' The new window opens with 月报 loaded; Yes answers the delete confirmation.
        Using f As main = Window.Open(), d As New Dialogs("Yes")
            Assert.True(f.fkhbradio.Checked)
            Assert.Contains("月报", f.szcom.Items.Cast(Of String)())
            Window.Handle(f, "Button3_Click_1")
            Assert.Equal("确实要删除 月报 方案吗?", d.Messages(0))
            Assert.False(File.Exists(Path.Combine(dir, "月报.ini")))
            ' Deleting removes the name's line from szk.z and its ini file, and makes 默认设置 current
            ' again.
            Assert.Equal("默认设置", File.ReadAllText(Path.Combine(dir, "szk.z")))
            Assert.Equal("默认设置", GetINI("curhbfa", "hbfa", "", Path.Combine(dir, "curhbsz.ini")))
            Assert.DoesNotContain("月报", f.szcom.Items.Cast(Of String)())
        End Using
    End Sub

    <Fact>
    Public Sub EmptyNameDefaultSchemeOverwriteAndAMissingFileAreChecked()
        ' 旧方案 is listed but has no ini file, which drives the missing-file path below.
        File.WriteAllText(Path.Combine(dir, "szk.z"), "默认设置" & vbCrLf & "旧方案")
        Using f As main = Window.Open(), d As New Dialogs("OK", "OK", "OK", "No", "OK", "Yes")
            Window.Handle(f, "szbt_Click")
            Window.Handle(f, "Button2_Click_1")
            Assert.Equal("", f.szcom.Text)
            ' A name of only spaces is refused like an empty one.
            f.szcom.Text = " "
            Window.Handle(f, "Button11_Click")
            f.szcom.Text = "默认设置"
            Window.Handle(f, "Button3_Click_1")
            Assert.True(File.Exists(Path.Combine(dir, "默认设置.ini")))
            f.hbfilename.Text = "另一个名字"
            ' The overwrite prompt is answered No, so the default file keeps its snapshot text.
            Window.Handle(f, "Button11_Click")
            Assert.Equal(kept("默认设置.ini"), File.ReadAllText(Path.Combine(dir, "默认设置.ini")))
            ' A listed scheme whose file is gone is offered for deletion.
            f.szcom.SelectedItem = "旧方案"
            Assert.Equal({"请修改各项设置后，输入方案名称并保存方案，如果要使用新方案请点击应用方案。", "请输入方案名称!", "默认设置方案禁止删除!", "默认设置方案已经存在,是否覆盖?",
                          "旧方案方案文件不存", "确实要删除 旧方案 方案吗?"}, d.Messages.Take(6).ToArray())
            Assert.Equal("默认设置", File.ReadAllText(Path.Combine(dir, "szk.z")))
            Assert.DoesNotContain("旧方案", f.szcom.Items.Cast(Of String)())
        End Using
    End Sub

    <Fact>
    Public Sub DeleteTakesOnlyTheWholeLineOfTheName()
        ' 月报 is the tail of 新月报 and 年报 the start of 年报表, so a substring match would cut the wrong
        ' line.
        File.WriteAllText(Path.Combine(dir, "szk.z"), "默认设置" & vbCrLf & "新月报" & vbCrLf & "月报" & vbCrLf & "年报表" & vbCrLf & "年报")
        ' Real files make both deletes go through the confirmation path, not the missing-file one.
        File.Copy(Path.Combine(dir, "默认设置.ini"), Path.Combine(dir, "月报.ini"), True)
        File.Copy(Path.Combine(dir, "默认设置.ini"), Path.Combine(dir, "年报.ini"), True)
        Using f As main = Window.Open()
            ' 月报 is also the tail of 新月报, followed by a line break.
            f.szcom.SelectedItem = "月报"
            Using d As New Dialogs("Yes")
                Window.Handle(f, "Button3_Click_1")
            End Using
            Assert.Equal("默认设置" & vbCrLf & "新月报" & vbCrLf & "年报表" & vbCrLf & "年报", File.ReadAllText(Path.Combine(dir, "szk.z")))
            ' The last entry 年报 is also the start of 年报表.
            f.szcom.SelectedItem = "年报"
            Using d As New Dialogs("Yes")
                Window.Handle(f, "Button3_Click_1")
            End Using
            ' The last entry goes with the CRLF before it, leaving no trailing break.
            Assert.Equal("默认设置" & vbCrLf & "新月报" & vbCrLf & "年报表", File.ReadAllText(Path.Combine(dir, "szk.z")))
        End Using
    End Sub

    <Fact>
    Public Sub OverwriteStoppedForAMissingColumnKeepsTheSchemeLoadable()
        ' OK for the first save, Yes to overwrite, OK for the missing start column.
        Using f As main = Window.Open(), d As New Dialogs("OK", "Yes", "OK")
            f.szcom.Text = "月报"
            Window.Handle(f, "Button11_Click")
            f.dygszljradio.Checked = True
            ' No start column is chosen for this mode, so the second save is stopped.
            f.Combo3.SelectedIndex = -1
            Window.Handle(f, "Button11_Click")
            Assert.Equal("请设置单元格数值/数据汇总合并的起始列！", d.Messages.Last())
            f.szcom.SelectedIndex = -1
            ' Reloading still gives the first save's settings, so the stopped overwrite left
            ' 月报.ini intact.
            f.szcom.SelectedItem = "月报"
            Assert.True(f.hzhbradio.Checked)
        End Using
    End Sub
End Class
