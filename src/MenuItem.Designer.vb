Partial Class MenuItem
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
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
    Friend WithEvents pctImage As System.Windows.Forms.PictureBox
    Friend WithEvents LabelText As System.Windows.Forms.Label

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.pctImage = New System.Windows.Forms.PictureBox
        Me.LabelText = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'pctImage
        '
        Me.pctImage.BackColor = System.Drawing.Color.Transparent
        Me.pctImage.Location = New System.Drawing.Point(3, 3)
        Me.pctImage.Name = "pctImage"
        Me.pctImage.Size = New System.Drawing.Size(32, 32)
        Me.pctImage.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.pctImage.TabIndex = 0
        Me.pctImage.TabStop = False
        '
        'LabelText
        '
        Me.LabelText.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.LabelText.BackColor = System.Drawing.Color.Transparent
        Me.LabelText.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelText.Location = New System.Drawing.Point(41, 3)
        Me.LabelText.Name = "LabelText"
        Me.LabelText.Size = New System.Drawing.Size(344, 32)
        Me.LabelText.TabIndex = 1
        Me.LabelText.Text = "Menu Item"
        Me.LabelText.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'MenuItem
        '
        Me.Controls.Add(Me.LabelText)
        Me.Controls.Add(Me.pctImage)
        Me.Name = "MenuItem"
        Me.Size = New System.Drawing.Size(392, 38)
        Me.ResumeLayout(False)

    End Sub

End Class
