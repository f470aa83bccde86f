Namespace ExcelMerge
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class main
    Inherits System.Windows.Forms.Form

    '记录窗体不规则前的区域，用于恢复窗体
    Dim oOriginalRegion As Region = Nothing
    Dim bFormDragging As Boolean = False '是否允许拖动
    Dim oPointClicked As Point '记录当前位置

    Public Sub New()
        InitializeComponent()
    End Sub

    'Form 重写 Dispose，以清理组件列表。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Windows 窗体设计器所必需的
    Private components As System.ComponentModel.IContainer

    Friend WithEvents minibutton As System.Windows.Forms.Label
    Friend WithEvents closebutton As System.Windows.Forms.Label
    Friend WithEvents hbbt As System.Windows.Forms.Label
    Friend WithEvents szbt As System.Windows.Forms.Label
    Friend WithEvents zcbt As System.Windows.Forms.Label
    Friend WithEvents clearbt As System.Windows.Forms.Label
    Friend WithEvents helpbt As System.Windows.Forms.Label
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents FolderBrowserDialog1 As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents btback As System.Windows.Forms.Label
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents filelistbox As System.Windows.Forms.ListBox
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents Panel4 As System.Windows.Forms.Panel
    Friend WithEvents Panel5 As System.Windows.Forms.Panel
    Friend WithEvents filelist2 As System.Windows.Forms.ListBox
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage3 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage4 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage5 As System.Windows.Forms.TabPage
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents dygszljradio As System.Windows.Forms.RadioButton
    Friend WithEvents gzbhzradio As System.Windows.Forms.RadioButton
    Friend WithEvents dwjhbradio As System.Windows.Forms.RadioButton
    Friend WithEvents fkhbradio As System.Windows.Forms.RadioButton
    Friend WithEvents hzhbradio As System.Windows.Forms.RadioButton
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents zdhbtext2 As System.Windows.Forms.TextBox
    Friend WithEvents zdhb2 As System.Windows.Forms.RadioButton
    Friend WithEvents zdhbtext1 As System.Windows.Forms.TextBox
    Friend WithEvents zdhb1 As System.Windows.Forms.RadioButton
    Friend WithEvents allhb As System.Windows.Forms.RadioButton
    Friend WithEvents oshb As System.Windows.Forms.RadioButton
    Friend WithEvents jshb As System.Windows.Forms.RadioButton
    Friend WithEvents grap2 As System.Windows.Forms.GroupBox
    Friend WithEvents yespassradio As System.Windows.Forms.RadioButton
    Friend WithEvents nopassradio As System.Windows.Forms.RadioButton
    Friend WithEvents GroupBox4 As System.Windows.Forms.GroupBox
    Friend WithEvents Combo2 As System.Windows.Forms.ComboBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents hbprorow As System.Windows.Forms.TextBox
    Friend WithEvents hbendrow As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents hbstartrow As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents Combo1 As System.Windows.Forms.ComboBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents GroupBox6 As System.Windows.Forms.GroupBox
    Friend WithEvents hbbkradio As System.Windows.Forms.RadioButton
    Friend WithEvents hbgssradio As System.Windows.Forms.RadioButton
    Friend WithEvents hbszradio As System.Windows.Forms.RadioButton
    Friend WithEvents hbgsradio As System.Windows.Forms.RadioButton
    Friend WithEvents hbnrradio As System.Windows.Forms.RadioButton
    Friend WithEvents GroupBox8 As System.Windows.Forms.GroupBox
    Friend WithEvents hbwcshutdown As System.Windows.Forms.RadioButton
    Friend WithEvents hbwcopen As System.Windows.Forms.RadioButton
    Friend WithEvents GroupBox7 As System.Windows.Forms.GroupBox
    Friend WithEvents hbfilename As System.Windows.Forms.TextBox
    Friend WithEvents Label20 As System.Windows.Forms.Label
    Friend WithEvents hbsavedir As System.Windows.Forms.TextBox
    Friend WithEvents Label19 As System.Windows.Forms.Label
    Friend WithEvents dygsjljradio As System.Windows.Forms.RadioButton
    Friend WithEvents Label29 As System.Windows.Forms.Label
    Friend WithEvents Label28 As System.Windows.Forms.Label
    Friend WithEvents passwordtext As System.Windows.Forms.TextBox
    Friend WithEvents Label31 As System.Windows.Forms.Label
    Friend WithEvents Label30 As System.Windows.Forms.Label
    Friend WithEvents Label37 As System.Windows.Forms.Label
    Friend WithEvents Label36 As System.Windows.Forms.Label
    Friend WithEvents Label35 As System.Windows.Forms.Label
    Friend WithEvents Label34 As System.Windows.Forms.Label
    Friend WithEvents Label33 As System.Windows.Forms.Label
    Friend WithEvents Label32 As System.Windows.Forms.Label
    Friend WithEvents Label40 As System.Windows.Forms.Label
    Friend WithEvents Label41 As System.Windows.Forms.Label
    Friend WithEvents jdlabel As System.Windows.Forms.Label
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents jdlabel2 As System.Windows.Forms.Label
    Friend WithEvents deljdpro As System.Windows.Forms.PictureBox
    Friend WithEvents delmacrocheck As System.Windows.Forms.CheckBox
    Friend WithEvents GroupBox9 As System.Windows.Forms.GroupBox
    Friend WithEvents TextBox10 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox13 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox12 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox11 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox9 As System.Windows.Forms.TextBox
    Friend WithEvents Label46 As System.Windows.Forms.Label
    Friend WithEvents Label45 As System.Windows.Forms.Label
    Friend WithEvents Label44 As System.Windows.Forms.Label
    Friend WithEvents Label43 As System.Windows.Forms.Label
    Friend WithEvents Label42 As System.Windows.Forms.Label
    Friend WithEvents LinkLabel1 As System.Windows.Forms.LinkLabel
    Friend WithEvents Label51 As System.Windows.Forms.Label
    Friend WithEvents Label47 As System.Windows.Forms.Label
    Friend WithEvents Label38 As System.Windows.Forms.Label
    Friend WithEvents Label52 As System.Windows.Forms.Label
    Friend WithEvents Label50 As System.Windows.Forms.Label
    Friend WithEvents Label49 As System.Windows.Forms.Label
    Friend WithEvents Label48 As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents Label39 As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents selfilelb As System.Windows.Forms.Label
    Friend WithEvents selfolder As System.Windows.Forms.Label
    Friend WithEvents starthb As System.Windows.Forms.Label
    Friend WithEvents stophb As System.Windows.Forms.Label
    Friend WithEvents seldirbt As System.Windows.Forms.Label
    Friend WithEvents Button4 As System.Windows.Forms.Label
    Friend WithEvents Button5 As System.Windows.Forms.Label
    Friend WithEvents Button1 As System.Windows.Forms.Label
    Friend WithEvents Button7 As System.Windows.Forms.Label
    Friend WithEvents Button6 As System.Windows.Forms.Label
    Friend WithEvents moveup As System.Windows.Forms.Label
    Friend WithEvents delitem As System.Windows.Forms.Label
    Friend WithEvents movedown As System.Windows.Forms.Label
    Friend WithEvents delall As System.Windows.Forms.Label
    Friend WithEvents zcts As System.Windows.Forms.Label
    Friend WithEvents znlhbradio As System.Windows.Forms.RadioButton
    Friend WithEvents jdlhbradio As System.Windows.Forms.RadioButton
    Friend WithEvents Button8 As System.Windows.Forms.Button
    Friend WithEvents gjzdyglj As System.Windows.Forms.RadioButton
    Friend WithEvents gjzdygsz As System.Windows.Forms.RadioButton
    Friend WithEvents fgbt As System.Windows.Forms.Label
    Friend WithEvents Panel6 As System.Windows.Forms.Panel
    Friend WithEvents Button9 As System.Windows.Forms.Button
    Friend WithEvents fgfiletext As System.Windows.Forms.TextBox
    Friend WithEvents Label21 As System.Windows.Forms.Label
    Friend WithEvents GroupBox10 As System.Windows.Forms.GroupBox
    Friend WithEvents fgfs2 As System.Windows.Forms.RadioButton
    Friend WithEvents Label23 As System.Windows.Forms.Label
    Friend WithEvents fgrow As System.Windows.Forms.TextBox
    Friend WithEvents fgfs1 As System.Windows.Forms.RadioButton
    Friend WithEvents Label22 As System.Windows.Forms.Label
    Friend WithEvents fggjzl As System.Windows.Forms.ComboBox
    Friend WithEvents fgbtcheck As System.Windows.Forms.CheckBox
    Friend WithEvents GroupBox11 As System.Windows.Forms.GroupBox
    Friend WithEvents fgwcdz As System.Windows.Forms.CheckBox
    Friend WithEvents Label24 As System.Windows.Forms.Label
    Friend WithEvents Label25 As System.Windows.Forms.Label
    Friend WithEvents fgsavefile As System.Windows.Forms.TextBox
    Friend WithEvents Label26 As System.Windows.Forms.Label
    Friend WithEvents Button10 As System.Windows.Forms.Button
    Friend WithEvents fgsavedir As System.Windows.Forms.TextBox
    Friend WithEvents tzfgbt As System.Windows.Forms.Button
    Friend WithEvents ksfgbt As System.Windows.Forms.Button
    Friend WithEvents jdlabel3 As System.Windows.Forms.Label
    Friend WithEvents fgclpro As System.Windows.Forms.PictureBox
    Friend WithEvents fgfs3 As System.Windows.Forms.RadioButton
    Friend WithEvents Label27 As System.Windows.Forms.Label
    Friend WithEvents GroupBox5 As System.Windows.Forms.GroupBox
    Friend WithEvents Combo4 As System.Windows.Forms.ComboBox
    Friend WithEvents Combo3 As System.Windows.Forms.ComboBox
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents dygszsjendrow As System.Windows.Forms.TextBox
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents dygszsjstartrow As System.Windows.Forms.TextBox
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents szsm As System.Windows.Forms.TextBox
    Friend WithEvents Button12 As System.Windows.Forms.Button
    Friend WithEvents Button11 As System.Windows.Forms.Button
    Friend WithEvents szcom As System.Windows.Forms.ComboBox
    Friend WithEvents Label53 As System.Windows.Forms.Label
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents Button3 As System.Windows.Forms.Button
    Friend WithEvents Label55 As System.Windows.Forms.Label
    Friend WithEvents Label54 As System.Windows.Forms.Label
    Friend WithEvents Label56 As System.Windows.Forms.Label
End Class
End Namespace
