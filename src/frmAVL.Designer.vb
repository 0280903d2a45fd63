<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmAVL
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
        Me.pnl_valLay = New System.Windows.Forms.Panel
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.lbl_valLay = New System.Windows.Forms.Label
        Me.bt_OK = New System.Windows.Forms.Button
        Me.bt_cancel = New System.Windows.Forms.Button
        Me.cb_svtSS = New System.Windows.Forms.ComboBox
        Me.tb_mess5 = New System.Windows.Forms.TextBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.ProgressBar1 = New System.Windows.Forms.ProgressBar
        Me.SuspendLayout()
        '
        'pnl_valLay
        '
        Me.pnl_valLay.AutoScroll = True
        Me.pnl_valLay.BackColor = System.Drawing.SystemColors.Window
        Me.pnl_valLay.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnl_valLay.Location = New System.Drawing.Point(92, 160)
        Me.pnl_valLay.Name = "pnl_valLay"
        Me.pnl_valLay.Size = New System.Drawing.Size(374, 278)
        Me.pnl_valLay.TabIndex = 16
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(48, 39)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(205, 24)
        Me.Label1.TabIndex = 17
        Me.Label1.Text = "Social Value Type or"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(48, 63)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(172, 24)
        Me.Label2.TabIndex = 18
        Me.Label2.Text = "Survey Subgroup"
        '
        'lbl_valLay
        '
        Me.lbl_valLay.AutoSize = True
        Me.lbl_valLay.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl_valLay.Location = New System.Drawing.Point(223, 103)
        Me.lbl_valLay.Name = "lbl_valLay"
        Me.lbl_valLay.Size = New System.Drawing.Size(113, 20)
        Me.lbl_valLay.TabIndex = 19
        Me.lbl_valLay.Text = "Value Layers"
        '
        'bt_OK
        '
        Me.bt_OK.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.bt_OK.Location = New System.Drawing.Point(137, 468)
        Me.bt_OK.Name = "bt_OK"
        Me.bt_OK.Size = New System.Drawing.Size(100, 35)
        Me.bt_OK.TabIndex = 23
        Me.bt_OK.Text = "OK"
        Me.bt_OK.UseVisualStyleBackColor = True
        '
        'bt_cancel
        '
        Me.bt_cancel.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.bt_cancel.Location = New System.Drawing.Point(310, 468)
        Me.bt_cancel.Name = "bt_cancel"
        Me.bt_cancel.Size = New System.Drawing.Size(100, 35)
        Me.bt_cancel.TabIndex = 24
        Me.bt_cancel.Text = "CANCEL"
        Me.bt_cancel.UseVisualStyleBackColor = True
        '
        'cb_svtSS
        '
        Me.cb_svtSS.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cb_svtSS.FormattingEnabled = True
        Me.cb_svtSS.Location = New System.Drawing.Point(259, 53)
        Me.cb_svtSS.Name = "cb_svtSS"
        Me.cb_svtSS.Size = New System.Drawing.Size(248, 21)
        Me.cb_svtSS.TabIndex = 25
        '
        'tb_mess5
        '
        Me.tb_mess5.BackColor = System.Drawing.SystemColors.Control
        Me.tb_mess5.Location = New System.Drawing.Point(19, 579)
        Me.tb_mess5.Multiline = True
        Me.tb_mess5.Name = "tb_mess5"
        Me.tb_mess5.ReadOnly = True
        Me.tb_mess5.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.tb_mess5.Size = New System.Drawing.Size(520, 79)
        Me.tb_mess5.TabIndex = 28
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(213, 133)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(136, 15)
        Me.Label3.TabIndex = 29
        Me.Label3.Text = "Must select at least two."
        '
        'ProgressBar1
        '
        Me.ProgressBar1.Location = New System.Drawing.Point(52, 535)
        Me.ProgressBar1.Maximum = 3
        Me.ProgressBar1.Name = "ProgressBar1"
        Me.ProgressBar1.Size = New System.Drawing.Size(168, 23)
        Me.ProgressBar1.Style = System.Windows.Forms.ProgressBarStyle.Continuous
        Me.ProgressBar1.TabIndex = 30
        '
        'frmAVL
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(559, 679)
        Me.Controls.Add(Me.ProgressBar1)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.tb_mess5)
        Me.Controls.Add(Me.cb_svtSS)
        Me.Controls.Add(Me.bt_cancel)
        Me.Controls.Add(Me.bt_OK)
        Me.Controls.Add(Me.lbl_valLay)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.pnl_valLay)
        Me.Name = "frmAVL"
        Me.ShowIcon = False
        Me.Text = "Aggregate Value Layers"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents pnl_valLay As System.Windows.Forms.Panel
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents lbl_valLay As System.Windows.Forms.Label
    Friend WithEvents bt_OK As System.Windows.Forms.Button
    Friend WithEvents bt_cancel As System.Windows.Forms.Button
    Friend WithEvents cb_svtSS As System.Windows.Forms.ComboBox
    Friend WithEvents tb_mess5 As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents ProgressBar1 As System.Windows.Forms.ProgressBar
End Class
