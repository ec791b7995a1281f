' Reads and writes keys in System.ini in the startup folder through the ANSI Win32 profile
' functions. mypath builds that path once in myini's constructor, and every GetINI and WriteINI
' call uses it.
Imports System
Imports System.Runtime.InteropServices
Public Class myini
    Private Declare Function GetPrivateProfileString Lib "kernel32" Alias "GetPrivateProfileStringA" _
          (ByVal lpApplicationName As String, ByVal lpKeyName As String, _
           ByVal lpDefault As String, ByVal lpReturnedString As String, _
           ByVal nSize As Int32, ByVal lpFileName As String) As Int32
    Private Declare Function WritePrivateProfileString Lib "kernel32" Alias "WritePrivateProfileStringA" _
          (ByVal lpApplicationName As String, ByVal lpKeyName As String, _
           ByVal lpString As String, ByVal lpFileName As String) As Int32
    Dim FileName As String
    ''' <summary>
    ''' Size of the read buffer; longer values are cut off.
    ''' </summary>
    Const INI_LONG As Long = 5000&
    Sub New()
        Dim p As New mypath
        FileName = p.Getinipath
    End Sub
    Function GetINI(ByVal Section As String, ByVal KeyName As String, ByVal lpDefault As String) As String
        Dim IniVal As String
        GetINI = ""
        IniVal = ""
        ' Pads the string with spaces to give the API a writable buffer of INI_LONG characters.
        IniVal = Microsoft.VisualBasic.LSet(IniVal, INI_LONG)
        Call GetPrivateProfileString(Section, KeyName, lpDefault, _
            IniVal, Len(IniVal), FileName)
        ' Keeps the text before the terminating NUL. For example, "3" followed by a NUL gives
        ' InStr 2 and Left 1, so "3". When the key is missing, lpDefault is what gets returned.
        GetINI = Microsoft.VisualBasic.Left(IniVal, InStr(IniVal, Chr(0)) - 1)
    End Function
    Function WriteINI(ByVal Section As String, ByVal KeyName As String, ByVal lpString As String) As Long
        ' Passes on the API result, which is nonzero on success.
        WriteINI = WritePrivateProfileString(Section, KeyName, lpString, FileName)
    End Function 

End Class

Public Class mypath
    Dim app_path, ini_path As String
    Const INI_MANE As String = "System.ini"
    Sub New()
        app_path = Application.StartupPath
        ini_path = app_path & "\" & INI_MANE
    End Sub
    Function Getinipath() As String
        Return ini_path
    End Function
End Class
