<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmDatabaseSettings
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
        Me.Label1 = New System.Windows.Forms.Label()
        Me.drp_dataType = New System.Windows.Forms.ComboBox()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.pnl_MsAccess = New System.Windows.Forms.Panel()
        Me.btn_Browse = New System.Windows.Forms.Button()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.txt_filepath = New System.Windows.Forms.TextBox()
        Me.txt_password = New System.Windows.Forms.TextBox()
        Me.chk_IsPasswordProtected = New System.Windows.Forms.CheckBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Pnl_Oracle10g = New System.Windows.Forms.Panel()
        Me.txt_Service = New System.Windows.Forms.TextBox()
        Me.txt_Host = New System.Windows.Forms.TextBox()
        Me.Txt_Port = New System.Windows.Forms.TextBox()
        Me.txt_OraclePassword = New System.Windows.Forms.TextBox()
        Me.txt_Username = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.pnl_SqlServer = New System.Windows.Forms.Panel()
        Me.drp_AuthenticationType = New System.Windows.Forms.ComboBox()
        Me.txt_SQLPassword = New System.Windows.Forms.TextBox()
        Me.lbl_DatabaseServer = New System.Windows.Forms.Label()
        Me.txt_DatabaseUserName = New System.Windows.Forms.TextBox()
        Me.lblPassword = New System.Windows.Forms.Label()
        Me.lblUserName = New System.Windows.Forms.Label()
        Me.txt_DatabaseServer = New System.Windows.Forms.TextBox()
        Me.txt_DatabaseName = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.lblDatabaseName = New System.Windows.Forms.Label()
        Me.ofd = New System.Windows.Forms.OpenFileDialog()
        Me.pnl_buttons = New System.Windows.Forms.Panel()
        Me.btn_close = New System.Windows.Forms.Button()
        Me.btn_save = New System.Windows.Forms.Button()
        Me.btn_TestConnection = New System.Windows.Forms.Button()
        Me.GroupBox1.SuspendLayout()
        Me.pnl_MsAccess.SuspendLayout()
        Me.Pnl_Oracle10g.SuspendLayout()
        Me.pnl_SqlServer.SuspendLayout()
        Me.pnl_buttons.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(6, 16)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(93, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Database Type"
        '
        'drp_dataType
        '
        Me.drp_dataType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.drp_dataType.FormattingEnabled = True
        Me.drp_dataType.Items.AddRange(New Object() {"MS SQL Server", "Oracle"})
        Me.drp_dataType.Location = New System.Drawing.Point(105, 13)
        Me.drp_dataType.Name = "drp_dataType"
        Me.drp_dataType.Size = New System.Drawing.Size(275, 21)
        Me.drp_dataType.TabIndex = 1
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.pnl_MsAccess)
        Me.GroupBox1.Controls.Add(Me.drp_dataType)
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Controls.Add(Me.Pnl_Oracle10g)
        Me.GroupBox1.Controls.Add(Me.pnl_SqlServer)
        Me.GroupBox1.Location = New System.Drawing.Point(12, 5)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(385, 205)
        Me.GroupBox1.TabIndex = 11
        Me.GroupBox1.TabStop = False
        '
        'pnl_MsAccess
        '
        Me.pnl_MsAccess.Controls.Add(Me.btn_Browse)
        Me.pnl_MsAccess.Controls.Add(Me.Label3)
        Me.pnl_MsAccess.Controls.Add(Me.txt_filepath)
        Me.pnl_MsAccess.Controls.Add(Me.txt_password)
        Me.pnl_MsAccess.Controls.Add(Me.chk_IsPasswordProtected)
        Me.pnl_MsAccess.Controls.Add(Me.Label2)
        Me.pnl_MsAccess.Location = New System.Drawing.Point(7, 41)
        Me.pnl_MsAccess.Name = "pnl_MsAccess"
        Me.pnl_MsAccess.Size = New System.Drawing.Size(373, 92)
        Me.pnl_MsAccess.TabIndex = 0
        '
        'btn_Browse
        '
        Me.btn_Browse.Location = New System.Drawing.Point(337, 9)
        Me.btn_Browse.Name = "btn_Browse"
        Me.btn_Browse.Size = New System.Drawing.Size(33, 23)
        Me.btn_Browse.TabIndex = 14
        Me.btn_Browse.Text = "..."
        Me.btn_Browse.UseVisualStyleBackColor = True
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Enabled = False
        Me.Label3.Location = New System.Drawing.Point(11, 65)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(53, 13)
        Me.Label3.TabIndex = 15
        Me.Label3.Text = "Password"
        '
        'txt_filepath
        '
        Me.txt_filepath.Location = New System.Drawing.Point(96, 11)
        Me.txt_filepath.Name = "txt_filepath"
        Me.txt_filepath.Size = New System.Drawing.Size(238, 20)
        Me.txt_filepath.TabIndex = 13
        '
        'txt_password
        '
        Me.txt_password.Enabled = False
        Me.txt_password.Location = New System.Drawing.Point(97, 62)
        Me.txt_password.Name = "txt_password"
        Me.txt_password.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txt_password.Size = New System.Drawing.Size(231, 20)
        Me.txt_password.TabIndex = 17
        '
        'chk_IsPasswordProtected
        '
        Me.chk_IsPasswordProtected.AutoSize = True
        Me.chk_IsPasswordProtected.Location = New System.Drawing.Point(96, 39)
        Me.chk_IsPasswordProtected.Name = "chk_IsPasswordProtected"
        Me.chk_IsPasswordProtected.Size = New System.Drawing.Size(132, 17)
        Me.chk_IsPasswordProtected.TabIndex = 16
        Me.chk_IsPasswordProtected.Text = "Is Password Protected"
        Me.chk_IsPasswordProtected.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(11, 15)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(44, 13)
        Me.Label2.TabIndex = 12
        Me.Label2.Text = "Filepath"
        '
        'Pnl_Oracle10g
        '
        Me.Pnl_Oracle10g.Controls.Add(Me.txt_Service)
        Me.Pnl_Oracle10g.Controls.Add(Me.txt_Host)
        Me.Pnl_Oracle10g.Controls.Add(Me.Txt_Port)
        Me.Pnl_Oracle10g.Controls.Add(Me.txt_OraclePassword)
        Me.Pnl_Oracle10g.Controls.Add(Me.txt_Username)
        Me.Pnl_Oracle10g.Controls.Add(Me.Label5)
        Me.Pnl_Oracle10g.Controls.Add(Me.Label6)
        Me.Pnl_Oracle10g.Controls.Add(Me.Label7)
        Me.Pnl_Oracle10g.Controls.Add(Me.Label8)
        Me.Pnl_Oracle10g.Controls.Add(Me.Label9)
        Me.Pnl_Oracle10g.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Pnl_Oracle10g.Location = New System.Drawing.Point(12, 42)
        Me.Pnl_Oracle10g.Name = "Pnl_Oracle10g"
        Me.Pnl_Oracle10g.Size = New System.Drawing.Size(371, 159)
        Me.Pnl_Oracle10g.TabIndex = 24
        '
        'txt_Service
        '
        Me.txt_Service.Location = New System.Drawing.Point(150, 132)
        Me.txt_Service.Name = "txt_Service"
        Me.txt_Service.Size = New System.Drawing.Size(191, 20)
        Me.txt_Service.TabIndex = 27
        '
        'txt_Host
        '
        Me.txt_Host.Location = New System.Drawing.Point(151, 5)
        Me.txt_Host.Name = "txt_Host"
        Me.txt_Host.Size = New System.Drawing.Size(191, 20)
        Me.txt_Host.TabIndex = 23
        '
        'Txt_Port
        '
        Me.Txt_Port.Location = New System.Drawing.Point(151, 101)
        Me.Txt_Port.Name = "Txt_Port"
        Me.Txt_Port.Size = New System.Drawing.Size(191, 20)
        Me.Txt_Port.TabIndex = 26
        '
        'txt_OraclePassword
        '
        Me.txt_OraclePassword.Location = New System.Drawing.Point(150, 66)
        Me.txt_OraclePassword.Name = "txt_OraclePassword"
        Me.txt_OraclePassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txt_OraclePassword.Size = New System.Drawing.Size(191, 20)
        Me.txt_OraclePassword.TabIndex = 25
        '
        'txt_Username
        '
        Me.txt_Username.Location = New System.Drawing.Point(151, 36)
        Me.txt_Username.Name = "txt_Username"
        Me.txt_Username.Size = New System.Drawing.Size(191, 20)
        Me.txt_Username.TabIndex = 24
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(3, 7)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(146, 13)
        Me.Label5.TabIndex = 22
        Me.Label5.Text = "Database Server/DSN Name"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.Location = New System.Drawing.Point(3, 133)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(74, 13)
        Me.Label6.TabIndex = 17
        Me.Label6.Text = "Service Name"
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.Location = New System.Drawing.Point(3, 104)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(66, 13)
        Me.Label7.TabIndex = 15
        Me.Label7.Text = "Port Number"
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label8.Location = New System.Drawing.Point(3, 68)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(53, 13)
        Me.Label8.TabIndex = 21
        Me.Label8.Text = "Password"
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label9.Location = New System.Drawing.Point(3, 37)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(60, 13)
        Me.Label9.TabIndex = 13
        Me.Label9.Text = "User Name"
        '
        'pnl_SqlServer
        '
        Me.pnl_SqlServer.Controls.Add(Me.drp_AuthenticationType)
        Me.pnl_SqlServer.Controls.Add(Me.txt_SQLPassword)
        Me.pnl_SqlServer.Controls.Add(Me.lbl_DatabaseServer)
        Me.pnl_SqlServer.Controls.Add(Me.txt_DatabaseUserName)
        Me.pnl_SqlServer.Controls.Add(Me.lblPassword)
        Me.pnl_SqlServer.Controls.Add(Me.lblUserName)
        Me.pnl_SqlServer.Controls.Add(Me.txt_DatabaseServer)
        Me.pnl_SqlServer.Controls.Add(Me.txt_DatabaseName)
        Me.pnl_SqlServer.Controls.Add(Me.Label4)
        Me.pnl_SqlServer.Controls.Add(Me.lblDatabaseName)
        Me.pnl_SqlServer.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.pnl_SqlServer.Location = New System.Drawing.Point(6, 39)
        Me.pnl_SqlServer.Name = "pnl_SqlServer"
        Me.pnl_SqlServer.Size = New System.Drawing.Size(373, 162)
        Me.pnl_SqlServer.TabIndex = 13
        '
        'drp_AuthenticationType
        '
        Me.drp_AuthenticationType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.drp_AuthenticationType.FormattingEnabled = True
        Me.drp_AuthenticationType.Items.AddRange(New Object() {"Windows Authentication", "Sql Server Authentication"})
        Me.drp_AuthenticationType.Location = New System.Drawing.Point(155, 64)
        Me.drp_AuthenticationType.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.drp_AuthenticationType.Name = "drp_AuthenticationType"
        Me.drp_AuthenticationType.Size = New System.Drawing.Size(199, 21)
        Me.drp_AuthenticationType.TabIndex = 18
        '
        'txt_SQLPassword
        '
        Me.txt_SQLPassword.Enabled = False
        Me.txt_SQLPassword.Location = New System.Drawing.Point(155, 130)
        Me.txt_SQLPassword.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.txt_SQLPassword.Name = "txt_SQLPassword"
        Me.txt_SQLPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txt_SQLPassword.Size = New System.Drawing.Size(199, 20)
        Me.txt_SQLPassword.TabIndex = 20
        '
        'lbl_DatabaseServer
        '
        Me.lbl_DatabaseServer.AutoSize = True
        Me.lbl_DatabaseServer.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl_DatabaseServer.Location = New System.Drawing.Point(3, 7)
        Me.lbl_DatabaseServer.Name = "lbl_DatabaseServer"
        Me.lbl_DatabaseServer.Size = New System.Drawing.Size(146, 13)
        Me.lbl_DatabaseServer.TabIndex = 22
        Me.lbl_DatabaseServer.Text = "Database Server/DSN Name"
        '
        'txt_DatabaseUserName
        '
        Me.txt_DatabaseUserName.Enabled = False
        Me.txt_DatabaseUserName.Location = New System.Drawing.Point(155, 97)
        Me.txt_DatabaseUserName.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.txt_DatabaseUserName.Name = "txt_DatabaseUserName"
        Me.txt_DatabaseUserName.Size = New System.Drawing.Size(199, 20)
        Me.txt_DatabaseUserName.TabIndex = 19
        '
        'lblPassword
        '
        Me.lblPassword.AutoSize = True
        Me.lblPassword.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPassword.Location = New System.Drawing.Point(3, 133)
        Me.lblPassword.Name = "lblPassword"
        Me.lblPassword.Size = New System.Drawing.Size(53, 13)
        Me.lblPassword.TabIndex = 17
        Me.lblPassword.Text = "Password"
        '
        'lblUserName
        '
        Me.lblUserName.AutoSize = True
        Me.lblUserName.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblUserName.Location = New System.Drawing.Point(3, 104)
        Me.lblUserName.Name = "lblUserName"
        Me.lblUserName.Size = New System.Drawing.Size(60, 13)
        Me.lblUserName.TabIndex = 15
        Me.lblUserName.Text = "User Name"
        '
        'txt_DatabaseServer
        '
        Me.txt_DatabaseServer.Location = New System.Drawing.Point(155, 6)
        Me.txt_DatabaseServer.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.txt_DatabaseServer.Name = "txt_DatabaseServer"
        Me.txt_DatabaseServer.Size = New System.Drawing.Size(199, 20)
        Me.txt_DatabaseServer.TabIndex = 14
        '
        'txt_DatabaseName
        '
        Me.txt_DatabaseName.Location = New System.Drawing.Point(155, 36)
        Me.txt_DatabaseName.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.txt_DatabaseName.Name = "txt_DatabaseName"
        Me.txt_DatabaseName.Size = New System.Drawing.Size(199, 20)
        Me.txt_DatabaseName.TabIndex = 16
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(3, 68)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(102, 13)
        Me.Label4.TabIndex = 21
        Me.Label4.Text = "Authentication Type"
        '
        'lblDatabaseName
        '
        Me.lblDatabaseName.AutoSize = True
        Me.lblDatabaseName.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDatabaseName.Location = New System.Drawing.Point(3, 37)
        Me.lblDatabaseName.Name = "lblDatabaseName"
        Me.lblDatabaseName.Size = New System.Drawing.Size(84, 13)
        Me.lblDatabaseName.TabIndex = 13
        Me.lblDatabaseName.Text = "Database Name"
        '
        'ofd
        '
        '
        'pnl_buttons
        '
        Me.pnl_buttons.Controls.Add(Me.btn_close)
        Me.pnl_buttons.Controls.Add(Me.btn_save)
        Me.pnl_buttons.Controls.Add(Me.btn_TestConnection)
        Me.pnl_buttons.Location = New System.Drawing.Point(12, 212)
        Me.pnl_buttons.Name = "pnl_buttons"
        Me.pnl_buttons.Size = New System.Drawing.Size(385, 32)
        Me.pnl_buttons.TabIndex = 12
        '
        'btn_close
        '
        Me.btn_close.Location = New System.Drawing.Point(310, 5)
        Me.btn_close.Name = "btn_close"
        Me.btn_close.Size = New System.Drawing.Size(69, 23)
        Me.btn_close.TabIndex = 14
        Me.btn_close.Text = "Close"
        Me.btn_close.UseVisualStyleBackColor = True
        '
        'btn_save
        '
        Me.btn_save.Location = New System.Drawing.Point(231, 5)
        Me.btn_save.Name = "btn_save"
        Me.btn_save.Size = New System.Drawing.Size(75, 23)
        Me.btn_save.TabIndex = 13
        Me.btn_save.Text = "Save"
        Me.btn_save.UseVisualStyleBackColor = True
        '
        'btn_TestConnection
        '
        Me.btn_TestConnection.Location = New System.Drawing.Point(3, 5)
        Me.btn_TestConnection.Name = "btn_TestConnection"
        Me.btn_TestConnection.Size = New System.Drawing.Size(118, 23)
        Me.btn_TestConnection.TabIndex = 12
        Me.btn_TestConnection.Text = "Test Connection"
        Me.btn_TestConnection.UseVisualStyleBackColor = True
        '
        'frmDatabaseSettings
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(409, 262)
        Me.Controls.Add(Me.pnl_buttons)
        Me.Controls.Add(Me.GroupBox1)
        Me.ForeColor = System.Drawing.Color.Black
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmDatabaseSettings"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Database settings"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.pnl_MsAccess.ResumeLayout(False)
        Me.pnl_MsAccess.PerformLayout()
        Me.Pnl_Oracle10g.ResumeLayout(False)
        Me.Pnl_Oracle10g.PerformLayout()
        Me.pnl_SqlServer.ResumeLayout(False)
        Me.pnl_SqlServer.PerformLayout()
        Me.pnl_buttons.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents drp_dataType As System.Windows.Forms.ComboBox
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents ofd As System.Windows.Forms.OpenFileDialog
    Friend WithEvents pnl_MsAccess As System.Windows.Forms.Panel
    Friend WithEvents btn_Browse As System.Windows.Forms.Button
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txt_filepath As System.Windows.Forms.TextBox
    Friend WithEvents txt_password As System.Windows.Forms.TextBox
    Friend WithEvents chk_IsPasswordProtected As System.Windows.Forms.CheckBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents pnl_SqlServer As System.Windows.Forms.Panel
    Friend WithEvents drp_AuthenticationType As System.Windows.Forms.ComboBox
    Friend WithEvents txt_SQLPassword As System.Windows.Forms.TextBox
    Friend WithEvents lbl_DatabaseServer As System.Windows.Forms.Label
    Friend WithEvents txt_DatabaseUserName As System.Windows.Forms.TextBox
    Friend WithEvents lblPassword As System.Windows.Forms.Label
    Friend WithEvents lblUserName As System.Windows.Forms.Label
    Friend WithEvents txt_DatabaseServer As System.Windows.Forms.TextBox
    Friend WithEvents txt_DatabaseName As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents lblDatabaseName As System.Windows.Forms.Label
    Friend WithEvents pnl_buttons As System.Windows.Forms.Panel
    Friend WithEvents btn_close As System.Windows.Forms.Button
    Friend WithEvents btn_save As System.Windows.Forms.Button
    Friend WithEvents btn_TestConnection As System.Windows.Forms.Button
    Friend WithEvents Pnl_Oracle10g As System.Windows.Forms.Panel
    Friend WithEvents txt_Service As System.Windows.Forms.TextBox
    Friend WithEvents txt_Host As System.Windows.Forms.TextBox
    Friend WithEvents Txt_Port As System.Windows.Forms.TextBox
    Friend WithEvents txt_OraclePassword As System.Windows.Forms.TextBox
    Friend WithEvents txt_Username As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
End Class
