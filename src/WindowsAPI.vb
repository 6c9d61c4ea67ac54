' Wraps user32, gdi32 and shell32 calls for three jobs: changing a top-level window's z-order,
' visibility and foreground state and finding windows by class; pulling icons out of files and
' turning icon handles into bitmaps; and reading and writing shell shortcut files through a COM
' shell link object. The outer shared methods each make one or a few native calls and keep no
' state. IconExtraction is also stateless, but its methods pass native handles along: the Extract
' methods destroy handles once a managed clone exists, and ConvertToBitmap destroys the handle it
' is given. ShellShortcut keeps one COM link object per instance, loaded in the constructor,
' changed by property setters, written only by Save and released by Dispose.
Imports System.Runtime.InteropServices
Imports System.Drawing.Imaging
Imports System.IO
Imports System.Text

Public Class WindowsAPI
    ''' <summary>
    ''' hWndInsertAfter is declared as Integer so the HWND_* constants below can be passed directly;
    ''' the callers never check the returned value.
    ''' </summary>
    Private Declare Auto Function SetWindowPos Lib "user32.dll" (ByVal hWnd As IntPtr, ByVal hWndInsertAfter As Integer, ByVal X As Integer, ByVal y As Integer, ByVal cx As Integer, ByVal cy As Integer, ByVal uFlags As Integer) As IntPtr
    ''' <summary>
    ''' Taking the private WindowState enum means callers pass named show commands whose numeric
    ''' values are the native nCmdShow codes.
    ''' </summary>
    Private Declare Auto Function ShowWindow Lib "user32.dll" (ByVal hWnd As IntPtr, ByVal nCmdShow As WindowState) As IntPtr
    ''' <summary>
    ''' Returns nonzero while the window is minimized; declared as Integer so ToggleTopMost can
    ''' compare it numerically.
    ''' </summary>
    Private Declare Auto Function IsIconic Lib "user32.dll" (ByVal hWnd As IntPtr) As Integer
    Private Declare Auto Function FindWindowEx Lib "user32.dll" (ByVal parent As IntPtr, ByVal childAfter As IntPtr, ByVal className As String, ByVal windowName As String) As IntPtr
    ''' <summary>
    ''' Writes at most capacity characters of the class name into the caller's StringBuilder, so
    ''' longer names come back truncated.
    ''' </summary>
    Private Declare Auto Function GetClassName Lib "user32.dll" (ByVal hWnd As IntPtr, ByVal className As Text.StringBuilder, ByVal capacity As Integer) As IntPtr

    Private Declare Auto Function SetForegroundWindow Lib "user32.dll" (ByVal hwnd As IntPtr) As IntPtr

    Private Const HWND_TOP As Integer = 0
    ''' <summary>
    ''' -1 and -2 are the special insert-after values that move a window into or out of the topmost
    ''' band, rather than handles of real windows.
    ''' </summary>
    Private Const HWND_TOPMOST As Integer = -1
    Private Const HWND_NOTOPMOST As Integer = -2
    ''' <summary>
    ''' Combined with Or, NOSIZE and NOMOVE make SetWindowPos ignore its position and size
    ''' arguments, so only the z-order changes.
    ''' </summary>
    Private Const SWP_NOSIZE As Integer = &H1
    Private Const SWP_NOMOVE As Integer = &H2
    Private Const SWP_NOACTIVATE As Integer = &H10

    ''' <summary>
    ''' Restore (9) both restores and activates a minimized window, which is why ToggleTopMost uses
    ''' it rather than Show or Normal.
    ''' </summary>
    Private Enum WindowState As Integer
        Restore = 9
        Show = 5
        Maximized = 3
        Minimized = 2
        Normal = 1
        Hidden = 0
    End Enum

    ''' <summary>
    ''' Chooses the insert-after value from TopMost, restores a minimized window only when raising
    ''' it, changes the z-order alone and then brings the window to the foreground in both cases.
    ''' None of the native results are checked, so an invalid handle fails silently.
    ''' </summary>
    Public Shared Sub ToggleTopMost(ByVal WindowHandle As IntPtr, ByVal ID As Int32, ByVal TopMost As Boolean)
        Dim Zval As Integer = 0
        If TopMost Then
            Zval = HWND_TOPMOST
        Else
            Zval = HWND_NOTOPMOST
        End If

        'Make Sure the Window is NOT Minimized
        If TopMost AndAlso IsIconic(WindowHandle) = 1 Then
            ' Only the raising path restores: clearing topmost on a minimized window leaves it
            ' minimized, though it is still sent to SetForegroundWindow below.
            ShowWindow(WindowHandle, WindowState.Restore)
        End If
        ' The four zeros are ignored because of the NOMOVE and NOSIZE flags; no SWP_NOACTIVATE is
        ' passed, so the window may also be activated here.
        SetWindowPos(WindowHandle, Zval, 0, 0, 0, 0, SWP_NOMOVE Or SWP_NOSIZE)

        ' Runs whether TopMost is True or False, so dropping a window out of the topmost band also
        ' tries to give it focus.
        SetForegroundWindow(WindowHandle)
    End Sub

    ''' <summary>
    ''' A single ShowWindow call with the Minimized command (2); the result is not checked.
    ''' </summary>
    Public Shared Sub MinimizeApplication(ByVal WindowHandle As IntPtr)
        'Minimize Requested Window
        ShowWindow(WindowHandle, WindowState.Minimized)
    End Sub

    'Locates Requested Window Class and returns Handle to that Window.
    Public Shared Function GetWindowClassHandle(ByVal className As String) As IntPtr

        Dim targetWindowHandle As IntPtr = IntPtr.Zero
        Dim parent As IntPtr = IntPtr.Zero
        Dim childAfter As IntPtr = IntPtr.Zero
        Dim windowName As String = Nothing
        ' A zero parent and zero childAfter search the top-level windows from the start, and a
        ' Nothing title matches any title, so the first top-level window of that class is
        ' returned, or IntPtr.Zero when none exists.
        targetWindowHandle = FindWindowEx(parent, childAfter, className, windowName)

        Return targetWindowHandle
    End Function

    ''' <summary>
    ''' Reads the class name of the given window and then looks for the first top-level window with
    ''' that class and, when windowTitle is non-empty, exactly that title. The result can be a
    ''' different window from the one passed in. windowTitle must not be Nothing, because its Length
    ''' is read before any check.
    ''' </summary>
    Public Shared Function GetDotNetWindowHandle(ByVal windowHandle As IntPtr, ByVal windowTitle As String) As IntPtr
        Dim targetWindowHandle As IntPtr = IntPtr.Zero


        'Odd.exe is a .Net Process, which means the Window Form is a .NET Form (WindowsForms10.Window.0.app.0.fdb5335_r6_ad1)
        'We need to identify this Window Class, and use that class handle to filter windowTitle further.  Otherwise, all 
        'applications that use .NET will show the Parent Class Handle first (Window.0.app.0.fdb5335_r6_ad1), 
        'and our results will be messed up.


        '---Get Windows Class Name Of Parent
        Dim s As New Text.StringBuilder(255)
        ' The builder's capacity of 255 caps the class name; if the call fails the builder stays
        ' empty and the search below runs with an empty class string.
        GetClassName(windowHandle, s, s.Capacity)

        '---Get Windows Class Name Of Parent and Window Title
        If windowTitle.Length = 0 Then
            ' An empty title is turned into Nothing so that any title matches; passing the empty
            ' string itself would match only untitled windows.
            targetWindowHandle = FindWindowEx(IntPtr.Zero, IntPtr.Zero, s.ToString(), Nothing)
        Else
            ' A non-empty title must match the window text exactly, on top of the class name read
            ' above.
            targetWindowHandle = FindWindowEx(IntPtr.Zero, IntPtr.Zero, s.ToString(), windowTitle)
        End If

        Return targetWindowHandle
    End Function

    ''' <summary>
    ''' Every member is Shared; the Extract methods return managed Icon objects and ConvertToBitmap
    ''' turns a raw icon handle into a Bitmap.
    ''' </summary>
    Public Class IconExtraction
        '-------------------------------------------------------------------------------------------------------
        '   IconExtraction class
        '   Allows the extraction of icons of any size.
        '   Complete with alpha-blended (32-bit) icon support under Windows XP
        '-------------------------------------------------------------------------------------------------------


        '---Icon Constants
        Const SHGFI_ICON As Integer = &H100
        ''' <summary>
        ''' SHGFI_SMALLICON and SHGFI_LARGEICON (0) choose the size in the associated-icon methods;
        ''' SHGFI_USEFILEATTRIBUTES lets the shell pick an icon from the file name and the
        ''' attributes passed in, without opening the file.
        ''' </summary>
        Const SHGFI_SMALLICON As Integer = &H1
        Const SHGFI_LARGEICON As Integer = &H0
        Const SHGFI_USEFILEATTRIBUTES As Integer = &H10
        ''' <summary>
        ''' These are index values for GetDeviceCaps, not bit counts; GetColorDepth multiplies the
        ''' two answers.
        ''' </summary>
        Const BITSPIXEL As Integer = 12
        Const PLANES As Integer = 14

        '---Structures used by icon extraction code
        Private Structure ICONINFO
            ''' <summary>
            ''' Field order and types must match the native ICONINFO layout, since GetIconInfo fills
            ''' it by reference; hbmMask and hbmColor are new bitmaps the caller must delete, which
            ''' ConvertToBitmap does.
            ''' </summary>
            Public fIcon As Boolean
            Public xHotspot As Integer
            Public yHotspot As Integer
            Public hbmMask As IntPtr
            Public hbmColor As IntPtr
        End Structure

        Private Structure SHFileInfo
            ''' <summary>
            ''' Only hIcon is read after SHGetFileInfo; Marshal.SizeOf on an instance supplies the
            ''' buffer size the native call expects.
            ''' </summary>
            Public hIcon As IntPtr
            Public iIcon As Integer
            Public dwAttributes As Integer
            Public szDisplayName As String
            Public szTypeName As String
        End Structure


        '---Icon extraction functions
        <DllImport("shell32.dll", EntryPoint:="ExtractIconEx", CharSet:=CharSet.Auto)> _
        Private Shared Function ExtractIconEx(ByVal Filename As String, ByVal IconIndex As Integer, _
             ByRef hIconLarge As IntPtr, ByRef hIconSmall As IntPtr, _
             ByVal IconCount As Integer) As IntPtr
        End Function
        ''' <summary>
        ''' Called only with the SHGFI_ICON flag here, so its job is to put a new icon handle in
        ''' Buffer.hIcon.
        ''' </summary>
        <DllImport("shell32.dll", EntryPoint:="SHGetFileInfo", CharSet:=CharSet.Auto)> _
        Private Shared Function SHGetFileInfo(ByVal FileName As String, ByVal FileAttributes As Integer, _
             ByRef Buffer As SHFileInfo, ByVal FileInfo As Integer, _
             ByVal Flags As Integer) As IntPtr
        End Function

        ''' <summary>
        ''' Fills the ICONINFO passed by reference; ConvertToBitmap uses it to reach the colour
        ''' bitmap behind an icon.
        ''' </summary>
        <DllImport("user32", EntryPoint:="GetIconInfo", CharSet:=CharSet.Auto)> _
        Private Shared Function GetIconInfo(ByVal hIcon As IntPtr, ByRef piconinfo As ICONINFO) As IntPtr
        End Function

        '---Used to determine if an icon is 32-bpp
        <DllImport("Gdi32", EntryPoint:="CreateDC", CharSet:=CharSet.Auto)> _
        Private Shared Function CreateDC(ByVal Driver As String, ByVal DeviceName As String, _
             ByVal Output As String, ByVal Mode As IntPtr) As IntPtr
        End Function
        ''' <summary>
        ''' Called twice by GetColorDepth on one device context, once per index constant.
        ''' </summary>
        <DllImport("Gdi32", EntryPoint:="GetDeviceCaps", CharSet:=CharSet.Auto)> _
        Private Shared Function GetDeviceCaps(ByVal hDC As IntPtr, ByVal Index As Integer) As Integer
        End Function
        <DllImport("Gdi32", EntryPoint:="DeleteDC", CharSet:=CharSet.Auto)> _
        Private Shared Function DeleteDC(ByVal hDC As IntPtr) As Boolean
        End Function

        '---Used to delete icon handles
        <DllImport("user32", EntryPoint:="DestroyIcon", CharSet:=CharSet.Auto)> _
        Private Shared Function DestroyIcon(ByVal hIcon As IntPtr) As IntPtr
        End Function
        '---Used to delete the bitmaps returned from GetIconInfo
        <DllImport("Gdi32", EntryPoint:="DeleteObject", CharSet:=CharSet.Auto)> _
        Private Shared Function DeleteObject(ByVal hObject As IntPtr) As Boolean
        End Function


        '-------------------------------------------------------------------------------------------------------
        '   GetColorDepth
        '   Gets the colour depth of the primary display by creating a temporary device
        '   context and querying it.
        '-------------------------------------------------------------------------------------------------------
        Private Shared Function GetColorDepth() As Integer
            ' The depth is bits per pixel times the number of colour planes, e.g. 32 bits and 1
            ' plane give 32, the only value for which ConvertToBitmap takes the alpha path. The
            ' temporary display context is deleted before returning.
            Dim iDepth As Integer
            Dim hdcTemp As IntPtr

            '---create a temporary device context
            hdcTemp = CreateDC("DISPLAY", Nothing, Nothing, Nothing)

            '---query it for the colour depth
            iDepth = GetDeviceCaps(hdcTemp, BITSPIXEL)

            '---On multiple display systems, don't forget to multiply by
            '   the number of planes
            iDepth *= GetDeviceCaps(hdcTemp, PLANES)

            '---delete the temporary device context
            DeleteDC(hdcTemp)

            '---return the colour depth
            Return iDepth
        End Function


        '-------------------------------------------------------------------------------------------------------
        '   FixAlphaBitmap
        '   Creates a 32-bit bitmap with an alpha channel from a source on which
        '   Bitmap.FromHIcon has already been called
        '-------------------------------------------------------------------------------------------------------
        Private Shared Function FixAlphaBitmap(ByVal bmSource As Bitmap) As Bitmap
            ' Locks the source pixels and wraps the same memory as a 32bpp ARGB bitmap, so the
            ' fourth byte of each pixel is read as alpha instead of being ignored. The new Bitmap
            ' is built over the locked buffer rather than copying it, which is why ConvertToBitmap
            ' clones the result at once.
            Dim bmData As Bitmap
            Dim bmd As BitmapData

            '---Describe the source and destination bitmaps
            Dim DestRect As New Rectangle(0, 0, bmSource.Width, bmSource.Height)
            ' Locking in the source's own pixel format means no conversion takes place, so Stride
            ' and Scan0 describe the rows exactly as stored.
            bmd = bmSource.LockBits(DestRect, ImageLockMode.ReadOnly, bmSource.PixelFormat)
            '---Create a new 32-bit bitmap to hold the corrected alpha icon
            bmData = New Bitmap(bmd.Width, bmd.Height, bmd.Stride, PixelFormat.Format32bppArgb, bmd.Scan0)
            ' Releases the lock taken above; every LockBits needs a matching UnlockBits before the
            ' source bitmap can be used again.
            bmSource.UnlockBits(bmd)
            bmd = Nothing
            Return bmData
        End Function

        '-------------------------------------------------------------------------------------------------------
        '   GetIconCount
        '   Return the total number of icons in a file
        '-------------------------------------------------------------------------------------------------------
        Public Shared Function GetIconCount(ByVal FileName As String) As Integer
            ' The two handles are only required by the signature; with index -1 nothing is
            ' extracted into them.
            Dim hiconLarge As New IntPtr
            Dim hiconSmall As New IntPtr
            ' Index -1 makes ExtractIconEx return the number of icons in the file instead of
            ' extracting one, e.g. 3 for a file holding three icons; the IntPtr result is read as
            ' that count.
            Return ExtractIconEx(FileName, -1, hiconLarge, hiconSmall, 1).ToInt32
        End Function


        '-------------------------------------------------------------------------------------------------------
        '   ExtractLargeIcon
        '   Sets the passed in object to the large icon
        '   @param   FileName   the file from which to extract the icon
        '   @param   Index   the icon to extract.  The first icon is 0.
        '   @result   a large icon extracted from the file
        '-------------------------------------------------------------------------------------------------------
        Public Shared Function ExtractLargeIcon(ByVal FileName As String, _
                ByVal Index As Integer) As Icon
            ' Asks for one icon at the zero-based Index, receiving both the large and the small
            ' version, then keeps only a managed clone of the large one.
            Dim hiconLarge As IntPtr
            Dim hiconSmall As New IntPtr

            ' Fills both ByRef handles for the same index, since both pointers are passed and the
            ' count is 1.
            ExtractIconEx(FileName, Index, hiconLarge, hiconSmall, 1)
            ' Only the large icon is returned, so the small handle is freed at once.
            DestroyIcon(hiconSmall)
            ' The returned Icon owns a copy, so the extracted handle is destroyed here.
            Dim extracted As Icon = CType(Icon.FromHandle(hiconLarge).Clone(), Icon)
            DestroyIcon(hiconLarge)
            Return extracted
        End Function


        '-------------------------------------------------------------------------------------------------------
        '   ExtractSmallIcon
        '   Sets the passed in object to the small icon
        '   @param   FileName   the file from which to extract the icon
        '   @param   Index   the icon to extract.  The first icon is 0.
        '   @result   a small icon extracted from the file
        '-------------------------------------------------------------------------------------------------------
        Public Shared Function ExtractSmallIcon(ByVal FileName As String, _
                ByVal Index As Integer) As Icon
            ' Mirrors ExtractLargeIcon with the roles swapped: the large handle is destroyed and a
            ' clone of the small one is returned.
            Dim hiconLarge As New IntPtr
            Dim hiconSmall As IntPtr

            ExtractIconEx(FileName, Index, hiconLarge, hiconSmall, 1)
            DestroyIcon(hiconLarge)
            Dim extracted As Icon = CType(Icon.FromHandle(hiconSmall).Clone(), Icon)
            DestroyIcon(hiconSmall)
            Return extracted
        End Function

        '-------------------------------------------------------------------------------------------------------
        '   ExtractLargeAssociatedIcon
        '   Return the large icon associated with a given file
        '   @param   FileName   the file from which to extract the icon
        '   @result   a large icon extracted from the file
        '-------------------------------------------------------------------------------------------------------
        Public Shared Function ExtractLargeAssociatedIcon(ByVal FileName As String) As Icon
            ' Unlike ExtractLargeIcon, the handle from SHGetFileInfo is wrapped directly rather
            ' than cloned and destroyed, so the returned Icon refers to that native handle itself.
            Dim shi As New SHFileInfo
            ' FileAttributes is 0 and SHGFI_USEFILEATTRIBUTES is set, so the shell chooses the
            ' icon from the file name rather than by reading the file.
            SHGetFileInfo(FileName, 0, shi, Marshal.SizeOf(shi), SHGFI_ICON Or SHGFI_USEFILEATTRIBUTES Or SHGFI_LARGEICON)
            GC.Collect()
            Return Icon.FromHandle(shi.hIcon)
        End Function

        '-------------------------------------------------------------------------------------------------------
        '   ExtractSmallAssociatedIcon
        '   Return the small icon associated with a given file
        '   @param   FileName   the file from which to extract the icon
        '   @result   a small icon extracted from the file
        '-------------------------------------------------------------------------------------------------------
        Public Shared Function ExtractSmallAssociatedIcon(ByVal FileName As String) As Icon
            ' Same as ExtractLargeAssociatedIcon except for SHGFI_SMALLICON, which asks the shell
            ' for the small-size icon.
            Dim shi As New SHFileInfo
            SHGetFileInfo(FileName, 0, shi, Marshal.SizeOf(shi), _
                    SHGFI_ICON Or SHGFI_USEFILEATTRIBUTES Or SHGFI_SMALLICON)
            GC.Collect()
            Return Icon.FromHandle(shi.hIcon)
        End Function


        '-------------------------------------------------------------------------------------------------------
        '   ConvertToBitmap
        '   Create a bitmap from a given icon
        '   @param   hIcon   handle to the icon to convert
        '   @result   a bitmap based on the icon
        '-------------------------------------------------------------------------------------------------------
        Public Shared Function ConvertToBitmap(ByVal hIcon As IntPtr) As Bitmap
            ' Gets the icon's colour bitmap via GetIconInfo and builds a managed Bitmap from it.
            ' Afterwards it deletes both GDI bitmaps and destroys the icon handle passed in, so
            ' callers must not use that handle again.
            Dim bmNew As Bitmap
            Dim bm As Bitmap
            Dim hBitmap As IntPtr
            Dim ii As New ICONINFO

            ' GetIconInfo creates new mask and colour bitmaps owned by this method; both are
            ' deleted further down.
            GetIconInfo(hIcon, ii)

            hBitmap = ii.hbmColor
            ' FromHbitmap copies the colour bitmap into a managed Bitmap, so deleting hBitmap
            ' later does not affect bm.
            bm = Image.FromHbitmap(hBitmap)

            '---alpha support only in Windows XP and later
            If (Environment.OSVersion.Version.Major > 5 OrElse (Environment.OSVersion.Version.Major = 5 AndAlso Environment.OSVersion.Version.Minor >= 1)) AndAlso GetColorDepth() = 32 Then
                ' The version test accepts 5.1 and anything with Major above 5 (e.g. 6.1) and
                ' rejects 5.0, because Minor 0 is below 1; the clone gives bmNew its own pixels
                ' instead of sharing the wrapped buffer.
                bmNew = CType(FixAlphaBitmap(bm).Clone(), Bitmap)
            Else
                ' On older systems or displays below 32 bits the icon is rendered by FromHicon,
                ' which does not keep per-pixel alpha.
                bmNew = Bitmap.FromHicon(hIcon)
            End If
            '---release the handles to correct a GDI and memory leak
            DeleteObject(hBitmap)
            ' The mask bitmap is never used but was created by GetIconInfo, so it is deleted
            ' alongside the colour bitmap.
            DeleteObject(ii.hbmMask)
            ' This destroys the caller's icon handle, not a copy of it.
            DestroyIcon(hIcon)
            GC.Collect()
            hBitmap = New IntPtr
            bm = Nothing
            ii = Nothing
            Return bmNew
        End Function
    End Class

    ''' <summary>
    ''' Wraps one shell link COM object per instance; each property getter and setter goes straight
    ''' to that object, and changes reach the disk only through Save.
    ''' </summary>
    Public Class ShellShortcut
        Implements IDisposable

        ''' <summary>
        ''' ANSI layout filled by IShellLinkA.GetPath; the fixed string sizes of 260 and 14
        ''' characters must match the native structure or later fields would be misread.
        ''' </summary>
        <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Ansi)> _
        Public Structure WIN32_FIND_DATAA
            Public dwFileAttributes As Integer
            Public ftCreationTime As System.Runtime.InteropServices. _
                FILETIME
            Public ftLastAccessTime As System.Runtime. _
                InteropServices.FILETIME
            Public ftLastWriteTime As System.Runtime.InteropServices. _
                FILETIME
            Public nFileSizeHigh As Int32
            Public nFileSizeLow As Int32
            Public dwReserved0 As Int32
            Public dwReserved1 As Int32
            <MarshalAs(UnmanagedType.ByValTStr, _
              SizeConst:=MAX_PATH)> Public cFileName As String
            <MarshalAs(UnmanagedType.ByValTStr, _
              SizeConst:=14)> Public cAlternateFileName As String
            ''' <summary>
            ''' A constant takes no space in the structure, so declaring it after the fields does
            ''' not change the marshalled layout.
            ''' </summary>
            Private Const MAX_PATH As Integer = 260
        End Structure

        ''' <summary>
        ''' Unicode counterpart paired with IShellLinkW.GetPath; the field order is the same as in
        ''' the ANSI version.
        ''' </summary>
        <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Unicode)> Public Structure WIN32_FIND_DATAW 'unused here
            Public dwFileAttributes As Integer
            Public ftCreationTime As System.Runtime.InteropServices.FILETIME
            Public ftLastAccessTime As System.Runtime.InteropServices.FILETIME
            Public ftLastWriteTime As System.Runtime.InteropServices.FILETIME
            Public nFileSizeHigh As Int32
            Public nFileSizeLow As Int32
            Public dwReserved0 As Int32
            Public dwReserved1 As Int32
            <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=MAX_PATH)> Public cFileName As String
            <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=14)> Public cAlternateFileName As String
            Private Const MAX_PATH As Integer = 260
        End Structure

        ''' <summary>
        ''' The Flags attribute and power-of-two values let these be combined with Or for the
        ''' Resolve call.
        ''' </summary>
        <Flags()> Public Enum SLR_FLAGS As Integer
            SLR_NO_UI = 1
            SLR_ANY_MATCH = 2
            SLR_UPDATE = 4
            SLR_NOUPDATE = 8
            SLR_NOSEARCH = 16
            SLR_NOTRACK = 32
            SLR_NOLINKINFO = 64
            SLR_INVOKE_MSI = 128
        End Enum

        ''' <summary>
        ''' GetPath flags; the Path getter passes SLGP_UNCPRIORITY.
        ''' </summary>
        <Flags()> Public Enum SLGP_FLAGS As Integer
            SLGP_SHORTPATH = 1
            SLGP_UNCPRIORITY = 2
            SLGP_RAWPATH = 4
        End Enum

        ''' <summary>
        ''' With InterfaceIsIUnknown, methods are bound by vtable slot in declaration order, so
        ''' reordering, adding or removing members here would make calls land on the wrong native
        ''' methods.
        ''' </summary>
        <ComImportAttribute()> _
        <GuidAttribute( _
          "000214EE-0000-0000-C000-000000000046")> _
        <InterfaceTypeAttribute( _
          ComInterfaceType.InterfaceIsIUnknown)> _
        Public Interface IShellLinkA
            ''' <summary>
            ''' The StringBuilder is filled as an ANSI string of at most cchMaxPath characters; pfd
            ''' receives find data about the target.
            ''' </summary>
            Sub GetPath(<Out(), MarshalAs( _
              UnmanagedType.LPStr)> ByVal pszFile As _
              System.Text.StringBuilder, ByVal cchMaxPath As Integer, _
              <Out()> ByRef pfd As WIN32_FIND_DATAA, ByVal fFlags As SLGP_FLAGS)
            Sub GetIDList(ByRef ppidl As IntPtr)
            Sub SetIDList(ByVal pidl As IntPtr)
            Sub GetDescription(<Out(), _
              MarshalAs(UnmanagedType.LPStr)> ByVal pszName As _
              System.Text.StringBuilder, ByVal cchMaxName As Integer)
            Sub SetDescription(<MarshalAs(UnmanagedType.LPStr)> ByVal _
              pszName As String)
            Sub GetWorkingDirectory(<Out(), MarshalAs( _
              UnmanagedType.LPStr)> ByVal pszDir As _
              System.Text.StringBuilder, ByVal cchMaxPath As Integer)
            Sub SetWorkingDirectory(<MarshalAs(UnmanagedType.LPStr)> _
              ByVal pszDir As String)
            Sub GetArguments(<Out(), MarshalAs(UnmanagedType.LPStr)> _
              ByVal pszArgs As System.Text.StringBuilder, ByVal _
              cchMaxPath As Integer)
            Sub SetArguments(<MarshalAs(UnmanagedType.LPStr)> ByVal _
              pszArgs As String)
            Sub GetHotkey(ByRef pwHotkey As Short)
            Sub SetHotkey(ByVal wHotkey As Short)
            Sub GetShowCmd(ByRef piShowCmd As Integer)
            Sub SetShowCmd(ByVal iShowCmd As Integer)
            Sub GetIconLocation(<Out(), MarshalAs( _
              UnmanagedType.LPStr)> ByVal pszIconPath As _
              System.Text.StringBuilder, ByVal cchIconPath As Integer, ByRef piIcon As Integer)
            Sub SetIconLocation(<MarshalAs(UnmanagedType.LPStr)> ByVal _
              pszIconPath As String, ByVal iIcon As Integer)
            Sub SetRelativePath(<MarshalAs(UnmanagedType.LPStr)> ByVal _
              pszPathRel As String, ByVal dwReserved As Integer)
            Sub Resolve(ByVal hwnd As IntPtr, ByVal fFlags As _
              SLR_FLAGS)
            Sub SetPath(<MarshalAs(UnmanagedType.LPStr)> ByVal _
              pszFile As String)
        End Interface

        ''' <summary>
        ''' The same slots as IShellLinkA but with wide-string marshalling and the Unicode find-data
        ''' structure.
        ''' </summary>
        <ComImport(), Guid("000214F9-0000-0000-C000-000000000046"), _
        InterfaceType(ComInterfaceType.InterfaceIsIUnknown)> _
        Public Interface IShellLinkW        'unused here
            Sub GetPath(<Out(), MarshalAs(UnmanagedType.LPWStr)> ByVal _
               pszFile As System.Text.StringBuilder, ByVal cchMaxPath _
               As Integer, <Out()> ByRef pfd As WIN32_FIND_DATAW, ByVal fFlags As SLGP_FLAGS)
            Sub GetIDList(ByRef ppidl As IntPtr)
            Sub SetIDList(ByVal pidl As IntPtr)
            Sub GetDescription(<Out(), MarshalAs(UnmanagedType. _
               LPWStr)> ByVal pszName As System.Text.StringBuilder, _
               ByVal cchMaxName As Integer)
            Sub SetDescription(<MarshalAs(UnmanagedType.LPWStr)> ByVal _
               pszName As String)
            Sub GetWorkingDirectory(<Out(), MarshalAs(UnmanagedType. _
               LPWStr)> ByVal pszDir As System.Text.StringBuilder, _
               ByVal cchMaxPath As Integer)
            Sub SetWorkingDirectory(<MarshalAs(UnmanagedType.LPWStr)> _
               ByVal pszDir As String)
            Sub GetArguments(<Out(), MarshalAs(UnmanagedType.LPWStr)> _
               ByVal pszArgs As System.Text.StringBuilder, ByVal _
               cchMaxPath As Integer)
            Sub SetArguments(<MarshalAs(UnmanagedType.LPWStr)> ByVal _
               pszArgs As String)
            Sub GetHotkey(ByRef pwHotkey As Short)
            Sub SetHotkey(ByVal wHotkey As Short)
            Sub GetShowCmd(ByRef piShowCmd As Integer)
            Sub SetShowCmd(ByVal iShowCmd As Integer)
            Sub GetIconLocation(<Out(), MarshalAs( _
               UnmanagedType.LPWStr)> ByVal pszIconPath As _
               System.Text.StringBuilder, ByVal cchIconPath As Integer, _
               ByRef piIcon As Integer)
            Sub SetIconLocation(<MarshalAs(UnmanagedType.LPWStr)> ByVal _
               pszIconPath As String, ByVal iIcon As Integer)
            Sub SetRelativePath(<MarshalAs(UnmanagedType.LPWStr)> ByVal _
               pszPathRel As String, ByVal dwReserved As Integer)
            Sub Resolve(ByVal hwnd As IntPtr, ByVal fFlags As _
               SLR_FLAGS)
            Sub SetPath(<MarshalAs(UnmanagedType.LPWStr)> ByVal _
               pszFile As String)
        End Interface

        ''' <summary>
        ''' Obtained by casting the link object, which queries the same COM object for this
        ''' interface; Load and Save take wide-string paths even though the link is used through the
        ''' ANSI interface.
        ''' </summary>
        <ComImport(), _
          Guid("0000010B-0000-0000-C000-000000000046"), _
          InterfaceType(ComInterfaceType.InterfaceIsIUnknown)> _
        Public Interface IPersistFile
            Sub GetClassID(<Out()> ByRef pClassID As Guid)
            ''' <summary>
            ''' PreserveSig returns the raw HRESULT as an Integer instead of throwing on failure
            ''' codes.
            ''' </summary>
            <PreserveSig()> Function IsDirty() As Integer
            Sub Load(<MarshalAs(UnmanagedType.LPWStr)> ByVal _
              pszFileName As String, ByVal dwMode As Integer)
            Sub Save(<MarshalAs(UnmanagedType.LPWStr)> ByVal _
              pszFileName As String, <MarshalAs(UnmanagedType.Bool)> _
              ByVal fRemember As Boolean)
            Sub SaveCompleted(<MarshalAs(UnmanagedType.LPWStr)> ByVal _
              pszFileName As String)
            Sub GetCurFile(ByRef ppszFileName As IntPtr)
        End Interface

        ''' <summary>
        ''' ExtractIcon is used by the Icon property, and DestroyIcon frees the handle it returns
        ''' once a managed copy exists.
        ''' </summary>
        Private Class Native
            <DllImport("shell32.dll", EntryPoint:="ExtractIcon", _
              CharSet:=CharSet.Auto)> _
            Public Shared Function ExtractIcon(ByVal hInst As IntPtr, _
              ByVal lpszExeFileName As String, ByVal nIconIndex As _
              Integer) As IntPtr
            End Function
            <DllImport("user32.dll", EntryPoint:="DestroyIcon")> _
            Public Shared Function DestroyIcon(ByVal hIcon As IntPtr) _
              As Boolean
            End Function
        End Class

        ''' <summary>
        ''' INFOTIPSIZE sizes the buffers for arguments and description; MAX_PATH sizes those for
        ''' paths and the working directory.
        ''' </summary>
        Private Const INFOTIPSIZE As Integer = 1024
        Private Const MAX_PATH As Integer = 260
        ''' <summary>
        ''' Show commands stored in the shortcut; 7 shows minimized without activating the window.
        ''' </summary>
        Private Const SW_SHOWNORMAL As Integer = 1
        Private Const SW_SHOWMINIMIZED As Integer = 2
        Private Const SW_SHOWMAXIMIZED As Integer = 3
        Private Const SW_SHOWMINNOACTIVE As Integer = 7

        ''' <summary>
        ''' The only reference to the COM object; it is Nothing after Dispose, and every property
        ''' then fails with a NullReferenceException.
        ''' </summary>
        Private m_Link As IShellLinkA
        ''' <summary>
        ''' The file Save writes to, kept even when no shortcut existed there at construction.
        ''' </summary>
        Private m_sPath As String

        ''' <summary>
        ''' Creates a fresh shell link from its CLSID, then loads the existing shortcut at linkPath
        ''' if there is one; otherwise the object starts empty and Save creates the file.
        ''' </summary>
        Public Sub New(ByVal linkPath As String)
            Dim clsid As Guid = New Guid("00021401-0000-0000-C000-000000000046")

            Dim t As Type = Type.GetTypeFromCLSID(clsid)
            ' The cast queries the new COM object for IShellLinkA and throws if the object does
            ' not provide it.
            m_Link = CType(Activator.CreateInstance(t), IShellLinkA)
            m_sPath = linkPath

            If File.Exists(linkPath) Then
                Dim file As IPersistFile = CType(m_Link, IPersistFile)
                ' Mode 0 opens the file for reading only; writing happens later through
                ' IPersistFile.Save.
                file.Load(linkPath, 0)
            End If
        End Sub
        ''' <summary>
        ''' Releases this wrapper's reference to the COM object and clears the field, so a second
        ''' call does nothing.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose

            If m_Link IsNot Nothing Then
                Runtime.InteropServices.Marshal.ReleaseComObject(m_Link)
                m_Link = Nothing
            End If
        End Sub

        Public Property Arguments() As String
            Get
                Dim sb As StringBuilder = New StringBuilder(INFOTIPSIZE)
                ' The link fills at most INFOTIPSIZE (1024) characters, so longer arguments come
                ' back truncated.
                m_Link.GetArguments(sb, sb.Capacity)
                Return sb.ToString()
            End Get
            Set(ByVal value As String)
                m_Link.SetArguments(value)
            End Set
        End Property

        Public Property Description() As String
            Get
                Dim sb As StringBuilder = New StringBuilder(INFOTIPSIZE)
                ' Same 1024-character buffer as Arguments.
                m_Link.GetDescription(sb, sb.Capacity)
                Return sb.ToString()
            End Get
            Set(ByVal value As String)
                m_Link.SetDescription(value)
            End Set
        End Property

        Public Property WorkingDirectory() As String
            Get
                Dim sb As StringBuilder = New StringBuilder(MAX_PATH)
                ' Filled into a MAX_PATH (260) character buffer.
                m_Link.GetWorkingDirectory(sb, sb.Capacity)
                Return sb.ToString()
            End Get
            Set(ByVal value As String)
                m_Link.SetWorkingDirectory(value)
            End Set
        End Property

        Public Property Path() As String
            Get

                Dim wfd As New WIN32_FIND_DATAA
                Dim sb As New StringBuilder(MAX_PATH)
                ' wfd must be passed for the signature but is discarded; only the target path
                ' string is returned.
                m_Link.GetPath(sb, sb.Capacity, wfd, SLGP_FLAGS. _
                SLGP_UNCPRIORITY)
                Return sb.ToString()
            End Get

            Set(ByVal value As String)
                m_Link.SetPath(value)
            End Set
        End Property

        Public Property IconPath() As String
            Get
                Dim index As Integer
                Dim sb As StringBuilder = New StringBuilder(MAX_PATH)
                ' index is only needed by the signature; IconIndex reads it through the same call.
                m_Link.GetIconLocation(sb, sb.Capacity, index)
                Return sb.ToString()
            End Get
            Set(ByVal value As String)
                ' Stores the new path together with the current index, read through IconIndex, so
                ' setting the path keeps the index.
                m_Link.SetIconLocation(value, IconIndex)
            End Set
        End Property

        Public Property IconIndex() As Integer
            Get
                Dim index As Integer
                Dim sb As StringBuilder = New StringBuilder(MAX_PATH)
                m_Link.GetIconLocation(sb, sb.Capacity, index)
                Return index
            End Get
            Set(ByVal value As Integer)
                ' Reads IconPath first so that changing the index keeps the existing icon path.
                m_Link.SetIconLocation(IconPath, value)
            End Set
        End Property

        Public ReadOnly Property Icon() As Icon
            Get
                Dim index As Integer
                Dim sb As StringBuilder = New StringBuilder(MAX_PATH)
                m_Link.GetIconLocation(sb, sb.Capacity, index)

                ' The module's instance handle is the hInst argument ExtractIcon requires.
                Dim hInst As IntPtr = Runtime.InteropServices.Marshal.GetHINSTANCE( _
                  Me.GetType().Module)

                ' Extracts the icon at the location stored in the link; the handle is owned by
                ' this code and must be destroyed.
                Dim hIcon As IntPtr = Native.ExtractIcon( _
                  hInst, sb.ToString, index)

                ' A zero handle means no icon could be extracted, e.g. when the link has no icon
                ' location, and the property returns Nothing.
                If (hIcon.ToInt32 = 0) Then
                    Return Nothing
                End If

                Dim tmp As Icon = Drawing.Icon.FromHandle(hIcon)
                ' The clone owns its own copy, so the wrapper and the native handle can both be
                ' freed before returning.
                Dim iconCopy As Icon = CType(tmp.Clone(), Icon)

                tmp.Dispose()
                Native.DestroyIcon(hIcon)

                Return iconCopy
            End Get
        End Property

        Public Property WindowStyle() As ProcessWindowStyle
            Get
                ' Getter mapping: 2 and 7 give Minimized, 3 gives Maximized, and anything else,
                ' including 1, gives Normal.
                Dim show As Integer
                m_Link.GetShowCmd(show)

                Select Case show
                    Case SW_SHOWMINIMIZED, SW_SHOWMINNOACTIVE
                        Return ProcessWindowStyle.Minimized
                    Case SW_SHOWMAXIMIZED
                        Return ProcessWindowStyle.Maximized
                    Case Else
                        Return ProcessWindowStyle.Normal
                End Select
            End Get
            Set(ByVal newStyle As ProcessWindowStyle)
                Dim style As Integer
                Select Case newStyle
                    Case ProcessWindowStyle.Normal
                        style = SW_SHOWNORMAL
                    Case ProcessWindowStyle.Minimized
                        ' Minimized is stored as 7 rather than 2, which the getter maps back to
                        ' Minimized, so a set followed by a get returns the same style.
                        style = SW_SHOWMINNOACTIVE
                    Case ProcessWindowStyle.Maximized
                        style = SW_SHOWMAXIMIZED
                    Case Else
                        ' Hidden, the only other ProcessWindowStyle value, has no matching
                        ' shortcut show command and is rejected.
                        Throw New ArgumentException( _
                          "Unsupported ProcessWindowStyle value.")
                End Select
                m_Link.SetShowCmd(style)
            End Set
        End Property

        'note Keys.Alt Or Keys.Control will not encode correctly,
        '   hopefully no one asks for them
        Public Property Hotkey() As Keys
            Get
                ' The native hotkey keeps the key in the low byte and the modifiers in the high
                ' byte; multiplying the high byte by 256 moves it to where Keys keeps modifier
                ' flags. E.g. &H241 becomes &H200 * 256 = &H20000 (Control) Or &H41 (A), which is
                ' Control+A.
                Dim key As Integer
                Dim mod_ As Short

                m_Link.GetHotkey(mod_)

                key = (CType(mod_, Integer) And &HFF00) * 256 _
                  Or (mod_ And &HFF)
                Return CType(key, Keys)
            End Get
            Set(ByVal key As Keys)
                ' A key with nothing above the low 16 bits has no modifier and is rejected with an
                ' ArgumentException.
                If (key And Not &HFFFF) = 0 Then
                    Throw New ArgumentException( _
                      "Hotkey must include a modifier key.")
                End If

                ' The reverse of the getter: modifier bits divided by 256 move down into the high
                ' byte and are combined with the low 16 bits. E.g. Control+A (&H20041) gives &H200
                ' Or &H41 = &H241.
                Dim mod_ As Short = CType(CType((CType(key, Integer) _
                  And Not &HFFFF) \ 256, Short) Or CType((CType(key, _
                  Integer) And &HFFFF), Short), Short)

                m_Link.SetHotkey(mod_)
            End Set
        End Property

        ''' <summary>
        ''' Writes the link to m_sPath; fRemember True makes that path the object's current file.
        ''' Nothing on disk changes until this is called.
        ''' </summary>
        Public Sub Save()
            Dim file As IPersistFile = _
                CType(m_Link, IPersistFile)
            file.Save(m_sPath, True)

        End Sub

        ''' <summary>
        ''' Returns the COM object itself rather than a copy, so callers share it with this wrapper,
        ''' and it is Nothing after Dispose.
        ''' </summary>
        Public ReadOnly Property ShellLink() As Object
            Get
                Return m_Link
            End Get
        End Property
    End Class
End Class
