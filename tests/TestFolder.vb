Imports System.IO

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Runs each test in a temporary working folder of its own, where the program reads and writes
''' settings.cfg, isadmin.install and the manifest.
''' </summary>
Public MustInherit Class TestFolder
    Implements IDisposable

    Protected ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName()) & "/"
    Private ReadOnly m_OldFolder As String = Environment.CurrentDirectory

    Protected Sub New()
        Directory.CreateDirectory(Folder)
        Environment.CurrentDirectory = Folder
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each group As Process In m_Groups
            Process.Start("kill", "-KILL -- -" & group.Id).WaitForExit()
            ' Gone before the next test lists the running processes.
            WaitUntil(Function()
                          Dim search As Process = Process.Start("pgrep", "-g " & group.Id)
                          search.WaitForExit()
                          Return search.ExitCode = 1
                      End Function)
        Next
        Environment.CurrentDirectory = m_OldFolder
        Directory.Delete(Folder, True)
    End Sub

    ''' <summary>
    ''' Runs Action once on the first visible open form that Match accepts, from a timer that ticks
    ''' inside whatever modal loop shows it.
    ''' </summary>
    Protected Shared Sub WhenOpen(ByVal Match As Func(Of Form, Boolean), ByVal Action As Action(Of Form))
        Dim timer As New Timer With {.Interval = 50}
        AddHandler timer.Tick, Sub()
                                   For Each f As Form In Application.OpenForms
                                       If f.Visible AndAlso Match(f) Then
                                           timer.Dispose()
                                           Action(f)
                                           Exit For
                                       End If
                                   Next
                               End Sub
        timer.Start()
    End Sub

    ''' <summary>
    ''' Answers the next message box whose title is Caption with the button named Answer, and
    ''' hands back its text.
    ''' </summary>
    Protected Shared Function AnswerMessageBox(ByVal Caption As String, ByVal Answer As String) As Func(Of String)
        Dim text As String = Nothing
        WhenOpen(Function(f) f.Text = Caption,
                 Sub(f)
                     text = CStr(f.GetType.GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(f))
                     For Each c As Control In f.Controls
                         If c.Text = Answer Then CType(c, Button).PerformClick()
                     Next
                 End Sub)
        Return Function() text
    End Function

    ''' <summary>
    ''' Shows the sidebar as Startup.GUIThread does, runs Action on it once it is open, then closes it.
    ''' </summary>
    Protected Shared Sub RunSidebar(ByVal Action As Action(Of MainGUI))
        WhenOpen(Function(f) TypeOf f Is MainGUI, Sub(f)
                                                       Try
                                                           Action(CType(f, MainGUI))
                                                       Finally
                                                           f.Close()
                                                       End Try
                                                   End Sub)
        Dim gui As New MainGUI
        gui.ShowDialog()
    End Sub

    ''' <summary>
    ''' Calls a control's protected On... method, as a mouse click does.
    ''' </summary>
    Protected Shared Sub Raise(ByVal Target As Control, ByVal Method As String, ByVal e As EventArgs)
        GetType(Control).GetMethod(Method, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(Target, New Object() {e})
    End Sub

    ''' <summary>
    ''' Opens Custom... from the sidebar's menu, runs Action on the dialog, then clicks OK.
    ''' </summary>
    Protected Shared Sub RunCustomDialog(ByVal gui As MainGUI, ByVal Action As Action(Of CustomDockDialog, SetupProperties))
        WhenOpen(Function(f) TypeOf f Is CustomDockDialog, Sub(f)
                                                                Dim dialog As CustomDockDialog = CType(f, CustomDockDialog)
                                                                Action(dialog, CType(dialog.PropertyGrid1.SelectedObject, SetupProperties))
                                                                dialog.OK_Button.PerformClick()
                                                            End Sub)
        gui.mnuCustom.PerformClick()
    End Sub

    Protected Shared ReadOnly BuildFolder As String = AppDomain.CurrentDomain.BaseDirectory.TrimEnd("/"c) & "/"
    Private ReadOnly m_Groups As New List(Of Process)

    ''' <summary>
    ''' Copies the built program into Target, as a copy of it is installed.
    ''' </summary>
    Protected Shared Sub CopyProgram(ByVal Target As String)
        Directory.CreateDirectory(Target)
        For Each name As String In New String() {"cyvofen.sidebar.exe", "cyvofen.sidebar.exe.config", "System.Resources.Extensions.dll",
                                                 "System.Memory.dll", "System.Buffers.dll", "System.Numerics.Vectors.dll", "System.Runtime.CompilerServices.Unsafe.dll"}
            File.Copy(BuildFolder & name, Target & name, True)
        Next
    End Sub

    ''' <summary>
    ''' Starts Arguments with mono, as a user does, in a process group of its own that Dispose ends.
    ''' </summary>
    Protected Function StartGroup(ByVal WorkingFolder As String, ByVal Arguments As String, Optional ByVal Output As List(Of String) = Nothing) As Process
        Dim info As New ProcessStartInfo("setsid", "mono " & Arguments) With {.WorkingDirectory = WorkingFolder, .UseShellExecute = False, .RedirectStandardOutput = Output IsNot Nothing}
        info.EnvironmentVariables("MONO_IOMAP") = "all"
        Dim started As Process = Process.Start(info)
        m_Groups.Add(started)
        If Output IsNot Nothing Then
            AddHandler started.OutputDataReceived, Sub(sender, e)
                                                       SyncLock Output
                                                           If e.Data IsNot Nothing Then Output.Add(e.Data)
                                                       End SyncLock
                                                   End Sub
            started.BeginOutputReadLine()
        End If
        Return started
    End Function

    ''' <summary>
    ''' Starts the update server stand-in on a free port to serve Served; Requests gathers the lines it
    ''' prints. Returns its URL.
    ''' </summary>
    Protected Function StartServer(ByVal Served As String, ByVal Requests As List(Of String)) As String
        Directory.CreateDirectory(Served)
        Dim probe As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        probe.Start()
        Dim port As Integer = CType(probe.LocalEndpoint, Net.IPEndPoint).Port
        probe.Stop()
        StartGroup(Served, BuildFolder & "UpdateServer.exe " & port & " " & Served, Requests)
        Assert.True(WaitUntil(Function() Requests.Count > 0))
        Return "http://127.0.0.1:" & port & "/"
    End Function

    Protected Shared Function WaitUntil(ByVal Condition As Func(Of Boolean)) As Boolean
        Dim deadline As Date = Date.Now.AddSeconds(60)
        Do Until Condition()
            If Date.Now > deadline Then Return False
            Threading.Thread.Sleep(200)
        Loop
        Return True
    End Function

    ''' <summary>
    ''' Writes an update manifest as Deploy does; each of Files is an install path and a name, such as
    ''' "./settings.cfg".
    ''' </summary>
    Protected Shared Sub WriteManifest(ByVal FileName As String, ByVal Version As String, ByVal Url As String, ByVal ParamArray Files() As String)
        Dim xml As String = "<UpdateManifest><versions><version>" & Version & "</version></versions><DownloadLocations><Download0>" & Url & "</Download0></DownloadLocations>"
        For Each f As String In Files
            Dim cut As Integer = f.LastIndexOf("/"c) + 1
            xml &= "<Files><Name>" & f.Substring(cut) & "</Name><InstallPath>" & f.Substring(0, cut) & "</InstallPath></Files>"
        Next
        File.WriteAllText(FileName, xml & "</UpdateManifest>")
    End Sub

    Protected Shared Function LoadSettings() As Settings
        Dim s As New Settings
        s.LoadSettings()
        Return s
    End Function
End Class
