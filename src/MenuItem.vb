' Draws one clickable menu row of a picture box and a label, whose background follows the mouse
' through resting, hover and pressed colours. Mouse events from the control and both children all
' lead to RedrawColor, so pointing at the image or text looks the same as pointing at the row. A
' click on any part raises Click with the Key the owner assigned, only while the control is
' enabled.
Imports System.Drawing.Drawing2D
Imports System.Runtime.InteropServices

Public Class MenuItem
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Chooses the background in RedrawColor: None is the resting colour, Up the hover highlight,
    ''' Down the pressed colour.
    ''' </summary>
    Private Enum MouseMode
        None = 0
        Up = 1
        Down = 2
    End Enum

    Public Event Click(ByVal sender As Object, ByVal Key As String)

    Private m_Text As String = ""
    Private m_Image As System.Drawing.Image = Nothing

    ''' <summary>
    ''' Set by MenuForm.ItemData and passed back in Click so the owner can tell rows apart.
    ''' </summary>
    Private m_Key As String = ""

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
    End Sub

    ''' <summary>
    ''' Stores text and image after Me.New has built the child controls; RedrawColor already puts
    ''' the image into the picture box, but the label text is only filled in on Load.
    ''' </summary>
    Public Sub New(ByVal Text As String, Optional ByVal DisplayImage As System.Drawing.Image = Nothing)
        Me.New()
        Me.m_Text = Text
        Me.m_Image = DisplayImage
        Me.RedrawColor(MouseMode.None)
    End Sub

    ''' <summary>
    ''' Redrawing at Load lets the resting colours come from the parent form when one is set,
    ''' instead of the SystemColors used before.
    ''' </summary>
    Private Sub MenuItem_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.pctImage.Image = m_Image
        Me.LabelText.Text = Me.m_Text

        Me.RedrawColor(MouseMode.None)
    End Sub

    ''' <summary>
    ''' Hidden from the property browser because RedrawColor overwrites the background on every
    ''' mouse change.
    ''' </summary>
    <System.ComponentModel.Browsable(False)> Public Overrides Property BackColor() As System.Drawing.Color
        Get
            Return MyBase.BackColor
        End Get
        Set(ByVal Value As System.Drawing.Color)
            MyBase.BackColor = Value
        End Set
    End Property

    ''' <summary>
    ''' Any background image is discarded and reads back as Nothing, so only the BackColor chosen by
    ''' RedrawColor shows behind the row.
    ''' </summary>
    <System.ComponentModel.Browsable(False)> Public Overrides Property BackgroundImage() As System.Drawing.Image
        Get
            Return Nothing
        End Get
        Set(ByVal Value As System.Drawing.Image)
            MyBase.BackgroundImage = Nothing
        End Set
    End Property

    Public Overrides Property ForeColor() As System.Drawing.Color
        Get
            Return MyBase.ForeColor
        End Get
        Set(ByVal Value As System.Drawing.Color)
            MyBase.ForeColor = Value
        End Set
    End Property

    Public Property DisplayText() As String
        Get
            Return Me.m_Text
        End Get
        Set(ByVal Value As String)
            Me.m_Text = Value
            Me.LabelText.Text = Me.m_Text
        End Set
    End Property

    Public Property Image() As System.Drawing.Image
        Get
            Return m_Image
        End Get
        Set(ByVal Value As System.Drawing.Image)
            Me.m_Image = Value
            Me.pctImage.Image = Me.m_Image
        End Set
    End Property

    Public Property Key() As String
        Get
            Return Me.m_Key
        End Get
        Set(ByVal Value As String)
            Me.m_Key = Value
        End Set
    End Property

    ''' <summary>
    ''' Wired to the control and both children, so the hand cursor and highlight appear wherever the
    ''' pointer enters; moving from a child back onto the row fires Leave then Enter, which resets
    ''' and then re-highlights.
    ''' </summary>
    Private Sub MenuItem_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.MouseEnter, LabelText.MouseEnter, pctImage.MouseEnter
        Me.Cursor = System.Windows.Forms.Cursors.Hand
        Me.LabelText.Cursor = System.Windows.Forms.Cursors.Hand
        Me.pctImage.Cursor = System.Windows.Forms.Cursors.Hand
        Me.RedrawColor(MouseMode.Up)
    End Sub

    Private Sub MenuItem_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.MouseLeave, LabelText.MouseLeave, pctImage.MouseLeave
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.LabelText.Cursor = System.Windows.Forms.Cursors.Default
        Me.pctImage.Cursor = System.Windows.Forms.Cursors.Default
        Me.RedrawColor(MouseMode.None)
    End Sub

    Private Sub MenuItem_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseDown, LabelText.MouseDown, pctImage.MouseDown
        Me.RedrawColor(MouseMode.Down)
    End Sub

    Private Sub MenuItem_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseUp, LabelText.MouseUp, pctImage.MouseUp
        Me.RedrawColor(MouseMode.Up)
    End Sub

    ''' <summary>
    ''' Disabled items raise nothing, so their clicks never reach MenuForm or hide the menu.
    ''' </summary>
    Private Sub MenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Click, pctImage.Click, LabelText.Click
        If Me.Enabled Then
            RaiseEvent Click(Me, Me.Key)
        End If
    End Sub

    ''' <summary>
    ''' When enabled, mode picks the background and text follows the parent form's ForeColor; when
    ''' disabled, mode is ignored, text is dim gray and the background is the resting colour.
    ''' Without a parent form, as during construction, SystemColors.Control and ControlText are
    ''' used.
    ''' </summary>
    Private Sub RedrawColor(ByVal mode As MouseMode)
        If Me.Enabled Then
            Select Case mode
                Case MouseMode.None
                    If Not Me.ParentForm Is Nothing Then
                        Me.BackColor = Me.ParentForm.BackColor
                    Else
                        Me.BackColor = SystemColors.Control
                    End If
                Case MouseMode.Up
                    Me.BackColor = SystemColors.Highlight
                Case MouseMode.Down
                    Me.BackColor = SystemColors.ActiveCaption
            End Select

            If Not Me.ParentForm Is Nothing Then
                Me.LabelText.ForeColor = Me.ParentForm.ForeColor
            Else
                Me.LabelText.ForeColor = SystemColors.ControlText
            End If
        Else
            Me.LabelText.ForeColor = Color.DimGray
            If Not Me.ParentForm Is Nothing Then
                Me.BackColor = Me.ParentForm.BackColor
            Else
                Me.BackColor = SystemColors.Control
            End If
        End If

        Me.pctImage.Image = m_Image

    End Sub

    ''' <summary>
    ''' Resets to the resting colour so a row does not stay highlighted after focus moves away.
    ''' </summary>
    Private Sub MenuItem_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.LostFocus
        Me.RedrawColor(MouseMode.None)
    End Sub
End Class
