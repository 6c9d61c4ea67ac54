Imports System.IO

Public Class StartTests
    Inherits TestFolder

    <Fact>
    Public Sub AdminStartOpensSidebarAtTopLeftWithDefaultSettings()
        ' WhenOpen is registered before Main because Main blocks while the sidebar is shown, and
        ' closing the form lets it return. The expected bounds, (5, 5, 48, 48), are padding 5 and
        ' size 48 at TopLeft, and every default setting is written on this first start.
        File.WriteAllText("isadmin.install", "")
        Dim bounds As Rectangle
        WhenOpen(Function(f) TypeOf f Is MainGUI, Sub(f)
                                                       bounds = f.Bounds
                                                       f.Close()
                                                   End Sub)
        Startup.Main()

        Assert.Equal(New Rectangle(5, 5, 48, 48), bounds)
        Dim s As Settings = LoadSettings()
        Assert.Equal("0", s.GetSetting("WindowPosition"))
        Assert.Equal("True", s.GetSetting("AdminEnabled"))
        Assert.Equal("False", s.GetSetting("AdminLaunchOnStartup"))
        Assert.Equal("False", s.GetSetting("DisableUpdates"))
        Assert.Equal("48", s.GetSetting("CustomWidth"))
        Assert.Equal("48", s.GetSetting("CustomHeight"))
        Assert.Equal("5", s.GetSetting("CustomPadding"))
    End Sub
End Class
