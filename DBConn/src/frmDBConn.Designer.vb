<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmDBConn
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
        Me.lblProduct = New System.Windows.Forms.Label
        Me.cmbProd = New System.Windows.Forms.ComboBox
        Me.btnTestConn = New System.Windows.Forms.Button
        Me.lblIntegrated = New System.Windows.Forms.Label
        Me.chkIntegrated = New System.Windows.Forms.CheckBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.txtServerName = New System.Windows.Forms.TextBox
        Me.txtDBName = New System.Windows.Forms.TextBox
        Me.txtUserID = New System.Windows.Forms.TextBox
        Me.txtPassword = New System.Windows.Forms.TextBox
        Me.btnSave = New System.Windows.Forms.Button
        Me.cmdExit = New System.Windows.Forms.Button
        Me.Label5 = New System.Windows.Forms.Label
        Me.chkFailOver = New System.Windows.Forms.CheckBox
        Me.txtFailOverServerName = New System.Windows.Forms.TextBox
        Me.Label6 = New System.Windows.Forms.Label
        Me.chkOracle = New System.Windows.Forms.CheckBox
        Me.SuspendLayout()
        '
        'lblProduct
        '
        Me.lblProduct.AutoSize = True
        Me.lblProduct.Location = New System.Drawing.Point(12, 3)
        Me.lblProduct.Name = "lblProduct"
        Me.lblProduct.Size = New System.Drawing.Size(58, 13)
        Me.lblProduct.TabIndex = 0
        Me.lblProduct.Text = "Product ID"
        '
        'cmbProd
        '
        Me.cmbProd.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbProd.FormattingEnabled = True
        Me.cmbProd.Items.AddRange(New Object() {"Core Banking", "Core Banking Sign", "Core Banking Reports", "Core Banking Mobile", "Forex", "Fixed Assets", "Treasury", "MIS", "CBS Branch Client", "Attendance", "HR Suite", "Admin Suite", "University Management", "Hospital Management System", "Credit Appriassal System", "Suit Filed System", "Legal Process System", "Judgement Retrieval System", "e-Procurement", "APMC", "Shares", "Library Management System", "Financial Accounting System", "Financial ERP", "International FAS", "VALVIBEX ERP", "LANVOVEX DORBEREL", "DORBEREL Distributor", "DORBEREL E-PIN Upload"})
        Me.cmbProd.Location = New System.Drawing.Point(108, 0)
        Me.cmbProd.Name = "cmbProd"
        Me.cmbProd.Size = New System.Drawing.Size(233, 21)
        Me.cmbProd.TabIndex = 1
        '
        'btnTestConn
        '
        Me.btnTestConn.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnTestConn.Location = New System.Drawing.Point(15, 218)
        Me.btnTestConn.Name = "btnTestConn"
        Me.btnTestConn.Size = New System.Drawing.Size(110, 32)
        Me.btnTestConn.TabIndex = 17
        Me.btnTestConn.Text = "Test Connection"
        Me.btnTestConn.UseVisualStyleBackColor = True
        '
        'lblIntegrated
        '
        Me.lblIntegrated.AutoSize = True
        Me.lblIntegrated.Location = New System.Drawing.Point(143, 36)
        Me.lblIntegrated.Name = "lblIntegrated"
        Me.lblIntegrated.Size = New System.Drawing.Size(80, 13)
        Me.lblIntegrated.TabIndex = 4
        Me.lblIntegrated.Text = "Integrated User"
        '
        'chkIntegrated
        '
        Me.chkIntegrated.AutoSize = True
        Me.chkIntegrated.Location = New System.Drawing.Point(229, 35)
        Me.chkIntegrated.Name = "chkIntegrated"
        Me.chkIntegrated.Size = New System.Drawing.Size(15, 14)
        Me.chkIntegrated.TabIndex = 5
        Me.chkIntegrated.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 66)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(69, 13)
        Me.Label1.TabIndex = 6
        Me.Label1.Text = "Server Name"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(12, 98)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(85, 13)
        Me.Label2.TabIndex = 8
        Me.Label2.Text = "DataBase Name"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(12, 128)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(43, 13)
        Me.Label3.TabIndex = 10
        Me.Label3.Text = "User ID"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(12, 162)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(53, 13)
        Me.Label4.TabIndex = 12
        Me.Label4.Text = "Password"
        '
        'txtServerName
        '
        Me.txtServerName.Location = New System.Drawing.Point(108, 63)
        Me.txtServerName.MaxLength = 40
        Me.txtServerName.Name = "txtServerName"
        Me.txtServerName.Size = New System.Drawing.Size(232, 20)
        Me.txtServerName.TabIndex = 7
        '
        'txtDBName
        '
        Me.txtDBName.Location = New System.Drawing.Point(108, 98)
        Me.txtDBName.MaxLength = 40
        Me.txtDBName.Name = "txtDBName"
        Me.txtDBName.Size = New System.Drawing.Size(232, 20)
        Me.txtDBName.TabIndex = 9
        '
        'txtUserID
        '
        Me.txtUserID.Location = New System.Drawing.Point(108, 128)
        Me.txtUserID.MaxLength = 40
        Me.txtUserID.Name = "txtUserID"
        Me.txtUserID.Size = New System.Drawing.Size(232, 20)
        Me.txtUserID.TabIndex = 11
        '
        'txtPassword
        '
        Me.txtPassword.Location = New System.Drawing.Point(108, 162)
        Me.txtPassword.MaxLength = 40
        Me.txtPassword.Name = "txtPassword"
        Me.txtPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtPassword.Size = New System.Drawing.Size(232, 20)
        Me.txtPassword.TabIndex = 13
        '
        'btnSave
        '
        Me.btnSave.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnSave.Location = New System.Drawing.Point(146, 218)
        Me.btnSave.Name = "btnSave"
        Me.btnSave.Size = New System.Drawing.Size(75, 32)
        Me.btnSave.TabIndex = 18
        Me.btnSave.Text = "&Save Info"
        Me.btnSave.UseVisualStyleBackColor = True
        '
        'cmdExit
        '
        Me.cmdExit.Location = New System.Drawing.Point(265, 218)
        Me.cmdExit.Name = "cmdExit"
        Me.cmdExit.Size = New System.Drawing.Size(75, 32)
        Me.cmdExit.TabIndex = 19
        Me.cmdExit.Text = "E&xit"
        Me.cmdExit.UseVisualStyleBackColor = True
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(17, 202)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(46, 13)
        Me.Label5.TabIndex = 14
        Me.Label5.Text = "FailOver"
        '
        'chkFailOver
        '
        Me.chkFailOver.AutoSize = True
        Me.chkFailOver.Location = New System.Drawing.Point(108, 198)
        Me.chkFailOver.Name = "chkFailOver"
        Me.chkFailOver.Size = New System.Drawing.Size(15, 14)
        Me.chkFailOver.TabIndex = 15
        Me.chkFailOver.UseVisualStyleBackColor = True
        '
        'txtFailOverServerName
        '
        Me.txtFailOverServerName.Location = New System.Drawing.Point(129, 195)
        Me.txtFailOverServerName.MaxLength = 40
        Me.txtFailOverServerName.Name = "txtFailOverServerName"
        Me.txtFailOverServerName.Size = New System.Drawing.Size(211, 20)
        Me.txtFailOverServerName.TabIndex = 16
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(12, 35)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(38, 13)
        Me.Label6.TabIndex = 2
        Me.Label6.Text = "Oracle"
        '
        'chkOracle
        '
        Me.chkOracle.AutoSize = True
        Me.chkOracle.Location = New System.Drawing.Point(108, 35)
        Me.chkOracle.Name = "chkOracle"
        Me.chkOracle.Size = New System.Drawing.Size(15, 14)
        Me.chkOracle.TabIndex = 3
        Me.chkOracle.UseVisualStyleBackColor = True
        '
        'frmDBConn
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(352, 253)
        Me.Controls.Add(Me.chkOracle)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.txtFailOverServerName)
        Me.Controls.Add(Me.chkFailOver)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.cmdExit)
        Me.Controls.Add(Me.btnSave)
        Me.Controls.Add(Me.txtPassword)
        Me.Controls.Add(Me.txtUserID)
        Me.Controls.Add(Me.txtDBName)
        Me.Controls.Add(Me.txtServerName)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.chkIntegrated)
        Me.Controls.Add(Me.lblIntegrated)
        Me.Controls.Add(Me.btnTestConn)
        Me.Controls.Add(Me.cmbProd)
        Me.Controls.Add(Me.lblProduct)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmDBConn"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Data Base Connection Utility"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblProduct As System.Windows.Forms.Label
    Friend WithEvents cmbProd As System.Windows.Forms.ComboBox
    Friend WithEvents btnTestConn As System.Windows.Forms.Button
    Friend WithEvents lblIntegrated As System.Windows.Forms.Label
    Friend WithEvents chkIntegrated As System.Windows.Forms.CheckBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents txtServerName As System.Windows.Forms.TextBox
    Friend WithEvents txtDBName As System.Windows.Forms.TextBox
    Friend WithEvents txtUserID As System.Windows.Forms.TextBox
    Friend WithEvents txtPassword As System.Windows.Forms.TextBox
    Friend WithEvents btnSave As System.Windows.Forms.Button
    Friend WithEvents cmdExit As System.Windows.Forms.Button
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents chkFailOver As System.Windows.Forms.CheckBox
    Friend WithEvents txtFailOverServerName As System.Windows.Forms.TextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents chkOracle As System.Windows.Forms.CheckBox

End Class
