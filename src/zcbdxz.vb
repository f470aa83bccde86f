' Saves the chosen hardware option to zchardware.ini beside the executable, then writes a
' registration request file to the desktop. The file holds the matching gethardwaresn value after
' it is passed through jmzcm.
Namespace ExcelMerge
Public Class zcbdxz

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        Dim filename As String
        Dim hardsn As String
        Dim outstr As String
        filename = Application.StartupPath & "\zchardware.ini"
        ' The ini value 1, 2 or 3 is the same number passed to gethardwaresn, so the stored choice
        ' and the request stay in step.
        If cpubd.Checked Then
            WriteINI("zchardware", "hardware", "1", filename)
            hardsn = gethardwaresn(1)
        Else
            If qtbd.Checked Then
                WriteINI("zchardware", "hardware", "2", filename)
                hardsn = gethardwaresn(2)
            End If
            ' This is tested separately from qtbd, so if both were checked, 3 would overwrite 2 in
            ' both the ini and hardsn.
            If jmgbd.Checked Then
                WriteINI("zchardware", "hardware", "3", filename)
                hardsn = gethardwaresn(3)
            End If
        End If
        outstr = Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory)
        ' The request file gets the jmzcm result, not the raw value.
        hardsn = jmzcm(hardsn)
        outstr = outstr & "\注册申请文件.wb"
        writearray(outstr, hardsn)
        outstr = "注册申请文件已在桌面上生成。"
        MsgBox(outstr, vbInformation, "Excel合并精灵")
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        ' Cancel closes the dialog without writing the ini or the request file.
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

End Class
End Namespace
