' Declares the kernel32 profile-string and disk-space functions that ModuleCommon wraps, binding
' the ANSI ("A") entry points so strings are marshalled as ANSI.
Imports System.Runtime.InteropServices
Imports System.Security

<SuppressUnmanagedCodeSecurity()> _
Friend NotInheritable Class SafeNativeMethods

    ''' <summary>
    ''' The private constructor stops instantiation, since the class only hosts Declare statements.
    ''' </summary>
    Private Sub New()
    End Sub

    '文件操作必备函数声明GetPrivateProfileString和WritePrivateProfileString
    Declare Function WritePrivateProfileString Lib "kernel32" Alias "WritePrivateProfileStringA" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpString As String, ByVal lpFileName As String) As Integer
    Declare Function GetPrivateProfileString Lib "kernel32" Alias "GetPrivateProfileStringA" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpDefault As String, ByVal lpReturnedString As String, ByVal nSize As Integer, ByVal lpFileName As String) As Integer

    ''' <summary>
    ''' Each ByRef Long is passed as a pointer to a 64-bit count that the API fills in.
    ''' </summary>
    Declare Function GetDiskFreeSpaceEx Lib "kernel32" Alias "GetDiskFreeSpaceExA" _
             (ByVal lpDirectoryName As String, ByRef lpFreeBytesAvailableToCaller As Long, ByRef lpTotalNumberOfBytes As Long, ByRef lpTotalNumberOfFreeBytes As Long) As Integer
End Class
