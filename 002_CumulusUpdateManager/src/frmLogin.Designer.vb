Option Infer Off
Option Explicit On


<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmLogin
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
        Me.Label1 = New System.Windows.Forms.Label()
        Me.btnPassVis = New System.Windows.Forms.PictureBox()
        Me.txtUser = New System.Windows.Forms.TextBox()
        Me.txtPassw = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.btnLogin = New System.Windows.Forms.Button()
        Me.cbMems = New System.Windows.Forms.CheckBox()
        CType(Me.btnPassVis, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 9)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(35, 13)
        Me.Label1.TabIndex = 5
        Me.Label1.Text = "User :"
        '
        'btnPassVis
        '
        Me.btnPassVis.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnPassVis.Image = My.Resources.Resources.show
        Me.btnPassVis.Location = New System.Drawing.Point(268, 32)
        Me.btnPassVis.Name = "btnPassVis"
        Me.btnPassVis.Size = New System.Drawing.Size(26, 20)
        Me.btnPassVis.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.btnPassVis.TabIndex = 9
        Me.btnPassVis.TabStop = False
        '
        'txtUser
        '
        Me.txtUser.Location = New System.Drawing.Point(74, 6)
        Me.txtUser.Name = "txtUser"
        Me.txtUser.Size = New System.Drawing.Size(188, 20)
        Me.txtUser.TabIndex = 6
        Me.txtUser.Text = "demo.user"
        '
        'txtPassw
        '
        Me.txtPassw.Location = New System.Drawing.Point(74, 32)
        Me.txtPassw.Name = "txtPassw"
        Me.txtPassw.PasswordChar = Global.Microsoft.VisualBasic.ChrW(8226)
        Me.txtPassw.Size = New System.Drawing.Size(188, 20)
        Me.txtPassw.TabIndex = 8
        Me.txtPassw.Text = "PASSWORD_PLACEHOLDER"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(12, 35)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(56, 13)
        Me.Label2.TabIndex = 7
        Me.Label2.Text = "Password :"
        '
        'btnLogin
        '
        Me.btnLogin.Location = New System.Drawing.Point(205, 58)
        Me.btnLogin.Name = "btnLogin"
        Me.btnLogin.Size = New System.Drawing.Size(89, 23)
        Me.btnLogin.TabIndex = 10
        Me.btnLogin.Text = "Login"
        Me.btnLogin.UseVisualStyleBackColor = True
        '
        'cbMems
        '
        Me.cbMems.AutoSize = True
        Me.cbMems.Location = New System.Drawing.Point(12, 62)
        Me.cbMems.Name = "cbMems"
        Me.cbMems.Size = New System.Drawing.Size(95, 17)
        Me.cbMems.TabIndex = 11
        Me.cbMems.Text = "Remember me"
        Me.cbMems.UseVisualStyleBackColor = True
        '
        'frmLogin
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(306, 87)
        Me.Controls.Add(Me.cbMems)
        Me.Controls.Add(Me.btnLogin)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.btnPassVis)
        Me.Controls.Add(Me.txtUser)
        Me.Controls.Add(Me.txtPassw)
        Me.Controls.Add(Me.Label2)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Name = "frmLogin"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Login"
        CType(Me.btnPassVis, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents btnPassVis As System.Windows.Forms.PictureBox
    Friend WithEvents txtUser As System.Windows.Forms.TextBox
    Friend WithEvents txtPassw As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents btnLogin As System.Windows.Forms.Button
    Friend WithEvents cbMems As System.Windows.Forms.CheckBox
End Class
