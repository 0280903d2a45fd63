<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmCDVL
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
        Me.cb_svtSS = New System.Windows.Forms.ComboBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.bt_cancel = New System.Windows.Forms.Button
        Me.bt_OK = New System.Windows.Forms.Button
        Me.cb_valLayName = New System.Windows.Forms.ComboBox
        Me.tb_totDolAmnt = New System.Windows.Forms.TextBox
        Me.tb_mess4 = New System.Windows.Forms.TextBox
        Me.ProgressBar1 = New System.Windows.Forms.ProgressBar
        Me.SuspendLayout()
        '
        'cb_svtSS
        '
        Me.cb_svtSS.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cb_svtSS.FormattingEnabled = True
        Me.cb_svtSS.Location = New System.Drawing.Point(254, 38)
        Me.cb_svtSS.Name = "cb_svtSS"
        Me.cb_svtSS.Size = New System.Drawing.Size(317, 21)
        Me.cb_svtSS.TabIndex = 28
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(23, 47)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(172, 24)
        Me.Label2.TabIndex = 27
        Me.Label2.Text = "Survey Subgroup"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(23, 23)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(205, 24)
        Me.Label1.TabIndex = 26
        Me.Label1.Text = "Social Value Type or"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(23, 117)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(182, 24)
        Me.Label3.TabIndex = 29
        Me.Label3.Text = "Value Layer Name"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(23, 195)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(194, 24)
        Me.Label4.TabIndex = 30
        Me.Label4.Text = "Total Dollar Amount"
        '
        'bt_cancel
        '
        Me.bt_cancel.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.bt_cancel.Location = New System.Drawing.Point(337, 262)
        Me.bt_cancel.Name = "bt_cancel"
        Me.bt_cancel.Size = New System.Drawing.Size(100, 35)
        Me.bt_cancel.TabIndex = 32
        Me.bt_cancel.Text = "CANCEL"
        Me.bt_cancel.UseVisualStyleBackColor = True
        '
        'bt_OK
        '
        Me.bt_OK.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.bt_OK.Location = New System.Drawing.Point(163, 262)
        Me.bt_OK.Name = "bt_OK"
        Me.bt_OK.Size = New System.Drawing.Size(100, 35)
        Me.bt_OK.TabIndex = 31
        Me.bt_OK.Text = "OK"
        Me.bt_OK.UseVisualStyleBackColor = True
        '
        'cb_valLayName
        '
        Me.cb_valLayName.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cb_valLayName.Enabled = False
        Me.cb_valLayName.FormattingEnabled = True
        Me.cb_valLayName.Location = New System.Drawing.Point(254, 117)
        Me.cb_valLayName.Name = "cb_valLayName"
        Me.cb_valLayName.Size = New System.Drawing.Size(317, 21)
        Me.cb_valLayName.TabIndex = 33
        '
        'tb_totDolAmnt
        '
        Me.tb_totDolAmnt.Location = New System.Drawing.Point(254, 195)
        Me.tb_totDolAmnt.Name = "tb_totDolAmnt"
        Me.tb_totDolAmnt.Size = New System.Drawing.Size(317, 20)
        Me.tb_totDolAmnt.TabIndex = 34
        '
        'tb_mess4
        '
        Me.tb_mess4.BackColor = System.Drawing.SystemColors.Control
        Me.tb_mess4.Location = New System.Drawing.Point(27, 361)
        Me.tb_mess4.Multiline = True
        Me.tb_mess4.Name = "tb_mess4"
        Me.tb_mess4.ReadOnly = True
        Me.tb_mess4.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.tb_mess4.Size = New System.Drawing.Size(544, 69)
        Me.tb_mess4.TabIndex = 35
        '
        'ProgressBar1
        '
        Me.ProgressBar1.Location = New System.Drawing.Point(27, 315)
        Me.ProgressBar1.Maximum = 5
        Me.ProgressBar1.Name = "ProgressBar1"
        Me.ProgressBar1.Size = New System.Drawing.Size(100, 23)
        Me.ProgressBar1.Style = System.Windows.Forms.ProgressBarStyle.Continuous
        Me.ProgressBar1.TabIndex = 36
        '
        'frmCDVL
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(595, 457)
        Me.Controls.Add(Me.ProgressBar1)
        Me.Controls.Add(Me.tb_mess4)
        Me.Controls.Add(Me.tb_totDolAmnt)
        Me.Controls.Add(Me.cb_valLayName)
        Me.Controls.Add(Me.bt_cancel)
        Me.Controls.Add(Me.bt_OK)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.cb_svtSS)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Name = "frmCDVL"
        Me.ShowIcon = False
        Me.Text = "Calculate Dollar Value Layer"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents cb_svtSS As System.Windows.Forms.ComboBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents bt_cancel As System.Windows.Forms.Button
    Friend WithEvents bt_OK As System.Windows.Forms.Button
    Friend WithEvents cb_valLayName As System.Windows.Forms.ComboBox
    Friend WithEvents tb_totDolAmnt As System.Windows.Forms.TextBox
    Friend WithEvents tb_mess4 As System.Windows.Forms.TextBox
    Friend WithEvents ProgressBar1 As System.Windows.Forms.ProgressBar
End Class
