' Merges sheets from several Excel workbooks side by side into one new worksheet, and writes a
' per-file report to a second workbook. jdlhb first decides whether the run is registered by
' comparing jm of a hardware serial with the text of a file; that result, zcjcbool, later caps
' each copied sheet at 10 rows. It then checks the form options, prepares the save folder and
' starts Excel. It loops over every listed file and every sheet the options select, pasting each
' one to the right of what is already there, and stops early when stophbbz is set. At the end it
' saves both workbooks and either shows Excel or closes it, and it can also run a shutdown
' program.
Option Explicit On

Imports Microsoft.Office.Interop
Imports System.IO

Namespace ExcelMerge
Partial Public Class main
    Inherits System.Windows.Forms.Form

    Public Sub jdlhb()
        Dim xls As Excel.Application
        Dim xx As Long, i As Long, ii As Integer, fn As String, pd As Boolean
        Dim iCols, icolspage, icolsupward, icolsprefectperpage, icolsleast As Long
        Dim v As Integer
        Dim jg As Boolean, iexc As Integer
        Dim iss As Long, bgsavedir As String
        Dim bglines As Integer
        Dim uc As Long
        Dim fl, bgfn As String
        Dim jse, ini, regpath As String
        Dim hcjg As Integer
        Dim aftercd As String
        Dim sn As String
        Dim hbscheckhardware As String
        ' zcjcbool starts false, so a missing or unmatched registration file leaves the run
        ' unregistered.
        zcjcbool = False
        regpath = System.Environment.SystemDirectory & "\exwb\excelreg.z"
        ini = Application.StartupPath & "\zchardware.ini"
        ' The ini value picks which hardware serial goes into sn; for any value other than "1",
        ' "2" or "3", sn stays Nothing.
        hbscheckhardware = GetINI("zchardware", "hardware", "", ini)
        If hbscheckhardware = "1" Then '按CPU序列号
            sn = gethardwaresn(1)
        Else
            If hbscheckhardware = "2" Then '按主板序列号
                sn = gethardwaresn(2)
            End If
            If hbscheckhardware = "3" Then '按网卡序列号
                sn = gethardwaresn(3)
            End If
        End If
        If File.Exists(regpath) Then
            ' Spaces and line breaks are removed so that a file ending in a newline still matches;
            ' the comparison is binary, so letter case must match exactly.
            aftercd = LTrim(RTrim(File.ReadAllText(regpath)))
            aftercd = Replace(aftercd, vbCr, "")
            aftercd = Replace(aftercd, vbLf, "")
            hcjg = StrComp(jm(sn), aftercd, vbBinaryCompare)
            If hcjg <> 0 Then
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
        ' Custom selection needs non-empty text; constr turns it into zdhbtextstr, which the sheet
        ' loop searches for "@number@" or "@name@" tokens.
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
                zdhbtextstr = constr(zdhbtext1.Text)
            Else
                zdhbtextstr = constr(zdhbtext2.Text)
            End If
        End If

        If LTrim(RTrim(hbfilename.Text)) = "" Then
            MsgBox("请设置合并后的文件名！", MsgBoxStyle.Critical, "Excel合并精灵")
            kshbbtgroupenable()
            Exit Sub
        End If
        bgfn = LTrim(RTrim(hbfilename.Text))
        On Error GoTo errhandle0
        '判断设置文件保存目录，不存在则新建文件夹
        If LTrim(RTrim(hbsavedir.Text)) = "c:\exceldata" Then
            If Not Directory.Exists("c:\exceldata") Then
                Directory.CreateDirectory("c:\exceldata")
            Else
                If File.Exists("c:\exceldata\合并后的excel文件.xls") Then
                    File.Delete("c:\exceldata\合并后的excel文件.xls")
                End If
            End If
        Else
            Directory.CreateDirectory(hbsavedir.Text)
        End If

        MsgBox("合并过程中请不要启动Excel程序！", MsgBoxStyle.Information, "Excel合并精灵")
        Dim maxcolumns As Long
        Dim xlscns As Integer
        xls = New Excel.Application
        ' A version string such as "12.0" gives 12 through Val, so the column limit becomes 16384;
        ' older versions get 256. Each paste is checked against this limit.
        xlscns = Val(LTrim(RTrim(xls.Application.Version)))
        If xlscns >= 12 Then
            maxcolumns = 16384
        Else
            maxcolumns = 256
        End If

        ' A trailing backslash is added if missing, for example "d:\out" becomes "d:\out\", so
        ' that file names can be appended directly.
        If Mid(hbsavedir.Text, Len(hbsavedir.Text), 1) = "\" Then
            bgsavedir = hbsavedir.Text
        Else
            bgsavedir = hbsavedir.Text & "\"
        End If

        If Not Directory.Exists(bgsavedir) Then
            ' Paths of three characters or fewer, such as "c:\", are drive roots and are not
            ' created.
            If Len(bgsavedir) > 3 Then
                Directory.CreateDirectory(bgsavedir)
            End If
        End If

        fl = bgsavedir & LTrim(RTrim(hbfilename.Text))

        Dim nb, nb2 As Excel.Workbook, ns0, ns, sr As Excel.Worksheet, ra As Excel.Range
        Dim nbname As Excel.Workbook, sclname As String
        ' nb holds the merged sheet ns, and nb2 holds the report sheet ns0. Each file gets report
        ' row ii+2, first marked as failed and changed to success only after a paste.
        nb = xls.Workbooks.Add()
        ns = CType(nb.Sheets(1), Excel.Worksheet)

        nb2 = xls.Workbooks.Add() '建立报表
        ns0 = CType(nb2.Worksheets(1), Excel.Worksheet)
        nb2.Application.DisplayAlerts = False
        ns0.Cells(1, 1) = "文件名" : ns0.Cells(1, 2) = "合并结果"

        ' Alerts and link prompts are turned off so that opening and saving files do not stop on
        ' dialogs.
        xls.DisplayAlerts = False
        xls.AskToUpdateLinks = False
        pd = False
        iss = 0
        xx = 1
        icolsprefectperpage = 10
        uc = 0
        If zcjcbool = False Then
            MsgBox("软件未注册只能合并每个Excel文件的前" & Str(icolsprefectperpage) & "行，要想完整合并数据请注册正式版。", MsgBoxStyle.Information, "Excel合并精灵")
        End If
        Dim k As Long
        k = 1
        For ii = 0 To filelistbox.Items.Count - 1
            If stophbbz Then Exit For
            ' Keeps only the part after the last backslash, for example "d:\a\b.xls" becomes
            ' "b.xls".
            sclname = Mid(filelistbox.Items(ii), InStrRev(filelistbox.Items(ii), "\") + 1, Len(filelistbox.Items(ii)) - InStrRev(filelistbox.Items(ii), "\"))
            ns0.Cells(ii + 2, 1) = sclname : ns0.Cells(ii + 2, 2) = "失败"
            fn = filelistbox.Items(ii)
            filelistbox.SelectedIndex = ii
            ' With the password option, each file is opened read-only using the password text.
            If yespassradio.Checked = False Then
                nbname = xls.Workbooks.Open(fn) '以正常方式打开工作簿
            Else
                nbname = xls.Workbooks.Open(fn, ReadOnly:=1, Password:=passwordtext.Text)
            End If

            xls.Visible = False
            v = 0
            iexc = nbname.Sheets.Count
            i = 0
            jg = True
            If stophbbz Then Exit For
            iexc = iexc - i
            ' iexc is never decreased; the loop ends through the Exit While checks, and an empty
            ' sheet found below is skipped like a sheet the choice leaves out.
            While iexc > 0

                ' v is the 1-based sheet index. It is advanced before any filter, so each Continue
                ' While moves on to the next sheet.
                v = v + 1
                iss = iss + 1
                If v > nbname.Sheets.Count Then Exit While
                sr = CType(nbname.Sheets(v), Excel.Worksheet)
                sr.AutoFilterMode = False
                ' jshb keeps odd sheets (1, 3, 5…), and oshb keeps even ones. Str(v) gives " 3"
                ' for sheet 3, so it is trimmed before the "@3@" token is searched for in
                ' zdhbtextstr.
                If jshb.Checked = True Then
                    If v Mod 2 <> 0 Then
                        sr = CType(nbname.Sheets(v), Excel.Worksheet)
                    Else : Continue While
                    End If
                End If
                If oshb.Checked = True Then
                    If v Mod 2 = 0 Then
                        sr = CType(nbname.Sheets(v), Excel.Worksheet)
                    Else : Continue While
                    End If
                End If

                If zdhb1.Checked Then
                    If InStr(1, zdhbtextstr, "@" & RTrim(LTrim(Str(v))) & "@") > 0 Then
                        sr = CType(nbname.Sheets(v), Excel.Worksheet)
                    Else : Continue While
                    End If
                End If

                If zdhb2.Checked Then
                    If InStr(1, zdhbtextstr, "@" & sr.Name & "@") > 0 Then
                        sr = CType(nbname.Sheets(v), Excel.Worksheet)
                    Else : Continue While
                    End If
                End If

                If allhb.Checked Then
                    sr = CType(nbname.Sheets(v), Excel.Worksheet)
                End If

                If stophbbz Then GoTo DDD

                jdlabel.Text = "正在合并文件:" + filelistbox.Items(ii)

                icolspage = 0 : iCols = 0 : icolsupward = 0
                ' Find("*") matches any non-empty cell; Nothing means the sheet is empty, so it is
                ' skipped.
                ra = sr.Cells.Find("*", , , , , Excel.XlSearchDirection.xlNext)
                If IsNothing(ra) Then Continue While
                bglines = sr.UsedRange.Rows.Count
                ' The last row with content is found by searching backwards, which replaces the
                ' UsedRange count so that rows with formatting only are not copied.
                bglines = sr.UsedRange.Find("*", , , , , Excel.XlSearchDirection.xlPrevious).Row
                icolsupward = bglines
                If icolsupward <= 0 Then Exit While
                ' From here on, errors are ignored for the rest of the loop, until the handler is
                ' reset after DDD.
                On Error Resume Next
                ' This is the last used column of the source. For example, a UsedRange that starts
                ' at column 2 and spans 4 columns gives 2+4-1=5. Copying starts at column 1, so
                ' leading blank columns are kept.
                iCols = sr.UsedRange.Column + sr.UsedRange.Columns.Count - 1
                icolsleast = ns.UsedRange.Column + ns.UsedRange.Columns.Count - 1
                If zcjcbool = False Then
                    If icolsupward > icolsprefectperpage Then
                        icolsupward = icolsprefectperpage
                    End If
                End If

                ' Example with the 256-column limit: a target using 250 columns plus a source of
                ' 10 gives 260, which exceeds 256, so merging stops and the work so far is still
                ' saved at DDD.
                If icolsleast + iCols > maxcolumns Then
                    MsgBox("超过了Excel的最大列限制，合并终止！", MsgBoxStyle.Information, "Excel合并精灵")
                    nbname.Close()
                    GoTo DDD
                End If

                ' An empty new sheet still reports column 1 as used, so for the first file the
                ' offset is reset to 0 and the paste starts in column A. After a 5-column paste,
                ' the next sheet starts at column 6.
                If ii = 0 And icolsleast = 1 And IsNothing(ns.Cells.Find("*")) Then
                    icolsleast = 0
                End If

                ' Copies rows 1 to icolsupward and columns 1 to iCols into row 1 of the next free
                ' column block.
                sr.Range(sr.Cells(1, 1), sr.Cells(icolsupward, iCols)).Copy()
                ns.Paste(ns.Range(ns.Cells(1, icolsleast + 1), ns.Cells(1, icolsleast + iCols)))
2345:
                ns0.Cells(ii + 2, 2) = "成功"

            End While
            nbname.Close()
        Next

' Reached on the stop flag or the column limit; the current source workbook is closed here only for
' the stop flag (it may be closed already), and a failed save ends at ll22.
DDD:
        On Error Resume Next
        If stophbbz Then
            ' CutCopyMode is cleared so that the pending copy is released before the source
            ' closes.
            nbname.Application.CutCopyMode = False
            nbname.Close()
        End If
        ' Save failures go to ll22.
        On Error GoTo ll22

        ns0.Cells.EntireColumn.AutoFit()
        ' Saves nb, which holds ns, under the chosen name; the report is saved in the same folder.
        ns.SaveAs(fl)
        nb2.SaveAs(bgsavedir & "合并结果报告")
        nb2.Application.DisplayAlerts = True
        If hbwcopen.Checked Then
            ' When Excel is to be shown afterwards, more than the two workbooks being open is
            ' treated as a failure, and Excel is closed.
            If xls.Workbooks.Count > 2 Then
                MsgBox("文件合并保存遇到未知错误，建议设置合并内容为数值或安装Excel2003(包含Excel2003)以上版本再试！", MsgBoxStyle.Critical, "Excel合并精灵")
                jdlabel.Text = "合并意外中止！"
                xls.Quit()
                kshbbtgroupenable()
                Exit Sub
            End If
            nb.Application.DisplayAlerts = True
            xls.Visible = True
            jdlabel.Text = "合并成功完成！" : kshbbtgroupenable()
        Else
            jdlabel.Text = "合并成功完成！"
            If hbwcshutdown.Checked = True Then
                nb.Close()
                xls.Quit()
                ' Closes Excel first, then starts the shutdown program found in the application's
                ' startup folder.
                Shell(Application.StartupPath & "\autoshutdowncomputer" & ".exe", AppWinStyle.NormalFocus)
                kshbbtgroupenable()
            Else
                nb.Close()
                xls.Quit()
                kshbbtgroupenable()
            End If
        End If
        Exit Sub
ll22:
        ' Excel is left visible so the user can save the open workbooks by hand.
        MsgBox("文件保存遇到未知错误，请手动保存！", MsgBoxStyle.Information, "Excel合并精灵")
        xls.Visible = True
        kshbbtgroupenable()
        Exit Sub
errhandle0:
        MsgBox("本机所装的Excel可能不是完整版的，请联系软件作者获取完整版的Excel！", MsgBoxStyle.Critical, "Excel合并精灵")
        ' xls may be Nothing if the error happened before Excel was started.
        If xls IsNot Nothing Then xls.Quit()
        kshbbtgroupenable()
        Exit Sub
ll23:
        ' Builds a multi-line message giving possible causes and remedies, then closes the merged
        ' workbook and quits Excel.
        jse = "     当你看到该提示时，可能是以下原因造成的：     " & vbCrLf & vbCrLf
        jse = jse & "     1、你选择的Excel 文件可能不是有效的 Excel 文件。    " & vbCrLf & vbCrLf
        jse = jse & "     2、你的设置可能问题。     " & vbCrLf & vbCrLf
        jse = jse & "     3、合并过程中你是否启动了Excel。     " & vbCrLf & vbCrLf
        jse = jse & "     问题解决：     " & vbCrLf & vbCrLf
        jse = jse & "     1、请把你合并的文件发给软件作者分析具体原因。     " & vbCrLf & vbCrLf
        jse = jse & "     2、你也可以重新设置再试试。     "
        MsgBox(jse, MsgBoxStyle.Critical, "Excel合并精灵")
        nb.Close()
        kshbbtgroupenable()
        xls.Quit()
        Exit Sub
    End Sub

#Region " Windows 窗体设计器生成的代码 "

#End Region

End Class
End Namespace
