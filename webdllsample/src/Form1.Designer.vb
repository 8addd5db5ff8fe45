<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form1
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.ComboBox1 = New System.Windows.Forms.ComboBox
        Me.Button1 = New System.Windows.Forms.Button
        Me.RichTextBox1 = New System.Windows.Forms.RichTextBox
        Me.Button2 = New System.Windows.Forms.Button
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.Button9 = New System.Windows.Forms.Button
        Me.Button8 = New System.Windows.Forms.Button
        Me.Button6 = New System.Windows.Forms.Button
        Me.eTextX = New System.Windows.Forms.NumericUpDown
        Me.eTextY = New System.Windows.Forms.NumericUpDown
        Me.eTextWidth = New System.Windows.Forms.NumericUpDown
        Me.eTextHeight = New System.Windows.Forms.NumericUpDown
        Me.Button3 = New System.Windows.Forms.Button
        Me.TextBox1 = New System.Windows.Forms.TextBox
        Me.Underlined1 = New System.Windows.Forms.CheckBox
        Me.Strikeout1 = New System.Windows.Forms.CheckBox
        Me.Italic1 = New System.Windows.Forms.CheckBox
        Me.Rotation1 = New System.Windows.Forms.ComboBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.txtPictureID = New System.Windows.Forms.TextBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.Button10 = New System.Windows.Forms.Button
        Me.Label8 = New System.Windows.Forms.Label
        Me.Button7 = New System.Windows.Forms.Button
        Me.Button4 = New System.Windows.Forms.Button
        Me.Button5 = New System.Windows.Forms.Button
        Me.GroupBox2 = New System.Windows.Forms.GroupBox
        Me.cbSpeed = New System.Windows.Forms.ComboBox
        Me.Label7 = New System.Windows.Forms.Label
        Me.Label6 = New System.Windows.Forms.Label
        Me.Label5 = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.txtLabelLength = New System.Windows.Forms.TextBox
        Me.cbDarkness = New System.Windows.Forms.ComboBox
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog
        Me.Panel1.SuspendLayout()
        CType(Me.eTextX, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.eTextY, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.eTextWidth, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.eTextHeight, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.SuspendLayout()
        '
        'ComboBox1
        '
        Me.ComboBox1.FormattingEnabled = True
        Me.ComboBox1.Location = New System.Drawing.Point(6, 32)
        Me.ComboBox1.Name = "ComboBox1"
        Me.ComboBox1.Size = New System.Drawing.Size(298, 24)
        Me.ComboBox1.TabIndex = 0
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(18, 65)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(166, 35)
        Me.Button1.TabIndex = 1
        Me.Button1.Text = "putimage demo"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'RichTextBox1
        '
        Me.RichTextBox1.Location = New System.Drawing.Point(6, 79)
        Me.RichTextBox1.Name = "RichTextBox1"
        Me.RichTextBox1.Size = New System.Drawing.Size(298, 397)
        Me.RichTextBox1.TabIndex = 2
        Me.RichTextBox1.Text = ""
        '
        'Button2
        '
        Me.Button2.Location = New System.Drawing.Point(385, 12)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(75, 23)
        Me.Button2.TabIndex = 3
        Me.Button2.Text = "Button2"
        Me.Button2.UseVisualStyleBackColor = True
        Me.Button2.Visible = False
        '
        'Panel1
        '
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel1.Controls.Add(Me.Button9)
        Me.Panel1.Controls.Add(Me.Button8)
        Me.Panel1.Controls.Add(Me.Button6)
        Me.Panel1.Controls.Add(Me.eTextX)
        Me.Panel1.Controls.Add(Me.eTextY)
        Me.Panel1.Controls.Add(Me.eTextWidth)
        Me.Panel1.Controls.Add(Me.Button2)
        Me.Panel1.Controls.Add(Me.eTextHeight)
        Me.Panel1.Controls.Add(Me.Button3)
        Me.Panel1.Controls.Add(Me.TextBox1)
        Me.Panel1.Controls.Add(Me.Underlined1)
        Me.Panel1.Controls.Add(Me.Strikeout1)
        Me.Panel1.Controls.Add(Me.Italic1)
        Me.Panel1.Controls.Add(Me.Rotation1)
        Me.Panel1.Controls.Add(Me.Label1)
        Me.Panel1.Location = New System.Drawing.Point(310, 238)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(545, 287)
        Me.Panel1.TabIndex = 10
        '
        'Button9
        '
        Me.Button9.Location = New System.Drawing.Point(18, 243)
        Me.Button9.Name = "Button9"
        Me.Button9.Size = New System.Drawing.Size(327, 34)
        Me.Button9.TabIndex = 23
        Me.Button9.Text = " ecTextDownload demo"
        Me.Button9.UseVisualStyleBackColor = True
        '
        'Button8
        '
        Me.Button8.Location = New System.Drawing.Point(17, 204)
        Me.Button8.Name = "Button8"
        Me.Button8.Size = New System.Drawing.Size(327, 33)
        Me.Button8.TabIndex = 22
        Me.Button8.Text = "ecTextOut demo"
        Me.Button8.UseVisualStyleBackColor = True
        '
        'Button6
        '
        Me.Button6.Location = New System.Drawing.Point(17, 164)
        Me.Button6.Name = "Button6"
        Me.Button6.Size = New System.Drawing.Size(327, 34)
        Me.Button6.TabIndex = 21
        Me.Button6.Text = "ecTextOutR demo"
        Me.Button6.UseVisualStyleBackColor = True
        '
        'eTextX
        '
        Me.eTextX.Location = New System.Drawing.Point(17, 93)
        Me.eTextX.Maximum = New Decimal(New Integer() {500, 0, 0, 0})
        Me.eTextX.Name = "eTextX"
        Me.eTextX.Size = New System.Drawing.Size(63, 22)
        Me.eTextX.TabIndex = 20
        Me.ToolTip1.SetToolTip(Me.eTextX, "X")
        Me.eTextX.Value = New Decimal(New Integer() {100, 0, 0, 0})
        '
        'eTextY
        '
        Me.eTextY.Location = New System.Drawing.Point(86, 93)
        Me.eTextY.Maximum = New Decimal(New Integer() {500, 0, 0, 0})
        Me.eTextY.Name = "eTextY"
        Me.eTextY.Size = New System.Drawing.Size(63, 22)
        Me.eTextY.TabIndex = 19
        Me.ToolTip1.SetToolTip(Me.eTextY, "Y")
        Me.eTextY.Value = New Decimal(New Integer() {100, 0, 0, 0})
        '
        'eTextWidth
        '
        Me.eTextWidth.Location = New System.Drawing.Point(198, 93)
        Me.eTextWidth.Maximum = New Decimal(New Integer() {200, 0, 0, 0})
        Me.eTextWidth.Minimum = New Decimal(New Integer() {24, 0, 0, 0})
        Me.eTextWidth.Name = "eTextWidth"
        Me.eTextWidth.Size = New System.Drawing.Size(63, 22)
        Me.eTextWidth.TabIndex = 18
        Me.ToolTip1.SetToolTip(Me.eTextWidth, "Width")
        Me.eTextWidth.Value = New Decimal(New Integer() {36, 0, 0, 0})
        '
        'eTextHeight
        '
        Me.eTextHeight.Location = New System.Drawing.Point(281, 93)
        Me.eTextHeight.Maximum = New Decimal(New Integer() {200, 0, 0, 0})
        Me.eTextHeight.Minimum = New Decimal(New Integer() {24, 0, 0, 0})
        Me.eTextHeight.Name = "eTextHeight"
        Me.eTextHeight.Size = New System.Drawing.Size(63, 22)
        Me.eTextHeight.TabIndex = 17
        Me.ToolTip1.SetToolTip(Me.eTextHeight, "Height")
        Me.eTextHeight.Value = New Decimal(New Integer() {36, 0, 0, 0})
        '
        'Button3
        '
        Me.Button3.Location = New System.Drawing.Point(17, 121)
        Me.Button3.Name = "Button3"
        Me.Button3.Size = New System.Drawing.Size(327, 37)
        Me.Button3.TabIndex = 16
        Me.Button3.Text = "ecTextOutFine demo"
        Me.Button3.UseVisualStyleBackColor = True
        '
        'TextBox1
        '
        Me.TextBox1.Location = New System.Drawing.Point(17, 62)
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.Size = New System.Drawing.Size(328, 22)
        Me.TextBox1.TabIndex = 15
        Me.TextBox1.Text = "範例標籤文字"
        '
        'Underlined1
        '
        Me.Underlined1.AutoSize = True
        Me.Underlined1.Location = New System.Drawing.Point(118, 11)
        Me.Underlined1.Name = "Underlined1"
        Me.Underlined1.Size = New System.Drawing.Size(96, 21)
        Me.Underlined1.TabIndex = 14
        Me.Underlined1.Text = "Underlined"
        Me.Underlined1.UseVisualStyleBackColor = True
        '
        'Strikeout1
        '
        Me.Strikeout1.AutoSize = True
        Me.Strikeout1.Location = New System.Drawing.Point(281, 12)
        Me.Strikeout1.Name = "Strikeout1"
        Me.Strikeout1.Size = New System.Drawing.Size(83, 21)
        Me.Strikeout1.TabIndex = 13
        Me.Strikeout1.Text = "Strikeout"
        Me.Strikeout1.UseVisualStyleBackColor = True
        '
        'Italic1
        '
        Me.Italic1.AutoSize = True
        Me.Italic1.Location = New System.Drawing.Point(220, 12)
        Me.Italic1.Name = "Italic1"
        Me.Italic1.Size = New System.Drawing.Size(55, 21)
        Me.Italic1.TabIndex = 12
        Me.Italic1.Text = "Italic"
        Me.Italic1.UseVisualStyleBackColor = True
        '
        'Rotation1
        '
        Me.Rotation1.FormattingEnabled = True
        Me.Rotation1.Items.AddRange(New Object() {"0", "90", "180", "270"})
        Me.Rotation1.Location = New System.Drawing.Point(18, 32)
        Me.Rotation1.Name = "Rotation1"
        Me.Rotation1.Size = New System.Drawing.Size(88, 24)
        Me.Rotation1.TabIndex = 11
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(14, 12)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(92, 17)
        Me.Label1.TabIndex = 10
        Me.Label1.Text = "Text Rotation"
        '
        'txtPictureID
        '
        Me.txtPictureID.Location = New System.Drawing.Point(187, 87)
        Me.txtPictureID.Name = "txtPictureID"
        Me.txtPictureID.Size = New System.Drawing.Size(143, 22)
        Me.txtPictureID.TabIndex = 14
        Me.ToolTip1.SetToolTip(Me.txtPictureID, "Picture ID_Name")
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(3, 12)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(91, 17)
        Me.Label2.TabIndex = 12
        Me.Label2.Text = "Printer Name"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(3, 59)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(78, 17)
        Me.Label3.TabIndex = 13
        Me.Label3.Text = "Commands"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.Button10)
        Me.GroupBox1.Controls.Add(Me.Label8)
        Me.GroupBox1.Controls.Add(Me.txtPictureID)
        Me.GroupBox1.Controls.Add(Me.Button7)
        Me.GroupBox1.Controls.Add(Me.Button4)
        Me.GroupBox1.Controls.Add(Me.Button1)
        Me.GroupBox1.Location = New System.Drawing.Point(519, 41)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(336, 191)
        Me.GroupBox1.TabIndex = 14
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Single Function"
        '
        'Button10
        '
        Me.Button10.Location = New System.Drawing.Point(18, 144)
        Me.Button10.Name = "Button10"
        Me.Button10.Size = New System.Drawing.Size(166, 35)
        Me.Button10.TabIndex = 16
        Me.Button10.Text = "downloadimage demo"
        Me.Button10.UseVisualStyleBackColor = True
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(190, 58)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(114, 17)
        Me.Label8.TabIndex = 15
        Me.Label8.Text = "Picture ID_Name"
        '
        'Button7
        '
        Me.Button7.Location = New System.Drawing.Point(18, 107)
        Me.Button7.Name = "Button7"
        Me.Button7.Size = New System.Drawing.Size(166, 31)
        Me.Button7.TabIndex = 13
        Me.Button7.Text = "extloadimage demo"
        Me.Button7.UseVisualStyleBackColor = True
        '
        'Button4
        '
        Me.Button4.Location = New System.Drawing.Point(18, 21)
        Me.Button4.Name = "Button4"
        Me.Button4.Size = New System.Drawing.Size(166, 31)
        Me.Button4.TabIndex = 12
        Me.Button4.Text = "GetPrinterJob"
        Me.Button4.UseVisualStyleBackColor = True
        '
        'Button5
        '
        Me.Button5.Location = New System.Drawing.Point(6, 482)
        Me.Button5.Name = "Button5"
        Me.Button5.Size = New System.Drawing.Size(298, 43)
        Me.Button5.TabIndex = 15
        Me.Button5.Text = "SendCommand"
        Me.Button5.UseVisualStyleBackColor = True
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.cbSpeed)
        Me.GroupBox2.Controls.Add(Me.Label7)
        Me.GroupBox2.Controls.Add(Me.Label6)
        Me.GroupBox2.Controls.Add(Me.Label5)
        Me.GroupBox2.Controls.Add(Me.Label4)
        Me.GroupBox2.Controls.Add(Me.txtLabelLength)
        Me.GroupBox2.Controls.Add(Me.cbDarkness)
        Me.GroupBox2.Location = New System.Drawing.Point(310, 32)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(203, 200)
        Me.GroupBox2.TabIndex = 16
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Printer setting"
        '
        'cbSpeed
        '
        Me.cbSpeed.FormattingEnabled = True
        Me.cbSpeed.Location = New System.Drawing.Point(80, 85)
        Me.cbSpeed.Name = "cbSpeed"
        Me.cbSpeed.Size = New System.Drawing.Size(79, 24)
        Me.cbSpeed.TabIndex = 6
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(6, 85)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(49, 17)
        Me.Label7.TabIndex = 5
        Me.Label7.Text = "Speed"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(6, 52)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(68, 17)
        Me.Label6.TabIndex = 4
        Me.Label6.Text = "Darkness"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(165, 21)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(30, 17)
        Me.Label5.TabIndex = 3
        Me.Label5.Text = "mm"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(6, 21)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(52, 17)
        Me.Label4.TabIndex = 2
        Me.Label4.Text = "Length"
        '
        'txtLabelLength
        '
        Me.txtLabelLength.Location = New System.Drawing.Point(80, 21)
        Me.txtLabelLength.Name = "txtLabelLength"
        Me.txtLabelLength.Size = New System.Drawing.Size(79, 22)
        Me.txtLabelLength.TabIndex = 1
        Me.txtLabelLength.Text = "50"
        '
        'cbDarkness
        '
        Me.cbDarkness.FormattingEnabled = True
        Me.cbDarkness.Location = New System.Drawing.Point(80, 49)
        Me.cbDarkness.Name = "cbDarkness"
        Me.cbDarkness.Size = New System.Drawing.Size(79, 24)
        Me.cbDarkness.TabIndex = 0
        '
        'OpenFileDialog1
        '
        Me.OpenFileDialog1.FileName = "OpenFileDialog1"
        Me.OpenFileDialog1.Filter = "BMP|*.bmp"
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(880, 549)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.Button5)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.RichTextBox1)
        Me.Controls.Add(Me.ComboBox1)
        Me.Name = "Form1"
        Me.Text = "Demo program : EZWeb.DLL with .Net  (need .Net Framework 3.0)"
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        CType(Me.eTextX, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.eTextY, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.eTextWidth, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.eTextHeight, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ComboBox1 As System.Windows.Forms.ComboBox
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents RichTextBox1 As System.Windows.Forms.RichTextBox
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Button3 As System.Windows.Forms.Button
    Friend WithEvents TextBox1 As System.Windows.Forms.TextBox
    Friend WithEvents Underlined1 As System.Windows.Forms.CheckBox
    Friend WithEvents Strikeout1 As System.Windows.Forms.CheckBox
    Friend WithEvents Italic1 As System.Windows.Forms.CheckBox
    Friend WithEvents Rotation1 As System.Windows.Forms.ComboBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents eTextWidth As System.Windows.Forms.NumericUpDown
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents eTextHeight As System.Windows.Forms.NumericUpDown
    Friend WithEvents eTextX As System.Windows.Forms.NumericUpDown
    Friend WithEvents eTextY As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents Button4 As System.Windows.Forms.Button
    Friend WithEvents Button5 As System.Windows.Forms.Button
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents txtLabelLength As System.Windows.Forms.TextBox
    Friend WithEvents cbDarkness As System.Windows.Forms.ComboBox
    Friend WithEvents cbSpeed As System.Windows.Forms.ComboBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Button6 As System.Windows.Forms.Button
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog

    Friend WithEvents Button7 As System.Windows.Forms.Button
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents txtPictureID As System.Windows.Forms.TextBox
    Friend WithEvents Button8 As System.Windows.Forms.Button
    Friend WithEvents Button9 As System.Windows.Forms.Button
    Friend WithEvents Button10 As System.Windows.Forms.Button

End Class
