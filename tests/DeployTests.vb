Imports System.IO

''' <summary>
''' Ties each deployment test to the admin's menu path through RunSidebar and RunCustomDialog.
''' Inherits TestFolder, so it runs in a fresh working folder that Dispose removes.
''' </summary>
Public Class DeployTests
    Inherits TestFolder

    ''' <summary>
    ''' Target sits under the test's own temporary folder. Nothing creates it in the first test, so
    ''' that deploy is refused; in the second test, StartServer creates it first.
    ''' </summary>
    Private ReadOnly Target As String = Folder & "deploy"

    ''' <summary>
    ''' As the admin: Custom..., Padding 9 in the grid, then Deploy, with Fill working the
    ''' deployment dialog.
    ''' </summary>
    Private Shared Sub Deploy(ByVal Fill As Action(Of DeploymentDialog))
        ' The calls nest: RunSidebar shows the sidebar and RunCustomDialog opens Custom... inside
        ' it. Padding 9 set here is the value the deployed settings.cfg is later checked for.
        RunSidebar(Sub(gui)
                       RunCustomDialog(gui, Sub(dialog, props)
                                                props.Padding = 9
                                                ' This must be registered before the click, because
                                                ' Deploy_Button shows the deployment dialog modally
                                                ' and does not return until it closes. The WhenOpen
                                                ' timer, ticking inside that modal loop, is what
                                                ' reaches Fill.
                                                WhenOpen(Function(f) TypeOf f Is DeploymentDialog, Sub(f) Fill(CType(f, DeploymentDialog)))
                                                dialog.Deploy_Button.PerformClick()
                                            End Sub)
                   End Sub)
    End Sub

    Private Shared Function Offered(ByVal d As DeploymentDialog) As String
        ' Joins the URL and folder the dialog offers when it opens, so a dialog with both fields
        ' empty reads as " ".
        Return d.txtUpdateURL.Text & " " & d.txtFolderName.Text
    End Function

    <Fact>
    Public Sub DeployRefusesAMissingFolderAndCancelDeploysNothing()
        ' The tests tie an empty isadmin.install in the working folder to an admin run, in which
        ' Deploy is offered.
        File.WriteAllText("isadmin.install", "")
        Dim seen As String = Nothing
        Deploy(Sub(d)
                   d.txtFolderName.Text = Target
                   d.txtUpdateURL.Text = "http://127.0.0.1:1/"
                   d.ckDeploySettings.Checked = True
                   ' Registered before OK because OK shows the refusal box modally. refusal()
                   ' returns its text once it has been answered, which has happened by the time
                   ' PerformClick returns.
                   Dim refusal As Func(Of String) = AnswerMessageBox("Invalid Directory", "OK")
                   d.OK_Button.PerformClick()
                   ' Visible being True shows the deployment dialog stays open after a refused
                   ' folder, so Cancel is still there to click.
                   seen = refusal() & " " & d.Visible
                   d.Cancel_Button.PerformClick()
               End Sub)

        Assert.Equal("Invalid Deployment Location. True", seen)
        Assert.False(File.Exists("cyvofen.sidebar.manifest"))
        Assert.Null(LoadSettings().GetSetting("DeployDir"))
    End Sub

    <Fact>
    Public Sub DeployWritesAnUpdateThatAnInstalledUserCopyFollows()
        File.WriteAllText("isadmin.install", "")
        ' The deployed copy of cyvofen.sidebar.exe is compared byte for byte with the one in the
        ' working folder, so the built program is put there first.
        CopyProgram(Folder)
        Dim requests As New List(Of String)
        ' StartServer creates Target and serves it. Requests collects every line the server
        ' prints, across both servers in this test.
        Dim url As String = StartServer(Target, requests)
        Dim seen As New List(Of String)
        Dim message As Func(Of String) = Nothing
        ' The same Fill is used for both deploys. seen records what the dialog offers each time,
        ' and message is reassigned so that message() reads the latest box.
        Dim fill As Action(Of DeploymentDialog) = Sub(d)
                                                      seen.Add(Offered(d))
                                                      d.txtFolderName.Text = Target
                                                      d.txtUpdateURL.Text = url
                                                      d.ckDeploySettings.Checked = True
                                                      d.ckDeployApplication.Checked = True
                                                      message = AnswerMessageBox("Deployment successful", "OK")
                                                      d.OK_Button.PerformClick()
                                                  End Sub
        Deploy(fill)

        ' The reported folder carries a trailing backslash, and the same form is stored as
        ' DeployDir.
        Assert.Equal("Version 1.0 files successfully deployed to " & Target & "\", message())
        Dim deployed As New DataSet
        deployed.ReadXml(Target & "/cyvofen.sidebar.manifest")
        Assert.Equal("1.0 " & url, deployed.Tables("versions").Rows(0)(0) & " " & deployed.Tables("DownloadLocations").Rows(0)(0))
        ' Sorting descending fixes the row order whatever the manifest's order: "settings.cfg ./"
        ' comes before "cyvofen.sidebar.exe ./" because 's' > 'c'.
        Assert.Equal("settings.cfg ./|cyvofen.sidebar.exe ./", String.Join("|", deployed.Tables("Files").Rows.Cast(Of DataRow).Select(Function(r) r(0) & " " & r(1)).OrderByDescending(Function(r) r)))
        Assert.Equal(File.ReadAllBytes("cyvofen.sidebar.exe"), File.ReadAllBytes(Target & "/cyvofen.sidebar.exe"))
        Assert.Contains("<Value>9</Value>", File.ReadAllText(Target & "/settings.cfg"))
        Assert.True(File.Exists("cyvofen.sidebar.manifest"))
        Assert.Equal(Target & "\", LoadSettings().GetSetting("DeployDir"))

        ' A user installs from the folder.
        Dim user As String = Folder & "user/"
        CopyProgram(user)
        StartGroup(user, "cyvofen.sidebar.exe " & Target & "/cyvofen.sidebar.manifest")
        ' At least five lines are needed: the server's "Serving" line plus at least four request
        ' lines, together with the .dat file the install writes.
        Assert.True(WaitUntil(Function() File.Exists(user & "cyvofen.sidebar.dat") And requests.Count >= 5))

        ' Deploys went on to 1.9; the next one, at a new URL, is 1.10, and the user's copy follows.
        File.WriteAllText("cyvofen.sidebar.manifest", File.ReadAllText("cyvofen.sidebar.manifest").Replace(">1.0<", ">1.9<"))
        Dim firstUrl As String = url
        ' A second server on a new port serves the same folder; the first keeps running until
        ' Dispose, so the user's installed URL still answers.
        url = StartServer(Target, requests)
        Deploy(fill)

        ' 1.9 goes to 1.10, not 2.0 or 1.91. The part after the dot is counted up as a whole
        ' number.
        Assert.Equal("Version 1.10 files successfully deployed to " & Target & "\", message())
        ' The first deploy offered empty fields (" "); the second offered the first URL and the
        ' saved DeployDir.
        Assert.Equal(New String() {" ", firstUrl & " " & Target & "\"}, seen)
        For Each manifest As String In New String() {"cyvofen.sidebar.manifest", Target & "/cyvofen.sidebar.manifest"}
            Assert.Contains("<version>1.10</version>", File.ReadAllText(manifest))
            Assert.Contains("<Download0>" & url & "</Download0>", File.ReadAllText(manifest))
        Next
        ' Started with no argument, the user's copy checks for an update itself. The update it
        ' follows is the 1.10 manifest now in Target.
        StartGroup(user, "cyvofen.sidebar.exe")
        Assert.True(WaitUntil(Function() File.ReadAllText(user & "cyvofen.sidebar.manifest").Contains("<version>1.10</version>")))
    End Sub
End Class
