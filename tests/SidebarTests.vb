Imports System.IO

Public Class SidebarTests
    Inherits TestFolder

    ''' <summary>
    ''' Read once when the class loads. The expected points below take Width and Height as the far
    ''' edges.
    ''' </summary>
    Private Shared ReadOnly Area As Rectangle = Screen.PrimaryScreen.WorkingArea

    <Fact>
    Public Sub SecondStartDocksAtStoredCornerWithStoredSizeAndPadding()
        ' The first run stores a width of 60, padding 10 and BottomRight; the second reads them
        ' back. Height stays 48, giving x = Area.Width - 60 - 10 and y = Area.Height - 48 - 10.
        RunSidebar(Sub(gui)
                       gui.Settings.SaveSetting("CustomWidth", 60)
                       gui.Settings.SaveSetting("CustomPadding", 10)
                       gui.Settings.Position = Settings.WindowPosition.BottomRight
                   End Sub)
        Dim bounds As Rectangle
        RunSidebar(Sub(gui) bounds = gui.Bounds)

        Assert.Equal(New Rectangle(Area.Width - 60 - 10, Area.Height - 48 - 10, 60, 48), bounds)
        Assert.Equal("3", LoadSettings().GetSetting("WindowPosition"))
    End Sub

    <Fact>
    Public Sub EnabledFalseHidesOnlyAUserCopyThatIsNeitherAdminNorDeployed()
        Dim opacity As New List(Of Double)
        ' Only the first run saves AdminEnabled False. The runs that follow are a plain user
        ' (opacity 0), an admin (1) and a copy with a manifest (1).
        RunSidebar(Sub(gui) gui.Settings.SaveSetting("AdminEnabled", False))
        RunSidebar(Sub(gui) opacity.Add(gui.Opacity))
        File.WriteAllText("isadmin.install", "")
        RunSidebar(Sub(gui) opacity.Add(gui.Opacity))
        File.Delete("isadmin.install")
        ' Only the manifest file's presence is needed here; a bare root element is enough.
        File.WriteAllText("cyvofen.sidebar.manifest", "<UpdateManifest />")
        RunSidebar(Sub(gui) opacity.Add(gui.Opacity))

        Assert.Equal(New Double() {0, 1, 1}, opacity)
    End Sub

    <Fact>
    Public Sub DockMenuMovesToEachPaddedCornerAndSavesIt()
        Dim seen As New List(Of String)
        RunSidebar(Sub(gui)
                       ' Default size 48 and padding 5 put the far edge at Area.Width - 48 - 5 =
                       ' Area.Width - 53. The corners are saved as 1, 2, 3 and 0 in the order
                       ' clicked.
                       For Each item As System.Windows.Forms.MenuItem In New System.Windows.Forms.MenuItem() {gui.mnuDockTopRight, gui.mnuDockBottomLeft, gui.mnuDockBottomRight, gui.mnuDockTopLeft}
                           item.PerformClick()
                           ' Each LoadSettings reads the file afresh, so this shows each click is
                           ' saved at once.
                           seen.Add(gui.Location.ToString & " " & LoadSettings().GetSetting("WindowPosition"))
                       Next
                   End Sub)

        Assert.Equal(New String() {
            New Point(Area.Width - 53, 5).ToString & " 1",
            New Point(5, Area.Height - 53).ToString & " 2",
            New Point(Area.Width - 53, Area.Height - 53).ToString & " 3",
            New Point(5, 5).ToString & " 0"}, seen)
    End Sub

    <Fact>
    Public Sub CustomDialogOffersCurrentValuesAndSavesThemClamped()
        ' This is an admin run, so the offered values are the defaults and the Deploy button
        ' shows.
        File.WriteAllText("isadmin.install", "")
        Dim offered As String = Nothing
        Dim deployShown As Boolean
        Dim bounds As Rectangle
        RunSidebar(Sub(gui)
                       RunCustomDialog(gui, Sub(dialog, props)
                                                offered = String.Join(" ", props.DockingPosition, props.Location, props.Size, props.Padding, props.Enabled, props.LaunchOnStartup)
                                                deployShown = dialog.Deploy_Button.Visible
                                                props.DockingPosition = Settings.WindowPosition.Custom
                                                ' Width -1 falls back to 48 while height 60 is kept.
                                                props.Size = New Size(-1, 60)
                                                ' Location (-10, 5000) is pulled onto the working
                                                ' area: x becomes 0 and y becomes Area.Height - 60,
                                                ' the lowest top that still shows the whole 60-high
                                                ' window.
                                                props.Location = New Point(-10, 5000)
                                                props.Padding = 7
                                                ' For an admin, Enabled is saved as AdminEnabled,
                                                ' and the launch flag is saved as
                                                ' AdminLaunchOnStartup.
                                                props.Enabled = False
                                            End Sub)
                       bounds = gui.Bounds
                   End Sub)

        Assert.Equal(String.Join(" ", Settings.WindowPosition.TopLeft, New Point(5, 5), New Size(48, 48), 5, True, False), offered)
        Assert.True(deployShown)
        Assert.Equal(New Rectangle(0, Area.Height - 60, 48, 60), bounds)
        Dim s As Settings = LoadSettings()
        Assert.Equal(Settings.WindowPosition.Custom, s.Position)
        Assert.Equal("7", s.GetSetting("CustomPadding"))
        Assert.Equal("False", s.GetSetting("AdminEnabled"))
        Assert.Equal("False", s.GetSetting("AdminLaunchOnStartup"))
    End Sub

    <Fact>
    Public Sub CustomDialogForACornerSavesTheWindowLocationAndHidesDeployForAUser()
        ' Starts True so that a False afterwards shows the dialog really hid Deploy for a user,
        ' with no isadmin.install present.
        Dim deployShown As Boolean = True
        RunSidebar(Sub(gui)
                       RunCustomDialog(gui, Sub(dialog, props)
                                                deployShown = dialog.Deploy_Button.Visible
                                                props.DockingPosition = Settings.WindowPosition.TopRight
                                                ' Height -5 falls back to 48.
                                                props.Size = New Size(60, -5)
                                                ' Ignored for a corner: the saved dock point is the
                                                ' docked window's, Area.Width - 60 - 5 = Area.Width
                                                ' - 65 across and 5 down.
                                                props.Location = New Point(100, 100)
                                            End Sub)
                   End Sub)

        Assert.False(deployShown)
        Dim s As Settings = LoadSettings()
        Assert.Equal(Settings.WindowPosition.TopRight, s.Position)
        Assert.Equal("60 48", s.GetSetting("CustomWidth") & " " & s.GetSetting("CustomHeight"))
        Assert.Equal((Area.Width - 65) & " 5", s.GetSetting("CustomDockLeft") & " " & s.GetSetting("CustomDockTop"))
    End Sub

    <Fact>
    Public Sub LeftClickOpensTaskMenuBesideTheButtonAwayFromTheEdge()
        Dim found As New List(Of String)
        RunSidebar(Sub(gui)
                       For Each corner As Settings.WindowPosition In New Settings.WindowPosition() {
                               Settings.WindowPosition.TopLeft, Settings.WindowPosition.TopRight,
                               Settings.WindowPosition.BottomLeft, Settings.WindowPosition.BottomRight}
                           gui.Settings.Position = corner
                           ' A left press at (20, 20) on the button opens a MenuForm; Last picks
                           ' the newest one.
                           Raise(gui.btStartMenu, "OnMouseDown", New MouseEventArgs(MouseButtons.Left, 1, 20, 20, 0))
                           Dim menu As MenuForm = Application.OpenForms.OfType(Of MenuForm).Last
                           ' The menu is placed with the width it has before it is shown: that of an
                           ' entry as designed, before Mono scales the shown form to its own font.
                           Dim expected As New Point(If(corner Mod 2 = 0, gui.Right, gui.Left - New MenuItem().Width),
                                                     If(corner < 2, gui.Top, gui.Bottom - menu.Height))
                           Dim n As Integer = menu.Items.Count
                           Dim keys As New List(Of String)
                           ' Entries 1 to n-2 must carry keys "0" to "n-3" in order. Entry n-1 is
                           ' the separator, and entry n is the disabled Logo entry with the title.
                           For i As Integer = 1 To n - 2
                               keys.Add(menu(i).Key)
                           Next
                           ' Every check is folded into one string per corner, so a failing
                           ' Assert.All shows the whole row.
                           found.Add(String.Join("|", menu.Location = expected, n >= 2,
                                                 String.Join(",", keys) = String.Join(",", Enumerable.Range(0, n - 2)),
                                                 TypeOf menu(n - 1).Item Is MenuForm.MenuSeperator,
                                                 menu(n).Key, menu(n).Text, menu(n).Item.Enabled))
                           ' Closed so that the next corner's Last finds the new menu.
                           menu.Close()
                       Next
                   End Sub)

        Assert.All(found, Sub(f) Assert.Equal("True|True|True|True|Logo|CyvoFen Recipe Viewer – Sidebar|False", f))
        ' Guards Assert.All, which would also pass on an empty list.
        Assert.Equal(4, found.Count)
    End Sub

    <Fact>
    Public Sub CustomImageStaysOnTheButtonAfterADockChange()
        Using red As New Bitmap(48, 48)
            Graphics.FromImage(red).Clear(Color.Red)
            red.Save("red.png", Imaging.ImageFormat.Png)
        End Using
        ' The path is stored in one run and read in the next. The centre pixel (24, 24) must stay
        ' red after a dock change too.
        RunSidebar(Sub(gui) gui.Settings.SaveSetting("CustomImage", Folder & "red.png"))
        Dim seen As New List(Of Color)
        RunSidebar(Sub(gui)
                       seen.Add(CType(gui.btStartMenu.BackgroundImage, Bitmap).GetPixel(24, 24))
                       gui.mnuDockBottomRight.PerformClick()
                       seen.Add(CType(gui.btStartMenu.BackgroundImage, Bitmap).GetPixel(24, 24))
                   End Sub)

        Assert.Equal(New Integer() {Color.Red.ToArgb, Color.Red.ToArgb}, seen.Select(Function(c) c.ToArgb).ToArray)
    End Sub

    <Fact>
    Public Sub ExitClosesTheSidebar()
        ' Kept outside the lambda so it can be checked after ShowDialog has returned.
        Dim gui As MainGUI = Nothing
        RunSidebar(Sub(g)
                       gui = g
                       g.mnuExit.PerformClick()
                   End Sub)

        Assert.False(gui.Visible)
    End Sub
End Class
