<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmAnalyzeData2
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
        Me.Label2 = New System.Windows.Forms.Label()
        Me.tblLayPnl = New System.Windows.Forms.TableLayoutPanel()
        Me.tlp_head = New System.Windows.Forms.TableLayoutPanel()
        Me.lbl_cnt = New System.Windows.Forms.Label()
        Me.lbl_Ratio = New System.Windows.Forms.Label()
        Me.lbl_Score = New System.Windows.Forms.Label()
        Me.bt_ok = New System.Windows.Forms.Button()
        Me.bt_cancel = New System.Windows.Forms.Button()
        Me.tb_mess2 = New System.Windows.Forms.TextBox()
        Me.ProgressBar1 = New System.Windows.Forms.ProgressBar()
        Me.bt_select = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.tlp_head.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(129, 15)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(355, 24)
        Me.Label2.TabIndex = 1
        Me.Label2.Text = "Social Value Types or Survey Subgroups"
        '
        'tblLayPnl
        '
        Me.tblLayPnl.AutoScroll = True
        Me.tblLayPnl.BackColor = System.Drawing.SystemColors.Window
        Me.tblLayPnl.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.tblLayPnl.CellBorderStyle = System.Windows.Forms.TableLayoutPanelCellBorderStyle.Inset
        Me.tblLayPnl.ColumnCount = 4
        Me.tblLayPnl.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 67.0!))
        Me.tblLayPnl.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 11.0!))
        Me.tblLayPnl.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 11.0!))
        Me.tblLayPnl.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 11.0!))
        Me.tblLayPnl.Location = New System.Drawing.Point(24, 109)
        Me.tblLayPnl.Name = "tblLayPnl"
        Me.tblLayPnl.RowCount = 9
        Me.tblLayPnl.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 32.0!))
        Me.tblLayPnl.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 32.0!))
        Me.tblLayPnl.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 32.0!))
        Me.tblLayPnl.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 32.0!))
        Me.tblLayPnl.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 32.0!))
        Me.tblLayPnl.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 32.0!))
        Me.tblLayPnl.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 32.0!))
        Me.tblLayPnl.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 32.0!))
        Me.tblLayPnl.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 32.0!))
        Me.tblLayPnl.Size = New System.Drawing.Size(817, 337)
        Me.tblLayPnl.TabIndex = 2
        Me.tblLayPnl.TabStop = True
        '
        'tlp_head
        '
        Me.tlp_head.ColumnCount = 3
        Me.tlp_head.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.33333!))
        Me.tlp_head.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.33333!))
        Me.tlp_head.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.33333!))
        Me.tlp_head.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.tlp_head.Controls.Add(Me.lbl_cnt, 0, 0)
        Me.tlp_head.Controls.Add(Me.lbl_Ratio, 1, 0)
        Me.tlp_head.Controls.Add(Me.lbl_Score, 2, 0)
        Me.tlp_head.Location = New System.Drawing.Point(555, 86)
        Me.tlp_head.Name = "tlp_head"
        Me.tlp_head.RowCount = 1
        Me.tlp_head.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlp_head.Size = New System.Drawing.Size(272, 23)
        Me.tlp_head.TabIndex = 3
        '
        'lbl_cnt
        '
        Me.lbl_cnt.AutoSize = True
        Me.lbl_cnt.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl_cnt.Location = New System.Drawing.Point(3, 0)
        Me.lbl_cnt.Name = "lbl_cnt"
        Me.lbl_cnt.Size = New System.Drawing.Size(72, 15)
        Me.lbl_cnt.TabIndex = 1
        Me.lbl_cnt.Text = "N_COUNT"
        '
        'lbl_Ratio
        '
        Me.lbl_Ratio.AutoSize = True
        Me.lbl_Ratio.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl_Ratio.Location = New System.Drawing.Point(93, 0)
        Me.lbl_Ratio.Name = "lbl_Ratio"
        Me.lbl_Ratio.Size = New System.Drawing.Size(65, 15)
        Me.lbl_Ratio.TabIndex = 2
        Me.lbl_Ratio.Text = "R_RATIO"
        '
        'lbl_Score
        '
        Me.lbl_Score.AutoSize = True
        Me.lbl_Score.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl_Score.Location = New System.Drawing.Point(183, 0)
        Me.lbl_Score.Name = "lbl_Score"
        Me.lbl_Score.Size = New System.Drawing.Size(70, 15)
        Me.lbl_Score.TabIndex = 3
        Me.lbl_Score.Text = "Z_SCORE"
        '
        'bt_ok
        '
        Me.bt_ok.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.bt_ok.Location = New System.Drawing.Point(567, 484)
        Me.bt_ok.Name = "bt_ok"
        Me.bt_ok.Size = New System.Drawing.Size(100, 35)
        Me.bt_ok.TabIndex = 8
        Me.bt_ok.Text = "OK"
        Me.bt_ok.UseVisualStyleBackColor = True
        '
        'bt_cancel
        '
        Me.bt_cancel.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.bt_cancel.Location = New System.Drawing.Point(738, 485)
        Me.bt_cancel.Name = "bt_cancel"
        Me.bt_cancel.Size = New System.Drawing.Size(100, 35)
        Me.bt_cancel.TabIndex = 9
        Me.bt_cancel.Text = "CANCEL"
        Me.bt_cancel.UseVisualStyleBackColor = True
        '
        'tb_mess2
        '
        Me.tb_mess2.BackColor = System.Drawing.SystemColors.Control
        Me.tb_mess2.Location = New System.Drawing.Point(24, 588)
        Me.tb_mess2.Multiline = True
        Me.tb_mess2.Name = "tb_mess2"
        Me.tb_mess2.ReadOnly = True
        Me.tb_mess2.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.tb_mess2.Size = New System.Drawing.Size(814, 97)
        Me.tb_mess2.TabIndex = 10
        '
        'ProgressBar1
        '
        Me.ProgressBar1.Location = New System.Drawing.Point(24, 548)
        Me.ProgressBar1.Maximum = 7
        Me.ProgressBar1.Name = "ProgressBar1"
        Me.ProgressBar1.Size = New System.Drawing.Size(169, 23)
        Me.ProgressBar1.Style = System.Windows.Forms.ProgressBarStyle.Continuous
        Me.ProgressBar1.TabIndex = 11
        '
        'bt_select
        '
        Me.bt_select.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.bt_select.Location = New System.Drawing.Point(195, 484)
        Me.bt_select.Name = "bt_select"
        Me.bt_select.Size = New System.Drawing.Size(200, 35)
        Me.bt_select.TabIndex = 7
        Me.bt_select.Text = "Select/Deselect All"
        Me.bt_select.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(549, 15)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(310, 24)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Average Nearest Neighbor Statistics"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(158, 44)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(296, 15)
        Me.Label3.TabIndex = 12
        Me.Label3.Text = "Must select at least one.  No results will be generated"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(564, 44)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(281, 15)
        Me.Label4.TabIndex = 13
        Me.Label4.Text = "R Ratio: less than 1 indicates clustering, equal to 1"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(542, 59)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(325, 15)
        Me.Label5.TabIndex = 14
        Me.Label5.Text = "indicates randomness, greater than 1 indicates dispersion."
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.Location = New System.Drawing.Point(201, 59)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(208, 15)
        Me.Label6.TabIndex = 15
        Me.Label6.Text = "for entries having a count less than 5."
        '
        'frmAnalyzeData2
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(883, 697)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.ProgressBar1)
        Me.Controls.Add(Me.tb_mess2)
        Me.Controls.Add(Me.bt_cancel)
        Me.Controls.Add(Me.bt_ok)
        Me.Controls.Add(Me.bt_select)
        Me.Controls.Add(Me.tlp_head)
        Me.Controls.Add(Me.tblLayPnl)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Name = "frmAnalyzeData2"
        Me.ShowIcon = False
        Me.Text = "Analyze Survey Data (2)"
        Me.TopMost = True
        Me.tlp_head.ResumeLayout(False)
        Me.tlp_head.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents tblLayPnl As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents tlp_head As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents lbl_cnt As System.Windows.Forms.Label
    Friend WithEvents lbl_Ratio As System.Windows.Forms.Label
    Friend WithEvents lbl_Score As System.Windows.Forms.Label
    Friend WithEvents bt_ok As System.Windows.Forms.Button
    Friend WithEvents bt_cancel As System.Windows.Forms.Button
    Friend WithEvents tb_mess2 As System.Windows.Forms.TextBox
    Friend WithEvents ProgressBar1 As System.Windows.Forms.ProgressBar
    Friend WithEvents bt_select As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
End Class
