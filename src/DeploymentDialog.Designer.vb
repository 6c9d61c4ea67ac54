Partial Public Class DeploymentDialog

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents OK_Button As System.Windows.Forms.Button
    Friend WithEvents Cancel_Button As System.Windows.Forms.Button
    Friend WithEvents groupFileSelect As System.Windows.Forms.GroupBox
    Friend WithEvents ckDeployApplication As System.Windows.Forms.CheckBox
    Friend WithEvents ckDeploySettings As System.Windows.Forms.CheckBox
    Friend WithEvents groupDeploymentLocation As System.Windows.Forms.GroupBox
    Friend WithEvents txtFolderName As System.Windows.Forms.TextBox
    Friend WithEvents btBrowse As System.Windows.Forms.Button
    Friend WithEvents grpUpdateURL As System.Windows.Forms.GroupBox
    Friend WithEvents txtUpdateURL As System.Windows.Forms.TextBox

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.OK_Button = New System.Windows.Forms.Button
        Me.Cancel_Button = New System.Windows.Forms.Button
        Me.groupFileSelect = New System.Windows.Forms.GroupBox
        Me.ckDeployApplication = New System.Windows.Forms.CheckBox
        Me.ckDeploySettings = New System.Windows.Forms.CheckBox
        Me.groupDeploymentLocation = New System.Windows.Forms.GroupBox
        Me.txtFolderName = New System.Windows.Forms.TextBox
        Me.btBrowse = New System.Windows.Forms.Button
        Me.grpUpdateURL = New System.Windows.Forms.GroupBox
        Me.txtUpdateURL = New System.Windows.Forms.TextBox
        Me.groupFileSelect.SuspendLayout()
        Me.groupDeploymentLocation.SuspendLayout()
        Me.grpUpdateURL.SuspendLayout()
        Me.SuspendLayout()
        '
        'OK_Button
        '
        Me.OK_Button.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.OK_Button.Location = New System.Drawing.Point(176, 224)
        Me.OK_Button.Name = "OK_Button"
        Me.OK_Button.Size = New System.Drawing.Size(67, 23)
        Me.OK_Button.TabIndex = 0
        Me.OK_Button.Text = "OK"
        '
        'Cancel_Button
        '
        Me.Cancel_Button.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Cancel_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel_Button.Location = New System.Drawing.Point(248, 224)
        Me.Cancel_Button.Name = "Cancel_Button"
        Me.Cancel_Button.Size = New System.Drawing.Size(67, 23)
        Me.Cancel_Button.TabIndex = 1
        Me.Cancel_Button.Text = "Cancel"
        '
        'groupFileSelect
        '
        Me.groupFileSelect.Controls.Add(Me.ckDeployApplication)
        Me.groupFileSelect.Controls.Add(Me.ckDeploySettings)
        Me.groupFileSelect.Location = New System.Drawing.Point(12, 134)
        Me.groupFileSelect.Name = "groupFileSelect"
        Me.groupFileSelect.Size = New System.Drawing.Size(304, 77)
        Me.groupFileSelect.TabIndex = 5
        Me.groupFileSelect.TabStop = False
        Me.groupFileSelect.Text = "Select Deployment Files"
        '
        'ckDeployApplication
        '
        Me.ckDeployApplication.Location = New System.Drawing.Point(6, 42)
        Me.ckDeployApplication.Name = "ckDeployApplication"
        Me.ckDeployApplication.Size = New System.Drawing.Size(114, 17)
        Me.ckDeployApplication.TabIndex = 1
        Me.ckDeployApplication.Text = "Deploy Application"
        '
        'ckDeploySettings
        '
        Me.ckDeploySettings.Location = New System.Drawing.Point(6, 19)
        Me.ckDeploySettings.Name = "ckDeploySettings"
        Me.ckDeploySettings.Size = New System.Drawing.Size(100, 17)
        Me.ckDeploySettings.TabIndex = 0
        Me.ckDeploySettings.Text = "Deploy Settings"
        '
        'groupDeploymentLocation
        '
        Me.groupDeploymentLocation.Controls.Add(Me.txtFolderName)
        Me.groupDeploymentLocation.Controls.Add(Me.btBrowse)
        Me.groupDeploymentLocation.Location = New System.Drawing.Point(12, 12)
        Me.groupDeploymentLocation.Name = "groupDeploymentLocation"
        Me.groupDeploymentLocation.Size = New System.Drawing.Size(304, 55)
        Me.groupDeploymentLocation.TabIndex = 6
        Me.groupDeploymentLocation.TabStop = False
        Me.groupDeploymentLocation.Text = "Select Deployment Location"
        '
        'txtFolderName
        '
        Me.txtFolderName.Location = New System.Drawing.Point(7, 20)
        Me.txtFolderName.Name = "txtFolderName"
        Me.txtFolderName.Size = New System.Drawing.Size(221, 20)
        Me.txtFolderName.TabIndex = 1
        Me.txtFolderName.Text = ""
        '
        'btBrowse
        '
        Me.btBrowse.Location = New System.Drawing.Point(234, 20)
        Me.btBrowse.Name = "btBrowse"
        Me.btBrowse.Size = New System.Drawing.Size(67, 20)
        Me.btBrowse.TabIndex = 0
        Me.btBrowse.Text = "Browse"
        '
        'grpUpdateURL
        '
        Me.grpUpdateURL.Controls.Add(Me.txtUpdateURL)
        Me.grpUpdateURL.Location = New System.Drawing.Point(12, 73)
        Me.grpUpdateURL.Name = "grpUpdateURL"
        Me.grpUpdateURL.Size = New System.Drawing.Size(304, 55)
        Me.grpUpdateURL.TabIndex = 7
        Me.grpUpdateURL.TabStop = False
        Me.grpUpdateURL.Text = "Select Update URL"
        '
        'txtUpdateURL
        '
        Me.txtUpdateURL.Location = New System.Drawing.Point(7, 19)
        Me.txtUpdateURL.Name = "txtUpdateURL"
        Me.txtUpdateURL.Size = New System.Drawing.Size(291, 20)
        Me.txtUpdateURL.TabIndex = 0
        Me.txtUpdateURL.Text = ""
        '
        'DeploymentDialog
        '
        Me.AcceptButton = Me.OK_Button
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.CancelButton = Me.Cancel_Button
        Me.ClientSize = New System.Drawing.Size(328, 258)
        Me.Controls.Add(Me.grpUpdateURL)
        Me.Controls.Add(Me.groupDeploymentLocation)
        Me.Controls.Add(Me.groupFileSelect)
        Me.Controls.Add(Me.OK_Button)
        Me.Controls.Add(Me.Cancel_Button)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "DeploymentDialog"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Deployment Options"
        Me.groupFileSelect.ResumeLayout(False)
        Me.groupDeploymentLocation.ResumeLayout(False)
        Me.grpUpdateURL.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
