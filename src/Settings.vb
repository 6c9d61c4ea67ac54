' Keeps key/value settings in a DataSet backed by settings.cfg, which is resolved against the
' current working directory. LoadSettings must run first: it creates the file with a Version row
' when the file is absent, then fills MySettings, which every other member reads. GetSetting and
' SaveSetting scan the Settings table row by row, and SaveSetting rewrites the whole file after
' each change. Position layers the window-position enum on top of these calls.
Imports System.IO

Public Class Settings
    Public Enum WindowPosition
        TopLeft
        TopRight
        BottomLeft
        BottomRight
        Custom
    End Enum

    ''' <summary>
    ''' Raised by the Position setter only after the new value has been written to disk.
    ''' </summary>
    Public Event PositionChanged(ByVal NewPosition As WindowPosition)

    Private MySettings As DataSet

    Public Property Position() As WindowPosition
        Get
            ' A missing key is added in memory only, so it reaches the file at the next
            ' SaveSetting or SaveSettings call.
            If GetSetting("WindowPosition") Is Nothing Then
                AddSetting("WindowPosition", CInt(WindowPosition.TopLeft))
            End If
            Return CType(GetSetting("WindowPosition"), WindowPosition)
        End Get
        Set(ByVal Value As WindowPosition)
            SaveSetting("WindowPosition", CInt(Value))
            RaiseEvent PositionChanged(Value)
        End Set
    End Property

    Public Sub LoadSettings()
        If Not File.Exists("settings.cfg") Then
            Dim tempSet As DataSet
            tempSet = New DataSet("MySettings")
            tempSet.Tables.Add(New DataTable("Settings"))

            tempSet.Tables(0).Columns.Add("Key", GetType(String))
            tempSet.Tables(0).Columns.Add("Value", GetType(Object))

            ' Add what the version number is
            tempSet.Tables(0).Rows.Add(New Object() {"Version", "1.0"})

            ' Write it to the settings.files
            tempSet.WriteXml("settings.cfg")
            tempSet.Dispose()
            tempSet = Nothing
        End If

        ' Read the contents of the file
        MySettings = New DataSet()
        MySettings.ReadXml("settings.cfg")

        ' Start First-Launch alterations to the config file here
        If GetSetting("Version") = "1.0" Then

        End If
    End Sub

    Public Function GetSetting(ByVal Key As String) As Object
        Dim row As DataRow
        For Each row In MySettings.Tables("Settings").Rows
            ' Column 0 holds the key and column 1 the value; the first matching row wins, and
            ' Nothing is returned when no row matches.
            If row(0) = Key Then
                Return row(1)
            End If
        Next
        Return Nothing
    End Function

    Private Sub AddSetting(ByVal Key As String, ByVal Value As Object)
        MySettings.Tables("Settings").Rows.Add(New Object() {Key, Value})
    End Sub

    Public Sub SaveSetting(ByVal Key As String, ByVal Value As Object)
        Dim blnFound As Boolean = False

        ' A Nothing value is ignored, leaving any existing row and the file unchanged.
        If Value Is Nothing Then Exit Sub
        ' Every row with this key is updated, not just the first one.
        For Each row As DataRow In MySettings.Tables("Settings").Rows
            If row(0) = Key Then
                row(1) = Value
                blnFound = True
            End If
        Next

        If Not blnFound Then
            AddSetting(Key, Value)
        End If

        SaveSettings()
    End Sub

    Public Sub SaveSettings()
        MySettings.WriteXml("settings.cfg")
    End Sub
End Class
