<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frm_transferValues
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
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.cb_SrcProj = New System.Windows.Forms.ComboBox()
        Me.cb_svtSS = New System.Windows.Forms.ComboBox()
        Me.cb_model = New System.Windows.Forms.ComboBox()
        Me.tb_outClSz = New System.Windows.Forms.TextBox()
        Me.bt_OK = New System.Windows.Forms.Button()
        Me.bt_cancel = New System.Windows.Forms.Button()
        Me.tb_mess3 = New System.Windows.Forms.TextBox()
        Me.cb_valIndMax = New System.Windows.Forms.ComboBox()
        Me.sc_envLay = New System.Windows.Forms.SplitContainer()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.ProgressBar1 = New System.Windows.Forms.ProgressBar()
        Me.sc_envLay.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(45, 73)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(148, 24)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Source Project"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(45, 160)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(197, 24)
        Me.Label2.TabIndex = 1
        Me.Label2.Text = "or Survey Subgroup"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(45, 216)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(68, 24)
        Me.Label3.TabIndex = 2
        Me.Label3.Text = "Model"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(45, 136)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(180, 24)
        Me.Label4.TabIndex = 3
        Me.Label4.Text = "Social Value Type"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(674, 9)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(211, 24)
        Me.Label5.TabIndex = 4
        Me.Label5.Text = "Environmental Layers"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.Location = New System.Drawing.Point(45, 288)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(160, 24)
        Me.Label6.TabIndex = 5
        Me.Label6.Text = "Output Cell Size"
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.Location = New System.Drawing.Point(45, 360)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(218, 24)
        Me.Label7.TabIndex = 6
        Me.Label7.Text = "Value Index Maximum"
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label11.Location = New System.Drawing.Point(425, 292)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(64, 20)
        Me.Label11.TabIndex = 10
        Me.Label11.Text = "meters"
        '
        'cb_SrcProj
        '
        Me.cb_SrcProj.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cb_SrcProj.FormattingEnabled = True
        Me.cb_SrcProj.Location = New System.Drawing.Point(289, 73)
        Me.cb_SrcProj.Name = "cb_SrcProj"
        Me.cb_SrcProj.Size = New System.Drawing.Size(200, 21)
        Me.cb_SrcProj.TabIndex = 12
        '
        'cb_svtSS
        '
        Me.cb_svtSS.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cb_svtSS.Enabled = False
        Me.cb_svtSS.FormattingEnabled = True
        Me.cb_svtSS.Location = New System.Drawing.Point(289, 141)
        Me.cb_svtSS.Name = "cb_svtSS"
        Me.cb_svtSS.Size = New System.Drawing.Size(200, 21)
        Me.cb_svtSS.TabIndex = 13
        '
        'cb_model
        '
        Me.cb_model.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cb_model.Enabled = False
        Me.cb_model.FormattingEnabled = True
        Me.cb_model.Location = New System.Drawing.Point(289, 219)
        Me.cb_model.Name = "cb_model"
        Me.cb_model.Size = New System.Drawing.Size(200, 21)
        Me.cb_model.TabIndex = 14
        '
        'tb_outClSz
        '
        Me.tb_outClSz.Location = New System.Drawing.Point(289, 292)
        Me.tb_outClSz.Name = "tb_outClSz"
        Me.tb_outClSz.Size = New System.Drawing.Size(130, 20)
        Me.tb_outClSz.TabIndex = 15
        '
        'bt_OK
        '
        Me.bt_OK.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.bt_OK.Location = New System.Drawing.Point(636, 364)
        Me.bt_OK.Name = "bt_OK"
        Me.bt_OK.Size = New System.Drawing.Size(100, 35)
        Me.bt_OK.TabIndex = 17
        Me.bt_OK.Text = "OK"
        Me.bt_OK.UseVisualStyleBackColor = True
        '
        'bt_cancel
        '
        Me.bt_cancel.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.bt_cancel.Location = New System.Drawing.Point(818, 364)
        Me.bt_cancel.Name = "bt_cancel"
        Me.bt_cancel.Size = New System.Drawing.Size(100, 35)
        Me.bt_cancel.TabIndex = 18
        Me.bt_cancel.Text = "Cancel"
        Me.bt_cancel.UseVisualStyleBackColor = True
        '
        'tb_mess3
        '
        Me.tb_mess3.Location = New System.Drawing.Point(49, 447)
        Me.tb_mess3.Multiline = True
        Me.tb_mess3.Name = "tb_mess3"
        Me.tb_mess3.ReadOnly = True
        Me.tb_mess3.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.tb_mess3.Size = New System.Drawing.Size(935, 85)
        Me.tb_mess3.TabIndex = 20
        '
        'cb_valIndMax
        '
        Me.cb_valIndMax.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cb_valIndMax.FormattingEnabled = True
        Me.cb_valIndMax.Items.AddRange(New Object() {"1", "2", "3", "4", "5", "6", "7", "8", "9", "10"})
        Me.cb_valIndMax.Location = New System.Drawing.Point(289, 362)
        Me.cb_valIndMax.MaxDropDownItems = 10
        Me.cb_valIndMax.Name = "cb_valIndMax"
        Me.cb_valIndMax.Size = New System.Drawing.Size(200, 21)
        Me.cb_valIndMax.TabIndex = 21
        '
        'sc_envLay
        '
        Me.sc_envLay.BackColor = System.Drawing.SystemColors.Window
        Me.sc_envLay.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.sc_envLay.IsSplitterFixed = True
        Me.sc_envLay.Location = New System.Drawing.Point(574, 73)
        Me.sc_envLay.Name = "sc_envLay"
        Me.sc_envLay.Size = New System.Drawing.Size(410, 248)
        Me.sc_envLay.SplitterDistance = 292
        Me.sc_envLay.TabIndex = 22
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label8.Location = New System.Drawing.Point(561, 45)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(436, 15)
        Me.Label8.TabIndex = 23
        Me.Label8.Text = "Select the same layers used in the model.  Designate any categorical variables."
        '
        'ProgressBar1
        '
        Me.ProgressBar1.Location = New System.Drawing.Point(49, 405)
        Me.ProgressBar1.Maximum = 3
        Me.ProgressBar1.Name = "ProgressBar1"
        Me.ProgressBar1.Size = New System.Drawing.Size(170, 23)
        Me.ProgressBar1.Style = System.Windows.Forms.ProgressBarStyle.Continuous
        Me.ProgressBar1.TabIndex = 24
        '
        'frm_transferValues
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1009, 560)
        Me.Controls.Add(Me.ProgressBar1)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.sc_envLay)
        Me.Controls.Add(Me.cb_valIndMax)
        Me.Controls.Add(Me.tb_mess3)
        Me.Controls.Add(Me.bt_cancel)
        Me.Controls.Add(Me.bt_OK)
        Me.Controls.Add(Me.tb_outClSz)
        Me.Controls.Add(Me.cb_model)
        Me.Controls.Add(Me.cb_svtSS)
        Me.Controls.Add(Me.cb_SrcProj)
        Me.Controls.Add(Me.Label11)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Name = "frm_transferValues"
        Me.ShowIcon = False
        Me.Text = "Transfer Values"
        Me.TopMost = True
        Me.sc_envLay.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents cb_SrcProj As System.Windows.Forms.ComboBox
    Friend WithEvents cb_svtSS As System.Windows.Forms.ComboBox
    Friend WithEvents cb_model As System.Windows.Forms.ComboBox
    Friend WithEvents tb_outClSz As System.Windows.Forms.TextBox
    Friend WithEvents bt_OK As System.Windows.Forms.Button
    Friend WithEvents bt_cancel As System.Windows.Forms.Button
    Friend WithEvents tb_mess3 As System.Windows.Forms.TextBox
    Friend WithEvents cb_valIndMax As System.Windows.Forms.ComboBox
    Friend WithEvents sc_envLay As System.Windows.Forms.SplitContainer
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents ProgressBar1 As System.Windows.Forms.ProgressBar
End Class
