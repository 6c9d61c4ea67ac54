Partial Class MainGUI
    Inherits System.Windows.Forms.Form

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents btStartMenu As System.Windows.Forms.Button
    Friend WithEvents adminMenu As System.Windows.Forms.ContextMenu
    Friend WithEvents mnuDock As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem2 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuCustom As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem4 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuExit As System.Windows.Forms.MenuItem
    Friend WithEvents mnuDockTopLeft As System.Windows.Forms.MenuItem
    Friend WithEvents mnuDockTopRight As System.Windows.Forms.MenuItem
    Friend WithEvents mnuDockBottomLeft As System.Windows.Forms.MenuItem
    Friend WithEvents mnuDockBottomRight As System.Windows.Forms.MenuItem
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(MainGUI))
        Me.btStartMenu = New System.Windows.Forms.Button
        Me.adminMenu = New System.Windows.Forms.ContextMenu
        Me.mnuDock = New System.Windows.Forms.MenuItem
        Me.mnuDockTopLeft = New System.Windows.Forms.MenuItem
        Me.mnuDockTopRight = New System.Windows.Forms.MenuItem
        Me.mnuDockBottomLeft = New System.Windows.Forms.MenuItem
        Me.mnuDockBottomRight = New System.Windows.Forms.MenuItem
        Me.MenuItem2 = New System.Windows.Forms.MenuItem
        Me.mnuCustom = New System.Windows.Forms.MenuItem
        Me.MenuItem4 = New System.Windows.Forms.MenuItem
        Me.mnuExit = New System.Windows.Forms.MenuItem
        Me.PictureBox1 = New System.Windows.Forms.PictureBox
        Me.SuspendLayout()
        '
        'btStartMenu
        '
        Me.btStartMenu.Location = New System.Drawing.Point(0, 0)
        Me.btStartMenu.Name = "btStartMenu"
        Me.btStartMenu.Size = New System.Drawing.Size(60, 60)
        Me.btStartMenu.TabIndex = 1
        Me.btStartMenu.TabStop = False
        '
        'adminMenu
        '
        Me.adminMenu.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuDock, Me.MenuItem2, Me.mnuCustom, Me.MenuItem4, Me.mnuExit})
        '
        'mnuDock
        '
        Me.mnuDock.Index = 0
        Me.mnuDock.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuDockTopLeft, Me.mnuDockTopRight, Me.mnuDockBottomLeft, Me.mnuDockBottomRight})
        Me.mnuDock.Text = "Dock"
        '
        'mnuDockTopLeft
        '
        Me.mnuDockTopLeft.Index = 0
        Me.mnuDockTopLeft.Text = "Top Left"
        '
        'mnuDockTopRight
        '
        Me.mnuDockTopRight.Index = 1
        Me.mnuDockTopRight.Text = "Top Right"
        '
        'mnuDockBottomLeft
        '
        Me.mnuDockBottomLeft.Index = 2
        Me.mnuDockBottomLeft.Text = "Bottom Left"
        '
        'mnuDockBottomRight
        '
        Me.mnuDockBottomRight.Index = 3
        Me.mnuDockBottomRight.Text = "Bottom Right"
        '
        'MenuItem2
        '
        Me.MenuItem2.Index = 1
        Me.MenuItem2.Text = "-"
        '
        'mnuCustom
        '
        Me.mnuCustom.Index = 2
        Me.mnuCustom.Text = "Custom..."
        '
        'MenuItem4
        '
        Me.MenuItem4.Index = 3
        Me.MenuItem4.Text = "-"
        '
        'mnuExit
        '
        Me.mnuExit.Index = 4
        Me.mnuExit.Text = "E&xit"
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.Location = New System.Drawing.Point(0, 120)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(48, 48)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox1.TabIndex = 2
        Me.PictureBox1.TabStop = False
        '
        'MainGUI
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(64, 64)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.btStartMenu)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "MainGUI"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.TopMost = True
        Me.TransparencyKey = System.Drawing.Color.Transparent
        Me.ResumeLayout(False)

    End Sub

End Class
