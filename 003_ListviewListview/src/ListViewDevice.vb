' ColumnType gives integer codes for column data kinds, and LvSysImageList asks the shell through
' coredll.dll's SHGetFileInfo for a file's icon in small or large size, optionally in the selected
' state. Each of the four getters fills its own fresh SHFILEINFO and releases the shell's handle
' before returning, so calls share no state and may come in any order.
Imports System.Runtime.InteropServices


''' <summary>
''' The codes are instance fields rather than constants, so reading one needs an instance; the
''' numbering has gaps such as 3, 10 and 12.
''' </summary>
Public Class ColumnType
    Public BigInt As Integer = 0
    Public Binary As Integer = 1
    Public Bit As Integer = 2
    Public cDateTime As Integer = 4
    Public cDecimal As Integer = 5
    Public Float As Integer = 6
    Public Image As Integer = 7
    Public Int As Integer = 8
    Public Money As Integer = 9
    Public NText As Integer = 11
    Public Real As Integer = 13
    Public SmallInt As Integer = 16
    Public SmallMoney As Integer = 17
    Public Timestamp As Integer = 19
    Public TinyInt As Integer = 20
    Public UniqueIdentifier As Integer = 14
    Public VarBinary As Integer = 21
    Public cVariant As Integer = 23
    Public Xml As Integer = 25
    Public Filesize As Integer = 31
End Class

Public Class LvSysImageList

    Private Const SHGFI_ICON As UInt32 = &H100
    ''' <summary>
    ''' Large is the value zero, so a large icon is what the shell returns whenever the small bit is
    ''' left clear.
    ''' </summary>
    Private Const SHGFI_LARGEICON As UInt32 = &H0
    Private Const SHGFI_SMALLICON As UInt32 = &H1
    Private Const SHGFI_SELECTICON As UInt32 = &H40000

    <System.Runtime.InteropServices.DllImport("coredll.dll")> _
    Private Shared Function SHGetFileInfo(ByVal pszPath As String, ByVal dwFileAttributes As UInt32, ByRef psfi As SHFILEINFO, ByVal cbSizeFileInfo As UInt32, ByVal uFlags As UInt32) As IntPtr

    End Function

    ''' <summary>
    ''' Each icon is handed on as a copy, and the shell's handle is destroyed with this.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport("coredll.dll")> _
    Private Shared Function DestroyIcon(ByVal hIcon As IntPtr) As Boolean

    End Function


    Public Function GetSystemIconSmall(ByVal file As String) As Icon
        Dim fi As New SHFILEINFO()
        ' SHGFI_ICON asks the shell to put an icon handle in fi.hIcon, and the size passed comes
        ' from Marshal.SizeOf, so it always matches the structure's marshalled layout.
        SHGetFileInfo(file, 0, fi, CType(Marshal.SizeOf(fi), UInt32), SHGFI_ICON Or SHGFI_SMALLICON)
        GetSystemIconSmall = Icon.FromHandle(fi.hIcon).Clone()
        DestroyIcon(fi.hIcon)
    End Function

    Public Function GetSystemIconLarge(ByVal file As String) As Icon
        Dim fi As New SHFILEINFO()
        SHGetFileInfo(file, 0, fi, CType(Marshal.SizeOf(fi), UInt32), SHGFI_ICON Or SHGFI_LARGEICON)
        GetSystemIconLarge = Icon.FromHandle(fi.hIcon).Clone()
        DestroyIcon(fi.hIcon)
    End Function

    Public Function GetSystemIconSmallSelected(ByVal file As String) As Icon
        Dim fi As New SHFILEINFO()
        ' Adding SHGFI_SELECTICON makes the combined flags &H100 Or &H1 Or &H40000 = &H40101,
        ' asking for the icon in its selected look.
        SHGetFileInfo(file, 0, fi, CType(Marshal.SizeOf(fi), UInt32), SHGFI_ICON Or SHGFI_SMALLICON Or SHGFI_SELECTICON)
        GetSystemIconSmallSelected = Icon.FromHandle(fi.hIcon).Clone()
        DestroyIcon(fi.hIcon)
    End Function

    Public Function GetSystemIconLargeSelected(ByVal file As String) As Icon
        Dim fi As New SHFILEINFO()
        SHGetFileInfo(file, 0, fi, CType(Marshal.SizeOf(fi), UInt32), SHGFI_ICON Or SHGFI_LARGEICON Or SHGFI_SELECTICON)
        GetSystemIconLargeSelected = Icon.FromHandle(fi.hIcon).Clone()
        DestroyIcon(fi.hIcon)
    End Function

    ''' <summary>
    ''' The fixed buffer lengths of 260 and 80 characters set the structure's marshalled size.
    ''' </summary>
    Private Structure SHFILEINFO
        Public hIcon As IntPtr
        Public iIcon As IntPtr
        Public dwAttributes As UInt32
        <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=260)> Public szDisplayName As String
        <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=80)> Public szTypeName As String
    End Structure

End Class
