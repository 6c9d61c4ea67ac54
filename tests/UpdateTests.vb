Imports System.IO

Public Class UpdateTests
    Inherits TestFolder

    ''' <summary>
    ''' The server's output handler adds to this list from another thread under SyncLock, so it is
    ''' read under the same lock.
    ''' </summary>
    Private ReadOnly Requests As New List(Of String)
    Private ReadOnly Served As String = Folder & "served/"
    Private ReadOnly App As String = Folder & "app/"

    ''' <summary>
    ''' Matches the request's path and query up to the "&amp;" after the name, so the server's
    ''' "Serving" line and other file names never count.
    ''' </summary>
    Private Function Asked(ByVal Name As String) As Integer
        SyncLock Requests
            Return Requests.Where(Function(r) r.StartsWith("/update.aspx?filename=" & Name & "&")).Count
        End SyncLock
    End Function

    <Fact>
    Public Sub InstallStoresTheManifestDownloadsItsFilesAndOpensTheSidebar()
        Dim url As String = StartServer(Served, Requests)
        ' The served manifest lists both files at "./", and the program is started with its path
        ' as the argument, which installs.
        WriteManifest(Served & "cyvofen.sidebar.manifest", "1.0", url, "./cyvofen.sidebar.exe", "./extra.txt")
        File.Copy(BuildFolder & "cyvofen.sidebar.exe", Served & "cyvofen.sidebar.exe")
        File.WriteAllText(Served & "extra.txt", "extra")
        CopyProgram(App)

        StartGroup(App, "cyvofen.sidebar.exe " & Served & "cyvofen.sidebar.manifest")

        ' settings.cfg appears once the sidebar opens; by then the install has written the .dat
        ' file and fetched each file.
        Assert.True(WaitUntil(Function() File.Exists(App & "settings.cfg")))
        Assert.True(File.Exists(App & "cyvofen.sidebar.dat"))
        Assert.Equal("extra", File.ReadAllText(App & "extra.txt"))
        Assert.Contains("<Download0>" & url & "</Download0>", File.ReadAllText(App & "cyvofen.sidebar.manifest"))
        Assert.Equal(1, Asked("cyvofen.sidebar.exe"))
    End Sub

    <Fact>
    Public Sub StartUpdatesOnceToTheServersVersionAndWritesNothingOutsideTheFolder()
        Dim url As String = StartServer(Served, Requests)
        CopyProgram(App)
        WriteManifest(App & "cyvofen.sidebar.manifest", "1.0", url, "./cyvofen.sidebar.exe")
        ' The newer version lists "../outside.txt", and the server holds that file. Only the
        ' client's handling of the path keeps it unrequested and off the disk above App.
        WriteManifest(Served & "cyvofen.sidebar.manifest", "1.1", url, "../outside.txt", "./extra.txt")
        File.WriteAllText(Served & "outside.txt", "outside")
        File.WriteAllText(Served & "extra.txt", "extra")

        StartGroup(App, "cyvofen.sidebar.exe")

        ' Checked, read again for its files, then checked once more by the copy started again.
        Assert.True(WaitUntil(Function() File.Exists(App & "settings.cfg") And Asked("cyvofen.sidebar.manifest") = 3))
        Assert.Equal("extra", File.ReadAllText(App & "extra.txt"))
        ' Fetched once, not again by the restarted copy.
        Assert.Equal(1, Asked("extra.txt"))
        Assert.Equal(0, Asked("outside.txt"))
        ' Folder is App's parent, where "../outside.txt" would land.
        Assert.False(File.Exists(Folder & "outside.txt"))
        Assert.Contains("<version>1.1</version>", File.ReadAllText(App & "cyvofen.sidebar.manifest"))
    End Sub

    <Fact>
    Public Sub UpdateListingNoFilesStoresTheNewVersionAndOpensTheSidebar()
        Dim url As String = StartServer(Served, Requests)
        CopyProgram(App)
        ' Both manifests list no files; only the version changes.
        WriteManifest(App & "cyvofen.sidebar.manifest", "1.0", url)
        WriteManifest(Served & "cyvofen.sidebar.manifest", "1.1", url)

        StartGroup(App, "cyvofen.sidebar.exe")

        Assert.True(WaitUntil(Function() File.Exists(App & "settings.cfg")))
        Assert.Contains("<version>1.1</version>", File.ReadAllText(App & "cyvofen.sidebar.manifest"))
    End Sub

    <Fact>
    Public Sub DisablingAutoUpdatesIsConfirmedLockedAndEndsTheUpdateChecks()
        Dim url As String = StartServer(Served, Requests)
        ' No isadmin.install, so this is a user run; the working-folder manifest names the server.
        WriteManifest("cyvofen.sidebar.manifest", "1.0", url)
        Dim seen As New List(Of String)
        RunSidebar(Sub(gui)
                       RunCustomDialog(gui, Sub(dialog, props)
                                                Dim box As CheckBox = dialog.ckDisableAutoUpdates
                                                seen.Add(box.Visible & " " & box.Checked)
                                                ' Registered before Checked is set, because checking
                                                ' shows the question modally. The "No" answer leaves
                                                ' the box unchecked.
                                                Dim question As Func(Of String) = AnswerMessageBox("Verify Disable Auto Updates", "No")
                                                box.Checked = True
                                                seen.Add(box.Checked & " " & question().StartsWith("Are you sure"))
                                                AnswerMessageBox("Verify Disable Auto Updates", "Yes")
                                                box.Checked = True
                                                dialog.Apply_Button.PerformClick()
                                                ' After "Yes" and Apply, the box is checked and
                                                ' locked, and the local manifest is gone: "True
                                                ' False False".
                                                seen.Add(box.Checked & " " & box.Enabled & " " & File.Exists("cyvofen.sidebar.manifest"))
                                            End Sub)
                   End Sub)

        Assert.Equal(New String() {"True False", "False True", "True False False"}, seen)
        Assert.Equal("True", LoadSettings().GetSetting("DisableUpdates"))
        ' A later start, as the user: the sidebar opens (and writes its settings) with no request.
        CopyProgram(Folder)
        Dim written As Date = File.GetLastWriteTimeUtc("settings.cfg")
        StartGroup(Folder, "cyvofen.sidebar.exe")
        ' A changed write time on settings.cfg shows the new process has opened the sidebar.
        Assert.True(WaitUntil(Function() File.GetLastWriteTimeUtc("settings.cfg") <> written))
        ' The single line is the server's own "Serving" line, so no request was made.
        Assert.Equal(1, Requests.Count)
    End Sub
End Class
