Imports System.IO

Public Class SettingsTests
    Inherits TestFolder

    <Fact>
    Public Sub FirstLoadWritesVersionAndMissingOrNothingValuesLeaveTheFileAlone()
        ' The first load writes settings.cfg with Version 1.0. Saving Nothing leaves the file
        ' unchanged and the setting absent, while 7 is stored as the text "7".
        Dim s As Settings = LoadSettings()
        Dim firstRun As String = File.ReadAllText("settings.cfg")

        Assert.Equal("1.0", s.GetSetting("Version"))
        Assert.Equal(Settings.WindowPosition.TopLeft, s.Position)
        s.SaveSetting("CustomPadding", Nothing)
        Assert.Equal(firstRun, File.ReadAllText("settings.cfg"))
        Assert.Null(s.GetSetting("CustomPadding"))
        s.SaveSetting("CustomPadding", 7)
        Assert.Equal("7", LoadSettings().GetSetting("CustomPadding"))
    End Sub
End Class
