<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmWindConversion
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmWindConversion))
        Me.PrintDialog1 = New System.Windows.Forms.PrintDialog()
        Me.PrintForm1 = New Microsoft.VisualBasic.PowerPacks.Printing.PrintForm(Me.components)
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
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.txtNewRec = New System.Windows.Forms.TextBox()
        Me.txtNewGust = New System.Windows.Forms.TextBox()
        Me.txtNewSpeed = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.txtOrigRec = New System.Windows.Forms.TextBox()
        Me.txtOrigGust = New System.Windows.Forms.TextBox()
        Me.txtOrigSpeed = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.GroupBox4 = New System.Windows.Forms.GroupBox()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.lblVersion = New System.Windows.Forms.Label()
        Me.LLEmail = New System.Windows.Forms.LinkLabel()
        Me.LLWebsite = New System.Windows.Forms.LinkLabel()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Picture2 = New System.Windows.Forms.PictureBox()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.btnPrintForm = New System.Windows.Forms.Button()
        Me.GroupBox3.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox4.SuspendLayout()
        CType(Me.Picture2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'PrintDialog1
        '
        Me.PrintDialog1.UseEXDialog = True
        '
        'PrintForm1
        '
        Me.PrintForm1.DocumentName = "document"
        Me.PrintForm1.Form = Me
        Me.PrintForm1.PrintAction = System.Drawing.Printing.PrintAction.PrintToPreview
        Me.PrintForm1.PrinterSettings = CType(resources.GetObject("PrintForm1.PrinterSettings"), System.Drawing.Printing.PrinterSettings)
        Me.PrintForm1.PrintFileName = Nothing
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.Label10)
        Me.GroupBox3.Controls.Add(Me.rdCustom)
        Me.GroupBox3.Controls.Add(Me.rdStandards)
        Me.GroupBox3.Controls.Add(Me.lblTo)
        Me.GroupBox3.Controls.Add(Me.lblFrom)
        Me.GroupBox3.Controls.Add(Me.cmbTo)
        Me.GroupBox3.Controls.Add(Me.cmbFrom)
        Me.GroupBox3.Controls.Add(Me.Label7)
        Me.GroupBox3.Controls.Add(Me.GroupBox2)
        Me.GroupBox3.Controls.Add(Me.GroupBox1)
        Me.GroupBox3.Controls.Add(Me.Label12)
        Me.GroupBox3.Location = New System.Drawing.Point(5, 129)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(698, 320)
        Me.GroupBox3.TabIndex = 12
        Me.GroupBox3.TabStop = False
        '
        'Label10
        '
        Me.Label10.ForeColor = System.Drawing.Color.Maroon
        Me.Label10.Location = New System.Drawing.Point(7, 257)
        Me.Label10.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(683, 21)
        Me.Label10.TabIndex = 23
        Me.Label10.Text = "Enter the ""From"" wind velocity in any units and the ""To"" wind velocity will be in" & _
    " the same units."
        '
        'rdCustom
        '
        Me.rdCustom.AutoSize = True
        Me.rdCustom.Location = New System.Drawing.Point(369, 22)
        Me.rdCustom.Margin = New System.Windows.Forms.Padding(4)
        Me.rdCustom.Name = "rdCustom"
        Me.rdCustom.Size = New System.Drawing.Size(195, 19)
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
        Me.rdStandards.Size = New System.Drawing.Size(244, 19)
        Me.rdStandards.TabIndex = 21
        Me.rdStandards.TabStop = True
        Me.rdStandards.Text = "Convert between Standards Wind Codes"
        Me.rdStandards.UseVisualStyleBackColor = True
        '
        'lblTo
        '
        Me.lblTo.AutoSize = True
        Me.lblTo.Location = New System.Drawing.Point(369, 55)
        Me.lblTo.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblTo.Name = "lblTo"
        Me.lblTo.Size = New System.Drawing.Size(65, 15)
        Me.lblTo.TabIndex = 20
        Me.lblTo.Text = "Convert To"
        '
        'lblFrom
        '
        Me.lblFrom.AutoSize = True
        Me.lblFrom.Location = New System.Drawing.Point(16, 55)
        Me.lblFrom.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblFrom.Name = "lblFrom"
        Me.lblFrom.Size = New System.Drawing.Size(76, 15)
        Me.lblFrom.TabIndex = 19
        Me.lblFrom.Text = "Convert from"
        '
        'cmbTo
        '
        Me.cmbTo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbTo.FormattingEnabled = True
        Me.cmbTo.Location = New System.Drawing.Point(452, 52)
        Me.cmbTo.Margin = New System.Windows.Forms.Padding(4)
        Me.cmbTo.Name = "cmbTo"
        Me.cmbTo.Size = New System.Drawing.Size(232, 23)
        Me.cmbTo.TabIndex = 18
        '
        'cmbFrom
        '
        Me.cmbFrom.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbFrom.FormattingEnabled = True
        Me.cmbFrom.Location = New System.Drawing.Point(108, 52)
        Me.cmbFrom.Margin = New System.Windows.Forms.Padding(4)
        Me.cmbFrom.Name = "cmbFrom"
        Me.cmbFrom.Size = New System.Drawing.Size(232, 23)
        Me.cmbFrom.TabIndex = 17
        '
        'Label7
        '
        Me.Label7.ForeColor = System.Drawing.Color.Maroon
        Me.Label7.Location = New System.Drawing.Point(7, 232)
        Me.Label7.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(683, 21)
        Me.Label7.TabIndex = 16
        Me.Label7.Text = "This is a stand-alone utlity that converts wind speed basis, using the criteria in" & _
    " ASCE 7-10 Fig C26.5-1"
        '
        'btnClose
        '
        Me.btnClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnClose.Location = New System.Drawing.Point(603, 456)
        Me.btnClose.Margin = New System.Windows.Forms.Padding(4)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(94, 28)
        Me.btnClose.TabIndex = 15
        Me.btnClose.Text = "Close"
        Me.btnClose.UseVisualStyleBackColor = True
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.txtNewRec)
        Me.GroupBox2.Controls.Add(Me.txtNewGust)
        Me.GroupBox2.Controls.Add(Me.txtNewSpeed)
        Me.GroupBox2.Controls.Add(Me.Label4)
        Me.GroupBox2.Controls.Add(Me.Label5)
        Me.GroupBox2.Controls.Add(Me.Label6)
        Me.GroupBox2.Location = New System.Drawing.Point(358, 91)
        Me.GroupBox2.Margin = New System.Windows.Forms.Padding(4)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Padding = New System.Windows.Forms.Padding(4)
        Me.GroupBox2.Size = New System.Drawing.Size(332, 135)
        Me.GroupBox2.TabIndex = 13
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "To Wind Criteria"
        '
        'txtNewRec
        '
        Me.txtNewRec.Location = New System.Drawing.Point(215, 94)
        Me.txtNewRec.Margin = New System.Windows.Forms.Padding(4)
        Me.txtNewRec.Name = "txtNewRec"
        Me.txtNewRec.Size = New System.Drawing.Size(92, 21)
        Me.txtNewRec.TabIndex = 5
        '
        'txtNewGust
        '
        Me.txtNewGust.Location = New System.Drawing.Point(215, 59)
        Me.txtNewGust.Margin = New System.Windows.Forms.Padding(4)
        Me.txtNewGust.Name = "txtNewGust"
        Me.txtNewGust.Size = New System.Drawing.Size(92, 21)
        Me.txtNewGust.TabIndex = 4
        '
        'txtNewSpeed
        '
        Me.txtNewSpeed.Enabled = False
        Me.txtNewSpeed.Location = New System.Drawing.Point(215, 23)
        Me.txtNewSpeed.Margin = New System.Windows.Forms.Padding(4)
        Me.txtNewSpeed.Name = "txtNewSpeed"
        Me.txtNewSpeed.Size = New System.Drawing.Size(92, 21)
        Me.txtNewSpeed.TabIndex = 3
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(21, 96)
        Me.Label4.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(152, 15)
        Me.Label4.TabIndex = 2
        Me.Label4.Text = "Recurrence Period (Years)"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(21, 62)
        Me.Label5.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(141, 15)
        Me.Label5.TabIndex = 1
        Me.Label5.Text = "Gust Duration (Seconds)"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(21, 30)
        Me.Label6.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(79, 15)
        Me.Label6.TabIndex = 0
        Me.Label6.Text = "Wind Velocity"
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
        Me.GroupBox1.Size = New System.Drawing.Size(332, 135)
        Me.GroupBox1.TabIndex = 12
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "From Wind Criteria"
        '
        'txtOrigRec
        '
        Me.txtOrigRec.Location = New System.Drawing.Point(220, 94)
        Me.txtOrigRec.Margin = New System.Windows.Forms.Padding(4)
        Me.txtOrigRec.Name = "txtOrigRec"
        Me.txtOrigRec.Size = New System.Drawing.Size(92, 21)
        Me.txtOrigRec.TabIndex = 5
        '
        'txtOrigGust
        '
        Me.txtOrigGust.Location = New System.Drawing.Point(220, 59)
        Me.txtOrigGust.Margin = New System.Windows.Forms.Padding(4)
        Me.txtOrigGust.Name = "txtOrigGust"
        Me.txtOrigGust.Size = New System.Drawing.Size(92, 21)
        Me.txtOrigGust.TabIndex = 4
        '
        'txtOrigSpeed
        '
        Me.txtOrigSpeed.Location = New System.Drawing.Point(220, 23)
        Me.txtOrigSpeed.Margin = New System.Windows.Forms.Padding(4)
        Me.txtOrigSpeed.Name = "txtOrigSpeed"
        Me.txtOrigSpeed.Size = New System.Drawing.Size(92, 21)
        Me.txtOrigSpeed.TabIndex = 3
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(21, 96)
        Me.Label3.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(152, 15)
        Me.Label3.TabIndex = 2
        Me.Label3.Text = "Recurrence Period (Years)"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(21, 62)
        Me.Label2.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(141, 15)
        Me.Label2.TabIndex = 1
        Me.Label2.Text = "Gust Duration (Seconds)"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(21, 30)
        Me.Label1.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(140, 15)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Wind Velocity (Any Units)"
        '
        'GroupBox4
        '
        Me.GroupBox4.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.GroupBox4.Controls.Add(Me.Label11)
        Me.GroupBox4.Controls.Add(Me.lblVersion)
        Me.GroupBox4.Controls.Add(Me.LLEmail)
        Me.GroupBox4.Controls.Add(Me.LLWebsite)
        Me.GroupBox4.Controls.Add(Me.Label8)
        Me.GroupBox4.Controls.Add(Me.Label9)
        Me.GroupBox4.Controls.Add(Me.Picture2)
        Me.GroupBox4.Location = New System.Drawing.Point(5, 3)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.Size = New System.Drawing.Size(698, 129)
        Me.GroupBox4.TabIndex = 13
        Me.GroupBox4.TabStop = False
        '
        'Label11
        '
        Me.Label11.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.Label11.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label11.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label11.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label11.Location = New System.Drawing.Point(536, 103)
        Me.Label11.Name = "Label11"
        Me.Label11.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label11.Size = New System.Drawing.Size(156, 16)
        Me.Label11.TabIndex = 17
        Me.Label11.Text = "Copyright 2019, Valretro Enterprises"
        '
        'lblVersion
        '
        Me.lblVersion.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.lblVersion.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblVersion.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblVersion.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblVersion.Location = New System.Drawing.Point(536, 82)
        Me.lblVersion.Name = "lblVersion"
        Me.lblVersion.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblVersion.Size = New System.Drawing.Size(156, 16)
        Me.lblVersion.TabIndex = 16
        Me.lblVersion.Text = "Version"
        '
        'LLEmail
        '
        Me.LLEmail.AutoSize = True
        Me.LLEmail.Location = New System.Drawing.Point(305, 64)
        Me.LLEmail.Name = "LLEmail"
        Me.LLEmail.Size = New System.Drawing.Size(179, 15)
        Me.LLEmail.TabIndex = 15
        Me.LLEmail.TabStop = True
        Me.LLEmail.Text = "support@mecaenterprises.com"
        '
        'LLWebsite
        '
        Me.LLWebsite.AutoSize = True
        Me.LLWebsite.Location = New System.Drawing.Point(305, 29)
        Me.LLWebsite.Name = "LLWebsite"
        Me.LLWebsite.Size = New System.Drawing.Size(156, 15)
        Me.LLWebsite.TabIndex = 14
        Me.LLWebsite.TabStop = True
        Me.LLWebsite.Text = "www.mecaenterprises.com"
        '
        'Label8
        '
        Me.Label8.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.Label8.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label8.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!)
        Me.Label8.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label8.Location = New System.Drawing.Point(241, 64)
        Me.Label8.Name = "Label8"
        Me.Label8.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label8.Size = New System.Drawing.Size(50, 16)
        Me.Label8.TabIndex = 13
        Me.Label8.Text = "Email"
        '
        'Label9
        '
        Me.Label9.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.Label9.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label9.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!)
        Me.Label9.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label9.Location = New System.Drawing.Point(241, 30)
        Me.Label9.Name = "Label9"
        Me.Label9.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label9.Size = New System.Drawing.Size(50, 16)
        Me.Label9.TabIndex = 12
        Me.Label9.Text = "Web Site:"
        '
        'Picture2
        '
        Me.Picture2.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.Picture2.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Picture2.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Picture2.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Picture2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Picture2.Image = My.Resources.Resources.Valretro1
        Me.Picture2.Location = New System.Drawing.Point(16, 11)
        Me.Picture2.Name = "Picture2"
        Me.Picture2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Picture2.Size = New System.Drawing.Size(215, 110)
        Me.Picture2.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.Picture2.TabIndex = 10
        Me.Picture2.TabStop = False
        '
        'Label12
        '
        Me.Label12.ForeColor = System.Drawing.Color.Maroon
        Me.Label12.Location = New System.Drawing.Point(7, 278)
        Me.Label12.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(683, 26)
        Me.Label12.TabIndex = 24
        Me.Label12.Text = "For Fastest-Mile Wind speed (ASCE 7-88, ANSI A58.1, UBC 97). Gust Duration = 3600/" & _
    "(Velocity in mph), Recurrence = 50 yrs"
        '
        'btnPrintForm
        '
        Me.btnPrintForm.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnPrintForm.Location = New System.Drawing.Point(501, 456)
        Me.btnPrintForm.Margin = New System.Windows.Forms.Padding(4)
        Me.btnPrintForm.Name = "btnPrintForm"
        Me.btnPrintForm.Size = New System.Drawing.Size(94, 28)
        Me.btnPrintForm.TabIndex = 15
        Me.btnPrintForm.Text = "Print Form"
        Me.btnPrintForm.UseVisualStyleBackColor = True
        '
        'frmWindConversion
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.ActiveBorder
        Me.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.ClientSize = New System.Drawing.Size(706, 489)
        Me.Controls.Add(Me.btnPrintForm)
        Me.Controls.Add(Me.GroupBox4)
        Me.Controls.Add(Me.GroupBox3)
        Me.Controls.Add(Me.btnClose)
        Me.DoubleBuffered = True
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.MaximizeBox = False
        Me.Name = "frmWindConversion"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "ValretroWind Conversion"
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GroupBox4.ResumeLayout(False)
        Me.GroupBox4.PerformLayout()
        CType(Me.Picture2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents PrintDialog1 As PrintDialog
    Friend WithEvents PrintForm1 As Microsoft.VisualBasic.PowerPacks.Printing.PrintForm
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
    Friend WithEvents GroupBox2 As GroupBox
    Friend WithEvents txtNewRec As TextBox
    Friend WithEvents txtNewGust As TextBox
    Friend WithEvents txtNewSpeed As TextBox
    Friend WithEvents Label4 As Label
    Friend WithEvents Label5 As Label
    Friend WithEvents Label6 As Label
    Friend WithEvents GroupBox1 As GroupBox
    Friend WithEvents txtOrigRec As TextBox
    Friend WithEvents txtOrigGust As TextBox
    Friend WithEvents txtOrigSpeed As TextBox
    Friend WithEvents Label3 As Label
    Friend WithEvents Label2 As Label
    Friend WithEvents Label1 As Label
    Friend WithEvents GroupBox4 As GroupBox
    Public WithEvents Picture2 As PictureBox
    Friend WithEvents LLEmail As LinkLabel
    Friend WithEvents LLWebsite As LinkLabel
    Public WithEvents Label8 As Label
    Public WithEvents Label9 As Label
    Public WithEvents Label11 As Label
    Public WithEvents lblVersion As Label
    Friend WithEvents btnPrintForm As Button
    Friend WithEvents Label12 As Label
End Class
