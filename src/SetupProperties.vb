' Holds the options a PropertyGrid shows for setup, with each property backed by a private field
' that has a default value. The Category and Description attributes tell the grid which heading to
' group each property under and what help text to show for it. The Settings alias lets
' DockingPosition use the enum declared in the Settings class, but nothing here reads or writes
' that class, so edited values live only in this object.
Imports  System.ComponentModel
Imports System.Drawing.Design
Imports Settings = CyvoFen.Sidebar.Settings

' classes for PropertyGrid
Public Class SetupProperties
    ''' <summary>
    ''' A new instance starts with TopLeft docking at point (0, 0), a 48 by 48 size, a padding of 5,
    ''' enabled, and not launched on startup.
    ''' </summary>
    Private m_Position As Settings.WindowPosition = Settings.WindowPosition.TopLeft
    Private m_Location As Point = New Point(0, 0)
    Private m_Size As Size = New Size(48, 48)
    Private m_padding As Integer = 5
    Private m_Enabled As Boolean = True
    Private m_Startup As Boolean = False

    <CategoryAttribute("Docking Location"), DescriptionAttribute("Select a default docking location for the application, or select custom to specify your own.")> _
    Public Property DockingPosition() As Settings.WindowPosition
        Get
            Return Me.m_Position
        End Get
        Set(ByVal Value As Settings.WindowPosition)
            Me.m_Position = Value
        End Set
    End Property
    ''' <summary>
    ''' This class stores the value whatever DockingPosition holds.
    ''' </summary>
    <CategoryAttribute("Docking Location"), DescriptionAttribute("This setting is only applied with Custom Docking Type.")> _
    Public Property Location() As Point
        Get
            Return Me.m_Location
        End Get
        Set(ByVal Value As Point)
            Me.m_Location = Value
        End Set
    End Property
    ''' <summary>
    ''' No range check is made, so zero or negative padding is accepted as entered.
    ''' </summary>
    <CategoryAttribute("Docking Location"), DescriptionAttribute("This setting affects how close the button docks to the edge of the desktop.")> _
    Public Property Padding() As Integer
        Get
            Return Me.m_padding
        End Get
        Set(ByVal Value As Integer)
            Me.m_padding = Value
        End Set
    End Property

    ''' <summary>
    ''' Size is a structure, so editing the copy a caller gets back leaves m_Size unchanged until
    ''' the setter is called.
    ''' </summary>
    <CategoryAttribute("Application Size"), DescriptionAttribute("Select a custom docking size for the application.")> _
    Public Property Size() As Size
        Get
            Return Me.m_Size
        End Get
        Set(ByVal Value As Size)
            Me.m_Size = Value
        End Set
    End Property
    <CategoryAttribute("Administration"), DescriptionAttribute("Select False to disable this application on startup.")> _
    Public Property Enabled() As Boolean
        Get
            Return Me.m_Enabled
        End Get
        Set(ByVal Value As Boolean)
            Me.m_Enabled = Value
        End Set
    End Property
    <CategoryAttribute("Administration"), DescriptionAttribute("Select True to have this program launch on system startup.")> _
    Public Property LaunchOnStartup() As Boolean
        Get
            Return Me.m_Startup
        End Get
        Set(ByVal Value As Boolean)
            Me.m_Startup = Value
        End Set
    End Property
End Class
