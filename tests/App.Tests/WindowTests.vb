''' <summary>
''' Checks what the main window shows after it starts, after clicks on its top buttons, and during a
''' mouse drag, using Window.Open and Window.Handle. Each test opens its own window in a Using
''' block, so it is disposed before the next test. One test empties the scheme list file next to the
''' program and writes it back in Finally, so later tests see the original list.
''' </summary>
Public Class WindowTests
    <Fact>
    Public Sub StartShowsDefaultSchemeOnMergePanel()
        Using f As main = Window.Open()
            Assert.False(firstrun)
            Assert.Equal("默认设置", f.szcom.Text)
            Assert.True(f.hzhbradio.Checked)
            Assert.True(f.allhb.Checked)
            Assert.Equal("1", f.hbstartrow.Text)
            Assert.Equal(25, f.Combo1.SelectedIndex)
            Assert.True(f.hbnrradio.Checked)
            Assert.True(f.hbwcopen.Checked)
            Assert.True(f.nopassradio.Checked)
            Assert.Equal("合并后的excel文件", f.hbfilename.Text)
            Assert.Equal("(未注册)", f.zcts.Text)
            Assert.True(f.Panel1.Visible)
            Assert.False(f.Panel2.Visible)
        End Using
    End Sub

    <Fact>
    Public Sub StartWithAnEmptySchemeListLoadsTheCurrentScheme()
        ' The list's text is read before it is emptied so it can be restored whatever the test
        ' does.
        Dim list As String = Path.Combine(Application.StartupPath, "szk.z"), kept As String = File.ReadAllText(list)
        File.WriteAllText(list, "")
        Try
            Using f As main = Window.Open()
                ' With no schemes listed the combo stays empty, yet the panel still shows the same
                ' values as the default scheme.
                Assert.Empty(f.szcom.Items)
                Assert.True(f.hzhbradio.Checked)
                Assert.Equal("合并后的excel文件", f.hbfilename.Text)
            End Using
        Finally
            ' A reader left open by a failed start is let go before the list is written back.
            GC.Collect()
            GC.WaitForPendingFinalizers()
            File.WriteAllText(list, kept)
        End Try
    End Sub

    <Fact>
    Public Sub TopButtonsShowTheirPanelWithTheHighlight()
        Using f As main = Window.Open()
            Dim buttons() As Label = {f.hbbt, f.szbt, f.zcbt, f.clearbt, f.helpbt, f.fgbt}
            Dim panels() As Panel = {f.Panel1, f.Panel2, f.Panel3, f.Panel4, f.Panel5, f.Panel6}
            ' Going from the last button to the first makes the first click move away from Panel1,
            ' which is shown at start.
            For i As Integer = 5 To 0 Step -1
                Window.Handle(f, buttons(i).Name & "_Click")
                For j As Integer = 0 To 5
                    Assert.Equal(i = j, panels(j).Visible)
                Next
                ' The highlight sits 2 pixels above and left of the clicked button.
                Assert.Equal(New Point(buttons(i).Left - 2, buttons(i).Top - 2), f.btback.Location)
            Next
        End Using
    End Sub

    <Fact>
    Public Sub DragMovesTheWindowUntilTheButtonIsReleased()
        Using f As main = Window.Open()
            Window.Handle(f, "main_MouseDown", New MouseEventArgs(MouseButtons.Left, 1, 10, 12, 0))
            Dim expected As Point = f.PointToScreen(New Point(110, 72))
            ' Pressed at (10,12) and moved to (110,72), the window's new location is the screen
            ' point of (110,72) minus (10,12), minus the caption and border height.
            expected.Offset(-10, -(12 + SystemInformation.CaptionHeight + SystemInformation.BorderSize.Height))
            Window.Handle(f, "main_MouseMove", New MouseEventArgs(MouseButtons.Left, 0, 110, 72, 0))
            Assert.Equal(expected, f.Location)
            Window.Handle(f, "main_MouseUp", New MouseEventArgs(MouseButtons.Left, 1, 110, 72, 0))
            ' Once released, a move with no button held must leave the window where it is.
            Window.Handle(f, "main_MouseMove", New MouseEventArgs(MouseButtons.None, 0, 300, 300, 0))
            Assert.Equal(expected, f.Location)
        End Using
    End Sub
End Class
