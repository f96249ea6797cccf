<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frm_Registration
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frm_Registration))
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.btnUnregister = New System.Windows.Forms.Button()
        Me.btnRegister = New System.Windows.Forms.Button()
        Me.TableLayoutPanel2 = New System.Windows.Forms.TableLayoutPanel()
        Me.PictureBox2 = New System.Windows.Forms.PictureBox()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.FlowLayoutPanel1 = New System.Windows.Forms.FlowLayoutPanel()
        Me.FlowLayoutPanel3 = New System.Windows.Forms.FlowLayoutPanel()
        Me.lblStatusColour = New System.Windows.Forms.Label()
        Me.FlowLayoutPanel4 = New System.Windows.Forms.FlowLayoutPanel()
        Me.lblStatus01 = New System.Windows.Forms.Label()
        Me.lblStatus02 = New System.Windows.Forms.Label()
        Me.FlowLayoutPanel2 = New System.Windows.Forms.FlowLayoutPanel()
        Me.tbxReplyCode = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.lblApplication = New System.Windows.Forms.Label()
        Me.FlowLayoutPanel5 = New System.Windows.Forms.FlowLayoutPanel()
        Me.lblTel = New System.Windows.Forms.Label()
        Me.FlowLayoutPanel12 = New System.Windows.Forms.FlowLayoutPanel()
        Me.FlowLayoutPanel9 = New System.Windows.Forms.FlowLayoutPanel()
        Me.lblEMail = New System.Windows.Forms.Label()
        Me.btnEmail = New System.Windows.Forms.Button()
        Me.FlowLayoutPanel6 = New System.Windows.Forms.FlowLayoutPanel()
        Me.lblWWW = New System.Windows.Forms.Label()
        Me.btnWWW = New System.Windows.Forms.Button()
        Me.tbxLicence = New System.Windows.Forms.TextBox()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.TableLayoutPanel2.SuspendLayout()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.FlowLayoutPanel1.SuspendLayout()
        Me.FlowLayoutPanel4.SuspendLayout()
        Me.FlowLayoutPanel2.SuspendLayout()
        Me.FlowLayoutPanel5.SuspendLayout()
        Me.FlowLayoutPanel12.SuspendLayout()
        Me.FlowLayoutPanel9.SuspendLayout()
        Me.FlowLayoutPanel6.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label2
        '
        resources.ApplyResources(Me.Label2, "Label2")
        Me.Label2.Name = "Label2"
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.Name = "Label1"
        '
        'Label4
        '
        resources.ApplyResources(Me.Label4, "Label4")
        Me.Label4.Name = "Label4"
        '
        'Label5
        '
        resources.ApplyResources(Me.Label5, "Label5")
        Me.Label5.Name = "Label5"
        '
        'btnUnregister
        '
        resources.ApplyResources(Me.btnUnregister, "btnUnregister")
        Me.btnUnregister.Name = "btnUnregister"
        Me.btnUnregister.UseVisualStyleBackColor = True
        '
        'btnRegister
        '
        resources.ApplyResources(Me.btnRegister, "btnRegister")
        Me.btnRegister.Name = "btnRegister"
        Me.btnRegister.UseVisualStyleBackColor = True
        '
        'TableLayoutPanel2
        '
        resources.ApplyResources(Me.TableLayoutPanel2, "TableLayoutPanel2")
        Me.TableLayoutPanel2.Controls.Add(Me.Label4, 1, 4)
        Me.TableLayoutPanel2.Controls.Add(Me.PictureBox2, 0, 4)
        Me.TableLayoutPanel2.Controls.Add(Me.Label1, 1, 0)
        Me.TableLayoutPanel2.Controls.Add(Me.Label2, 1, 1)
        Me.TableLayoutPanel2.Controls.Add(Me.PictureBox1, 0, 0)
        Me.TableLayoutPanel2.Controls.Add(Me.FlowLayoutPanel1, 2, 1)
        Me.TableLayoutPanel2.Controls.Add(Me.Label5, 1, 2)
        Me.TableLayoutPanel2.Controls.Add(Me.FlowLayoutPanel2, 2, 6)
        Me.TableLayoutPanel2.Controls.Add(Me.tbxReplyCode, 2, 5)
        Me.TableLayoutPanel2.Controls.Add(Me.Label6, 1, 5)
        Me.TableLayoutPanel2.Controls.Add(Me.lblApplication, 2, 0)
        Me.TableLayoutPanel2.Controls.Add(Me.FlowLayoutPanel5, 2, 2)
        Me.TableLayoutPanel2.Controls.Add(Me.tbxLicence, 2, 4)
        Me.TableLayoutPanel2.Name = "TableLayoutPanel2"
        '
        'PictureBox2
        '
        resources.ApplyResources(Me.PictureBox2, "PictureBox2")
        Me.PictureBox2.Image = My.Resources.Resources.p1
        Me.PictureBox2.Name = "PictureBox2"
        Me.TableLayoutPanel2.SetRowSpan(Me.PictureBox2, 3)
        Me.PictureBox2.TabStop = False
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = My.Resources.Resources.AlveNo_Logo2012
        resources.ApplyResources(Me.PictureBox1, "PictureBox1")
        Me.PictureBox1.Name = "PictureBox1"
        Me.TableLayoutPanel2.SetRowSpan(Me.PictureBox1, 3)
        Me.PictureBox1.TabStop = False
        '
        'FlowLayoutPanel1
        '
        resources.ApplyResources(Me.FlowLayoutPanel1, "FlowLayoutPanel1")
        Me.FlowLayoutPanel1.Controls.Add(Me.FlowLayoutPanel3)
        Me.FlowLayoutPanel1.Controls.Add(Me.lblStatusColour)
        Me.FlowLayoutPanel1.Controls.Add(Me.FlowLayoutPanel4)
        Me.FlowLayoutPanel1.Name = "FlowLayoutPanel1"
        '
        'FlowLayoutPanel3
        '
        resources.ApplyResources(Me.FlowLayoutPanel3, "FlowLayoutPanel3")
        Me.FlowLayoutPanel3.Name = "FlowLayoutPanel3"
        '
        'lblStatusColour
        '
        resources.ApplyResources(Me.lblStatusColour, "lblStatusColour")
        Me.lblStatusColour.BackColor = System.Drawing.Color.LimeGreen
        Me.lblStatusColour.Name = "lblStatusColour"
        '
        'FlowLayoutPanel4
        '
        resources.ApplyResources(Me.FlowLayoutPanel4, "FlowLayoutPanel4")
        Me.FlowLayoutPanel4.Controls.Add(Me.lblStatus01)
        Me.FlowLayoutPanel4.Controls.Add(Me.lblStatus02)
        Me.FlowLayoutPanel4.Name = "FlowLayoutPanel4"
        '
        'lblStatus01
        '
        resources.ApplyResources(Me.lblStatus01, "lblStatus01")
        Me.lblStatus01.BackColor = System.Drawing.SystemColors.Window
        Me.lblStatus01.Name = "lblStatus01"
        '
        'lblStatus02
        '
        resources.ApplyResources(Me.lblStatus02, "lblStatus02")
        Me.lblStatus02.BackColor = System.Drawing.SystemColors.Window
        Me.lblStatus02.Name = "lblStatus02"
        '
        'FlowLayoutPanel2
        '
        resources.ApplyResources(Me.FlowLayoutPanel2, "FlowLayoutPanel2")
        Me.FlowLayoutPanel2.Controls.Add(Me.btnUnregister)
        Me.FlowLayoutPanel2.Controls.Add(Me.btnRegister)
        Me.FlowLayoutPanel2.Name = "FlowLayoutPanel2"
        '
        'tbxReplyCode
        '
        resources.ApplyResources(Me.tbxReplyCode, "tbxReplyCode")
        Me.tbxReplyCode.Name = "tbxReplyCode"
        '
        'Label6
        '
        resources.ApplyResources(Me.Label6, "Label6")
        Me.Label6.Name = "Label6"
        '
        'lblApplication
        '
        resources.ApplyResources(Me.lblApplication, "lblApplication")
        Me.lblApplication.BackColor = System.Drawing.SystemColors.Window
        Me.lblApplication.Name = "lblApplication"
        '
        'FlowLayoutPanel5
        '
        resources.ApplyResources(Me.FlowLayoutPanel5, "FlowLayoutPanel5")
        Me.FlowLayoutPanel5.Controls.Add(Me.lblTel)
        Me.FlowLayoutPanel5.Controls.Add(Me.FlowLayoutPanel12)
        Me.FlowLayoutPanel5.Name = "FlowLayoutPanel5"
        '
        'lblTel
        '
        resources.ApplyResources(Me.lblTel, "lblTel")
        Me.lblTel.BackColor = System.Drawing.SystemColors.Window
        Me.lblTel.Name = "lblTel"
        '
        'FlowLayoutPanel12
        '
        resources.ApplyResources(Me.FlowLayoutPanel12, "FlowLayoutPanel12")
        Me.FlowLayoutPanel12.Controls.Add(Me.FlowLayoutPanel9)
        Me.FlowLayoutPanel12.Controls.Add(Me.FlowLayoutPanel6)
        Me.FlowLayoutPanel12.Name = "FlowLayoutPanel12"
        '
        'FlowLayoutPanel9
        '
        resources.ApplyResources(Me.FlowLayoutPanel9, "FlowLayoutPanel9")
        Me.FlowLayoutPanel9.Controls.Add(Me.lblEMail)
        Me.FlowLayoutPanel9.Controls.Add(Me.btnEmail)
        Me.FlowLayoutPanel9.Name = "FlowLayoutPanel9"
        '
        'lblEMail
        '
        resources.ApplyResources(Me.lblEMail, "lblEMail")
        Me.lblEMail.BackColor = System.Drawing.SystemColors.Window
        Me.lblEMail.Name = "lblEMail"
        '
        'btnEmail
        '
        resources.ApplyResources(Me.btnEmail, "btnEmail")
        Me.btnEmail.Image = My.Resources.Resources.Email
        Me.btnEmail.Name = "btnEmail"
        Me.btnEmail.UseVisualStyleBackColor = True
        '
        'FlowLayoutPanel6
        '
        resources.ApplyResources(Me.FlowLayoutPanel6, "FlowLayoutPanel6")
        Me.FlowLayoutPanel6.Controls.Add(Me.lblWWW)
        Me.FlowLayoutPanel6.Controls.Add(Me.btnWWW)
        Me.FlowLayoutPanel6.Name = "FlowLayoutPanel6"
        '
        'lblWWW
        '
        resources.ApplyResources(Me.lblWWW, "lblWWW")
        Me.lblWWW.BackColor = System.Drawing.SystemColors.Window
        Me.lblWWW.Name = "lblWWW"
        '
        'btnWWW
        '
        resources.ApplyResources(Me.btnWWW, "btnWWW")
        Me.btnWWW.Image = My.Resources.Resources.browser1
        Me.btnWWW.Name = "btnWWW"
        Me.btnWWW.UseVisualStyleBackColor = True
        '
        'tbxLicence
        '
        Me.tbxLicence.BorderStyle = System.Windows.Forms.BorderStyle.None
        resources.ApplyResources(Me.tbxLicence, "tbxLicence")
        Me.tbxLicence.Name = "tbxLicence"
        Me.tbxLicence.ReadOnly = True
        '
        'frm_Registration
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.TableLayoutPanel2)
        Me.Name = "frm_Registration"
        Me.TableLayoutPanel2.ResumeLayout(False)
        Me.TableLayoutPanel2.PerformLayout()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.FlowLayoutPanel1.ResumeLayout(False)
        Me.FlowLayoutPanel1.PerformLayout()
        Me.FlowLayoutPanel4.ResumeLayout(False)
        Me.FlowLayoutPanel4.PerformLayout()
        Me.FlowLayoutPanel2.ResumeLayout(False)
        Me.FlowLayoutPanel2.PerformLayout()
        Me.FlowLayoutPanel5.ResumeLayout(False)
        Me.FlowLayoutPanel5.PerformLayout()
        Me.FlowLayoutPanel12.ResumeLayout(False)
        Me.FlowLayoutPanel12.PerformLayout()
        Me.FlowLayoutPanel9.ResumeLayout(False)
        Me.FlowLayoutPanel9.PerformLayout()
        Me.FlowLayoutPanel6.ResumeLayout(False)
        Me.FlowLayoutPanel6.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents PictureBox2 As System.Windows.Forms.PictureBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents btnUnregister As System.Windows.Forms.Button
    Friend WithEvents btnRegister As System.Windows.Forms.Button
    Friend WithEvents TableLayoutPanel2 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents FlowLayoutPanel2 As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents tbxReplyCode As System.Windows.Forms.TextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents lblApplication As System.Windows.Forms.Label
    Friend WithEvents FlowLayoutPanel1 As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents FlowLayoutPanel3 As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents FlowLayoutPanel4 As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents lblStatus01 As System.Windows.Forms.Label
    Friend WithEvents lblStatus02 As System.Windows.Forms.Label
    Friend WithEvents lblStatusColour As System.Windows.Forms.Label
    Friend WithEvents FlowLayoutPanel5 As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents lblTel As System.Windows.Forms.Label
    Friend WithEvents lblEMail As System.Windows.Forms.Label
    Friend WithEvents FlowLayoutPanel12 As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents btnEmail As System.Windows.Forms.Button
    Friend WithEvents btnWWW As System.Windows.Forms.Button
    Friend WithEvents tbxLicence As System.Windows.Forms.TextBox
    Friend WithEvents FlowLayoutPanel9 As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents FlowLayoutPanel6 As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents lblWWW As System.Windows.Forms.Label
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
End Class
