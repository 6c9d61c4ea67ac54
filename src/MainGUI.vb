' Runs a small always-on-top window holding one button; a left click lists each process whose main
' window title is not empty in a popup menu beside the button, and picking an entry hands its
' stored window handle and process id to WindowsAPI.ToggleTopMost. Load fills in missing settings
' with defaults, chooses the button image and places the window. After that, UpdatePosition
' handles mySettings.PositionChanged; the dock menu handlers only set mySettings.Position. Each
' UpdatePosition pass resizes and places the form, sets its opacity, redraws the button and
' creates or removes the startup shortcut. The process list is rebuilt from scratch on every left
' click.
Imports System.Runtime.InteropServices
Imports System.IO

Public Class MainGUI

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' WithEvents lets UpdatePosition attach to PositionChanged through a Handles clause. The
    ''' instance is created with the form, so it already exists when Load reads from it.
    ''' </summary>
    Private WithEvents mySettings As New Settings
    Public ReadOnly Property Settings() As Settings
        Get
            Return Me.mySettings
        End Get
    End Property

    ''' <summary>
    ''' Holds SwitchableApplication values in menu order, so an entry's index is also the menu key
    ''' that MenuItem_Click turns back into a position.
    ''' </summary>
    Private CurPrograms As New ArrayList
    ''' <summary>
    ''' -1 means no entry has been stepped to yet; the first click that finds programs moves it to
    ''' 0.
    ''' </summary>
    Private CurProgram As Integer = -1
    Private ButtonImage As Image
    ''' <summary>
    ''' This is a value type, so code receives copies. StripIE must return the changed copy, and
    ''' LoadCurPrograms assigns that result back.
    ''' </summary>
    Private Structure SwitchableApplication
        Dim ApplicationName As String
        Dim ApplicationID As Integer
        Dim ApplicationHandle As IntPtr
        Dim ApplicationIcon As Bitmap
    End Structure
#Region " Others "
    ''' <summary>
    ''' Each default is written only when GetSetting returns Nothing, so stored values survive every
    ''' start. The position is read back after 0 is written, so both branches cast the same stored
    ''' value to Settings.WindowPosition.
    ''' </summary>
    Private Sub MainGUI_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        mySettings.LoadSettings()
        If mySettings.GetSetting("WindowPosition") Is Nothing Then
            mySettings.SaveSetting("WindowPosition", 0)
            Me.mySettings.Position = CType(mySettings.GetSetting("WindowPosition"), Settings.WindowPosition)
        Else
            Me.mySettings.Position = CType(mySettings.GetSetting("WindowPosition"), Settings.WindowPosition)
        End If

        If mySettings.GetSetting("AdminEnabled") Is Nothing Then
            mySettings.SaveSetting("AdminEnabled", True)
        End If
        If mySettings.GetSetting("AdminLaunchOnStartup") Is Nothing Then
            mySettings.SaveSetting("AdminLaunchOnStartup", False)
        End If
        If mySettings.GetSetting("DisableUpdates") Is Nothing Then
            mySettings.SaveSetting("DisableUpdates", False)
        End If

        If mySettings.GetSetting("CustomImage") Is Nothing Then
            mySettings.SaveSetting("CustomImage", "")
        End If

        If mySettings.GetSetting("CustomDockTop") Is Nothing Then
            mySettings.SaveSetting("CustomDockTop", 0)
        End If
        If mySettings.GetSetting("CustomDockLeft") Is Nothing Then
            mySettings.SaveSetting("CustomDockLeft", 0)
        End If
        If mySettings.GetSetting("CustomWidth") Is Nothing Then
            mySettings.SaveSetting("CustomWidth", 48)
        End If
        If mySettings.GetSetting("CustomHeight") Is Nothing Then
            mySettings.SaveSetting("CustomHeight", 48)
        End If
        If mySettings.GetSetting("CustomPadding") Is Nothing Then
            mySettings.SaveSetting("CustomPadding", 5)
        End If
        ' An empty CustomImage falls back to the form's own icon. Any other value is treated as an
        ' image file path, and Image.FromFile throws if that file is missing or unreadable.
        If mySettings.GetSetting("CustomImage") = "" Then
            ButtonImage = Me.Icon.ToBitmap
        Else
            ButtonImage = Image.FromFile(mySettings.GetSetting("CustomImage"))
        End If

        ' These sizes are provisional; the UpdatePosition call at the end replaces them with
        ' CustomWidth and CustomHeight.
        Me.Width = 48
        Me.Height = 48
        btStartMenu.Dock = DockStyle.Fill

        ' The right-click admin menu comes from this ContextMenu, which is why MouseDown acts only
        ' on the left button.
        btStartMenu.ContextMenu = adminMenu
        Me.Text = ""
        Me.TopMost = True

        ' Calling UpdatePosition directly, not only through PositionChanged, means the now-chosen
        ' ButtonImage is drawn and the size settings are applied once all defaults exist.
        UpdatePosition(mySettings.Position)
    End Sub
#End Region

#Region " Start Menu "
    Private Sub btStartMenu_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles btStartMenu.MouseDown
        If e.Button <> Windows.Forms.MouseButtons.Left Then Exit Sub
        Me.Cursor = Cursors.WaitCursor
        Me.SuspendLayout()
        Call LoadCurPrograms()

        ' Advances the step index once per click and wraps it. With 3 programs and CurProgram at 2
        ' it becomes 3, which exceeds Count - 1 = 2, so it resets to 0. With no programs it keeps
        ' its value.
        If CurProgram >= 0 And CurPrograms.Count > 0 Then
            CurProgram += 1
        ElseIf CurPrograms.Count > 0 Then
            CurProgram = 0
        End If
        If CurProgram > CurPrograms.Count - 1 Then
            CurProgram = 0
        End If
        ' Nothing is shown when the list is empty. Otherwise the menu has one entry per program
        ' keyed by its index, then a separator, then a disabled title entry keyed "Logo".
        If CurPrograms.Count > 0 Then
            Dim menu As MenuForm = New MenuForm
            For k As Integer = 0 To CurPrograms.Count - 1
                menu.Add(New MenuForm.ItemData(CurPrograms(k).ApplicationName, CurPrograms(k).ApplicationIcon, CStr(k), Nothing))
            Next
            AddHandler menu.ItemClicked, AddressOf MenuItem_Click
            menu.Add(New MenuForm.ItemData("-", Nothing, "", Nothing))
            menu.Add(New MenuForm.ItemData("CyvoFen Recipe Viewer – Sidebar", PictureBox1.Image, "Logo", Nothing))
            Dim logo As MenuForm.ItemData = menu("Logo")
            logo.Item.Enabled = False
            menu.UpdateLayout()
            ' Each case opens the menu on the side facing the screen's interior. For TopRight with
            ' Left = 1000 and a 200-wide menu, the menu opens at x = 800, so its right edge meets
            ' the button. The Bottom cases align the bottom edges of the menu and the button.
            Select Case mySettings.Position
                Case Settings.WindowPosition.TopLeft
                    menu.Show(New Point(Me.Width + Me.Left, Me.Top))
                Case Settings.WindowPosition.TopRight
                    menu.Show(New Point(Me.Left - menu.Width, Me.Top))
                Case Settings.WindowPosition.BottomLeft
                    menu.Show(New Point(Me.Width + Me.Left, Me.Top + Me.Height - menu.Height))
                Case Settings.WindowPosition.BottomRight
                    menu.Show(New Point(Me.Left - menu.Width, Me.Top + Me.Height - menu.Height))
                Case Settings.WindowPosition.Custom
                    menu.Show(New Point(Me.Width + Me.Left, Me.Top))
            End Select
        End If


        Me.ResumeLayout()
        Me.Cursor = Cursors.Default
    End Sub

    Private Sub MenuItem_Click(ByVal sender As Object, ByVal key As String)
        'Launch the application.
        Dim ProcessID As Integer = key

        ' key is the index string produced by CStr(k). An index below CurPrograms.Count selects
        ' that entry, whose handle and process id are passed on with True.
        If ProcessID > -1 Then
            If CurPrograms.Count > 0 And ProcessID < CurPrograms.Count Then
                WindowsAPI.ToggleTopMost(CurPrograms(ProcessID).ApplicationHandle, CurPrograms(ProcessID).ApplicationID, True)
            ElseIf ProcessID >= CurPrograms.Count Then
                Select Case ProcessID - CurPrograms.Count
                    Case 0
                    Case 1
                End Select
            End If
        End If
    End Sub

    Private Sub mnuExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuExit.Click
        Me.Close()
    End Sub

#End Region


    ''' <summary>
    ''' Placement is done by UpdatePosition, which handles mySettings.PositionChanged.
    ''' </summary>
    Private Sub mnuDockTopLeft_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuDockTopLeft.Click
        mySettings.Position = Settings.WindowPosition.TopLeft
    End Sub

    Private Sub mnuDockTopRight_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuDockTopRight.Click
        mySettings.Position = Settings.WindowPosition.TopRight
    End Sub

    Private Sub mnuDockBottomLeft_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuDockBottomLeft.Click
        mySettings.Position = Settings.WindowPosition.BottomLeft
    End Sub

    Private Sub mnuDockBottomRight_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuDockBottomRight.Click
        mySettings.Position = Settings.WindowPosition.BottomRight
    End Sub

    ''' <summary>
    ''' Passes the dialog a snapshot of the current placement and admin settings along with the form
    ''' itself. Any exception from ShowDialog is swallowed, so the sidebar keeps running.
    ''' </summary>
    Private Sub mnuCustom_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuCustom.Click
        Dim Currently As SetupProperties = New SetupProperties
        Currently.DockingPosition = mySettings.Position
        Currently.Location = Me.Location
        Currently.Size = Me.Size
        Currently.Padding = CInt(mySettings.GetSetting("CustomPadding"))
        Currently.Enabled = mySettings.GetSetting("AdminEnabled")
        Currently.LaunchOnStartup = mySettings.GetSetting("AdminLaunchOnStartup")
        Dim Setup As CustomDockDialog = New CustomDockDialog(Currently, Me)
        Try
            Setup.ShowDialog(Me)
        Catch
        End Try
        Setup = Nothing
    End Sub

#Region " Code "

    ''' <summary>
    ''' Corners are offset inward by CustomPadding. For example, with a 1920x1040 working area, a
    ''' 48x48 size and padding 5, BottomRight gives Top = 1040 - 48 - 5 = 987 and Left = 1920 - 48 -
    ''' 5 = 1867. Custom ignores padding and uses the stored coordinates.
    ''' </summary>
    Private Sub UpdatePosition(ByVal NewPosition As Settings.WindowPosition) Handles mySettings.PositionChanged
        Dim padding As Integer
        padding = mySettings.GetSetting("CustomPadding")
        Me.Width = mySettings.GetSetting("CustomWidth")
        Me.Height = mySettings.GetSetting("CustomHeight")
        Select Case NewPosition
            Case Settings.WindowPosition.TopLeft
                Me.Top = (0 + padding)
                Me.Left = (0 + padding)
            Case Settings.WindowPosition.TopRight
                Me.Top = (0 + padding)
                Me.Left = (Screen.PrimaryScreen.WorkingArea.Width - Me.Width - padding)
            Case Settings.WindowPosition.BottomLeft
                Me.Top = (Screen.PrimaryScreen.WorkingArea.Height - Me.Height - padding)
                Me.Left = (0 + padding)
            Case Settings.WindowPosition.BottomRight
                Me.Top = (Screen.PrimaryScreen.WorkingArea.Height - Me.Height - padding)
                Me.Left = (Screen.PrimaryScreen.WorkingArea.Width - Me.Width - padding)
            Case Settings.WindowPosition.Custom
                Me.Top = CInt(mySettings.GetSetting("CustomDockTop"))
                Me.Left = CInt(mySettings.GetSetting("CustomDockLeft"))
        End Select

        ' The form is made invisible only when neither marker file exists and AdminEnabled is
        ' false. These relative paths resolve against the current working directory.
        If System.IO.File.Exists("isadmin.install") = False And File.Exists("cyvofen.sidebar.manifest") = False Then
            If CBool(mySettings.GetSetting("AdminEnabled")) = False Then
                Me.Opacity = 0
            Else
                Me.Opacity = 100
            End If
        Else
            Me.Opacity = 100
        End If

        ' Load chooses the image after its first position change, which has none to draw yet.
        If ButtonImage IsNot Nothing Then RedrawImage(ButtonImage)
        ' Runs on every position update, so the startup shortcut always follows the
        ' AdminLaunchOnStartup setting.
        UpdateStartup(mySettings.GetSetting("AdminLaunchOnStartup"))
        If mySettings.GetSetting("DisableUpdates") = True Then
            ' File.Delete does not fail when the file is absent. This is the same file tested above.
            File.Delete("cyvofen.sidebar.manifest")
        End If
    End Sub

    ''' <summary>
    ''' When LaunchOnStartup is true, the shortcut is written or overwritten in the user's Startup
    ''' folder. When it is false, the shortcut is deleted and any failure is ignored.
    ''' </summary>
    Private Sub UpdateStartup(ByVal LaunchOnStartup As Boolean)
        Dim startupFolder As String = Environment.GetFolderPath(Environment.SpecialFolder.Startup)

        If LaunchOnStartup Then
            'Make a shortcut!

            Dim wshShortcut As WindowsAPI.ShellShortcut = New WindowsAPI.ShellShortcut(startupFolder + "\CyvoFen Sidebar.lnk")
            ' The target is cyvofen.sidebar.exe in the running executable's folder.
            wshShortcut.Path = System.IO.Path.GetDirectoryName(Application.ExecutablePath) + "\cyvofen.sidebar.exe"
            wshShortcut.IconPath = System.IO.Path.GetDirectoryName(Application.ExecutablePath) + "\cyvofen.sidebar.exe"
            wshShortcut.IconIndex = 0
            wshShortcut.WorkingDirectory = System.IO.Path.GetDirectoryName(Application.ExecutablePath) + "\"
            ' Save it to disk in the startup folder
            wshShortcut.Save()
            wshShortcut = Nothing
        Else
            ' No startup!
            Try
                System.IO.File.Delete(startupFolder + "\CyvoFen Sidebar.lnk")
            Catch d As Exception
            End Try
        End If

    End Sub

    ''' <summary>
    ''' Builds a bitmap the size of the button, which fills the form, and draws the image inset from
    ''' the top-left corner. A 48x48 button gets the image at (4,4) sized 41x41. The old background
    ''' is disposed before being replaced, so repeated redraws release earlier bitmaps.
    ''' </summary>
    Private Sub RedrawImage(ByVal InputImage As Bitmap)
        Dim b As Bitmap
        Dim g As System.Drawing.Graphics
        Dim buttonGraphics As Graphics = Me.btStartMenu.CreateGraphics
        b = New Bitmap(Me.btStartMenu.Width, Me.btStartMenu.Height, buttonGraphics)
        buttonGraphics.Dispose()
        g = Graphics.FromImage(b)
        g.DrawImage(InputImage, 4, 4, b.Width - 7, b.Height - 7)
        g.Dispose()
        If btStartMenu.BackgroundImage IsNot Nothing Then btStartMenu.BackgroundImage.Dispose()
        btStartMenu.BackgroundImage = b
    End Sub

    ''' <summary>
    ''' Each listed process is disposed after its data is copied, whether it was added or skipped.
    ''' </summary>
    Private Sub LoadCurPrograms()
        CurPrograms.Clear()
        For Each prog As System.Diagnostics.Process In Process.GetProcesses()
            If prog.MainWindowTitle = "" Then
                GoTo Skip
            End If
            Dim winProcess As SwitchableApplication = Nothing
            winProcess.ApplicationName = prog.MainWindowTitle
            winProcess.ApplicationHandle = prog.MainWindowHandle
            Try
                ' Reading MainModule can throw for processes this one cannot inspect. Any failure
                ' falls back to the form's icon.
                winProcess.ApplicationIcon = WindowsAPI.IconExtraction.ExtractLargeIcon(prog.MainModule.FileName, 0).ToBitmap()
            Catch ex As Exception
                winProcess.ApplicationIcon = Me.Icon.ToBitmap
            End Try
            winProcess.ApplicationID = prog.Id
            winProcess = StripIE(winProcess)
            ' Only for processes with this exact name, the handle may be replaced by CheckQSR.
            If prog.ProcessName = "Kds" Then
                winProcess.ApplicationHandle = CheckQSR(prog.MainWindowHandle)
            End If
            CurPrograms.Add(winProcess)
Skip:
            prog.Dispose()
        Next
    End Sub
    ''' <summary>
    ''' IndexOf &gt; 0 requires the text to appear after the first character, so a title that starts
    ''' with it is left unchanged. Matching entries get the form's icon, and the browser suffix is
    ''' removed from the title.
    ''' </summary>
    Private Function StripIE(ByVal prog As SwitchableApplication) As SwitchableApplication
        If prog.ApplicationName.IndexOf("Internet Explorer") > 0 Then
            prog.ApplicationIcon = Me.Icon.ToBitmap
            prog.ApplicationName = prog.ApplicationName.Replace(" - Windows Internet Explorer", "")
            prog.ApplicationName = prog.ApplicationName.Replace(" - Microsoft Internet Explorer", "")
        End If
        Return prog
    End Function
    ''' <summary>
    ''' Keeps the given handle unless WindowsAPI.GetDotNetWindowHandle returns a nonzero one, which
    ''' then replaces it.
    ''' </summary>
    Private Function CheckQSR(ByVal hwnd As IntPtr) As IntPtr
        Dim Returnval As IntPtr = hwnd
        Dim DNHwnd As IntPtr = WindowsAPI.GetDotNetWindowHandle(Returnval, "")
        If DNHwnd.ToInt32 <> 0 Then
            Returnval = DNHwnd
        End If
        Return Returnval
    End Function

#End Region

End Class
