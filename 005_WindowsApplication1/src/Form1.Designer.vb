Partial Class Form1
    Inherits System.Windows.Forms.Form

    'メモ: 以下のプロシージャは Windows フォーム デザイナで必要です。
    'Windows フォーム デザイナを使用して変更できます。  
    'コード エディタを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog()
        Me.SaveFileDialog1 = New System.Windows.Forms.SaveFileDialog()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.Button15 = New System.Windows.Forms.Button()
        Me.DEMFileNameL = New System.Windows.Forms.Label()
        Me.GroupBox9 = New System.Windows.Forms.GroupBox()
        Me.Dz2L = New System.Windows.Forms.Label()
        Me.Dy2L = New System.Windows.Forms.Label()
        Me.Dx2L = New System.Windows.Forms.Label()
        Me.Zmax2L = New System.Windows.Forms.Label()
        Me.Ymax2L = New System.Windows.Forms.Label()
        Me.Xmax2L = New System.Windows.Forms.Label()
        Me.Nz2L = New System.Windows.Forms.Label()
        Me.Ny2L = New System.Windows.Forms.Label()
        Me.Nx2L = New System.Windows.Forms.Label()
        Me.Zmin2L = New System.Windows.Forms.Label()
        Me.Ymin2L = New System.Windows.Forms.Label()
        Me.Xmin2L = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.GroupBox4 = New System.Windows.Forms.GroupBox()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.FileNameL = New System.Windows.Forms.Label()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.DataL = New System.Windows.Forms.Label()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.CheckBox1 = New System.Windows.Forms.CheckBox()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.ComboBox1 = New System.Windows.Forms.ComboBox()
        Me.WNck = New System.Windows.Forms.RadioButton()
        Me.WAck = New System.Windows.Forms.RadioButton()
        Me.Button3 = New System.Windows.Forms.Button()
        Me.DzL = New System.Windows.Forms.Label()
        Me.DyL = New System.Windows.Forms.Label()
        Me.DxL = New System.Windows.Forms.Label()
        Me.FmaxL = New System.Windows.Forms.Label()
        Me.FminL = New System.Windows.Forms.Label()
        Me.ZmaxL = New System.Windows.Forms.Label()
        Me.YmaxL = New System.Windows.Forms.Label()
        Me.XmaxL = New System.Windows.Forms.Label()
        Me.ZminL = New System.Windows.Forms.Label()
        Me.YminL = New System.Windows.Forms.Label()
        Me.XminL = New System.Windows.Forms.Label()
        Me.sT = New System.Windows.Forms.TextBox()
        Me.αT = New System.Windows.Forms.TextBox()
        Me.NzT = New System.Windows.Forms.TextBox()
        Me.NyT = New System.Windows.Forms.TextBox()
        Me.NxT = New System.Windows.Forms.TextBox()
        Me.ZmaxT = New System.Windows.Forms.TextBox()
        Me.YmaxT = New System.Windows.Forms.TextBox()
        Me.XmaxT = New System.Windows.Forms.TextBox()
        Me.ZminT = New System.Windows.Forms.TextBox()
        Me.YminT = New System.Windows.Forms.TextBox()
        Me.XminT = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.TabPage4 = New System.Windows.Forms.TabPage()
        Me.GroupBox12 = New System.Windows.Forms.GroupBox()
        Me.Button17 = New System.Windows.Forms.Button()
        Me.LightDipT = New System.Windows.Forms.TextBox()
        Me.LightTrendT = New System.Windows.Forms.TextBox()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.hedlightCk = New System.Windows.Forms.CheckBox()
        Me.GroupBox11 = New System.Windows.Forms.GroupBox()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.GroupBox10 = New System.Windows.Forms.GroupBox()
        Me.ZDT = New System.Windows.Forms.TextBox()
        Me.YDT = New System.Windows.Forms.TextBox()
        Me.XDT = New System.Windows.Forms.TextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Button16 = New System.Windows.Forms.Button()
        Me.RL = New System.Windows.Forms.Label()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.RT = New System.Windows.Forms.TextBox()
        Me.φT = New System.Windows.Forms.TextBox()
        Me.θT = New System.Windows.Forms.TextBox()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.TabPage3 = New System.Windows.Forms.TabPage()
        Me.GroupBox8 = New System.Windows.Forms.GroupBox()
        Me.EDtT = New System.Windows.Forms.TextBox()
        Me.DtT = New System.Windows.Forms.TextBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.GroupBox7 = New System.Windows.Forms.GroupBox()
        Me.BackCk = New System.Windows.Forms.CheckBox()
        Me.GridS3Ck = New System.Windows.Forms.CheckBox()
        Me.GridLineCk = New System.Windows.Forms.CheckBox()
        Me.PointCk = New System.Windows.Forms.CheckBox()
        Me.GroupBox6 = New System.Windows.Forms.GroupBox()
        Me.Button8 = New System.Windows.Forms.Button()
        Me.DanmenCk = New System.Windows.Forms.CheckBox()
        Me.ConCk = New System.Windows.Forms.CheckBox()
        Me.DanmenT = New System.Windows.Forms.TextBox()
        Me.CountL = New System.Windows.Forms.Label()
        Me.ZOP = New System.Windows.Forms.RadioButton()
        Me.YOP = New System.Windows.Forms.RadioButton()
        Me.XOP = New System.Windows.Forms.RadioButton()
        Me.maxL = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.minL = New System.Windows.Forms.Label()
        Me.GroupBox5 = New System.Windows.Forms.GroupBox()
        Me.TouchiVT = New System.Windows.Forms.TextBox()
        Me.TouchiVC = New System.Windows.Forms.CheckBox()
        Me.Button7 = New System.Windows.Forms.Button()
        Me.ParcentT = New System.Windows.Forms.TextBox()
        Me.ToumeiCK = New System.Windows.Forms.CheckBox()
        Me.ZGridCk = New System.Windows.Forms.CheckBox()
        Me.YGridCk = New System.Windows.Forms.CheckBox()
        Me.XGridCk = New System.Windows.Forms.CheckBox()
        Me.Button6 = New System.Windows.Forms.Button()
        Me.EndL = New System.Windows.Forms.Label()
        Me.IntervalT = New System.Windows.Forms.TextBox()
        Me.FaceNT = New System.Windows.Forms.TextBox()
        Me.StartT = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Fmax2L = New System.Windows.Forms.Label()
        Me.Fmin2L = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Button4 = New System.Windows.Forms.Button()
        Me.Button5 = New System.Windows.Forms.Button()
        Me.Button9 = New System.Windows.Forms.Button()
        Me.Button10 = New System.Windows.Forms.Button()
        Me.Button11 = New System.Windows.Forms.Button()
        Me.Button12 = New System.Windows.Forms.Button()
        Me.Button13 = New System.Windows.Forms.Button()
        Me.Button14 = New System.Windows.Forms.Button()
        Me.TabControl1.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.GroupBox9.SuspendLayout()
        Me.GroupBox4.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.TabPage4.SuspendLayout()
        Me.GroupBox12.SuspendLayout()
        Me.GroupBox11.SuspendLayout()
        Me.GroupBox10.SuspendLayout()
        Me.TabPage3.SuspendLayout()
        Me.GroupBox8.SuspendLayout()
        Me.GroupBox7.SuspendLayout()
        Me.GroupBox6.SuspendLayout()
        Me.GroupBox5.SuspendLayout()
        Me.SuspendLayout()
        '
        'OpenFileDialog1
        '
        Me.OpenFileDialog1.FileName = "OpenFileDialog1"
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Controls.Add(Me.TabPage4)
        Me.TabControl1.Controls.Add(Me.TabPage3)
        Me.TabControl1.Location = New System.Drawing.Point(12, 12)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(450, 447)
        Me.TabControl1.TabIndex = 0
        '
        'TabPage1
        '
        Me.TabPage1.BackColor = System.Drawing.SystemColors.Control
        Me.TabPage1.Controls.Add(Me.Button15)
        Me.TabPage1.Controls.Add(Me.DEMFileNameL)
        Me.TabPage1.Controls.Add(Me.GroupBox9)
        Me.TabPage1.Controls.Add(Me.GroupBox4)
        Me.TabPage1.Controls.Add(Me.FileNameL)
        Me.TabPage1.Controls.Add(Me.GroupBox1)
        Me.TabPage1.Location = New System.Drawing.Point(4, 21)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(442, 422)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "ファイル入力"
        '
        'Button15
        '
        Me.Button15.Location = New System.Drawing.Point(136, 367)
        Me.Button15.Name = "Button15"
        Me.Button15.Size = New System.Drawing.Size(157, 29)
        Me.Button15.TabIndex = 8
        Me.Button15.Text = "全データのクリア"
        Me.Button15.UseVisualStyleBackColor = True
        '
        'DEMFileNameL
        '
        Me.DEMFileNameL.AutoSize = True
        Me.DEMFileNameL.ForeColor = System.Drawing.Color.Teal
        Me.DEMFileNameL.Location = New System.Drawing.Point(16, 335)
        Me.DEMFileNameL.Name = "DEMFileNameL"
        Me.DEMFileNameL.Size = New System.Drawing.Size(218, 12)
        Me.DEMFileNameL.TabIndex = 7
        Me.DEMFileNameL.Text = "格子データ（DEM）ファイルは開かれていません"
        '
        'GroupBox9
        '
        Me.GroupBox9.Controls.Add(Me.Dz2L)
        Me.GroupBox9.Controls.Add(Me.Dy2L)
        Me.GroupBox9.Controls.Add(Me.Dx2L)
        Me.GroupBox9.Controls.Add(Me.Zmax2L)
        Me.GroupBox9.Controls.Add(Me.Ymax2L)
        Me.GroupBox9.Controls.Add(Me.Xmax2L)
        Me.GroupBox9.Controls.Add(Me.Nz2L)
        Me.GroupBox9.Controls.Add(Me.Ny2L)
        Me.GroupBox9.Controls.Add(Me.Nx2L)
        Me.GroupBox9.Controls.Add(Me.Zmin2L)
        Me.GroupBox9.Controls.Add(Me.Ymin2L)
        Me.GroupBox9.Controls.Add(Me.Xmin2L)
        Me.GroupBox9.Controls.Add(Me.Label10)
        Me.GroupBox9.Location = New System.Drawing.Point(166, 139)
        Me.GroupBox9.Name = "GroupBox9"
        Me.GroupBox9.Size = New System.Drawing.Size(224, 179)
        Me.GroupBox9.TabIndex = 6
        Me.GroupBox9.TabStop = False
        Me.GroupBox9.Text = "入力した格子データ"
        '
        'Dz2L
        '
        Me.Dz2L.AutoSize = True
        Me.Dz2L.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Dz2L.Location = New System.Drawing.Point(155, 145)
        Me.Dz2L.Name = "Dz2L"
        Me.Dz2L.Size = New System.Drawing.Size(43, 12)
        Me.Dz2L.TabIndex = 18
        Me.Dz2L.Text = "NoData"
        '
        'Dy2L
        '
        Me.Dy2L.AutoSize = True
        Me.Dy2L.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Dy2L.Location = New System.Drawing.Point(155, 119)
        Me.Dy2L.Name = "Dy2L"
        Me.Dy2L.Size = New System.Drawing.Size(43, 12)
        Me.Dy2L.TabIndex = 17
        Me.Dy2L.Text = "NoData"
        '
        'Dx2L
        '
        Me.Dx2L.AutoSize = True
        Me.Dx2L.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Dx2L.Location = New System.Drawing.Point(155, 96)
        Me.Dx2L.Name = "Dx2L"
        Me.Dx2L.Size = New System.Drawing.Size(43, 12)
        Me.Dx2L.TabIndex = 16
        Me.Dx2L.Text = "NoData"
        '
        'Zmax2L
        '
        Me.Zmax2L.AutoSize = True
        Me.Zmax2L.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Zmax2L.Location = New System.Drawing.Point(57, 144)
        Me.Zmax2L.Name = "Zmax2L"
        Me.Zmax2L.Size = New System.Drawing.Size(43, 12)
        Me.Zmax2L.TabIndex = 15
        Me.Zmax2L.Text = "NoData"
        '
        'Ymax2L
        '
        Me.Ymax2L.AutoSize = True
        Me.Ymax2L.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Ymax2L.Location = New System.Drawing.Point(57, 119)
        Me.Ymax2L.Name = "Ymax2L"
        Me.Ymax2L.Size = New System.Drawing.Size(43, 12)
        Me.Ymax2L.TabIndex = 14
        Me.Ymax2L.Text = "NoData"
        '
        'Xmax2L
        '
        Me.Xmax2L.AutoSize = True
        Me.Xmax2L.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Xmax2L.Location = New System.Drawing.Point(57, 96)
        Me.Xmax2L.Name = "Xmax2L"
        Me.Xmax2L.Size = New System.Drawing.Size(43, 12)
        Me.Xmax2L.TabIndex = 13
        Me.Xmax2L.Text = "NoData"
        '
        'Nz2L
        '
        Me.Nz2L.AutoSize = True
        Me.Nz2L.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Nz2L.Location = New System.Drawing.Point(155, 73)
        Me.Nz2L.Name = "Nz2L"
        Me.Nz2L.Size = New System.Drawing.Size(43, 12)
        Me.Nz2L.TabIndex = 12
        Me.Nz2L.Text = "NoData"
        '
        'Ny2L
        '
        Me.Ny2L.AutoSize = True
        Me.Ny2L.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Ny2L.Location = New System.Drawing.Point(155, 48)
        Me.Ny2L.Name = "Ny2L"
        Me.Ny2L.Size = New System.Drawing.Size(43, 12)
        Me.Ny2L.TabIndex = 11
        Me.Ny2L.Text = "NoData"
        '
        'Nx2L
        '
        Me.Nx2L.AutoSize = True
        Me.Nx2L.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Nx2L.Location = New System.Drawing.Point(155, 25)
        Me.Nx2L.Name = "Nx2L"
        Me.Nx2L.Size = New System.Drawing.Size(43, 12)
        Me.Nx2L.TabIndex = 10
        Me.Nx2L.Text = "NoData"
        '
        'Zmin2L
        '
        Me.Zmin2L.AutoSize = True
        Me.Zmin2L.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Zmin2L.Location = New System.Drawing.Point(57, 73)
        Me.Zmin2L.Name = "Zmin2L"
        Me.Zmin2L.Size = New System.Drawing.Size(43, 12)
        Me.Zmin2L.TabIndex = 9
        Me.Zmin2L.Text = "NoData"
        '
        'Ymin2L
        '
        Me.Ymin2L.AutoSize = True
        Me.Ymin2L.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Ymin2L.Location = New System.Drawing.Point(57, 48)
        Me.Ymin2L.Name = "Ymin2L"
        Me.Ymin2L.Size = New System.Drawing.Size(43, 12)
        Me.Ymin2L.TabIndex = 8
        Me.Ymin2L.Text = "NoData"
        '
        'Xmin2L
        '
        Me.Xmin2L.AutoSize = True
        Me.Xmin2L.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Xmin2L.Location = New System.Drawing.Point(57, 25)
        Me.Xmin2L.Name = "Xmin2L"
        Me.Xmin2L.Size = New System.Drawing.Size(43, 12)
        Me.Xmin2L.TabIndex = 7
        Me.Xmin2L.Text = "NoData"
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(15, 24)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(132, 132)
        Me.Label10.TabIndex = 6
        Me.Label10.Text = "X min                     Nx" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Y min                     Ny" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Z min                     Nz" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "X max                    Dx" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Y max                    Dy" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Z max                    Dz"
        '
        'GroupBox4
        '
        Me.GroupBox4.Controls.Add(Me.Button2)
        Me.GroupBox4.Location = New System.Drawing.Point(16, 139)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.Size = New System.Drawing.Size(139, 179)
        Me.GroupBox4.TabIndex = 2
        Me.GroupBox4.TabStop = False
        Me.GroupBox4.Text = "格子データ入力"
        '
        'Button2
        '
        Me.Button2.Location = New System.Drawing.Point(19, 73)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(103, 28)
        Me.Button2.TabIndex = 3
        Me.Button2.Text = "格子データ"
        Me.Button2.UseVisualStyleBackColor = True
        '
        'FileNameL
        '
        Me.FileNameL.AutoSize = True
        Me.FileNameL.ForeColor = System.Drawing.Color.Teal
        Me.FileNameL.Location = New System.Drawing.Point(16, 116)
        Me.FileNameL.Name = "FileNameL"
        Me.FileNameL.Size = New System.Drawing.Size(182, 12)
        Me.FileNameL.TabIndex = 1
        Me.FileNameL.Text = "測定データファイルは開かれていません"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.DataL)
        Me.GroupBox1.Controls.Add(Me.Button1)
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Location = New System.Drawing.Point(16, 15)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(374, 91)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "測定データ入力"
        '
        'DataL
        '
        Me.DataL.AutoSize = True
        Me.DataL.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.DataL.Location = New System.Drawing.Point(220, 53)
        Me.DataL.Name = "DataL"
        Me.DataL.Size = New System.Drawing.Size(43, 12)
        Me.DataL.TabIndex = 2
        Me.DataL.Text = "NoData"
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(29, 46)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(110, 27)
        Me.Button1.TabIndex = 1
        Me.Button1.Text = "測定データ"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(27, 22)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(236, 12)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "id，x，y，z，f（x，y，z）                     データ数"
        '
        'TabPage2
        '
        Me.TabPage2.BackColor = System.Drawing.SystemColors.Control
        Me.TabPage2.Controls.Add(Me.GroupBox2)
        Me.TabPage2.Location = New System.Drawing.Point(4, 21)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage2.Size = New System.Drawing.Size(442, 422)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "格子点値の計算"
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.CheckBox1)
        Me.GroupBox2.Controls.Add(Me.GroupBox3)
        Me.GroupBox2.Controls.Add(Me.DzL)
        Me.GroupBox2.Controls.Add(Me.DyL)
        Me.GroupBox2.Controls.Add(Me.DxL)
        Me.GroupBox2.Controls.Add(Me.FmaxL)
        Me.GroupBox2.Controls.Add(Me.FminL)
        Me.GroupBox2.Controls.Add(Me.ZmaxL)
        Me.GroupBox2.Controls.Add(Me.YmaxL)
        Me.GroupBox2.Controls.Add(Me.XmaxL)
        Me.GroupBox2.Controls.Add(Me.ZminL)
        Me.GroupBox2.Controls.Add(Me.YminL)
        Me.GroupBox2.Controls.Add(Me.XminL)
        Me.GroupBox2.Controls.Add(Me.sT)
        Me.GroupBox2.Controls.Add(Me.αT)
        Me.GroupBox2.Controls.Add(Me.NzT)
        Me.GroupBox2.Controls.Add(Me.NyT)
        Me.GroupBox2.Controls.Add(Me.NxT)
        Me.GroupBox2.Controls.Add(Me.ZmaxT)
        Me.GroupBox2.Controls.Add(Me.YmaxT)
        Me.GroupBox2.Controls.Add(Me.XmaxT)
        Me.GroupBox2.Controls.Add(Me.ZminT)
        Me.GroupBox2.Controls.Add(Me.YminT)
        Me.GroupBox2.Controls.Add(Me.XminT)
        Me.GroupBox2.Controls.Add(Me.Label4)
        Me.GroupBox2.Controls.Add(Me.Label3)
        Me.GroupBox2.Location = New System.Drawing.Point(17, 16)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(328, 388)
        Me.GroupBox2.TabIndex = 0
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "格子データ推定"
        '
        'CheckBox1
        '
        Me.CheckBox1.AutoSize = True
        Me.CheckBox1.Location = New System.Drawing.Point(171, 362)
        Me.CheckBox1.Name = "CheckBox1"
        Me.CheckBox1.Size = New System.Drawing.Size(66, 16)
        Me.CheckBox1.TabIndex = 28
        Me.CheckBox1.Text = "重みなし"
        Me.CheckBox1.UseVisualStyleBackColor = True
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.ComboBox1)
        Me.GroupBox3.Controls.Add(Me.WNck)
        Me.GroupBox3.Controls.Add(Me.WAck)
        Me.GroupBox3.Controls.Add(Me.Button3)
        Me.GroupBox3.Location = New System.Drawing.Point(11, 242)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(149, 133)
        Me.GroupBox3.TabIndex = 27
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "推定法の選択"
        '
        'ComboBox1
        '
        Me.ComboBox1.FormattingEnabled = True
        Me.ComboBox1.Location = New System.Drawing.Point(23, 68)
        Me.ComboBox1.Name = "ComboBox1"
        Me.ComboBox1.Size = New System.Drawing.Size(101, 20)
        Me.ComboBox1.TabIndex = 3
        Me.ComboBox1.Text = "関数の選択"
        Me.ComboBox1.Visible = False
        '
        'WNck
        '
        Me.WNck.AutoSize = True
        Me.WNck.Location = New System.Drawing.Point(22, 47)
        Me.WNck.Name = "WNck"
        Me.WNck.Size = New System.Drawing.Size(103, 16)
        Me.WNck.TabIndex = 2
        Me.WNck.TabStop = True
        Me.WNck.Text = "加重N次補間法"
        Me.WNck.UseVisualStyleBackColor = True
        '
        'WAck
        '
        Me.WAck.AutoSize = True
        Me.WAck.Checked = True
        Me.WAck.Location = New System.Drawing.Point(22, 25)
        Me.WAck.Name = "WAck"
        Me.WAck.Size = New System.Drawing.Size(83, 16)
        Me.WAck.TabIndex = 1
        Me.WAck.TabStop = True
        Me.WAck.Text = "加重平均法"
        Me.WAck.UseVisualStyleBackColor = True
        '
        'Button3
        '
        Me.Button3.Enabled = False
        Me.Button3.Location = New System.Drawing.Point(22, 95)
        Me.Button3.Name = "Button3"
        Me.Button3.Size = New System.Drawing.Size(105, 24)
        Me.Button3.TabIndex = 0
        Me.Button3.Text = "推定実行"
        Me.Button3.UseVisualStyleBackColor = True
        '
        'DzL
        '
        Me.DzL.AutoSize = True
        Me.DzL.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.DzL.Location = New System.Drawing.Point(258, 297)
        Me.DzL.Name = "DzL"
        Me.DzL.Size = New System.Drawing.Size(18, 12)
        Me.DzL.TabIndex = 26
        Me.DzL.Text = "Dz"
        '
        'DyL
        '
        Me.DyL.AutoSize = True
        Me.DyL.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.DyL.Location = New System.Drawing.Point(258, 274)
        Me.DyL.Name = "DyL"
        Me.DyL.Size = New System.Drawing.Size(19, 12)
        Me.DyL.TabIndex = 25
        Me.DyL.Text = "Dy"
        '
        'DxL
        '
        Me.DxL.AutoSize = True
        Me.DxL.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.DxL.Location = New System.Drawing.Point(258, 252)
        Me.DxL.Name = "DxL"
        Me.DxL.Size = New System.Drawing.Size(19, 12)
        Me.DxL.TabIndex = 24
        Me.DxL.Text = "Dx"
        '
        'FmaxL
        '
        Me.FmaxL.AutoSize = True
        Me.FmaxL.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.FmaxL.Location = New System.Drawing.Point(66, 203)
        Me.FmaxL.Name = "FmaxL"
        Me.FmaxL.Size = New System.Drawing.Size(33, 12)
        Me.FmaxL.TabIndex = 23
        Me.FmaxL.Text = "Fmax"
        '
        'FminL
        '
        Me.FminL.AutoSize = True
        Me.FminL.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.FminL.Location = New System.Drawing.Point(66, 179)
        Me.FminL.Name = "FminL"
        Me.FminL.Size = New System.Drawing.Size(30, 12)
        Me.FminL.TabIndex = 22
        Me.FminL.Text = "Fmin"
        '
        'ZmaxL
        '
        Me.ZmaxL.AutoSize = True
        Me.ZmaxL.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.ZmaxL.Location = New System.Drawing.Point(66, 155)
        Me.ZmaxL.Name = "ZmaxL"
        Me.ZmaxL.Size = New System.Drawing.Size(33, 12)
        Me.ZmaxL.TabIndex = 21
        Me.ZmaxL.Text = "Zmax"
        '
        'YmaxL
        '
        Me.YmaxL.AutoSize = True
        Me.YmaxL.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.YmaxL.Location = New System.Drawing.Point(66, 132)
        Me.YmaxL.Name = "YmaxL"
        Me.YmaxL.Size = New System.Drawing.Size(33, 12)
        Me.YmaxL.TabIndex = 20
        Me.YmaxL.Text = "Ymax"
        '
        'XmaxL
        '
        Me.XmaxL.AutoSize = True
        Me.XmaxL.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.XmaxL.Location = New System.Drawing.Point(66, 107)
        Me.XmaxL.Name = "XmaxL"
        Me.XmaxL.Size = New System.Drawing.Size(33, 12)
        Me.XmaxL.TabIndex = 19
        Me.XmaxL.Text = "Xmax"
        '
        'ZminL
        '
        Me.ZminL.AutoSize = True
        Me.ZminL.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.ZminL.Location = New System.Drawing.Point(66, 84)
        Me.ZminL.Name = "ZminL"
        Me.ZminL.Size = New System.Drawing.Size(30, 12)
        Me.ZminL.TabIndex = 18
        Me.ZminL.Text = "Zmin"
        '
        'YminL
        '
        Me.YminL.AutoSize = True
        Me.YminL.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.YminL.Location = New System.Drawing.Point(66, 58)
        Me.YminL.Name = "YminL"
        Me.YminL.Size = New System.Drawing.Size(30, 12)
        Me.YminL.TabIndex = 17
        Me.YminL.Text = "Ymin"
        '
        'XminL
        '
        Me.XminL.AutoSize = True
        Me.XminL.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.XminL.Location = New System.Drawing.Point(66, 35)
        Me.XminL.Name = "XminL"
        Me.XminL.Size = New System.Drawing.Size(30, 12)
        Me.XminL.TabIndex = 16
        Me.XminL.Text = "Xmin"
        '
        'sT
        '
        Me.sT.Location = New System.Drawing.Point(256, 342)
        Me.sT.Name = "sT"
        Me.sT.Size = New System.Drawing.Size(46, 19)
        Me.sT.TabIndex = 12
        Me.sT.Text = "2"
        '
        'αT
        '
        Me.αT.Location = New System.Drawing.Point(256, 324)
        Me.αT.Name = "αT"
        Me.αT.Size = New System.Drawing.Size(46, 19)
        Me.αT.TabIndex = 11
        Me.αT.Text = "0"
        '
        'NzT
        '
        Me.NzT.Location = New System.Drawing.Point(256, 217)
        Me.NzT.Name = "NzT"
        Me.NzT.Size = New System.Drawing.Size(46, 19)
        Me.NzT.TabIndex = 10
        '
        'NyT
        '
        Me.NyT.Location = New System.Drawing.Point(256, 199)
        Me.NyT.Name = "NyT"
        Me.NyT.Size = New System.Drawing.Size(46, 19)
        Me.NyT.TabIndex = 9
        '
        'NxT
        '
        Me.NxT.Location = New System.Drawing.Point(256, 181)
        Me.NxT.Name = "NxT"
        Me.NxT.Size = New System.Drawing.Size(46, 19)
        Me.NxT.TabIndex = 8
        '
        'ZmaxT
        '
        Me.ZmaxT.Location = New System.Drawing.Point(256, 143)
        Me.ZmaxT.Name = "ZmaxT"
        Me.ZmaxT.Size = New System.Drawing.Size(46, 19)
        Me.ZmaxT.TabIndex = 7
        '
        'YmaxT
        '
        Me.YmaxT.Location = New System.Drawing.Point(256, 125)
        Me.YmaxT.Name = "YmaxT"
        Me.YmaxT.Size = New System.Drawing.Size(46, 19)
        Me.YmaxT.TabIndex = 6
        '
        'XmaxT
        '
        Me.XmaxT.Location = New System.Drawing.Point(256, 107)
        Me.XmaxT.Name = "XmaxT"
        Me.XmaxT.Size = New System.Drawing.Size(46, 19)
        Me.XmaxT.TabIndex = 5
        '
        'ZminT
        '
        Me.ZminT.Location = New System.Drawing.Point(256, 73)
        Me.ZminT.Name = "ZminT"
        Me.ZminT.Size = New System.Drawing.Size(46, 19)
        Me.ZminT.TabIndex = 4
        '
        'YminT
        '
        Me.YminT.Location = New System.Drawing.Point(256, 55)
        Me.YminT.Name = "YminT"
        Me.YminT.Size = New System.Drawing.Size(46, 19)
        Me.YminT.TabIndex = 3
        '
        'XminT
        '
        Me.XminT.Location = New System.Drawing.Point(256, 37)
        Me.XminT.Name = "XminT"
        Me.XminT.Size = New System.Drawing.Size(46, 19)
        Me.XminT.TabIndex = 2
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(169, 35)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(65, 324)
        Me.Label4.TabIndex = 1
        Me.Label4.Text = "X min" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Y min" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Z min" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "X max" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Y max" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Z max" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Nx (X Grid)" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Ny (Y Grid)" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Nz (Z Grid)" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Dx (X Grid)" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Dy (Y Grid)" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Dz (Z Grid)" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "            α" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "             s"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(23, 35)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(37, 180)
        Me.Label3.TabIndex = 0
        Me.Label3.Text = "X min" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Y min" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Z min" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "X max" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Y max" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Z max" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "F min" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "F max"
        '
        'TabPage4
        '
        Me.TabPage4.BackColor = System.Drawing.SystemColors.Control
        Me.TabPage4.Controls.Add(Me.GroupBox12)
        Me.TabPage4.Controls.Add(Me.GroupBox11)
        Me.TabPage4.Controls.Add(Me.GroupBox10)
        Me.TabPage4.Location = New System.Drawing.Point(4, 21)
        Me.TabPage4.Name = "TabPage4"
        Me.TabPage4.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage4.Size = New System.Drawing.Size(442, 422)
        Me.TabPage4.TabIndex = 3
        Me.TabPage4.Text = "視点設定"
        '
        'GroupBox12
        '
        Me.GroupBox12.Controls.Add(Me.Button17)
        Me.GroupBox12.Controls.Add(Me.LightDipT)
        Me.GroupBox12.Controls.Add(Me.LightTrendT)
        Me.GroupBox12.Controls.Add(Me.Label17)
        Me.GroupBox12.Controls.Add(Me.hedlightCk)
        Me.GroupBox12.Location = New System.Drawing.Point(16, 273)
        Me.GroupBox12.Name = "GroupBox12"
        Me.GroupBox12.Size = New System.Drawing.Size(223, 132)
        Me.GroupBox12.TabIndex = 2
        Me.GroupBox12.TabStop = False
        Me.GroupBox12.Text = "光源の設定"
        '
        'Button17
        '
        Me.Button17.Location = New System.Drawing.Point(32, 96)
        Me.Button17.Name = "Button17"
        Me.Button17.Size = New System.Drawing.Size(154, 27)
        Me.Button17.TabIndex = 4
        Me.Button17.Text = "デフォルト設定"
        Me.Button17.UseVisualStyleBackColor = True
        '
        'LightDipT
        '
        Me.LightDipT.Location = New System.Drawing.Point(163, 67)
        Me.LightDipT.Name = "LightDipT"
        Me.LightDipT.Size = New System.Drawing.Size(40, 19)
        Me.LightDipT.TabIndex = 3
        Me.LightDipT.Text = "45"
        '
        'LightTrendT
        '
        Me.LightTrendT.Location = New System.Drawing.Point(163, 49)
        Me.LightTrendT.Name = "LightTrendT"
        Me.LightTrendT.Size = New System.Drawing.Size(40, 19)
        Me.LightTrendT.TabIndex = 2
        Me.LightTrendT.Text = "180"
        '
        'Label17
        '
        Me.Label17.AutoSize = True
        Me.Label17.Location = New System.Drawing.Point(18, 49)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(140, 36)
        Me.Label17.TabIndex = 1
        Me.Label17.Text = "光源方向（北から時計回り）" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "光源伏角（水平から下向き）"
        '
        'hedlightCk
        '
        Me.hedlightCk.AutoSize = True
        Me.hedlightCk.Location = New System.Drawing.Point(20, 23)
        Me.hedlightCk.Name = "hedlightCk"
        Me.hedlightCk.Size = New System.Drawing.Size(103, 16)
        Me.hedlightCk.TabIndex = 0
        Me.hedlightCk.Text = "ヘッドライトにする"
        Me.hedlightCk.UseVisualStyleBackColor = True
        '
        'GroupBox11
        '
        Me.GroupBox11.Controls.Add(Me.Label16)
        Me.GroupBox11.Controls.Add(Me.Label15)
        Me.GroupBox11.Controls.Add(Me.Label14)
        Me.GroupBox11.Controls.Add(Me.Label13)
        Me.GroupBox11.Location = New System.Drawing.Point(251, 10)
        Me.GroupBox11.Name = "GroupBox11"
        Me.GroupBox11.Size = New System.Drawing.Size(181, 395)
        Me.GroupBox11.TabIndex = 1
        Me.GroupBox11.TabStop = False
        Me.GroupBox11.Text = "視点方向と視点伏角"
        '
        'Label16
        '
        Me.Label16.AutoSize = True
        Me.Label16.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label16.Location = New System.Drawing.Point(7, 358)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(63, 13)
        Me.Label16.TabIndex = 5
        Me.Label16.Text = "視点伏角"
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label15.Location = New System.Drawing.Point(7, 153)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(63, 13)
        Me.Label15.TabIndex = 4
        Me.Label15.Text = "視点方向"
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label14.Location = New System.Drawing.Point(8, 317)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(11, 12)
        Me.Label14.TabIndex = 3
        Me.Label14.Text = "0"
        Me.Label14.Visible = False
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label13.Location = New System.Drawing.Point(138, 20)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(11, 12)
        Me.Label13.TabIndex = 2
        Me.Label13.Text = "0"
        Me.Label13.Visible = False
        '
        'GroupBox10
        '
        Me.GroupBox10.Controls.Add(Me.ZDT)
        Me.GroupBox10.Controls.Add(Me.YDT)
        Me.GroupBox10.Controls.Add(Me.XDT)
        Me.GroupBox10.Controls.Add(Me.Label7)
        Me.GroupBox10.Controls.Add(Me.Button16)
        Me.GroupBox10.Controls.Add(Me.RL)
        Me.GroupBox10.Controls.Add(Me.Label12)
        Me.GroupBox10.Controls.Add(Me.RT)
        Me.GroupBox10.Controls.Add(Me.φT)
        Me.GroupBox10.Controls.Add(Me.θT)
        Me.GroupBox10.Controls.Add(Me.Label11)
        Me.GroupBox10.Location = New System.Drawing.Point(16, 10)
        Me.GroupBox10.Name = "GroupBox10"
        Me.GroupBox10.Size = New System.Drawing.Size(223, 257)
        Me.GroupBox10.TabIndex = 0
        Me.GroupBox10.TabStop = False
        Me.GroupBox10.Text = "視点位置・方向設定"
        '
        'ZDT
        '
        Me.ZDT.Location = New System.Drawing.Point(124, 190)
        Me.ZDT.Name = "ZDT"
        Me.ZDT.Size = New System.Drawing.Size(62, 19)
        Me.ZDT.TabIndex = 11
        Me.ZDT.Text = "1"
        '
        'YDT
        '
        Me.YDT.Location = New System.Drawing.Point(124, 168)
        Me.YDT.Name = "YDT"
        Me.YDT.Size = New System.Drawing.Size(62, 19)
        Me.YDT.TabIndex = 10
        Me.YDT.Text = "1"
        '
        'XDT
        '
        Me.XDT.Location = New System.Drawing.Point(124, 146)
        Me.XDT.Name = "XDT"
        Me.XDT.Size = New System.Drawing.Size(62, 19)
        Me.XDT.TabIndex = 9
        Me.XDT.Text = "1"
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(36, 148)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(82, 60)
        Me.Label7.TabIndex = 8
        Me.Label7.Text = "X軸方向の強調" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Y軸方向の強調" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Z軸方向の強調" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
        '
        'Button16
        '
        Me.Button16.Location = New System.Drawing.Point(32, 220)
        Me.Button16.Name = "Button16"
        Me.Button16.Size = New System.Drawing.Size(154, 27)
        Me.Button16.TabIndex = 6
        Me.Button16.Text = "デフォルト設定"
        Me.Button16.UseVisualStyleBackColor = True
        '
        'RL
        '
        Me.RL.AutoSize = True
        Me.RL.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.RL.Location = New System.Drawing.Point(44, 50)
        Me.RL.Name = "RL"
        Me.RL.Size = New System.Drawing.Size(11, 12)
        Me.RL.TabIndex = 5
        Me.RL.Text = "0"
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Location = New System.Drawing.Point(37, 27)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(131, 12)
        Me.Label12.TabIndex = 4
        Me.Label12.Text = "格子中心と格子隅の距離"
        '
        'RT
        '
        Me.RT.Location = New System.Drawing.Point(162, 112)
        Me.RT.Name = "RT"
        Me.RT.Size = New System.Drawing.Size(44, 19)
        Me.RT.TabIndex = 3
        Me.RT.Text = "0"
        '
        'φT
        '
        Me.φT.Location = New System.Drawing.Point(162, 94)
        Me.φT.Name = "φT"
        Me.φT.Size = New System.Drawing.Size(44, 19)
        Me.φT.TabIndex = 2
        Me.φT.Text = "55"
        '
        'θT
        '
        Me.θT.Location = New System.Drawing.Point(162, 76)
        Me.θT.Name = "θT"
        Me.θT.Size = New System.Drawing.Size(44, 19)
        Me.θT.TabIndex = 1
        Me.θT.Text = "195"
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(15, 74)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(140, 60)
        Me.Label11.TabIndex = 0
        Me.Label11.Text = "視点方向（北から時計回り）" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "視点伏角（水平から下向き）" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "視点距離（格子中心から）"
        '
        'TabPage3
        '
        Me.TabPage3.BackColor = System.Drawing.SystemColors.Control
        Me.TabPage3.Controls.Add(Me.GroupBox8)
        Me.TabPage3.Controls.Add(Me.Label8)
        Me.TabPage3.Controls.Add(Me.GroupBox7)
        Me.TabPage3.Controls.Add(Me.GroupBox6)
        Me.TabPage3.Controls.Add(Me.GroupBox5)
        Me.TabPage3.Controls.Add(Me.Fmax2L)
        Me.TabPage3.Controls.Add(Me.Fmin2L)
        Me.TabPage3.Controls.Add(Me.Label2)
        Me.TabPage3.Location = New System.Drawing.Point(4, 21)
        Me.TabPage3.Name = "TabPage3"
        Me.TabPage3.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage3.Size = New System.Drawing.Size(442, 422)
        Me.TabPage3.TabIndex = 4
        Me.TabPage3.Text = "描写＆出力設定"
        '
        'GroupBox8
        '
        Me.GroupBox8.Controls.Add(Me.EDtT)
        Me.GroupBox8.Controls.Add(Me.DtT)
        Me.GroupBox8.Controls.Add(Me.Label9)
        Me.GroupBox8.Location = New System.Drawing.Point(234, 347)
        Me.GroupBox8.Name = "GroupBox8"
        Me.GroupBox8.Size = New System.Drawing.Size(190, 64)
        Me.GroupBox8.TabIndex = 7
        Me.GroupBox8.TabStop = False
        Me.GroupBox8.Text = "等値面動画設定"
        '
        'EDtT
        '
        Me.EDtT.Location = New System.Drawing.Point(130, 36)
        Me.EDtT.Name = "EDtT"
        Me.EDtT.Size = New System.Drawing.Size(39, 19)
        Me.EDtT.TabIndex = 2
        Me.EDtT.Text = "0.5"
        '
        'DtT
        '
        Me.DtT.Location = New System.Drawing.Point(130, 18)
        Me.DtT.Name = "DtT"
        Me.DtT.Size = New System.Drawing.Size(39, 19)
        Me.DtT.TabIndex = 1
        Me.DtT.Text = "3"
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(12, 19)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(111, 36)
        Me.Label9.TabIndex = 0
        Me.Label9.Text = "面を表示している秒数" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "面の消失（出現）速度"
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(313, 11)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(38, 12)
        Me.Label8.TabIndex = 6
        Me.Label8.Text = "Label8"
        Me.Label8.Visible = False
        '
        'GroupBox7
        '
        Me.GroupBox7.Controls.Add(Me.BackCk)
        Me.GroupBox7.Controls.Add(Me.GridS3Ck)
        Me.GroupBox7.Controls.Add(Me.GridLineCk)
        Me.GroupBox7.Controls.Add(Me.PointCk)
        Me.GroupBox7.Location = New System.Drawing.Point(236, 210)
        Me.GroupBox7.Name = "GroupBox7"
        Me.GroupBox7.Size = New System.Drawing.Size(187, 131)
        Me.GroupBox7.TabIndex = 5
        Me.GroupBox7.TabStop = False
        Me.GroupBox7.Text = "共通描写設定"
        '
        'BackCk
        '
        Me.BackCk.AutoSize = True
        Me.BackCk.Location = New System.Drawing.Point(38, 92)
        Me.BackCk.Name = "BackCk"
        Me.BackCk.Size = New System.Drawing.Size(94, 16)
        Me.BackCk.TabIndex = 4
        Me.BackCk.Text = "背景を白くする"
        Me.BackCk.UseVisualStyleBackColor = True
        '
        'GridS3Ck
        '
        Me.GridS3Ck.AutoSize = True
        Me.GridS3Ck.Location = New System.Drawing.Point(38, 70)
        Me.GridS3Ck.Name = "GridS3Ck"
        Me.GridS3Ck.Size = New System.Drawing.Size(103, 16)
        Me.GridS3Ck.TabIndex = 3
        Me.GridS3Ck.Text = "3辺の格子を描く"
        Me.GridS3Ck.UseVisualStyleBackColor = True
        '
        'GridLineCk
        '
        Me.GridLineCk.AutoSize = True
        Me.GridLineCk.Location = New System.Drawing.Point(38, 48)
        Me.GridLineCk.Name = "GridLineCk"
        Me.GridLineCk.Size = New System.Drawing.Size(99, 16)
        Me.GridLineCk.TabIndex = 2
        Me.GridLineCk.Text = "格子枠線を描く"
        Me.GridLineCk.UseVisualStyleBackColor = True
        '
        'PointCk
        '
        Me.PointCk.AutoSize = True
        Me.PointCk.Enabled = False
        Me.PointCk.Location = New System.Drawing.Point(38, 26)
        Me.PointCk.Name = "PointCk"
        Me.PointCk.Size = New System.Drawing.Size(103, 16)
        Me.PointCk.TabIndex = 1
        Me.PointCk.Text = "測定データを描く"
        Me.PointCk.UseVisualStyleBackColor = True
        '
        'GroupBox6
        '
        Me.GroupBox6.Controls.Add(Me.Button8)
        Me.GroupBox6.Controls.Add(Me.DanmenCk)
        Me.GroupBox6.Controls.Add(Me.ConCk)
        Me.GroupBox6.Controls.Add(Me.DanmenT)
        Me.GroupBox6.Controls.Add(Me.CountL)
        Me.GroupBox6.Controls.Add(Me.ZOP)
        Me.GroupBox6.Controls.Add(Me.YOP)
        Me.GroupBox6.Controls.Add(Me.XOP)
        Me.GroupBox6.Controls.Add(Me.maxL)
        Me.GroupBox6.Controls.Add(Me.Label5)
        Me.GroupBox6.Controls.Add(Me.minL)
        Me.GroupBox6.Location = New System.Drawing.Point(237, 19)
        Me.GroupBox6.Name = "GroupBox6"
        Me.GroupBox6.Size = New System.Drawing.Size(187, 185)
        Me.GroupBox6.TabIndex = 4
        Me.GroupBox6.TabStop = False
        Me.GroupBox6.Text = "断面図設定"
        '
        'Button8
        '
        Me.Button8.Enabled = False
        Me.Button8.Location = New System.Drawing.Point(27, 150)
        Me.Button8.Name = "Button8"
        Me.Button8.Size = New System.Drawing.Size(137, 29)
        Me.Button8.TabIndex = 10
        Me.Button8.Text = "断面図作成"
        Me.Button8.UseVisualStyleBackColor = True
        '
        'DanmenCk
        '
        Me.DanmenCk.AutoSize = True
        Me.DanmenCk.Location = New System.Drawing.Point(12, 127)
        Me.DanmenCk.Name = "DanmenCk"
        Me.DanmenCk.Size = New System.Drawing.Size(173, 16)
        Me.DanmenCk.TabIndex = 9
        Me.DanmenCk.Text = "断面図を格子データ形式にする"
        Me.DanmenCk.UseVisualStyleBackColor = True
        '
        'ConCk
        '
        Me.ConCk.AutoSize = True
        Me.ConCk.Location = New System.Drawing.Point(12, 105)
        Me.ConCk.Name = "ConCk"
        Me.ConCk.Size = New System.Drawing.Size(98, 16)
        Me.ConCk.TabIndex = 8
        Me.ConCk.Text = "コンター線を描く"
        Me.ConCk.UseVisualStyleBackColor = True
        '
        'DanmenT
        '
        Me.DanmenT.Location = New System.Drawing.Point(124, 58)
        Me.DanmenT.Name = "DanmenT"
        Me.DanmenT.Size = New System.Drawing.Size(40, 19)
        Me.DanmenT.TabIndex = 7
        '
        'CountL
        '
        Me.CountL.AutoSize = True
        Me.CountL.Location = New System.Drawing.Point(129, 83)
        Me.CountL.Name = "CountL"
        Me.CountL.Size = New System.Drawing.Size(11, 12)
        Me.CountL.TabIndex = 6
        Me.CountL.Text = "0"
        Me.CountL.Visible = False
        '
        'ZOP
        '
        Me.ZOP.AutoSize = True
        Me.ZOP.Location = New System.Drawing.Point(17, 83)
        Me.ZOP.Name = "ZOP"
        Me.ZOP.Size = New System.Drawing.Size(90, 16)
        Me.ZOP.TabIndex = 5
        Me.ZOP.Text = "Z軸方向断面"
        Me.ZOP.UseVisualStyleBackColor = True
        '
        'YOP
        '
        Me.YOP.AutoSize = True
        Me.YOP.Location = New System.Drawing.Point(17, 61)
        Me.YOP.Name = "YOP"
        Me.YOP.Size = New System.Drawing.Size(90, 16)
        Me.YOP.TabIndex = 4
        Me.YOP.Text = "Y軸方向断面"
        Me.YOP.UseVisualStyleBackColor = True
        '
        'XOP
        '
        Me.XOP.AutoSize = True
        Me.XOP.Checked = True
        Me.XOP.Location = New System.Drawing.Point(17, 39)
        Me.XOP.Name = "XOP"
        Me.XOP.Size = New System.Drawing.Size(90, 16)
        Me.XOP.TabIndex = 3
        Me.XOP.TabStop = True
        Me.XOP.Text = "X軸方向断面"
        Me.XOP.UseVisualStyleBackColor = True
        '
        'maxL
        '
        Me.maxL.AutoSize = True
        Me.maxL.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.maxL.Location = New System.Drawing.Point(148, 17)
        Me.maxL.Name = "maxL"
        Me.maxL.Size = New System.Drawing.Size(26, 12)
        Me.maxL.TabIndex = 2
        Me.maxL.Text = "max"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(123, 18)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(17, 12)
        Me.Label5.TabIndex = 1
        Me.Label5.Text = "～"
        '
        'minL
        '
        Me.minL.AutoSize = True
        Me.minL.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.minL.Location = New System.Drawing.Point(82, 17)
        Me.minL.Name = "minL"
        Me.minL.Size = New System.Drawing.Size(23, 12)
        Me.minL.TabIndex = 0
        Me.minL.Text = "min"
        '
        'GroupBox5
        '
        Me.GroupBox5.Controls.Add(Me.TouchiVT)
        Me.GroupBox5.Controls.Add(Me.TouchiVC)
        Me.GroupBox5.Controls.Add(Me.Button7)
        Me.GroupBox5.Controls.Add(Me.ParcentT)
        Me.GroupBox5.Controls.Add(Me.ToumeiCK)
        Me.GroupBox5.Controls.Add(Me.ZGridCk)
        Me.GroupBox5.Controls.Add(Me.YGridCk)
        Me.GroupBox5.Controls.Add(Me.XGridCk)
        Me.GroupBox5.Controls.Add(Me.Button6)
        Me.GroupBox5.Controls.Add(Me.EndL)
        Me.GroupBox5.Controls.Add(Me.IntervalT)
        Me.GroupBox5.Controls.Add(Me.FaceNT)
        Me.GroupBox5.Controls.Add(Me.StartT)
        Me.GroupBox5.Controls.Add(Me.Label6)
        Me.GroupBox5.Location = New System.Drawing.Point(17, 80)
        Me.GroupBox5.Name = "GroupBox5"
        Me.GroupBox5.Size = New System.Drawing.Size(202, 331)
        Me.GroupBox5.TabIndex = 3
        Me.GroupBox5.TabStop = False
        Me.GroupBox5.Text = "等値面静止画設定"
        '
        'TouchiVT
        '
        Me.TouchiVT.Location = New System.Drawing.Point(104, 32)
        Me.TouchiVT.Name = "TouchiVT"
        Me.TouchiVT.Size = New System.Drawing.Size(57, 19)
        Me.TouchiVT.TabIndex = 13
        Me.TouchiVT.Visible = False
        '
        'TouchiVC
        '
        Me.TouchiVC.AutoSize = True
        Me.TouchiVC.Location = New System.Drawing.Point(23, 35)
        Me.TouchiVC.Name = "TouchiVC"
        Me.TouchiVC.Size = New System.Drawing.Size(69, 16)
        Me.TouchiVC.TabIndex = 12
        Me.TouchiVC.Text = "値を指定"
        Me.TouchiVC.UseVisualStyleBackColor = True
        '
        'Button7
        '
        Me.Button7.Enabled = False
        Me.Button7.Location = New System.Drawing.Point(23, 289)
        Me.Button7.Name = "Button7"
        Me.Button7.Size = New System.Drawing.Size(160, 26)
        Me.Button7.TabIndex = 11
        Me.Button7.Text = "等値面図作成"
        Me.Button7.UseVisualStyleBackColor = True
        '
        'ParcentT
        '
        Me.ParcentT.Enabled = False
        Me.ParcentT.Location = New System.Drawing.Point(129, 250)
        Me.ParcentT.Name = "ParcentT"
        Me.ParcentT.Size = New System.Drawing.Size(32, 19)
        Me.ParcentT.TabIndex = 10
        Me.ParcentT.Text = "0"
        '
        'ToumeiCK
        '
        Me.ToumeiCK.AutoSize = True
        Me.ToumeiCK.Location = New System.Drawing.Point(23, 253)
        Me.ToumeiCK.Name = "ToumeiCK"
        Me.ToumeiCK.Size = New System.Drawing.Size(161, 16)
        Me.ToumeiCK.TabIndex = 9
        Me.ToumeiCK.Text = "面を透過色にする          ％"
        Me.ToumeiCK.UseVisualStyleBackColor = True
        '
        'ZGridCk
        '
        Me.ZGridCk.AutoSize = True
        Me.ZGridCk.Location = New System.Drawing.Point(23, 231)
        Me.ZGridCk.Name = "ZGridCk"
        Me.ZGridCk.Size = New System.Drawing.Size(152, 16)
        Me.ZGridCk.TabIndex = 8
        Me.ZGridCk.Text = "Z軸方向に格子線を付ける"
        Me.ZGridCk.UseVisualStyleBackColor = True
        '
        'YGridCk
        '
        Me.YGridCk.AutoSize = True
        Me.YGridCk.Location = New System.Drawing.Point(23, 209)
        Me.YGridCk.Name = "YGridCk"
        Me.YGridCk.Size = New System.Drawing.Size(152, 16)
        Me.YGridCk.TabIndex = 7
        Me.YGridCk.Text = "Y軸方向に格子線を付ける"
        Me.YGridCk.UseVisualStyleBackColor = True
        '
        'XGridCk
        '
        Me.XGridCk.AutoSize = True
        Me.XGridCk.Location = New System.Drawing.Point(23, 187)
        Me.XGridCk.Name = "XGridCk"
        Me.XGridCk.Size = New System.Drawing.Size(152, 16)
        Me.XGridCk.TabIndex = 6
        Me.XGridCk.Text = "X軸方向に格子線を付ける"
        Me.XGridCk.UseVisualStyleBackColor = True
        '
        'Button6
        '
        Me.Button6.Enabled = False
        Me.Button6.Location = New System.Drawing.Point(129, 113)
        Me.Button6.Name = "Button6"
        Me.Button6.Size = New System.Drawing.Size(59, 28)
        Me.Button6.TabIndex = 5
        Me.Button6.Text = "自動"
        Me.Button6.UseVisualStyleBackColor = True
        '
        'EndL
        '
        Me.EndL.AutoSize = True
        Me.EndL.Location = New System.Drawing.Point(70, 149)
        Me.EndL.Name = "EndL"
        Me.EndL.Size = New System.Drawing.Size(24, 12)
        Me.EndL.TabIndex = 4
        Me.EndL.Text = "End"
        '
        'IntervalT
        '
        Me.IntervalT.Location = New System.Drawing.Point(68, 122)
        Me.IntervalT.Name = "IntervalT"
        Me.IntervalT.Size = New System.Drawing.Size(55, 19)
        Me.IntervalT.TabIndex = 3
        '
        'FaceNT
        '
        Me.FaceNT.Location = New System.Drawing.Point(68, 97)
        Me.FaceNT.Name = "FaceNT"
        Me.FaceNT.Size = New System.Drawing.Size(55, 19)
        Me.FaceNT.TabIndex = 2
        '
        'StartT
        '
        Me.StartT.Location = New System.Drawing.Point(68, 72)
        Me.StartT.Name = "StartT"
        Me.StartT.Size = New System.Drawing.Size(55, 19)
        Me.StartT.TabIndex = 1
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(21, 75)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(41, 84)
        Me.Label6.TabIndex = 0
        Me.Label6.Text = "開始値" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "面の数" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "間隔" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "終了値"
        '
        'Fmax2L
        '
        Me.Fmax2L.AutoSize = True
        Me.Fmax2L.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Fmax2L.Location = New System.Drawing.Point(114, 49)
        Me.Fmax2L.Name = "Fmax2L"
        Me.Fmax2L.Size = New System.Drawing.Size(33, 12)
        Me.Fmax2L.TabIndex = 2
        Me.Fmax2L.Text = "Fmax"
        '
        'Fmin2L
        '
        Me.Fmin2L.AutoSize = True
        Me.Fmin2L.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Fmin2L.Location = New System.Drawing.Point(114, 25)
        Me.Fmin2L.Name = "Fmin2L"
        Me.Fmin2L.Size = New System.Drawing.Size(30, 12)
        Me.Fmin2L.TabIndex = 1
        Me.Fmin2L.Text = "Fmin"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(15, 25)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(96, 36)
        Me.Label2.TabIndex = 0
        Me.Label2.Text = "F min  (最小値) ：" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "F max (最大値) ："
        '
        'Button4
        '
        Me.Button4.Location = New System.Drawing.Point(401, 495)
        Me.Button4.Name = "Button4"
        Me.Button4.Size = New System.Drawing.Size(57, 27)
        Me.Button4.TabIndex = 1
        Me.Button4.Text = "終了"
        Me.Button4.UseVisualStyleBackColor = True
        '
        'Button5
        '
        Me.Button5.Enabled = False
        Me.Button5.Location = New System.Drawing.Point(12, 465)
        Me.Button5.Name = "Button5"
        Me.Button5.Size = New System.Drawing.Size(91, 27)
        Me.Button5.TabIndex = 3
        Me.Button5.Text = "格子データ出力"
        Me.Button5.UseVisualStyleBackColor = True
        '
        'Button9
        '
        Me.Button9.Enabled = False
        Me.Button9.Location = New System.Drawing.Point(110, 465)
        Me.Button9.Name = "Button9"
        Me.Button9.Size = New System.Drawing.Size(116, 27)
        Me.Button9.TabIndex = 4
        Me.Button9.Text = "等値面静止画出力"
        Me.Button9.UseVisualStyleBackColor = True
        '
        'Button10
        '
        Me.Button10.Enabled = False
        Me.Button10.Location = New System.Drawing.Point(336, 465)
        Me.Button10.Name = "Button10"
        Me.Button10.Size = New System.Drawing.Size(126, 27)
        Me.Button10.TabIndex = 5
        Me.Button10.Text = "断面図（VRML）出力"
        Me.Button10.UseVisualStyleBackColor = True
        '
        'Button11
        '
        Me.Button11.Enabled = False
        Me.Button11.Location = New System.Drawing.Point(222, 498)
        Me.Button11.Name = "Button11"
        Me.Button11.Size = New System.Drawing.Size(122, 27)
        Me.Button11.TabIndex = 6
        Me.Button11.Text = "等値面＆断面図出力"
        Me.Button11.UseVisualStyleBackColor = True
        '
        'Button12
        '
        Me.Button12.Enabled = False
        Me.Button12.Location = New System.Drawing.Point(110, 498)
        Me.Button12.Name = "Button12"
        Me.Button12.Size = New System.Drawing.Size(106, 27)
        Me.Button12.TabIndex = 7
        Me.Button12.Text = "測定点カラー出力"
        Me.Button12.UseVisualStyleBackColor = True
        '
        'Button13
        '
        Me.Button13.Enabled = False
        Me.Button13.Location = New System.Drawing.Point(12, 498)
        Me.Button13.Name = "Button13"
        Me.Button13.Size = New System.Drawing.Size(91, 27)
        Me.Button13.TabIndex = 8
        Me.Button13.Text = "凡例の表示"
        Me.Button13.UseVisualStyleBackColor = True
        '
        'Button14
        '
        Me.Button14.Enabled = False
        Me.Button14.Location = New System.Drawing.Point(230, 465)
        Me.Button14.Name = "Button14"
        Me.Button14.Size = New System.Drawing.Size(101, 27)
        Me.Button14.TabIndex = 9
        Me.Button14.Text = "等値面動画出力"
        Me.Button14.UseVisualStyleBackColor = True
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(474, 534)
        Me.Controls.Add(Me.Button14)
        Me.Controls.Add(Me.Button13)
        Me.Controls.Add(Me.Button12)
        Me.Controls.Add(Me.Button11)
        Me.Controls.Add(Me.Button10)
        Me.Controls.Add(Me.Button9)
        Me.Controls.Add(Me.Button5)
        Me.Controls.Add(Me.Button4)
        Me.Controls.Add(Me.TabControl1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.Name = "Form1"
        Me.Text = "3次元格子推定"
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage1.PerformLayout()
        Me.GroupBox9.ResumeLayout(False)
        Me.GroupBox9.PerformLayout()
        Me.GroupBox4.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.TabPage2.ResumeLayout(False)
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.TabPage4.ResumeLayout(False)
        Me.GroupBox12.ResumeLayout(False)
        Me.GroupBox12.PerformLayout()
        Me.GroupBox11.ResumeLayout(False)
        Me.GroupBox11.PerformLayout()
        Me.GroupBox10.ResumeLayout(False)
        Me.GroupBox10.PerformLayout()
        Me.TabPage3.ResumeLayout(False)
        Me.TabPage3.PerformLayout()
        Me.GroupBox8.ResumeLayout(False)
        Me.GroupBox8.PerformLayout()
        Me.GroupBox7.ResumeLayout(False)
        Me.GroupBox7.PerformLayout()
        Me.GroupBox6.ResumeLayout(False)
        Me.GroupBox6.PerformLayout()
        Me.GroupBox5.ResumeLayout(False)
        Me.GroupBox5.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
End Class
