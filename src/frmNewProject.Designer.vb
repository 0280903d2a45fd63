<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmNewProject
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmNewProject))
        Me.PictureBox1 = New System.Windows.Forms.PictureBox
        Me.tb_HomeDir = New System.Windows.Forms.TextBox
        Me.lbl_locMapBnd = New System.Windows.Forms.Label
        Me.tb_project_Nm = New System.Windows.Forms.TextBox
        Me.lbl_projName = New System.Windows.Forms.Label
        Me.lbl_HomeDir = New System.Windows.Forms.Label
        Me.lbl_ValMapBack = New System.Windows.Forms.Label
        Me.cb_locBnd = New System.Windows.Forms.ComboBox
        Me.cb_ValMapBack = New System.Windows.Forms.ComboBox
        Me.TextBox1 = New System.Windows.Forms.TextBox
        Me.OK_Button = New System.Windows.Forms.Button
        Me.Cancel_Button = New System.Windows.Forms.Button
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel
        Me.PictureBox2 = New System.Windows.Forms.PictureBox
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TableLayoutPanel1.SuspendLayout()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.InitialImage = Nothing
        Me.PictureBox1.Location = New System.Drawing.Point(854, 48)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(22, 22)
        Me.PictureBox1.TabIndex = 38
        Me.PictureBox1.TabStop = False
        '
        'tb_HomeDir
        '
        Me.tb_HomeDir.Location = New System.Drawing.Point(594, 50)
        Me.tb_HomeDir.Name = "tb_HomeDir"
        Me.tb_HomeDir.Size = New System.Drawing.Size(254, 20)
        Me.tb_HomeDir.TabIndex = 4
        Me.tb_HomeDir.Tag = ""
        '
        'lbl_locMapBnd
        '
        Me.lbl_locMapBnd.AutoSize = True
        Me.lbl_locMapBnd.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl_locMapBnd.Location = New System.Drawing.Point(361, 200)
        Me.lbl_locMapBnd.Name = "lbl_locMapBnd"
        Me.lbl_locMapBnd.Size = New System.Drawing.Size(200, 24)
        Me.lbl_locMapBnd.TabIndex = 35
        Me.lbl_locMapBnd.Text = "Locator Map Boundary"
        '
        'tb_project_Nm
        '
        Me.tb_project_Nm.Location = New System.Drawing.Point(594, 100)
        Me.tb_project_Nm.Name = "tb_project_Nm"
        Me.tb_project_Nm.Size = New System.Drawing.Size(254, 20)
        Me.tb_project_Nm.TabIndex = 24
        '
        'lbl_projName
        '
        Me.lbl_projName.AutoSize = True
        Me.lbl_projName.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl_projName.Location = New System.Drawing.Point(361, 100)
        Me.lbl_projName.Name = "lbl_projName"
        Me.lbl_projName.Size = New System.Drawing.Size(124, 24)
        Me.lbl_projName.TabIndex = 25
        Me.lbl_projName.Text = "Project Name"
        '
        'lbl_HomeDir
        '
        Me.lbl_HomeDir.AutoSize = True
        Me.lbl_HomeDir.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl_HomeDir.Location = New System.Drawing.Point(361, 50)
        Me.lbl_HomeDir.Name = "lbl_HomeDir"
        Me.lbl_HomeDir.Size = New System.Drawing.Size(141, 24)
        Me.lbl_HomeDir.TabIndex = 5
        Me.lbl_HomeDir.Text = "Home Directory"
        '
        'lbl_ValMapBack
        '
        Me.lbl_ValMapBack.AutoSize = True
        Me.lbl_ValMapBack.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl_ValMapBack.Location = New System.Drawing.Point(361, 147)
        Me.lbl_ValMapBack.Name = "lbl_ValMapBack"
        Me.lbl_ValMapBack.Size = New System.Drawing.Size(208, 24)
        Me.lbl_ValMapBack.TabIndex = 33
        Me.lbl_ValMapBack.Text = "Value Map Background"
        '
        'cb_locBnd
        '
        Me.cb_locBnd.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cb_locBnd.FormattingEnabled = True
        Me.cb_locBnd.Location = New System.Drawing.Point(594, 200)
        Me.cb_locBnd.Name = "cb_locBnd"
        Me.cb_locBnd.Size = New System.Drawing.Size(254, 21)
        Me.cb_locBnd.TabIndex = 34
        '
        'cb_ValMapBack
        '
        Me.cb_ValMapBack.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cb_ValMapBack.FormattingEnabled = True
        Me.cb_ValMapBack.Location = New System.Drawing.Point(594, 150)
        Me.cb_ValMapBack.Name = "cb_ValMapBack"
        Me.cb_ValMapBack.Size = New System.Drawing.Size(254, 21)
        Me.cb_ValMapBack.TabIndex = 39
        '
        'TextBox1
        '
        Me.TextBox1.BackColor = System.Drawing.SystemColors.Control
        Me.TextBox1.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.TextBox1.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextBox1.Location = New System.Drawing.Point(23, 153)
        Me.TextBox1.Multiline = True
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.ReadOnly = True
        Me.TextBox1.Size = New System.Drawing.Size(300, 102)
        Me.TextBox1.TabIndex = 42
        Me.TextBox1.Text = "A GIS Application for Assessing, Mapping, and Quantifying the Social Values of Ec" & _
            "osystem Services"
        '
        'OK_Button
        '
        Me.OK_Button.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.OK_Button.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.OK_Button.Location = New System.Drawing.Point(28, 7)
        Me.OK_Button.Name = "OK_Button"
        Me.OK_Button.Size = New System.Drawing.Size(100, 34)
        Me.OK_Button.TabIndex = 0
        Me.OK_Button.Text = "OK"
        '
        'Cancel_Button
        '
        Me.Cancel_Button.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Cancel_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel_Button.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Cancel_Button.Location = New System.Drawing.Point(186, 7)
        Me.Cancel_Button.Name = "Cancel_Button"
        Me.Cancel_Button.Size = New System.Drawing.Size(100, 34)
        Me.Cancel_Button.TabIndex = 1
        Me.Cancel_Button.Text = "Cancel"
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel1.ColumnCount = 2
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.Cancel_Button, 1, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.OK_Button, 0, 0)
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(566, 256)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 1
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(315, 49)
        Me.TableLayoutPanel1.TabIndex = 0
        '
        'PictureBox2
        '
        Me.PictureBox2.Image = CType(resources.GetObject("PictureBox2.Image"), System.Drawing.Image)
        Me.PictureBox2.Location = New System.Drawing.Point(12, 35)
        Me.PictureBox2.Name = "PictureBox2"
        Me.PictureBox2.Size = New System.Drawing.Size(320, 110)
        Me.PictureBox2.TabIndex = 43
        Me.PictureBox2.TabStop = False
        '
        'frmNewProject
        '
        Me.AcceptButton = Me.OK_Button
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Cancel_Button
        Me.ClientSize = New System.Drawing.Size(884, 317)
        Me.Controls.Add(Me.PictureBox2)
        Me.Controls.Add(Me.TextBox1)
        Me.Controls.Add(Me.cb_ValMapBack)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.lbl_locMapBnd)
        Me.Controls.Add(Me.cb_locBnd)
        Me.Controls.Add(Me.lbl_ValMapBack)
        Me.Controls.Add(Me.lbl_projName)
        Me.Controls.Add(Me.tb_project_Nm)
        Me.Controls.Add(Me.lbl_HomeDir)
        Me.Controls.Add(Me.tb_HomeDir)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmNewProject"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Project Setup"
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TableLayoutPanel1.ResumeLayout(False)
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents tb_HomeDir As System.Windows.Forms.TextBox
    Friend WithEvents lbl_locMapBnd As System.Windows.Forms.Label
    Friend WithEvents tb_project_Nm As System.Windows.Forms.TextBox
    Friend WithEvents lbl_projName As System.Windows.Forms.Label
    Friend WithEvents lbl_HomeDir As System.Windows.Forms.Label
    Friend WithEvents lbl_ValMapBack As System.Windows.Forms.Label
    Friend WithEvents cb_locBnd As System.Windows.Forms.ComboBox
    Friend WithEvents cb_ValMapBack As System.Windows.Forms.ComboBox
    Friend WithEvents TextBox1 As System.Windows.Forms.TextBox
    Friend WithEvents OK_Button As System.Windows.Forms.Button
    Friend WithEvents Cancel_Button As System.Windows.Forms.Button
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents PictureBox2 As System.Windows.Forms.PictureBox
End Class
