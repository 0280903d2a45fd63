<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frm_viewResults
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frm_viewResults))
        Me.lbl_home = New System.Windows.Forms.Label()
        Me.lbl_proj = New System.Windows.Forms.Label()
        Me.lbl_SocVal = New System.Windows.Forms.Label()
        Me.lbl_valLay = New System.Windows.Forms.Label()
        Me.lbl_SurvSub = New System.Windows.Forms.Label()
        Me.tb_homedir = New System.Windows.Forms.TextBox()
        Me.cb_projName = New System.Windows.Forms.ComboBox()
        Me.cb_svtSS = New System.Windows.Forms.ComboBox()
        Me.cb_valLay = New System.Windows.Forms.ComboBox()
        Me.btn_OK = New System.Windows.Forms.Button()
        Me.btn_cancel = New System.Windows.Forms.Button()
        Me.cb_vmb = New System.Windows.Forms.ComboBox()
        Me.cb_locator = New System.Windows.Forms.ComboBox()
        Me.lbl_vmb = New System.Windows.Forms.Label()
        Me.lbl_locator = New System.Windows.Forms.Label()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lbl_home
        '
        Me.lbl_home.AutoSize = True
        Me.lbl_home.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.0!)
        Me.lbl_home.Location = New System.Drawing.Point(34, 27)
        Me.lbl_home.Name = "lbl_home"
        Me.lbl_home.Size = New System.Drawing.Size(141, 24)
        Me.lbl_home.TabIndex = 0
        Me.lbl_home.Text = "Home Directory"
        '
        'lbl_proj
        '
        Me.lbl_proj.AutoSize = True
        Me.lbl_proj.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.0!)
        Me.lbl_proj.Location = New System.Drawing.Point(34, 89)
        Me.lbl_proj.Name = "lbl_proj"
        Me.lbl_proj.Size = New System.Drawing.Size(124, 24)
        Me.lbl_proj.TabIndex = 1
        Me.lbl_proj.Text = "Project Name"
        '
        'lbl_SocVal
        '
        Me.lbl_SocVal.AutoSize = True
        Me.lbl_SocVal.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.0!)
        Me.lbl_SocVal.Location = New System.Drawing.Point(34, 143)
        Me.lbl_SocVal.Name = "lbl_SocVal"
        Me.lbl_SocVal.Size = New System.Drawing.Size(185, 24)
        Me.lbl_SocVal.TabIndex = 2
        Me.lbl_SocVal.Text = "Social Value Type or"
        '
        'lbl_valLay
        '
        Me.lbl_valLay.AutoSize = True
        Me.lbl_valLay.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.0!)
        Me.lbl_valLay.Location = New System.Drawing.Point(34, 213)
        Me.lbl_valLay.Name = "lbl_valLay"
        Me.lbl_valLay.Size = New System.Drawing.Size(166, 24)
        Me.lbl_valLay.TabIndex = 3
        Me.lbl_valLay.Text = "Value Layer Name"
        '
        'lbl_SurvSub
        '
        Me.lbl_SurvSub.AutoSize = True
        Me.lbl_SurvSub.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.0!)
        Me.lbl_SurvSub.Location = New System.Drawing.Point(34, 167)
        Me.lbl_SurvSub.Name = "lbl_SurvSub"
        Me.lbl_SurvSub.Size = New System.Drawing.Size(157, 24)
        Me.lbl_SurvSub.TabIndex = 4
        Me.lbl_SurvSub.Text = "Survey Subgroup"
        '
        'tb_homedir
        '
        Me.tb_homedir.Location = New System.Drawing.Point(255, 31)
        Me.tb_homedir.Name = "tb_homedir"
        Me.tb_homedir.Size = New System.Drawing.Size(255, 20)
        Me.tb_homedir.TabIndex = 5
        '
        'cb_projName
        '
        Me.cb_projName.Enabled = False
        Me.cb_projName.FormattingEnabled = True
        Me.cb_projName.Location = New System.Drawing.Point(255, 92)
        Me.cb_projName.Name = "cb_projName"
        Me.cb_projName.Size = New System.Drawing.Size(255, 21)
        Me.cb_projName.TabIndex = 6
        '
        'cb_svtSS
        '
        Me.cb_svtSS.Enabled = False
        Me.cb_svtSS.FormattingEnabled = True
        Me.cb_svtSS.Location = New System.Drawing.Point(255, 154)
        Me.cb_svtSS.Name = "cb_svtSS"
        Me.cb_svtSS.Size = New System.Drawing.Size(255, 21)
        Me.cb_svtSS.TabIndex = 7
        '
        'cb_valLay
        '
        Me.cb_valLay.Enabled = False
        Me.cb_valLay.FormattingEnabled = True
        Me.cb_valLay.Location = New System.Drawing.Point(255, 216)
        Me.cb_valLay.Name = "cb_valLay"
        Me.cb_valLay.Size = New System.Drawing.Size(255, 21)
        Me.cb_valLay.TabIndex = 8
        '
        'btn_OK
        '
        Me.btn_OK.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold)
        Me.btn_OK.Location = New System.Drawing.Point(255, 402)
        Me.btn_OK.Name = "btn_OK"
        Me.btn_OK.Size = New System.Drawing.Size(100, 35)
        Me.btn_OK.TabIndex = 10
        Me.btn_OK.Text = "OK"
        Me.btn_OK.UseVisualStyleBackColor = True
        '
        'btn_cancel
        '
        Me.btn_cancel.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold)
        Me.btn_cancel.Location = New System.Drawing.Point(410, 402)
        Me.btn_cancel.Name = "btn_cancel"
        Me.btn_cancel.Size = New System.Drawing.Size(100, 35)
        Me.btn_cancel.TabIndex = 11
        Me.btn_cancel.Text = "Cancel"
        Me.btn_cancel.UseVisualStyleBackColor = True
        '
        'cb_vmb
        '
        Me.cb_vmb.FormattingEnabled = True
        Me.cb_vmb.Location = New System.Drawing.Point(255, 278)
        Me.cb_vmb.Name = "cb_vmb"
        Me.cb_vmb.Size = New System.Drawing.Size(255, 21)
        Me.cb_vmb.TabIndex = 12
        '
        'cb_locator
        '
        Me.cb_locator.FormattingEnabled = True
        Me.cb_locator.Location = New System.Drawing.Point(255, 340)
        Me.cb_locator.Name = "cb_locator"
        Me.cb_locator.Size = New System.Drawing.Size(255, 21)
        Me.cb_locator.TabIndex = 13
        '
        'lbl_vmb
        '
        Me.lbl_vmb.AutoSize = True
        Me.lbl_vmb.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl_vmb.Location = New System.Drawing.Point(34, 275)
        Me.lbl_vmb.Name = "lbl_vmb"
        Me.lbl_vmb.Size = New System.Drawing.Size(208, 24)
        Me.lbl_vmb.TabIndex = 14
        Me.lbl_vmb.Text = "Value Map Background"
        '
        'lbl_locator
        '
        Me.lbl_locator.AutoSize = True
        Me.lbl_locator.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl_locator.Location = New System.Drawing.Point(34, 337)
        Me.lbl_locator.Name = "lbl_locator"
        Me.lbl_locator.Size = New System.Drawing.Size(200, 24)
        Me.lbl_locator.TabIndex = 15
        Me.lbl_locator.Text = "Locator Map Boundary"
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.InitialImage = CType(resources.GetObject("PictureBox1.InitialImage"), System.Drawing.Image)
        Me.PictureBox1.Location = New System.Drawing.Point(516, 31)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(26, 19)
        Me.PictureBox1.TabIndex = 16
        Me.PictureBox1.TabStop = False
        '
        'frm_viewResults
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(577, 465)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.lbl_locator)
        Me.Controls.Add(Me.lbl_vmb)
        Me.Controls.Add(Me.cb_locator)
        Me.Controls.Add(Me.cb_vmb)
        Me.Controls.Add(Me.btn_cancel)
        Me.Controls.Add(Me.btn_OK)
        Me.Controls.Add(Me.cb_valLay)
        Me.Controls.Add(Me.cb_svtSS)
        Me.Controls.Add(Me.cb_projName)
        Me.Controls.Add(Me.tb_homedir)
        Me.Controls.Add(Me.lbl_SurvSub)
        Me.Controls.Add(Me.lbl_valLay)
        Me.Controls.Add(Me.lbl_SocVal)
        Me.Controls.Add(Me.lbl_proj)
        Me.Controls.Add(Me.lbl_home)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frm_viewResults"
        Me.ShowIcon = False
        Me.Text = "View Results"
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lbl_home As System.Windows.Forms.Label
    Friend WithEvents lbl_proj As System.Windows.Forms.Label
    Friend WithEvents lbl_SocVal As System.Windows.Forms.Label
    Friend WithEvents lbl_valLay As System.Windows.Forms.Label
    Friend WithEvents lbl_SurvSub As System.Windows.Forms.Label
    Friend WithEvents tb_homedir As System.Windows.Forms.TextBox
    Friend WithEvents cb_projName As System.Windows.Forms.ComboBox
    Friend WithEvents cb_svtSS As System.Windows.Forms.ComboBox
    Friend WithEvents cb_valLay As System.Windows.Forms.ComboBox
    Friend WithEvents btn_OK As System.Windows.Forms.Button
    Friend WithEvents btn_cancel As System.Windows.Forms.Button
    Friend WithEvents cb_vmb As System.Windows.Forms.ComboBox
    Friend WithEvents cb_locator As System.Windows.Forms.ComboBox
    Friend WithEvents lbl_vmb As System.Windows.Forms.Label
    Friend WithEvents lbl_locator As System.Windows.Forms.Label
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
End Class
