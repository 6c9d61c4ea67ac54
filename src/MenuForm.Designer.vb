Partial Class MenuForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents imgDefaultImages As System.Windows.Forms.ImageList
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(MenuForm))
        Me.imgDefaultImages = New System.Windows.Forms.ImageList(Me.components)
        '
        'imgDefaultImages
        '
        Me.imgDefaultImages.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
        Me.imgDefaultImages.ImageSize = New System.Drawing.Size(32, 32)
        Me.imgDefaultImages.ImageStream = CType(resources.GetObject("imgDefaultImages.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.imgDefaultImages.TransparentColor = System.Drawing.Color.Transparent
        '
        'MenuForm
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(392, 38)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "MenuForm"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual

    End Sub

End Class
