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
                                                       Action(CType(f, MainGUI))
                                                       f.Close()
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

    Protected Shared Function LoadSettings() As Settings
        Dim s As New Settings
        s.LoadSettings()
        Return s
    End Function
End Class
