<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmAnalyzeData
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.rb_WSSub = New System.Windows.Forms.RadioButton
        Me.rb_ASurvSub = New System.Windows.Forms.RadioButton
        Me.lbl_EnvLay = New System.Windows.Forms.Label
        Me.lbl_AttPref = New System.Windows.Forms.Label
        Me.lbl_PubUse = New System.Windows.Forms.Label
        Me.lbl_socValType = New System.Windows.Forms.Label
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.cb_SocValTyp = New System.Windows.Forms.ComboBox
        Me.cb_AttPref = New System.Windows.Forms.ComboBox
        Me.cb_pubUse = New System.Windows.Forms.ComboBox
        Me.lbl_OutCellSz = New System.Windows.Forms.Label
        Me.tb_outCellSz = New System.Windows.Forms.TextBox
        Me.lbl_met1 = New System.Windows.Forms.Label
        Me.lbl_BuffStudArea = New System.Windows.Forms.Label
        Me.tb_width = New System.Windows.Forms.TextBox
        Me.rb_no = New System.Windows.Forms.RadioButton
        Me.rb_yes = New System.Windows.Forms.RadioButton
        Me.lbl_met2 = New System.Windows.Forms.Label
        Me.bt_OK = New System.Windows.Forms.Button
        Me.bt_cancel = New System.Windows.Forms.Button
        Me.blb_width = New System.Windows.Forms.Label
        Me.tb_mess = New System.Windows.Forms.TextBox
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer
        Me.ProgressBar1 = New System.Windows.Forms.ProgressBar
        Me.Label1 = New System.Windows.Forms.Label
        Me.lbl_radius = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.tb_radius = New System.Windows.Forms.TextBox
        Me.bt_select = New System.Windows.Forms.Button
        Me.Label4 = New System.Windows.Forms.Label
        Me.pnl_weighted = New System.Windows.Forms.Panel
        Me.rb_weightYes = New System.Windows.Forms.RadioButton
        Me.rb_weightNo = New System.Windows.Forms.RadioButton
        Me.Label5 = New System.Windows.Forms.Label
        Me.pnl_threshold = New System.Windows.Forms.Panel
        Me.rb_threshYes = New System.Windows.Forms.RadioButton
        Me.rb_threshNo = New System.Windows.Forms.RadioButton
        Me.Label6 = New System.Windows.Forms.Label
        Me.GroupBox1.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
        Me.pnl_weighted.SuspendLayout()
        Me.pnl_threshold.SuspendLayout()
        Me.SuspendLayout()
        '
        'rb_WSSub
        '
        Me.rb_WSSub.AutoSize = True
        Me.rb_WSSub.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rb_WSSub.Location = New System.Drawing.Point(32, 38)
        Me.rb_WSSub.Name = "rb_WSSub"
        Me.rb_WSSub.Size = New System.Drawing.Size(372, 21)
        Me.rb_WSSub.TabIndex = 1
        Me.rb_WSSub.Text = "By Survey Subgroup Across Social Value Types"
        Me.rb_WSSub.UseVisualStyleBackColor = True
        '
        'rb_ASurvSub
        '
        Me.rb_ASurvSub.AutoSize = True
        Me.rb_ASurvSub.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rb_ASurvSub.Location = New System.Drawing.Point(32, 187)
        Me.rb_ASurvSub.Name = "rb_ASurvSub"
        Me.rb_ASurvSub.Size = New System.Drawing.Size(372, 21)
        Me.rb_ASurvSub.TabIndex = 1
        Me.rb_ASurvSub.Text = "By Social Value Type Across Survey Subgroups"
        Me.rb_ASurvSub.UseVisualStyleBackColor = True
        '
        'lbl_EnvLay
        '
        Me.lbl_EnvLay.AutoSize = True
        Me.lbl_EnvLay.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl_EnvLay.Location = New System.Drawing.Point(672, 13)
        Me.lbl_EnvLay.Name = "lbl_EnvLay"
        Me.lbl_EnvLay.Size = New System.Drawing.Size(191, 24)
        Me.lbl_EnvLay.TabIndex = 2
        Me.lbl_EnvLay.Text = "Environmental Layers"
        '
        'lbl_AttPref
        '
        Me.lbl_AttPref.AutoSize = True
        Me.lbl_AttPref.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl_AttPref.Location = New System.Drawing.Point(81, 146)
        Me.lbl_AttPref.Name = "lbl_AttPref"
        Me.lbl_AttPref.Size = New System.Drawing.Size(187, 20)
        Me.lbl_AttPref.TabIndex = 3
        Me.lbl_AttPref.Text = "Attitude or Preference"
        '
        'lbl_PubUse
        '
        Me.lbl_PubUse.AutoSize = True
        Me.lbl_PubUse.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl_PubUse.Location = New System.Drawing.Point(81, 100)
        Me.lbl_PubUse.Name = "lbl_PubUse"
        Me.lbl_PubUse.Size = New System.Drawing.Size(94, 20)
        Me.lbl_PubUse.TabIndex = 4
        Me.lbl_PubUse.Text = "Public Use"
        '
        'lbl_socValType
        '
        Me.lbl_socValType.AutoSize = True
        Me.lbl_socValType.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl_socValType.Location = New System.Drawing.Point(81, 249)
        Me.lbl_socValType.Name = "lbl_socValType"
        Me.lbl_socValType.Size = New System.Drawing.Size(152, 20)
        Me.lbl_socValType.TabIndex = 5
        Me.lbl_socValType.Text = "Social Value Type"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.Label6)
        Me.GroupBox1.Controls.Add(Me.Label2)
        Me.GroupBox1.Controls.Add(Me.cb_SocValTyp)
        Me.GroupBox1.Controls.Add(Me.cb_AttPref)
        Me.GroupBox1.Controls.Add(Me.cb_pubUse)
        Me.GroupBox1.Controls.Add(Me.rb_WSSub)
        Me.GroupBox1.Controls.Add(Me.lbl_AttPref)
        Me.GroupBox1.Controls.Add(Me.lbl_PubUse)
        Me.GroupBox1.Controls.Add(Me.lbl_socValType)
        Me.GroupBox1.Controls.Add(Me.rb_ASurvSub)
        Me.GroupBox1.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox1.Location = New System.Drawing.Point(12, 59)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(552, 291)
        Me.GroupBox1.TabIndex = 6
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Value Comparison Type"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(64, 66)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(466, 15)
        Me.Label2.TabIndex = 9
        Me.Label2.Text = "Leave Public Use and Attitude or Preference blank to analyze results from all sur" & _
            "veys."
        '
        'cb_SocValTyp
        '
        Me.cb_SocValTyp.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cb_SocValTyp.Enabled = False
        Me.cb_SocValTyp.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cb_SocValTyp.FormattingEnabled = True
        Me.cb_SocValTyp.Location = New System.Drawing.Point(239, 245)
        Me.cb_SocValTyp.Name = "cb_SocValTyp"
        Me.cb_SocValTyp.Size = New System.Drawing.Size(302, 24)
        Me.cb_SocValTyp.TabIndex = 8
        '
        'cb_AttPref
        '
        Me.cb_AttPref.AllowDrop = True
        Me.cb_AttPref.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cb_AttPref.Enabled = False
        Me.cb_AttPref.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cb_AttPref.FormattingEnabled = True
        Me.cb_AttPref.Items.AddRange(New Object() {"", "Favor or Strongly Favor", "Oppose or Strongly Oppose"})
        Me.cb_AttPref.Location = New System.Drawing.Point(274, 142)
        Me.cb_AttPref.Name = "cb_AttPref"
        Me.cb_AttPref.Size = New System.Drawing.Size(267, 24)
        Me.cb_AttPref.TabIndex = 7
        '
        'cb_pubUse
        '
        Me.cb_pubUse.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cb_pubUse.Enabled = False
        Me.cb_pubUse.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cb_pubUse.FormattingEnabled = True
        Me.cb_pubUse.Location = New System.Drawing.Point(181, 96)
        Me.cb_pubUse.Name = "cb_pubUse"
        Me.cb_pubUse.Size = New System.Drawing.Size(360, 24)
        Me.cb_pubUse.TabIndex = 0
        '
        'lbl_OutCellSz
        '
        Me.lbl_OutCellSz.AutoSize = True
        Me.lbl_OutCellSz.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl_OutCellSz.Location = New System.Drawing.Point(24, 369)
        Me.lbl_OutCellSz.Name = "lbl_OutCellSz"
        Me.lbl_OutCellSz.Size = New System.Drawing.Size(144, 24)
        Me.lbl_OutCellSz.TabIndex = 7
        Me.lbl_OutCellSz.Text = "Output Cell Size"
        '
        'tb_outCellSz
        '
        Me.tb_outCellSz.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tb_outCellSz.Location = New System.Drawing.Point(174, 369)
        Me.tb_outCellSz.Name = "tb_outCellSz"
        Me.tb_outCellSz.Size = New System.Drawing.Size(60, 23)
        Me.tb_outCellSz.TabIndex = 8
        '
        'lbl_met1
        '
        Me.lbl_met1.AutoSize = True
        Me.lbl_met1.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl_met1.Location = New System.Drawing.Point(240, 375)
        Me.lbl_met1.Name = "lbl_met1"
        Me.lbl_met1.Size = New System.Drawing.Size(57, 17)
        Me.lbl_met1.TabIndex = 9
        Me.lbl_met1.Text = "meters"
        '
        'lbl_BuffStudArea
        '
        Me.lbl_BuffStudArea.AutoSize = True
        Me.lbl_BuffStudArea.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl_BuffStudArea.Location = New System.Drawing.Point(24, 450)
        Me.lbl_BuffStudArea.Name = "lbl_BuffStudArea"
        Me.lbl_BuffStudArea.Size = New System.Drawing.Size(155, 24)
        Me.lbl_BuffStudArea.TabIndex = 10
        Me.lbl_BuffStudArea.Text = "Buffer Study Area"
        '
        'tb_width
        '
        Me.tb_width.Enabled = False
        Me.tb_width.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tb_width.Location = New System.Drawing.Point(421, 449)
        Me.tb_width.Name = "tb_width"
        Me.tb_width.Size = New System.Drawing.Size(81, 22)
        Me.tb_width.TabIndex = 11
        '
        'rb_no
        '
        Me.rb_no.AutoSize = True
        Me.rb_no.Checked = True
        Me.rb_no.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rb_no.Location = New System.Drawing.Point(281, 450)
        Me.rb_no.Name = "rb_no"
        Me.rb_no.Size = New System.Drawing.Size(46, 21)
        Me.rb_no.TabIndex = 12
        Me.rb_no.TabStop = True
        Me.rb_no.Text = "No"
        Me.rb_no.UseVisualStyleBackColor = True
        '
        'rb_yes
        '
        Me.rb_yes.AutoSize = True
        Me.rb_yes.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rb_yes.Location = New System.Drawing.Point(222, 450)
        Me.rb_yes.Name = "rb_yes"
        Me.rb_yes.Size = New System.Drawing.Size(53, 21)
        Me.rb_yes.TabIndex = 13
        Me.rb_yes.Text = "Yes"
        Me.rb_yes.UseVisualStyleBackColor = True
        '
        'lbl_met2
        '
        Me.lbl_met2.AutoSize = True
        Me.lbl_met2.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl_met2.Location = New System.Drawing.Point(508, 452)
        Me.lbl_met2.Name = "lbl_met2"
        Me.lbl_met2.Size = New System.Drawing.Size(57, 17)
        Me.lbl_met2.TabIndex = 14
        Me.lbl_met2.Text = "meters"
        '
        'bt_OK
        '
        Me.bt_OK.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.bt_OK.Location = New System.Drawing.Point(632, 447)
        Me.bt_OK.Name = "bt_OK"
        Me.bt_OK.Size = New System.Drawing.Size(100, 35)
        Me.bt_OK.TabIndex = 16
        Me.bt_OK.Text = "OK"
        Me.bt_OK.UseVisualStyleBackColor = True
        '
        'bt_cancel
        '
        Me.bt_cancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.bt_cancel.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.bt_cancel.Location = New System.Drawing.Point(804, 447)
        Me.bt_cancel.Name = "bt_cancel"
        Me.bt_cancel.Size = New System.Drawing.Size(100, 35)
        Me.bt_cancel.TabIndex = 17
        Me.bt_cancel.Text = "Cancel"
        Me.bt_cancel.UseVisualStyleBackColor = True
        '
        'blb_width
        '
        Me.blb_width.AutoSize = True
        Me.blb_width.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.blb_width.Location = New System.Drawing.Point(357, 450)
        Me.blb_width.Name = "blb_width"
        Me.blb_width.Size = New System.Drawing.Size(58, 24)
        Me.blb_width.TabIndex = 21
        Me.blb_width.Text = "Width"
        '
        'tb_mess
        '
        Me.tb_mess.ForeColor = System.Drawing.SystemColors.GradientActiveCaption
        Me.tb_mess.Location = New System.Drawing.Point(12, 590)
        Me.tb_mess.Multiline = True
        Me.tb_mess.Name = "tb_mess"
        Me.tb_mess.ReadOnly = True
        Me.tb_mess.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.tb_mess.Size = New System.Drawing.Size(926, 72)
        Me.tb_mess.TabIndex = 22
        '
        'SplitContainer1
        '
        Me.SplitContainer1.BackColor = System.Drawing.SystemColors.Window
        Me.SplitContainer1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.SplitContainer1.IsSplitterFixed = True
        Me.SplitContainer1.Location = New System.Drawing.Point(575, 68)
        Me.SplitContainer1.Name = "SplitContainer1"
        '
        'SplitContainer1.Panel1
        '
        Me.SplitContainer1.Panel1.BackColor = System.Drawing.SystemColors.Window
        Me.SplitContainer1.Panel1MinSize = 260
        Me.SplitContainer1.Size = New System.Drawing.Size(385, 266)
        Me.SplitContainer1.SplitterDistance = 275
        Me.SplitContainer1.SplitterWidth = 1
        Me.SplitContainer1.TabIndex = 23
        '
        'ProgressBar1
        '
        Me.ProgressBar1.Location = New System.Drawing.Point(28, 542)
        Me.ProgressBar1.MarqueeAnimationSpeed = 0
        Me.ProgressBar1.Maximum = 19
        Me.ProgressBar1.Name = "ProgressBar1"
        Me.ProgressBar1.Size = New System.Drawing.Size(243, 23)
        Me.ProgressBar1.Style = System.Windows.Forms.ProgressBarStyle.Continuous
        Me.ProgressBar1.TabIndex = 24
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(597, 37)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(340, 15)
        Me.Label1.TabIndex = 25
        Me.Label1.Text = "Must select at least one.  Designate any categorical variables."
        '
        'lbl_radius
        '
        Me.lbl_radius.AutoSize = True
        Me.lbl_radius.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl_radius.Location = New System.Drawing.Point(303, 368)
        Me.lbl_radius.Name = "lbl_radius"
        Me.lbl_radius.Size = New System.Drawing.Size(133, 24)
        Me.lbl_radius.TabIndex = 26
        Me.lbl_radius.Text = "Search Radius"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(508, 375)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(57, 17)
        Me.Label3.TabIndex = 28
        Me.Label3.Text = "meters"
        '
        'tb_radius
        '
        Me.tb_radius.Enabled = False
        Me.tb_radius.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tb_radius.Location = New System.Drawing.Point(442, 369)
        Me.tb_radius.Name = "tb_radius"
        Me.tb_radius.Size = New System.Drawing.Size(60, 23)
        Me.tb_radius.TabIndex = 29
        '
        'bt_select
        '
        Me.bt_select.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.bt_select.Location = New System.Drawing.Point(667, 357)
        Me.bt_select.Name = "bt_select"
        Me.bt_select.Size = New System.Drawing.Size(200, 35)
        Me.bt_select.TabIndex = 30
        Me.bt_select.Text = "Select/Deselect All"
        Me.bt_select.UseVisualStyleBackColor = True
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(24, 409)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(188, 24)
        Me.Label4.TabIndex = 31
        Me.Label4.Text = "Weight Survey Points"
        '
        'pnl_weighted
        '
        Me.pnl_weighted.Controls.Add(Me.rb_weightYes)
        Me.pnl_weighted.Controls.Add(Me.rb_weightNo)
        Me.pnl_weighted.Location = New System.Drawing.Point(218, 409)
        Me.pnl_weighted.Name = "pnl_weighted"
        Me.pnl_weighted.Size = New System.Drawing.Size(118, 30)
        Me.pnl_weighted.TabIndex = 32
        '
        'rb_weightYes
        '
        Me.rb_weightYes.AutoSize = True
        Me.rb_weightYes.Checked = True
        Me.rb_weightYes.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rb_weightYes.Location = New System.Drawing.Point(4, 4)
        Me.rb_weightYes.Name = "rb_weightYes"
        Me.rb_weightYes.Size = New System.Drawing.Size(53, 21)
        Me.rb_weightYes.TabIndex = 1
        Me.rb_weightYes.TabStop = True
        Me.rb_weightYes.Text = "Yes"
        Me.rb_weightYes.UseVisualStyleBackColor = True
        '
        'rb_weightNo
        '
        Me.rb_weightNo.AutoSize = True
        Me.rb_weightNo.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rb_weightNo.Location = New System.Drawing.Point(63, 4)
        Me.rb_weightNo.Name = "rb_weightNo"
        Me.rb_weightNo.Size = New System.Drawing.Size(46, 20)
        Me.rb_weightNo.TabIndex = 0
        Me.rb_weightNo.Text = "No"
        Me.rb_weightNo.UseVisualStyleBackColor = True
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.0!)
        Me.Label5.Location = New System.Drawing.Point(24, 490)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(175, 24)
        Me.Label5.TabIndex = 33
        Me.Label5.Text = "Threshold Features"
        '
        'pnl_threshold
        '
        Me.pnl_threshold.Controls.Add(Me.rb_threshYes)
        Me.pnl_threshold.Controls.Add(Me.rb_threshNo)
        Me.pnl_threshold.Location = New System.Drawing.Point(218, 484)
        Me.pnl_threshold.Name = "pnl_threshold"
        Me.pnl_threshold.Size = New System.Drawing.Size(118, 30)
        Me.pnl_threshold.TabIndex = 34
        '
        'rb_threshYes
        '
        Me.rb_threshYes.AutoSize = True
        Me.rb_threshYes.Checked = True
        Me.rb_threshYes.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rb_threshYes.Location = New System.Drawing.Point(4, 4)
        Me.rb_threshYes.Name = "rb_threshYes"
        Me.rb_threshYes.Size = New System.Drawing.Size(53, 21)
        Me.rb_threshYes.TabIndex = 1
        Me.rb_threshYes.TabStop = True
        Me.rb_threshYes.Text = "Yes"
        Me.rb_threshYes.UseVisualStyleBackColor = True
        '
        'rb_threshNo
        '
        Me.rb_threshNo.AutoSize = True
        Me.rb_threshNo.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rb_threshNo.Location = New System.Drawing.Point(63, 4)
        Me.rb_threshNo.Name = "rb_threshNo"
        Me.rb_threshNo.Size = New System.Drawing.Size(46, 20)
        Me.rb_threshNo.TabIndex = 0
        Me.rb_threshNo.Text = "No"
        Me.rb_threshNo.UseVisualStyleBackColor = True
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.Location = New System.Drawing.Point(64, 215)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(385, 15)
        Me.Label6.TabIndex = 10
        Me.Label6.Text = "Individual respondents can belong to more than one survey subgroup."
        '
        'frmAnalyzeData
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(964, 678)
        Me.Controls.Add(Me.pnl_threshold)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.pnl_weighted)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.bt_select)
        Me.Controls.Add(Me.tb_radius)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.lbl_radius)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.ProgressBar1)
        Me.Controls.Add(Me.SplitContainer1)
        Me.Controls.Add(Me.tb_mess)
        Me.Controls.Add(Me.blb_width)
        Me.Controls.Add(Me.bt_cancel)
        Me.Controls.Add(Me.bt_OK)
        Me.Controls.Add(Me.lbl_met2)
        Me.Controls.Add(Me.rb_yes)
        Me.Controls.Add(Me.rb_no)
        Me.Controls.Add(Me.tb_width)
        Me.Controls.Add(Me.lbl_BuffStudArea)
        Me.Controls.Add(Me.lbl_met1)
        Me.Controls.Add(Me.tb_outCellSz)
        Me.Controls.Add(Me.lbl_OutCellSz)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.lbl_EnvLay)
        Me.Name = "frmAnalyzeData"
        Me.ShowIcon = False
        Me.Text = "Analyze Survey Data"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.SplitContainer1.ResumeLayout(False)
        Me.pnl_weighted.ResumeLayout(False)
        Me.pnl_weighted.PerformLayout()
        Me.pnl_threshold.ResumeLayout(False)
        Me.pnl_threshold.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents rb_WSSub As System.Windows.Forms.RadioButton
    Friend WithEvents rb_ASurvSub As System.Windows.Forms.RadioButton
    Friend WithEvents lbl_EnvLay As System.Windows.Forms.Label
    Friend WithEvents lbl_AttPref As System.Windows.Forms.Label
    Friend WithEvents lbl_PubUse As System.Windows.Forms.Label
    Friend WithEvents lbl_socValType As System.Windows.Forms.Label
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents cb_SocValTyp As System.Windows.Forms.ComboBox
    Friend WithEvents cb_AttPref As System.Windows.Forms.ComboBox
    Friend WithEvents cb_pubUse As System.Windows.Forms.ComboBox
    Friend WithEvents lbl_OutCellSz As System.Windows.Forms.Label
    Friend WithEvents tb_outCellSz As System.Windows.Forms.TextBox
    Friend WithEvents lbl_met1 As System.Windows.Forms.Label
    Friend WithEvents lbl_BuffStudArea As System.Windows.Forms.Label
    Friend WithEvents tb_width As System.Windows.Forms.TextBox
    Friend WithEvents rb_no As System.Windows.Forms.RadioButton
    Friend WithEvents rb_yes As System.Windows.Forms.RadioButton
    Friend WithEvents lbl_met2 As System.Windows.Forms.Label
    Friend WithEvents pnl_envLay As System.Windows.Forms.Panel
    Friend WithEvents Splitter3 As System.Windows.Forms.Splitter
    Friend WithEvents Splitter2 As System.Windows.Forms.Splitter
    Friend WithEvents bt_OK As System.Windows.Forms.Button
    Friend WithEvents bt_cancel As System.Windows.Forms.Button
    Friend WithEvents blb_width As System.Windows.Forms.Label
    Friend WithEvents tb_mess As System.Windows.Forms.TextBox
    Friend WithEvents SplitContainer1 As System.Windows.Forms.SplitContainer
    Friend WithEvents ProgressBar1 As System.Windows.Forms.ProgressBar
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents lbl_radius As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents tb_radius As System.Windows.Forms.TextBox
    Friend WithEvents bt_select As System.Windows.Forms.Button
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents pnl_weighted As System.Windows.Forms.Panel
    Friend WithEvents rb_weightYes As System.Windows.Forms.RadioButton
    Friend WithEvents rb_weightNo As System.Windows.Forms.RadioButton
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents pnl_threshold As System.Windows.Forms.Panel
    Friend WithEvents rb_threshYes As System.Windows.Forms.RadioButton
    Friend WithEvents rb_threshNo As System.Windows.Forms.RadioButton
    Friend WithEvents Label6 As System.Windows.Forms.Label
End Class
