#Region "Imports declarations"
Imports System.Xml.Serialization
Imports System.Reflection
Imports System.IO
Imports System.Net
#End Region

''' <summary>
''' Bootstrap code for apps.  Contains handling code for initialization.
''' </summary>
Friend Module Startup
	Private m_MainGui As MainGUI
	Private m_UpdateManifest As String = "cyvofen.sidebar.manifest"

	<STAThread()>
	Public Sub Main()
		Dim SystemFileName As String = "cyvofen.sidebar.dat"

		' The GUI runs directly only when this process is the copy named cyvofen.sidebar.dat, or
		' when an isadmin.install marker file exists in the current directory. Otherwise the
		' process relaunches itself as that copy.
		If (System.IO.Path.GetFileName(Application.ExecutablePath).ToLower = SystemFileName.ToLower) Or IsAdmin Then
			If (IsAdmin = False) Then
				' After at least one update file is downloaded, the .exe is started and this copy
				' exits. Without the admin marker, the .exe then makes a fresh .dat copy of itself
				' and runs that.
				If CheckForUpdate() Then
					Dim processinfo As New System.Diagnostics.ProcessStartInfo
					processinfo.FileName = "cyvofen.sidebar.exe"
					processinfo.WorkingDirectory = System.Environment.CurrentDirectory
					processinfo.UseShellExecute = False

					System.Diagnostics.Process.Start(processinfo)
					Exit Sub
				End If
			End If

			GUIThread()
		Else
			' Only one .dat copy may run: if any process already runs it, this launch ends.
			' Reading MainModule can throw for processes this one cannot inspect, so those
			' processes are skipped.
			Dim processes() As System.Diagnostics.Process = System.Diagnostics.Process.GetProcesses
			For Each process As System.Diagnostics.Process In processes
				Try
					If (System.IO.Path.GetFileName(process.MainModule.FileName).ToLower = SystemFileName.ToLower) Then
						Exit Sub
					End If
				Catch
				End Try
			Next

			' Overwrites any earlier copy beside the executable. This is done only after the
			' running-process check, so a live .dat is not replaced.
			File.Copy(Application.ExecutablePath, Path.GetDirectoryName(Application.ExecutablePath) & "\" & SystemFileName, True)

			Dim ProcessInfo As New System.Diagnostics.ProcessStartInfo
			ProcessInfo.FileName = "cyvofen.sidebar.dat"
			ProcessInfo.WorkingDirectory = System.Environment.CurrentDirectory
			' Forwards the original command line with the executable path, the .dat name and
			' quotes removed. The .dat copy reads this text in CheckForUpdate as a manifest
			' location.
			ProcessInfo.Arguments = System.Environment.CommandLine.Replace(SystemFileName, "").Replace(Application.ExecutablePath, "").Trim.Replace("""", "")
			ProcessInfo.UseShellExecute = False

			System.Diagnostics.Process.Start(ProcessInfo)
		End If


	End Sub

	Private Sub GUIThread()
		m_MainGui = New MainGUI
		Try
			' Any exception from the modal form is shown as a message box with its source and
			' stack trace, not rethrown.
			m_MainGui.ShowDialog()
		Catch ex As Exception
			MsgBox(ex.Message.ToString & vbNewLine & ex.Source.ToString & vbNewLine & ex.StackTrace.ToString)
		End Try
		m_MainGui = Nothing
	End Sub

	Public ReadOnly Property IsAdmin() As Boolean
		Get
			Return System.IO.File.Exists("isadmin.install")
		End Get
	End Property

	Public ReadOnly Property IsDeployed() As Boolean
		Get
			Return System.IO.File.Exists("cyvofen.sidebar.manifest")
		End Get
	End Property

	Private Function CheckForUpdate() As Boolean
		' Any leftover command-line text becomes UpdateUtil's RemoteFile. When it is empty, the
		' local manifest file is read instead.
		Dim startdir As String = System.Environment.CommandLine.Replace(Application.ExecutablePath, "").Replace("cyvofen.sidebar.dat", "").Trim.Replace("""", "")
		Dim utils As New UpdateUtil(m_UpdateManifest, startdir)
		Dim webclient As New System.Net.WebClient

		Dim update As Boolean = False

		If utils.UpdateAvailable Then
			Dim baseDir As String = Path.GetFullPath(System.Environment.CurrentDirectory)
			For Each file As UpdateUtil.UpdateFile In utils.FileList
				Try
					' InstallPath and Name are joined with no separator added, so InstallPath must
					' end with one. For example, "plugins\" and "a.dll" give
					' "<cwd>\plugins\a.dll".
					Dim targetPath As String = Path.GetFullPath(Path.GetFullPath(file.InstallPath) & file.Name)
					If Not IsInsideFolder(targetPath, baseDir) Then
						' Skipped and failed files clear the flag. The value returned therefore
						' follows only the last file in the list.
						update = False
						Continue For
					End If
					' Adds the current millisecond as the hash parameter, so the query string
					' changes from one request to the next.
					webclient.DownloadFile(utils.URL & "update.aspx?filename=" & file.Name & "&hash=" & System.DateTime.Now.Millisecond, targetPath)
					update = True
				Catch ex As Exception
					update = False
				End Try
			Next
		Else
			update = False
		End If

		Return update
	End Function

	Private Function IsInsideFolder(ByVal fullPath As String, ByVal baseDir As String) As Boolean
		' A single trailing separator is forced so that a base of "C:\app" does not match
		' "C:\apple\x". The base folder itself never matches.
		Dim root As String = baseDir.TrimEnd(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar) & Path.DirectorySeparatorChar
		Return fullPath.StartsWith(root, StringComparison.OrdinalIgnoreCase)
	End Function

	Public Class UpdateUtil
		Public Structure UpdateFile
			Dim Name As String
			Dim InstallPath As String
		End Structure

		Private m_Settings As DataSet = New DataSet("UpdateManifest")
		Private m_UpdateAvailable As Boolean = True
		Private m_RemoteSettings As DataSet = New DataSet("UpdateManifest")

		Public Sub New(ByVal FileName As String, Optional ByVal RemoteFile As String = "")
			Dim downloadUrl As String

			Try
				' With no RemoteFile, m_RemoteSettings is never loaded in the other branch.
				' RemoteVersion then returns "0.0", so an update is reported unless the local
				' version is also "0.0".
				If (RemoteFile = "") Then
					m_Settings.ReadXml(FileName)
					m_RemoteSettings.ReadXml(URL & "update.aspx?filename=" & "cyvofen.sidebar.manifest" & "&hash=" & System.DateTime.Now.Millisecond & System.DateTime.Now.Minute)
				Else
					m_Settings.ReadXml(RemoteFile)
					m_Settings.WriteXml(FileName)
				End If

				' Versions are compared as plain strings, so any difference, such as "1.0" against
				' "1.00", counts as an update.
				If Not (LocalVersion = RemoteVersion) Then
					m_UpdateAvailable = True

					' The URL is captured before Clear, because URL reads from m_Settings. After
					' the clear it would return an empty string.
					downloadUrl = URL
					m_Settings.Clear()
					m_Settings.ReadXml(downloadUrl & "update.aspx?filename=" & "cyvofen.sidebar.manifest" & "&hash=" & System.DateTime.Now.Millisecond & System.DateTime.Now.Minute)
					' The fetched manifest replaces the local one. FileList then returns its
					' files, and the next version check compares against it.
					m_Settings.WriteXml(FileName)
				Else
					m_UpdateAvailable = False
				End If
			Catch ex As Exception
				' Any read or parse failure is treated as no update.
				m_UpdateAvailable = False
			End Try
		End Sub

		Public ReadOnly Property UpdateAvailable() As Boolean
			Get
				Return m_UpdateAvailable
			End Get
		End Property

		Public ReadOnly Property FileList() As UpdateFile()
			Get
				Dim files() As UpdateFile = New UpdateFile() {}
				' Returns an empty array when no update is available or the manifest has no Files
				' rows.
				If m_UpdateAvailable AndAlso m_Settings.Tables.Contains("Files") AndAlso m_Settings.Tables("Files").Rows.Count > 0 Then
					ReDim files(m_Settings.Tables("Files").Rows.Count - 1)

					Dim i As Integer = 0
					For Each row As DataRow In m_Settings.Tables("Files").Rows
						files(i).Name = CType(row("Name"), String)
						files(i).InstallPath = CType(row("InstallPath"), String)

						i += 1
					Next
				End If

				Return files
			End Get
		End Property

		Public ReadOnly Property LocalVersion() As String
			Get
				Try
					Return CType(m_Settings.Tables("Versions").Rows(0)("version"), String)
				Catch ex As Exception
					Return "0.0"
				End Try
			End Get
		End Property

		Public ReadOnly Property RemoteVersion() As String
			Get
				Try
					Return CType(m_RemoteSettings.Tables("Versions").Rows(0)("version"), String)
				Catch ex As Exception
					Return "0.0"
				End Try
			End Get
		End Property

		Public ReadOnly Property URL() As String
			Get
				Try
					Return CType(m_Settings.Tables("DownloadLocations").Rows(0)("Download0"), String)
				Catch ex As Exception
					Return ""
				End Try
			End Get
		End Property
	End Class
End Module
