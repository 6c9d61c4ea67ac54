' Keeps a keyed, ordered list of menu rows and shows them stacked in a pop-up form. Each row is a
' clickable MenuItem or a thin MenuSeperator. Add and Remove keep the Collection and the Click
' handler wiring in step. Every MenuItem click passes through MenuForm_ItemClicked, which hides
' the form and raises ItemClicked. Show lays out the form before displaying it, and losing focus
' or being deactivated hides it, so it closes when the user clicks elsewhere.
#Region " Imports "

Imports System.Drawing.Drawing2D
Imports System.Runtime.InteropServices

#End Region

Public Class MenuForm
    Inherits System.Windows.Forms.Form

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

#Region " Custom Implementation "

    ''' <summary>
    ''' Pairs a row's display data with the control built for it; the control is made once in the
    ''' constructor, so changing Text or Icon later does not change what is shown.
    ''' </summary>
    Public Structure ItemData

        Public Item As System.Windows.Forms.Control
        Public Text As String
        Public Key As String
        Public Icon As System.Drawing.Image

        Dim m_Data As Object

        Public Sub New(ByVal Title As String, Optional ByVal DisplayImage As System.Drawing.Image = Nothing, Optional ByVal Key As String = "", Optional ByVal ItemData As Object = Nothing)
            Me.Text = Title
            Me.Icon = DisplayImage
            Me.Key = Key

            Me.m_Data = ItemData

            If Me.Text = "-" Then
                Me.Item = New MenuSeperator
            Else
                Me.Item = New MenuItem(Me.Text, Me.Icon)
            End If

            ' Without a key, the structure's hash code as text becomes the key; either way a
            ' MenuItem gets the key so its Click can report which row was clicked, while
            ' separators keep none.
            If Me.Key = "" Then
                Me.Key = CStr(Me.GetHashCode)
                If Me.Item.GetType Is GetType(MenuItem) Then
                    CType(Me.Item, MenuItem).Key = Me.Key
                End If
            Else
                If Me.Item.GetType Is GetType(MenuItem) Then
                    CType(Me.Item, MenuItem).Key = Me.Key
                End If
            End If

        End Sub

        Public Overrides Function ToString() As String
            Return Me.Text
        End Function

    End Structure

    ''' <summary>
    ''' Keyed, 1-based VB Collection of ItemData values, whose order is the top-to-bottom order of
    ''' rows.
    ''' </summary>
    Private m_ItemData As New Collection

    Public Event ItemClicked(ByVal sender As Object, ByVal Key As String)

    ''' <summary>
    ''' A key already in the Collection makes Add throw before the handler is attached, so keys must
    ''' be unique within the menu.
    ''' </summary>
    Public Overloads Function Add(ByVal Item As ItemData) As ItemData
        Me.m_ItemData.Add(Item, Item.Key)
        If Item.Item.GetType Is GetType(MenuItem) Then
            AddHandler CType(Item.Item, MenuItem).Click, AddressOf MenuForm_ItemClicked
        End If
        Return Item
    End Function

    ''' <summary>
    ''' Index is the 1-based Collection position; the handler is detached first so a removed
    ''' MenuItem no longer hides the form or raises ItemClicked.
    ''' </summary>
    Public Overloads Sub Remove(ByVal Index As Integer)
        If Me.Item(Index).Item.GetType Is GetType(MenuItem) Then
            Dim br As ItemData = Me.Item(Index)
            RemoveHandler CType(br.Item, MenuItem).Click, AddressOf MenuForm_ItemClicked
        End If
        Me.m_ItemData.Remove(Index)
    End Sub

    ''' <summary>
    ''' Returns the live Collection, so entries added through it skip Add and get no Click handler.
    ''' </summary>
    Public ReadOnly Property Items() As Collection
        Get
            Return Me.m_ItemData
        End Get
    End Property

    Public Overloads Sub Clear()
        Dim Count As Integer = Me.m_ItemData.Count
        ' Removes from the end because positions shift down after each removal; with three items
        ' it removes 3, then 2, then 1.
        For i As Integer = Count To 1 Step -1
            Me.Remove(i)
        Next
    End Sub

    ''' <summary>
    ''' Runs for each MenuItem Click wired in Add and looks the entry up by the reported key, so the
    ''' sender passed on is the ItemData, not the clicked control.
    ''' </summary>
    Private Sub MenuForm_ItemClicked(ByVal sender As Object, ByVal Key As String)
        Me.Hide()
        RaiseEvent ItemClicked(Me.Item(Key), Me.Item(Key).Key)
    End Sub

    Default Public ReadOnly Property Item(ByVal Key As String) As ItemData
        Get
            If Not Me.m_ItemData Is Nothing Then Return CType(Me.m_ItemData(Key), ItemData)
        End Get
    End Property

    Default Public ReadOnly Property Item(ByVal Index As Integer) As ItemData
        Get
            If Not Me.m_ItemData Is Nothing Then Return CType(Me.m_ItemData(Index), ItemData)
        End Get
    End Property

    ''' <summary>
    ''' A 2-pixel-high row whose 1-pixel label is anchored left and right, so the line stretches
    ''' with the row's width.
    ''' </summary>
    Public Class MenuSeperator
        Inherits System.Windows.Forms.Control

        Friend WithEvents lblSep As System.Windows.Forms.Label

        Private Sub InitializeComponent()
            Me.SuspendLayout()
            '
            'lblSep
            '
            Me.lblSep = New System.Windows.Forms.Label
            Me.lblSep.Name = "lblSep"
            Me.lblSep.Size = New System.Drawing.Size(392, 1)
            Me.lblSep.Anchor = CType(System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
            Me.lblSep.Location = New System.Drawing.Point(1, 0)
            Me.lblSep.BackColor = System.Drawing.SystemColors.ActiveBorder
            '
            'MenuSeperator
            '
            Me.Height = 2
            Me.Width = 392
            Me.Controls.Add(Me.lblSep)
            Me.ResumeLayout()
        End Sub

        Public Sub New()
            MyBase.New()

            'This call is required by the Windows Form Designer.
            InitializeComponent()

            'Add any initialization after the InitializeComponent() call
        End Sub

    End Class

    Private Sub MenuForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.UpdateLayout()
    End Sub

    ''' <summary>
    ''' Layout runs before showing so the form appears at its final size, and TopMost keeps it above
    ''' other windows.
    ''' </summary>
    Public Sub Show(ByVal Position As Point)

        Me.Location = Position

        Me.UpdateLayout()

        MyBase.Show()

        Me.TopMost = True

    End Sub

    Public Sub UpdateLayout()

        ' With no items the form is only made transparent, because the steps below read item 1 and
        ' the last control. With items it is made opaque again.
        If Me.m_ItemData.Count = 0 Then
            Me.Opacity = 0
            Exit Sub
        End If
        Me.Opacity = 1

        Me.Height = 0
        Me.Width = 0

        Dim YPos As Integer = 0
        Dim dWidth As Integer = CInt(Me.m_ItemData(1).Item.Width)

        Me.SuspendLayout()
        Me.Controls.Clear()

        ' Items are followed by a 4-pixel gap and separators by 2: a MenuItem of height 20, a
        ' separator and another MenuItem of height 20 get tops 0, 24 and 28. The form is then 48
        ' high, with no gap below the last row, and as wide as the first entry's control.
        For i As Integer = 1 To Me.m_ItemData.Count
            Me.m_ItemData(i).Item.Left = 0
            Me.m_ItemData(i).Item.Top = YPos
            If Me.m_ItemData(i).Item.GetType Is GetType(MenuItem) Then
                YPos += Me.m_ItemData(i).Item.Height + 4
            ElseIf Me.m_ItemData(i).Item.GetType Is GetType(MenuSeperator) Then
                YPos += Me.m_ItemData(i).Item.Height + 2
            End If
        Next

        ' Controls are added in Collection order, so the last control is the last row and its
        ' bottom edge sets the form height.
        Me.Controls.AddRange(Me.ItemControls)

        Me.Height = Me.Controls(Me.Controls.Count - 1).Height + Me.Controls(Me.Controls.Count - 1).Top
        Me.Width = dWidth

        Me.ResumeLayout()
    End Sub

    ''' <summary>
    ''' Copies the 1-based Collection into a 0-based array for AddRange; with no items it returns
    ''' Nothing.
    ''' </summary>
    Private ReadOnly Property ItemControls() As System.Windows.Forms.Control()
        Get
            Dim rv() As Windows.Forms.Control = Nothing
            If Me.Items.Count > 0 Then
                ReDim rv(Me.Items.Count - 1)

                For i As Integer = 1 To Me.Items.Count
                    rv(i - 1) = Me.Item(i).Item
                Next

            End If

            Return rv
        End Get
    End Property

    ''' <summary>
    ''' Hiding on both LostFocus and Deactivate closes the menu once the user moves to another
    ''' control or window.
    ''' </summary>
    Private Sub MenuForm_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.LostFocus
        Me.Hide()
    End Sub

    Private Sub MenuForm_Deactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Deactivate
        Me.Hide()
    End Sub


#End Region


End Class
