Public Class DeploymentDialog
    Inherits System.Windows.Forms.Form

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    ''' <summary>
    ''' Callers read this after the dialog returns: a form shown as a dialog is not disposed when it
    ''' closes, so its text boxes stay alive.
    ''' </summary>
    Public OK As Boolean = False

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        ' Check to set that this deployment location exists
        If Not System.IO.Directory.Exists(txtFolderName.Text) Then
            MsgBox("Invalid Deployment Location.", MsgBoxStyle.Exclamation Or MsgBoxStyle.OKOnly, "Invalid Directory")
            txtFolderName.Focus()
            txtFolderName.SelectAll()
            Exit Sub
        End If

        ' Add a slash to the end of the path
        If Not txtFolderName.Text.EndsWith("\") Then
            ' Guarantees a trailing backslash so callers can append file names directly.
            txtFolderName.Text &= "\"
        End If

        OK = True
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        OK = False
        Me.Hide()
    End Sub

    Private Sub btBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btBrowse.Click
        Dim fBrowse As New FolderBrowserDialog

        fBrowse.SelectedPath = "./"
        fBrowse.Description = "Please select a deployment path."

        If fBrowse.ShowDialog = DialogResult.Cancel Then Exit Sub
        ' Appends the backslash here so the OK check finds it already present.
        txtFolderName.Text = fBrowse.SelectedPath & "\"
    End Sub
End Class
