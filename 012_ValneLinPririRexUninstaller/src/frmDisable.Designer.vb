<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmDisable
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmDisable))
        Me.tmrCountdown = New System.Windows.Forms.Timer(Me.components)
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.RichTextBox2 = New System.Windows.Forms.RichTextBox()
        Me.SecondBtns = New System.Windows.Forms.Panel()
        Me.btnUnsure = New System.Windows.Forms.Button()
        Me.btnUnderstand = New System.Windows.Forms.Button()
        Me.btnSafety = New System.Windows.Forms.Button()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.RichTextBox3 = New System.Windows.Forms.RichTextBox()
        Me.ThirdBtns = New System.Windows.Forms.Panel()
        Me.btnDisable = New System.Windows.Forms.Button()
        Me.BtnLastCancel = New System.Windows.Forms.Button()
        Me.txtDisCode = New System.Windows.Forms.TextBox()
        Me.Panel4 = New System.Windows.Forms.Panel()
        Me.ForthBtns = New System.Windows.Forms.Panel()
        Me.btnClose = New System.Windows.Forms.Button()
        Me.btnCancelJobs = New System.Windows.Forms.Button()
        Me.RichTextBox4 = New System.Windows.Forms.RichTextBox()
        Me.lblCountdown = New System.Windows.Forms.Label()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.RichTextBox1 = New System.Windows.Forms.RichTextBox()
        Me.firstBtns = New System.Windows.Forms.Panel()
        Me.BtnProceed = New System.Windows.Forms.Button()
        Me.btnCancel1 = New System.Windows.Forms.Button()
        Me.picLogo = New System.Windows.Forms.PictureBox()
        Me.Panel2.SuspendLayout()
        Me.SecondBtns.SuspendLayout()
        Me.Panel3.SuspendLayout()
        Me.ThirdBtns.SuspendLayout()
        Me.Panel4.SuspendLayout()
        Me.ForthBtns.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.firstBtns.SuspendLayout()
        CType(Me.picLogo, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'tmrCountdown
        '
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.RichTextBox2)
        Me.Panel2.Controls.Add(Me.SecondBtns)
        Me.Panel2.Location = New System.Drawing.Point(725, 154)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(719, 350)
        Me.Panel2.TabIndex = 22
        '
        'RichTextBox2
        '
        Me.RichTextBox2.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.RichTextBox2.Location = New System.Drawing.Point(78, 60)
        Me.RichTextBox2.Name = "RichTextBox2"
        Me.RichTextBox2.Size = New System.Drawing.Size(544, 148)
        Me.RichTextBox2.TabIndex = 30
        Me.RichTextBox2.Text = ""
        '
        'SecondBtns
        '
        Me.SecondBtns.Controls.Add(Me.btnUnsure)
        Me.SecondBtns.Controls.Add(Me.btnUnderstand)
        Me.SecondBtns.Controls.Add(Me.btnSafety)
        Me.SecondBtns.Location = New System.Drawing.Point(78, 239)
        Me.SecondBtns.Name = "SecondBtns"
        Me.SecondBtns.Size = New System.Drawing.Size(544, 83)
        Me.SecondBtns.TabIndex = 29
        '
        'btnUnsure
        '
        Me.btnUnsure.BackColor = System.Drawing.Color.Silver
        Me.btnUnsure.FlatAppearance.MouseOverBackColor = System.Drawing.Color.White
        Me.btnUnsure.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnUnsure.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnUnsure.Location = New System.Drawing.Point(86, 50)
        Me.btnUnsure.Name = "btnUnsure"
        Me.btnUnsure.Size = New System.Drawing.Size(362, 33)
        Me.btnUnsure.TabIndex = 27
        Me.btnUnsure.Text = "I am not sure, verify with my ValneLin technician"
        Me.btnUnsure.UseVisualStyleBackColor = False
        '
        'btnUnderstand
        '
        Me.btnUnderstand.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.btnUnderstand.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.btnUnderstand.FlatAppearance.BorderColor = System.Drawing.Color.Black
        Me.btnUnderstand.FlatAppearance.MouseOverBackColor = System.Drawing.Color.White
        Me.btnUnderstand.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnUnderstand.Font = New System.Drawing.Font("Segoe UI", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnUnderstand.ForeColor = System.Drawing.Color.Black
        Me.btnUnderstand.Location = New System.Drawing.Point(315, 0)
        Me.btnUnderstand.Name = "btnUnderstand"
        Me.btnUnderstand.Size = New System.Drawing.Size(225, 45)
        Me.btnUnderstand.TabIndex = 26
        Me.btnUnderstand.Text = "Yes, I understand the risks"
        Me.btnUnderstand.UseVisualStyleBackColor = False
        '
        'btnSafety
        '
        Me.btnSafety.BackColor = System.Drawing.Color.Black
        Me.btnSafety.FlatAppearance.BorderColor = System.Drawing.Color.White
        Me.btnSafety.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(20, Byte), Integer), CType(CType(20, Byte), Integer), CType(CType(20, Byte), Integer))
        Me.btnSafety.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnSafety.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnSafety.ForeColor = System.Drawing.Color.White
        Me.btnSafety.Location = New System.Drawing.Point(6, 0)
        Me.btnSafety.Name = "btnSafety"
        Me.btnSafety.Size = New System.Drawing.Size(225, 45)
        Me.btnSafety.TabIndex = 25
        Me.btnSafety.Text = "No, take me back to safety"
        Me.btnSafety.UseVisualStyleBackColor = False
        '
        'Panel3
        '
        Me.Panel3.Controls.Add(Me.RichTextBox3)
        Me.Panel3.Controls.Add(Me.ThirdBtns)
        Me.Panel3.Controls.Add(Me.txtDisCode)
        Me.Panel3.Location = New System.Drawing.Point(1482, 154)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(716, 350)
        Me.Panel3.TabIndex = 25
        '
        'RichTextBox3
        '
        Me.RichTextBox3.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.RichTextBox3.Location = New System.Drawing.Point(75, 60)
        Me.RichTextBox3.Name = "RichTextBox3"
        Me.RichTextBox3.Size = New System.Drawing.Size(544, 107)
        Me.RichTextBox3.TabIndex = 31
        Me.RichTextBox3.Text = ""
        '
        'ThirdBtns
        '
        Me.ThirdBtns.Controls.Add(Me.btnDisable)
        Me.ThirdBtns.Controls.Add(Me.BtnLastCancel)
        Me.ThirdBtns.Location = New System.Drawing.Point(109, 239)
        Me.ThirdBtns.Name = "ThirdBtns"
        Me.ThirdBtns.Size = New System.Drawing.Size(432, 67)
        Me.ThirdBtns.TabIndex = 28
        '
        'btnDisable
        '
        Me.btnDisable.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.btnDisable.FlatAppearance.MouseOverBackColor = System.Drawing.Color.White
        Me.btnDisable.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnDisable.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnDisable.ForeColor = System.Drawing.Color.Black
        Me.btnDisable.Location = New System.Drawing.Point(255, 11)
        Me.btnDisable.Name = "btnDisable"
        Me.btnDisable.Size = New System.Drawing.Size(169, 46)
        Me.btnDisable.TabIndex = 26
        Me.btnDisable.Text = "Disable Protection"
        Me.btnDisable.UseVisualStyleBackColor = False
        '
        'BtnLastCancel
        '
        Me.BtnLastCancel.BackColor = System.Drawing.Color.Black
        Me.BtnLastCancel.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(20, Byte), Integer), CType(CType(20, Byte), Integer), CType(CType(20, Byte), Integer))
        Me.BtnLastCancel.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.BtnLastCancel.Font = New System.Drawing.Font("Segoe UI", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtnLastCancel.ForeColor = System.Drawing.Color.White
        Me.BtnLastCancel.Location = New System.Drawing.Point(2, 11)
        Me.BtnLastCancel.Name = "BtnLastCancel"
        Me.BtnLastCancel.Size = New System.Drawing.Size(169, 46)
        Me.BtnLastCancel.TabIndex = 25
        Me.BtnLastCancel.Text = "Cancel"
        Me.BtnLastCancel.UseVisualStyleBackColor = False
        '
        'txtDisCode
        '
        Me.txtDisCode.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtDisCode.Location = New System.Drawing.Point(75, 178)
        Me.txtDisCode.MaxLength = 8
        Me.txtDisCode.Name = "txtDisCode"
        Me.txtDisCode.Size = New System.Drawing.Size(540, 29)
        Me.txtDisCode.TabIndex = 25
        Me.txtDisCode.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Panel4
        '
        Me.Panel4.Controls.Add(Me.ForthBtns)
        Me.Panel4.Controls.Add(Me.RichTextBox4)
        Me.Panel4.Controls.Add(Me.lblCountdown)
        Me.Panel4.Location = New System.Drawing.Point(2222, 154)
        Me.Panel4.Name = "Panel4"
        Me.Panel4.Size = New System.Drawing.Size(716, 350)
        Me.Panel4.TabIndex = 26
        '
        'ForthBtns
        '
        Me.ForthBtns.Controls.Add(Me.btnClose)
        Me.ForthBtns.Controls.Add(Me.btnCancelJobs)
        Me.ForthBtns.Location = New System.Drawing.Point(132, 239)
        Me.ForthBtns.Name = "ForthBtns"
        Me.ForthBtns.Size = New System.Drawing.Size(432, 67)
        Me.ForthBtns.TabIndex = 33
        '
        'btnClose
        '
        Me.btnClose.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.btnClose.FlatAppearance.MouseOverBackColor = System.Drawing.Color.White
        Me.btnClose.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnClose.Font = New System.Drawing.Font("Segoe UI", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnClose.ForeColor = System.Drawing.Color.Black
        Me.btnClose.Location = New System.Drawing.Point(255, 11)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(169, 46)
        Me.btnClose.TabIndex = 26
        Me.btnClose.Text = "Close Window"
        Me.btnClose.UseVisualStyleBackColor = False
        '
        'btnCancelJobs
        '
        Me.btnCancelJobs.BackColor = System.Drawing.Color.Black
        Me.btnCancelJobs.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(20, Byte), Integer), CType(CType(20, Byte), Integer), CType(CType(20, Byte), Integer))
        Me.btnCancelJobs.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnCancelJobs.Font = New System.Drawing.Font("Segoe UI", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnCancelJobs.ForeColor = System.Drawing.Color.White
        Me.btnCancelJobs.Location = New System.Drawing.Point(2, 11)
        Me.btnCancelJobs.Name = "btnCancelJobs"
        Me.btnCancelJobs.Size = New System.Drawing.Size(169, 46)
        Me.btnCancelJobs.TabIndex = 25
        Me.btnCancelJobs.Text = "Cancel"
        Me.btnCancelJobs.UseVisualStyleBackColor = False
        '
        'RichTextBox4
        '
        Me.RichTextBox4.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.RichTextBox4.Location = New System.Drawing.Point(44, 60)
        Me.RichTextBox4.Name = "RichTextBox4"
        Me.RichTextBox4.Size = New System.Drawing.Size(544, 107)
        Me.RichTextBox4.TabIndex = 32
        Me.RichTextBox4.Text = ""
        '
        'lblCountdown
        '
        Me.lblCountdown.Font = New System.Drawing.Font("Segoe UI", 26.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCountdown.ForeColor = System.Drawing.Color.Black
        Me.lblCountdown.Location = New System.Drawing.Point(48, 190)
        Me.lblCountdown.Name = "lblCountdown"
        Me.lblCountdown.Size = New System.Drawing.Size(540, 45)
        Me.lblCountdown.TabIndex = 24
        Me.lblCountdown.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.RichTextBox1)
        Me.Panel1.Controls.Add(Me.firstBtns)
        Me.Panel1.Location = New System.Drawing.Point(0, 154)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(719, 350)
        Me.Panel1.TabIndex = 27
        '
        'RichTextBox1
        '
        Me.RichTextBox1.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.RichTextBox1.Location = New System.Drawing.Point(74, 60)
        Me.RichTextBox1.Name = "RichTextBox1"
        Me.RichTextBox1.ScrollBars = System.Windows.Forms.RichTextBoxScrollBars.None
        Me.RichTextBox1.Size = New System.Drawing.Size(544, 148)
        Me.RichTextBox1.TabIndex = 23
        Me.RichTextBox1.Text = ""
        '
        'firstBtns
        '
        Me.firstBtns.Controls.Add(Me.BtnProceed)
        Me.firstBtns.Controls.Add(Me.btnCancel1)
        Me.firstBtns.Location = New System.Drawing.Point(157, 239)
        Me.firstBtns.Name = "firstBtns"
        Me.firstBtns.Size = New System.Drawing.Size(379, 60)
        Me.firstBtns.TabIndex = 22
        '
        'BtnProceed
        '
        Me.BtnProceed.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.BtnProceed.FlatAppearance.MouseOverBackColor = System.Drawing.Color.White
        Me.BtnProceed.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.BtnProceed.Font = New System.Drawing.Font("Segoe UI", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtnProceed.Location = New System.Drawing.Point(3, 7)
        Me.BtnProceed.Name = "BtnProceed"
        Me.BtnProceed.Size = New System.Drawing.Size(145, 46)
        Me.BtnProceed.TabIndex = 22
        Me.BtnProceed.Text = "PROCEED"
        Me.BtnProceed.UseVisualStyleBackColor = False
        '
        'btnCancel1
        '
        Me.btnCancel1.BackColor = System.Drawing.Color.Black
        Me.btnCancel1.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.btnCancel1.FlatAppearance.BorderColor = System.Drawing.Color.White
        Me.btnCancel1.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(20, Byte), Integer), CType(CType(20, Byte), Integer), CType(CType(20, Byte), Integer))
        Me.btnCancel1.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnCancel1.Font = New System.Drawing.Font("Segoe UI", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnCancel1.ForeColor = System.Drawing.Color.White
        Me.btnCancel1.Location = New System.Drawing.Point(232, 7)
        Me.btnCancel1.Name = "btnCancel1"
        Me.btnCancel1.Size = New System.Drawing.Size(145, 46)
        Me.btnCancel1.TabIndex = 21
        Me.btnCancel1.Text = "CANCEL"
        Me.btnCancel1.UseVisualStyleBackColor = False
        '
        'picLogo
        '
        Me.picLogo.BackgroundImage = Global.ValneLin.PririRex.Uninstaller.My.Resources.Resources.Pririrex_2023_corrected
        Me.picLogo.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.picLogo.Location = New System.Drawing.Point(0, 0)
        Me.picLogo.Name = "picLogo"
        Me.picLogo.Size = New System.Drawing.Size(719, 452)
        Me.picLogo.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.picLogo.TabIndex = 23
        Me.picLogo.TabStop = False
        '
        'frmDisable
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(713, 489)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.Panel4)
        Me.Controls.Add(Me.Panel3)
        Me.Controls.Add(Me.Panel2)
        Me.Controls.Add(Me.picLogo)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmDisable"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Form3"
        Me.Panel2.ResumeLayout(False)
        Me.SecondBtns.ResumeLayout(False)
        Me.Panel3.ResumeLayout(False)
        Me.Panel3.PerformLayout()
        Me.ThirdBtns.ResumeLayout(False)
        Me.Panel4.ResumeLayout(False)
        Me.ForthBtns.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.firstBtns.ResumeLayout(False)
        CType(Me.picLogo, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents tmrCountdown As Timer
    Friend WithEvents picLogo As PictureBox
    Friend WithEvents Panel2 As Panel
    Friend WithEvents Panel3 As Panel
    Friend WithEvents txtDisCode As TextBox
    Friend WithEvents Panel4 As Panel
    Friend WithEvents lblCountdown As Label
    Friend WithEvents Panel1 As Panel
    Friend WithEvents firstBtns As Panel
    Friend WithEvents BtnProceed As Button
    Friend WithEvents btnCancel1 As Button
    Friend WithEvents SecondBtns As Panel
    Friend WithEvents btnUnsure As Button
    Friend WithEvents btnUnderstand As Button
    Friend WithEvents btnSafety As Button
    Friend WithEvents ThirdBtns As Panel
    Friend WithEvents btnDisable As Button
    Friend WithEvents BtnLastCancel As Button
    Friend WithEvents RichTextBox2 As RichTextBox
    Friend WithEvents RichTextBox3 As RichTextBox
    Friend WithEvents RichTextBox4 As RichTextBox
    Friend WithEvents RichTextBox1 As RichTextBox
    Friend WithEvents ForthBtns As Panel
    Friend WithEvents btnClose As Button
    Friend WithEvents btnCancelJobs As Button
End Class
