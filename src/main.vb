Namespace ExcelMerge
Partial Public Class main
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(main))
        Me.minibutton = New System.Windows.Forms.Label()
        Me.closebutton = New System.Windows.Forms.Label()
        Me.hbbt = New System.Windows.Forms.Label()
        Me.szbt = New System.Windows.Forms.Label()
        Me.zcbt = New System.Windows.Forms.Label()
        Me.clearbt = New System.Windows.Forms.Label()
        Me.helpbt = New System.Windows.Forms.Label()
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog()
        Me.FolderBrowserDialog1 = New System.Windows.Forms.FolderBrowserDialog()
        Me.btback = New System.Windows.Forms.Label()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.delall = New System.Windows.Forms.Label()
        Me.movedown = New System.Windows.Forms.Label()
        Me.delitem = New System.Windows.Forms.Label()
        Me.moveup = New System.Windows.Forms.Label()
        Me.stophb = New System.Windows.Forms.Label()
        Me.starthb = New System.Windows.Forms.Label()
        Me.selfolder = New System.Windows.Forms.Label()
        Me.selfilelb = New System.Windows.Forms.Label()
        Me.jdlabel = New System.Windows.Forms.Label()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.filelistbox = New System.Windows.Forms.ListBox()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.Button3 = New System.Windows.Forms.Button()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.Button12 = New System.Windows.Forms.Button()
        Me.Button11 = New System.Windows.Forms.Button()
        Me.szcom = New System.Windows.Forms.ComboBox()
        Me.Label53 = New System.Windows.Forms.Label()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.Label31 = New System.Windows.Forms.Label()
        Me.Label30 = New System.Windows.Forms.Label()
        Me.Label40 = New System.Windows.Forms.Label()
        Me.Label29 = New System.Windows.Forms.Label()
        Me.Label28 = New System.Windows.Forms.Label()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.zdhbtext2 = New System.Windows.Forms.TextBox()
        Me.zdhb2 = New System.Windows.Forms.RadioButton()
        Me.zdhbtext1 = New System.Windows.Forms.TextBox()
        Me.zdhb1 = New System.Windows.Forms.RadioButton()
        Me.allhb = New System.Windows.Forms.RadioButton()
        Me.oshb = New System.Windows.Forms.RadioButton()
        Me.jshb = New System.Windows.Forms.RadioButton()
        Me.grap2 = New System.Windows.Forms.GroupBox()
        Me.passwordtext = New System.Windows.Forms.TextBox()
        Me.yespassradio = New System.Windows.Forms.RadioButton()
        Me.nopassradio = New System.Windows.Forms.RadioButton()
        Me.TabPage3 = New System.Windows.Forms.TabPage()
        Me.Label37 = New System.Windows.Forms.Label()
        Me.Label36 = New System.Windows.Forms.Label()
        Me.Label41 = New System.Windows.Forms.Label()
        Me.Label35 = New System.Windows.Forms.Label()
        Me.Label34 = New System.Windows.Forms.Label()
        Me.Label33 = New System.Windows.Forms.Label()
        Me.Label32 = New System.Windows.Forms.Label()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.Combo1 = New System.Windows.Forms.ComboBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.GroupBox5 = New System.Windows.Forms.GroupBox()
        Me.Combo4 = New System.Windows.Forms.ComboBox()
        Me.Combo3 = New System.Windows.Forms.ComboBox()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.dygszsjendrow = New System.Windows.Forms.TextBox()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.dygszsjstartrow = New System.Windows.Forms.TextBox()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.GroupBox4 = New System.Windows.Forms.GroupBox()
        Me.Combo2 = New System.Windows.Forms.ComboBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.hbprorow = New System.Windows.Forms.TextBox()
        Me.hbendrow = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.hbstartrow = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.TabPage4 = New System.Windows.Forms.TabPage()
        Me.GroupBox6 = New System.Windows.Forms.GroupBox()
        Me.hbbkradio = New System.Windows.Forms.RadioButton()
        Me.hbgssradio = New System.Windows.Forms.RadioButton()
        Me.hbszradio = New System.Windows.Forms.RadioButton()
        Me.hbgsradio = New System.Windows.Forms.RadioButton()
        Me.hbnrradio = New System.Windows.Forms.RadioButton()
        Me.TabPage5 = New System.Windows.Forms.TabPage()
        Me.GroupBox8 = New System.Windows.Forms.GroupBox()
        Me.hbwcshutdown = New System.Windows.Forms.RadioButton()
        Me.hbwcopen = New System.Windows.Forms.RadioButton()
        Me.GroupBox7 = New System.Windows.Forms.GroupBox()
        Me.seldirbt = New System.Windows.Forms.Label()
        Me.hbfilename = New System.Windows.Forms.TextBox()
        Me.Label20 = New System.Windows.Forms.Label()
        Me.hbsavedir = New System.Windows.Forms.TextBox()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.szsm = New System.Windows.Forms.TextBox()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.gjzdyglj = New System.Windows.Forms.RadioButton()
        Me.gjzdygsz = New System.Windows.Forms.RadioButton()
        Me.znlhbradio = New System.Windows.Forms.RadioButton()
        Me.jdlhbradio = New System.Windows.Forms.RadioButton()
        Me.dygsjljradio = New System.Windows.Forms.RadioButton()
        Me.dygszljradio = New System.Windows.Forms.RadioButton()
        Me.gzbhzradio = New System.Windows.Forms.RadioButton()
        Me.dwjhbradio = New System.Windows.Forms.RadioButton()
        Me.fkhbradio = New System.Windows.Forms.RadioButton()
        Me.hzhbradio = New System.Windows.Forms.RadioButton()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.Button1 = New System.Windows.Forms.Label()
        Me.Button5 = New System.Windows.Forms.Label()
        Me.Button4 = New System.Windows.Forms.Label()
        Me.GroupBox9 = New System.Windows.Forms.GroupBox()
        Me.LinkLabel1 = New System.Windows.Forms.LinkLabel()
        Me.TextBox10 = New System.Windows.Forms.TextBox()
        Me.TextBox13 = New System.Windows.Forms.TextBox()
        Me.TextBox12 = New System.Windows.Forms.TextBox()
        Me.TextBox11 = New System.Windows.Forms.TextBox()
        Me.TextBox9 = New System.Windows.Forms.TextBox()
        Me.Label46 = New System.Windows.Forms.Label()
        Me.Label45 = New System.Windows.Forms.Label()
        Me.Label44 = New System.Windows.Forms.Label()
        Me.Label43 = New System.Windows.Forms.Label()
        Me.Label42 = New System.Windows.Forms.Label()
        Me.Panel4 = New System.Windows.Forms.Panel()
        Me.Button6 = New System.Windows.Forms.Label()
        Me.Button7 = New System.Windows.Forms.Label()
        Me.delmacrocheck = New System.Windows.Forms.CheckBox()
        Me.jdlabel2 = New System.Windows.Forms.Label()
        Me.deljdpro = New System.Windows.Forms.PictureBox()
        Me.filelist2 = New System.Windows.Forms.ListBox()
        Me.Panel5 = New System.Windows.Forms.Panel()
        Me.Label56 = New System.Windows.Forms.Label()
        Me.Label55 = New System.Windows.Forms.Label()
        Me.Label54 = New System.Windows.Forms.Label()
        Me.Button8 = New System.Windows.Forms.Button()
        Me.Label51 = New System.Windows.Forms.Label()
        Me.Label47 = New System.Windows.Forms.Label()
        Me.Label38 = New System.Windows.Forms.Label()
        Me.Label52 = New System.Windows.Forms.Label()
        Me.Label50 = New System.Windows.Forms.Label()
        Me.Label49 = New System.Windows.Forms.Label()
        Me.Label48 = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.Label39 = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.zcts = New System.Windows.Forms.Label()
        Me.fgbt = New System.Windows.Forms.Label()
        Me.Panel6 = New System.Windows.Forms.Panel()
        Me.tzfgbt = New System.Windows.Forms.Button()
        Me.ksfgbt = New System.Windows.Forms.Button()
        Me.jdlabel3 = New System.Windows.Forms.Label()
        Me.fgclpro = New System.Windows.Forms.PictureBox()
        Me.GroupBox11 = New System.Windows.Forms.GroupBox()
        Me.Label27 = New System.Windows.Forms.Label()
        Me.Button10 = New System.Windows.Forms.Button()
        Me.fgsavedir = New System.Windows.Forms.TextBox()
        Me.Label26 = New System.Windows.Forms.Label()
        Me.fgwcdz = New System.Windows.Forms.CheckBox()
        Me.Label24 = New System.Windows.Forms.Label()
        Me.Label25 = New System.Windows.Forms.Label()
        Me.fgsavefile = New System.Windows.Forms.TextBox()
        Me.GroupBox10 = New System.Windows.Forms.GroupBox()
        Me.fgfs3 = New System.Windows.Forms.RadioButton()
        Me.fgbtcheck = New System.Windows.Forms.CheckBox()
        Me.Label22 = New System.Windows.Forms.Label()
        Me.fggjzl = New System.Windows.Forms.ComboBox()
        Me.fgfs2 = New System.Windows.Forms.RadioButton()
        Me.Label23 = New System.Windows.Forms.Label()
        Me.fgrow = New System.Windows.Forms.TextBox()
        Me.fgfs1 = New System.Windows.Forms.RadioButton()
        Me.Button9 = New System.Windows.Forms.Button()
        Me.fgfiletext = New System.Windows.Forms.TextBox()
        Me.Label21 = New System.Windows.Forms.Label()
        Me.Panel1.SuspendLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel2.SuspendLayout()
        Me.TabControl1.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.grap2.SuspendLayout()
        Me.TabPage3.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.GroupBox5.SuspendLayout()
        Me.GroupBox4.SuspendLayout()
        Me.TabPage4.SuspendLayout()
        Me.GroupBox6.SuspendLayout()
        Me.TabPage5.SuspendLayout()
        Me.GroupBox8.SuspendLayout()
        Me.GroupBox7.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.Panel3.SuspendLayout()
        Me.GroupBox9.SuspendLayout()
        Me.Panel4.SuspendLayout()
        CType(Me.deljdpro, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel5.SuspendLayout()
        Me.Panel6.SuspendLayout()
        CType(Me.fgclpro, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox11.SuspendLayout()
        Me.GroupBox10.SuspendLayout()
        Me.SuspendLayout()
        '
        'minibutton
        '
        Me.minibutton.Image = My.Resources.最小化按钮1
        resources.ApplyResources(Me.minibutton, "minibutton")
        Me.minibutton.Name = "minibutton"
        '
        'closebutton
        '
        Me.closebutton.Image = My.Resources.关闭按钮1
        resources.ApplyResources(Me.closebutton, "closebutton")
        Me.closebutton.Name = "closebutton"
        '
        'hbbt
        '
        Me.hbbt.Image = My.Resources.合并按钮1
        resources.ApplyResources(Me.hbbt, "hbbt")
        Me.hbbt.Name = "hbbt"
        '
        'szbt
        '
        Me.szbt.Image = My.Resources.设置按钮1
        resources.ApplyResources(Me.szbt, "szbt")
        Me.szbt.Name = "szbt"
        '
        'zcbt
        '
        Me.zcbt.Image = My.Resources.注册按钮1
        resources.ApplyResources(Me.zcbt, "zcbt")
        Me.zcbt.Name = "zcbt"
        '
        'clearbt
        '
        Me.clearbt.Image = My.Resources.清除宏按钮
        resources.ApplyResources(Me.clearbt, "clearbt")
        Me.clearbt.Name = "clearbt"
        '
        'helpbt
        '
        Me.helpbt.Image = My.Resources.帮助按钮1
        resources.ApplyResources(Me.helpbt, "helpbt")
        Me.helpbt.Name = "helpbt"
        '
        'OpenFileDialog1
        '
        Me.OpenFileDialog1.FileName = "OpenFileDialog1"
        '
        'btback
        '
        Me.btback.BackColor = System.Drawing.Color.Violet
        resources.ApplyResources(Me.btback, "btback")
        Me.btback.Name = "btback"
        '
        'Panel1
        '
        Me.Panel1.BackColor = System.Drawing.SystemColors.Window
        Me.Panel1.Controls.Add(Me.delall)
        Me.Panel1.Controls.Add(Me.movedown)
        Me.Panel1.Controls.Add(Me.delitem)
        Me.Panel1.Controls.Add(Me.moveup)
        Me.Panel1.Controls.Add(Me.stophb)
        Me.Panel1.Controls.Add(Me.starthb)
        Me.Panel1.Controls.Add(Me.selfolder)
        Me.Panel1.Controls.Add(Me.selfilelb)
        Me.Panel1.Controls.Add(Me.jdlabel)
        Me.Panel1.Controls.Add(Me.PictureBox1)
        Me.Panel1.Controls.Add(Me.filelistbox)
        resources.ApplyResources(Me.Panel1, "Panel1")
        Me.Panel1.Name = "Panel1"
        '
        'delall
        '
        Me.delall.Image = My.Resources.删除全部1
        resources.ApplyResources(Me.delall, "delall")
        Me.delall.Name = "delall"
        '
        'movedown
        '
        Me.movedown.Image = My.Resources.下移1
        resources.ApplyResources(Me.movedown, "movedown")
        Me.movedown.Name = "movedown"
        '
        'delitem
        '
        Me.delitem.Image = My.Resources.删除1
        resources.ApplyResources(Me.delitem, "delitem")
        Me.delitem.Name = "delitem"
        '
        'moveup
        '
        Me.moveup.Image = My.Resources.上移1
        resources.ApplyResources(Me.moveup, "moveup")
        Me.moveup.Name = "moveup"
        '
        'stophb
        '
        Me.stophb.Image = My.Resources.停止合并1
        resources.ApplyResources(Me.stophb, "stophb")
        Me.stophb.Name = "stophb"
        '
        'starthb
        '
        Me.starthb.Image = My.Resources.开始合并1
        resources.ApplyResources(Me.starthb, "starthb")
        Me.starthb.Name = "starthb"
        '
        'selfolder
        '
        Me.selfolder.Image = My.Resources.选择文件夹
        resources.ApplyResources(Me.selfolder, "selfolder")
        Me.selfolder.Name = "selfolder"
        '
        'selfilelb
        '
        Me.selfilelb.Image = My.Resources.选择文件1
        resources.ApplyResources(Me.selfilelb, "selfilelb")
        Me.selfilelb.Name = "selfilelb"
        '
        'jdlabel
        '
        resources.ApplyResources(Me.jdlabel, "jdlabel")
        Me.jdlabel.BackColor = System.Drawing.Color.LightGray
        Me.jdlabel.Name = "jdlabel"
        '
        'PictureBox1
        '
        Me.PictureBox1.BackColor = System.Drawing.Color.LightGray
        Me.PictureBox1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        resources.ApplyResources(Me.PictureBox1, "PictureBox1")
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.TabStop = False
        '
        'filelistbox
        '
        Me.filelistbox.AllowDrop = True
        Me.filelistbox.BackColor = System.Drawing.SystemColors.Window
        resources.ApplyResources(Me.filelistbox, "filelistbox")
        Me.filelistbox.ForeColor = System.Drawing.SystemColors.WindowText
        Me.filelistbox.FormattingEnabled = True
        Me.filelistbox.Name = "filelistbox"
        '
        'Panel2
        '
        Me.Panel2.BackColor = System.Drawing.SystemColors.Window
        Me.Panel2.Controls.Add(Me.Button3)
        Me.Panel2.Controls.Add(Me.Button2)
        Me.Panel2.Controls.Add(Me.Button12)
        Me.Panel2.Controls.Add(Me.Button11)
        Me.Panel2.Controls.Add(Me.szcom)
        Me.Panel2.Controls.Add(Me.Label53)
        Me.Panel2.Controls.Add(Me.TabControl1)
        resources.ApplyResources(Me.Panel2, "Panel2")
        Me.Panel2.Name = "Panel2"
        '
        'Button3
        '
        resources.ApplyResources(Me.Button3, "Button3")
        Me.Button3.Name = "Button3"
        Me.Button3.UseVisualStyleBackColor = True
        '
        'Button2
        '
        resources.ApplyResources(Me.Button2, "Button2")
        Me.Button2.Name = "Button2"
        Me.Button2.UseVisualStyleBackColor = True
        '
        'Button12
        '
        resources.ApplyResources(Me.Button12, "Button12")
        Me.Button12.Name = "Button12"
        Me.Button12.UseVisualStyleBackColor = True
        '
        'Button11
        '
        resources.ApplyResources(Me.Button11, "Button11")
        Me.Button11.Name = "Button11"
        Me.Button11.UseVisualStyleBackColor = True
        '
        'szcom
        '
        Me.szcom.FormattingEnabled = True
        resources.ApplyResources(Me.szcom, "szcom")
        Me.szcom.Name = "szcom"
        '
        'Label53
        '
        resources.ApplyResources(Me.Label53, "Label53")
        Me.Label53.Name = "Label53"
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Controls.Add(Me.TabPage3)
        Me.TabControl1.Controls.Add(Me.TabPage4)
        Me.TabControl1.Controls.Add(Me.TabPage5)
        resources.ApplyResources(Me.TabControl1, "TabControl1")
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        '
        'TabPage2
        '
        Me.TabPage2.BackColor = System.Drawing.SystemColors.Window
        Me.TabPage2.Controls.Add(Me.Label31)
        Me.TabPage2.Controls.Add(Me.Label30)
        Me.TabPage2.Controls.Add(Me.Label40)
        Me.TabPage2.Controls.Add(Me.Label29)
        Me.TabPage2.Controls.Add(Me.Label28)
        Me.TabPage2.Controls.Add(Me.GroupBox2)
        Me.TabPage2.Controls.Add(Me.grap2)
        resources.ApplyResources(Me.TabPage2, "TabPage2")
        Me.TabPage2.Name = "TabPage2"
        '
        'Label31
        '
        resources.ApplyResources(Me.Label31, "Label31")
        Me.Label31.Name = "Label31"
        '
        'Label30
        '
        resources.ApplyResources(Me.Label30, "Label30")
        Me.Label30.Name = "Label30"
        '
        'Label40
        '
        resources.ApplyResources(Me.Label40, "Label40")
        Me.Label40.Name = "Label40"
        '
        'Label29
        '
        resources.ApplyResources(Me.Label29, "Label29")
        Me.Label29.Name = "Label29"
        '
        'Label28
        '
        resources.ApplyResources(Me.Label28, "Label28")
        Me.Label28.Name = "Label28"
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.zdhbtext2)
        Me.GroupBox2.Controls.Add(Me.zdhb2)
        Me.GroupBox2.Controls.Add(Me.zdhbtext1)
        Me.GroupBox2.Controls.Add(Me.zdhb1)
        Me.GroupBox2.Controls.Add(Me.allhb)
        Me.GroupBox2.Controls.Add(Me.oshb)
        Me.GroupBox2.Controls.Add(Me.jshb)
        resources.ApplyResources(Me.GroupBox2, "GroupBox2")
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.TabStop = False
        '
        'zdhbtext2
        '
        resources.ApplyResources(Me.zdhbtext2, "zdhbtext2")
        Me.zdhbtext2.Name = "zdhbtext2"
        Me.zdhbtext2.Tag = ""
        '
        'zdhb2
        '
        resources.ApplyResources(Me.zdhb2, "zdhb2")
        Me.zdhb2.Name = "zdhb2"
        Me.zdhb2.TabStop = True
        Me.zdhb2.UseVisualStyleBackColor = True
        '
        'zdhbtext1
        '
        resources.ApplyResources(Me.zdhbtext1, "zdhbtext1")
        Me.zdhbtext1.Name = "zdhbtext1"
        '
        'zdhb1
        '
        resources.ApplyResources(Me.zdhb1, "zdhb1")
        Me.zdhb1.Name = "zdhb1"
        Me.zdhb1.TabStop = True
        Me.zdhb1.UseVisualStyleBackColor = True
        '
        'allhb
        '
        resources.ApplyResources(Me.allhb, "allhb")
        Me.allhb.Name = "allhb"
        Me.allhb.TabStop = True
        Me.allhb.UseVisualStyleBackColor = True
        '
        'oshb
        '
        resources.ApplyResources(Me.oshb, "oshb")
        Me.oshb.Name = "oshb"
        Me.oshb.TabStop = True
        Me.oshb.UseVisualStyleBackColor = True
        '
        'jshb
        '
        resources.ApplyResources(Me.jshb, "jshb")
        Me.jshb.Name = "jshb"
        Me.jshb.TabStop = True
        Me.jshb.UseVisualStyleBackColor = True
        '
        'grap2
        '
        Me.grap2.Controls.Add(Me.passwordtext)
        Me.grap2.Controls.Add(Me.yespassradio)
        Me.grap2.Controls.Add(Me.nopassradio)
        resources.ApplyResources(Me.grap2, "grap2")
        Me.grap2.Name = "grap2"
        Me.grap2.TabStop = False
        '
        'passwordtext
        '
        resources.ApplyResources(Me.passwordtext, "passwordtext")
        Me.passwordtext.Name = "passwordtext"
        '
        'yespassradio
        '
        resources.ApplyResources(Me.yespassradio, "yespassradio")
        Me.yespassradio.Name = "yespassradio"
        Me.yespassradio.TabStop = True
        Me.yespassradio.UseVisualStyleBackColor = True
        '
        'nopassradio
        '
        resources.ApplyResources(Me.nopassradio, "nopassradio")
        Me.nopassradio.Name = "nopassradio"
        Me.nopassradio.TabStop = True
        Me.nopassradio.UseVisualStyleBackColor = True
        '
        'TabPage3
        '
        Me.TabPage3.BackColor = System.Drawing.SystemColors.Window
        Me.TabPage3.Controls.Add(Me.Label37)
        Me.TabPage3.Controls.Add(Me.Label36)
        Me.TabPage3.Controls.Add(Me.Label41)
        Me.TabPage3.Controls.Add(Me.Label35)
        Me.TabPage3.Controls.Add(Me.Label34)
        Me.TabPage3.Controls.Add(Me.Label33)
        Me.TabPage3.Controls.Add(Me.Label32)
        Me.TabPage3.Controls.Add(Me.GroupBox3)
        Me.TabPage3.Controls.Add(Me.GroupBox5)
        Me.TabPage3.Controls.Add(Me.GroupBox4)
        resources.ApplyResources(Me.TabPage3, "TabPage3")
        Me.TabPage3.Name = "TabPage3"
        '
        'Label37
        '
        resources.ApplyResources(Me.Label37, "Label37")
        Me.Label37.Name = "Label37"
        '
        'Label36
        '
        resources.ApplyResources(Me.Label36, "Label36")
        Me.Label36.Name = "Label36"
        '
        'Label41
        '
        resources.ApplyResources(Me.Label41, "Label41")
        Me.Label41.Name = "Label41"
        '
        'Label35
        '
        resources.ApplyResources(Me.Label35, "Label35")
        Me.Label35.Name = "Label35"
        '
        'Label34
        '
        resources.ApplyResources(Me.Label34, "Label34")
        Me.Label34.Name = "Label34"
        '
        'Label33
        '
        resources.ApplyResources(Me.Label33, "Label33")
        Me.Label33.Name = "Label33"
        '
        'Label32
        '
        resources.ApplyResources(Me.Label32, "Label32")
        Me.Label32.Name = "Label32"
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.Combo1)
        Me.GroupBox3.Controls.Add(Me.Label1)
        resources.ApplyResources(Me.GroupBox3, "GroupBox3")
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.TabStop = False
        '
        'Combo1
        '
        Me.Combo1.FormattingEnabled = True
        resources.ApplyResources(Me.Combo1, "Combo1")
        Me.Combo1.Name = "Combo1"
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.Name = "Label1"
        '
        'GroupBox5
        '
        Me.GroupBox5.Controls.Add(Me.Combo4)
        Me.GroupBox5.Controls.Add(Me.Combo3)
        Me.GroupBox5.Controls.Add(Me.Label14)
        Me.GroupBox5.Controls.Add(Me.dygszsjendrow)
        Me.GroupBox5.Controls.Add(Me.Label18)
        Me.GroupBox5.Controls.Add(Me.Label16)
        Me.GroupBox5.Controls.Add(Me.Label12)
        Me.GroupBox5.Controls.Add(Me.Label13)
        Me.GroupBox5.Controls.Add(Me.dygszsjstartrow)
        Me.GroupBox5.Controls.Add(Me.Label17)
        Me.GroupBox5.Controls.Add(Me.Label15)
        Me.GroupBox5.Controls.Add(Me.Label11)
        Me.GroupBox5.ForeColor = System.Drawing.SystemColors.ControlText
        resources.ApplyResources(Me.GroupBox5, "GroupBox5")
        Me.GroupBox5.Name = "GroupBox5"
        Me.GroupBox5.TabStop = False
        '
        'Combo4
        '
        Me.Combo4.FormattingEnabled = True
        resources.ApplyResources(Me.Combo4, "Combo4")
        Me.Combo4.Name = "Combo4"
        '
        'Combo3
        '
        Me.Combo3.FormattingEnabled = True
        resources.ApplyResources(Me.Combo3, "Combo3")
        Me.Combo3.Name = "Combo3"
        '
        'Label14
        '
        resources.ApplyResources(Me.Label14, "Label14")
        Me.Label14.Name = "Label14"
        '
        'dygszsjendrow
        '
        resources.ApplyResources(Me.dygszsjendrow, "dygszsjendrow")
        Me.dygszsjendrow.Name = "dygszsjendrow"
        '
        'Label18
        '
        resources.ApplyResources(Me.Label18, "Label18")
        Me.Label18.Name = "Label18"
        '
        'Label16
        '
        resources.ApplyResources(Me.Label16, "Label16")
        Me.Label16.Name = "Label16"
        '
        'Label12
        '
        resources.ApplyResources(Me.Label12, "Label12")
        Me.Label12.Name = "Label12"
        '
        'Label13
        '
        resources.ApplyResources(Me.Label13, "Label13")
        Me.Label13.Name = "Label13"
        '
        'dygszsjstartrow
        '
        resources.ApplyResources(Me.dygszsjstartrow, "dygszsjstartrow")
        Me.dygszsjstartrow.Name = "dygszsjstartrow"
        '
        'Label17
        '
        resources.ApplyResources(Me.Label17, "Label17")
        Me.Label17.Name = "Label17"
        '
        'Label15
        '
        resources.ApplyResources(Me.Label15, "Label15")
        Me.Label15.Name = "Label15"
        '
        'Label11
        '
        resources.ApplyResources(Me.Label11, "Label11")
        Me.Label11.Name = "Label11"
        '
        'GroupBox4
        '
        Me.GroupBox4.Controls.Add(Me.Combo2)
        Me.GroupBox4.Controls.Add(Me.Label8)
        Me.GroupBox4.Controls.Add(Me.Label6)
        Me.GroupBox4.Controls.Add(Me.Label7)
        Me.GroupBox4.Controls.Add(Me.Label5)
        Me.GroupBox4.Controls.Add(Me.hbprorow)
        Me.GroupBox4.Controls.Add(Me.hbendrow)
        Me.GroupBox4.Controls.Add(Me.Label4)
        Me.GroupBox4.Controls.Add(Me.Label3)
        Me.GroupBox4.Controls.Add(Me.hbstartrow)
        Me.GroupBox4.Controls.Add(Me.Label2)
        resources.ApplyResources(Me.GroupBox4, "GroupBox4")
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.TabStop = False
        '
        'Combo2
        '
        Me.Combo2.FormattingEnabled = True
        resources.ApplyResources(Me.Combo2, "Combo2")
        Me.Combo2.Name = "Combo2"
        '
        'Label8
        '
        resources.ApplyResources(Me.Label8, "Label8")
        Me.Label8.Name = "Label8"
        '
        'Label6
        '
        resources.ApplyResources(Me.Label6, "Label6")
        Me.Label6.Name = "Label6"
        '
        'Label7
        '
        resources.ApplyResources(Me.Label7, "Label7")
        Me.Label7.Name = "Label7"
        '
        'Label5
        '
        resources.ApplyResources(Me.Label5, "Label5")
        Me.Label5.Name = "Label5"
        '
        'hbprorow
        '
        resources.ApplyResources(Me.hbprorow, "hbprorow")
        Me.hbprorow.Name = "hbprorow"
        '
        'hbendrow
        '
        resources.ApplyResources(Me.hbendrow, "hbendrow")
        Me.hbendrow.Name = "hbendrow"
        '
        'Label4
        '
        resources.ApplyResources(Me.Label4, "Label4")
        Me.Label4.Name = "Label4"
        '
        'Label3
        '
        resources.ApplyResources(Me.Label3, "Label3")
        Me.Label3.Name = "Label3"
        '
        'hbstartrow
        '
        Me.hbstartrow.Cursor = System.Windows.Forms.Cursors.IBeam
        resources.ApplyResources(Me.hbstartrow, "hbstartrow")
        Me.hbstartrow.Name = "hbstartrow"
        '
        'Label2
        '
        resources.ApplyResources(Me.Label2, "Label2")
        Me.Label2.Name = "Label2"
        '
        'TabPage4
        '
        Me.TabPage4.BackColor = System.Drawing.SystemColors.Window
        Me.TabPage4.Controls.Add(Me.GroupBox6)
        resources.ApplyResources(Me.TabPage4, "TabPage4")
        Me.TabPage4.Name = "TabPage4"
        '
        'GroupBox6
        '
        Me.GroupBox6.Controls.Add(Me.hbbkradio)
        Me.GroupBox6.Controls.Add(Me.hbgssradio)
        Me.GroupBox6.Controls.Add(Me.hbszradio)
        Me.GroupBox6.Controls.Add(Me.hbgsradio)
        Me.GroupBox6.Controls.Add(Me.hbnrradio)
        resources.ApplyResources(Me.GroupBox6, "GroupBox6")
        Me.GroupBox6.Name = "GroupBox6"
        Me.GroupBox6.TabStop = False
        '
        'hbbkradio
        '
        resources.ApplyResources(Me.hbbkradio, "hbbkradio")
        Me.hbbkradio.Name = "hbbkradio"
        Me.hbbkradio.TabStop = True
        Me.hbbkradio.UseVisualStyleBackColor = True
        '
        'hbgssradio
        '
        resources.ApplyResources(Me.hbgssradio, "hbgssradio")
        Me.hbgssradio.Name = "hbgssradio"
        Me.hbgssradio.TabStop = True
        Me.hbgssradio.UseVisualStyleBackColor = True
        '
        'hbszradio
        '
        resources.ApplyResources(Me.hbszradio, "hbszradio")
        Me.hbszradio.Name = "hbszradio"
        Me.hbszradio.TabStop = True
        Me.hbszradio.UseVisualStyleBackColor = True
        '
        'hbgsradio
        '
        resources.ApplyResources(Me.hbgsradio, "hbgsradio")
        Me.hbgsradio.Name = "hbgsradio"
        Me.hbgsradio.TabStop = True
        Me.hbgsradio.UseVisualStyleBackColor = True
        '
        'hbnrradio
        '
        resources.ApplyResources(Me.hbnrradio, "hbnrradio")
        Me.hbnrradio.Name = "hbnrradio"
        Me.hbnrradio.TabStop = True
        Me.hbnrradio.UseVisualStyleBackColor = True
        '
        'TabPage5
        '
        Me.TabPage5.BackColor = System.Drawing.SystemColors.Window
        Me.TabPage5.Controls.Add(Me.GroupBox8)
        Me.TabPage5.Controls.Add(Me.GroupBox7)
        resources.ApplyResources(Me.TabPage5, "TabPage5")
        Me.TabPage5.Name = "TabPage5"
        '
        'GroupBox8
        '
        Me.GroupBox8.Controls.Add(Me.hbwcshutdown)
        Me.GroupBox8.Controls.Add(Me.hbwcopen)
        resources.ApplyResources(Me.GroupBox8, "GroupBox8")
        Me.GroupBox8.Name = "GroupBox8"
        Me.GroupBox8.TabStop = False
        '
        'hbwcshutdown
        '
        resources.ApplyResources(Me.hbwcshutdown, "hbwcshutdown")
        Me.hbwcshutdown.Name = "hbwcshutdown"
        Me.hbwcshutdown.TabStop = True
        Me.hbwcshutdown.UseVisualStyleBackColor = True
        '
        'hbwcopen
        '
        resources.ApplyResources(Me.hbwcopen, "hbwcopen")
        Me.hbwcopen.Name = "hbwcopen"
        Me.hbwcopen.TabStop = True
        Me.hbwcopen.UseVisualStyleBackColor = True
        '
        'GroupBox7
        '
        Me.GroupBox7.Controls.Add(Me.seldirbt)
        Me.GroupBox7.Controls.Add(Me.hbfilename)
        Me.GroupBox7.Controls.Add(Me.Label20)
        Me.GroupBox7.Controls.Add(Me.hbsavedir)
        Me.GroupBox7.Controls.Add(Me.Label19)
        resources.ApplyResources(Me.GroupBox7, "GroupBox7")
        Me.GroupBox7.Name = "GroupBox7"
        Me.GroupBox7.TabStop = False
        '
        'seldirbt
        '
        Me.seldirbt.Image = My.Resources.保存文件夹1
        resources.ApplyResources(Me.seldirbt, "seldirbt")
        Me.seldirbt.Name = "seldirbt"
        '
        'hbfilename
        '
        resources.ApplyResources(Me.hbfilename, "hbfilename")
        Me.hbfilename.Name = "hbfilename"
        '
        'Label20
        '
        resources.ApplyResources(Me.Label20, "Label20")
        Me.Label20.Name = "Label20"
        '
        'hbsavedir
        '
        Me.hbsavedir.BackColor = System.Drawing.SystemColors.Window
        resources.ApplyResources(Me.hbsavedir, "hbsavedir")
        Me.hbsavedir.Name = "hbsavedir"
        Me.hbsavedir.ReadOnly = True
        '
        'Label19
        '
        resources.ApplyResources(Me.Label19, "Label19")
        Me.Label19.Name = "Label19"
        '
        'TabPage1
        '
        Me.TabPage1.BackColor = System.Drawing.SystemColors.Window
        Me.TabPage1.Controls.Add(Me.szsm)
        Me.TabPage1.Controls.Add(Me.GroupBox1)
        resources.ApplyResources(Me.TabPage1, "TabPage1")
        Me.TabPage1.Name = "TabPage1"
        '
        'szsm
        '
        Me.szsm.BackColor = System.Drawing.Color.White
        Me.szsm.BorderStyle = System.Windows.Forms.BorderStyle.None
        resources.ApplyResources(Me.szsm, "szsm")
        Me.szsm.Name = "szsm"
        Me.szsm.ReadOnly = True
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.gjzdyglj)
        Me.GroupBox1.Controls.Add(Me.gjzdygsz)
        Me.GroupBox1.Controls.Add(Me.znlhbradio)
        Me.GroupBox1.Controls.Add(Me.jdlhbradio)
        Me.GroupBox1.Controls.Add(Me.dygsjljradio)
        Me.GroupBox1.Controls.Add(Me.dygszljradio)
        Me.GroupBox1.Controls.Add(Me.gzbhzradio)
        Me.GroupBox1.Controls.Add(Me.dwjhbradio)
        Me.GroupBox1.Controls.Add(Me.fkhbradio)
        Me.GroupBox1.Controls.Add(Me.hzhbradio)
        resources.ApplyResources(Me.GroupBox1, "GroupBox1")
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.TabStop = False
        '
        'gjzdyglj
        '
        resources.ApplyResources(Me.gjzdyglj, "gjzdyglj")
        Me.gjzdyglj.Name = "gjzdyglj"
        Me.gjzdyglj.TabStop = True
        Me.gjzdyglj.UseVisualStyleBackColor = True
        '
        'gjzdygsz
        '
        resources.ApplyResources(Me.gjzdygsz, "gjzdygsz")
        Me.gjzdygsz.Name = "gjzdygsz"
        Me.gjzdygsz.TabStop = True
        Me.gjzdygsz.UseVisualStyleBackColor = True
        '
        'znlhbradio
        '
        resources.ApplyResources(Me.znlhbradio, "znlhbradio")
        Me.znlhbradio.Name = "znlhbradio"
        Me.znlhbradio.TabStop = True
        Me.znlhbradio.UseVisualStyleBackColor = True
        '
        'jdlhbradio
        '
        resources.ApplyResources(Me.jdlhbradio, "jdlhbradio")
        Me.jdlhbradio.Name = "jdlhbradio"
        Me.jdlhbradio.TabStop = True
        Me.jdlhbradio.UseVisualStyleBackColor = True
        '
        'dygsjljradio
        '
        resources.ApplyResources(Me.dygsjljradio, "dygsjljradio")
        Me.dygsjljradio.Name = "dygsjljradio"
        Me.dygsjljradio.TabStop = True
        Me.dygsjljradio.UseVisualStyleBackColor = True
        '
        'dygszljradio
        '
        resources.ApplyResources(Me.dygszljradio, "dygszljradio")
        Me.dygszljradio.Name = "dygszljradio"
        Me.dygszljradio.TabStop = True
        Me.dygszljradio.UseVisualStyleBackColor = True
        '
        'gzbhzradio
        '
        resources.ApplyResources(Me.gzbhzradio, "gzbhzradio")
        Me.gzbhzradio.Name = "gzbhzradio"
        Me.gzbhzradio.TabStop = True
        Me.gzbhzradio.UseVisualStyleBackColor = True
        '
        'dwjhbradio
        '
        resources.ApplyResources(Me.dwjhbradio, "dwjhbradio")
        Me.dwjhbradio.Name = "dwjhbradio"
        Me.dwjhbradio.TabStop = True
        Me.dwjhbradio.UseVisualStyleBackColor = True
        '
        'fkhbradio
        '
        resources.ApplyResources(Me.fkhbradio, "fkhbradio")
        Me.fkhbradio.Name = "fkhbradio"
        Me.fkhbradio.TabStop = True
        Me.fkhbradio.UseVisualStyleBackColor = True
        '
        'hzhbradio
        '
        resources.ApplyResources(Me.hzhbradio, "hzhbradio")
        Me.hzhbradio.Name = "hzhbradio"
        Me.hzhbradio.TabStop = True
        Me.hzhbradio.UseVisualStyleBackColor = True
        '
        'Panel3
        '
        Me.Panel3.BackColor = System.Drawing.SystemColors.Window
        Me.Panel3.Controls.Add(Me.Button1)
        Me.Panel3.Controls.Add(Me.Button5)
        Me.Panel3.Controls.Add(Me.Button4)
        Me.Panel3.Controls.Add(Me.GroupBox9)
        resources.ApplyResources(Me.Panel3, "Panel3")
        Me.Panel3.Name = "Panel3"
        '
        'Button1
        '
        Me.Button1.Image = My.Resources.导出授权文件1
        resources.ApplyResources(Me.Button1, "Button1")
        Me.Button1.Name = "Button1"
        '
        'Button5
        '
        Me.Button5.Image = My.Resources.导入授权文件1
        resources.ApplyResources(Me.Button5, "Button5")
        Me.Button5.Name = "Button5"
        '
        'Button4
        '
        Me.Button4.Image = My.Resources.生成注册文件1
        resources.ApplyResources(Me.Button4, "Button4")
        Me.Button4.Name = "Button4"
        '
        'GroupBox9
        '
        Me.GroupBox9.Controls.Add(Me.LinkLabel1)
        Me.GroupBox9.Controls.Add(Me.TextBox10)
        Me.GroupBox9.Controls.Add(Me.TextBox13)
        Me.GroupBox9.Controls.Add(Me.TextBox12)
        Me.GroupBox9.Controls.Add(Me.TextBox11)
        Me.GroupBox9.Controls.Add(Me.TextBox9)
        Me.GroupBox9.Controls.Add(Me.Label46)
        Me.GroupBox9.Controls.Add(Me.Label45)
        Me.GroupBox9.Controls.Add(Me.Label44)
        Me.GroupBox9.Controls.Add(Me.Label43)
        Me.GroupBox9.Controls.Add(Me.Label42)
        resources.ApplyResources(Me.GroupBox9, "GroupBox9")
        Me.GroupBox9.Name = "GroupBox9"
        Me.GroupBox9.TabStop = False
        '
        'LinkLabel1
        '
        resources.ApplyResources(Me.LinkLabel1, "LinkLabel1")
        Me.LinkLabel1.LinkVisited = True
        Me.LinkLabel1.Name = "LinkLabel1"
        Me.LinkLabel1.TabStop = True
        '
        'TextBox10
        '
        Me.TextBox10.BackColor = System.Drawing.SystemColors.Window
        Me.TextBox10.BorderStyle = System.Windows.Forms.BorderStyle.None
        resources.ApplyResources(Me.TextBox10, "TextBox10")
        Me.TextBox10.Name = "TextBox10"
        Me.TextBox10.ReadOnly = True
        '
        'TextBox13
        '
        Me.TextBox13.BackColor = System.Drawing.SystemColors.Window
        Me.TextBox13.BorderStyle = System.Windows.Forms.BorderStyle.None
        resources.ApplyResources(Me.TextBox13, "TextBox13")
        Me.TextBox13.Name = "TextBox13"
        Me.TextBox13.ReadOnly = True
        '
        'TextBox12
        '
        Me.TextBox12.BackColor = System.Drawing.SystemColors.Window
        Me.TextBox12.BorderStyle = System.Windows.Forms.BorderStyle.None
        resources.ApplyResources(Me.TextBox12, "TextBox12")
        Me.TextBox12.Name = "TextBox12"
        Me.TextBox12.ReadOnly = True
        '
        'TextBox11
        '
        Me.TextBox11.BackColor = System.Drawing.SystemColors.Window
        Me.TextBox11.BorderStyle = System.Windows.Forms.BorderStyle.None
        resources.ApplyResources(Me.TextBox11, "TextBox11")
        Me.TextBox11.Name = "TextBox11"
        Me.TextBox11.ReadOnly = True
        '
        'TextBox9
        '
        Me.TextBox9.BackColor = System.Drawing.SystemColors.Window
        Me.TextBox9.BorderStyle = System.Windows.Forms.BorderStyle.None
        resources.ApplyResources(Me.TextBox9, "TextBox9")
        Me.TextBox9.Name = "TextBox9"
        Me.TextBox9.ReadOnly = True
        '
        'Label46
        '
        resources.ApplyResources(Me.Label46, "Label46")
        Me.Label46.Name = "Label46"
        '
        'Label45
        '
        resources.ApplyResources(Me.Label45, "Label45")
        Me.Label45.Name = "Label45"
        '
        'Label44
        '
        resources.ApplyResources(Me.Label44, "Label44")
        Me.Label44.Name = "Label44"
        '
        'Label43
        '
        resources.ApplyResources(Me.Label43, "Label43")
        Me.Label43.Name = "Label43"
        '
        'Label42
        '
        resources.ApplyResources(Me.Label42, "Label42")
        Me.Label42.Name = "Label42"
        '
        'Panel4
        '
        Me.Panel4.BackColor = System.Drawing.SystemColors.Window
        Me.Panel4.Controls.Add(Me.Button6)
        Me.Panel4.Controls.Add(Me.Button7)
        Me.Panel4.Controls.Add(Me.delmacrocheck)
        Me.Panel4.Controls.Add(Me.jdlabel2)
        Me.Panel4.Controls.Add(Me.deljdpro)
        Me.Panel4.Controls.Add(Me.filelist2)
        resources.ApplyResources(Me.Panel4, "Panel4")
        Me.Panel4.Name = "Panel4"
        '
        'Button6
        '
        Me.Button6.Image = My.Resources.开始清除宏病毒1
        resources.ApplyResources(Me.Button6, "Button6")
        Me.Button6.Name = "Button6"
        '
        'Button7
        '
        Me.Button7.Image = My.Resources.选择文件11
        resources.ApplyResources(Me.Button7, "Button7")
        Me.Button7.Name = "Button7"
        '
        'delmacrocheck
        '
        resources.ApplyResources(Me.delmacrocheck, "delmacrocheck")
        Me.delmacrocheck.Name = "delmacrocheck"
        Me.delmacrocheck.UseVisualStyleBackColor = True
        '
        'jdlabel2
        '
        resources.ApplyResources(Me.jdlabel2, "jdlabel2")
        Me.jdlabel2.BackColor = System.Drawing.Color.LightGray
        Me.jdlabel2.Name = "jdlabel2"
        '
        'deljdpro
        '
        Me.deljdpro.BackColor = System.Drawing.Color.LightGray
        Me.deljdpro.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        resources.ApplyResources(Me.deljdpro, "deljdpro")
        Me.deljdpro.Name = "deljdpro"
        Me.deljdpro.TabStop = False
        '
        'filelist2
        '
        Me.filelist2.AllowDrop = True
        Me.filelist2.BackColor = System.Drawing.SystemColors.Window
        resources.ApplyResources(Me.filelist2, "filelist2")
        Me.filelist2.ForeColor = System.Drawing.SystemColors.WindowText
        Me.filelist2.FormattingEnabled = True
        Me.filelist2.Name = "filelist2"
        '
        'Panel5
        '
        Me.Panel5.BackColor = System.Drawing.SystemColors.Window
        Me.Panel5.Controls.Add(Me.Label56)
        Me.Panel5.Controls.Add(Me.Label55)
        Me.Panel5.Controls.Add(Me.Label54)
        Me.Panel5.Controls.Add(Me.Button8)
        Me.Panel5.Controls.Add(Me.Label51)
        Me.Panel5.Controls.Add(Me.Label47)
        Me.Panel5.Controls.Add(Me.Label38)
        Me.Panel5.Controls.Add(Me.Label52)
        Me.Panel5.Controls.Add(Me.Label50)
        Me.Panel5.Controls.Add(Me.Label49)
        Me.Panel5.Controls.Add(Me.Label48)
        Me.Panel5.Controls.Add(Me.Label10)
        Me.Panel5.Controls.Add(Me.Label39)
        Me.Panel5.Controls.Add(Me.Label9)
        resources.ApplyResources(Me.Panel5, "Panel5")
        Me.Panel5.Name = "Panel5"
        '
        'Label56
        '
        resources.ApplyResources(Me.Label56, "Label56")
        Me.Label56.Name = "Label56"
        '
        'Label55
        '
        resources.ApplyResources(Me.Label55, "Label55")
        Me.Label55.ForeColor = System.Drawing.Color.Red
        Me.Label55.Name = "Label55"
        '
        'Label54
        '
        resources.ApplyResources(Me.Label54, "Label54")
        Me.Label54.ForeColor = System.Drawing.Color.Red
        Me.Label54.Name = "Label54"
        '
        'Button8
        '
        resources.ApplyResources(Me.Button8, "Button8")
        Me.Button8.Name = "Button8"
        Me.Button8.UseVisualStyleBackColor = True
        '
        'Label51
        '
        resources.ApplyResources(Me.Label51, "Label51")
        Me.Label51.Name = "Label51"
        '
        'Label47
        '
        resources.ApplyResources(Me.Label47, "Label47")
        Me.Label47.Name = "Label47"
        '
        'Label38
        '
        resources.ApplyResources(Me.Label38, "Label38")
        Me.Label38.Name = "Label38"
        '
        'Label52
        '
        resources.ApplyResources(Me.Label52, "Label52")
        Me.Label52.ForeColor = System.Drawing.Color.Red
        Me.Label52.Name = "Label52"
        '
        'Label50
        '
        resources.ApplyResources(Me.Label50, "Label50")
        Me.Label50.Name = "Label50"
        '
        'Label49
        '
        resources.ApplyResources(Me.Label49, "Label49")
        Me.Label49.Name = "Label49"
        '
        'Label48
        '
        resources.ApplyResources(Me.Label48, "Label48")
        Me.Label48.Name = "Label48"
        '
        'Label10
        '
        resources.ApplyResources(Me.Label10, "Label10")
        Me.Label10.Name = "Label10"
        '
        'Label39
        '
        resources.ApplyResources(Me.Label39, "Label39")
        Me.Label39.ForeColor = System.Drawing.Color.Red
        Me.Label39.Name = "Label39"
        '
        'Label9
        '
        resources.ApplyResources(Me.Label9, "Label9")
        Me.Label9.Name = "Label9"
        '
        'zcts
        '
        resources.ApplyResources(Me.zcts, "zcts")
        Me.zcts.BackColor = System.Drawing.Color.Transparent
        Me.zcts.ForeColor = System.Drawing.Color.Red
        Me.zcts.Name = "zcts"
        '
        'fgbt
        '
        Me.fgbt.Image = My.Resources.分割按钮1
        resources.ApplyResources(Me.fgbt, "fgbt")
        Me.fgbt.Name = "fgbt"
        '
        'Panel6
        '
        Me.Panel6.Controls.Add(Me.tzfgbt)
        Me.Panel6.Controls.Add(Me.ksfgbt)
        Me.Panel6.Controls.Add(Me.jdlabel3)
        Me.Panel6.Controls.Add(Me.fgclpro)
        Me.Panel6.Controls.Add(Me.GroupBox11)
        Me.Panel6.Controls.Add(Me.GroupBox10)
        Me.Panel6.Controls.Add(Me.Button9)
        Me.Panel6.Controls.Add(Me.fgfiletext)
        Me.Panel6.Controls.Add(Me.Label21)
        resources.ApplyResources(Me.Panel6, "Panel6")
        Me.Panel6.Name = "Panel6"
        '
        'tzfgbt
        '
        resources.ApplyResources(Me.tzfgbt, "tzfgbt")
        Me.tzfgbt.Name = "tzfgbt"
        Me.tzfgbt.UseVisualStyleBackColor = True
        '
        'ksfgbt
        '
        resources.ApplyResources(Me.ksfgbt, "ksfgbt")
        Me.ksfgbt.Name = "ksfgbt"
        Me.ksfgbt.UseVisualStyleBackColor = True
        '
        'jdlabel3
        '
        resources.ApplyResources(Me.jdlabel3, "jdlabel3")
        Me.jdlabel3.BackColor = System.Drawing.Color.LightGray
        Me.jdlabel3.Name = "jdlabel3"
        '
        'fgclpro
        '
        Me.fgclpro.BackColor = System.Drawing.Color.LightGray
        Me.fgclpro.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        resources.ApplyResources(Me.fgclpro, "fgclpro")
        Me.fgclpro.Name = "fgclpro"
        Me.fgclpro.TabStop = False
        '
        'GroupBox11
        '
        Me.GroupBox11.Controls.Add(Me.Label27)
        Me.GroupBox11.Controls.Add(Me.Button10)
        Me.GroupBox11.Controls.Add(Me.fgsavedir)
        Me.GroupBox11.Controls.Add(Me.Label26)
        Me.GroupBox11.Controls.Add(Me.fgwcdz)
        Me.GroupBox11.Controls.Add(Me.Label24)
        Me.GroupBox11.Controls.Add(Me.Label25)
        Me.GroupBox11.Controls.Add(Me.fgsavefile)
        resources.ApplyResources(Me.GroupBox11, "GroupBox11")
        Me.GroupBox11.Name = "GroupBox11"
        Me.GroupBox11.TabStop = False
        '
        'Label27
        '
        resources.ApplyResources(Me.Label27, "Label27")
        Me.Label27.ForeColor = System.Drawing.Color.Blue
        Me.Label27.Name = "Label27"
        '
        'Button10
        '
        resources.ApplyResources(Me.Button10, "Button10")
        Me.Button10.Name = "Button10"
        Me.Button10.UseVisualStyleBackColor = True
        '
        'fgsavedir
        '
        Me.fgsavedir.BackColor = System.Drawing.SystemColors.Window
        resources.ApplyResources(Me.fgsavedir, "fgsavedir")
        Me.fgsavedir.Name = "fgsavedir"
        Me.fgsavedir.ReadOnly = True
        '
        'Label26
        '
        resources.ApplyResources(Me.Label26, "Label26")
        Me.Label26.ForeColor = System.Drawing.Color.Blue
        Me.Label26.Name = "Label26"
        '
        'fgwcdz
        '
        resources.ApplyResources(Me.fgwcdz, "fgwcdz")
        Me.fgwcdz.Name = "fgwcdz"
        Me.fgwcdz.UseVisualStyleBackColor = True
        '
        'Label24
        '
        resources.ApplyResources(Me.Label24, "Label24")
        Me.Label24.Name = "Label24"
        '
        'Label25
        '
        resources.ApplyResources(Me.Label25, "Label25")
        Me.Label25.Name = "Label25"
        '
        'fgsavefile
        '
        resources.ApplyResources(Me.fgsavefile, "fgsavefile")
        Me.fgsavefile.Name = "fgsavefile"
        '
        'GroupBox10
        '
        Me.GroupBox10.Controls.Add(Me.fgfs3)
        Me.GroupBox10.Controls.Add(Me.fgbtcheck)
        Me.GroupBox10.Controls.Add(Me.Label22)
        Me.GroupBox10.Controls.Add(Me.fggjzl)
        Me.GroupBox10.Controls.Add(Me.fgfs2)
        Me.GroupBox10.Controls.Add(Me.Label23)
        Me.GroupBox10.Controls.Add(Me.fgrow)
        Me.GroupBox10.Controls.Add(Me.fgfs1)
        resources.ApplyResources(Me.GroupBox10, "GroupBox10")
        Me.GroupBox10.Name = "GroupBox10"
        Me.GroupBox10.TabStop = False
        '
        'fgfs3
        '
        resources.ApplyResources(Me.fgfs3, "fgfs3")
        Me.fgfs3.Name = "fgfs3"
        Me.fgfs3.UseVisualStyleBackColor = True
        '
        'fgbtcheck
        '
        resources.ApplyResources(Me.fgbtcheck, "fgbtcheck")
        Me.fgbtcheck.Checked = True
        Me.fgbtcheck.CheckState = System.Windows.Forms.CheckState.Checked
        Me.fgbtcheck.Name = "fgbtcheck"
        Me.fgbtcheck.UseVisualStyleBackColor = True
        '
        'Label22
        '
        resources.ApplyResources(Me.Label22, "Label22")
        Me.Label22.Name = "Label22"
        '
        'fggjzl
        '
        Me.fggjzl.FormattingEnabled = True
        resources.ApplyResources(Me.fggjzl, "fggjzl")
        Me.fggjzl.Name = "fggjzl"
        '
        'fgfs2
        '
        resources.ApplyResources(Me.fgfs2, "fgfs2")
        Me.fgfs2.Name = "fgfs2"
        Me.fgfs2.UseVisualStyleBackColor = True
        '
        'Label23
        '
        resources.ApplyResources(Me.Label23, "Label23")
        Me.Label23.Name = "Label23"
        '
        'fgrow
        '
        resources.ApplyResources(Me.fgrow, "fgrow")
        Me.fgrow.Name = "fgrow"
        '
        'fgfs1
        '
        resources.ApplyResources(Me.fgfs1, "fgfs1")
        Me.fgfs1.Checked = True
        Me.fgfs1.Name = "fgfs1"
        Me.fgfs1.TabStop = True
        Me.fgfs1.UseVisualStyleBackColor = True
        '
        'Button9
        '
        resources.ApplyResources(Me.Button9, "Button9")
        Me.Button9.Name = "Button9"
        Me.Button9.UseVisualStyleBackColor = True
        '
        'fgfiletext
        '
        resources.ApplyResources(Me.fgfiletext, "fgfiletext")
        Me.fgfiletext.Name = "fgfiletext"
        '
        'Label21
        '
        resources.ApplyResources(Me.Label21, "Label21")
        Me.Label21.Name = "Label21"
        '
        'main
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Window
        Me.BackgroundImage = My.Resources.Excel合并精灵界面
        Me.Controls.Add(Me.fgbt)
        Me.Controls.Add(Me.zcts)
        Me.Controls.Add(Me.helpbt)
        Me.Controls.Add(Me.clearbt)
        Me.Controls.Add(Me.zcbt)
        Me.Controls.Add(Me.szbt)
        Me.Controls.Add(Me.hbbt)
        Me.Controls.Add(Me.closebutton)
        Me.Controls.Add(Me.minibutton)
        Me.Controls.Add(Me.btback)
        Me.Controls.Add(Me.Panel2)
        Me.Controls.Add(Me.Panel5)
        Me.Controls.Add(Me.Panel4)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.Panel3)
        Me.Controls.Add(Me.Panel6)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Name = "main"
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage2.ResumeLayout(False)
        Me.TabPage2.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.grap2.ResumeLayout(False)
        Me.grap2.PerformLayout()
        Me.TabPage3.ResumeLayout(False)
        Me.TabPage3.PerformLayout()
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.GroupBox5.ResumeLayout(False)
        Me.GroupBox5.PerformLayout()
        Me.GroupBox4.ResumeLayout(False)
        Me.GroupBox4.PerformLayout()
        Me.TabPage4.ResumeLayout(False)
        Me.GroupBox6.ResumeLayout(False)
        Me.GroupBox6.PerformLayout()
        Me.TabPage5.ResumeLayout(False)
        Me.GroupBox8.ResumeLayout(False)
        Me.GroupBox8.PerformLayout()
        Me.GroupBox7.ResumeLayout(False)
        Me.GroupBox7.PerformLayout()
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage1.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.Panel3.ResumeLayout(False)
        Me.GroupBox9.ResumeLayout(False)
        Me.GroupBox9.PerformLayout()
        Me.Panel4.ResumeLayout(False)
        Me.Panel4.PerformLayout()
        CType(Me.deljdpro, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel5.ResumeLayout(False)
        Me.Panel5.PerformLayout()
        Me.Panel6.ResumeLayout(False)
        Me.Panel6.PerformLayout()
        CType(Me.fgclpro, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox11.ResumeLayout(False)
        Me.GroupBox11.PerformLayout()
        Me.GroupBox10.ResumeLayout(False)
        Me.GroupBox10.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
End Namespace
