Partial Class CustomDockDialog
    Inherits System.Windows.Forms.Form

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

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.OK_Button = New System.Windows.Forms.Button
        Me.Apply_Button = New System.Windows.Forms.Button
        Me.PropertyGrid1 = New System.Windows.Forms.PropertyGrid
        Me.Deploy_Button = New System.Windows.Forms.Button
        Me.ckDisableAutoUpdates = New System.Windows.Forms.CheckBox
        Me.SuspendLayout()
        '
        'OK_Button
        '
        Me.OK_Button.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.OK_Button.Location = New System.Drawing.Point(280, 344)
        Me.OK_Button.Name = "OK_Button"
        Me.OK_Button.Size = New System.Drawing.Size(67, 23)
        Me.OK_Button.TabIndex = 0
        Me.OK_Button.Text = "OK"
        '
        'Apply_Button
        '
        Me.Apply_Button.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Apply_Button.Location = New System.Drawing.Point(352, 344)
        Me.Apply_Button.Name = "Apply_Button"
        Me.Apply_Button.Size = New System.Drawing.Size(67, 23)
        Me.Apply_Button.TabIndex = 1
        Me.Apply_Button.Text = "Apply"
        '
        'PropertyGrid1
        '
        Me.PropertyGrid1.CommandsVisibleIfAvailable = True
        Me.PropertyGrid1.Dock = System.Windows.Forms.DockStyle.Top
        Me.PropertyGrid1.LargeButtons = False
        Me.PropertyGrid1.LineColor = System.Drawing.SystemColors.ScrollBar
        Me.PropertyGrid1.Location = New System.Drawing.Point(0, 0)
        Me.PropertyGrid1.Name = "PropertyGrid1"
        Me.PropertyGrid1.Size = New System.Drawing.Size(435, 332)
        Me.PropertyGrid1.TabIndex = 0
        Me.PropertyGrid1.Text = "PropertyGrid"
        Me.PropertyGrid1.ViewBackColor = System.Drawing.SystemColors.Window
        Me.PropertyGrid1.ViewForeColor = System.Drawing.SystemColors.WindowText
        '
        'Deploy_Button
        '
        Me.Deploy_Button.Location = New System.Drawing.Point(192, 344)
        Me.Deploy_Button.Name = "Deploy_Button"
        Me.Deploy_Button.Size = New System.Drawing.Size(67, 23)
        Me.Deploy_Button.TabIndex = 2
        Me.Deploy_Button.Text = "Deploy"
        '
        'ckDisableAutoUpdates
        '
        Me.ckDisableAutoUpdates.Location = New System.Drawing.Point(12, 345)
        Me.ckDisableAutoUpdates.Name = "ckDisableAutoUpdates"
        Me.ckDisableAutoUpdates.Size = New System.Drawing.Size(129, 17)
        Me.ckDisableAutoUpdates.TabIndex = 3
        Me.ckDisableAutoUpdates.Text = "Disable Auto Updates"
        '
        'CustomDockDialog
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(435, 379)
        Me.Controls.Add(Me.ckDisableAutoUpdates)
        Me.Controls.Add(Me.Deploy_Button)
        Me.Controls.Add(Me.PropertyGrid1)
        Me.Controls.Add(Me.OK_Button)
        Me.Controls.Add(Me.Apply_Button)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "CustomDockDialog"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Application Customizations"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents OK_Button As System.Windows.Forms.Button
    Friend WithEvents ckDisableAutoUpdates As System.Windows.Forms.CheckBox
    Friend WithEvents Apply_Button As System.Windows.Forms.Button
    Friend WithEvents Deploy_Button As System.Windows.Forms.Button
    Friend WithEvents PropertyGrid1 As System.Windows.Forms.PropertyGrid
End Class
