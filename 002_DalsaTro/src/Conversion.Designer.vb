<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class Conversion
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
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
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Conversion))
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.txtOrigRec = New System.Windows.Forms.TextBox()
        Me.txtOrigGust = New System.Windows.Forms.TextBox()
        Me.txtOrigSpeed = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.txtNewRec = New System.Windows.Forms.TextBox()
        Me.txtNewGust = New System.Windows.Forms.TextBox()
        Me.txtNewSpeed = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.rdCustom = New System.Windows.Forms.RadioButton()
        Me.rdStandards = New System.Windows.Forms.RadioButton()
        Me.lblTo = New System.Windows.Forms.Label()
        Me.lblFrom = New System.Windows.Forms.Label()
        Me.cmbTo = New System.Windows.Forms.ComboBox()
        Me.cmbFrom = New System.Windows.Forms.ComboBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.btnClose = New System.Windows.Forms.Button()
        Me.btnPrintForm = New System.Windows.Forms.Button()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip()
        Me.WebToolStrip = New System.Windows.Forms.ToolStripStatusLabel()
        Me.EmailToolStrip = New System.Windows.Forms.ToolStripStatusLabel()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.PrintForm1 = New Microsoft.VisualBasic.PowerPacks.Printing.PrintForm(Me.components)
        Me.Label12 = New System.Windows.Forms.Label()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.StatusStrip1.SuspendLayout()
        Me.Panel1.SuspendLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.txtOrigRec)
        Me.GroupBox1.Controls.Add(Me.txtOrigGust)
        Me.GroupBox1.Controls.Add(Me.txtOrigSpeed)
        Me.GroupBox1.Controls.Add(Me.Label3)
        Me.GroupBox1.Controls.Add(Me.Label2)
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Location = New System.Drawing.Point(7, 91)
        Me.GroupBox1.Margin = New System.Windows.Forms.Padding(4)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Padding = New System.Windows.Forms.Padding(4)
        Me.GroupBox1.Size = New System.Drawing.Size(309, 135)
        Me.GroupBox1.TabIndex = 12
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "From Wind Criteria"
        '
        'txtOrigRec
        '
        Me.txtOrigRec.Location = New System.Drawing.Point(194, 94)
        Me.txtOrigRec.Margin = New System.Windows.Forms.Padding(4)
        Me.txtOrigRec.Name = "txtOrigRec"
        Me.txtOrigRec.Size = New System.Drawing.Size(92, 25)
        Me.txtOrigRec.TabIndex = 5
        '
        'txtOrigGust
        '
        Me.txtOrigGust.Location = New System.Drawing.Point(194, 59)
        Me.txtOrigGust.Margin = New System.Windows.Forms.Padding(4)
        Me.txtOrigGust.Name = "txtOrigGust"
        Me.txtOrigGust.Size = New System.Drawing.Size(92, 25)
        Me.txtOrigGust.TabIndex = 4
        '
        'txtOrigSpeed
        '
        Me.txtOrigSpeed.Location = New System.Drawing.Point(194, 23)
        Me.txtOrigSpeed.Margin = New System.Windows.Forms.Padding(4)
        Me.txtOrigSpeed.Name = "txtOrigSpeed"
        Me.txtOrigSpeed.Size = New System.Drawing.Size(92, 25)
        Me.txtOrigSpeed.TabIndex = 3
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(21, 96)
        Me.Label3.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(158, 17)
        Me.Label3.TabIndex = 2
        Me.Label3.Text = "Recurrence Period (Years)"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(21, 62)
        Me.Label2.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(149, 17)
        Me.Label2.TabIndex = 1
        Me.Label2.Text = "Gust Duration (Seconds)"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(21, 30)
        Me.Label1.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(152, 17)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Wind Velocity (Any Units)"
        '
        'txtNewRec
        '
        Me.txtNewRec.Location = New System.Drawing.Point(212, 92)
        Me.txtNewRec.Margin = New System.Windows.Forms.Padding(4)
        Me.txtNewRec.Name = "txtNewRec"
        Me.txtNewRec.Size = New System.Drawing.Size(92, 25)
        Me.txtNewRec.TabIndex = 5
        '
        'txtNewGust
        '
        Me.txtNewGust.Location = New System.Drawing.Point(212, 57)
        Me.txtNewGust.Margin = New System.Windows.Forms.Padding(4)
        Me.txtNewGust.Name = "txtNewGust"
        Me.txtNewGust.Size = New System.Drawing.Size(92, 25)
        Me.txtNewGust.TabIndex = 4
        '
        'txtNewSpeed
        '
        Me.txtNewSpeed.Enabled = False
        Me.txtNewSpeed.Location = New System.Drawing.Point(212, 21)
        Me.txtNewSpeed.Margin = New System.Windows.Forms.Padding(4)
        Me.txtNewSpeed.Name = "txtNewSpeed"
        Me.txtNewSpeed.Size = New System.Drawing.Size(92, 25)
        Me.txtNewSpeed.TabIndex = 3
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(21, 96)
        Me.Label4.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(158, 17)
        Me.Label4.TabIndex = 2
        Me.Label4.Text = "Recurrence Period (Years)"
        '
        'GroupBox3
        '
        Me.GroupBox3.BackColor = System.Drawing.SystemColors.Control
        Me.GroupBox3.Controls.Add(Me.Label12)
        Me.GroupBox3.Controls.Add(Me.Label10)
        Me.GroupBox3.Controls.Add(Me.rdCustom)
        Me.GroupBox3.Controls.Add(Me.rdStandards)
        Me.GroupBox3.Controls.Add(Me.lblTo)
        Me.GroupBox3.Controls.Add(Me.lblFrom)
        Me.GroupBox3.Controls.Add(Me.cmbTo)
        Me.GroupBox3.Controls.Add(Me.cmbFrom)
        Me.GroupBox3.Controls.Add(Me.Label7)
        Me.GroupBox3.Controls.Add(Me.btnClose)
        Me.GroupBox3.Controls.Add(Me.btnPrintForm)
        Me.GroupBox3.Controls.Add(Me.GroupBox2)
        Me.GroupBox3.Controls.Add(Me.GroupBox1)
        Me.GroupBox3.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox3.Location = New System.Drawing.Point(161, 5)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(653, 367)
        Me.GroupBox3.TabIndex = 14
        Me.GroupBox3.TabStop = False
        '
        'Label10
        '
        Me.Label10.ForeColor = System.Drawing.Color.Maroon
        Me.Label10.Location = New System.Drawing.Point(7, 262)
        Me.Label10.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(630, 21)
        Me.Label10.TabIndex = 23
        Me.Label10.Text = "Enter the ""From"" wind velocity in any units and the ""To"" wind velocity will be in " &
    "the same units."
        '
        'rdCustom
        '
        Me.rdCustom.AutoSize = True
        Me.rdCustom.Location = New System.Drawing.Point(344, 22)
        Me.rdCustom.Margin = New System.Windows.Forms.Padding(4)
        Me.rdCustom.Name = "rdCustom"
        Me.rdCustom.Size = New System.Drawing.Size(209, 21)
        Me.rdCustom.TabIndex = 22
        Me.rdCustom.TabStop = True
        Me.rdCustom.Text = "Manually enter conversion data"
        Me.rdCustom.UseVisualStyleBackColor = True
        '
        'rdStandards
        '
        Me.rdStandards.AutoSize = True
        Me.rdStandards.Location = New System.Drawing.Point(16, 22)
        Me.rdStandards.Margin = New System.Windows.Forms.Padding(4)
        Me.rdStandards.Name = "rdStandards"
        Me.rdStandards.Size = New System.Drawing.Size(262, 21)
        Me.rdStandards.TabIndex = 21
        Me.rdStandards.TabStop = True
        Me.rdStandards.Text = "Convert between Standards Wind Codes"
        Me.rdStandards.UseVisualStyleBackColor = True
        '
        'lblTo
        '
        Me.lblTo.AutoSize = True
        Me.lblTo.Location = New System.Drawing.Point(341, 55)
        Me.lblTo.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblTo.Name = "lblTo"
        Me.lblTo.Size = New System.Drawing.Size(71, 17)
        Me.lblTo.TabIndex = 20
        Me.lblTo.Text = "Convert To"
        '
        'lblFrom
        '
        Me.lblFrom.AutoSize = True
        Me.lblFrom.Location = New System.Drawing.Point(16, 55)
        Me.lblFrom.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblFrom.Name = "lblFrom"
        Me.lblFrom.Size = New System.Drawing.Size(85, 17)
        Me.lblFrom.TabIndex = 19
        Me.lblFrom.Text = "Convert from"
        '
        'cmbTo
        '
        Me.cmbTo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbTo.FormattingEnabled = True
        Me.cmbTo.Location = New System.Drawing.Point(429, 52)
        Me.cmbTo.Margin = New System.Windows.Forms.Padding(4)
        Me.cmbTo.Name = "cmbTo"
        Me.cmbTo.Size = New System.Drawing.Size(208, 25)
        Me.cmbTo.TabIndex = 18
        '
        'cmbFrom
        '
        Me.cmbFrom.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbFrom.FormattingEnabled = True
        Me.cmbFrom.Location = New System.Drawing.Point(108, 52)
        Me.cmbFrom.Margin = New System.Windows.Forms.Padding(4)
        Me.cmbFrom.Name = "cmbFrom"
        Me.cmbFrom.Size = New System.Drawing.Size(208, 25)
        Me.cmbFrom.TabIndex = 17
        '
        'Label7
        '
        Me.Label7.ForeColor = System.Drawing.Color.Maroon
        Me.Label7.Location = New System.Drawing.Point(7, 237)
        Me.Label7.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(630, 21)
        Me.Label7.TabIndex = 16
        Me.Label7.Text = "This is a stand-alone utlity that converts wind speed basis, using the criteria in" &
    " ASCE 7-10 Fig C26.5-1"
        '
        'btnClose
        '
        Me.btnClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnClose.Location = New System.Drawing.Point(541, 326)
        Me.btnClose.Margin = New System.Windows.Forms.Padding(4)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(99, 28)
        Me.btnClose.TabIndex = 15
        Me.btnClose.Text = "Close"
        Me.btnClose.UseVisualStyleBackColor = True
        '
        'btnPrintForm
        '
        Me.btnPrintForm.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnPrintForm.Location = New System.Drawing.Point(435, 326)
        Me.btnPrintForm.Margin = New System.Windows.Forms.Padding(4)
        Me.btnPrintForm.Name = "btnPrintForm"
        Me.btnPrintForm.Size = New System.Drawing.Size(99, 28)
        Me.btnPrintForm.TabIndex = 14
        Me.btnPrintForm.Text = "Print Form"
        Me.btnPrintForm.UseVisualStyleBackColor = True
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.txtNewRec)
        Me.GroupBox2.Controls.Add(Me.txtNewGust)
        Me.GroupBox2.Controls.Add(Me.txtNewSpeed)
        Me.GroupBox2.Controls.Add(Me.Label4)
        Me.GroupBox2.Controls.Add(Me.Label5)
        Me.GroupBox2.Controls.Add(Me.Label6)
        Me.GroupBox2.Location = New System.Drawing.Point(333, 91)
        Me.GroupBox2.Margin = New System.Windows.Forms.Padding(4)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Padding = New System.Windows.Forms.Padding(4)
        Me.GroupBox2.Size = New System.Drawing.Size(314, 135)
        Me.GroupBox2.TabIndex = 13
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "To Wind Criteria"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(21, 62)
        Me.Label5.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(149, 17)
        Me.Label5.TabIndex = 1
        Me.Label5.Text = "Gust Duration (Seconds)"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(21, 30)
        Me.Label6.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(86, 17)
        Me.Label6.TabIndex = 0
        Me.Label6.Text = "Wind Velocity"
        '
        'StatusStrip1
        '
        Me.StatusStrip1.BackColor = System.Drawing.SystemColors.Control
        Me.StatusStrip1.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.WebToolStrip, Me.EmailToolStrip})
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 375)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.Size = New System.Drawing.Size(820, 22)
        Me.StatusStrip1.TabIndex = 16
        Me.StatusStrip1.Text = "StatusStrip1"
        '
        'WebToolStrip
        '
        Me.WebToolStrip.IsLink = True
        Me.WebToolStrip.Name = "WebToolStrip"
        Me.WebToolStrip.Padding = New System.Windows.Forms.Padding(10, 0, 0, 0)
        Me.WebToolStrip.Size = New System.Drawing.Size(172, 17)
        Me.WebToolStrip.Text = "www.windtools.example"
        '
        'EmailToolStrip
        '
        Me.EmailToolStrip.IsLink = True
        Me.EmailToolStrip.Name = "EmailToolStrip"
        Me.EmailToolStrip.Padding = New System.Windows.Forms.Padding(100, 0, 0, 0)
        Me.EmailToolStrip.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.EmailToolStrip.Size = New System.Drawing.Size(291, 17)
        Me.EmailToolStrip.Text = "Support@windtools.example"
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.PictureBox1)
        Me.Panel1.Location = New System.Drawing.Point(5, 6)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(150, 345)
        Me.Panel1.TabIndex = 17
        '
        'PictureBox1
        '
        Me.PictureBox1.Cursor = System.Windows.Forms.Cursors.Hand
        Me.PictureBox1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PictureBox1.Image = My.Resources.Resources.Valretro_New
        Me.PictureBox1.Location = New System.Drawing.Point(0, 0)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(150, 345)
        Me.PictureBox1.TabIndex = 20
        Me.PictureBox1.TabStop = False
        '
        'PrintForm1
        '
        Me.PrintForm1.DocumentName = "document"
        Me.PrintForm1.Form = Me
        Me.PrintForm1.PrintAction = System.Drawing.Printing.PrintAction.PrintToPreview
        Me.PrintForm1.PrinterSettings = CType(resources.GetObject("PrintForm1.PrinterSettings"), System.Drawing.Printing.PrinterSettings)
        Me.PrintForm1.PrintFileName = Nothing
        '
        'Label12
        '
        Me.Label12.ForeColor = System.Drawing.Color.Maroon
        Me.Label12.Location = New System.Drawing.Point(7, 283)
        Me.Label12.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(639, 39)
        Me.Label12.TabIndex = 25
        Me.Label12.Text = "For Fastest-Mile Wind speed (ASCE 7-88, ANSI A58.1, UBC 97). Gust Duration = 3600/" &
    "(Velocity in mph), Recurrence = 50 yrs"
        '
        'Conversion
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(820, 397)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.StatusStrip1)
        Me.Controls.Add(Me.GroupBox3)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.MaximizeBox = False
        Me.Name = "Conversion"
        Me.ShowIcon = False
        Me.Text = "ValretroWind Conversion Tool"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        Me.Panel1.ResumeLayout(False)
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents GroupBox1 As GroupBox
    Friend WithEvents txtOrigRec As TextBox
    Friend WithEvents txtOrigGust As TextBox
    Friend WithEvents txtOrigSpeed As TextBox
    Friend WithEvents Label3 As Label
    Friend WithEvents Label2 As Label
    Friend WithEvents Label1 As Label
    Friend WithEvents txtNewRec As TextBox
    Friend WithEvents txtNewGust As TextBox
    Friend WithEvents txtNewSpeed As TextBox
    Friend WithEvents Label4 As Label
    Friend WithEvents GroupBox3 As GroupBox
    Friend WithEvents Label10 As Label
    Friend WithEvents rdCustom As RadioButton
    Friend WithEvents rdStandards As RadioButton
    Friend WithEvents lblTo As Label
    Friend WithEvents lblFrom As Label
    Friend WithEvents cmbTo As ComboBox
    Friend WithEvents cmbFrom As ComboBox
    Friend WithEvents Label7 As Label
    Friend WithEvents btnClose As Button
    Friend WithEvents btnPrintForm As Button
    Friend WithEvents GroupBox2 As GroupBox
    Friend WithEvents Label5 As Label
    Friend WithEvents Label6 As Label
    Friend WithEvents StatusStrip1 As StatusStrip
    Friend WithEvents WebToolStrip As ToolStripStatusLabel
    Friend WithEvents EmailToolStrip As ToolStripStatusLabel
    Friend WithEvents Panel1 As Panel
    Friend WithEvents PictureBox1 As PictureBox
    Friend WithEvents PrintForm1 As Microsoft.VisualBasic.PowerPacks.Printing.PrintForm
    Friend WithEvents Label12 As Label
End Class
