' Declares the Win32 constants, structures and P/Invoke signatures used for drive listing, file
' search, shell icons, network-drive dialogs and folder browsing. A few wrappers turn the raw
' calls into strings: GetLogicalDrives, IsDriveReady and ExecuteApplication. The nested Win32API
' class groups the folder-browse calls with the shell allocator, which frees the item-id lists
' those calls return.
Option Strict Off
Option Explicit On 
Imports System.Runtime.InteropServices
Imports System.Text
Imports System
Imports System.Windows.Forms
Imports System.Drawing

Module mWinAPI

  ''' <summary>
  ''' 260 is the Windows path limit. It sizes the drive-string buffer and the fixed name fields of
  ''' WIN32_FIND_DATA.
  ''' </summary>
  Public Const MAX_PATH As Long = 260&
  Public Const AMAX_PATH As Long = 260&
  Public Const SW_SHOWNORMAL As Long = 1

  ' File types
  Public Const DRIVE_UNKNOWN As Long = 0
  Public Const DRIVE_NO_ROOT_DIR As Long = 1
  Public Const DRIVE_REMOVABLE As Long = 2
  Public Const DRIVE_FIXED As Long = 3
  Public Const DRIVE_REMOTE As Long = 4
  Public Const DRIVE_CDROM As Long = 5
  Public Const DRIVE_RAMDISK As Long = 6
  Private Const WM_USER As Long = &H400&

  ' Only used for a network drive.
  Public Const RESOURCETYPE_DISK As Long = 1

  Public Const NO_ERROR As Long = 0

  '  Type:= FILE_ATTRIBUTE_???
  Public Const FILE_ATTRIBUTE_ARCHIVE As Long = &H20
  Public Const FILE_ATTRIBUTE_COMPRESSED As Long = &H800
  Public Const FILE_ATTRIBUTE_DIRECTORY As Long = &H10
  Public Const FILE_ATTRIBUTE_HIDDEN As Long = &H2
  Public Const FILE_ATTRIBUTE_NORMAL As Long = &H80
  Public Const FILE_ATTRIBUTE_READONLY As Long = &H1
  Public Const FILE_ATTRIBUTE_SYSTEM As Long = &H4

  ' ListView and TreeView messages
  Public Const LVM_FIRST As Long = &H1000
  ''' <summary>
  ''' The list and tree messages go through SendMessage with the control's handle. The SETIMAGELIST
  ''' messages take an image-list handle in lParam.
  ''' </summary>
  Public Const LVM_SETIMAGELIST As Long = (LVM_FIRST + 3)
  Public Const LVM_GETTOPINDEX As Long = (LVM_FIRST + 39)
  Public Const LVM_GETCOUNTPERPAGE As Long = (LVM_FIRST + 40)
  Public Const TV_FIRST As Long = &H1100
  Public Const TVM_SETIMAGELIST As Long = (TV_FIRST + 9)

  ' Win32 API
  Public Declare Auto Function DestroyIcon Lib "user32" (ByVal hIcon As Integer) As Integer
  Public Declare Auto Function ShellExecute Lib "shell32.dll" (ByVal hwnd As Integer, ByVal lpOperation As String, ByVal lpFile As String, ByVal lpParameters As String, ByVal lpDirectory As String, ByVal nShowCmd As Integer) As Integer
  ''' <summary>
  ''' The returned handle goes to FindNextFile until that returns 0, and then to FindClose. A failed
  ''' first call returns -1.
  ''' </summary>
  Public Declare Auto Function FindFirstFile Lib "kernel32" Alias "FindFirstFileW" (ByVal fileName As String, <System.Runtime.InteropServices.In(), System.Runtime.InteropServices.Out()> ByRef findFileData As WIN32_FIND_DATA) As Integer
  Public Declare Auto Function FindNextFile Lib "kernel32" Alias "FindNextFileW" (ByVal hFindFile As Integer, <System.Runtime.InteropServices.In(), System.Runtime.InteropServices.Out()> ByRef lpFindFileData As WIN32_FIND_DATA) As Integer
  Public Declare Auto Function FindClose Lib "kernel32" (ByVal hFindFile As Integer) As Integer
  ''' <summary>
  ''' The result is one of the DRIVE_ constants above, for a root such as "C:\".
  ''' </summary>
  Public Declare Auto Function GetDriveType Lib "kernel32" Alias "GetDriveTypeW" (ByVal nDrive As String) As Integer
  ''' <summary>
  ''' pszPath goes as a plain string, so Nothing (vbNullString) reaches the DLL as NULL.
  ''' </summary>
  Public Declare Auto Function SHGetFileInfo Lib "shell32.dll" (<MarshalAs(UnmanagedType.LPTStr)> ByVal pszPath As String, ByVal dwFileAttributes As Integer, ByRef psfi As SHFILEINFO, ByVal cbFileInfo As Integer, ByVal uFlags As Integer) As IntPtr
  ''' <summary>
  ''' With SHGFI.PIDL the item-id list itself goes in place of the path.
  ''' </summary>
  Public Declare Auto Function SHGetFileInfo Lib "shell32.dll" (ByVal pidl As IntPtr, ByVal dwFileAttributes As Integer, ByRef psfi As SHFILEINFO, ByVal cbFileInfo As Integer, ByVal uFlags As Integer) As IntPtr
  Public Declare Auto Function SendMessage Lib "user32" (ByVal hWnd As IntPtr, ByVal wMsg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Integer
  ''' <summary>
  ''' With RESOURCETYPE_DISK these show the map and disconnect network drive dialogs. They return
  ''' NO_ERROR on success.
  ''' </summary>
  Public Declare Auto Function WNetConnectionDialog Lib "mpr.dll" (ByVal hwnd As Integer, ByVal dwType As Integer) As Integer
  Public Declare Auto Function WNetDisconnectDialog Lib "mpr.dll" (ByVal hwnd As Integer, ByVal dwType As Integer) As Integer
  ''' <summary>
  ''' Returns -1 when the path cannot be read. Otherwise it returns the FILE_ATTRIBUTE_ bits.
  ''' </summary>
  Public Declare Auto Function GetFileAttributes Lib "kernel32.dll" (ByVal lpFileName As String) As Integer
  ''' <summary>
  ''' Fills lpBuffer with the roots, each followed by a NUL, and returns the length used.
  ''' </summary>
  Public Declare Auto Function GetLogicalDriveStrings Lib "kernel32" Alias "GetLogicalDriveStringsW" (ByVal nBufferLength As Integer, ByVal lpBuffer As String) As Integer

  ''' <summary>
  ''' The roots joined, three characters each and upper case: "C:\D:\".
  ''' </summary>
  Public Function GetLogicalDrives() As String
    ' The call writes "C:\", NUL, "D:\", NUL and returns the characters used, without the final
    ' NUL. Each drive takes 4 characters, so all 26 fit in 104 of the 260.
    Dim stBuffer As String = Space(MAX_PATH)
    Dim intLen As Integer = GetLogicalDriveStrings(MAX_PATH, stBuffer)
    ' Left drops the unused spaces and Replace drops the NULs: "C:\", NUL, "D:\", NUL becomes
    ' "C:\D:\".
    Return UCase(Replace(Left(stBuffer, intLen), vbNullChar, ""))
  End Function

  ''' <summary>
  ''' "R" when the root can be read, "N" when it cannot (no media); never throws.
  ''' </summary>
  Public Function IsDriveReady(ByVal root As String) As String
    Try
      ' An empty CD drive such as "D:\" makes GetFileAttributes return -1, so the function gives
      ' "N".
      If GetFileAttributes(root) <> -1 Then Return "R"
    Catch
    End Try
    Return "N"
  End Function

  ''' <summary>
  ''' Opens fileName in directory with the program the shell associates with it.
  ''' </summary>
  Public Sub ExecuteApplication(ByVal hwnd As Integer, ByVal fileName As String, ByVal directory As String)
    ' The return value is discarded, so a failed launch goes unreported. No parameters are passed.
    ShellExecute(hwnd, "open", fileName, "", directory, SW_SHOWNORMAL)
  End Sub


  ''' <summary>
  ''' The flags are combined with Or into uFlags. ICON Or SMALLICON (&amp;H101) puts a small icon
  ''' handle in hIcon, which is later released with DestroyIcon. SYSICONINDEX fills iIcon with an
  ''' index into the system image list. USEFILEATTRIBUTES makes the shell go by dwFileAttributes
  ''' instead of reading the file.
  ''' </summary>
  Public Enum SHGFI As Integer
    OPENICON = &H2
    SMALLICON = &H1
    LARGEICON = &H0
    PIDL = &H8
    ICON = &H100
    ICONLOCATION = &H1000
    DISPLAYNAME = &H200
    TYPENAME = &H400
    SYSICONINDEX = &H4000
    USEFILEATTRIBUTES = &H10
    SHELLICONSIZE = &H4
    EXETYPE = &H2000
    LINKOVERLAY = &H8000
  End Enum

  ''' <summary>
  ''' The two halves form one 64-bit count of 100-nanosecond intervals since 1601: high times 2^32
  ''' plus low.
  ''' </summary>
  <StructLayout(LayoutKind.Sequential)> Public Structure FILETIME
    Public dwLowDateTime As Integer
    Public dwHighDateTime As Integer
  End Structure

  ''' <summary>
  ''' The field order and the fixed lengths of 260 and 80 characters must match the shell's
  ''' structure. cbFileInfo is the marshaled size of this structure.
  ''' </summary>
  <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Auto)> Public Structure SHFILEINFO
    Public hIcon As IntPtr ' Handle to the icon representing the file
    Public iIcon As Integer ' Index of the icon within ImageList
    Public dwAttributes As Integer ' SFGAO_ flags
    <MarshalAs(UnmanagedType.ByValTStr, sizeconst:=260)> Public szDisplayName As String
    <MarshalAs(UnmanagedType.ByValTStr, sizeconst:=80)> Public szTypeName As String
  End Structure


  ''' <summary>
  ''' These are the same bits as the constants above, plus the encrypted bit at 16384 (&amp;H4000).
  ''' </summary>
  Public Enum FILE_ATTRIBUTES As Integer
    FILE_ATTRIBUTE_READONLY = 1
    FILE_ATTRIBUTE_ARCHIVE = &H20
    FILE_ATTRIBUTE_SYSTEM = 4
    FILE_ATTRIBUTE_HIDDEN = 2
    FILE_ATTRIBUTE_NORMAL = &H80
    FILE_ATTRIBUTE_ENCRYPTED = 16384
  End Enum

  ''' <summary>
  ''' The file size is nFileSizeHigh times 2^32 plus nFileSizeLow. High 1 and low 0 gives 4294967296
  ''' bytes.
  ''' </summary>
  <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Auto)> Public Structure WIN32_FIND_DATA
    Public dwFileAttributes As Integer
    Public ftCreationTime As FILETIME
    Public ftLastAccessTime As FILETIME
    Public ftLastWriteTime As FILETIME
    Public nFileSizeHigh As Integer
    Public nFileSizeLow As Integer
    Public dwReserved0 As Integer
    Public dwReserved1 As Integer
    ''' <summary>
    ''' ByValTStr stores the name inline as a fixed block of MAX_PATH characters, which keeps the
    ''' marshaled layout the same size for every call.
    ''' </summary>
    <MarshalAs(UnmanagedType.ByValTStr, sizeconst:=MAX_PATH), VBFixedString(MAX_PATH)> Public cFileName As String
    <MarshalAs(UnmanagedType.ByValTStr, sizeconst:=AMAX_PATH), VBFixedString(AMAX_PATH)> Public cAlternateFileName As String
  End Structure

  'NOTE: A virtaul folder called "My Computer" can't be resolved with
  'the MyDocuments CSIDL. You specify the
  'CSIDL_DRIVES CSIDL value to get this folder. 
  Enum FolderID As Integer
    ''' <summary>
    ''' These are CSIDL values, passed as nFolder to SHGetSpecialFolderLocation to get an item-id
    ''' list for the folder.
    ''' </summary>
    Desktop = &H0&
    Printers = &H4&
    MyDocuments = &H5&
    Favorites = &H6&
    Recent = &H8&
    SendTo = &H9&
    StartMenu = &HB&
    MyComputer = &H11&
    NetworkNeighborhood = &H12&
    Templates = &H15&
    MyPictures = &H27
    NetAndDialUpConnections = &H31&
  End Enum


  Public Class Win32API
    ''' <summary>
    ''' Supplies an owner window for dialogs such as SHBrowseForFolder.
    ''' </summary>
    Declare Function GetActiveWindow Lib "user32" () As IntPtr

    ''' <summary>
    ''' The result of SHGetMalloc is ignored, so shMalloc stays Nothing if the call fails. Callers
    ''' use IMalloc.Free on the item-id lists returned by SHBrowseForFolder and
    ''' SHGetSpecialFolderLocation.
    ''' </summary>
    Shared Function GetSHMalloc() As IMalloc
      Dim shMalloc As IMalloc = Nothing
      Shell32.SHGetMalloc(shMalloc)
      Return shMalloc
    End Function

    Class Shell32
      ''' <summary>
      ''' These values are combined into BROWSEINFO.ulFlags. RestrictToFilesystem Or NewDialogStyle
      ''' gives &amp;H41.
      ''' </summary>
      <Flags()> Enum BffStyles
        RestrictToFilesystem = &H1
        RestrictToDomain = &H2
        RestrictToSubfolders = &H8
        ShowTextBox = &H10
        ValidateSelection = &H20
        NewDialogStyle = &H40
        BrowseForComputer = &H1000
        BrowseForPrinter = &H2000
        BrowseForEverything = &H4000
      End Enum
      ''' <summary>
      ''' Only a function pointer reaches the shell, so the delegate must stay referenced for as
      ''' long as the dialog runs.
      ''' </summary>
      Delegate Function BFFCALLBACK(ByVal hwnd As IntPtr, ByVal uMsg As UInteger, ByVal lParam As IntPtr, ByVal lpData As IntPtr) As Integer

      <StructLayout(LayoutKind.Sequential, Pack:=8)> Structure BROWSEINFO
        Public hwndOwner As IntPtr
        Public pidlRoot As IntPtr
        ''' <summary>
        ''' Being an IntPtr, this needs a caller-allocated buffer of at least MAX_PATH characters,
        ''' which receives the chosen item's display name.
        ''' </summary>
        Public pszDisplayName As IntPtr
        <MarshalAs(UnmanagedType.LPTStr)> Public lpszTitle As String
        Public ulFlags As Int32
        <MarshalAs(UnmanagedType.FunctionPtr)> Public lpfn As BFFCALLBACK
        Public lParam As IntPtr
        Public iImage As Int32
      End Structure

      Declare Function SHGetMalloc Lib "shell32" (<Out()> ByRef ppMalloc As IMalloc) As Int32
      Declare Auto Function SHGetSpecialFolderLocation Lib "shell32" (ByVal hwndOwner As IntPtr, ByVal nFolder As Int32, ByRef ppidl As IntPtr) As Int32
      ''' <summary>
      ''' The StringBuilder needs a capacity of at least MAX_PATH. The call returns 0 for virtual
      ''' folders that have no file-system path, such as My Computer.
      ''' </summary>
      Declare Auto Function SHGetPathFromIDList Lib "shell32" (ByVal pidl As IntPtr, ByVal Path As StringBuilder) As Int32
      ''' <summary>
      ''' Returns the chosen item-id list, or IntPtr.Zero when the dialog is cancelled.
      ''' </summary>
      Declare Auto Function SHBrowseForFolder Lib "shell32" (ByRef bi As BROWSEINFO) As IntPtr

    End Class

    ''' <summary>
    ''' The method order must follow the COM vtable after IUnknown. PreserveSig passes results back
    ''' as plain values instead of turning failures into exceptions.
    ''' </summary>
    <ComImport(), Guid("00000002-0000-0000-C000-000000000046"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)> Interface IMalloc
      <PreserveSig()> Function Alloc(ByVal cb As Int32) As IntPtr
      <PreserveSig()> Function Realloc(ByVal pv As IntPtr, ByVal cb As Int32) As IntPtr
      <PreserveSig()> Sub Free(ByVal pv As IntPtr)
      <PreserveSig()> Function GetSize(ByVal pv As IntPtr) As Int32
      <PreserveSig()> Function DidAlloc(ByVal pv As IntPtr) As Int32
      <PreserveSig()> Sub HeapMinimize()
    End Interface
  End Class
End Module
