''' <summary>
''' A settings dialog edits a SetupProperties object through a property grid and writes its size,
''' location, padding and flags to the main window's Settings on Apply or OK. For admin users it
''' also offers deployment: files are copied to a chosen folder along with an update manifest. The
''' manifest's version and download location are read from, and written back to, a local manifest
''' file. Non-admin users get a one-way checkbox that turns auto updates off.
''' </summary>
Public Class CustomDockDialog
    Dim m_Properties As SetupProperties
    Dim m_MainGUI As MainGUI

    Sub New(ByVal Properties As SetupProperties, ByVal Parent As MainGUI)

        'Required for designer
        InitializeComponent()

        ' Only admins see the deploy button; everyone else sees the auto-update checkbox in the
        ' cases below.
        Deploy_Button.Visible = Startup.IsAdmin
        Me.m_Properties = Properties
        Me.m_MainGUI = Parent
        PropertyGrid1.SelectedObject = Me.m_Properties

        ' Checkbox cases: a non-admin on a deployed install with updates on gets an unchecked box.
        ' A non-admin with updates already off gets a locked, checked box. Everyone else gets no
        ' box.
        If Not Startup.IsAdmin And m_MainGUI.Settings.GetSetting("DisableUpdates") = False And Startup.IsDeployed Then
            ckDisableAutoUpdates.Checked = False
            ckDisableAutoUpdates.Visible = True
        ElseIf Not Startup.IsAdmin And m_MainGUI.Settings.GetSetting("DisableUpdates") = True Then
            ' Disabling before checking keeps the CheckedChanged handler from prompting, since it
            ' only asks when the box is enabled.
            ckDisableAutoUpdates.Enabled = False
            ckDisableAutoUpdates.Checked = True
            ckDisableAutoUpdates.Visible = True
        Else
            ckDisableAutoUpdates.Visible = False
        End If

    End Sub

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        Apply_Button_Click(sender, e)
        Me.Close()
    End Sub

    Private Sub Apply_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Apply_Button.Click
        ' Bad values are clamped before saving. A width of -5 becomes 48, and an X of -10 becomes
        ' 0.
        If m_Properties.Size.Width < 0 Then
            m_Properties.Size = New System.Drawing.Size(48, m_Properties.Size.Height)
        End If

        If m_Properties.Size.Height < 0 Then
            m_Properties.Size = New System.Drawing.Size(m_Properties.Size.Width, 48)
        End If

        If m_Properties.Location.X < 0 Then
            m_Properties.Location = New Point(0, m_Properties.Location.Y)
        End If

        If m_Properties.Location.Y < 0 Then
            m_Properties.Location = New Point(m_Properties.Location.X, 0)
        End If

        ' A window that starts past the working area is pulled back by its own size. With a 1920
        ' wide area and a width of 200, X=1920 becomes 1720.
        If m_Properties.Location.X >= Screen.PrimaryScreen.WorkingArea.Width Then
            m_Properties.Location = New Point(Screen.PrimaryScreen.WorkingArea.Width - m_Properties.Size.Width, m_Properties.Location.Y)
        End If

        If m_Properties.Location.Y >= Screen.PrimaryScreen.WorkingArea.Height Then
            m_Properties.Location = New Point(m_Properties.Location.X, Screen.PrimaryScreen.WorkingArea.Height - m_Properties.Size.Height)
        End If

        m_MainGUI.Settings.SaveSetting("CustomWidth", m_Properties.Size.Width)
        m_MainGUI.Settings.SaveSetting("CustomHeight", m_Properties.Size.Height)
        m_MainGUI.Settings.SaveSetting("CustomDockTop", m_Properties.Location.Y)
        m_MainGUI.Settings.SaveSetting("CustomDockLeft", m_Properties.Location.X)
        m_MainGUI.Settings.SaveSetting("CustomPadding", m_Properties.Padding)
        m_MainGUI.Settings.SaveSetting("AdminEnabled", m_Properties.Enabled)
        m_MainGUI.Settings.SaveSetting("AdminLaunchOnStartup", m_Properties.LaunchOnStartup)

        ' Once saved, the box is disabled so the choice can't be reversed from this dialog.
        If Not Startup.IsAdmin And ckDisableAutoUpdates.Checked = True Then
            m_MainGUI.Settings.SaveSetting("DisableUpdates", True)
            ckDisableAutoUpdates.Enabled = False
        End If

        m_MainGUI.Settings.Position = m_Properties.DockingPosition

        ' For any docking position other than Custom, the main window's current location replaces
        ' the custom coordinates saved above.
        If m_Properties.DockingPosition <> Settings.WindowPosition.Custom Then
            m_Properties.Location = m_MainGUI.Location
            m_MainGUI.Settings.SaveSetting("CustomDockTop", m_Properties.Location.Y)
            m_MainGUI.Settings.SaveSetting("CustomDockLeft", m_Properties.Location.X)
        End If

        PropertyGrid1.Refresh()
    End Sub

    Private Sub Deploy_Button_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Deploy_Button.Click
        Dim Dialog As New DeploymentDialog

        ' Shows the download location from the local manifest, or an empty string if that file
        ' can't be read.
        Dialog.txtUpdateURL.Text = GetUpdateLocation()

        If m_MainGUI.Settings.GetSetting("DeployDir") IsNot Nothing Then
            Dialog.txtFolderName.Text = m_MainGUI.Settings.GetSetting("DeployDir")
        End If

        Try
            Dialog.ShowDialog(Me)
        Catch
        End Try

        If Dialog.OK = True Then
            m_MainGUI.Settings.SaveSetting("DeployDir", Dialog.txtFolderName.Text)

            Dim Manifest As New DataSet("UpdateManifest")
            Manifest.Tables.Add(New DataTable("versions"))
            Manifest.Tables.Item("versions").Columns.Add(New DataColumn("version", GetType(String)))
            ' Passing True also writes the incremented version back into the local manifest, so
            ' the message below reports the new number.
            Manifest.Tables.Item("versions").Rows.Add(New Object() {GetManifestVersion(True)})
            Manifest.Tables.Add(New DataTable("DownloadLocations"))
            Manifest.Tables.Item("DownloadLocations").Columns.Add(New DataColumn("Download0", GetType(String)))

            ' If the user edited the URL, the overload stores the new URL in the local manifest
            ' and returns it.
            If GetUpdateLocation() <> Dialog.txtUpdateURL.Text Then
                Manifest.Tables.Item("DownloadLocations").Rows.Add(New Object() {GetUpdateLocation(Dialog.txtUpdateURL.Text)})
            Else
                Manifest.Tables.Item("DownloadLocations").Rows.Add(New Object() {GetUpdateLocation()})
            End If

            Manifest.Tables.Add(New DataTable("Files"))
            Manifest.Tables.Item("Files").Columns.Add(New DataColumn("Name", GetType(String)))
            Manifest.Tables.Item("Files").Columns.Add(New DataColumn("InstallPath", GetType(String)))

            If Dialog.ckDeployApplication.Checked = True Then
                Manifest.Tables.Item("Files").Rows.Add(New Object() {"cyvofen.sidebar.exe", "./"})
                ' The folder text is concatenated directly, so it must end with a path separator.
                System.IO.File.Copy("./cyvofen.sidebar.exe", Dialog.txtFolderName.Text & "cyvofen.sidebar.exe", True)
            End If

            If Dialog.ckDeploySettings.Checked = True Then
                Manifest.Tables.Item("Files").Rows.Add(New Object() {"settings.cfg", "./"})
                ' Applies the grid values first so the current settings are saved before
                ' settings.cfg is copied.
                Apply_Button_Click(sender, e)
                System.IO.File.Copy("./settings.cfg", Dialog.txtFolderName.Text & "settings.cfg", True)
            End If

            ' A local manifest that already exists was updated in place by the calls above, so it
            ' is only created here when missing.
            If System.IO.File.Exists("cyvofen.sidebar.manifest") = False Then
                Manifest.WriteXml("cyvofen.sidebar.manifest")
            End If
            Manifest.WriteXml(Dialog.txtFolderName.Text & "cyvofen.sidebar.manifest")

            MsgBox("Version " & GetManifestVersion() & " files successfully deployed to " & Dialog.txtFolderName.Text, MsgBoxStyle.Information, "Deployment successful")
        End If
        Dialog.Dispose()
    End Sub

    Private Function GetManifestVersion(Optional ByVal UpdateVersion As Boolean = False) As String
        Dim Xml As New Xml.XmlDocument
        GetManifestVersion = "1.0"

        Try
            ' If the file is missing or unreadable, the exception is swallowed and "1.0" is
            ' returned without any increment.
            Xml.Load("./cyvofen.sidebar.manifest")
            GetManifestVersion = Xml.SelectSingleNode("UpdateManifest/versions/version").InnerText

            If UpdateVersion = True Then
                ' Only the first two dot-separated parts are used, and the minor part is
                ' incremented numerically. For example, "1.4" becomes "1.5" and "1.9" becomes
                ' "1.10".
                GetManifestVersion = GetManifestVersion.Split("."c)(0) & "." & CInt(GetManifestVersion.Split("."c)(1)) + 1
                Xml.SelectSingleNode("UpdateManifest/versions/version").InnerText = GetManifestVersion
                Xml.Save("./cyvofen.sidebar.manifest")
            End If
        Catch ex As Exception
        Finally
            Xml = Nothing
        End Try

    End Function

    Private Function GetUpdateLocation(Optional ByVal NewLocation As String = "") As String
        Dim Xml As New Xml.XmlDocument
        ' If loading fails, the caller's value is returned unchanged, which is an empty string by
        ' default.
        GetUpdateLocation = NewLocation

        Try
            Xml.Load("./cyvofen.sidebar.manifest")
            GetUpdateLocation = Xml.SelectSingleNode("UpdateManifest/DownloadLocations/Download0").InnerText

            If NewLocation <> "" Then
                GetUpdateLocation = NewLocation
                Xml.SelectSingleNode("UpdateManifest/DownloadLocations/Download0").InnerText = NewLocation
                Xml.Save("./cyvofen.sidebar.manifest")
            End If

        Catch ex As Exception
        Finally
            Xml = Nothing
        End Try

    End Function

    Private Sub ckDisableAutoUpdates_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ckDisableAutoUpdates.CheckedChanged
        ' Asks only on a user-driven check of an enabled box. Any answer other than Yes reverts
        ' the box to unchecked.
        If ckDisableAutoUpdates.Checked = True And ckDisableAutoUpdates.Enabled = True Then
            If MsgBox("Are you sure you want to disable auto updates?" & ControlChars.NewLine & "This action can not be undone.", MsgBoxStyle.YesNo Or MsgBoxStyle.Exclamation, "Verify Disable Auto Updates") <> MsgBoxResult.Yes Then
                ckDisableAutoUpdates.Checked = False
            End If
        End If
    End Sub
End Class
